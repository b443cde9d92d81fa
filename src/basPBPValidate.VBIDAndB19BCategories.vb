' Checks the benefit category selections stored in the VBID tables for the current QID against the
' plan's benefit answers and the package category lists. ValidateVBID takes a section code and
' builds one count query over that section's category codes. For each category present in the
' category table, it requires that at least one of the section's fields reads "2". If any check
' fails, it returns False and lowers two status columns. ValidateB19BCategorySections adds a
' warning for each package category that appears only in the exempt list. Both routines get their
' category codes from Load_Services_B19_SubCat and show database errors in a message box instead
' of raising them.
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports Microsoft.VisualBasic.Information
Imports Microsoft.VisualBasic.Strings
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports ICSharpCode.SharpZipLib.Zip
Imports VB = Microsoft.VisualBasic


Partial Module basPBPValidate


      ''' <summary>
      ''' Returns True when every category flagged for the section has a matching answer of "2". It
      ''' returns False when any check fails or the query throws. A failed check also lowers the
      ''' STATUS_B19 and STATUS_A values in the PBP table.
      ''' </summary>
      Public Function ValidateVBID(ByVal inSection As String) As Boolean
        ' Starts as True and is set to False only by a failed category check or by the Catch
        ' block.
        Dim myresult As Boolean = True
        Dim x As System.Data.DataSet = Nothing
        Dim svc_query As String = vbNullString
        Dim myloop As Integer = 0
        Dim myloop2 As Integer = 0
            Dim NeedsEdit As Boolean = False
            Dim GroupCatName As String = vbNullString
            Dim agroupname() As String
            agroupname = Nothing
            Dim agroup() As String
            agroup = Nothing
            Dim i As Integer
            Dim HasAnswer As String
            Dim mycatname() As String
            mycatname = Nothing
            ' Fills agroupname and agroup ByRef with the category names and codes for the reduced
            ' category column. The loop below compares query rows with agroup from index 1 upward.
            Call Load_Services_B19_SubCat("PBP_B19A_RED_NMC_BENDESC_CATS", agroupname, agroup)
            ' UBound gives the highest index, so the loop over agroup runs from 1 to this value.
            ' If agroup holds only index 0, nothing is checked and the function returns True.
            Dim numAGNCats As Integer = UBound(agroup)

            ' Callers pass one of these section codes. Each code maps to the category codes whose
            ' benefit fields are checked further down.
            If inSection = "B1" Then
                mycatname = New String() {"1a", "1b"}
            ElseIf inSection = "B2" Then
                mycatname = New String() {"2"}
            ElseIf inSection = "B3" Then
                mycatname = New String() {"3-1", "3-2", "3-3", "3-4"}
            ElseIf inSection = "B4" Then
                mycatname = New String() {"4c1", "4c2", "4c3"}
            ElseIf inSection = "B7" Then
                mycatname = New String() {"7b1", "7b2", "7f"}
            ElseIf inSection = "B10" Then
                mycatname = New String() {"10b1", "10b2"}
            ElseIf inSection = "B13" Then
                mycatname = New String() {"13a", "13b", "13c", "13d", "13e", "13f"}
            ElseIf inSection = "B14" Then
                mycatname = New String() {"14b", "14c1", "14c2", "14c3", "14c4", "14c5", "14c6", "14c7", "14c8", "14c9", "14c10", "14c11", "14c12", "14c13", "14c14", "14c15", "14c16", "14c17", "14c18", "14c19", "14c20", "14c21", "14c22"}
            ElseIf inSection = "B16" Then
                mycatname = New String() {"16a1", "16a2", "16a3", "16a4", "16b1", "16b2", "16b3", "16b4", "16b5", "16b6", "16b7"}
            ElseIf inSection = "B17" Then
                mycatname = New String() {"17a1", "17a2", "17b1", "17b2", "17b3", "17b4", "17b5"}
            ElseIf inSection = "B18" Then
                mycatname = New String() {"18a1", "18a2", "18b1", "18b2", "18b3", "18b4"}
            End If

            ' Joins one select per code with " union ", so the query returns one row per code
            ' holding the code and its row count. For example, B3 produces four selects joined by
            ' three unions. Single quotes in the QID are doubled so the value stays inside its SQL
            ' literal.
            For myloop = 0 To mycatname.Length - 1
                If myloop > 0 Then
                    svc_query = svc_query & " union "
                    ' The category list column, with a leading ';' added, is matched on the code
                    ' between two ';', so this relies on each stored entry ending with ';'.
                    svc_query = svc_query & "select '" & mycatname(myloop) & "' as catid, count(*)  as Catcount from PBPB19_VBID a where a.QID= '" & Replace(GetValidateValue("QID"), "'", "''") & "' and  ';' & PBP_B19A_RED_NMC_BENDESC_CATS like '%;" & mycatname(myloop) & ";%' "
                Else
                    ' The code is wrapped in semicolons, so it matches only whole list entries. A
                    ' stored list "13a;14c2;" becomes ";13a;14c2;", which matches '%;14c2;%'. It
                    ' does not match '%;2;%', so code "2" is never counted because of "14c2" or
                    ' "12".
                    svc_query = svc_query & "select '" & mycatname(myloop) & "' as catid, count(*)  as Catcount from PBPB19_VBID a where a.QID= '" & Replace(GetValidateValue("QID"), "'", "''") & "' and  ';' & PBP_B19A_RED_NMC_BENDESC_CATS like '%;" & mycatname(myloop) & ";%' "
                End If
            Next
            ' Text flag set to "YES" as soon as any flagged category is missing its answer.
            ' Nothing sets it back.
            HasAnswer = "NO"
            Try
                ' The returned DataSet is read through its "BASE" table, with one row per queried
                ' code.
                x = Transaction.OpenRecordset(svc_query, de_public.public_de_vbidconn)
                If x.Tables("BASE").Rows.Count > 0 Then
                    For myloop = 0 To x.Tables("BASE").Rows.Count - 1 'read all records 
                    ' A row is acted on only when its code equals an agroup entry and its count is
                    ' above zero. Codes with no rows in PBPB19_VBID are skipped.
                    For i = 1 To numAGNCats
                        ' & binds tighter than =, so the trimmed field text is compared with
                        ' agroup(i). Appending vbNullString turns a null field into text before
                        ' Trim and Val.
                        If Trim(x.Tables("BASE").Rows(myloop)("catid") & vbNullString) = agroup(i) And Val(Trim(x.Tables("BASE").Rows(myloop)("Catcount") & vbNullString)) > 0 Then
                            GroupCatName = agroup(i)
                            ' Reset for each matched category, so a failure found for an earlier
                            ' category does not carry over to this one.
                            NeedsEdit = False
                            If GroupCatName = "1a" Then
                                ' And does not short-circuit, so all four fields are read. The
                                ' category passes when any one of them equals "2". For example,
                                ' AMO_AD = "2" with the others "1" makes its Not False, the whole
                                ' And False, and NeedsEdit stays False.
                                If Not (GetValidateValue("PBP_B1A_BENDESC_AMO_UP") & vbNullString = "2") And Not (GetValidateValue("PBP_B1A_BENDESC_AMO_AD") & vbNullString = "2") And Not (GetValidateValue("PBP_B1A_BENDESC_AMO_NMCS") & vbNullString = "2") And Not (GetValidateValue("PBP_B1A_BENDESC_AMO_IACT_BONLY") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "1b" Then
                                ' Same rule with three fields: at least one must read "2" or the
                                ' category fails.
                                If Not (GetValidateValue("PBP_B1B_BENDESC_AMO_AD") & vbNullString = "2") And Not (GetValidateValue("PBP_B1B_BENDESC_AMO_NMCS") & vbNullString = "2") And Not (GetValidateValue("PBP_B1B_BENDESC_AMO_BONLY") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "2" Then
                                ' At least one of these three fields must read "2" for category 2
                                ' to pass.
                                If Not (GetValidateValue("PBP_B2_BENDESC_AMO_NMCS") & vbNullString = "2") And Not (GetValidateValue("PBP_B2_BENDESC_AMO_AD") & vbNullString = "2") And Not (GetValidateValue("PBP_B2_BENDESC_AMO_BONLY") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "3-1" Then
                                ' From here on, each category checks a single field. A blank, "1"
                                ' or any other text except exactly "2" marks the category as
                                ' failed.
                                If Not (GetValidateValue("PBP_B3_BENDESC_AMO_CRS") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "3-2" Then
                                If Not (GetValidateValue("PBP_B3_BENDESC_AMO_ICRS") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "3-3" Then
                                If Not (GetValidateValue("PBP_B3_BENDESC_AMO_PRS") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "3-4" Then
                                If Not (GetValidateValue("PBP_B3_BENDESC_AMO_SETPAD") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "4c1" Then
                                If Not (GetValidateValue("PBP_B4C_BENDESC_AMO_WEC") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "4c2" Then
                                If Not (GetValidateValue("PBP_B4C_BENDESC_AMO_WUC") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "4c3" Then
                                If Not (GetValidateValue("PBP_B4C_BENDESC_AMO_WET") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "7b1" Then
                                If Not (GetValidateValue("PBP_B7B_BENDESC_AMO_RC") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "7b2" Then
                                If Not (GetValidateValue("PBP_B7B_BENDESC_AMO_OTHER") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "7f" Then
                                If Not (GetValidateValue("PBP_B7F_BENDESC_AMO_RF") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "10b1" Then
                                If Not (GetValidateValue("PBP_B10B_BENDESC_AMO_PAL") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "10b2" Then
                                If Not (GetValidateValue("PBP_B10B_BENDESC_AMO_AL") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "13a" Then
                                If Not (GetValidateValue("PBP_B13A_BENDESC_AMO") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "13b" Then
                                If Not (GetValidateValue("PBP_B13B_BENDESC_AMO") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "13c" Then
                                If Not (GetValidateValue("PBP_B13C_BENDESC_AMO") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "13d" Then
                                If Not (GetValidateValue("PBP_B13D_BENDESC_AMO") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "13e" Then
                                If Not (GetValidateValue("PBP_B13E_BENDESC_AMO") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "13f" Then
                                If Not (GetValidateValue("PBP_B13F_BENDESC_AMO") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "14b" Then
                                ' Category 14b reads its own RPE field rather than one of the 14C
                                ' fields that follow.
                                If Not (GetValidateValue("PBP_B14B_BENDESC_RPE_AMO") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "14c1" Then
                                If Not (GetValidateValue("PBP_B14C_BENDESC_AMO_HEC") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "14c2" Then
                                If Not (GetValidateValue("PBP_B14C_BENDESC_AMO_NTB") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "14c3" Then
                                If Not (GetValidateValue("PBP_B14C_BENDESC_AMO_SC") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "14c4" Then
                                If Not (GetValidateValue("PBP_B14C_BENDESC_AMO_MHC") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "14c5" Then
                                If Not (GetValidateValue("PBP_B14C_BENDESC_AMO_EDM") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "14c6" Then
                                If Not (GetValidateValue("PBP_B14C_BENDESC_AMO_TM") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "14c7" Then
                                If Not (GetValidateValue("PBP_B14C_BENDESC_AMO_RAT") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "14c8" Then
                                If Not (GetValidateValue("PBP_B14C_BENDESC_AMO_BSD") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "14c9" Then
                                If Not (GetValidateValue("PBP_B14C_BENDESC_AMO_CS") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "14c10" Then
                                If Not (GetValidateValue("PBP_B14C_BENDESC_AMO_ISA") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "14c11" Then
                                If Not (GetValidateValue("PBP_B14C_BENDESC_AMO_PRS") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "14c12" Then
                                If Not (GetValidateValue("PBP_B14C_BENDESC_AMO_MNT") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "14c13" Then
                                If Not (GetValidateValue("PBP_B14C_BENDESC_AMO_IMR") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "14c14" Then
                                If Not (GetValidateValue("PBP_B14C_BENDESC_AMO_RP") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "14c15" Then
                                If Not (GetValidateValue("PBP_B14C_BENDESC_AMO_WIG") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "14c16" Then
                                If Not (GetValidateValue("PBP_B14C_BENDESC_AMO_WM") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "14c17" Then
                                If Not (GetValidateValue("PBP_B14C_BENDESC_AMO_AT") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "14c18" Then
                                ' From 14c18 onward, the field names have no AMO segment. The
                                ' strings must match the field names that GetValidateValue accepts
                                ' exactly.
                                If Not (GetValidateValue("PBP_B14C_BENDESC_THP_MSG") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "14c19" Then
                                If Not (GetValidateValue("PBP_B14C_BENDESC_ADCS") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "14c20" Then
                                If Not (GetValidateValue("PBP_B14C_BENDESC_HBPC") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "14c21" Then
                                If Not (GetValidateValue("PBP_B14C_BENDESC_IHSS") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "14c22" Then
                                If Not (GetValidateValue("PBP_B14C_BENDESC_SCE") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "16a1" Then
                                ' 16a codes read B16A fields and 16b codes read B16B fields. Two
                                ' of these suffixes also appear in other sections under different
                                ' prefixes.
                                If Not (GetValidateValue("PBP_B16A_BENDESC_AMO_OE") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "16a2" Then
                                If Not (GetValidateValue("PBP_B16A_BENDESC_AMO_PC") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "16a3" Then
                                If Not (GetValidateValue("PBP_B16A_BENDESC_AMO_FT") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "16a4" Then
                                If Not (GetValidateValue("PBP_B16A_BENDESC_AMO_DX") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "16b1" Then
                                If Not (GetValidateValue("PBP_B16B_BENDESC_AMO_ES") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "16b2" Then
                                If Not (GetValidateValue("PBP_B16B_BENDESC_AMO_DS") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "16b3" Then
                                If Not (GetValidateValue("PBP_B16B_BENDESC_AMO_RS") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "16b4" Then
                                If Not (GetValidateValue("PBP_B16B_BENDESC_AMO_END") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "16b5" Then
                                If Not (GetValidateValue("PBP_B16B_BENDESC_AMO_PERI") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "16b6" Then
                                If Not (GetValidateValue("PBP_B16B_BENDESC_AMO_EXT") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "16b7" Then
                                If Not (GetValidateValue("PBP_B16B_BENDESC_AMO_POO") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "17a1" Then
                                ' 17a codes read B17A fields. 17b codes read B17B fields.
                                If Not (GetValidateValue("PBP_B17A_BENDESC_AMO_REX") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "17a2" Then
                                If Not (GetValidateValue("PBP_B17A_BENDESC_AMO_OTHER") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "17b1" Then
                                If Not (GetValidateValue("PBP_B17B_BENDESC_AMO_CL") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "17b2" Then
                                If Not (GetValidateValue("PBP_B17B_BENDESC_AMO_EGI") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "17b3" Then
                                If Not (GetValidateValue("PBP_B17B_BENDESC_AMO_EGS") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "17b4" Then
                                If Not (GetValidateValue("PBP_B17B_BENDESC_AMO_EGF") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "17b5" Then
                                If Not (GetValidateValue("PBP_B17B_BENDESC_AMO_UPG") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "18a1" Then
                                If Not (GetValidateValue("PBP_B18A_BENDESC_AMO_RHT") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "18a2" Then
                                If Not (GetValidateValue("PBP_B18A_BENDESC_AMO_FHA") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "18b2" Then
                                If Not (GetValidateValue("PBP_B18B_BENDESC_AMO_IE") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "18b3" Then
                                If Not (GetValidateValue("PBP_B18B_BENDESC_AMO_OE") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "18b4" Then
                                If Not (GetValidateValue("PBP_B18B_BENDESC_AMO_OTE") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            ElseIf GroupCatName = "18b1" Then
                                If Not (GetValidateValue("PBP_B18B_BENDESC_AMO_AT") & vbNullString = "2") Then
                                    NeedsEdit = True
                                End If
                            End If
                            ' Exit For leaves only the inner category loop. Remaining query rows
                            ' are still read, but HasAnswer stays "YES".
                            If NeedsEdit Then
                                HasAnswer = "YES"
                                Exit For
                            End If
                        End If
                    Next
                    Next
                End If
                ' Released only when the query and checks finish. If they throw, the Catch block
                ' clears the reference instead.
                x.Dispose()
                ' The status changes run only after a failed category check, not after a query
                ' error.
                If HasAnswer = "YES" Then
                    myresult = False
                    ' Filters on public_de_squishid rather than the QID used in the query. The
                    ' update changes STATUS_B19 to "2" only on rows where it is currently '3'.
                    Call Transaction.SaveSQLToDBRaw(basPBPShare.PBPDataConn, "PBP", " qid = '" & Replace(de_public.public_de_squishid, "'", "''") & "' and status_B19 = '3' ", "STATUS_B19", "2")
                    ' Runs independently of the previous update. A row with status_a '4' drops to
                    ' "3" even when its STATUS_B19 was not '3'.
                    Call Transaction.SaveSQLToDBRaw(basPBPShare.PBPDataConn, "PBP", " qid = '" & Replace(de_public.public_de_squishid, "'", "''") & "' and status_a = '4' ", "STATUS_A", "3")

                End If
            Catch ex As Exception
                ' An exception counts as a failed validation, so callers see False. The status
                ' columns are left unchanged.
                x = Nothing
                myresult = False
                Call MsgBox("Error validating VBID 19 Category selections " & Err.Description)
            End Try

            ' Assigning to the function name sets the return value.
            ValidateVBID = myresult
    End Function
''' <summary>
''' Adds a warning to ErrorCollection for each package and category where the category appears in
''' the exempt list but not in the additional list. It reads every package row for the current QID
''' from PBPB19_4_VBID. The locvars argument is passed through to Fill_Warn_Array.
''' </summary>
Public Sub ValidateB19BCategorySections(ByVal locvars As Collection, ByRef ErrorCollection As Collection)


        Dim ListDataObj As System.Data.DataSet = Nothing
        Dim myloop, myloop2 As Integer
        Dim AGroupName() As String
        AGroupName = Nothing
        Dim AGroup() As String
        AGroup = Nothing
        Dim i, numAGNCats As Integer
        Dim GroupName As String = vbNullString
        Dim AGN As String = Nothing
        Dim AGEX As String = Nothing
        '***** Exclusive Category Validations *****
        Call Load_Services_B19_SubCat("PBP_B19B_ADD_NMC_BENDESC_CATS", AGroupName, AGroup)
        ' Highest index of AGroup. Codes are read from AGroup(1) to this index, and each code's
        ' name is read from AGroupName one position lower.
        numAGNCats = UBound(AGroup)

        Try
            ' val() orders the group ids as numbers, so package "2" is reported before package
            ' "10".
            ListDataObj = Transaction.OpenRecordset("select PBP_VBID_GROUP_ID,  PBP_B19B_ADD_NMC_BENDESC_CATS, PBP_B19B_ADD_EXEMPT_NMC_CATS  from PBPB19_4_VBID where QID = '" & Replace(GetValidateValue("QID"), "'", "''") & "' order by val(PBP_VBID_GROUP_ID) ", de_public.public_de_vbidconn)
            If ListDataObj.Tables("BASE").Rows.Count > 0 Then
            For myloop = 0 To ListDataObj.Tables("BASE").Rows.Count - 1 'read all records 
                GroupName = Trim(ListDataObj.Tables("BASE").Rows(myloop)("PBP_VBID_GROUP_ID") & vbNullString)
                ' The leading ';' lets the first stored entry be found with the same ";code;"
                ' pattern as the others. For example, "13a;14b;" becomes ";13a;14b;".
                AGN = ";" & Trim(ListDataObj.Tables("BASE").Rows(myloop)("PBP_B19B_ADD_NMC_BENDESC_CATS") & vbNullString)
                AGEX = ";" & Trim(ListDataObj.Tables("BASE").Rows(myloop)("PBP_B19B_ADD_EXEMPT_NMC_CATS") & vbNullString)
                ' A package is checked only when its exempt list holds at least one entry. A blank
                ' column becomes just ";" after the prefix. With an empty additional list, every
                ' exempt category is reported.
                If AGEX <> vbNullString And AGEX <> ";" Then
                    'Check all group Add NMC Categories
                    For i = 1 To numAGNCats
                        ' A category is reported when it appears in the exempt list but not in the
                        ' additional list. For example, additional ";13a;" with exempt ";13a;14b;"
                        ' reports only 14b. The message takes the category name from AGroupName(i
                        ' - 1) and appends errsubservcats with "Base 1" changed to "B-19b Base 1".
                        If Not AGN.Contains(";" & AGroup(i) & ";") And AGEX.Contains(";" & AGroup(i) & ";") Then
                            'this category is only included in the exempt categories, not the additional services categories so throw an error if it is not already there in B19 B 1
                            Call Fill_Warn_Array(locvars, "PBP_B19B_ADD_EXEMPT_NMC_CATS", "19b - Package " & GroupName & " - " & Trim(AGroupName(i - 1)) & errsubservcats.Replace("Base 1", "B-19b Base 1"), errormsgtype, ErrorCollection, "19b - Package " & GroupName)
                        End If
                    Next
                End If
            Next
        End If
            ' Released only when every package row has been read. An exception skips this line and
            ' goes to the Catch block.
            ListDataObj.Dispose()
        Catch ex As Exception
            ' Warnings added before the error stay in ErrorCollection. The remaining packages are
            ' not checked, and the error is not passed to the caller.
            Call MsgBox("Error validating VBID 19 Category selections " & Err.Description)
        End Try
    End Sub


End Module
