' Clears stored plan answers tied to Part A/B service categories or to the Section D combined and
' out-of-network deductible and maximum-enrollee fields, and tells the user what was removed. Each
' clearing routine queries the master field dictionary over PBPDictConn for matching
' fieldname/pcfile rows and collects them in a Collection keyed by field name. It then saves
' Nothing into each field for the given qid, one table at a time. Warning lists are arrays whose
' slot 0 stays unused; Load_PARTABWarn_Cat or UpdateWkbWkdArray fill them and DisplayWarn shows
' them. Validate_wkc_wkd_POSOON_data compares a current screen value with the original copy held
' in de_public, then either resets status_d or calls the OON clearing routine.
Imports PBP2022.basPBPShare
Imports PBP2022.basSilverPlatter
Imports PBP2022.Transaction

Partial Public Class clsOSB
  ''' <summary>
  ''' Returns the 1-based position of inpicklistval in the header list, or 0 when it is absent. For
  ''' example, "3-1" gives 4 and "VT" gives 57.
  ''' </summary>
  Private Function GetPicklistValue(ByRef inpicklistval As String) As Integer
    Dim getplvalue As Integer = 0
    Dim colpicklistpos As Integer
    ' Slot 0 is Nothing so that positions line up with the numbering in the comment list inside
    ' Clear_wkb_PARTAB_Fields.
    Dim wkbcolheaders() As String = {Nothing, "1a", "1b", "2", "3-1", "3-2", "3-3", "3-4",
                                     "4a", "4b", "4c", "5", "6",
                                     "7a", "7b", "7c", "7d", "7e", "7f", "7g", "7h", "7i", "7j",
                                     "7k", "8a", "8b", "9a", "9b", "9c", "9d",
                                     "10a", "10b", "11a", "11b", "11c", "12",
                                     "13a", "13b", "13c", "13d", "13e", "13f", "13g",
                                     "14a", "14b", "14c", "14d", "14e", "15",
                                     "16a", "16b", "17a", "17b", "18a", "18b", "20", "POS",
                                     "VT"}

    For colpicklistpos = 1 To UBound(wkbcolheaders)
      If inpicklistval = wkbcolheaders(colpicklistpos) Then
        getplvalue = colpicklistpos
        Exit For
      End If
    Next colpicklistpos

    GetPicklistValue = getplvalue

  End Function


  ''' <summary>
  ''' in_wkb_PARTAB_fields holds semicolon-wrapped category codes such as ";1A;2;". Only 1A, 1B and
  ''' 2 are recognised. Every matching non-label field for locqid is cleared, the user is warned,
  ''' and dependent Section D data is then updated.
  ''' </summary>
  Public Sub Clear_wkb_PARTAB_Fields(locqid As String, ByRef in_wkb_PARTAB_fields As String)
    Dim OpTrans As DataSet = Nothing

    Dim deltable As String

    Dim valid_collection As Collection = New Collection
    Dim warn_col_to_delete As Collection = New Collection

    Dim osbvalidate As clsValidate

    Dim locpcfile As String
    Dim i As Integer
    Dim PARTABFieldInputs As Boolean
    Dim locPARTABField As String = Nothing
    Dim AlsoPartB As Boolean

    Dim ui_wkb_fields() As String

    ' Three slots are needed because Load_PARTABWarn_Cat writes category labels into indexes 0
    ' through 2.
    ReDim ui_wkb_fields(2)

    Dim warn_wkb_wkd() As String

    Dim wrkfieldqry As String = Nothing

    Dim deletefieldqry As String
    Dim prevlocpcfile As String = Nothing

    On Error GoTo ErrHand

    '1 = 1a
    '2 = 1b
    '3 = 2
    '4 = 3-1
    '5 = 3-2
    '6 = 3-3
    '7 = 3-4
    '8 = 4a
    '9 =4b 
    '10=4c
    '11=5
    '12=6
    '13=7a
    '14=7b
    '15=7c
    '16=7d
    '17=7e
    '18=7f
    '19=7g
    '20=7h
    '21=7i
    '22=7j
    '23=7k
    '24=8a
    '25=8b
    '26=9a
    '27=9b
    '28=9c
    '29=9d 
    '30=10a
    '31=10b
    '32=11a
    '33=11b
    '34=11c
    '35=12 
    '36=13a
    '37=13b
    '38=13c
    '39=13d
    '40=13e
    '41=13f
    '42=13g
    '43=14A
    '44=14B
    '45=14C
    '46=14D
    '47=14E
    '48=15
    '49=16a
    '50=16b
    '51=17a
    '52=17b
    '53=18a
    '54=18b
    '55=20
    '56=POS
    '57=VideoTele

    ReDim warn_wkb_wkd(0)

    ' Produces a 1-based list of labels for the selected categories, for example two entries for
    ' ";1A;2;", with index 0 left empty.
    Load_PARTABWarn_Cat(in_wkb_PARTAB_fields, warn_wkb_wkd, ui_wkb_fields)

    ' Each selected category adds two OR terms, because field names carry the code either with or
    ' without an underscore.
    If InStr(in_wkb_PARTAB_fields, ";1A;") > 0 Then
      wrkfieldqry = wrkfieldqry & " InStr(m.fieldname, 'B_1A') > 0 Or " &
                    "InStr(m.fieldname, 'B1A') > 0 or "
    End If
    If InStr(in_wkb_PARTAB_fields, ";1B;") > 0 Then
      wrkfieldqry = wrkfieldqry & " InStr(m.fieldname, 'B_1B') > 0 Or " &
                    "InStr(m.fieldname, 'B1B') > 0 or "
    End If
    If InStr(in_wkb_PARTAB_fields, ";2;") > 0 Then
      wrkfieldqry = wrkfieldqry & " InStr(m.fieldname, 'B_2_') > 0 Or " &
                    "InStr(m.fieldname, 'B2_') > 0 or "
    End If
    If wrkfieldqry <> Nothing Then
      ' Each term ends in " or ", so cutting the last three characters removes the dangling "or"
      ' before the group is closed. If no category was selected, the query returns every non-label
      ' row, but the loop below then adds none of them.
      wrkfieldqry = " and (" & Mid(wrkfieldqry, 1, Len(wrkfieldqry) - 3) & ") "
    End If
    deletefieldqry = "select fieldname,pcfile from master m where " &
    "InStr(m.fieldname, '_BONLY') <= 0 And " &
      "InStr(m.fieldname, '_LABEL') <= 0 And " &
      "InStr(m.fieldname, '_LBL') <= 0 " & wrkfieldqry & " order by pcfile "

    OpTrans = OpenRecordset(deletefieldqry, PBPDictConn, Nothing)
    For i = 0 To OpTrans.Tables("BASE").Rows.Count - 1
      With OpTrans.Tables("BASE").Rows(i)
        PARTABFieldInputs = False
        AlsoPartB = False
        ' The category tests are repeated per row because the SQL filter only narrows the rows; it
        ' does not say which category a row matched.
        If InStr(in_wkb_PARTAB_fields, ";1A;") > 0 Then
          If InStr(.Item("fieldname"), "B_1A") > 0 Or InStr(.Item("fieldname"), "B1A") > 0 Then
            PARTABFieldInputs = True
            ' Fields whose names contain _AMO are also recorded with their category code so that
            ' Section D optional packages can be updated afterwards.
            If InStr(.Item("fieldname"), "_AMO") > 0 Then
              AlsoPartB = True
              locPARTABField = "B1A"
            End If
          End If
        End If
        If InStr(in_wkb_PARTAB_fields, ";1B;") > 0 Then
          If InStr(.Item("fieldname"), "B_1B") > 0 Or InStr(.Item("fieldname"), "B1B") > 0 Then
            PARTABFieldInputs = True
            If InStr(.Item("fieldname"), "_AMO") > 0 Then
              AlsoPartB = True
              locPARTABField = "B1B"
            End If
          End If
        End If
        If InStr(in_wkb_PARTAB_fields, ";2;") > 0 Then
          If InStr(.Item("fieldname"), "B_2_") > 0 Or InStr(.Item("fieldname"), "B2_") > 0 Then
            PARTABFieldInputs = True
            If InStr(.Item("fieldname"), "_AMO") > 0 Then
              AlsoPartB = True
              locPARTABField = "B2"
            End If
          End If
        End If

        If PARTABFieldInputs = True Then
          osbvalidate = New clsValidate
          osbvalidate.pcfile = .Item("pcfile")
          osbvalidate.fieldname = .Item("fieldname")
          osbvalidate.Value = .Item("fieldname") & ""
          ' The collection is keyed by field name, so a duplicate field name raises an error and
          ' jumps to ErrHand before anything is cleared.
          valid_collection.Add(osbvalidate, osbvalidate.fieldname)
          If AlsoPartB = True Then
            Dim wkc_wkd_crosscheck As clsValidate = New clsValidate
            wkc_wkd_crosscheck.fieldname = .Item("fieldname")
            wkc_wkd_crosscheck.Value = locPARTABField
            warn_col_to_delete.Add(wkc_wkd_crosscheck, wkc_wkd_crosscheck.fieldname)
            wkc_wkd_crosscheck = Nothing
          End If
          osbvalidate = Nothing
        Else
          '  is not Part A-B question so no field added
        End If
      End With
    Next i
    OpTrans.Dispose()
    deltable = Nothing
    locpcfile = Nothing
    For i = 1 To valid_collection.Count
      ' Rows arrive sorted by pcfile, so the target table changes only at a pcfile boundary. The
      ' qid filter is the same for every row.
      If prevlocpcfile <> valid_collection.Item(i).pcfile Then
        deltable = " WHERE qid = '" & Replace(Trim(locqid), "'", "''") & "'"
        locpcfile = valid_collection.Item(i).pcfile
      End If
      If locpcfile <> Nothing Then
        ' Writes Nothing into the field for this qid in the table named by pcfile.
        SaveSQLToDatabaseRaw(locpcfile, deltable, valid_collection.Item(i).fieldname, Nothing)
      End If
      prevlocpcfile = valid_collection.Item(i).pcfile
    Next i

    ' The count of deleted packages is 0, so only the list of cleared categories is shown.
    Call DisplayWarn(warn_wkb_wkd, 0, "PARTAB", Nothing)
    ' Update_OSB_Collection receives only locqid, so it runs once for each _AMO field recorded
    ' above.
    For i = 1 To warn_col_to_delete.Count
      locPARTABField = warn_col_to_delete.Item(i).Value & ""
      Call Update_OSB_Collection(locqid)
    Next i

    Call Clear_wkd_Op_Benefits(locqid, "PARTABOPT")
    valid_collection = Nothing
    warn_col_to_delete = Nothing
    Exit Sub

' An error here ends the sub after the message, so the later clearing and warning steps are
' skipped.
ErrHand:
    MsgBox("An error occurred in Clear_wkb_PARTAB_fields.  Please see your System Administrator." & vbNewLine & vbNewLine &
           "Error is:  " & Err.Description)
  End Sub
  ''' <summary>
  ''' Fills locABcatnames(0..2) with fixed, padded labels that match PARTAB_cats by index. It
  ''' rebuilds locWarnPARTABcat as a 1-based list of the labels whose codes appear in
  ''' in_wkb_PARTAB_fields. The caller must size locABcatnames to at least three slots; errors are
  ''' ignored.
  ''' </summary>
  Private Sub Load_PARTABWarn_Cat(ByRef in_wkb_PARTAB_fields As String, ByRef locWarnPARTABcat() As String, ByRef locABcatnames() As String)
    Dim PARTAB_cats() As String = {"1A", "1B", "2"}
    Dim i As Integer

    ReDim locWarnPARTABcat(0)

    On Error Resume Next
    locABcatnames(0) = "#1a Inpat Hosp Acute     "
    locABcatnames(1) = "#1b Inpatient Psych Hosp "
    locABcatnames(2) = "#2  SNF                  "
    For i = LBound(PARTAB_cats) To UBound(PARTAB_cats)
      If InStr(in_wkb_PARTAB_fields, ";" & Trim(PARTAB_cats(i)) & ";") <> 0 Then
        ' The first match resizes the array to two slots so that the first label lands at index 1.
        ' Later matches grow the array by one slot each.
        If LBound(locWarnPARTABcat) = 0 And UBound(locWarnPARTABcat) = 0 Then
          ReDim locWarnPARTABcat(1)
        Else
          ReDim Preserve locWarnPARTABcat(UBound(locWarnPARTABcat) + 1)
        End If
        locWarnPARTABcat(UBound(locWarnPARTABcat)) = locABcatnames(i)
      End If
    Next i
  End Sub
  ''' <summary>
  ''' Appends the trimmed label at inWKBCats(inWhichItem - 1) to inWarnArray, unless inAdded already
  ''' contains inCategory. inErrubound doubles as the current upper bound, and 0 means the list is
  ''' still empty.
  ''' </summary>
  Public Sub UpdateWkbWkdArray(ByRef inWarnArray() As String, ByRef inWKBCats() As String,
                               ByRef inWhichItem As Integer, ByRef inAdded As String,
                               ByRef inCategory As String, ByRef inErrubound As Integer)
    On Error GoTo ErrHand
    ' A zero bound is kept as is, which makes the next append restart the array at index 1. Any
    ' other value is refreshed from the array itself.
    If inErrubound = 0 Then
    Else
      inErrubound = UBound(inWarnArray)
    End If
    ' The duplicate check is a substring search on the concatenated category codes held in
    ' inAdded.
    If InStr(inAdded, inCategory) > 0 Then
    Else
      If inErrubound = 0 Then
        ReDim inWarnArray(1)
      Else
        ReDim Preserve inWarnArray(inErrubound + 1)
      End If
      ' Example: with inErrubound 0 and inWhichItem 3, the array becomes two slots and
      ' inWKBCats(2) goes into index 1; inErrubound becomes 1.
      inWarnArray(inErrubound + 1) = Trim(inWKBCats(inWhichItem - 1))
      inErrubound = UBound(inWarnArray)
      inAdded = inAdded & inCategory
    End If
    Exit Sub
