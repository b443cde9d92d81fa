' Copies a plan's Section B data into the matching Step-Up screen set of an optional supplemental
' package, then refreshes the open entry screen. The screen set name is checked and mapped to a
' Section B letter. The data dictionary (PBPDictConn) gives the source tables and fields, which
' are joined on qid into one query. The target comes from the cached ScreensetRecordSets entry.
' The user confirms before existing data is overwritten, and the status flag is checked before
' anything is written. Each target column is then written through SaveSQLToDatabase, the event
' goes to history, and ScreenVars is reloaded into the current form.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Data
Imports Microsoft.Office.Interop
Imports PBP2022.share
Imports PBP2022.ProSanity
Imports PBP2022.basEntryHistory
Imports PBP2022.basSilverPlatter
Imports PBP2022.basPBPExport
Imports PBP2022.basOpenSave
Imports PBP2022.basPBPEntry
Imports PBP2022.basWordProc
Imports PBP2022.basPBPEntryFrame
Imports PBP2022.basOpenSave.ClipboardFunctionsModule
Imports PBP2022.basPBPFlatFile

Partial Module basPBPgroups
	
	
	''' <summary>
	''' stepuptablename names the target screen set, such as "STEP16A", and CurrQID picks the source
	''' rows. Only the first 11 characters of inCurrentId are used, as the history id, and
	''' CurrentDOptID only appears in the history text.
	''' </summary>
	Public Sub CopyStepUps(ByVal stepuptablename As String, ByVal inCurrentId As String, ByRef dataconn As String, ByRef CurrQID As String, ByRef CurrentDOptID As String, ByRef whoiam As String)
		On Error GoTo crash
		
		Dim SQL As String
		Dim columnnames As String
		Dim Pcfilenames As String
		Dim wherestatement As String
		Dim iamcolumn As String
		Dim j As Integer
		Dim Partfieldnamelist As String
		Dim pcfile As String
		Dim datarecordset, optionsupprecordset As DataSet
		Dim stepletter As String
		Dim datastatus As Boolean
		Dim dataexists As Boolean
		Dim doptid As String
		
		datarecordset = New DataSet
		optionsupprecordset = New DataSet
		
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
		' This test ignores case, but the Select Case below needs an exact uppercase match, so a
		' name like "step16a" passes here and is rejected there.
		If InStr(UCase(Trim(stepuptablename)), "STEP") = 0 Then
			Call MsgBox("You must be on a Step-Up screen to copy data from Section B.")
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
			Exit Sub
		End If
		
		datastatus = True
		' Example: "STEP16A" gives "B16", which names the status_B16 column and appears as "B-16"
		' in messages.
		Select Case stepuptablename
			Case "STEP7B", "STEP7F"
				stepletter = "B7"
			Case "STEP10B"
				stepletter = "B10"
			Case "STEP16A", "STEP16B"
				stepletter = "B16"
			Case "STEP17A", "STEP17B"
				stepletter = "B17"
			Case "STEP18A", "STEP18B"
				stepletter = "B18"
			Case Else
				datastatus = False
		End Select
		
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
		
		If Not datastatus Then
			Call MsgBox("The Plan does not have a Step-Up associated with it, Cannot Load.")
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
			Exit Sub
		End If
		
		' Get Screenlevel information for all datafiles in the requested screenset
		' Get pcfiles and stuff them into a recordset
		SQL = "select distinct pcfile from master m, views v, screenlevel_xwalktest s"
		SQL = SQL & " where(m.fieldname = v.fieldname)"
		SQL = SQL & " and v.screenname=s.screenname"
		SQL = SQL & " and s.screensetname='" & stepuptablename & "'"
		SQL = SQL & " and pcfile is not null"
		datarecordset = Transaction.OpenRecordset(SQL, PBPDictConn)
		Dim I_pcfilename As Integer
		Dim irow As DataRow
		If datarecordset.Tables("BASE").Rows.Count > 0 Then
			' Chains each table to the one before it on qid. For tables A, B, C this gives
			' Pcfilenames "A,B,C," and wherestatement " AND B.qid=A.qid AND C.qid=B.qid ", and
			' pcfile ends as C, whose QID is matched to CurrQID.
			For I_pcfilename = 0 To datarecordset.Tables("BASE").Rows.Count - 1
				irow = datarecordset.Tables("BASE").Rows(I_pcfilename)
				With irow
					Pcfilenames = Pcfilenames & Trim(.Item("PCFile") & "") & ","
					If pcfile <> vbNullString Then
						wherestatement = wherestatement & " AND " & Trim(.Item("PCFile") & "") & ".qid=" & pcfile & ".qid "
					End If
					pcfile = Trim(.Item("PCFile") & "")
					
				End With
			Next I_pcfilename
			' Mid drops the trailing comma, and single quotes in CurrQID are doubled. The next
			' block rebuilds this query with explicit field names in place of *.
			Partfieldnamelist = "select * from " & Mid(Pcfilenames, 1, Len(Pcfilenames) - 1) & " WHERE " & pcfile & ".QID='" & Replace(CurrQID & "", "'", "''") & "' " & wherestatement
		End If
		
		If datarecordset.Tables("BASE").Rows.Count > 0 Then
			Dim I_fieldname As Integer
			datarecordset.Dispose()
			
			' Uses the same joins as the table lookup, so the listed fields all live in the tables
			' gathered above.
			SQL = "select distinct m.fieldname from master m, views v, screenlevel_xwalktest s"
			SQL = SQL & " where(m.fieldname = v.fieldname)"
			SQL = SQL & " and v.screenname=s.screenname"
			SQL = SQL & " and s.screensetname='" & stepuptablename & "'"
			SQL = SQL & " and pcfile is not null"
			datarecordset = Transaction.OpenRecordset(SQL, PBPDictConn)
			If datarecordset.Tables("BASE").Rows.Count > 0 Then
				columnnames = vbNullString
				For I_fieldname = 0 To datarecordset.Tables("BASE").Rows.Count - 1
					irow = datarecordset.Tables("BASE").Rows(I_fieldname)
					With irow
						If columnnames <> vbNullString Then
							columnnames = columnnames & ","
						End If
						columnnames = columnnames & Trim(.Item("fieldname")) & ""
					End With
				Next I_fieldname
			End If
			Partfieldnamelist = "select " & columnnames & " from " & Mid(Pcfilenames, 1, Len(Pcfilenames) - 1) & " WHERE " & pcfile & ".QID='" & Replace(CurrQID & "", "'", "''") & "' " & wherestatement
			
		End If
		
		datarecordset.Dispose()
		
		' SQL is kept and reopened later, only to read the target's column list.
		SQL = ScreensetRecordSets.Item(stepuptablename).thesql
		
		pcfile = ScreensetRecordSets.Item(stepuptablename).pcfile
		wherestatement = ScreensetRecordSets.Item(stepuptablename).where
		
		datarecordset = Transaction.OpenRecordset(SQL, dataconn)
		
		' With no target row there is nothing to write into, so the public recordsets are reopened
		' and the copy stops.
		If datarecordset.Tables("BASE").Rows.Count = 0 Then
			datarecordset.Dispose()
			'there's nothing there, stop chasing rabbits.
			dataexists = False
			Call MsgBox("No Step-Up data exists for the selected Optional Supplemental Benefit Package.  Please see your System Administrator for assistance.")
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
			
			RefreshPublicRecordsets(False) 'open all recordsets
			Exit Sub
		End If
		''See if there is data already
		For j = 0 To datarecordset.Tables("BASE").Columns.Count - 1
			iamcolumn = datarecordset.Tables("BASE").Columns(j).ToString
			iamcolumn = UCase(iamcolumn)
			If iamcolumn <> "QID" And iamcolumn <> "STATUS" And iamcolumn <> "SQUISHID" And iamcolumn <> "PBP_D_OPT_IDENTIFIER" Then
				If Trim(datarecordset.Tables("BASE").Rows(0).Item(j) & "") <> vbNullString Then
					dataexists = True
					Exit For
				End If
			End If
		Next 
		
		datarecordset.Dispose()
		
		If dataexists = True Then
			Beep()
			If MsgBoxYN("Data already exists for the selected Step-Up category.  Are you sure you want to overwrite the existing data?") = MsgBoxResult.No Then
				System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
				Exit Sub
			End If
		End If
		
		' A status flag of "1" for the Section B screen is treated as Section B having no
		' data, and the copy is cancelled. This check runs whether or not the target already
		' has data.
		datarecordset = Transaction.OpenRecordset("SELECT status_" & stepletter & " from pbp WHERE qid = '" & Trim(Replace(CurrQID & "", "'", "''")) & "'", dataconn)
		' If the plan has no pbp row, the status check is skipped and the copy goes on.
		If datarecordset.Tables("BASE").Rows.Count > 0 Then
			''''status flag is carried in qid
			If Trim(datarecordset.Tables("BASE").Rows(0).Item("status_" & stepletter) & "") = "1" Then
				Call MsgBox("Currently, no data exists in Section B-" & Mid(stepletter, 2) & ".  Step-up copy cannot be completed.")
				datarecordset.Dispose()
				System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
				Exit Sub
			End If
		End If
		datarecordset.Dispose()
		
		datarecordset = Transaction.OpenRecordset(Partfieldnamelist, dataconn)
		optionsupprecordset = Transaction.OpenRecordset(SQL, dataconn)
		
		If datarecordset.Tables("BASE").Rows.Count > 0 Then
			' The target's STATUS is set to "1" before any field is copied.
			SaveSQLToDatabase(pcfile, wherestatement, "STATUS", "1")
			Dim I_Fieldname2 As Integer
			' Loops over the target's columns and reads the source value under the same name. A
			' target column missing from the source query raises an error, which goes to the crash
			' handler. Blank source values are written as "" so that old target values are
			' cleared.
			For I_Fieldname2 = 0 To optionsupprecordset.Tables("BASE").Columns.Count - 1
				iamcolumn = optionsupprecordset.Tables("BASE").Columns(I_Fieldname2).ToString
				iamcolumn = UCase(iamcolumn)
				If iamcolumn <> "QID" And iamcolumn <> "SQUISHID" And iamcolumn <> "PBP_D_OPT_IDENTIFIER" And iamcolumn <> "STATUS" Then
					If Trim(datarecordset.Tables("BASE").Rows(0).Item(iamcolumn) & "") = vbNullString Then
						SaveSQLToDatabase(pcfile, wherestatement, iamcolumn, "")
					Else
						SaveSQLToDatabase(pcfile, wherestatement, iamcolumn, Trim(datarecordset.Tables("BASE").Rows(0).Item(iamcolumn) & ""))
					End If
				End If
			Next I_Fieldname2
			
		Else
			datarecordset.Dispose()
			optionsupprecordset.Dispose()
			Call MsgBox("Currently, no data exists in Section B-" & Mid(stepletter, 2) & ".  Step-up copy cannot be completed.")
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
			Exit Sub
		End If
		
		datarecordset.Dispose()
		optionsupprecordset.Dispose()
		' Reopens the shared recordsets so they show the values just written.
		RefreshPublicRecordsets(False) 'open all recordsets
		
		' Write the copy event to history
		Dim btemp2 As Short
		' Example: "STEP7B" gives "D0" & "7B" = "D07B", and "STEP16A" gives "D16A".
		btemp2 = InStr(stepuptablename, "STEP")
		If btemp2 > 0 Then
			If stepuptablename = "STEP7B" Or stepuptablename = "STEP7F" Then
				doptid = "D0" & Mid(stepuptablename, 5)
			Else
				doptid = "D" & Mid(stepuptablename, 5)
			End If
		Else
			doptid = stepuptablename
		End If
		
		Dim Id, TempString As String
		Id = Mid(inCurrentId, 1, 11)
		' Str keeps a leading space for positive numbers, so CurrentDOptID "02" with "STEP16A"
		' gives "Copy from Section B-16A in Opt Sup # 2".
		TempString = "Copy from Section B-" & Mid(stepuptablename, 5) & " in Opt Sup #" & Str(Val(Trim(CurrentDOptID)))
		' The copied data is already saved at this point. A history failure only skips the screen
		' reload.
		If AddHistory(Id, TempString, doptid, whoiam, Now) = False Then
			Call MsgBox("Could not add this event to the History table.  PBP cannot continue.  Please see your System Administrator.")
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
			Exit Sub
		End If
		
		' The flag is raised only while the screen is rebuilt. Values are loaded from the
		' database, derived fields and load rules run, the form is filled, then every variable is
		' marked triggered so that all enable properties are re-evaluated.
		startDataEntryflag = True
		
		LoadData.LoadData_Into_Collection_From_Database(ScreenVars, de_public.public_de_qid, de_public.public_de_overridetable)
		Call RunDerived.Run_Derived_Before_Entry(ScreenVars, VarRules)
		Call RuleFire.Run_Screen_Load_Rules(ScreenVars, VarRules)
		LoadData.LoadData_into_Form(ScreenVars, de_public.currentform)
		' ScreenVars is indexed from 1.
		For j = 1 To ScreenVars.Count
			ScreenVars.Item(j).action_triggered = True
		Next 
		FormProperties.Load_Changed_Items_Enable_Value_Properties(ScreenVars, ScreenControls)
		
		startDataEntryflag = False
		Exit Sub
		
crash: 
		' Every runtime error in the sub lands here through On Error, including failed queries and
		' missing columns.
		If ShowErrors = True Then
			Call MsgBox("An error has occurred in CopyStepUps.  Please see your System Administrator for assistance." & vbCrLf & vbCrLf & "Error:" & Err.Description & " (" & CStr(Err.Number) & ")")
		Else
			' When ShowErrors is off, the sub ends without a message.
			' When it is on, the message is shown and the sub ends.
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
		End If
		
	End Sub
End Module
