Partial Module basPBPValidate

    ''' <summary>
    ''' Checks every VBID package row for the section and adds a warning for each selected category
    ''' whose matching Section B entry is not "2". Returns True only when no warning was raised and
    ''' no error occurred. in_NMC_Cats names the category column read from each row, the field
    ''' passed to Fill_Warn_Array, and the key given to Load_Services_B19_SubCat.
    ''' </summary>
    Public Function ValidateB19_PartCBenefits(ByVal inSection As String, ByVal in_NMC_Cats As String, ByVal locvars As Collection, _
                             ByRef ErrorCollection As Collection, _
                             ByVal s15HIYN As String) As Boolean
        ' The value set here is replaced at the end by ValidateAnswer, so the result the caller
        ' sees depends only on that variable and not on this early assignment.
        ValidateB19_PartCBenefits = True
        ' Starts as Nothing so that the Catch block can clear it the same way whether or not the
        ' query ran.
        Dim rs As DataSet = Nothing
        ' Holds the trimmed group ID of the row being scanned. It is written into the package text
        ' of every warning raised for that row, so "7" shows up as "Package 7".
        Dim OSB_PBP_VBID_GROUP_ID As String
        ' Holds the current row's stored category list with a ";" put in front. It is rebuilt for
        ' each row, so no matches carry over from one package to the next.
        Dim tmpCategories As String = Nothing
        Dim tmpCategoryIndex As String = Nothing
        ' Holds the trimmed display name of the category being warned about. It fills the second
        ' placeholder of the message template.
        Dim tmpCategoryName As String = Nothing
        Dim tmpCategoriesName() As String = Nothing
        Dim tmpCategoriesDescID() As String = Nothing
        ' Both arrays are cleared again right before the load call, so whatever they hold
        ' afterwards comes only from that call.
        tmpCategoriesName = Nothing
        tmpCategoriesDescID = Nothing
        ' A per-ID flag meaning "warn for this category". Only a branch of the If/ElseIf chain
        ' below can set it to True.
        Dim CheckDetails As Boolean = False
        ' Template with three placeholders that are filled for each warning: the section and
        ' package, the category name, and the Section B section label.
        Dim errmsgx As String = "[XXX_PACKAGENUM_XXX] - [XXX_NMCCategoryName_XXX] is selected on B-19a Base 1 and should not be since it is not offered as a " _
                            & "mandatory Non-Medicare-covered benefit in Section [XXX_SectionBCategory_XXX]. NOTE: Additional benefits should be entered in 19b: VBID - Additional Benefits."
        ' Holds the Section B label that fills the third placeholder. It is set again for every
        ' matched ID before the chain runs.
        Dim errmsgxType As String = Nothing
        ' A local copy of s15HIYN, tested only for category "15".
        Dim s15HIWarningDone As String = s15HIYN

        ' Starts as True. It becomes False only when some warning was flagged after the scan or
        ' when the Catch block runs, and it is what the function finally returns.
        Dim ValidateAnswer As Boolean = True

        ' Highest valid index of the ID array. It is the upper bound of the inner loop, so every
        ' ID from position 1 up to and including this index is searched in each row.
        Dim upbound As Integer
        ' Fills both arrays for in_NMC_Cats. upbound is taken from the ID array, and the name
        ' array is read one index lower.
        Load_Services_B19_SubCat(in_NMC_Cats, tmpCategoriesName, tmpCategoriesDescID)
        ' This line and the load call above run outside the Try. If either of them throws, the
        ' exception goes to the caller instead of being reported by the Catch block, and no result
        ' is returned.
        upbound = UBound(tmpCategoriesDescID)
        ' A "NO"/"YES" text flag rather than a Boolean. It turns "YES" on the first warning and
        ' never goes back to "NO" during the call, so a single warning anywhere makes the function
        ' return False.
        Dim ValidateAnswer_Check As String = "NO"

        ' The Try covers the query, both loops and every warning, so a failure at any point ends
        ' the scan early. Warnings already added are kept.
        Try
            ' "B19A" reads PBPB19_VBID, and any other section value reads PBPB19_4_VBID. The
            ' single quotes in QID are doubled to keep the SQL literal intact. val() sorts group
            ' IDs as numbers, so package 10 comes after package 9 and warnings follow package
            ' order.
            If inSection = "B19A" Then
                ' Both queries select the same columns with the same filter and order and differ
                ' only in table name. A change to the filter or the sort has to be made in both
                ' branches to keep the two sections the same.
                rs = Transaction.OpenRecordset("select * from PBPB19_VBID a where a.QID = '" & _
                                                        Replace(GetValidateValue("QID"), "'", "''") & "' order by val(a.PBP_VBID_GROUP_ID) ", PublicDeclares.de_public.public_de_vbidconn, Nothing)
            Else
                ' Used for every section value other than "B19A", not only for a specific one. An
                ' unexpected inSection therefore still reads PBPB19_4_VBID, and its Mid text still
                ' appears in the warnings.
                rs = Transaction.OpenRecordset("select * from PBPB19_4_VBID a where a.QID = '" & _
                                                       Replace(GetValidateValue("QID"), "'", "''") & "' order by val(a.PBP_VBID_GROUP_ID) ", PublicDeclares.de_public.public_de_vbidconn, Nothing)
            End If

            ' The query result is read from the "BASE" table. With no rows, nothing is checked and
            ' the result stays True.
            If rs.Tables("BASE").Rows.Count > 0 Then
                ' kk follows the row order returned by the query, so packages are checked, and
                ' their warnings added, in ascending numeric group-ID order.
                For kk As Integer = 0 To rs.Tables("BASE").Rows.Count - 1
                    ' The & "" turns a DBNull group ID into "" before Trim.
                    OSB_PBP_VBID_GROUP_ID = Trim(rs.Tables("BASE").Rows(kk).Item("PBP_VBID_GROUP_ID") & "")
                    ' The leading ";" lets the first stored entry match the ";id;" search. An
                    ' entry matches only when a ";" follows it in the stored value, so "1a;3-1;"
                    ' becomes ";1a;3-1;" and both IDs match. Matching whole tokens keeps "14c1"
                    ' from matching inside "14c10".
                    tmpCategories = ";" & Trim(rs.Tables("BASE").Rows(kk).Item(in_NMC_Cats) & "")

                    ' In VB, comparing a String with Nothing treats Nothing as "". Because
                    ' tmpCategories always starts with ";", a row whose category column is empty
                    ' or null gives just ";". That contains no ";id;" token, so the row adds no
                    ' warning.
                    If tmpCategories <> Nothing Then
                        ' Starts at 1 because IDs are read from position 1 up to UBound. Position
                        ' 0 of tmpCategoriesDescID is never compared.
                        For ddx As Integer = 1 To upbound
                            ' String.Contains is an ordinal, case-sensitive match, so a stored
                            ' "1A" does not match the ID "1a". Each ID is searched on its own, so
                            ' one row can add several warnings, one for each matched ID that fails
                            ' its check.
                            If tmpCategories.Contains(";" & tmpCategoriesDescID(ddx) & ";") = True Then
                                ' This matched ID picks the branch below. The comparisons are
                                ' exact string equality, so "14c1" and "14c10" each reach only
                                ' their own branch, whatever order the chain lists them in.
                                tmpCategoryIndex = tmpCategoriesDescID(ddx)
                                ' Reset for each matched ID so that a hit on an earlier category
                                ' does not raise a warning for this one.
                                CheckDetails = False
                                ' This is the default section label, "B-" plus the ID, so "4c1"
                                ' reports "B-4c1". The branches that list several IDs under one
                                ' section override it, so "3-2" reports "B-3" and "14c5" reports
                                ' "B-14c".
                                errmsgxType = "B-" & tmpCategoryIndex

                                ' VB's And does not short-circuit, so every branch reads its
                                ' OSB_Collection entries even when the index differs. Each key
                                ' tested before the matching branch is looked up on every pass.
                                ' The & "" turns a Nothing value into "", so an empty entry counts
                                ' as not "2" and raises the warning. For "1a", all four fields
                                ' must differ from "2".
                                If tmpCategoryIndex = "1a" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B1A_BENDESC_AMO_UP").value & "" <> "2" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B1A_BENDESC_AMO_AD").value & "" <> "2" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B1A_BENDESC_AMO_NMCS").value & "" <> "2" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B1A_BENDESC_AMO_IACT_BONLY").value & "" <> "2" Then
                                    ' For example, if PBP_B1A_BENDESC_AMO_UP is "2" and the other
                                    ' three are "1", one of the conditions is False and "1a" is
                                    ' not flagged. Only when none of the four fields is "2" does
                                    ' the warning come out, labelled "B-1a".
                                    CheckDetails = True
                                ElseIf tmpCategoryIndex = "1b" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B1B_BENDESC_AMO_AD").value & "" <> "2" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B1B_BENDESC_AMO_NMCS").value & "" <> "2" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B1B_BENDESC_AMO_BONLY").value & "" <> "2" Then

                                    ' "1b" works like "1a" but over three fields, with no UP
                                    ' field. Any one of them being "2" is enough to suppress the
                                    ' warning, which otherwise reports "B-1b".
                                    CheckDetails = True

                                ElseIf tmpCategoryIndex = "2" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B2_BENDESC_AMO_NMCS").value & "" <> "2" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B2_BENDESC_AMO_AD").value & "" <> "2" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B2_BENDESC_AMO_BONLY").value & "" <> "2" Then

                                    ' "2" also needs all three of its fields to differ from "2"
                                    ' and keeps the default label "B-2". The ID is the text "2",
                                    ' which is compared with the chain's string literal, not with
                                    ' a number.
                                    CheckDetails = True
                                ElseIf tmpCategoryIndex = "3-1" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B3_BENDESC_AMO_CRS").VALUE & "" <> "2" Then
                                    ' IDs "3-1" through "3-4" each depend on a single field and
                                    ' are grouped under one label. If "3-2" fails its check, the
                                    ' message names section "B-3", not "B-3-2".
                                    CheckDetails = True
                                    ' This overrides the default "B-3-1" set before the chain.
                                    ' Without it, the message would name a section label that
                                    ' differs from the other "3-" IDs.
                                    errmsgxType = "B-3"
                                ElseIf tmpCategoryIndex = "3-2" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B3_BENDESC_AMO_ICRS").VALUE & "" <> "2" Then
                                    CheckDetails = True
                                    errmsgxType = "B-3"
                                ElseIf tmpCategoryIndex = "3-3" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B3_BENDESC_AMO_PRS").VALUE & "" <> "2" Then
                                    CheckDetails = True
                                    errmsgxType = "B-3"
                                ElseIf tmpCategoryIndex = "3-4" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B3_BENDESC_AMO_SETPAD").VALUE & "" <> "2" Then
                                    CheckDetails = True
                                    errmsgxType = "B-3"
                                ElseIf tmpCategoryIndex = "4c1" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B4C_BENDESC_AMO_WEC").VALUE & "" <> "2" Then
                                    ' The "4c" IDs each test one field and keep the default label,
                                    ' so "4c2" reports "B-4c2". In this they differ from the
                                    ' grouped "3-" and "14c" IDs.
                                    CheckDetails = True
                                ElseIf tmpCategoryIndex = "4c2" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B4C_BENDESC_AMO_WUC").VALUE & "" <> "2" Then
                                    CheckDetails = True
                                ElseIf tmpCategoryIndex = "4c3" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B4C_BENDESC_AMO_WET").VALUE & "" <> "2" Then
                                    CheckDetails = True
                                ElseIf tmpCategoryIndex = "7b1" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B7B_BENDESC_AMO_RC").VALUE & "" <> "2" Then
                                    CheckDetails = True
                                ElseIf tmpCategoryIndex = "7b2" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B7B_BENDESC_AMO_OTHER").VALUE & "" <> "2" Then
                                    ' "7b1" and "7b2" also keep their default labels, "B-7b1" and
                                    ' "B-7b2", because neither branch sets errmsgxType.
                                    CheckDetails = True

                                ElseIf tmpCategoryIndex = "7f" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B7F_BENDESC_AMO_RF").VALUE & "" <> "2" Then
                                    ' "7f" and "9d" test one field each and report "B-7f" and
                                    ' "B-9d" through the default label.
                                    CheckDetails = True

                                ElseIf tmpCategoryIndex = "9d" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B9D_BENDESC_AMO").VALUE & "" <> "2" Then
                                    CheckDetails = True

                                ElseIf tmpCategoryIndex = "10b1" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B10B_BENDESC_AMO_PAL").VALUE & "" <> "2" Then
                                    CheckDetails = True
                                    ' Both "10b" IDs report "B-10", dropping the "b" and the
                                    ' digit. For example, "10b2" with its field not "2" yields
                                    ' section "B-10".
                                    errmsgxType = "B-10"
                                ElseIf tmpCategoryIndex = "10b2" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B10B_BENDESC_AMO_AL").VALUE & "" <> "2" Then
                                    CheckDetails = True
                                    errmsgxType = "B-10"
                                ElseIf tmpCategoryIndex = "13a" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B13A_BENDESC_AMO").VALUE & "" <> "2" Then
                                    ' The "13a" through "13f" IDs each read their own field with
                                    ' no suffix and keep default labels such as "B-13c".
                                    CheckDetails = True
                                ElseIf tmpCategoryIndex = "13b" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B13B_BENDESC_AMO").VALUE & "" <> "2" Then
                                    CheckDetails = True
                                ElseIf tmpCategoryIndex = "13c" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B13C_BENDESC_AMO").VALUE & "" <> "2" Then
                                    CheckDetails = True
                                ElseIf tmpCategoryIndex = "13d" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B13D_BENDESC_AMO").VALUE & "" <> "2" Then
                                    CheckDetails = True
                                ElseIf tmpCategoryIndex = "13e" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B13E_BENDESC_AMO").VALUE & "" <> "2" Then
                                    CheckDetails = True
                                ElseIf tmpCategoryIndex = "13f" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B13F_BENDESC_AMO").VALUE & "" <> "2" Then
                                    CheckDetails = True
                                ElseIf tmpCategoryIndex = "14b" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B14B_BENDESC_RPE_AMO").Value & "" <> "2" Then
                                    ' "14b" reads a field whose name ends in RPE_AMO rather than
                                    ' AMO. Its label stays the default "B-14b".
                                    CheckDetails = True
                                ElseIf tmpCategoryIndex = "14c1" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_HEC").Value & "" <> "2" Then
                                    CheckDetails = True
                                    ' All twenty-two "14c" IDs share the label "B-14c", so two
                                    ' failing "14c" IDs in the same package give two messages that
                                    ' differ only in the category name.
                                    errmsgxType = "B-14c"
                                ElseIf tmpCategoryIndex = "14c2" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_NTB").Value & "" <> "2" Then
                                    CheckDetails = True
                                    errmsgxType = "B-14c"
                                ElseIf tmpCategoryIndex = "14c3" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_SC").Value & "" <> "2" Then
                                    CheckDetails = True
                                    errmsgxType = "B-14c"
                                ElseIf tmpCategoryIndex = "14c4" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_MHC").Value & "" <> "2" Then
                                    CheckDetails = True
                                    errmsgxType = "B-14c"
                                ElseIf tmpCategoryIndex = "14c5" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_EDM").Value & "" <> "2" Then
                                    CheckDetails = True
                                    errmsgxType = "B-14c"
                                ElseIf tmpCategoryIndex = "14c6" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_TM").Value & "" <> "2" Then
                                    CheckDetails = True
                                    errmsgxType = "B-14c"
                                ElseIf tmpCategoryIndex = "14c7" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_RAT").Value & "" <> "2" Then
                                    CheckDetails = True
                                    errmsgxType = "B-14c"
                                ElseIf tmpCategoryIndex = "14c8" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_BSD").Value & "" <> "2" Then
                                    CheckDetails = True
                                    errmsgxType = "B-14c"
                                ElseIf tmpCategoryIndex = "14c9" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_CS").Value & "" <> "2" Then
                                    CheckDetails = True
                                    errmsgxType = "B-14c"
                                ElseIf tmpCategoryIndex = "14c10" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_ISA").Value & "" <> "2" Then
                                    CheckDetails = True
                                    errmsgxType = "B-14c"
                                ElseIf tmpCategoryIndex = "14c11" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_PRS").Value & "" <> "2" Then
                                    CheckDetails = True
                                    errmsgxType = "B-14c"
                                ElseIf tmpCategoryIndex = "14c12" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_MNT").Value & "" <> "2" Then
                                    CheckDetails = True
                                    errmsgxType = "B-14c"
                                ElseIf tmpCategoryIndex = "14c13" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_IMR").Value & "" <> "2" Then
                                    CheckDetails = True
                                    errmsgxType = "B-14c"
                                ElseIf tmpCategoryIndex = "14c14" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_RP").Value & "" <> "2" Then
                                    CheckDetails = True
                                    errmsgxType = "B-14c"
                                ElseIf tmpCategoryIndex = "14c15" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_WIG").Value & "" <> "2" Then
                                    CheckDetails = True
                                    errmsgxType = "B-14c"
                                ElseIf tmpCategoryIndex = "14c16" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_WM").Value & "" <> "2" Then
                                    CheckDetails = True
                                    errmsgxType = "B-14c"
                                ElseIf tmpCategoryIndex = "14c17" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_AT").Value & "" <> "2" Then
                                    CheckDetails = True
                                    errmsgxType = "B-14c"
                                ElseIf tmpCategoryIndex = "14c18" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_THP_MSG").Value & "" <> "2" Then
                                    CheckDetails = True
                                    errmsgxType = "B-14c"
                                ElseIf tmpCategoryIndex = "14c19" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_ADCS").Value & "" <> "2" Then
                                    CheckDetails = True
                                    errmsgxType = "B-14c"
                                ElseIf tmpCategoryIndex = "14c20" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_HBPC").Value & "" <> "2" Then
                                    CheckDetails = True
                                    errmsgxType = "B-14c"
                                ElseIf tmpCategoryIndex = "14c21" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_IHSS").Value & "" <> "2" Then
                                    CheckDetails = True
                                    errmsgxType = "B-14c"

                                ElseIf tmpCategoryIndex = "14c22" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_SCE").Value & "" <> "2" Then
                                    CheckDetails = True
                                    errmsgxType = "B-14c"
                                ElseIf tmpCategoryIndex = "15" And (s15HIWarningDone <> "1") Then 'Remind only
                                    ' Unlike the other branches, this one reads no Section B
                                    ' field. Any value of s15HIYN other than "1", such as "0" or
                                    ' "", flags "15" whenever the package selects it.
                                    CheckDetails = True
                                    errmsgxType = "B-15"
                                ElseIf tmpCategoryIndex = "16a1" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B16A_BENDESC_AMO_OE").Value & "" <> "2" Then
                                    CheckDetails = True
                                    errmsgxType = "B-16a"

                                ElseIf tmpCategoryIndex = "16a2" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B16A_BENDESC_AMO_PC").Value & "" <> "2" Then
                                    CheckDetails = True
                                    errmsgxType = "B-16a"

                                ElseIf tmpCategoryIndex = "16a3" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B16A_BENDESC_AMO_FT").Value & "" <> "2" Then
                                    CheckDetails = True
                                    errmsgxType = "B-16a"

                                ElseIf tmpCategoryIndex = "16a4" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B16A_BENDESC_AMO_DX").Value & "" <> "2" Then
                                    CheckDetails = True
                                    errmsgxType = "B-16a"

                                ElseIf tmpCategoryIndex = "16b1" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B16B_BENDESC_AMO_ES").Value & "" <> "2" Then
                                    CheckDetails = True
                                    errmsgxType = "B-16b"

                                ElseIf tmpCategoryIndex = "16b2" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B16B_BENDESC_AMO_DS").Value & "" <> "2" Then
                                    CheckDetails = True
                                    errmsgxType = "B-16b"

                                ElseIf tmpCategoryIndex = "16b3" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B16B_BENDESC_AMO_RS").Value & "" <> "2" Then
                                    CheckDetails = True
                                    errmsgxType = "B-16b"

                                ElseIf tmpCategoryIndex = "16b4" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B16B_BENDESC_AMO_END").Value & "" <> "2" Then
                                    CheckDetails = True
                                    errmsgxType = "B-16b"

                                ElseIf tmpCategoryIndex = "16b5" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B16B_BENDESC_AMO_PERI").Value & "" <> "2" Then
                                    CheckDetails = True
                                    errmsgxType = "B-16b"

                                ElseIf tmpCategoryIndex = "16b6" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B16B_BENDESC_AMO_EXT").Value & "" <> "2" Then
                                    CheckDetails = True
                                    errmsgxType = "B-16b"

                                ElseIf tmpCategoryIndex = "16b7" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B16B_BENDESC_AMO_POO").Value & "" <> "2" Then
                                    CheckDetails = True
                                    errmsgxType = "B-16b"

                                ElseIf tmpCategoryIndex = "17a1" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B17A_BENDESC_AMO_REX").VALUE & "" <> "2" Then
                                    CheckDetails = True
                                    errmsgxType = "B-17a"

                                ElseIf tmpCategoryIndex = "17a2" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B17A_BENDESC_AMO_OTHER").VALUE & "" <> "2" Then
                                    CheckDetails = True
                                    errmsgxType = "B-17a"

                                ElseIf tmpCategoryIndex = "17b1" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B17B_BENDESC_AMO_CL").Value & "" <> "2" Then
                                    CheckDetails = True
                                    errmsgxType = "B-17b"

                                ElseIf tmpCategoryIndex = "17b2" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B17B_BENDESC_AMO_EGI").Value & "" <> "2" Then
                                    CheckDetails = True
                                    errmsgxType = "B-17b"

                                ElseIf tmpCategoryIndex = "17b3" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B17B_BENDESC_AMO_EGS").Value & "" <> "2" Then
                                    CheckDetails = True
                                    errmsgxType = "B-17b"

                                ElseIf tmpCategoryIndex = "17b4" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B17B_BENDESC_AMO_EGF").Value & "" <> "2" Then
                                    CheckDetails = True
                                    errmsgxType = "B-17b"

                                ElseIf tmpCategoryIndex = "17b5" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B17B_BENDESC_AMO_UPG").Value & "" <> "2" Then
                                    CheckDetails = True
                                    errmsgxType = "B-17b"

                                ElseIf tmpCategoryIndex = "18a1" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B18A_BENDESC_AMO_RHT").Value & "" <> "2" Then
                                    CheckDetails = True
                                    errmsgxType = "B-18a"

                                ElseIf tmpCategoryIndex = "18a2" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B18A_BENDESC_AMO_FHA").Value & "" <> "2" Then
                                    CheckDetails = True
                                    errmsgxType = "B-18a"

                                ElseIf tmpCategoryIndex = "18b2" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B18B_BENDESC_AMO_IE").Value & "" <> "2" Then
                                    CheckDetails = True
                                    errmsgxType = "B-18b"

                                ElseIf tmpCategoryIndex = "18b3" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B18B_BENDESC_AMO_OE").Value & "" <> "2" Then
                                    CheckDetails = True
                                    errmsgxType = "B-18b"

                                ElseIf tmpCategoryIndex = "18b4" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B18B_BENDESC_AMO_OTE").Value & "" <> "2" Then
                                    CheckDetails = True
                                    errmsgxType = "B-18b"

                                ElseIf tmpCategoryIndex = "18b1" And PublicDeclares.DataEntryOSBObject.OSB_Collection("PBP_B18B_BENDESC_AMO_AT").Value & "" <> "2" Then
                                    CheckDetails = True
                                    errmsgxType = "B-18b"

                                End If
                                ' A matched ID that none of the branches names leaves CheckDetails
                                ' False, so it raises no warning even though the package selected
                                ' it.
                                If CheckDetails = True Then
                                    ' Setting the flag here, rather than returning at once, lets
                                    ' the loops go on and collect every warning in this call.
                                    ValidateAnswer_Check = "YES"
                                    ' The arrays are offset by one: the ID at position ddx has its
                                    ' display name at ddx - 1. Changing either the loop start or
                                    ' this index on its own pairs each ID with the wrong name.
                                    tmpCategoryName = Trim(tmpCategoriesName(ddx - 1))
                                    ' Mid(inSection, 2) drops the first character and LCase lowers
                                    ' the rest. "B19A" with package "3" gives "19a - Package 3".
                                    ' The same text fills the package placeholder and is passed as
                                    ' the last argument.
                                    Fill_Warn_Array(locvars, in_NMC_Cats, _
                                      errmsgx.Replace("[XXX_PACKAGENUM_XXX]", LCase(Mid(inSection, 2)) & _
                                                                                                " - Package " & OSB_PBP_VBID_GROUP_ID). _
                                                                Replace("[XXX_NMCCategoryName_XXX]", tmpCategoryName). _
                                                                Replace("[XXX_SectionBCategory_XXX]", errmsgxType), errormsgtype, ErrorCollection, LCase(Mid(inSection, 2)) & " - Package " & OSB_PBP_VBID_GROUP_ID)
                                End If

                            End If
                        Next
                    End If 'If tmpCategories <> Nothing Then

                Next 'For each Package
            End If 'Package.RowCount > 0 Then
            ' Reached only on the normal path. When an exception occurs, the Catch block clears
            ' the reference instead.
            rs.Dispose()
            ' Scanning continues through every package and category, so all warnings are collected
            ' before the result turns False.
            If ValidateAnswer_Check = "YES" Then
                ' For example, three packages with one failing category each add three warnings
                ' and end here with a False result.
                ValidateAnswer = False
            End If

        Catch ex As Exception
            ' Clears the local reference so the DataSet is no longer referenced from this method
            ' after the failure.
            rs = Nothing

            ' Warnings added before the exception stay in ErrorCollection. The result is False
            ' whether or not any were added.
            ValidateAnswer = False
            ' In a VB Catch block, Err holds the caught exception, so Err.Description here gives
            ' the same text as the exception's message. It follows the fixed prefix in the message
            ' shown to the user.
            Share.MsgBox("Error validating VBID 19 Category selections " & Err.Description)
        End Try

        ' The single exit point. It returns True only when the scan finished with no flagged
        ' category and no exception occurred.
        ValidateB19_PartCBenefits = ValidateAnswer

    End Function
End Module
