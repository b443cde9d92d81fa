' Checks a plan's out-of-network maximum plan benefit groups against the in-network maximum plan
' amounts, for one plan QID. It works either for one area ("B7", "B10", "B13", "B14", "B16",
' "B17", "B18") or for all of them when the section is "C". A dictionary maps each category to the
' column or computed alias holding its in-network amount. The chosen entries become a one-row
' SELECT, and each PBPC_OON group row is then compared with that row. For "C" the problems become
' warnings through Fill_Warn_Array; for a single area any problem also rewrites pbp status
' columns. The function returns "YES" when a problem is found and "NO" otherwise.
Imports System.IO
Imports Softrams.AccessHelper.DAL.Helpers
Imports Softrams.AccessHelper.DAL
Imports System.Data.OleDb

Partial Module basPBPValidate


#Region "Validate Section C"

#Region "Benfits and Cost Group 4"


    ''' <summary>
    ''' sectionin picks the scope ("C" or one of the seven B areas). locvars and Errorcollection are
    ''' only handed on to Fill_Warn_Array, which adds warnings to them. The QID used in every query
    ''' comes from de_public.public_de_qid, while the in-network entry string is looked up with
    ''' GetValidateValue("QID").
    ''' </summary>
    Public Function ValidateBC4(sectionin As String, locvars As Collection, ByRef Errorcollection As Collection) As String

        Dim strsql As String

        Dim lngRecs As Integer

        Dim strSections As String
        Dim strThis As String

        Dim strMsg As String
        Dim strMsgCats As String
        Dim dtrRS1 As DataSet = Nothing
        Dim dtrRS2 As DataSet = Nothing

        Dim strTables As String
        Dim strFilter As String
        Dim strFields As String
        Dim strXIDs As String

        ' Keyed by category; each value is the column name or SQL alias under which that
        ' category's in-network amount appears in the first query's row. The same value is later
        ' used to read the amount back with Item(pair.Value), so a computed column must be aliased
        ' to exactly this text.
        Dim sectionOutcomes As Dictionary(Of basCategoryLookup.c, string) = New Dictionary(Of basCategoryLookup.c, string)

        ' Holds the categories checked in this call: the subset matching sectionin, or every entry
        ' when sectionin is "C".
        Dim Sectionkey As List(Of KeyValuePair(Of basCategoryLookup.c, string)) = New List(Of KeyValuePair(Of basCategoryLookup.c, string))

        Dim strX As String

        Dim dblIv As Double
        Dim PL As Picklist
        Dim strOONGrp4Amt As String
        Dim blnErr As Boolean
        Dim lngGroupNum As Integer
        Dim strGroup4Title As String
        Dim strError As String
        Dim strGrpError As String
        Dim varInMaxPlanTemp As String

        ' Appending "" turns a Nothing result into an empty string, so the later Contains and
        ' InStr checks on this value do not fail on a missing entry.
        varInMaxPlanTemp = GetPPOSectionBInOutMaxPlanEntry(GetValidateValue("QID")) & ""

        ValidateBC4 = strError = "NO"

        Try

            ' strSections and strX are '|'-delimited lists of category titles that span all OON
            ' groups. strSections holds titles with an in-network amount that no group has covered
            ' yet. strX holds titles already covered by some group's picklist.
            strSections = vbNullString
            strThis = vbNullString
            strX = vbNullString

            ' Heading for the single warning that lists uncovered categories. Its text is followed
            ' by the strSections titles.
            strMsgCats = "The following categories must be offered in the Section C Out-of-Network Non-Medicare Maximum Plan Benefit Coverage Amount if a In-Network Maximum Plan Benefit Coverage benefit is offered in Section B: "
            ' Heading for the per-group amount-mismatch warning. It is followed by the group title
            ' and that group's mismatched categories.
            strMsg = "The Section C Out-of-Network Maximum Plan Benefit Coverage Amount does not match the Section B In-Network Maximum Plan Benefit Coverage Amount for the following Section B Categories:"

            'Create the dictionary of type string

            sectionOutcomes.Add(basCategoryLookup.c.B7b, basAllVars.eVar(basAllVars.v.PBP_B7B_MAXPLAN_AMT))
            sectionOutcomes.Add(basCategoryLookup.c.B7f, basAllVars.eVar(basAllVars.v.PBP_B7F_MAXPLAN_AMT))
            sectionOutcomes.Add(basCategoryLookup.c.B10b, basAllVars.eVar(basAllVars.v.PBP_B10B_MAXPLAN_AMT))
            sectionOutcomes.Add(basCategoryLookup.c.B13a, basAllVars.eVar(basAllVars.v.PBP_B13A_MAXPLAN_AMT))
            sectionOutcomes.Add(basCategoryLookup.c.B13b, basAllVars.eVar(basAllVars.v.PBP_B13B_MAXPLAN_AMT))
            sectionOutcomes.Add(basCategoryLookup.c.B13c, basAllVars.eVar(basAllVars.v.PBP_B13C_MAXPLAN_AMT))
            sectionOutcomes.Add(basCategoryLookup.c.B13d, basAllVars.eVar(basAllVars.v.PBP_B13D_MAXPLAN_AMT))
            sectionOutcomes.Add(basCategoryLookup.c.B13e, basAllVars.eVar(basAllVars.v.PBP_B13E_MAXPLAN_AMT))
            sectionOutcomes.Add(basCategoryLookup.c.B13f, basAllVars.eVar(basAllVars.v.PBP_B13F_MAXPLAN_AMT))
            sectionOutcomes.Add(basCategoryLookup.c.B13g, basAllVars.eVar(basAllVars.v.PBP_B13G_MAXPLAN_AMT))
            sectionOutcomes.Add(basCategoryLookup.c.B14b, basAllVars.eVar(basAllVars.v.PBP_B14B_MAXPLAN_AMT))
            sectionOutcomes.Add(basCategoryLookup.c.B14c1, basAllVars.eVar(basAllVars.v.PBP_B14C_MAXPLAN_AMT_HEC))
            sectionOutcomes.Add(basCategoryLookup.c.B14c2, basAllVars.eVar(basAllVars.v.PBP_B14C_MAXPLAN_AMT_NTB))
            sectionOutcomes.Add(basCategoryLookup.c.B14c3, basAllVars.eVar(basAllVars.v.PBP_B14C_MAXPLAN_AMT_SC))
            sectionOutcomes.Add(basCategoryLookup.c.B14c4, basAllVars.eVar(basAllVars.v.PBP_B14C_MAXPLAN_AMT_MHC))
            sectionOutcomes.Add(basCategoryLookup.c.B14c5, basAllVars.eVar(basAllVars.v.PBP_B14C_MAXPLAN_AMT_EDM))
            sectionOutcomes.Add(basCategoryLookup.c.B14c6, basAllVars.eVar(basAllVars.v.PBP_B14C_MAXPLAN_AMT_TM))
            sectionOutcomes.Add(basCategoryLookup.c.B14c7, basAllVars.eVar(basAllVars.v.PBP_B14C_MAXPLAN_AMT_RAT))
            sectionOutcomes.Add(basCategoryLookup.c.B14c8, basAllVars.eVar(basAllVars.v.PBP_B14C_MAXPLAN_AMT_BSD))
            sectionOutcomes.Add(basCategoryLookup.c.B14c9, basAllVars.eVar(basAllVars.v.PBP_B14C_MAXPLAN_AMT_CS))
            sectionOutcomes.Add(basCategoryLookup.c.B14c10, basAllVars.eVar(basAllVars.v.PBP_B14C_MAXPLAN_AMT_ISA))
            sectionOutcomes.Add(basCategoryLookup.c.B14c11, basAllVars.eVar(basAllVars.v.PBP_B14C_MAXPLAN_AMT_PRS))
            sectionOutcomes.Add(basCategoryLookup.c.B14c12, basAllVars.eVar(basAllVars.v.PBP_B14C_MAXPLAN_AMT_MNT))
            sectionOutcomes.Add(basCategoryLookup.c.B14c13, basAllVars.eVar(basAllVars.v.PBP_B14C_MAXPLAN_AMT_IMR))
            sectionOutcomes.Add(basCategoryLookup.c.B14c14, basAllVars.eVar(basAllVars.v.PBP_B14C_MAXPLAN_AMT_RP))
            sectionOutcomes.Add(basCategoryLookup.c.B14c15, basAllVars.eVar(basAllVars.v.PBP_B14C_MAXPLAN_AMT_WIG))
            sectionOutcomes.Add(basCategoryLookup.c.B14c16, basAllVars.eVar(basAllVars.v.PBP_B14C_MAXPLAN_AMT_WM))
            sectionOutcomes.Add(basCategoryLookup.c.B14c17, basAllVars.eVar(basAllVars.v.PBP_B14C_MAXPLAN_AMT_AT))
            sectionOutcomes.Add(basCategoryLookup.c.B14c18, basAllVars.eVar(basAllVars.v.PBP_B14C_MAXPLAN_AMT_THMS))
            sectionOutcomes.Add(basCategoryLookup.c.B14c19, basAllVars.eVar(basAllVars.v.PBP_B14C_MAXPLAN_AMT_ADCS))
            sectionOutcomes.Add(basCategoryLookup.c.B14c20, basAllVars.eVar(basAllVars.v.PBP_B14C_MAXPLAN_AMT_HBPC))
            sectionOutcomes.Add(basCategoryLookup.c.B14c21, basAllVars.eVar(basAllVars.v.PBP_B14C_MAXPLAN_AMT_IHSS))
            sectionOutcomes.Add(basCategoryLookup.c.B14c22, basAllVars.eVar(basAllVars.v.PBP_B14C_MAXPLAN_AMT_SCE))
            sectionOutcomes.Add(basCategoryLookup.c.B16a, basAllVars.eVar(basAllVars.v.PBP_B16A_MAXPLAN_AMT))
            sectionOutcomes.Add(basCategoryLookup.c.B16b, basAllVars.eVar(basAllVars.v.PBP_B16B_MAXPLAN_AMT))
            sectionOutcomes.Add(basCategoryLookup.c.B17a, basAllVars.eVar(basAllVars.v.PBP_B17A_MAXPLAN_AMT))
            ' B17b has no single column; this literal is only the alias given to the computed B17b
            ' expression built further down.
            sectionOutcomes.Add(basCategoryLookup.c.B17b, "B17B_COMB_MAXPLAN")
            sectionOutcomes.Add(basCategoryLookup.c.B18a, basAllVars.eVar(basAllVars.v.PBP_B18A_MAXPLAN_AMT))
            sectionOutcomes.Add(basCategoryLookup.c.B18b, basAllVars.eVar(basAllVars.v.PBP_B18B_MAXPLAN_AMT))

            ' The match is on the enum name, so "B14" selects B14b and B14c1 through B14c22, and
            ' "B16" selects B16a and B16b. "C" is handled in its own branch with the full
            ' dictionary.
            If sectionin <> "C" Then
                Sectionkey = sectionOutcomes.Where(Function(dic) dic.Key.ToString.Contains(sectionin)).ToList
            End If


            ' Each single-area branch queries only its own table under a fixed alias. It filters
            ' on the QID with single quotes doubled for the SQL literal, and selects qid plus one
            ' column per selected category.
            If sectionin = "B7" Then
                strTables = " PBPB7 a "
                strFilter = "a.QID ='" & Replace(de_public.public_de_qid, "'", "''") & "' "
                strFields = " a.qid "
                For Each pair In Sectionkey
                    strFields = strFields & "," & pair.Value
                Next
            ElseIf sectionin = "B10" Then
                strTables = " PBPB10 b "
                strFilter = "b.QID ='" & Replace(de_public.public_de_qid, "'", "''") & "' "
                strFields = " b.qid "
                For Each pair In Sectionkey
                    strFields = strFields & "," & pair.Value
                Next
            ElseIf sectionin = "B13" Then
                strTables = " PBPB13 c "
                strFilter = "c.QID ='" & Replace(de_public.public_de_qid, "'", "''") & "' "
                strFields = " c.qid "
                For Each pair In Sectionkey
                    strFields = strFields & "," & pair.Value
                Next
            ElseIf sectionin = "B14" Then
                strTables = " PBPB14 d "
                strFilter = "d.QID ='" & Replace(de_public.public_de_qid, "'", "''") & "' "
                strFields = " d.qid "
                For Each pair In Sectionkey
                    strFields = strFields & "," & pair.Value
                Next

            ElseIf sectionin = "B16" Then
                strTables = " PBPB16 e "
                strFilter = "e.QID ='" & Replace(de_public.public_de_qid, "'", "''") & "' "
                strFields = " e.qid "
                For Each pair In Sectionkey
                    ' B16b's in-network amount depends on PBP_B16B_MAXBENE_TYPE. A correlated
                    ' subquery on pbpb16 returns the B16A amount when the type is '1' and the B16B
                    ' amount otherwise. The result is aliased to the dictionary value so the
                    ' lookup by pair.Value still finds it.
                    If pair.Key = basCategoryLookup.c.B16b Then
                        strFields = strFields & ","
                        strFields = strFields & " (select B16bmaxplanamt from ("
                        'add the string .. which should be a select to pick either
                        strFields = strFields & " select IIF(PBP_B16B_MAXBENE_TYPE = '1',PBP_B16A_MAXPLAN_AMT, PBP_B16B_MAXPLAN_AMT) as B16bmaxplanamt from pbpb16 where qid = '" & Replace(de_public.public_de_qid, "'", "''") & "' ) z) as " & pair.Value
                    Else
                        strFields = strFields & "," & pair.Value
                    End If
                Next
            ElseIf sectionin = "B17" Then

                strTables = " PBPB17 f "
                strFilter = "f.QID ='" & Replace(de_public.public_de_qid, "'", "''") & "' "
                strFields = " f.qid "

                For Each pair In Sectionkey
                    ' B17b is computed inline instead of read from one column. When
                    ' PBP_B17B_MAXPLAN_TYPE is '1' the B17A amount is used. Otherwise Switch takes
                    ' the combined amount when the combined flag is '1'.
                    If pair.Key = basCategoryLookup.c.B17b Then
                        'A-17B was modified to follow the same formula as listed in B17


                        strFields = strFields & ","
                        strFields = strFields & "IIF (PBP_B17B_MAXPLAN_TYPE = '1',cdbl(PBP_B17A_MAXPLAN_AMT), switch(PBP_B17B_COMB_MAXPLAN_YN =  '1',cDBL(PBP_B17B_COMB_MAXPLAN_AMT & '0'),"
                        ' These Switch arms apply when the combined flag is '2'. Each arm tests
                        ' whether one individual amount (CL, EGS, EGL, EGF, UPG) is at least each
                        ' of the other four, and if so returns it, so the largest individual
                        ' amount wins. On a tie the earlier arm in this order is chosen. If no arm
                        ' matches, Switch yields Null and the category reads as blank.
                        strFields = strFields & "PBP_B17B_COMB_MAXPLAN_YN = '2'  AND cDBL(PBP_B17B_INDV_MAXPLAN_AMT_CL & '0') >= cDBL(PBP_B17B_INDV_MAXPLAN_AMT_EGS & '0') AND cDBL(PBP_B17B_INDV_MAXPLAN_AMT_CL & '0') >= cDBL(PBP_B17B_INDV_MAXPLAN_AMT_EGL & '0') AND cDBL(PBP_B17B_INDV_MAXPLAN_AMT_CL & '0') >=cDBL( PBP_B17B_INDV_MAXPLAN_AMT_EGF & '0') AND cDBL(PBP_B17B_INDV_MAXPLAN_AMT_CL & '0') >= cDBL(PBP_B17B_INDV_MAXPLAN_AMT_UPG & '0') ,cDBL(PBP_B17B_INDV_MAXPLAN_AMT_CL & '0'),"
                        strFields = strFields & "PBP_B17B_COMB_MAXPLAN_YN = '2'  AND cDBL(PBP_B17B_INDV_MAXPLAN_AMT_EGS & '0') >=cDBL(PBP_B17B_INDV_MAXPLAN_AMT_CL & '0') AND cDBL(PBP_B17B_INDV_MAXPLAN_AMT_EGS & '0') >= cDBL(PBP_B17B_INDV_MAXPLAN_AMT_EGL & '0') AND cDBL( PBP_B17B_INDV_MAXPLAN_AMT_EGS & '0') >= cDBL(PBP_B17B_INDV_MAXPLAN_AMT_EGF & '0') AND cDBL(PBP_B17B_INDV_MAXPLAN_AMT_EGS & '0')>= cDBL( PBP_B17B_INDV_MAXPLAN_AMT_UPG & '0'),cDBL(PBP_B17B_INDV_MAXPLAN_AMT_EGS & '0'),"
                        strFields = strFields & "PBP_B17B_COMB_MAXPLAN_YN = '2'  AND cDBL(PBP_B17B_INDV_MAXPLAN_AMT_EGL & '0') >= cDBL(PBP_B17B_INDV_MAXPLAN_AMT_CL & '0') AND cDBL(PBP_B17B_INDV_MAXPLAN_AMT_EGL & '0') >= cDBL(PBP_B17B_INDV_MAXPLAN_AMT_EGS & '0') AND cDBL(PBP_B17B_INDV_MAXPLAN_AMT_EGL & '0') >= cDBL(PBP_B17B_INDV_MAXPLAN_AMT_EGF & '0') AND cDBL(PBP_B17B_INDV_MAXPLAN_AMT_EGL & '0') >= cDBL(PBP_B17B_INDV_MAXPLAN_AMT_UPG & '0'),cDBL(PBP_B17B_INDV_MAXPLAN_AMT_EGL & '0'),"
                        strFields = strFields & "PBP_B17B_COMB_MAXPLAN_YN = '2'  AND cDBL(PBP_B17B_INDV_MAXPLAN_AMT_EGF & '0') >= cDBL(PBP_B17B_INDV_MAXPLAN_AMT_CL & '0') AND cDBL(PBP_B17B_INDV_MAXPLAN_AMT_EGF & '0') >= cDBL(PBP_B17B_INDV_MAXPLAN_AMT_EGS & '0') AND cDBL(PBP_B17B_INDV_MAXPLAN_AMT_EGF & '0') >= cDBL(PBP_B17B_INDV_MAXPLAN_AMT_EGL & '0') AND cDBL(PBP_B17B_INDV_MAXPLAN_AMT_EGF & '0') >= cDBL(PBP_B17B_INDV_MAXPLAN_AMT_UPG & '0'),cDBL(PBP_B17B_INDV_MAXPLAN_AMT_EGF & '0'),"
                        strFields = strFields & "PBP_B17B_COMB_MAXPLAN_YN = '2'  AND cDBL(PBP_B17B_INDV_MAXPLAN_AMT_UPG & '0') >= cDBL(PBP_B17B_INDV_MAXPLAN_AMT_CL & '0') AND cDBL(PBP_B17B_INDV_MAXPLAN_AMT_UPG & '0') >= cDBL(PBP_B17B_INDV_MAXPLAN_AMT_EGS & '0') AND cDBL(PBP_B17B_INDV_MAXPLAN_AMT_UPG & '0') >= cDBL(PBP_B17B_INDV_MAXPLAN_AMT_EGL & '0') AND cDBL(PBP_B17B_INDV_MAXPLAN_AMT_UPG & '0') >= cDBL(PBP_B17B_INDV_MAXPLAN_AMT_EGF & '0'), cDBL(PBP_B17B_INDV_MAXPLAN_AMT_UPG & '0')"
                        ' Aliasing the expression to "B17B_COMB_MAXPLAN" lets the later
                        ' Item(pair.Value) read find the computed value.
                        strFields = strFields & ")) as " & pair.Value
                    Else
                        strFields = strFields & "," & pair.Value
                    End If
                Next
            ElseIf sectionin = "B18" Then
                strTables = " PBPB18 g "
                strFilter = "g.QID ='" & Replace(de_public.public_de_qid, "'", "''") & "' "
                strFields = " g.qid "
                For Each pair In Sectionkey
                    ' Same pattern as B16b: when PBP_B18B_MAXPLAN_TYPE is '1' the B18A amount
                    ' stands in for B18B, and the column is aliased to the dictionary value.
                    If pair.Key = basCategoryLookup.c.B18b Then
                        strFields = strFields & ","
                        strFields = strFields & " (select B18bmaxplanamt from ("
                        'add the string .. which should be a select to pick either
                        strFields = strFields & " select IIF(PBP_B18B_MAXPLAN_TYPE = '1',PBP_B18A_MAXPLAN_AMT, PBP_B18B_MAXPLAN_AMT) as B18bmaxplanamt from pbpb18 where qid = '" & Replace(de_public.public_de_qid, "'", "''") & "' ) z) as " & pair.Value
                    Else
                        strFields = strFields & "," & pair.Value
                    End If
                Next
            ElseIf sectionin = "C" Then

                ' Section C takes all B sections and groups into one single query

                strTables = "  PBPB7 a, PBPB10 b, PBPB13 c, PBPB14 d, PBPB16 e, PBPB17 f, PBPB18 g "
                ' The seven area tables are inner-joined on qid. If any one of them has no row for
                ' this QID, the query returns no rows, no group is checked, and the result is
                ' "NO".
                strFilter = " a.qid = b.qid and a.QID ='" & Replace(de_public.public_de_qid, "'", "''") & "' "
                strFilter = strFilter & " and a.qid = c.qid and a.qid = d.qid and a.qid = e.qid and a.qid = f.qid and a.qid = g.qid "
                strFields = " a.qid "


                ' The "C" scope checks every category, so the filtered list is replaced with the
                ' whole dictionary. The loop below combines the B16b, B17b and B18b special
                ' columns in one select list.
                Sectionkey = sectionOutcomes.ToList


                For Each pair In Sectionkey
                    If pair.Key = basCategoryLookup.c.B17b Then
                        'A-17B was modified to follow the same formula as listed in B17


                        strFields = strFields & ","
                        strFields = strFields & "IIF (PBP_B17B_MAXPLAN_TYPE = '1',cdbl(PBP_B17A_MAXPLAN_AMT), switch(PBP_B17B_COMB_MAXPLAN_YN =  '1',cDBL(PBP_B17B_COMB_MAXPLAN_AMT & '0'),"
                        strFields = strFields & "PBP_B17B_COMB_MAXPLAN_YN = '2'  AND cDBL(PBP_B17B_INDV_MAXPLAN_AMT_CL & '0') >= cDBL(PBP_B17B_INDV_MAXPLAN_AMT_EGS & '0') AND cDBL(PBP_B17B_INDV_MAXPLAN_AMT_CL & '0') >= cDBL(PBP_B17B_INDV_MAXPLAN_AMT_EGL & '0') AND cDBL(PBP_B17B_INDV_MAXPLAN_AMT_CL & '0') >=cDBL( PBP_B17B_INDV_MAXPLAN_AMT_EGF & '0') AND cDBL(PBP_B17B_INDV_MAXPLAN_AMT_CL & '0') >= cDBL(PBP_B17B_INDV_MAXPLAN_AMT_UPG & '0') ,cDBL(PBP_B17B_INDV_MAXPLAN_AMT_CL & '0'),"
                        strFields = strFields & "PBP_B17B_COMB_MAXPLAN_YN = '2'  AND cDBL(PBP_B17B_INDV_MAXPLAN_AMT_EGS & '0') >=cDBL(PBP_B17B_INDV_MAXPLAN_AMT_CL & '0') AND cDBL(PBP_B17B_INDV_MAXPLAN_AMT_EGS & '0') >= cDBL(PBP_B17B_INDV_MAXPLAN_AMT_EGL & '0') AND cDBL( PBP_B17B_INDV_MAXPLAN_AMT_EGS & '0') >= cDBL(PBP_B17B_INDV_MAXPLAN_AMT_EGF & '0') AND cDBL(PBP_B17B_INDV_MAXPLAN_AMT_EGS & '0')>= cDBL( PBP_B17B_INDV_MAXPLAN_AMT_UPG & '0'),cDBL(PBP_B17B_INDV_MAXPLAN_AMT_EGS & '0'),"
                        strFields = strFields & "PBP_B17B_COMB_MAXPLAN_YN = '2'  AND cDBL(PBP_B17B_INDV_MAXPLAN_AMT_EGL & '0') >= cDBL(PBP_B17B_INDV_MAXPLAN_AMT_CL & '0') AND cDBL(PBP_B17B_INDV_MAXPLAN_AMT_EGL & '0') >= cDBL(PBP_B17B_INDV_MAXPLAN_AMT_EGS & '0') AND cDBL(PBP_B17B_INDV_MAXPLAN_AMT_EGL & '0') >= cDBL(PBP_B17B_INDV_MAXPLAN_AMT_EGF & '0') AND cDBL(PBP_B17B_INDV_MAXPLAN_AMT_EGL & '0') >= cDBL(PBP_B17B_INDV_MAXPLAN_AMT_UPG & '0'),cDBL(PBP_B17B_INDV_MAXPLAN_AMT_EGL & '0'),"
                        strFields = strFields & "PBP_B17B_COMB_MAXPLAN_YN = '2'  AND cDBL(PBP_B17B_INDV_MAXPLAN_AMT_EGF & '0') >= cDBL(PBP_B17B_INDV_MAXPLAN_AMT_CL & '0') AND cDBL(PBP_B17B_INDV_MAXPLAN_AMT_EGF & '0') >= cDBL(PBP_B17B_INDV_MAXPLAN_AMT_EGS & '0') AND cDBL(PBP_B17B_INDV_MAXPLAN_AMT_EGF & '0') >= cDBL(PBP_B17B_INDV_MAXPLAN_AMT_EGL & '0') AND cDBL(PBP_B17B_INDV_MAXPLAN_AMT_EGF & '0') >= cDBL(PBP_B17B_INDV_MAXPLAN_AMT_UPG & '0'),cDBL(PBP_B17B_INDV_MAXPLAN_AMT_EGF & '0'),"
                        strFields = strFields & "PBP_B17B_COMB_MAXPLAN_YN = '2'  AND cDBL(PBP_B17B_INDV_MAXPLAN_AMT_UPG & '0') >= cDBL(PBP_B17B_INDV_MAXPLAN_AMT_CL & '0') AND cDBL(PBP_B17B_INDV_MAXPLAN_AMT_UPG & '0') >= cDBL(PBP_B17B_INDV_MAXPLAN_AMT_EGS & '0') AND cDBL(PBP_B17B_INDV_MAXPLAN_AMT_UPG & '0') >= cDBL(PBP_B17B_INDV_MAXPLAN_AMT_EGL & '0') AND cDBL(PBP_B17B_INDV_MAXPLAN_AMT_UPG & '0') >= cDBL(PBP_B17B_INDV_MAXPLAN_AMT_EGF & '0'), cDBL(PBP_B17B_INDV_MAXPLAN_AMT_UPG & '0')"
                        strFields = strFields & ")) as " & pair.Value
                    ElseIf pair.Key = basCategoryLookup.c.B16b Then
                        strFields = strFields & ","
                        strFields = strFields & " (select B16bmaxplanamt from ("
                        'add the string .. which should be a select to pick either
                        strFields = strFields & " select IIF(PBP_B16B_MAXBENE_TYPE = '1',PBP_B16A_MAXPLAN_AMT, PBP_B16B_MAXPLAN_AMT) as B16bmaxplanamt from pbpb16 where qid = '" & Replace(de_public.public_de_qid, "'", "''") & "' ) z) as " & pair.Value
                    ElseIf pair.Key = basCategoryLookup.c.B18b Then

                        strFields = strFields & ","
                        strFields = strFields & " (select B18bmaxplanamt from ("
                        'add the string .. which should be a select to pick either
                        strFields = strFields & " select IIF(PBP_B18B_MAXPLAN_TYPE = '1',PBP_B18A_MAXPLAN_AMT, PBP_B18B_MAXPLAN_AMT) as B18bmaxplanamt from pbpb18 where qid = '" & Replace(de_public.public_de_qid, "'", "''") & "' ) z) as " & pair.Value

                    Else
                        strFields = strFields & "," & pair.Value
                    End If
                Next


            Else
                ' For any other sectionin, strError has not been set yet, so that unset value is
                ' returned without running any query.
                ValidateBC4 = strError
                GoTo abort
            End If

            ' Only the "C" scope names a field for the uncovered-category warning. Single-area
            ' scopes set blnErr here, so any later "YES" result also triggers the pbp status
            ' updates below.
            If sectionin = "C" Then
                strXIDs = "PBP_C_OON_OUTPT_MAXPLAN_AMT"
            Else
                blnErr = True
                strXIDs = Nothing
            End If
            strsql = "Select " & strFields & " FROM " & strTables & " WHERE " & strFilter
            ' OpenRecordset returns a DataSet whose rows are read from the "BASE" table. Only row
            ' 0 is used below as the in-network amounts.
            dtrRS1 = Transaction.OpenRecordset(strsql, PBPDataConn, Nothing)

            If dtrRS1.Tables("BASE").Rows.Count > 0 Then

                ' Process on the OON File

                ' Change in Logic : Get the OON file first

                strsql = "Select * FROM PBPC_OON " & "WHERE QID = '" & Replace(de_public.public_de_qid, "'", "''") & "' ORDER by val(PBP_C_OON_OUTPT_GROUP_NUM_ID) "
                ' Group rows are ordered by the numeric value of the group id, so "10" sorts after
                ' "9". Warnings are therefore raised in group order.
                dtrRS2 = Transaction.OpenRecordset(strsql, PBPDataConn, Nothing)

                If dtrRS2.Tables("BASE").Rows.Count > 0 Then


                    ' Loop OON by Number of Rows
                    For lngRecs = 0 To dtrRS2.Tables("BASE").Rows.Count - 1

                        ' Groups 1-6 Validate against current section
                        With dtrRS2.Tables("BASE").Rows(lngRecs)


                            ' strThis collects the amount mismatches of the current group only and
                            ' is reset for every OON row.
                            strThis = Nothing

                            strOONGrp4Amt = Trim(.Item("PBP_C_OON_OUTPT_MAXPLAN_AMT") & vbNullString)
                            ' The group's category selection is wrapped in a Picklist. Its
                            ' Contains is called both with short codes such as "16a" and with
                            ' category enum values.
                            PL = New Picklist(Trim(.Item("PBP_C_OON_OUT_NMC_BENDESC_CATS") & vbNullString))


                            ' CInt raises on a blank or non-numeric group id. Control then goes to
                            ' the Catch block and the function returns "YES".
                            lngGroupNum = CInt(Trim(.Item("PBP_C_OON_OUTPT_GROUP_NUM_ID") & vbNullString))

                            strGroup4Title = " OON - Group " & lngGroupNum

                            ' strGrpError lists, for this group only, the categories that the
                            ' in-network entry string says cannot be offered here.
                            strGrpError = Nothing

                            ' Check if OON Group is marked YES

                            If Trim(.Item("PBP_C_OON_OUTPT_MAXPLAN_YN") & vbNullString) = "1" Then

                                'Trying to Match

                                If PL.DataString <> vbNullString And strOONGrp4Amt <> vbNullString Then


                                    ' These checks run only for a group answered '1' that has both
                                    ' a picklist and an amount. A category is flagged when the
                                    ' group picks it and varInMaxPlanTemp contains its code. The
                                    ' 16a test requires semicolons on both sides; the other tests
                                    ' look only for the code followed by a semicolon.
                                    If sectionin = "C" Or sectionin = "B16" Then

                                        If PL.Contains("16a") And varInMaxPlanTemp.Contains(";16a;") Then
                                            strGrpError = strGrpError & basCategoryLookup.ErrorTitle(basCategoryLookup.c.B16a) & vbNewLine
                                        End If

                                        If PL.Contains("16b") And varInMaxPlanTemp.Contains("16b;") Then
                                            strGrpError = strGrpError & basCategoryLookup.ErrorTitle(basCategoryLookup.c.B16b) & vbNewLine
                                        End If

                                    End If

                                    If sectionin = "C" Or sectionin = "B17" Then

                                        If PL.Contains("17a") And varInMaxPlanTemp.Contains("17a;") Then
                                            strGrpError = strGrpError & basCategoryLookup.ErrorTitle(basCategoryLookup.c.B17a) & vbNewLine
                                        End If

                                        If PL.Contains("17b") And varInMaxPlanTemp.Contains("17b;") Then
                                            strGrpError = strGrpError & basCategoryLookup.ErrorTitle(basCategoryLookup.c.B17b) & vbNewLine
                                        End If

                                    End If

                                    If sectionin = "C" Or sectionin = "B18" Then

                                        If PL.Contains("18a") And varInMaxPlanTemp.Contains("18a;") Then
                                            strGrpError = strGrpError & basCategoryLookup.ErrorTitle(basCategoryLookup.c.B18a) & vbNewLine
                                        End If

                                        If PL.Contains("18b") And varInMaxPlanTemp.Contains("18b;") Then
                                            strGrpError = strGrpError & basCategoryLookup.ErrorTitle(basCategoryLookup.c.B18b) & vbNewLine
                                        End If

                                    End If

                                    ' Any flagged category makes the result "YES". Only the "C"
                                    ' scope turns it into a warning on the group's YES/NO field,
                                    ' with the flagged titles appended.
                                    If strGrpError <> Nothing Then

                                        strError = "YES"

                                        If sectionin = "C" Then

                                            Call Fill_Warn_Array(locvars, "PBP_C_OON_OUTPT_MAXPLAN_YN", "Must be No.  " &
                                        "Plans offering a Maximum Plan Benefit ""Both In-network and Out-of-Network"" in the following Section B categories, cannot offer a Maximum Plan Benefit in Group " & lngGroupNum & ":" & vbNewLine & strGrpError,
                                          errormsgtype, Errorcollection, "Group " & lngGroupNum & " -  OON ")
                                        End If

                                    End If

                                    ' Loop the Support only array to evaluate the OON Amt against
                                    For Each pair In Sectionkey

                                        ' The category's display title is the key used in strX,
                                        ' strSections, strThis and the warning texts.
                                        Dim varSectionName As String = basCategoryLookup.ErrorTitle(pair.Key)

                                        'Handle all the values coming from the db
                                        If Trim(dtrRS1.Tables("BASE").Rows(0).Item(pair.Value) & vbNullString) <> vbNullString Then
                                            dblIv = Val(Trim(dtrRS1.Tables("BASE").Rows(0).Item(pair.Value) & vbNullString))

                                        Else
                                            ' A blank in-network amount becomes -1. It then never
                                            ' counts as positive, but it still differs from any
                                            ' positive OON amount.
                                            dblIv = -1

                                        End If


                                        ' A category with a positive in-network amount that this
                                        ' group does not pick is queued as uncovered. This only
                                        ' happens if no earlier group covered it and it is not
                                        ' already queued.
                                        If Val(dblIv) > 0 And Not PL.Contains(pair.Key) And InStr(strX, varSectionName & "|") = 0 And InStr(strSections, varSectionName & "|") = 0 Then
                                            strSections = strSections & varSectionName & "|"
                                        End If

                                        'If match between Categories Selection is OK
                                        If PL.Contains(pair.Key) Then

                                            ' Categories already flagged for this group are
                                            ' skipped entirely. They are neither marked covered
                                            ' nor checked for amount, and they are not removed
                                            ' from the uncovered list.
                                            If InStr(strGrpError, varSectionName) = 0 Then

                                                If InStr(strX, varSectionName) = 0 Then
                                                    strX = strX & varSectionName & "|"
                                                End If

                                                'If OON Amount is populated and Different than IN Section

                                                If (dblIv > 0 Or Val(strOONGrp4Amt) > 0) And dblIv <> Val(strOONGrp4Amt) Then

                                                    ' This is reached when either amount is positive and
                                                    ' they differ. Example: in-network 500 and OON "400"
                                                    ' is a mismatch. In-network blank (-1) and OON "0"
                                                    ' is not, since neither is positive. In-network
                                                    ' blank and OON "300" is a mismatch.
                                                    If strThis <> vbNullString Then
                                                        strThis = strThis & vbNewLine
                                                    End If

                                                    strThis = strThis & varSectionName

                                                    strError = "YES"

                                                End If

                                                ' Picking the category in any group clears it from
                                                ' the uncovered list, even if an earlier group had
                                                ' queued it.
                                                If InStr(strSections, varSectionName & "|") > 0 Then
                                                    strSections = Replace(strSections, varSectionName & "|", "")
                                                End If

                                            End If
                                        End If



                                    Next


                                End If
                            Else
                                ' Check if OON Group is marked as NO

                                If Trim(.Item("PBP_C_OON_OUTPT_MAXPLAN_YN") & vbNullString) = "2" Then

                                    ' OON is No
                                    For Each pair In Sectionkey


                                        ' A group answered '2' goes through the same covered,
                                        ' uncovered and mismatch bookkeeping, without the YES-only
                                        ' flagged-category step. Groups with any other answer, or
                                        ' a '1' group missing its picklist or amount, add nothing
                                        ' here.
                                        Dim varSectionName As String = basCategoryLookup.ErrorTitle(pair.Key)

                                        'Handle all the values coming from the db
                                        If Trim(dtrRS1.Tables("BASE").Rows(0).Item(pair.Value).ToString & vbNullString) <> vbNullString Then
                                            dblIv = Val(Trim(dtrRS1.Tables("BASE").Rows(0).Item(pair.Value) & vbNullString))
                                        Else
                                            dblIv = -1
                                        End If


                                        If Val(dblIv) > 0 And Not PL.Contains(pair.Key) And InStr(strX, varSectionName & "|") = 0 And InStr(strSections, varSectionName & "|") = 0 Then
                                            strSections = strSections & varSectionName & "|"
                                        End If

                                        ' This assumes the title contains a colon. The text before
                                        ' it, wrapped in semicolons, must be absent from
                                        ' varInMaxPlanTemp for the category to be checked. A title
                                        ' without a colon gives Mid a negative length, which
                                        ' raises and ends in the Catch block.
                                        If PL.Contains(pair.Key) And InStr(varInMaxPlanTemp, ";" & Mid(varSectionName, 1, InStr(varSectionName, ":") - 1) & ";") = 0 Then

                                            If InStr(strX, varSectionName) = 0 Then
                                                strX = strX & varSectionName & "|"
                                            End If

                                            'If OON Amount is populated and Different than IN Section

                                            If (dblIv > 0 Or Val(strOONGrp4Amt) > 0) And dblIv <> Val(strOONGrp4Amt) Then

                                                If strThis <> vbNullString Then
                                                    strThis = strThis & vbNewLine
                                                End If

                                                strThis = strThis & varSectionName

                                                strError = "YES"

                                            End If
                                            If InStr(strSections, varSectionName & "|") > 0 Then
                                                strSections = Replace(strSections, varSectionName & "|", "")
                                            End If
                                        End If

                                    Next


                                End If
                            End If

                        End With

                        ' Error for the group
                        If strThis <> "" Then
                            ' Per-group mismatches become a warning on the amount field only for
                            ' "C". For a single area they just set blnErr, which leads to the
                            ' status updates.
                            If sectionin = "C" Then

                                Call Fill_Warn_Array(locvars, "PBP_C_OON_OUTPT_MAXPLAN_AMT", strMsg & strGroup4Title & vbNewLine & strThis,
                                errormsgtype, Errorcollection, "Group " & lngGroupNum & " -  OON ")
                            Else
                                blnErr = True
                            End If

                        End If

                    Next

                    ' Uncovered categories are only final after every group has been seen, so this
                    ' test is made once, after the loop.
                    dtrRS2 = Nothing


                    ' Error for the sections
                    If strSections <> "" Then
                        strError = "YES"
                    End If

                End If
            End If

            dtrRS1 = Nothing

            ' strError is set to "YES" by flagged categories, amount mismatches or uncovered
            ' categories. Otherwise the function returns "NO".
            If strError = "YES" Then

                ' Add the warning
                If sectionin = "C" Then
                Else
                    blnErr = True
                End If

                If strSections <> "" Then
                    ' The uncovered-category warning is raised for every scope. For single areas
                    ' strXIDs is Nothing, so no field name is passed.
                    Call Fill_Warn_Array(locvars, strXIDs, strMsgCats & vbNewLine & strSections,
                    errormsgtype, Errorcollection, Nothing)
                End If


                ' blnErr is only ever set on single-area paths, so a "C" run never changes the pbp
                ' status columns.
                If blnErr = True Then
                    ' This updates pbp for this QID. status_c is set to "2" where it is present,
                    ' not already '1', and the FFS bid flag is not '1'. status_A is set to "3"
                    ' under a similar filter without the bid-flag test.
                    Transaction.SaveSQLToDBRaw(PBPDataConn, "pbp", " qid = '" & Replace(de_public.public_de_qid, "'", "''") & "' and status_c is not null and status_c  <> '1' and PBP_A_FFS_BID_C_YN & '' <> '1'  ", "status_c", "2")
                    Transaction.SaveSQLToDBRaw(PBPDataConn, "pbp", " qid = '" & Replace(de_public.public_de_qid, "'", "''") & "' and status_A is not null and status_A  <> '1' ", "status_A", "3")
                End If

                ValidateBC4 = strError
            Else

                ValidateBC4 = "NO"
            End If

            ' Jumping to abort keeps the ValidateBC4 value set above and skips the statement after
            ' the Try block.
            GoTo abort

        Catch
            ' Any exception, including a bad group id or a failed query, shows a message box and
            ' reports the section as failed with "YES".
            Share.MsgBox("error occurred inValidateBD4")
            ValidateBC4 = "YES"
        End Try

        ValidateBC4 = ValidateBC4
abort:

    End Function


#End Region


#End Region

End Module