ErrHand:
    MsgBox("An error occurred in clsOSB.UpdateWkBWkDArray.  Please see your System Administrator." & vbNewLine & vbNewLine &
           "Error is:  " & Err.Description & " ( " & Err.Number & ")")
  End Sub
  ''' <summary>
  ''' Shows a message box with a heading chosen by WhichMsg followed by entries 1 through UBound of
  ''' the list. When locdel_wkd_optcnt is above 0 it adds a second box with the count of deleted
  ''' packages. Slot 0 is never printed.
  ''' </summary>
  Private Sub DisplayWarn(ByRef locwarn_wkb_wkd() As String, locdel_wkd_optcnt As Integer, ByRef WhichMsg As String, ByRef FromSection As String)
    Dim k As Integer
    Dim jointext As String
    Dim warn_msgtxt As String = Nothing

    On Error Resume Next
    Select Case WhichMsg
      Case "POS"
        warn_msgtxt = "The POS data entered for the following Section B SubCategory(s) have been deleted:"
      Case "POSOPT"
        warn_msgtxt = "The following service item(s) were de-selected for " &
                      "one or more Section D Optional Supplemental Benefit Packages based upon " &
                      "the changes made to " & Trim(FromSection) & ":"
      Case "BONLY"
        warn_msgtxt = "The B Only data entered for the following Section B SubCategory(s) have been deleted:"
      Case "BONLYOPT"
        warn_msgtxt = "The following B Only service item(s) were de-selected for " &
                      "one or more Section D Optional Supplemental Benefit Package(s):"
      Case "PARTAB"
        warn_msgtxt = "The Part A/B data entered for the following Section B SubCategory(s) have been deleted:"
      Case "PARTABOPT"
        warn_msgtxt = "The following Part A/B service item(s) were de-selected for " &
                      "one or more Section D Optional Supplemental Benefit Package(s):"
      Case "DOPTOTHER"
        warn_msgtxt = "The following Section D Opt. Sup. Service Categories were selected on both Screen 1 and " &
                      "Screen 2.  The service categories may only be selected for the Premium on Screen 1 OR the 'other' " &
                      "benefit on Screen 2.  Please de-select the service categories from one of the selections."

      Case "DOPTOTHER2"
        warn_msgtxt = "The following Section D Other Opt. Supplemental Service Categories were selected and should not be."

      Case Else
        warn_msgtxt = Nothing
    End Select
    ' An unknown WhichMsg leaves no heading, and in that case only the list entries are shown.
    If warn_msgtxt <> Nothing Then
      warn_msgtxt = warn_msgtxt & doubleHardReturn
    End If
    ' Nothing is shown when the list has only an empty slot 0. If slot 0 holds text and there are
    ' no other entries, only the heading appears.
    If UBound(locwarn_wkb_wkd) > 0 Or
       (UBound(locwarn_wkb_wkd) = 0 And locwarn_wkb_wkd(0) <> Nothing) Then

      jointext = warn_msgtxt
      ' The joining rule gives "A, and B" for two entries and "A, B, and C" for three, each joiner
      ' followed by a line break. A single entry is shown alone.
      For k = 1 To UBound(locwarn_wkb_wkd)
        If UBound(locwarn_wkb_wkd) - 1 = k Then
          jointext = jointext & Trim(locwarn_wkb_wkd(k)) & ", and " & vbNewLine
        Else
          If UBound(locwarn_wkb_wkd) = 1 Or k = UBound(locwarn_wkb_wkd) Then
            jointext = jointext & Trim(locwarn_wkb_wkd(k))
          Else
            jointext = jointext & Trim(locwarn_wkb_wkd(k)) & ", " & vbNewLine
          End If
        End If

      Next k
      If jointext <> Nothing Then
        MsgBox(jointext)
      End If

      ' This box is reached only when the list above was non-empty. It names FromSection for
      ' POSOPT and Section B for all other messages.
      If locdel_wkd_optcnt > 0 Then
        If locdel_wkd_optcnt > 1 Then
          jointext = "WARNING!  " & Str(locdel_wkd_optcnt) & " Section D Optional Supplemental Benefit Packages were deleted based upon the changes to "
        Else
          jointext = "WARNING!  One Section D Optional Supplemental Benefit Package was deleted based upon the changes to "
        End If
        If WhichMsg = "POSOPT" Then
          jointext = jointext & FromSection & "."
        Else
          jointext = jointext & "Section B."
        End If
        MsgBox(jointext)
      End If
    End If
  End Sub
  ''' <summary>
  ''' Acts only when PBP_C_POS_BENDESC_AMO on the PBPC screen differs from the original value in
  ''' de_public. Moving away from "2" can reset status_d from 3 to 2; moving from "2" clears the OON
  ''' deductible and maximum fields unless status_d is 1.
  ''' </summary>
  Public Sub Validate_wkc_wkd_POSOON_data(locqid As String)
    Dim wkdwork As String = Nothing
    Dim wkcwork As String = Nothing
    Dim status_d As String = Nothing

    On Error GoTo ErrHand
    With CType(ScreensetRecordSets("PBPC").zDataTable.rows(0), DataRow)
      wkcwork = Trim(.Item("PBP_C_POS_BENDESC_AMO") & "")
    End With
    wkdwork = Trim(de_public.Original_PBP_C_POS_BENDESC_AMO & "")

    Dim standardBid_CD_flag As String = Trim(de_public.Original_Standard_Bid_D_flag & "")

    ' Once this exit is passed, the two values differ, so the inequality tests below always hold.
    If wkdwork = wkcwork Then
      Exit Sub
    End If

    With CType(ScreensetRecordSets("PBP").zDataTable.rows(0), DataRow)
      status_d = Trim(.Item("status_d") & "")
    End With

    If wkdwork <> "2" And wkdwork <> wkcwork Then
      If status_d = "3" And standardBid_CD_flag = "2" Then
        ' Sets status_d to 2 only on PBP rows that match the screen's filter and whose
        ' PBP_A_FFS_BID_D_YN is not '1'.
        SaveSQLToDatabase("PBP", ScreensetRecordSets("PBP").where + " and PBP_A_FFS_BID_D_YN & '' <> '1' ", "status_d", "2")
      End If
    Else
      If wkdwork = "2" And wkdwork <> wkcwork Then
        If status_d <> "1" Then
          Call Clear_wkd_OON_MAXENR_DEDUCT_fields(locqid)
        End If
      End If
    End If
    ' The PBP table is reloaded so the screen reflects status or field changes made above. A
    ' failed reload is ignored.
    On Error Resume Next
    ScreensetRecordSets("PBP").zobjAdapter.Fill(ScreensetRecordSets("PBP").zDataTable)
    On Error GoTo ErrHand
    Exit Sub
