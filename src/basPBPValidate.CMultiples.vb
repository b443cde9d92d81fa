' Checks the benefit groups of a plan's out-of-network and point-of-service grouping screens and
' records each rule breach as a warning through Fill_Warn_Array into the caller's error
' collection. The one routine first reads plan-level flags. Then, depending on the screen name
' passed in, it loads that screen's group rows for the current QID in numeric group order and
' walks each row's semicolon-terminated category lists. Codes already claimed by an earlier group
' are kept in ByRef accumulators that the caller owns, so a code repeated in a later group, or in
' a later call that reuses the same accumulators, is reported as a duplicate. Errors raised after
' the handler is armed all go to one label, which either shows a message box or resumes at the
' next statement.
Imports PBP2022.Share


Partial Module basPBPValidate

#Region "Validations Plan-Wide Benefit Group"

#Region "Plan-Wide Benefit Group"
    ''' <summary>
    ''' Validates one grouping screen. Only "oon3_1a" and "posgrp" run group checks; any other name
    ''' does nothing beyond the opening plan-level reads. MasterMCOONCats and MasterNMCOONCats
    ''' collect OON MC and NMC codes. MasterCCatList must have at least two elements: index 0
    ''' collects POS MC codes and index 1 collects POS NMC codes. Each accumulator is a
    ''' ';'-terminated list such as "4a;7b;", and entries are only appended, never removed.
    ''' </summary>
    Private Sub ValidateC_Multiples(ByVal locvars As Collection, ByRef ErrorCollection As Collection, ByVal group_screenname As String, ByRef MasterMCOONCats As String, ByRef MasterNMCOONCats As String, ByRef MasterCCatList() As String)
        ' i walks group rows and b walks split category arrays. DRS holds the current row's MC
        ' codes and ARS its NMC codes; both are overwritten on every row.
        Dim i As Integer, CMC_BenCats As String = Nothing, CNMC_BenCats As String = Nothing, PlanType As String, DRS() As String = Nothing, ARS() As String = Nothing, NetworkFlag As String = Nothing
        Dim RsB5 As DataSet = Nothing, CoinsMin As String, CoinsMax As String, RowSpecial As Boolean, b As Integer = Nothing
        Dim DS_base As DataSet = Nothing, Base1DS As DataSet = Nothing
        Dim base_100_val As String = Nothing
        Dim Base7_2_BENDESC As String = Nothing

        ' Reads two plan-level flags that the NMC enhanced-benefit checks need further down.
        ' MRX_B_HI_YN alone decides category "15", and PBP_B7J_BENDESC_YN gives category "14c7" a
        ' second way to pass. The QID is placed in the SQL literal with its single quotes doubled.
        DS_base = OpenRecordset("select MRX_B_HI_YN,PBP_B7J_BENDESC_YN  from pbpB15 a, pbpb7_2 b where a.qid=b.qid and a.QID = '" & Replace(GetValidateValue("QID"), "'", "''") & "'", de_public.public_de_dataconn, Nothing)

        ' If no joined row exists, both values stay Nothing, which compares unequal to "1".
        ' Category "15" is then always flagged, and "14c7" can be cleared only by its Section B
        ' field.
        If DS_base.Tables("BASE").Rows.Count > 0 Then
            ' Appending vbNullString turns a DBNull column into an empty string before Trim. The
            ' routine uses this pattern for every column it reads.
            base_100_val = Trim(DS_base.Tables("BASE").Rows(0)("MRX_B_HI_YN") & vbNullString)
            Base7_2_BENDESC = Trim(DS_base.Tables("BASE").Rows(0)("PBP_B7J_BENDESC_YN") & vbNullString)
        End If
        ' Only the two strings are kept, so the dataset is released at once.
        DS_base.Dispose()



        ' Only an exact "1" counts. SNPFlag is used only to exempt category "14b" from the NMC
        ' enhanced-benefit check.
        Dim SNPFlag As Boolean = Trim(GetValidateValue("PBP_A_SPECIAL_NEED_FLAG")) = "1"

        '-------Out of network Group----------------
        On Error GoTo L0

        ' Test for emptyness in other fields in the grouping screen  
        If group_screenname = "oon3_1a" Then
            ' Maps each OON sub-service code to the display text used in warnings. Looking up a
            ' code that is not a key raises an exception, which is sent to L0.
            Dim CMC_OONCV_Cats As Dictionary(Of String, String) = Load_Services_SubCat("PBP_C_OON_OUT_MC_BENDESC_CATS", True)
            Dim CNMC_OONCV_Cats As Dictionary(Of String, String) = Load_Services_SubCat("PBP_C_OON_NMC_BENDESC_CATS", True)
            ' PlanType and NetworkFlag are compared as trimmed text, so a plan type stored as "4"
            ' would not match "04".
            PlanType = Trim(GetValidateValue("PBP_A_PLAN_TYPE"))
            NetworkFlag = Trim(GetValidateValue("PBP_A_NETWORK_FLAG"))
            ' RowSpecial is set only for special-need plan type "3"; otherwise it keeps its
            ' default of False. It causes the 13g warning for all other plans, and it limits the
            ' 13g enhanced-benefit test to these plans.
            If Trim(GetValidateValue("PBP_A_SPECIAL_NEED_PLAN_TYPE")) = "3" Then
                RowSpecial = True
            End If
            ' Starts False and is only ever set True, by any group whose benefit-type string
            ' qualifies.
            Dim Has_MOON_Ben As Boolean = False
            Dim MCOON, NMCOON As String

            ' These base-screen selections are the allowed sets for group codes. The MC list is
            ' trimmed below; the NMC list is used as read.
            MCOON = Trim(GetValidateValue("PBP_C_OON_MC_BENDESC_CATS"))
            NMCOON = Trim(GetValidateValue("PBP_C_OON_NMC_BENDESC_CATS"))

            'Added Section B.3-1 answers on 8-20-2020 for AHPP-182
            If MCOON <> vbNullString Then
                ' Drops leading "1a", "1b" and "2" entries so that only the codes after them are
                ' matched against group categories. Traced: "1a;1b;2;4a;" has ";2" at 6, and Mid
                ' from 9 gives "4a;". "1a;2;4a;" has "2" at 4, and Mid from 6 gives "4a;".
                ' "1a;1b;4a;" has "1b" at 4, and Mid from 7 gives "4a;". "1a;4a;" gives "4a;". The
                ' positions tested assume those codes come first and in that order.
                If InStr(MCOON, ";2") = 6 Then
                    MCOON = Mid(MCOON, InStr(MCOON, ";2") + 3)
                Else
                    If InStr(MCOON, "2") = 4 Or InStr(MCOON, "2") = 1 Then
                        MCOON = Mid(MCOON, InStr(MCOON, "2") + 2)
                    Else
                        If InStr(MCOON, "1b") = 4 Or InStr(MCOON, "1b") = 1 Then
                            MCOON = Mid(MCOON, InStr(MCOON, "1b") + 3)
                        Else
                            If InStr(MCOON, "1a") = 1 Then
                                MCOON = Mid(MCOON, InStr(MCOON, "1a") + 3)
                            End If
                        End If
                    End If
                End If
            End If

            ' And binds tighter than Or, so the network flag limits only the ";09;40;08;" test.
            ' Plan types 04, 31, 44 and 47 enter whatever the flag holds.
            If PlanType = "04" Or PlanType = "31" Or PlanType = "44" Or PlanType = "47" Or InStr(";09;40;08;", ";" & PlanType & ";") > 0 And (NetworkFlag = "1" Or NetworkFlag = "3") Then
                ' Val of a blank count is 0. With no groups, nothing below runs, including the
                ' closing "at least one group" warning.
                If Val(GetValidateValue("PBP_C_OON_OUTPT_GROUP_NUM")) > 0 Then
                    ' Ordering numerically by group id means the lowest-numbered group that lists
                    ' a code claims it in the accumulator. Later groups that list the same code
                    ' get the duplicate warning.
                    RsB5 = OpenRecordset("select PBP_C_OON_OUTPT_BENDESC_BEN, PBP_C_OON_OUT_MC_BENDESC_CATS,PBP_C_OON_OUT_NMC_BENDESC_CATS,PBP_C_OON_OUTPT_COINS_YN,PBP_C_OON_OUTPT_COPAY_YN,PBP_C_OON_OUTPT_COINS_MIN_PCT,PBP_C_OON_OUTPT_COINS_MAX_PCT,PBP_C_OON_OUTPT_MAXPLAN_YN,PBP_C_OON_OUTPT_GROUP_NUM_ID, PBP_C_OON_OUTPT_DED_YN, PBP_C_OON_OUTPT_COPAY_MIN_AMT,PBP_C_OON_OUTPT_COPAY_MAX_AMT  from pbpc_oon where QID = '" & Replace(GetValidateValue("QID"), "'", "''") & "' order by val(PBP_C_OON_OUTPT_GROUP_NUM_ID)", de_public.public_de_dataconn, Nothing)
                    For i = 0 To RsB5.Tables("BASE").Rows.Count - 1
                        With RsB5.Tables("BASE").Rows(i)
                            ' These trimmed lists are reused by the coinsurance, deductible and
                            ' maximum-limit checks further down in the same row.
                            CMC_BenCats = Trim(.Item("PBP_C_OON_OUT_MC_BENDESC_CATS") & vbNullString)
                            CNMC_BenCats = Trim(.Item("PBP_C_OON_OUT_NMC_BENDESC_CATS") & vbNullString)
                            ' Category lists end with ';', so Split leaves an empty last element,
                            ' and the loops run to UBound - 1 to skip it. For "4a;7b;", Split
                            ' gives {"4a","7b",""}, UBound is 2, and b takes 0 and 1.
                            DRS = Split(CMC_BenCats, ";")
                            If CMC_BenCats <> vbNullString Then
                                For b = 0 To UBound(DRS) - 1
                                    ' Wrapping the search term in ';' on both sides matches whole
                                    ' codes only. With MasterMCOONCats = "7b;", ";7b;" is found in
                                    ' ";7b;", but a code "7" would not match. A first-seen code is
                                    ' appended. A repeat, from an earlier group or from this same
                                    ' list, gets the duplicate warning.
                                    If InStr(";" & MasterMCOONCats, ";" & DRS(b) & ";") = 0 Then
                                        MasterMCOONCats = MasterMCOONCats & DRS(b) & ";"
                                    Else
                                        If InStr(";" & MasterMCOONCats, ";" & DRS(b) & ";") > 0 Then
                                            'AHPP-321
                                            Fill_Warn_Array(locvars, "PBP_C_OON_OUT_MC_BENDESC_CATS", CMC_OONCV_Cats(DRS(b)) & " sub-service category is selected in Group " & Trim(.Item("pbp_c_oon_outpt_group_num_id") & vbNullString) & ", but should not be because it is already offered in another group and cannot be offered in more than one.", errormsgtype, ErrorCollection, "Group " & Trim(.Item("pbp_c_oon_outpt_group_num_id") & vbNullString) & " -  OON ")
                                        End If
                                    End If
                                    'Begin changes AHPP-217
                                    If NetworkFlag = "3" Then
                                        ' Only under network flag "3" must each MC code also
                                        ' appear in the trimmed base list. An empty base list
                                        ' means every MC code in the group is reported.
                                        If MCOON <> vbNullString Then
                                            If InStr(";" & MCOON, ";" & DRS(b) & ";") = 0 Then
                                                Fill_Warn_Array(locvars, "PBP_C_OON_OUT_MC_BENDESC_CATS", CMC_OONCV_Cats(DRS(b)) & " sub-service category is selected in Group " & Trim(.Item("pbp_c_oon_outpt_group_num_id") & vbNullString) & ", but should not be because it is not selected on OON - General - Base 2.", errormsgtype, ErrorCollection, "Group " & Trim(.Item("pbp_c_oon_outpt_group_num_id") & vbNullString) & " -  OON ")
                                            End If
                                        Else
                                            Fill_Warn_Array(locvars, "PBP_C_OON_OUT_MC_BENDESC_CATS", CMC_OONCV_Cats(DRS(b)) & " sub-service category is selected in Group " & Trim(.Item("pbp_c_oon_outpt_group_num_id") & vbNullString) & ", but should not be because it is not selected on OON - General - Base 2.", errormsgtype, ErrorCollection, "Group " & Trim(.Item("pbp_c_oon_outpt_group_num_id") & vbNullString) & " -  OON ")
                                        End If
                                    End If
                                    'End
                                Next
                            End If
                            ' NMC codes are tracked in their own accumulator, so the same code in
                            ' a group's MC and NMC lists is not treated as a duplicate.
                            ARS = Split(CNMC_BenCats, ";")
                            If CNMC_BenCats <> vbNullString Then
                                ' Same bound as the MC loop: the empty element after the trailing
                                ' ';' is skipped.
                                For b = 0 To UBound(ARS) - 1
                                    If InStr(";" & MasterNMCOONCats, ";" & ARS(b) & ";") = 0 Then
                                        MasterNMCOONCats = MasterNMCOONCats & ARS(b) & ";"
                                    Else
                                        If InStr(";" & MasterNMCOONCats, ";" & ARS(b) & ";") > 0 Then
                                            'AHPP-321
                                            Fill_Warn_Array(locvars, "PBP_C_OON_OUT_NMC_BENDESC_CATS", CNMC_OONCV_Cats(ARS(b)) & " sub-service category is selected in Group " & Trim(.Item("pbp_c_oon_outpt_group_num_id") & vbNullString) & ", but should not be because it is already included in another group and cannot be offered in more than one.", errormsgtype, ErrorCollection, "Group " & Trim(.Item("pbp_c_oon_outpt_group_num_id") & vbNullString) & " -  OON ")
                                        End If
                                    End If
                                    'Begin changes AHPP-217
                                    If NMCOON <> vbNullString Then
                                        ' Unlike the MC test, this base-list comparison applies
                                        ' under any network flag. With an empty NMCOON, every NMC
                                        ' code in the group is reported.
                                        If InStr(";" & NMCOON, ";" & ARS(b) & ";") = 0 Then
                                            Fill_Warn_Array(locvars, "PBP_C_OON_OUT_NMC_BENDESC_CATS", CNMC_OONCV_Cats(ARS(b)) & " sub-service category is selected in Group " & Trim(.Item("pbp_c_oon_outpt_group_num_id") & vbNullString) & ", but should not be because it is not selected on OON - General - Base 2.", errormsgtype, ErrorCollection, "Group " & Trim(.Item("pbp_c_oon_outpt_group_num_id") & vbNullString) & " -  OON ")
                                        End If
                                    Else
                                        Fill_Warn_Array(locvars, "PBP_C_OON_OUT_NMC_BENDESC_CATS", CNMC_OONCV_Cats(ARS(b)) & " sub-service category is selected in Group " & Trim(.Item("pbp_c_oon_outpt_group_num_id") & vbNullString) & ", but should not be because it is not selected on OON - General - Base 2.", errormsgtype, ErrorCollection, "Group " & Trim(.Item("pbp_c_oon_outpt_group_num_id") & vbNullString) & " -  OON ")
                                    End If
                                    'End
                                Next
                            End If
                            If Not RowSpecial Then
                                If Trim(CNMC_BenCats) <> vbNullString Then
                                    ' Padding both ends lets "13g" match at the start, middle or
                                    ' end of the list. For example, "13g;" becomes ";13g;;", which
                                    ' contains ";13g;".
                                    If InStr(";" & CNMC_BenCats & ";", ";13g;") > 0 Then
                                        Fill_Warn_Array(locvars, "PBP_C_OON_OUT_NMC_BENDESC_CATS", "Category 13g cannot be selected for non-Dual Eligible SNP plans.", errormsgtype, ErrorCollection, Nothing)
                                    End If
                                End If
                            End If
                            CoinsMin = Trim(.Item("PBP_C_OON_OUTPT_COINS_MIN_PCT") & vbNullString)
                            CoinsMax = Trim(.Item("PBP_C_OON_OUTPT_COINS_MAX_PCT") & vbNullString)
                            ' The 50 percent ceiling applies only to groups that have MC codes and
                            ' both percentages filled in. Val reads the leading number, so "55.5"
                            ' warns and "50" does not.
                            If CMC_BenCats <> vbNullString And CoinsMin <> vbNullString And CoinsMax <> vbNullString Then
                                If Val(CoinsMin) > 50 Then
                                    Fill_Warn_Array(locvars, "PBP_C_OON_OUTPT_COINS_MIN_PCT", "Minimum Coinsurance percent cannot be greater than " & 50 & "% in Group " & Trim(.Item("pbp_c_oon_outpt_group_num_id") & vbNullString) & ".", errormsgtype, ErrorCollection, "Group " & Trim(.Item("pbp_c_oon_outpt_group_num_id") & vbNullString) & " -  OON ")
                                End If
                                If Val(CoinsMax) > 50 Then
                                    Fill_Warn_Array(locvars, "PBP_C_OON_OUTPT_COINS_MAX_PCT", "Maximum Coinsurance percent cannot be greater than " & 50 & "% in Group " & Trim(.Item("pbp_c_oon_outpt_group_num_id") & vbNullString) & ".", errormsgtype, ErrorCollection, "Group " & Trim(.Item("pbp_c_oon_outpt_group_num_id") & vbNullString) & " -  OON ")
                                End If
                            End If
                            'Begin changes AHPP-217
                            If (PlanType = "04" Or PlanType = "31" Or PlanType = "44" Or PlanType = "47") And CMC_BenCats <> vbNullString And Trim(.Item("PBP_C_OON_OUTPT_DED_YN") & vbNullString) = "1" Then
                                Fill_Warn_Array(locvars, "PBP_C_OON_OUTPT_DED_YN", "A Deductible cannot be offered for groups containing Medicare-covered Benefits.", errormsgtype, ErrorCollection, "Group " & Trim(.Item("pbp_c_oon_outpt_group_num_id") & vbNullString) & " -  OON ")
                            End If
                            'End
                            'Added 08/2018 AHPP-74
                            If PlanType = "04" Or PlanType = "31" Or PlanType = "44" Or PlanType = "47" Then
                                ' These plan types get one group-level warning when a maximum plan
                                ' limit is flagged together with MC codes. The per-code checks in
                                ' the Else branch never run for them.
                                If CMC_BenCats <> vbNullString And Trim(.Item("PBP_C_OON_OUTPT_MAXPLAN_YN") & vbNullString) = "1" Then
                                    Fill_Warn_Array(locvars, "PBP_C_OON_OUT_MC_BENDESC_CATS", "If a maximum plan benefit limit is offered, Medicare-covered benefits cannot be selected in Group " & Trim(.Item("pbp_c_oon_outpt_group_num_id") & vbNullString) & ".  Medicare-covered benefits cannot have a cap.", errormsgtype, ErrorCollection, "Group " & Trim(.Item("pbp_c_oon_outpt_group_num_id") & vbNullString) & " -  OON ")
                                End If
                            Else
                                ' For all other plan types, the maximum-limit rule runs only when
                                ' the limit flag is "1" and the group has MC codes.
                                If Trim(.Item("PBP_C_OON_OUTPT_MAXPLAN_YN") & vbNullString) = "1" And CMC_BenCats <> vbNullString Then
                                    If Trim(.Item("PBP_C_OON_OUTPT_BENDESC_BEN") & vbNullString) <> vbNullString Then
                                        ' Only the second character of the benefit-type string is
                                        ' tested: "01" triggers the warning and "10" does not. The
                                        ' non-empty guard above keeps Mid away from a DBNull
                                        ' value.
                                        If Mid(.Item("PBP_C_OON_OUTPT_BENDESC_BEN"), 2, 1) = "1" Then
                                            Fill_Warn_Array(locvars, "PBP_C_OON_OUTPT_MAXPLAN_YN", "Must be equal to No since Medicare-covered benefits are offered in Group " & Trim(.Item("pbp_c_oon_outpt_group_num_id") & vbNullString) & ".  Medicare-covered benefits cannot have a cap.", errormsgtype, ErrorCollection, "Group " & Trim(.Item("pbp_c_oon_outpt_group_num_id") & vbNullString) & " -  OON ")
                                        End If
                                    End If
                                    ' Codes in the fixed list below are always reported once a
                                    ' limit is offered. Each other code is reported only when none
                                    ' of its Section B fields holds "2". DRS is this row's MC
                                    ' list, so the trailing empty element is skipped here as well.
                                    For b = 0 To UBound(DRS) - 1
                                        'Begin changes AHPP-217
                                        If InStr(";5;6;7c;7d;7e;7g;7h;7i;8a1;8a2;8b1;8b2;8b3;9a1;9a2;9b;9c;10a1;10a2;11a;11b;11c;12;14a;14d;14e1;14e2;14e3;14e4;14e5;15;", ";" & DRS(b) & ";") > 0 Then
                                            Fill_Warn_Array(locvars, "PBP_C_OON_OUT_MC_BENDESC_CATS", "If a maximum plan benefit limit is offered, " & CMC_OONCV_Cats(DRS(b)) & " sub-service category cannot be selected in Group " & Trim(.Item("pbp_c_oon_outpt_group_num_id") & vbNullString) & ".  Medicare-covered benefits cannot have a cap.", errormsgtype, ErrorCollection, "Group " & Trim(.Item("pbp_c_oon_outpt_group_num_id") & vbNullString) & " -  OON ")
                                        End If
                                        'End
                                        'Updated 04/2018 AHPP-173
                                        Dim errcdes As String = DRS(b)
                                        ' Declared with an initializer inside the loop, so
                                        ' Masterror is reset to False for every code. It carries
                                        ' the result of the per-code tests that follow.
                                        Dim Masterror As Boolean = False
                                        '3-1
                                        If errcdes = "3-1" _
                                                        And DataEntryOSBObject.OSB_Collection("PBP_B3_BENDESC_AMO_CRS").VALUE & vbNullString <> "2" _
                                        Then
                                            ' These tests use And rather than AndAlso, so every
                                            ' OSB_Collection lookup in a condition is evaluated
                                            ' whatever the current code is. Each key named in
                                            ' these blocks must therefore exist, or the first
                                            ' missing one sends control to L0.
                                            Masterror = True
                                        End If
                                        '3-2
                                        If errcdes = "3-2" _
                                                        And DataEntryOSBObject.OSB_Collection("PBP_B3_BENDESC_AMO_ICRS").VALUE & vbNullString <> "2" _
                                        Then
                                            Masterror = True
                                        End If
                                        '3-3
                                        If errcdes = "3-3" _
                                                        And DataEntryOSBObject.OSB_Collection("PBP_B3_BENDESC_AMO_PRS").VALUE & vbNullString <> "2" _
                                        Then
                                            Masterror = True
                                        End If
                                        '3-4
                                        If errcdes = "3-4" _
                                                        And DataEntryOSBObject.OSB_Collection("PBP_B3_BENDESC_AMO_SETPAD").VALUE & vbNullString <> "2" _
                                        Then
                                            Masterror = True
                                        End If
                                        '7b
                                        If errcdes = "7b" _
                                                        And DataEntryOSBObject.OSB_Collection("PBP_B7B_BENDESC_AMO_RC").VALUE & vbNullString <> "2" _
                                                        And DataEntryOSBObject.OSB_Collection("PBP_B7B_BENDESC_AMO_OTHER").VALUE & vbNullString <> "2" _
                                        Then
                                            ' When a code has several Section B fields, all of
                                            ' them must differ from "2" for the flag to be set.
                                            ' Any one field holding "2" clears it.
                                            Masterror = True
                                        End If
                                        '7f
                                        If errcdes = "7f" _
                                                        And DataEntryOSBObject.OSB_Collection("PBP_B7F_BENDESC_AMO_RF").VALUE & vbNullString <> "2" _
                                        Then
                                            Masterror = True
                                        End If
                                        '9d
                                        If errcdes = "9d" _
                                                        And DataEntryOSBObject.OSB_Collection("PBP_B9D_BENDESC_AMO").VALUE & vbNullString <> "2" _
                                        Then
                                            Masterror = True
                                        End If
                                        '16b
                                        If errcdes = "16b" _
                                                        And DataEntryOSBObject.OSB_Collection("PBP_B16B_BENDESC_AMO_ES").Value & vbNullString <> "2" _
                                                        And DataEntryOSBObject.OSB_Collection("PBP_B16B_BENDESC_AMO_DS").Value & vbNullString <> "2" _
                                                        And DataEntryOSBObject.OSB_Collection("PBP_B16B_BENDESC_AMO_RS").Value & vbNullString <> "2" _
                                                        And DataEntryOSBObject.OSB_Collection("PBP_B16B_BENDESC_AMO_END").Value & vbNullString <> "2" _
                                                        And DataEntryOSBObject.OSB_Collection("PBP_B16B_BENDESC_AMO_PERI").Value & vbNullString <> "2" _
                                                        And DataEntryOSBObject.OSB_Collection("PBP_B16B_BENDESC_AMO_EXT").Value & vbNullString <> "2" _
                                                        And DataEntryOSBObject.OSB_Collection("PBP_B16B_BENDESC_AMO_POO").Value & vbNullString <> "2" _
                                        Then
                                            Masterror = True
                                        End If
                                        '17a
                                        If errcdes = "17a" _
                                                        And DataEntryOSBObject.OSB_Collection("PBP_B17A_BENDESC_AMO_REX").VALUE & vbNullString <> "2" _
                                                        And DataEntryOSBObject.OSB_Collection("PBP_B17A_BENDESC_AMO_OTHER").VALUE & vbNullString <> "2" _
                                        Then
                                            Masterror = True
                                        End If
                                        '17b
                                        If errcdes = "17b" _
                                                        And DataEntryOSBObject.OSB_Collection("PBP_B17B_BENDESC_AMO_CL").Value & vbNullString <> "2" _
                                                        And DataEntryOSBObject.OSB_Collection("PBP_B17B_BENDESC_AMO_EGI").Value & vbNullString <> "2" _
                                                        And DataEntryOSBObject.OSB_Collection("PBP_B17B_BENDESC_AMO_EGS").Value & vbNullString <> "2" _
                                                        And DataEntryOSBObject.OSB_Collection("PBP_B17B_BENDESC_AMO_EGF").Value & vbNullString <> "2" _
                                                        And DataEntryOSBObject.OSB_Collection("PBP_B17B_BENDESC_AMO_UPG").Value & vbNullString <> "2" _
                                        Then
                                            Masterror = True
                                        End If
                                        '18a
                                        If errcdes = "18a" _
                                                        And DataEntryOSBObject.OSB_Collection("PBP_B18A_BENDESC_AMO_RHT").Value & vbNullString <> "2" _
                                                        And DataEntryOSBObject.OSB_Collection("PBP_B18A_BENDESC_AMO_FHA").Value & vbNullString <> "2" _
                                        Then
                                            Masterror = True
                                        End If
                                        If Masterror Then
                                            ' The code's display text comes from CMC_OONCV_Cats. A
                                            ' code missing from that map ends up in the error
                                            ' handler instead of producing this warning.
                                            Fill_Warn_Array(locvars, "PBP_C_OON_OUT_MC_BENDESC_CATS", "If a maximum plan benefit limit is offered, " & CMC_OONCV_Cats(DRS(b)) & " sub-service category cannot be selected in Group " & Trim(.Item("pbp_c_oon_outpt_group_num_id") & vbNullString) & " unless a mandatory enhanced benefit is offered in Section B.", errormsgtype, ErrorCollection, "Group " & Trim(.Item("pbp_c_oon_outpt_group_num_id") & vbNullString) & " -  OON ")
                                        End If
                                    Next
                                End If
                            End If


                            'Added 04/2018 AHPP-173
                            If CNMC_BenCats <> vbNullString Then
                                ' The NMC enhanced-benefit checks run for every plan type and
                                ' every group with NMC codes. Unlike the MC ones above, they do
                                ' not depend on the maximum plan limit.
                                For b = 0 To UBound(ARS) - 1
                                    'Updated 04/2018 AHPP-173
                                    Dim errcdes As String = ARS(b)
                                    ' Reset for each code, as in the MC loop.
                                    Dim Masterror As Boolean = False
                                    '3-1
                                    If errcdes = "3-1" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B3_BENDESC_AMO_CRS").VALUE & vbNullString <> "2" _
                                    Then
                                        Masterror = True
                                    End If
                                    '3-2
                                    If errcdes = "3-2" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B3_BENDESC_AMO_ICRS").VALUE & vbNullString <> "2" _
                                    Then
                                        Masterror = True
                                    End If
                                    '3-3
                                    If errcdes = "3-3" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B3_BENDESC_AMO_PRS").VALUE & vbNullString <> "2" _
                                    Then
                                        Masterror = True
                                    End If
                                    '3-4
                                    If errcdes = "3-4" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B3_BENDESC_AMO_SETPAD").VALUE & vbNullString <> "2" _
                                    Then
                                        Masterror = True
                                    End If
                                    '7b
                                    If errcdes = "7b" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B7B_BENDESC_AMO_RC").VALUE & vbNullString <> "2" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B7B_BENDESC_AMO_OTHER").VALUE & vbNullString <> "2" _
                                    Then
                                        Masterror = True
                                    End If
                                    '7f
                                    If errcdes = "7f" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B7F_BENDESC_AMO_RF").VALUE & vbNullString <> "2" _
                                    Then
                                        Masterror = True
                                    End If
                                    '9d
                                    If errcdes = "9d" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B9D_BENDESC_AMO").VALUE & vbNullString <> "2" _
                                    Then
                                        Masterror = True
                                    End If
                                    '10b
                                    If errcdes = "10b" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B10B_BENDESC_AMO_PAL").VALUE & vbNullString <> "2" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B10B_BENDESC_AMO_AL").VALUE & vbNullString <> "2" _
                                    Then
                                        Masterror = True
                                    End If
                                    '13a
                                    If errcdes = "13a" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B13A_BENDESC_AMO").VALUE & vbNullString <> "2" _
                                    Then
                                        Masterror = True
                                    End If
                                    '13b
                                    If errcdes = "13b" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B13B_BENDESC_AMO").VALUE & vbNullString <> "2" _
                                    Then
                                        Masterror = True
                                    End If
                                    '13c
                                    If errcdes = "13c" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B13C_BENDESC_AMO").VALUE & vbNullString <> "2" _
                                    Then
                                        Masterror = True
                                    End If
                                    '13d
                                    If errcdes = "13d" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B13D_BENDESC_AMO").VALUE & vbNullString <> "2" _
                                    Then
                                        Masterror = True
                                    End If
                                    '13e
                                    If errcdes = "13e" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B13E_BENDESC_AMO").VALUE & vbNullString <> "2" _
                                    Then
                                        Masterror = True
                                    End If
                                    '13f
                                    If errcdes = "13f" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B13F_BENDESC_AMO").VALUE & vbNullString <> "2" _
                                    Then
                                        Masterror = True
                                    End If
                                    '13g
                                    If errcdes = "13g" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B13G_BENDESC_AMO").VALUE & vbNullString <> "2" _
                                                    And RowSpecial _
                                    Then
                                        ' 13g is tested here only for plans with RowSpecial set,
                                        ' because all other plans already got the 13g warning
                                        ' earlier in the row.
                                        Masterror = True
                                    End If
                                    '14b
                                    If errcdes = "14b" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B14B_BENDESC_RPE_AMO").Value & vbNullString <> "2" _
                                                    And Not SNPFlag _
                                    Then
                                        ' Plans whose special-need flag is "1" are exempt for 14b.
                                        Masterror = True
                                    End If
                                    '14c1
                                    If errcdes = "14c1" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_HEC").Value & vbNullString <> "2" _
                                    Then
                                        Masterror = True
                                    End If
                                    '14c2
                                    If errcdes = "14c2" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_NTB").Value & vbNullString <> "2" _
                                    Then
                                        Masterror = True
                                    End If
                                    '14c3
                                    If errcdes = "14c3" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_SC").Value & vbNullString <> "2" _
                                    Then
                                        Masterror = True
                                    End If
                                    '14c4
                                    If errcdes = "14c4" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_MHC").Value & vbNullString <> "2" _
                                    Then
                                        Masterror = True
                                    End If
                                    '14c5
                                    If errcdes = "14c5" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_EDM").Value & vbNullString <> "2" _
                                    Then
                                        Masterror = True
                                    End If
                                    '14c6
                                    If errcdes = "14c6" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_TM").Value & vbNullString <> "2" _
                                    Then
                                        Masterror = True
                                    End If
                                    '14c7
                                    If errcdes = "14c7" _
                                                    And (Base7_2_BENDESC <> "1" And DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_RAT").Value & vbNullString <> "2") _
                                    Then
                                        ' 14c7 is cleared either when the PBP_B7J_BENDESC_YN flag
                                        ' read at the start is "1" or when its Section B field
                                        ' holds "2". The flag is reported only if both fail.
                                        Masterror = True
                                    End If
                                    '14c8
                                    If errcdes = "14c8" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_BSD").Value & vbNullString <> "2" _
                                    Then
                                        Masterror = True
                                    End If
                                    '14c9
                                    If errcdes = "14c9" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_CS").Value & vbNullString <> "2" _
                                    Then
                                        Masterror = True
                                    End If
                                    '14c10
                                    If errcdes = "14c10" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_ISA").Value & vbNullString <> "2" _
                                    Then
                                        Masterror = True
                                    End If
                                    '14c11
                                    If errcdes = "14c11" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_PRS").Value & vbNullString <> "2" _
                                    Then
                                        Masterror = True
                                    End If
                                    '14c12
                                    If errcdes = "14c12" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_MNT").Value & vbNullString <> "2" _
                                    Then
                                        Masterror = True
                                    End If
                                    '14c13
                                    If errcdes = "14c13" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_IMR").Value & vbNullString <> "2" _
                                    Then
                                        Masterror = True
                                    End If
                                    '14c14
                                    If errcdes = "14c14" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_RP").Value & vbNullString <> "2" _
                                    Then
                                        Masterror = True
                                    End If
                                    '14c15
                                    If errcdes = "14c15" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_WIG").Value & vbNullString <> "2" _
                                    Then
                                        Masterror = True
                                    End If
                                    '14c16
                                    If errcdes = "14c16" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_WM").Value & vbNullString <> "2" _
                                    Then
                                        Masterror = True
                                    End If
                                    '14c17
                                    If errcdes = "14c17" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_AT").Value & vbNullString <> "2" _
                                    Then
                                        Masterror = True
                                    End If
                                    '14c18
                                    If errcdes = "14c18" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_THP_MSG").Value & vbNullString <> "2" _
                                    Then
                                        Masterror = True
                                    End If
                                    '14c19
                                    If errcdes = "14c19" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_ADCS").Value & vbNullString <> "2" _
                                    Then
                                        Masterror = True
                                    End If
                                    '14c20
                                    If errcdes = "14c20" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_HBPC").Value & vbNullString <> "2" _
                                    Then
                                        Masterror = True
                                    End If
                                    '14c21
                                    If errcdes = "14c21" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_IHSS").Value & vbNullString <> "2" _
                                    Then
                                        Masterror = True
                                    End If
                                    '14c22
                                    If errcdes = "14c22" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_SCE").Value & vbNullString <> "2" _
                                    Then
                                        Masterror = True
                                    End If
                                    '15
                                    If errcdes = "15" _
                                                    And base_100_val <> "1" _
                                    Then
                                        ' Category 15 has no Section B field to test. It depends
                                        ' only on MRX_B_HI_YN from the opening query and is
                                        ' reported unless that value is "1".
                                        Masterror = True
                                    End If
                                    '16a
                                    If errcdes = "16a" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B16A_BENDESC_AMO_PC").Value & vbNullString <> "2" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B16A_BENDESC_AMO_FT").Value & vbNullString <> "2" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B16A_BENDESC_AMO_DX").Value & vbNullString <> "2" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B16A_BENDESC_AMO_OE").Value & vbNullString <> "2" _
                                    Then
                                        ' All four 16a fields must differ from "2" to flag the
                                        ' code.
                                        Masterror = True
                                    End If
                                    '16b
                                    If errcdes = "16b" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B16B_BENDESC_AMO_ES").Value & vbNullString <> "2" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B16B_BENDESC_AMO_DS").Value & vbNullString <> "2" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B16B_BENDESC_AMO_RS").Value & vbNullString <> "2" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B16B_BENDESC_AMO_END").Value & vbNullString <> "2" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B16B_BENDESC_AMO_PERI").Value & vbNullString <> "2" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B16B_BENDESC_AMO_EXT").Value & vbNullString <> "2" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B16B_BENDESC_AMO_POO").Value & vbNullString <> "2" _
                                    Then
                                        Masterror = True
                                    End If
                                    '17a
                                    If errcdes = "17a" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B17A_BENDESC_AMO_REX").VALUE & vbNullString <> "2" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B17A_BENDESC_AMO_OTHER").VALUE & vbNullString <> "2" _
                                    Then
                                        Masterror = True
                                    End If
                                    '17b
                                    If errcdes = "17b" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B17B_BENDESC_AMO_CL").Value & vbNullString <> "2" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B17B_BENDESC_AMO_EGI").Value & vbNullString <> "2" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B17B_BENDESC_AMO_EGS").Value & vbNullString <> "2" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B17B_BENDESC_AMO_EGF").Value & vbNullString <> "2" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B17B_BENDESC_AMO_UPG").Value & vbNullString <> "2" _
                                    Then
                                        Masterror = True
                                    End If
                                    '18a
                                    If errcdes = "18a" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B18A_BENDESC_AMO_RHT").Value & vbNullString <> "2" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B18A_BENDESC_AMO_FHA").Value & vbNullString <> "2" _
                                    Then
                                        Masterror = True
                                    End If
                                    '18b
                                    If errcdes = "18b" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B18B_BENDESC_AMO_IE").Value & vbNullString <> "2" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B18B_BENDESC_AMO_OE").Value & vbNullString <> "2" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B18B_BENDESC_AMO_OTE").Value & vbNullString <> "2" _
                                                    And DataEntryOSBObject.OSB_Collection("PBP_B18B_BENDESC_AMO_AT").Value & vbNullString <> "2" _
                                    Then
                                        Masterror = True
                                    End If
                                    If Masterror Then
                                        ' 14c7 gets a message that names both ways to clear it,
                                        ' matching its two-part test above.
                                        If ARS(b) = "14c7" Then
                                            Fill_Warn_Array(locvars, "PBP_C_OON_OUT_NMC_BENDESC_CATS", CNMC_OONCV_Cats(ARS(b)) & " sub-service category cannot be selected in Group " & Trim(.Item("pbp_c_oon_outpt_group_num_id") & vbNullString) & " unless a mandatory enhanced benefit is offered in Section B or Additional Telehealth Services (B7J) is Yes.", errormsgtype, ErrorCollection, "Group " & Trim(.Item("pbp_c_oon_outpt_group_num_id") & vbNullString) & " -  OON ")
                                        Else
                                            Fill_Warn_Array(locvars, "PBP_C_OON_OUT_NMC_BENDESC_CATS", CNMC_OONCV_Cats(ARS(b)) & " sub-service category cannot be selected in Group " & Trim(.Item("pbp_c_oon_outpt_group_num_id") & vbNullString) & " unless a mandatory enhanced benefit is offered in Section B.", errormsgtype, ErrorCollection, "Group " & Trim(.Item("pbp_c_oon_outpt_group_num_id") & vbNullString) & " -  OON ")
                                        End If
                                    End If
                                Next
                            End If
                            ' Plans of types 04, 31, 44 or 47, or with network flag "1", need at
                            ' least one group with "1" as the second character of its benefit-type
                            ' string. Appending "00" keeps Mid defined for short values: ""
                            ' becomes "00" and "1" becomes "100", both reading "0", while "01"
                            ' reads "1".
                            If PlanType = "04" Or PlanType = "31" Or PlanType = "44" Or PlanType = "47" Or NetworkFlag = "1" Then
                                If Mid(Trim(.Item("PBP_C_OON_OUTPT_BENDESC_BEN") & vbNullString) & "00", 2, 1) = "1" Then
                                    Has_MOON_Ben = True
                                End If
                            End If
                        End With
                    Next
                    ' Released only after every row has been checked, because the With block reads
                    ' from the rows directly.
                    RsB5.Dispose()
                    ' Reported once, after all groups have been read. The same plan-type or
                    ' network-flag condition controls both setting Has_MOON_Ben and testing it
                    ' here.
                    If (PlanType = "04" Or PlanType = "31" Or PlanType = "44" Or PlanType = "47" Or NetworkFlag = "1") And Not Has_MOON_Ben Then
                        Fill_Warn_Array(locvars, "PBP_C_OON_NMC_BENDESC_CATS", "Medicare-covered must be selected for at least one OON Group.", errormsgtype, ErrorCollection, Nothing)
                    End If
                End If
            End If

        ElseIf group_screenname = "posgrp" Then
            ' Display-text maps for POS sub-service codes. As with the OON maps, a missing key
            ' sends control to L0.
            Dim CMC_Cat_List As Dictionary(Of String, String) = Load_Services_SubCat("PBP_C_POS_MC_BENDESC_SUBCATS", True)
            Dim CNMC_Cat_List As Dictionary(Of String, String) = Load_Services_SubCat("PBP_C_POS_NMC_BENDESC_SUBCATS", True)
            Dim MCOON, NMCOON As String
            ' With a blank or zero POS group count, no POS group checks run.
            If Val(GetValidateValue("PBP_C_POS_OUTPT_GROUP_NUM")) > 0 Then
                ' The base-screen POS lists; they define which codes a group may carry.
                MCOON = Trim(GetValidateValue("PBP_C_POS_MC_BENDESC_SUBCATS"))
                NMCOON = Trim(GetValidateValue("PBP_C_POS_NMC_BENDESC_SUBCATS"))
                If MCOON = vbNullString Then MCOON = Nothing
                If NMCOON = vbNullString Then NMCOON = Nothing
                ' All columns of the POS group rows for this QID, in numeric group order, so
                ' earlier groups claim shared codes first.
                Base1DS = OpenRecordset("select * from pbpc_pos where QID = '" & Replace(GetValidateValue("QID"), "'", "''") & "' order by val(PBP_C_POS_OUTPT_GROUP_NUM_ID)", de_public.public_de_dataconn, Nothing)
                For i = 0 To Base1DS.Tables("BASE").Rows.Count - 1
                    With Base1DS.Tables("BASE").Rows(i)
                        CMC_BenCats = Trim(.Item("PBP_C_POS_OUTPT_MC_BENCATS") & vbNullString)
                        CNMC_BenCats = Trim(.Item("PBP_C_POS_OUTPT_NMC_BENCATS") & vbNullString)
                        ' Splitting happens before the empty-to-Nothing step. An empty list
                        ' therefore still yields a one-element array with UBound 0, and its loop
                        ' body never runs.
                        DRS = Split(CMC_BenCats, ";")
                        ARS = Split(CNMC_BenCats, ";")
                        If CMC_BenCats = vbNullString Then CMC_BenCats = Nothing
                        If CNMC_BenCats = vbNullString Then CNMC_BenCats = Nothing
                        ' The MC checks run only when both the base MC list and this group's MC
                        ' list are non-empty.
                        If MCOON <> vbNullString And CMC_BenCats <> vbNullString Then
                            For b = 0 To UBound(DRS) - 1
                                ' Only codes that are also selected on the base screen take part
                                ' in duplicate tracking in MasterCCatList(0). A code missing from
                                ' the base list is reported as not selected and never recorded, so
                                ' it cannot also produce a duplicate warning.
                                If InStr(";" & MCOON, ";" & DRS(b) & ";") > 0 Then
                                    If InStr(";" & MasterCCatList(0), ";" & DRS(b) & ";") > 0 Then
                                        'AHPP-321
                                        Fill_Warn_Array(locvars, "PBP_C_POS_OUTPT_MC_BENCATS", CMC_Cat_List(DRS(b)) & " sub-service category is selected in Group " & Trim(.Item("pbp_c_pos_outpt_group_num_id") & vbNullString) & ", but should not be because it is already offered in another group and cannot be offered in more than one.", errormsgtype, ErrorCollection, "Group " & Trim(.Item("pbp_c_pos_outpt_group_num_id") & vbNullString) & " -  POS ")
                                    Else
                                        ' On a code's first claim, it is appended with a trailing
                                        ' ';' so later InStr searches for ";code;" find it.
                                        MasterCCatList(0) = MasterCCatList(0) & DRS(b) & ";"
                                    End If
                                Else
                                    Fill_Warn_Array(locvars, "PBP_C_POS_OUTPT_MC_BENCATS", CMC_Cat_List(DRS(b)) & " sub-service category is selected in Group " & Trim(.Item("pbp_c_pos_outpt_group_num_id") & vbNullString) & ", but should not be because it is not selected on Base 1.", errormsgtype, ErrorCollection, "Group " & Trim(.Item("pbp_c_pos_outpt_group_num_id") & vbNullString) & " -  POS ")
                                End If
                            Next
                        End If

                        ' Coinsurance limits are checked only for groups with MC codes and no NMC
                        ' codes. Blank percentages read as 0 through Val and pass.
                        If CMC_BenCats <> vbNullString And CNMC_BenCats = vbNullString Then
                            CoinsMin = Trim(.Item("PBP_C_POS_OUTPT_COINS_MIN_PCT") & vbNullString)
                            CoinsMax = Trim(.Item("PBP_C_POS_OUTPT_COINS_MAX_PCT") & vbNullString)
                            If Val(CoinsMin) > 50 Then
                                Fill_Warn_Array(locvars, "PBP_C_POS_OUTPT_COINS_MIN_PCT", "Minimum Coinsurance percent cannot be greater than " & 50 & "% in Group " & Trim(.Item("pbp_c_pos_outpt_group_num_id") & vbNullString) & ".", errormsgtype, ErrorCollection, "Group " & Trim(.Item("pbp_c_pos_outpt_group_num_id") & vbNullString) & " -  POS ")
                            End If
                            If Val(CoinsMax) > 50 Then
                                Fill_Warn_Array(locvars, "PBP_C_POS_OUTPT_COINS_MAX_PCT", "Maximum Coinsurance percent cannot be greater than " & 50 & "% in Group " & Trim(.Item("pbp_c_pos_outpt_group_num_id") & vbNullString) & ".", errormsgtype, ErrorCollection, "Group " & Trim(.Item("pbp_c_pos_outpt_group_num_id") & vbNullString) & " -  POS ")
                            End If
                        End If
                        ' Runs when either the base NMC list or this group's list is non-empty. If
                        ' the group list is empty, ARS has UBound 0 and nothing loops. If the base
                        ' list is empty, every group code fails the lookup and is reported as not
                        ' selected.
                        If NMCOON <> vbNullString Or CNMC_BenCats <> vbNullString Then
                            For b = 0 To UBound(ARS) - 1
                                If InStr(";" & NMCOON, ";" & ARS(b) & ";") > 0 Then
                                    ' Index 1 of MasterCCatList holds POS NMC codes already
                                    ' claimed, kept apart from the MC codes in index 0.
                                    If InStr(";" & MasterCCatList(1), ";" & ARS(b) & ";") > 0 Then
                                        'AHPP-321
                                        Fill_Warn_Array(locvars, "PBP_C_POS_OUTPT_NMC_BENCATS", CNMC_Cat_List(ARS(b)) & " sub-service category is selected in Group " & Trim(.Item("pbp_c_pos_outpt_group_num_id") & vbNullString) & ", but should not be because it is already offered in another group and cannot be offered in more than one.", errormsgtype, ErrorCollection, "Group " & Trim(.Item("pbp_c_pos_outpt_group_num_id") & vbNullString) & " -  POS ")
                                    Else
                                        ' Records a first claim in the same ';'-terminated form as
                                        ' the MC list.
                                        MasterCCatList(1) = MasterCCatList(1) & ARS(b) & ";"
                                    End If
                                Else
                                    Fill_Warn_Array(locvars, "PBP_C_POS_OUTPT_NMC_BENCATS", CNMC_Cat_List(ARS(b)) & " sub-service category is selected in Group " & Trim(.Item("pbp_c_pos_outpt_group_num_id") & vbNullString) & ", but should not be because it is not selected on Base 1.", errormsgtype, ErrorCollection, "Group " & Trim(.Item("pbp_c_pos_outpt_group_num_id") & vbNullString) & " -  POS ")
                                End If
                            Next
                        End If
                    End With
                Next
                ' Released after the last POS row, because the With block reads from the rows
                ' directly.
                Base1DS.Dispose()
            End If

        End If
        ' Normal completion leaves here, so the handler below runs only after an error.
        Exit Sub
L0:
        ' With ShowErrors set, the message box is shown and control falls through to End Sub, so
        ' the remaining groups in this call are not checked.
        If ShowErrors Then
            MsgBox("An error occurred in ValidateC_Multiples.  Please see your System Administrator." & vbCrLf & vbCrLf & "Error is:  " & Err.Description)
        Else
            ' Otherwise execution resumes at the statement after the one that failed. For example,
            ' a failed display-map lookup inside a warning call drops only that warning, and the
            ' loop carries on.
            Resume Next
        End If

    End Sub
#End Region

#End Region


End Module
