Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.VisualBasic.FileIO.FileSystem

Partial Module basPBPDataIntegrity
    ''' <summary>
    ''' Brings one plan's section statuses and benefit data into line with the new plan data. The
    ''' BASE row at CurrentARow is edited in place, and each status change is also written to pbp
    ''' for the same qid so the two stay in step. fromWhere "COPYPLAN" keeps most entered data.
    ''' Returns True on completion.
    ''' </summary>
    Public Function HPMSSynchPlanTypes(ByRef arecset As DataSet, ByVal fromWhere As String, ByVal CurrentARow As Integer, ByVal oldPlanData As clsPlan, ByVal NewPlanData As clsPlan) As Boolean
        'This function will checkl values for matches with the new plan type.
        '  if there is nothing in the new plan type for a section then all data is deleted.
        '  if the new plan type does not match to the one that the data was entered for then
        '      the data is not deleted but re-set to be entered again.
        Dim rsCPBP As DataSet
        Dim cc As Integer
        Dim sqlCmd As String

        Dim qid As String = NewPlanData.QID


        ' The adapter added here is released by CloseOpenAdapters before the function returns.
        DataAdapters.Add(OpenAdapter(PBPDataConn))

        ' Options come from the new plan, so every section decision below follows the new plan
        ' type. A value of 2 is treated as the section not applying and leads to its data being
        ' cleared.
        CurrentPlanOptions = LoadPlanOptions(NewPlanData)
        ' Cached standard-bid data is dropped before any section is refilled from standard bid
        ' further down.
        If publicData.Contains(CacheLookup.STANDARDBIDDATA, {qid}) Then publicData(CacheLookup.STANDARDBIDDATA).Clear()
        '  If 'multiple plans' flags are turned off for a section then all data is going to be deleted.  (All but sec D.  (If mult_d has no effect on sec D data)
        '  If the 'multiple plans' flags are turned on for a section but the plantypes don't match then
        '  plan needs to be gone through by section and identified as Complete, etc. based on
        '  whether the 'status flag' in that section equals 1 or not, or whether the standard
        '  bid stuff is being used.
        '  This will be done as an aid to the user.
        If arecset.Tables("BASE").Rows(CurrentARow).Item("status_a") = "4" Then
            ' The InStr test is a membership check on the option value: "1" becomes ";1" and "3"
            ' becomes ";3", both found inside ";1;3;", so options 1 and 3 pass. Every section
            ' below uses the same test.
            If InStr(1, ";" & 1 & ";" & 3 & ";", ";" & Trim(CurrentPlanOptions("section_a") & vbNullString)) > 0 Then
                arecset.Tables("BASE").Rows(CurrentARow).Item("status_a") = "3"
                ' A section A status of "4" is reset to "3" when section A applies under the new
                ' options.
                SaveSQLToDBRaw(PBPDataConn, "pbp", "qid = '" & Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString) & "'", "STATUS_A", "3")
            End If
        End If

        If fromWhere = "COPYPLAN" Then
        Else
            ' COPYPLAN keeps the Platino fields. Any other caller clears them according to the old
            ' and new PLATINO_FLAG.
            Clear_WKA_Platino_Fields(qid, oldPlanData.PLATINO_FLAG, NewPlanData.PLATINO_FLAG, "", "", False)
        End If

        '  Certain parts of the check for multiple plan types are going
        '    to differ from section to section.  We can probably trick
        '    it into sbeing the same, but the doing of it will be
        '    the tedious part.
        For cc = 1 To 20
            '  First do the status flag stuff.

            If InStr(1, ";" & 1 & ";" & 3 & ";", ";" & Trim(CurrentPlanOptions("section_b" & Trim(Str(cc))) & vbNullString)) > 0 And
               Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("status_b" & Trim(Str(cc))) & vbNullString) = vbNullString Then
                ' Str puts a leading space before a positive number, e.g. Str(7) is " 7", so Trim
                ' is needed to build names such as "status_b7". This branch runs only for a
                ' section that applies and has no status yet: standard bid "1" marks it "3",
                ' anything else "1".
                If NewPlanData.StandardBid_B = "1" Then
                    arecset.Tables("BASE").Rows(CurrentARow).Item("status_b" & Trim(Str(cc))) = "3"
                    SaveSQLToDBRaw(PBPDataConn, "pbp", "qid = '" &
                                                         Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString) &
                                                         "'",
                                   "status_b" & Trim(Str(cc)), "3")
                Else
                    arecset.Tables("BASE").Rows(CurrentARow).Item("status_b" & Trim(Str(cc))) = "1"
                    SaveSQLToDBRaw(PBPDataConn, "pbp", "qid = '" &
                                                         Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString) &
                                                         "'",
                                   "status_b" & Trim(Str(cc)), "1")
                End If
            ElseIf (CurrentPlanOptions("section_b" & Trim(Str(cc))) = 2 And
                Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("status_b" & Trim(Str(cc))) & vbNullString) <> vbNullString) Then

                ' Option 2 with a status already set means data exists for a section the new
                ' options drop, so it is cleared and the status nulled. A section that never had a
                ' status is left alone.
                Clear_WKB_Fields(cc, Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString))

                arecset.Tables("BASE").Rows(CurrentARow).Item("status_b" & Trim(Str(cc))) = DBNull.Value
                SaveSQLToDBRaw(PBPDataConn, "pbp", "qid = '" &
                                                     Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString) &
                                                     "'",
                               "status_b" & Trim(Str(cc)), Nothing)

            End If

            ' B19 never takes part in the standard-bid refill or reset below.
            If cc <> 19 Then
                ' With standard bid "1" in force, a change to it or to the auth or referral
                ' categories wipes the section before StandaardBid_Populate fills it, so no
                ' entered values remain beside the standard ones. The status becomes "3".
                If InStr(1, ";" & 1 & ";" & 3 & ";", ";" & Trim(CurrentPlanOptions("section_b" & Trim(Str(cc))) & vbNullString)) > 0 And (NewPlanData.StandardBid_B <> oldPlanData.StandardBid_B Or
                    NewPlanData.AuthCats_B <> oldPlanData.AuthCats_B Or
                    NewPlanData.RefCats_B <> oldPlanData.RefCats_B) And
                    NewPlanData.StandardBid_B = "1" Then

                    Clear_WKB_Fields(cc, Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString))

                    StandaardBid_Populate(qid, NewPlanData.PlanType, "B" & Trim(Str(cc)), NewPlanData.NetworkFlag)
                    arecset.Tables("BASE").Rows(CurrentARow).Item("status_b" & Trim(Str(cc))) = "3"
                    SaveSQLToDBRaw(PBPDataConn, "pbp", "qid = '" &
                                                         Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString) &
                                                         "'",
                                   "status_b" & Trim(Str(cc)), "3")

                ElseIf InStr(1, ";" & 1 & ";" & 3 & ";", ";" & Trim(CurrentPlanOptions("section_b" & Trim(Str(cc))) & vbNullString)) > 0 And
                    NewPlanData.StandardBid_B <> oldPlanData.StandardBid_B And
                    (NewPlanData.StandardBid_B = "2") And fromWhere <> "COPYPLAN" Then

                    ' Switching standard bid to "2" wipes what the standard bid filled in and sets
                    ' the section back to "1". This is skipped on COPYPLAN so the copied data
                    ' stays.
                    Clear_WKB_Fields(cc, Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString))

                    arecset.Tables("BASE").Rows(CurrentARow).Item("status_b" & Trim(Str(cc))) = "1"
                    SaveSQLToDBRaw(PBPDataConn, "pbp", "qid = '" &
                                                         Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString) &
                                                         "'",
                                   "status_b" & Trim(Str(cc)), "1")
                End If

            End If

            '  Now check for the Auth/Ref stuff.
            If fromWhere = "COPYPLAN" Then
                ' Only COPYPLAN reaches these per-section clears. Because of the Or, they also run
                ' for a section whose option is not 1 or 3 whenever standard bid "1" is set.
                If InStr(1, ";" & 1 & ";" & 3 & ";", ";" & Trim(CurrentPlanOptions("section_b" & Trim(Str(cc))) & vbNullString)) > 0 Or
                NewPlanData.StandardBid_B = "1" Then
                    Clear_WKB_Auth_Refer_Fields(Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString), oldPlanData.PlanType, NewPlanData.PlanType, Trim(Str(cc)))


                    'clear custom fields
                    Clear_WKB4_Urgent_Fields(Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString), oldPlanData.PlanType, NewPlanData.PlanType, Trim(Str(cc)), oldPlanData.NetworkFlag, NewPlanData.NetworkFlag)
                    Clear_WKB_MSADemo_AMO_Mandatory_Fields(qid, Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString), oldPlanData.PlanType, NewPlanData.PlanType, Trim(Str(cc)))
                    Clear_WKB_RPPO_Deductible_Fields(qid, Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString), oldPlanData.PlanType, NewPlanData.PlanType, Trim(Str(cc)))

                    'for part D converions  '5/08/2017
                    Clear_WKB_Custom_Fields(qid, oldPlanData.PlanType, NewPlanData.PlanType, Trim(Str(cc)), oldPlanData.Contract_PartD_Flag, NewPlanData.Contract_PartD_Flag, oldPlanData.SpecialNeedsType, NewPlanData.SpecialNeedsType)

                End If
            End If
        Next cc

        '   SECTION B15
        If CurrentPlanOptions("section_b15") = 2 Then
            'remove part d optional benefit records
            If fromWhere = "COPYPLAN" Then
            Else
                ' B15 data is kept on COPYPLAN.
                Clear_WKB_B15_Fields(qid)
            End If
        End If

        ' Plan types "18" and "19" keep B20 data on COPYPLAN. Every other plan type loses it
        ' whenever section_b20 is 2, copy or not.
        If CurrentPlanOptions("section_b20") = 2 Then
            'remove part d optional benefit records
            If NewPlanData.PlanType = "18" Or NewPlanData.PlanType = "19" Then
                If fromWhere = "COPYPLAN" Then
                Else
                    Clear_WKB_B20_fields(qid)
                End If
            Else
                Clear_WKB_B20_fields(qid)
            End If


        End If

        '  Go through each section seeing if there is a the make sure that
        '    the status is available when it is supposed to be.
        '    (We're working on a copy of the original array subset which
        '    is subsequently updated at the end of this routine, and then re-gotten
        '    at the start of the next run through).
        If InStr(1, ";" & 1 & ";" & 3 & ";", ";" & Trim(CurrentPlanOptions("section_c_oon") & vbNullString)) > 0 And
           Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("status_c") & vbNullString) = vbNullString Then
            ' status_c is shared by OON, POS and VT_US. Whichever block finds it empty first fills
            ' it, and the in-memory row is updated at once. The later blocks then see it set and
            ' skip the status write and the clears nested under it.
            If NewPlanData.StandardBid_C = "1" Then
                arecset.Tables("BASE").Rows(CurrentARow).Item("status_c") = "3"
                SaveSQLToDBRaw(PBPDataConn, "pbp", "qid = '" &
                                                     Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString) &
                                                     "'",
                               "STATUS_C", "3")
            Else
                arecset.Tables("BASE").Rows(CurrentARow).Item("status_c") = "1"
                SaveSQLToDBRaw(PBPDataConn, "pbp", "qid = '" &
                                                     Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString) &
                                                     "'",
                               "STATUS_C", "1")
            End If
            If oldPlanData.StandardBid_C <> "2" And
               NewPlanData.StandardBid_C = "2" Then
                Clear_WKC_Fields(Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString), "OON")
            End If
            If oldPlanData.SpecialNeedsType <> NewPlanData.SpecialNeedsType And
               NewPlanData.StandardBid_C <> "1" Then
                ' Only the stored row changes here, and the WHERE leaves a "1" status alone. The
                ' in-memory status_c keeps its old value for the network-flag check further down.
                SaveSQLToDBRaw(PBPDataConn, "pbp", "qid = '" & Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString) & "' and Status_c <> '1' ", "status_c", "2")
            End If
        ElseIf CurrentPlanOptions("section_c_oon") = 2 Then
            ' On COPYPLAN a changed standard bid keeps the data. Otherwise the clear runs unless
            ' standard bid stays "1": (changed And new = "1") Or new <> "1" is false only when old
            ' = new = "1".
            If (NewPlanData.StandardBid_C <> oldPlanData.StandardBid_C) And
                fromWhere = "COPYPLAN" Then
            Else
                If (oldPlanData.StandardBid_C <> NewPlanData.StandardBid_C And
                       NewPlanData.StandardBid_C = "1") Or NewPlanData.StandardBid_C <> "1" Then
                    '  Plan type is the only thing that can change.  If anything else is
                    '    changed then the whole process is thwarted.  No more auth/urgent care data.
                    Clear_WKC_Fields(Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString), "OON")

                End If
            End If
        End If


        '  Do part C the same way.
        If InStr(1, ";" & 1 & ";" & 3 & ";", ";" & Trim(CurrentPlanOptions("section_c_pos") & vbNullString)) > 0 And
           Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("status_c") & vbNullString) = vbNullString Then
            If NewPlanData.StandardBid_C = "1" Then
                arecset.Tables("BASE").Rows(CurrentARow).Item("status_c") = "3"
                SaveSQLToDBRaw(PBPDataConn, "pbp", "qid = '" &
                                                     Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString) &
                                                     "'",
                               "STATUS_C", "3")
            Else
                arecset.Tables("BASE").Rows(CurrentARow).Item("status_c") = "1"
                SaveSQLToDBRaw(PBPDataConn, "pbp", "qid = '" &
                                                     Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString) &
                                                     "'",
                               "STATUS_C", "1")
            End If
            If oldPlanData.StandardBid_C <> "2" And
               NewPlanData.StandardBid_C = "2" Then
                Clear_WKC_Fields(Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString), "POS")
            End If
            If oldPlanData.SpecialNeedsType <> NewPlanData.SpecialNeedsType And
               NewPlanData.StandardBid_C <> "1" Then
                SaveSQLToDBRaw(PBPDataConn, "pbp", "qid = '" & Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString) & "' and Status_c <> '1' ", "status_c", "2")
            End If
        ElseIf CurrentPlanOptions("section_c_pos") = 2 Then
            ' Same rule as for OON.
            If (NewPlanData.StandardBid_C <> oldPlanData.StandardBid_C) And
                fromWhere = "COPYPLAN" Then
            Else
                If (oldPlanData.StandardBid_C <> NewPlanData.StandardBid_C And
                       NewPlanData.StandardBid_C = "1") Or NewPlanData.StandardBid_C <> "1" Then
                    '  Plan type is the only thing that can change.  If anything else is
                    '    changed then the whole process is thwarted.  No more auth/urgent care data.
                    Clear_WKC_Fields(Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString), "POS")

                End If
            End If
        End If


        '  Do part C the same way.
        If InStr(1, ";" & 1 & ";" & 3 & ";", ";" & Trim(CurrentPlanOptions("section_c_vt_us") & vbNullString)) > 0 And
           Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("status_c") & vbNullString) = vbNullString Then
            If NewPlanData.StandardBid_C = "1" Then
                arecset.Tables("BASE").Rows(CurrentARow).Item("status_c") = "3"
                SaveSQLToDBRaw(PBPDataConn, "pbp", "qid = '" &
                                                     Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString) &
                                                     "'",
                               "STATUS_C", "3")
            Else
                arecset.Tables("BASE").Rows(CurrentARow).Item("status_c") = "1"
                SaveSQLToDBRaw(PBPDataConn, "pbp", "qid = '" &
                                                     Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString) &
                                                     "'",
                               "STATUS_C", "1")
            End If
            If oldPlanData.StandardBid_C <> "2" And
               NewPlanData.StandardBid_C = "2" Then
                Clear_WKC_Fields(Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString), "VT_US")
            End If
        ElseIf CurrentPlanOptions("section_c_vt_us") = 2 Then
            ' Same rule as for OON.
            If (NewPlanData.StandardBid_C <> oldPlanData.StandardBid_C) And
                fromWhere = "COPYPLAN" Then
            Else
                If (oldPlanData.StandardBid_C <> NewPlanData.StandardBid_C And
                       NewPlanData.StandardBid_C = "1") Or NewPlanData.StandardBid_C <> "1" Then
                    '  Plan type is the only thing that can change.  If anything else is
                    '    changed then the whole process is thwarted.  No more auth/urgent care data.
                    Clear_WKC_Fields(Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString), "VT_US")

                End If
            End If
        End If

        '  Do part C the same way.
        If CurrentPlanOptions("section_c_vt_us") = 2 Then
            ' Same condition as the VT_US option-2 block above. The two VT_US columns in PBPC are
            ' blanked only when a PBPC row exists for the plan.
            If (NewPlanData.StandardBid_C <> oldPlanData.StandardBid_C) And
                fromWhere = "COPYPLAN" Then
            Else
                If (oldPlanData.StandardBid_C <> NewPlanData.StandardBid_C And
                        NewPlanData.StandardBid_C = "1") Or NewPlanData.StandardBid_C <> "1" Then
                    '  Plan type is the only thing that can change.  If anything else is
                    '    changed then the whole process is thwarted.  No more auth/urgent care data.
                    rsCPBP = OpenRecordset("SELECT PBP_C_VT_US_MO,PBP_C_VT_US_YN FROM PBPC WHERE qid = '" & Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString) & "'", PBPDataConn, Nothing)
                    If rsCPBP.Tables("BASE").Rows.Count > 0 Then

                        SaveSQLToDBRaw(PBPDataConn, "PBPC", "qid = '" & _
                                                             Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString) _
                                                                    & "'", "PBP_C_VT_US_YN", Nothing)
                        SaveSQLToDBRaw(PBPDataConn, "PBPC", "qid = '" & _
                                                             Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString) _
                                                                    & "'", "PBP_C_VT_US_MO", Nothing)

                    End If
                    rsCPBP.Dispose()
                    rsCPBP = Nothing
                End If
            End If
        End If

        ' status_c is nulled only when all three C sub-options are 2. A single applicable
        ' sub-option keeps it.
        If CurrentPlanOptions("section_c_oon") = 2 And
           CurrentPlanOptions("section_c_pos") = 2 And
           CurrentPlanOptions("section_c_vt_us") = 2 Then
            arecset.Tables("BASE").Rows(CurrentARow).Item("status_c") = DBNull.Value
            SaveSQLToDBRaw(PBPDataConn, "pbp", "qid = '" &
                                                         Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString) &
                                                         "'",
                                   "STATUS_C", Nothing)
        End If

        'for part D copyplan,we do not want to clear the mandatory fields
        If fromWhere = "COPYPLAN" Then
        Else
            '  No CONTRACT PLAN ONLY.  ONLY ERASE MANDATORY PARTD STUFF FOR CONTRACT PART D PLANS
            '  If the status is anything other than blank then the user has 
            '    marked it complete.)
            'account for types C and D now all on 1 screen.  We are treating them separately here.

            If InStr(1, ";" & 1 & ";" & 3 & ";", ";" & Trim(CurrentPlanOptions("section_c_pos") & vbNullString)) > 0 Or
            InStr(1, ";" & 1 & ";" & 3 & ";", ";" & Trim(CurrentPlanOptions("section_c_vt_us") & vbNullString)) > 0 Then
                ' Runs when POS or VT_US applies, but not for OON alone.
                Clear_WKB_MSADemo_AMO_Mandatory_Fields(qid, Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString), oldPlanData.PlanType, NewPlanData.PlanType, "C")
            End If
            If InStr(1, ";" & 1 & ";" & 3 & ";", ";" & Trim(CurrentPlanOptions("section_c_oon") & vbNullString)) > 0 Then
                Clear_WKC_Custom_Fields(qid, oldPlanData.PlanType, NewPlanData.PlanType, "OON", oldPlanData.NetworkFlag, NewPlanData.NetworkFlag)
            End If
            If InStr(1, ";" & 1 & ";" & 3 & ";", ";" & Trim(CurrentPlanOptions("section_c_pos") & vbNullString)) > 0 Then
                Clear_WKC_Custom_Fields(qid, oldPlanData.PlanType, NewPlanData.PlanType, "POS", oldPlanData.NetworkFlag, NewPlanData.NetworkFlag)
            End If
            If InStr(1, ";" & 1 & ";" & 3 & ";", ";" & Trim(CurrentPlanOptions("section_c_vt_us") & vbNullString)) > 0 Then
                Clear_WKC_Custom_Fields(qid, oldPlanData.PlanType, NewPlanData.PlanType, "US", oldPlanData.NetworkFlag, NewPlanData.NetworkFlag)
            End If

            '  MUST ALSO DELETE FROM PBPD MANDATORY PARTD FOR CONTRACT PART D PLANS
            If InStr(1, ";" & 1 & ";" & 3 & ";", ";" & Trim(CurrentPlanOptions("section_d") & vbNullString)) > 0 Then
                Clear_WKD_Custom_Fields(qid, oldPlanData.PlanType, NewPlanData.PlanType, oldPlanData.NetworkFlag, NewPlanData.NetworkFlag, "", "")
            End If
            'if switching from MA to MA/PD and vice-a-versa then we need to check pbpd for data because the 
            ' the plan type changes from 800's to 50's or from 50's to 800's and our logic needs to key off plan types
            'the same procedure needs to be performed if going from PDP to a MA plan
            'rx part data
            If InStr(1, ";" & 1 & ";" & 3 & ";", ";" & Trim(CurrentPlanOptions("section_rx") & vbNullString)) > 0 Then
                Clear_WKRx_Custom_Fields(qid, oldPlanData.PlanType, NewPlanData.PlanType, NewPlanData.PLATINO_FLAG, False)
            End If
        End If
        '08/20/2014
        '  Automatically do plan type reconciliation for PBPC.
        '  Surrogate for main form "Unload" routine code, which we
        '    are working to get rid of.

        ReconcileSectionCWithPlanType(NewPlanData.PlanType, qid, NewPlanData.NetworkFlag)
        '
        '  Update status flag for part C if the network flag was
        '   changed from S to M or M to S
        If oldPlanData.NetworkFlag <> NewPlanData.NetworkFlag And Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("status_c") & vbNullString) = "3" And NewPlanData.StandardBid_C <> "1" Then

            ' This reads the in-memory status_c, so the database-only "2" writes made for a
            ' special-needs change above do not feed this test. A network flag change turns "3"
            ' into "2" unless standard bid "1" is set.
            arecset.Tables("BASE").Rows(CurrentARow).Item("status_c") = "2"
            SaveSQLToDBRaw(PBPDataConn, "pbp", "qid = '" &
                                                 Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString) &
                                               "'",
                           "STATUS_C", "2")

        End If

        '09/06/2013
        '  Now (using PBPC_OON ) check for PBPC needing creation
        If InStr(1, ";" & 1 & ";" & 3 & ";", ";" & Trim(CurrentPlanOptions("section_c_pos") & vbNullString)) > 0 Or
            InStr(1, ";" & 1 & ";" & 3 & ";", ";" & Trim(CurrentPlanOptions("section_c_oon") & vbNullString)) > 0 Or
            InStr(1, ";" & 1 & ";" & 3 & ";", ";" & Trim(CurrentPlanOptions("section_c_vt_us") & vbNullString)) > 0 Or
            NewPlanData.StandardBid_C = "1" Then

            ' Makes sure a PBPC row exists. Whenever the section C standard-bid fill below runs,
            ' StandardBid_C is "1", which meets this condition, so the row is already in place by
            ' then.
            rsCPBP = OpenRecordset("SELECT QID FROM pbpc WHERE qid = '" & Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString) & "'", PBPDataConn, Nothing)

            If rsCPBP.Tables("BASE").Rows.Count = 0 Then
                sqlCmd = "INSERT INTO PBPC (QID) " &
                          "VALUES ('" & Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString) & "')"
                TransactionExecute(PBPDataConn, sqlCmd)

            End If
            rsCPBP.Dispose()
            rsCPBP = Nothing

        End If
        'I've moved this because now it seems as though we are dependent on changing standard bid = 2
        'If the user changes from standard bid to standard bid that is not 1 or nothing then nothing needs to happen.
        'the data and status remain as is.  This function is responsible for handling fields that are 'dependent' on entered data


        If (NewPlanData.StandardBid_C <> oldPlanData.StandardBid_C Or
            NewPlanData.AuthCats_C <> oldPlanData.AuthCats_C Or
            NewPlanData.RefCats_C <> oldPlanData.RefCats_C) And
                NewPlanData.StandardBid_C = "1" Then

            '  Plan type is the only thing that can change.  If anything else is
            '    changed then the whole process is thwarted.  No more auth/urgent care data.
            'all we are going to do at this point is remove the data (later set it to empty)
            Clear_WKC_Fields(Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString), "OON")
            ' After all three sub-sections are cleared, the PBPC_OON and PBPC_POS rows for this
            ' qid are deleted too, so the standard-bid fill finds none left.
            Clear_WKC_Fields(Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString), "POS")
            Clear_WKC_Fields(Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString), "VT_US")
            sqlCmd = "DELETE FROM PBPC_OON WHERE QID='" & Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString) & "'"

            TransactionExecute(PBPDataConn, sqlCmd)
            sqlCmd = "DELETE FROM PBPC_POS WHERE QID='" & Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString) & "'"
            TransactionExecute(PBPDataConn, sqlCmd)

            ' Below will populate data from the standardId
            StandaardBid_Populate(qid, NewPlanData.PlanType, "C", NewPlanData.NetworkFlag)

            arecset.Tables("BASE").Rows(CurrentARow).Item("status_c") = "3"
            SaveSQLToDBRaw(PBPDataConn, "pbp", "qid = '" &
                                                 Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString) &
                                                 "'",
                               "STATUS_C", "3")

        ElseIf NewPlanData.StandardBid_C <> oldPlanData.StandardBid_C And NewPlanData.StandardBid_C = "2" Then
            '  Standard bid type changed - not to 1, clear section C status.
            If (InStr(1, ";" & 1 & ";" & 3 & ";", ";" & Trim(CurrentPlanOptions("section_c_pos") & vbNullString)) > 0 Or
            InStr(1, ";" & 1 & ";" & 3 & ";", ";" & Trim(CurrentPlanOptions("section_c_oon") & vbNullString)) > 0 Or
            InStr(1, ";" & 1 & ";" & 3 & ";", ";" & Trim(CurrentPlanOptions("section_c_vt_us") & vbNullString)) > 0) Then

                ' Reached when standard bid C changed to "2". An empty status becomes "1", "1"
                ' stays, and anything else becomes "2". When no C sub-option applies, the status
                ' is cleared instead. The three sub-section clears after this run in every case
                ' except COPYPLAN.
                If arecset.Tables("BASE").Rows(CurrentARow).Item("status_c") = Nothing Then
                    arecset.Tables("BASE").Rows(CurrentARow).Item("status_c") = "1"
                    SaveSQLToDBRaw(PBPDataConn, "pbp", "qid = '" &
                                                      Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString) &
                                                      "'",
                               "STATUS_C", "1")

                ElseIf Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("status_c") & vbNullString) = "1" Then
                    'don't change anything
                Else
                    arecset.Tables("BASE").Rows(CurrentARow).Item("status_c") = "2"
                    SaveSQLToDBRaw(PBPDataConn, "pbp", "qid = '" &
                                                         Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString) &
                                                         "'",
                                   "STATUS_C", "2")

                End If


            Else
                arecset.Tables("BASE").Rows(CurrentARow).Item("status_c") = Nothing
                SaveSQLToDBRaw(PBPDataConn, "pbp", "qid = '" &
                                                         Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString) &
                                                         "'",
                                   "STATUS_C", "")
            End If
            '  Plan type is the only thing that can change.  If anything else is
            '    changed then the whole process is thwarted.  No more auth/urgent care data.
            If fromWhere = "COPYPLAN" Then
            Else
                Clear_WKC_Fields(Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString), "OON")
                Clear_WKC_Fields(Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString), "POS")
                Clear_WKC_Fields(Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString), "VT_US")
            End If
        End If


        If CurrentPlanOptions("section_c_oon") = 2 And
           CurrentPlanOptions("section_c_pos") = 2 And
           CurrentPlanOptions("section_c_vt_us") = 2 And
           NewPlanData.StandardBid_C <> "1" Then
            ' With no C sub-option applying and no standard bid "1", the PBPC, PBPC_OON and
            ' PBPD_OON rows for this qid are deleted. The PBPC insert above needs the opposite of
            ' this condition, so a row inserted there is never deleted here in the same call.
            sqlCmd = "DELETE FROM PBPC WHERE QID='" & Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString) & "'"
            TransactionExecute(PBPDataConn, sqlCmd)

            sqlCmd = "DELETE FROM PBPC_OON WHERE QID='" & Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString) & "'"
            TransactionExecute(PBPDataConn, sqlCmd)

            sqlCmd = "DELETE FROM PBPD_OON WHERE QID='" & Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString) & "'"
            TransactionExecute(PBPDataConn, sqlCmd)

        End If


        If InStr(1, ";" & 1 & ";" & 3 & ";", ";" & Trim(CurrentPlanOptions("section_d") & vbNullString)) > 0 Then
            ' Standard bid "1" forces status_d to "3", whatever it held before.
            If NewPlanData.StandardBid_D = "1" Then
                arecset.Tables("BASE").Rows(CurrentARow).Item("status_d") = "3"
                SaveSQLToDBRaw(PBPDataConn, "pbp", "qid = '" &
                                                 Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString) &
                                                 "'",
                               "STATUS_D", "3")
            Else
                If Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("status_d") & vbNullString) = vbNullString Then
                    arecset.Tables("BASE").Rows(CurrentARow).Item("status_d") = "1"
                    SaveSQLToDBRaw(PBPDataConn, "pbp", "qid = '" &
                                                     Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString) &
                                                     "'",
                                   "STATUS_D", "1")
                Else
                    ' The in-memory value and the filtered UPDATE agree: a "1" stays "1", and any
                    ' other set status becomes "2".
                    If Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("status_d") & vbNullString) <> "1" Then
                        arecset.Tables("BASE").Rows(CurrentARow).Item("status_d") = "2"
                    End If

                    SaveSQLToDBRaw(PBPDataConn, "pbp", "qid = '" &
                                                      Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString) &
                                                       "' and status_d <> '1' ",
                                   "STATUS_D", "2")
                End If

            End If
            ' Only a move to standard bid "2" from another value clears D data here, and never on
            ' COPYPLAN.
            If oldPlanData.StandardBid_D <> "2" And
               NewPlanData.StandardBid_D = "2" Then
                'Standard bid 2 - reset everything.
                If fromWhere = "COPYPLAN" Then
                Else
                    'remove all flatvalue/dollars percent/amount and custom fields 8/28/2014
                    Clear_WKD_Fields(Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString))
                End If
            End If
            If oldPlanData.SpecialNeedsType <> NewPlanData.SpecialNeedsType And
               NewPlanData.StandardBid_D <> "1" Then
                SaveSQLToDBRaw(PBPDataConn, "pbp", "qid = '" & Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString) & "' and Status_d <> '1' ", "status_d", "2")

            End If
        ElseIf CurrentPlanOptions("section_d") = 2 Then
            If (NewPlanData.StandardBid_D <> oldPlanData.StandardBid_D) And
                fromWhere = "COPYPLAN" Then
            Else
                If (oldPlanData.StandardBid_D <> NewPlanData.StandardBid_D And
                        NewPlanData.StandardBid_D = "1") Or NewPlanData.StandardBid_D <> "1" Then

                    'remove all flatvalue/dollars percent/amount and custom fields 8/28/2014
                    Clear_WKD_Fields(Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString))
                End If
            End If
            ' status_d is nulled whenever section_d is 2, COPYPLAN included.
            arecset.Tables("BASE").Rows(CurrentARow).Item("status_d") = DBNull.Value
            SaveSQLToDBRaw(PBPDataConn, "pbp", "qid = '" &
                                                 Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString) &
                                                 "'",
                               "STATUS_D", Nothing)
        End If
        'handle standard bid status
        If NewPlanData.StandardBid_D <> oldPlanData.StandardBid_D And NewPlanData.StandardBid_D = "1" Then
            'remove all flatvalue/dollars percent/amount and custom fields 8/28/2014
            Clear_WKD_Fields(Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString))

            ' This block sits outside the section_d checks. A switch to standard bid "1" therefore
            ' clears, refills and marks D as "3" even when section_d is 2 and status_d was just
            ' nulled above.
            StandaardBid_Populate(qid, NewPlanData.PlanType, "D", NewPlanData.NetworkFlag)
            arecset.Tables("BASE").Rows(CurrentARow).Item("status_d") = "3"
            SaveSQLToDBRaw(PBPDataConn, "pbp", "qid = '" &
                                                 Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString) &
                                                 "'",
                               "STATUS_D", "3")
        Else
            'if they select standard bid =2 then clear the fields from standard bid 1 .... whether they select standard bid 2 for the first time or on copyplan
            If fromWhere <> "COPYPLAN" And NewPlanData.StandardBid_D = "2" And NewPlanData.StandardBid_D <> oldPlanData.StandardBid_D Then
                'remove all flatvalue/dollars percent/amount and custom fields 8/28/2014
                Clear_WKD_Fields(Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString))
            End If
        End If

        '08/30/2013
        If fromWhere = "COPYPLAN" Then
        Else
            ' All functionality will be the same.  only difference now, gets called when the user leaves the section
            ' We will simply pass qid and ARow and take the code out of Unload in the screen.
            ReconcileSectionDWithPlanType(oldPlanData.PlanType, NewPlanData.PlanType, oldPlanData.NetworkFlag, CurrentPlanOptions, qid, oldPlanData.PBP_C_POS_BENDESC_AMO, NewPlanData.StandardBid_D)
        End If

        If InStr(1, ";" & 1 & ";" & 3 & ";", ";" & Trim(CurrentPlanOptions("section_rx") & vbNullString)) > 0 And
           Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("status_rx") & vbNullString) = vbNullString Then
            ' Rx has no standard bid, so a newly applicable section starts at "1". Option 2 clears
            ' the Rx data and nulls status_rx.
            arecset.Tables("BASE").Rows(CurrentARow).Item("status_rx") = "1"
            SaveSQLToDBRaw(PBPDataConn, "pbp", "qid = '" & _
                                                 Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString) & _
                                               "'", "STATUS_RX", "1")
        ElseIf CurrentPlanOptions("section_rx") = 2 Then
            Clear_WKMRX_Fields(Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString))
            arecset.Tables("BASE").Rows(CurrentARow).Item("status_rx") = DBNull.Value
            SaveSQLToDBRaw(PBPDataConn, "pbp", "qid = '" & _
                                                 Trim(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString) & _
                                               "'", "STATUS_RX", Nothing)
        End If

        ' Called after every section status above has been written.
        SetPBPPlanCompletionStatus(arecset.Tables("BASE").Rows(CurrentARow).Item("qid") & vbNullString, True)

        ' COPYPLAN_A is recognised only here. Every other check compares with "COPYPLAN" alone, so
        ' COPYPLAN_A takes the non-copy paths everywhere else in this function.
        If fromWhere = "COPYPLAN" Or fromWhere = "COPYPLAN_A" Then
        Else
            '12/16/2013
            'if toggling the part D switch go right to BPT bringing in part D optional plans                        
            If oldPlanData.PartD_YN <> NewPlanData.PartD_YN And NewPlanData.PartD_YN = "1" Then
                ' BPT processing starts only when Part D was switched on in this change ("1" now,
                ' different before) and require_bpt is 1 or 3.
                If InStr(1, ";" & 1 & ";" & 3 & ";", ";" & Trim(CurrentPlanOptions("require_bpt") & vbNullString)) > 0 Then
                    basBPT.ProcessBPTs(True, qid, NewPlanData.PlanType, NewPlanData.PartD_YN, NewPlanData.EGWP, CurrentPlanOptions)
                End If
            End If
        End If
        HPMSSynchPlanTypes = True
        CloseOpenAdapters()
        Return HPMSSynchPlanTypes
        Exit Function

ErrorHandler:
        If ShowErrors Then
            MsgBox("An error occurred in HPMSSynchPlanTypes.  Please see your System Administrator." & vbCrLf & vbCrLf &
                   "Error is:  " & Err.Description)
            Resume Next
        Else
            Resume Next
        End If

        CloseOpenAdapters()
        Return HPMSSynchPlanTypes
    End Function

End Module