ErrHand:
    MsgBox("An error occurred in clsOSB.Validate_wkc_wkd_POSOON_data.  Please see your System Administrator." & vbNewLine & vbNewLine &
           "Error is:  " & Err.Description)
  End Sub

  ''' <summary>
  ''' Clears, for locqid, every non-label field whose name contains one of the four combined or OON
  ''' deductible and maximum-enrollee prefixes. It uses the same collect-then-save pass by pcfile as
  ''' the Part A/B routine.
  ''' </summary>
  Public Sub Clear_wkd_OON_MAXENR_DEDUCT_fields(ByVal locqid As String)
    Dim OpTrans As DataSet
    Dim updatetable, updatefield As String
    Dim valid_collection As Collection
    Dim osbvalidate As clsValidate
    Dim i As Integer
    Dim updatequery As String

    Dim wkc_wkd_warn_cat(0) As String
    Dim previousprevpcfile As String = Nothing

    On Error GoTo ErrHand

    wkc_wkd_warn_cat(0) = "Section D Plan Combined and Out-of-Network Deductible and Maximum Enrollee"

    Dim fieldqry As String = " and ("
    fieldqry = fieldqry & " InStr(m.fieldname, 'PBP_D_COMB_DEDUCT') > 0 Or "
    fieldqry = fieldqry & " InStr(m.fieldname, 'PBP_D_OON_DEDUCT') > 0 or "
    fieldqry = fieldqry & " InStr(m.fieldname, 'PBP_D_COMB_MAX_ENR') > 0 Or "
    fieldqry = fieldqry & " InStr(m.fieldname, 'PBP_D_OON_MAX_ENR') > 0 "
    fieldqry = fieldqry & ")"


    ' Label fields are excluded three ways, including any name that merely contains LBL.
    updatequery = "select fieldname,pcfile from master m where InStr(m.fieldname, '_LABEL') <= 0 And "
    updatequery = updatequery & " InStr(m.fieldname, '_LBL') <= 0 and inStr(m.fieldname, 'LBL') <= 0 " & fieldqry & " order by pcfile "

    OpTrans = OpenRecordset(updatequery, PBPDictConn, Nothing)

    valid_collection = New Collection
    For i = 0 To OpTrans.Tables("BASE").Rows.Count - 1
      With OpTrans.Tables("BASE").Rows(i)
        osbvalidate = New clsValidate
        osbvalidate.pcfile = .Item("pcfile")
        osbvalidate.fieldname = .Item("fieldname")
        osbvalidate.Value = .Item("fieldname") & ""
        ' A repeated field name raises an error here and ends the routine through ErrHand before
        ' any field is cleared.
        valid_collection.Add(osbvalidate, osbvalidate.fieldname)
        osbvalidate = Nothing
      End With
    Next i
    OpTrans.Dispose()
    updatetable = Nothing
    ' This relies on the ORDER BY pcfile. The table name is set only when pcfile differs from the
    ' previous row, and the qid WHERE clause is used for every field.
    For i = 1 To valid_collection.Count
      updatefield = " WHERE qid = '" & Replace(Trim(locqid), "'", "''") & "'"
      If previousprevpcfile <> valid_collection.Item(i).pcfile.ToString() Then
        updatefield = " WHERE qid = '" & Replace(Trim(locqid), "'", "''") & "'"
        updatetable = valid_collection.Item(i).pcfile.ToString()
      End If
      If updatetable <> Nothing Then
        ' Writes Nothing into the field for this qid.
        SaveSQLToDatabase(updatetable, updatefield, valid_collection.Item(i).fieldname, Nothing)

      End If

      previousprevpcfile = valid_collection.Item(i).pcfile.ToString()
    Next i

    valid_collection = Nothing
    Exit Sub
ErrHand:
    MsgBox("An error occurred in clsOSB.Clear_wkd_OON_MAXENR_DEDUCT_fields.  Please see your System Administrator." & vbNewLine & vbNewLine &
           "Error is:  " & Err.Description)
  End Sub

End Class
