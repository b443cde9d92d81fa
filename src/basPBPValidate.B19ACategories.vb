' Validates the Base 1 value-based insurance design (VBID) entries of a plan benefit package. It
' first checks that VBID is offered through the Rx reduced-cost flag or through section B19 for
' the current QID. Then, for each VBID package group, it checks two rules: each category picked in
' the exempt, coinsurance, deductible, copay and reimbursement lists must also be picked on the
' Base 1 benefit-description lists, and each Base 1 category needs a reduced cost share. Category
' catalogs come from Load_Services_B19_SubCat, and each finding is added to ErrorCollection
' through Fill_Warn_Array.
Imports Microsoft.VisualBasic.Collection
Imports System.Math

Partial Module basPBPValidate



    ''' <summary>
    ''' Sets VBIDtype from the B19 row and warns when neither the Rx reduced-cost answer nor the B19
    ''' VBID answer is "1"; section picks which field the warning is attached to, and only "RX" and
    ''' "B-19" produce one.
    ''' </summary>
    Private Sub ValidateVBIDOffered_B19_and_Rx(ByRef VBIDtype As String, section As String, ByRef locvars As Collection, ByRef ErrorCollection As Collection)

        ' HasReducedCostDrugCoverage and HasVBIDbaseCategory1 both start False, so a QID with no
        ' joined row, or with more than one, ends in the warning below.
        Dim Tbl1_VBID As New DataSet
        Dim HasReducedCostDrugCoverage As Boolean = False 'Reduced Cost=1; No Reduced Cost=2
        Dim HasReducedCostMedicalBenefit As Boolean = False
        Dim HasVBIDbaseCategory1 As Boolean = False
        Dim HasB19_VBID_Services As Boolean = False

        Dim rowsBase() As DataRow
        ReDim rowsBase(0)

        Try
            ' When the QID does not end in "000", the query fetches every QID sharing its first
            ' eight characters with a LIKE match; otherwise it matches the QID exactly. Single
            ' quotes are doubled in both cases so the value stays a string literal.
            If Right(de_public.public_de_qid, 3) <> "000" Then
                Tbl1_VBID = Transaction.OpenRecordset("SELECT A.QID, MRX_REDUCT_COST_YN,PBP_B19A_VBD_TYPE,PBP_B19B_ADD_COST_YN, PBP_B19A_VBD_YN, PBP_B19A_REDUCT_COST_YN " & _
                                             "FROM PBPMRX a, PBPB19 b  WHERE a.qid = b.qid and a.QID like '%" & Replace(de_public.public_de_qid.Substring(0, 8), "'", "''") & "%' ", PBPDataConn, Nothing)
            Else
                Tbl1_VBID = Transaction.OpenRecordset("SELECT A.QID, MRX_REDUCT_COST_YN,PBP_B19A_VBD_TYPE,PBP_B19B_ADD_COST_YN, PBP_B19A_VBD_YN, PBP_B19A_REDUCT_COST_YN " & _
                                             "FROM PBPMRX a, PBPB19 b  WHERE a.qid = b.qid and a.QID = '" & Replace(de_public.public_de_qid, "'", "''") & "' ", PBPDataConn, Nothing)
            End If

            If Tbl1_VBID.Tables(0).Rows.Count > 0 Then
                ' The exact-QID filter is applied in memory, so the prefix query still yields at
                ' most the current QID's own row(s) here.
                rowsBase = Tbl1_VBID.Tables(0).Select("QID = '" & de_public.public_de_qid & "'")
                ' Only a single matching row is read; with zero or several rows VBIDtype is left
                ' unchanged and both flags stay False.
                If rowsBase.Length = 1 Then '       Base 1
                    ' Appending vbNullString turns a DBNull column into an empty string instead of
                    ' failing the assignment.
                    VBIDtype = rowsBase(0).Item("PBP_B19A_VBD_TYPE") & vbNullString

                    If rowsBase(0).Item("PBP_B19A_VBD_YN") & vbNullString = "1" Then HasVBIDbaseCategory1 = True          'question 1a PBP_B19A - VBID offered
                    If rowsBase(0).Item("MRX_REDUCT_COST_YN") & vbNullString = "1" Then HasReducedCostDrugCoverage = True   'question 1d PBP_MRX_REDUCT_COST_YN - VBID offered as part of rx coverage


                End If
            End If
            Tbl1_VBID.Dispose()
            ' Both answers must be other than "1" for the warning; either one set to "1" is enough
            ' to pass.
            If (Not HasReducedCostDrugCoverage) And (Not HasVBIDbaseCategory1) Then
                If section = "RX" Then
                    Fill_Warn_Array(locvars, "MRX_REDUCT_COST_YN", "Plan must offer VBID in RX and/or in Section B19.", errormsgtype, ErrorCollection, "")
                ElseIf section = "B-19" Then
                    Fill_Warn_Array(locvars, "PBP_B19A_VBD_YN", "Plan must offer VBID in RX and/or in Section B19", errormsgtype, ErrorCollection, "")
                End If

            End If
        Catch ex As Exception
            ' The exception is shown, not rethrown, and an entry is added to ErrorCollection.
            MsgBox("An error occurred in ValidateVBIDOffered_B19_and_Rx.")
            ' The same field choice as the normal warning is used, except that any section other
            ' than "RX" attaches the entry to PBP_B19A_VBD_YN.
            Fill_Warn_Array(locvars, If(section = "RX", "MRX_REDUCT_COST_YN", "PBP_B19A_VBD_YN"), "VBID offered in RX and/or Section B19 could not be validated: " & ex.Message, errormsgtype, ErrorCollection, "")
        End Try

    End Sub

    ''' <summary>
    ''' Fills locCatNames with "id: title" text for each picklist category of locfieldname in
    ''' sort_order, and fills loccatids with the matching IDs offset by one: loccatids(0) is empty
    ''' and loccatids(j) belongs to locCatNames(j - 1). Callers loop j from 1 to UBound(loccatids)
    ''' on this basis.
    ''' </summary>
    Private Sub Load_Services_B19_SubCat(locfieldname As String, ByRef locCatNames() As String, ByRef loccatids() As String)

        Dim quMast As String
        Dim GrpCatRs As DataSet
        Dim j As Integer, catidlist As String = Nothing
        ' Any runtime error here moves on to the next statement instead of stopping, so a failed
        ' query does not raise to the caller.
        On Error Resume Next
        ' The title comes from nmc_category_title when the lookup row sets nmc_display and from
        ' category_title otherwise, with custom_display appended in both cases; locfieldname is
        ' placed in the SQL as is.
        quMast = "select * from (select distinct mp.category_id, iif( pl.nmc_display, mp.nmc_category_title & pl.custom_display, mp.category_title & pl.custom_display) as category_title, pl.nmc_display, mp.sort_order from master_picklist mp, picklist_lookup pl " & _
                    "where mp.category_id = pl.category_id and pl.fieldname = '" & locfieldname & "') vz order by vz.sort_order"

        GrpCatRs = Transaction.OpenRecordset(quMast, PBPDictConn, Nothing)
        ' Both arrays are sized to the row count; with no rows they become empty arrays.
        ReDim loccatids(GrpCatRs.Tables(0).Rows.Count - 1)
        ReDim locCatNames(GrpCatRs.Tables(0).Rows.Count - 1)
        With GrpCatRs.Tables(0)
            For j = 0 To .Rows.Count - 1
                locCatNames(j) = .Rows(j).Item("category_id") & ": " & .Rows(j).Item("category_title")
                ' Each ID is preceded by ";", so the list begins with a separator: IDs 1a, 1b, 2
                ' give ";1a;1b;2". Splitting that gives "", "1a", "1b", "2", which creates the
                ' empty slot 0 and the one-place offset from locCatNames.
                catidlist += ";" & .Rows(j).Item("category_id")
            Next
        End With
        'Create CatIDs(0 to x) array to use in the Report and Validations.
        loccatids = Split(catidlist, ";")


        GrpCatRs.Dispose()

    End Sub


    ''' <summary>
    ''' For each VBID package of the current QID, it compares the package's B19a category lists
    ''' against the Base 1 benefit-description lists (medical and non-medical), using three category
    ''' catalogs loaded first. Each mismatch is reported per package with the catalog name of the
    ''' category.
    ''' </summary>
    Public Sub ValidateB19ACategorySections(locvars As Collection, ByRef ErrorCollection As Collection)
        Dim i As Int32, j As Int32
        Dim reducedCostMC() As String = Nothing
        Dim reducedCostNMC() As String = Nothing
        Dim reducedDeductCat() As String = Nothing
        Dim reducedCostMCIDs() As String = Nothing
        Dim reducedCostNMCIDs() As String = Nothing
        Dim reducedDeductIDs() As String = Nothing
        Dim badb19a_base1 As String
        Dim reducedCostMCv As String = Nothing
        Dim reducedCostNMCv As String = Nothing
        Dim red_mc_bendesc_cats As String = Nothing
        Dim red_nmc_bendesc_cats As String = Nothing
        Dim red_exempt_mc_cats As String = Nothing
        Dim red_exempt_nmc_cats As String = Nothing
        Dim red_coins_mc_cats As String = Nothing
        Dim red_coins_nmc_cats As String = Nothing
        Dim red_deduct_cats As String = Nothing
        Dim red_copay_mc_cats As String = Nothing
        Dim red_copay_nmc_cats As String = Nothing
        Dim reim_mc_bendesc_cats As String = Nothing
        Dim reim_nmc_bendesc_cats As String = Nothing
        Dim rsVBID As DataSet
        ' Appended after the category name when a Base 1 category has no reduced copay,
        ' coinsurance or deductible in the package.
        Dim errormsgCat As String = " category was selected on Base 1 and a reduced Coinsurance, Deductible or Copayment is not offered in this package.  A reduced cost sharing (either coinsurance, deductible and/or copayment) must be indicated, since the category is selected on B-19a Base 1."


        'Get all the categories available for the selected code
        Load_Services_B19_SubCat("PBP_B19A_RED_MC_BENDESC_CATS", reducedCostMC, reducedCostMCIDs)
        ' The non-medical Base 1 catalog drives every non-medical check, and the deductible
        ' catalog drives the deductible check; the medical catalog loaded above drives every
        ' medical check.
        Load_Services_B19_SubCat("PBP_B19A_RED_NMC_BENDESC_CATS", reducedCostNMC, reducedCostNMCIDs)
        Load_Services_B19_SubCat("PBP_B19A_RED_DEDUCT_CATS", reducedDeductCat, reducedDeductIDs)


        ' Because slot 0 of each ID array is empty, UBound equals the number of catalog categories
        ' and is the last valid index for the j loops.
        Dim MaxReducedMedID As Integer = UBound(reducedCostMCIDs)
        Dim MaxReducedNMedID As Integer = UBound(reducedCostNMCIDs)
        Dim MaxDeductID As Integer = UBound(reducedDeductIDs)


        Try
            ' The three VBID tables are joined on both QID and PBP_VBID_GROUP_ID, giving one row
            ' per package. Rows are sorted by the numeric value of the group ID, so for example
            ' package 2 is reported before package 10.
            rsVBID = Transaction.OpenRecordset("select a.PBP_VBID_GROUP_ID, " & _
            " PBP_B19A_RED_MC_BENDESC_CATS, PBP_B19A_RED_NMC_BENDESC_CATS," & _
            " PBP_B19A_RED_EXEMPT_MC_CATS, PBP_B19A_RED_EXEMPT_NMC_CATS," & _
            " PBP_B19A_RED_COINS_MC_CATS, PBP_B19A_RED_COINS_NMC_CATS, PBP_B19A_RED_DEDUCT_CATS," & _
            " PBP_B19A_RED_COPAY_MC_CATS, PBP_B19A_RED_COPAY_NMC_CATS," & _
            " PBP_B19A_REIM_MC_BENDESC_CATS, PBP_B19A_REIM_NMC_BENDESC_CATS" & _
            " from PBPB19_VBID a, PBPB19_2_VBID b, PBPB19_3_VBID C" & _
            " where a.qid = b.qid and a.PBP_VBID_GROUP_ID = b.PBP_VBID_GROUP_ID and" & _
            " a.qid = c.qid and a.PBP_VBID_GROUP_ID = c.PBP_VBID_GROUP_ID" & _
            " and a.QID = '" & Replace(GetValidateValue("QID"), "'", "''") & "'" & _
            " order by val(a.PBP_VBID_GROUP_ID) ", PublicDeclares.de_public.public_de_vbidconn, Nothing)

            ' The result is read from the table named "BASE"; an empty table skips every check but
            ' still disposes the data set.
            If rsVBID.Tables("BASE").Rows.Count > 0 Then
                With rsVBID.Tables("BASE")
                    For i = 0 To .Rows.Count - 1
                        ' The trimmed group ID labels every message as "19a - Package <id>" and
                        ' also serves as the grouping key passed to Fill_Warn_Array.
                        badb19a_base1 = Trim(.Rows(i).Item("PBP_VBID_GROUP_ID") & vbNullString)
                        ' Every list gets a leading ";" so its first entry also matches the ";id;"
                        ' pattern used in all checks. A trailing separator after the last ID must
                        ' come from the stored value, or the last ID will not match. An empty
                        ' stored list becomes just ";".
                        red_mc_bendesc_cats = ";" & Trim(.Rows(i).Item("PBP_B19A_RED_MC_BENDESC_CATS") & vbNullString)
                        red_nmc_bendesc_cats = ";" & Trim(.Rows(i).Item("PBP_B19A_RED_NMC_BENDESC_CATS") & vbNullString)
                        ' These working copies are reset from the Base 1 lists on every row,
                        ' because the deductible step rewrites them and the later Base 1 checks
                        ' reuse them as scratch values.
                        reducedCostMCv = red_mc_bendesc_cats
                        reducedCostNMCv = red_nmc_bendesc_cats

                        red_exempt_mc_cats = ";" & Trim(.Rows(i).Item("PBP_B19A_RED_EXEMPT_MC_CATS") & vbNullString)
                        red_exempt_nmc_cats = ";" & Trim(.Rows(i).Item("PBP_B19A_RED_EXEMPT_NMC_CATS") & vbNullString)
                        red_coins_mc_cats = ";" & Trim(.Rows(i).Item("PBP_B19A_RED_COINS_MC_CATS") & vbNullString)
                        red_coins_nmc_cats = ";" & Trim(.Rows(i).Item("PBP_B19A_RED_COINS_NMC_CATS") & vbNullString)
                        red_deduct_cats = ";" & Trim(.Rows(i).Item("PBP_B19A_RED_DEDUCT_CATS") & vbNullString)
                        red_copay_mc_cats = ";" & Trim(.Rows(i).Item("PBP_B19A_RED_COPAY_MC_CATS") & vbNullString)
                        red_copay_nmc_cats = ";" & Trim(.Rows(i).Item("PBP_B19A_RED_COPAY_NMC_CATS") & vbNullString)
                        reim_mc_bendesc_cats = ";" & Trim(.Rows(i).Item("PBP_B19A_REIM_MC_BENDESC_CATS") & vbNullString)
                        reim_nmc_bendesc_cats = ";" & Trim(.Rows(i).Item("PBP_B19A_REIM_NMC_BENDESC_CATS") & vbNullString)


                        'if a category has been chosen for exempt then it must be checked off for the cost share
                        'From old Core code.
                        If red_mc_bendesc_cats <> vbNullString And red_exempt_mc_cats <> vbNullString Then
                            ' For each medical catalog ID, a warning is raised when the ID is in
                            ' the exempt list but missing from Base 1. For example, Base 1
                            ' ";1a;2;" with exempt ";1a;3-1;" flags only 3-1.
                            For j = 1 To MaxReducedMedID
                                ' The name printed is reducedCostMC(j - 1) because of the
                                ' one-place offset between the ID and name arrays.
                                If Not red_mc_bendesc_cats.Contains(";" & reducedCostMCIDs(j) & ";") And red_exempt_mc_cats.Contains(";" & reducedCostMCIDs(j) & ";") Then
                                    Fill_Warn_Array(locvars, "PBP_B19A_RED_EXEMPT_MC_CATS", "19a - Package " & badb19a_base1 & " - " & Trim(reducedCostMC(j - 1)) & errsubservcats.Replace("Base 1", "B-19a Base 1"), errormsgtype, ErrorCollection, "19a - Package " & badb19a_base1)
                                End If
                            Next
                        End If
                        If red_nmc_bendesc_cats <> vbNullString And red_exempt_nmc_cats <> vbNullString Then
                            ' The non-medical checks use the non-medical ID array and count, and
                            ' report the name from reducedCostNMC.
                            For j = 1 To MaxReducedNMedID
                                If Not red_nmc_bendesc_cats.Contains(";" & reducedCostNMCIDs(j) & ";") And red_exempt_nmc_cats.Contains(";" & reducedCostNMCIDs(j) & ";") Then
                                    Fill_Warn_Array(locvars, "PBP_B19A_RED_EXEMPT_NMC_CATS", "19a - Package " & badb19a_base1 & " - " & Trim(reducedCostNMC(j - 1)) & errsubservcats.Replace("Base 1", "B-19a Base 1"), errormsgtype, ErrorCollection, "19a - Package " & badb19a_base1)
                                End If
                            Next
                        End If
                        ' The same subset rule applies to reduced coinsurance: any medical ID
                        ' there must also be on Base 1.
                        If red_mc_bendesc_cats <> vbNullString And red_coins_mc_cats <> vbNullString Then
                            For j = 1 To MaxReducedMedID
                                If Not red_mc_bendesc_cats.Contains(";" & reducedCostMCIDs(j) & ";") And red_coins_mc_cats.Contains(";" & reducedCostMCIDs(j) & ";") Then
                                    Fill_Warn_Array(locvars, "PBP_B19A_RED_COINS_MC_CATS", "19a - Package " & badb19a_base1 & " - " & Trim(reducedCostMC(j - 1)) & errsubservcats.Replace("Base 1", "B-19a Base 1"), errormsgtype, ErrorCollection, "19a - Package " & badb19a_base1)
                                End If
                            Next
                        End If
                        If red_nmc_bendesc_cats <> vbNullString And red_coins_nmc_cats <> vbNullString Then
                            For j = 1 To MaxReducedNMedID
                                If Not red_nmc_bendesc_cats.Contains(";" & reducedCostNMCIDs(j) & ";") And red_coins_nmc_cats.Contains(";" & reducedCostNMCIDs(j) & ";") Then
                                    Fill_Warn_Array(locvars, "PBP_B19A_RED_COINS_NMC_CATS", "19a - Package " & badb19a_base1 & " - " & Trim(reducedCostNMC(j - 1)) & errsubservcats.Replace("Base 1", "B-19a Base 1"), errormsgtype, ErrorCollection, "19a - Package " & badb19a_base1)
                                End If
                            Next
                        End If
                        ' The deductible list is checked against the medical and non-medical Base
                        ' 1 lists together. First, each sub-ID on those lists is folded into its
                        ' parent ID, so the deductible IDs can be matched against Base 1 entries
                        ' at the parent level. For example, ";7e2;" becomes ";7e;". The medical
                        ' and non-medical copies are folded with different sets of parents.
                        If (red_mc_bendesc_cats <> vbNullString Or red_nmc_bendesc_cats <> vbNullString) And red_deduct_cats <> vbNullString Then
                            'The Base1 Medical and Non-Medical are only getting the first ID only.  The rest of the coded will are checking to see if any of the related B1 codes are selected on B1.
                            reducedCostMCv = reducedCostMCv.Replace(";3-1;", ";3;").Replace(";3-2;", ";3;").Replace(";3-3;", ";3;").Replace(";3-4;", ";3;")
                            reducedCostNMCv = reducedCostNMCv.Replace(";3-1;", ";3;").Replace(";3-2;", ";3;").Replace(";3-3;", ";3;").Replace(";3-4;", ";3;")

                            reducedCostNMCv = reducedCostNMCv.Replace(";4c1;", ";4c;").Replace(";4c2;", ";4c;").Replace(";4c3;", ";4c;")
                            reducedCostNMCv = reducedCostNMCv.Replace(";7b1;", ";7b;").Replace(";7b2;", ";7b;")
                            reducedCostMCv = reducedCostMCv.Replace(";7e1;", ";7e;").Replace(";7e2;", ";7e;")
                            reducedCostMCv = reducedCostMCv.Replace(";7h1;", ";7h;").Replace(";7h2;", ";7h;")
                            reducedCostMCv = reducedCostMCv.Replace(";8a1;", ";8a;").Replace(";8a2;", ";8a;")
                            reducedCostMCv = reducedCostMCv.Replace(";8b1;", ";8b;").Replace(";8b2;", ";8b;").Replace(";8b3;", ";8b;")
                            reducedCostMCv = reducedCostMCv.Replace(";9c1;", ";9c;").Replace(";9c2;", ";9c;")
                            reducedCostNMCv = reducedCostNMCv.Replace(";10b1;", ";10b;").Replace(";10b2;", ";10b;")
                            reducedCostMCv = reducedCostMCv.Replace(";11b1;", ";11b;").Replace(";11b2;", ";11b;")
                            reducedCostMCv = reducedCostMCv.Replace(";11c1;", ";11c;").Replace(";11c2;", ";11c;")
                            reducedCostMCv = reducedCostMCv.Replace(";15-1;", ";15;").Replace(";15-2;", ";15;")
                            reducedCostNMCv = reducedCostNMCv.Replace(";16a1;", ";16a;").Replace(";16a2;", ";16a;").Replace(";16a3;", ";16a;").Replace(";16a4;", ";16a;")
                            reducedCostNMCv = reducedCostNMCv.Replace(";16b1;", ";16b;").Replace(";16b2;", ";16b;").Replace(";16b3;", ";16b;").Replace(";16b4;", ";16b;").Replace(";16b5;", ";16b;").Replace(";16b6;", ";16b;").Replace(";16b7;", ";16b;")
                            reducedCostMCv = reducedCostMCv.Replace(";17a1;", ";17a;").Replace(";17a2;", ";17a;")
                            reducedCostNMCv = reducedCostNMCv.Replace(";17b1;", ";17b;").Replace(";17b2;", ";17b;").Replace(";17b3;", ";17b;").Replace(";17b4;", ";17b;").Replace(";17b5;", ";17b;")
                            reducedCostNMCv = reducedCostNMCv.Replace(";18a1;", ";18a;").Replace(";18a2;", ";18a;")
                            reducedCostNMCv = reducedCostNMCv.Replace(";18b1;", ";18b;").Replace(";18b2;", ";18b;").Replace(";18b3;", ";18b;").Replace(";18b4;", ";18b;")

                            ' A deductible ID is flagged only when it is in the deductible list
                            ' and neither folded Base 1 list contains it.
                            For j = 1 To MaxDeductID
                                If Not reducedCostMCv.Contains(";" & reducedDeductIDs(j) & ";") And Not reducedCostNMCv.Contains(";" & reducedDeductIDs(j) & ";") And red_deduct_cats.Contains(";" & reducedDeductIDs(j) & ";") Then
                                    Fill_Warn_Array(locvars, "PBP_B19A_RED_DEDUCT_CATS", "19a - Package " & badb19a_base1 & " - " & Trim(reducedDeductCat(j - 1)) & errsubservcats.Replace("Base 1", "B-19a Base 1"), errormsgtype, ErrorCollection, "19a - Package " & badb19a_base1)
                                End If
                            Next

                        End If
                        ' The same subset rule applies to reduced copays: medical copay IDs must
                        ' be on medical Base 1, and non-medical copay IDs on non-medical Base 1.
                        If red_mc_bendesc_cats <> vbNullString And red_copay_mc_cats <> vbNullString Then
                            For j = 1 To MaxReducedMedID
                                If Not red_mc_bendesc_cats.Contains(";" & reducedCostMCIDs(j) & ";") And red_copay_mc_cats.Contains(";" & reducedCostMCIDs(j) & ";") Then
                                    Fill_Warn_Array(locvars, "PBP_B19A_RED_COPAY_MC_CATS", "19a - Package " & badb19a_base1 & " - " & Trim(reducedCostMC(j - 1)) & errsubservcats.Replace("Base 1", "B-19a Base 1"), errormsgtype, ErrorCollection, "19a - Package " & badb19a_base1)
                                End If
                            Next
                        End If
                        If red_nmc_bendesc_cats <> vbNullString And red_copay_nmc_cats <> vbNullString Then
                            For j = 1 To MaxReducedNMedID
                                If Not red_nmc_bendesc_cats.Contains(";" & reducedCostNMCIDs(j) & ";") And red_copay_nmc_cats.Contains(";" & reducedCostNMCIDs(j) & ";") Then
                                    Fill_Warn_Array(locvars, "PBP_B19A_RED_COPAY_NMC_CATS", "19a - Package " & badb19a_base1 & " - " & Trim(reducedCostNMC(j - 1)) & errsubservcats.Replace("Base 1", "B-19a Base 1"), errormsgtype, ErrorCollection, "19a - Package " & badb19a_base1)
                                End If
                            Next
                        End If
                        'the bendesc areas
                        If red_mc_bendesc_cats <> vbNullString And reim_mc_bendesc_cats <> vbNullString Then
                            ' Reimbursement benefit-description categories follow the same rule:
                            ' each one must also be chosen on the matching Base 1 list.
                            For j = 1 To MaxReducedMedID
                                If Not red_mc_bendesc_cats.Contains(";" & reducedCostMCIDs(j) & ";") And reim_mc_bendesc_cats.Contains(";" & reducedCostMCIDs(j) & ";") Then
                                    Fill_Warn_Array(locvars, "PBP_B19A_REIM_MC_BENDESC_CATS", "19a - Package " & badb19a_base1 & " - " & Trim(reducedCostMC(j - 1)) & errsubservcats.Replace("Base 1", "B-19a Base 1"), errormsgtype, ErrorCollection, "19a - Package " & badb19a_base1)
                                End If
                            Next
                        End If
                        If red_nmc_bendesc_cats <> vbNullString And reim_nmc_bendesc_cats <> vbNullString Then
                            For j = 1 To MaxReducedNMedID
                                If Not red_nmc_bendesc_cats.Contains(";" & reducedCostNMCIDs(j) & ";") And reim_nmc_bendesc_cats.Contains(";" & reducedCostNMCIDs(j) & ";") Then
                                    Fill_Warn_Array(locvars, "PBP_B19A_REIM_NMC_BENDESC_CATS", "19a - Package " & badb19a_base1 & " - " & Trim(reducedCostNMC(j - 1)) & errsubservcats.Replace("Base 1", "B-19a Base 1"), errormsgtype, ErrorCollection, "19a - Package " & badb19a_base1)
                                End If
                            Next
                        End If
                        'if all the other reduced cost cats are empty if B1 was selected but no reduced cost was selected
                        If red_mc_bendesc_cats <> vbNullString And red_mc_bendesc_cats <> ";" Then

                            ' This is the reverse check: every medical category chosen on Base 1
                            ' must appear in the medical copay list, the deductible list or the
                            ' medical coinsurance list.
                            If (red_copay_mc_cats <> vbNullString Or red_deduct_cats <> vbNullString Or red_coins_mc_cats <> vbNullString) Then
                                For j = 1 To MaxReducedMedID
                                    ' And binds tighter than Or here, so IDs 1a, 1b and 2 are
                                    ' skipped whenever they are themselves on Base 1; any other ID
                                    ' goes to the check below.
                                    If red_mc_bendesc_cats.Contains(";1a;") And reducedCostMCIDs(j) = "1a" Or red_mc_bendesc_cats.Contains(";1b;") And reducedCostMCIDs(j) = "1b" Or red_mc_bendesc_cats.Contains(";2;") And reducedCostMCIDs(j) = "2" Then
                                        'do nothing
                                    Else
                                        ' Only the bare ID is folded here, without semicolons, so
                                        ' the deductible list is searched for the parent ID while
                                        ' copay and coinsurance are searched for the exact ID. For
                                        ' example, 8b2 is looked up as ";8b;" in deductibles but
                                        ' as ";8b2;" in copays.
                                        reducedCostMCv = reducedCostMCIDs(j)
                                        reducedCostMCv = reducedCostMCv.Replace("3-1", "3").Replace("3-2", "3").Replace("3-3", "3").Replace("3-4", "3")
                                        reducedCostMCv = reducedCostMCv.Replace("7e1", "7e").Replace("7e2", "7e")
                                        reducedCostMCv = reducedCostMCv.Replace("7h1", "7h").Replace("7h2", "7h")
                                        reducedCostMCv = reducedCostMCv.Replace("8a1", "8a").Replace("8a2", "8a")
                                        reducedCostMCv = reducedCostMCv.Replace("8b1", "8b").Replace("8b2", "8b").Replace("8b3", "8b")
                                        reducedCostMCv = reducedCostMCv.Replace("9c1", "9c").Replace("9c2", "9c")
                                        reducedCostMCv = reducedCostMCv.Replace("11b1", "11b").Replace("11b2", "11b")
                                        reducedCostMCv = reducedCostMCv.Replace("11c1", "11c").Replace("11c2", "11c")
                                        reducedCostMCv = reducedCostMCv.Replace("15-1", "15").Replace("15-2", "15")
                                        reducedCostMCv = reducedCostMCv.Replace("17a1", "17a").Replace("17a2", "17a")

                                        ' A warning is raised when the ID is on Base 1 and none of
                                        ' the three cost-sharing lists covers it; one match in any
                                        ' list is enough to pass.
                                        If red_mc_bendesc_cats.Contains(";" & reducedCostMCIDs(j) & ";") And (Not red_copay_mc_cats.Contains(";" & reducedCostMCIDs(j) & ";") And Not red_deduct_cats.Contains(";" & reducedCostMCv & ";") And Not red_coins_mc_cats.Contains(";" & reducedCostMCIDs(j) & ";")) Then
                                            Fill_Warn_Array(locvars, "PBP_B19A_RED_MC_BENDESC_CATS", "19a - Package " & badb19a_base1 & " - " & Trim(reducedCostMC(j - 1)) & errormsgCat, errormsgtype, ErrorCollection, "19a - Package " & badb19a_base1)
                                        End If

                                    End If
                                Next
                            End If
                        End If
                        ' This is the non-medical version of the reverse check, gated on
                        ' non-medical coinsurance, deductible or non-medical copay being filled
                        ' in, with the same skip for 1a, 1b and 2.
                        If red_nmc_bendesc_cats <> vbNullString And (red_coins_nmc_cats <> vbNullString Or red_deduct_cats <> vbNullString Or red_copay_nmc_cats <> vbNullString) Then

                            For j = 1 To MaxReducedNMedID
                                If red_nmc_bendesc_cats.Contains(";1a;") And reducedCostNMCIDs(j) = "1a" Or red_nmc_bendesc_cats.Contains(";1b;") And reducedCostNMCIDs(j) = "1b" Or red_nmc_bendesc_cats.Contains(";2;") And reducedCostNMCIDs(j) = "2" Then
                                    'do nothing
                                Else
                                    ' Here the ID is wrapped in semicolons before folding, so the
                                    ' deductible search below uses the folded ";parent;" form
                                    ' directly. For example, 16b5 becomes ";16b;".
                                    reducedCostNMCv = ";" & reducedCostNMCIDs(j) & ";"

                                    reducedCostNMCv = reducedCostNMCv.Replace(";3-1;", ";3;").Replace(";3-2;", ";3;").Replace(";3-3;", ";3;").Replace(";3-4;", ";3;")
                                    reducedCostNMCv = reducedCostNMCv.Replace(";4c1;", ";4c;").Replace(";4c2;", ";4c;").Replace(";4c3;", ";4c;")
                                    reducedCostNMCv = reducedCostNMCv.Replace(";7b1;", ";7b;").Replace(";7b2;", ";7b;")
                                    reducedCostNMCv = reducedCostNMCv.Replace(";10b1;", ";10b;").Replace(";10b2;", ";10b;")

                                    reducedCostNMCv = reducedCostNMCv.Replace(";16a1;", ";16a;").Replace(";16a2;", ";16a;").Replace(";16a3;", ";16a;").Replace(";16a4;", ";16a;")
                                    reducedCostNMCv = reducedCostNMCv.Replace(";16b1;", ";16b;").Replace(";16b2;", ";16b;").Replace(";16b3;", ";16b;").Replace(";16b4;", ";16b;").Replace(";16b5;", ";16b;").Replace(";16b6;", ";16b;").Replace(";16b7;", ";16b;")
                                    reducedCostNMCv = reducedCostNMCv.Replace(";17b1;", ";17b;").Replace(";17b2;", ";17b;").Replace(";17b3;", ";17b;").Replace(";17b4;", ";17b;").Replace(";17b5;", ";17b;")
                                    reducedCostNMCv = reducedCostNMCv.Replace(";18a1;", ";18a;").Replace(";18a2;", ";18a;")
                                    reducedCostNMCv = reducedCostNMCv.Replace(";18b1;", ";18b;").Replace(";18b2;", ";18b;").Replace(";18b3;", ";18b;").Replace(";18b4;", ";18b;")

                                    ' Coinsurance and copay are matched on the exact non-medical
                                    ' ID, and the deductible on its folded parent form; the
                                    ' category is flagged only when all three miss.
                                    If red_nmc_bendesc_cats.Contains(";" & reducedCostNMCIDs(j) & ";") And (Not red_coins_nmc_cats.Contains(";" & reducedCostNMCIDs(j) & ";") And Not red_deduct_cats.Contains(reducedCostNMCv) And Not red_copay_nmc_cats.Contains(";" & reducedCostNMCIDs(j) & ";")) Then
                                        Fill_Warn_Array(locvars, "PBP_B19A_RED_NMC_BENDESC_CATS", "19a - Package " & badb19a_base1 & " - " & Trim(reducedCostNMC(j - 1)) & errormsgCat, errormsgtype, ErrorCollection, "19a - Package " & badb19a_base1)
                                    End If

                                End If
                            Next
                        End If
                    Next
                End With
            End If
            ' The data set is disposed only when the checks finish without an exception.
            rsVBID.Dispose()
        Catch ex As Exception
            ' An error is shown in a message box and also added to ErrorCollection against the
            ' medical Base 1 field; it is not rethrown, so any warnings already added for earlier
            ' packages stay in place.
            MsgBox("Error validating VBID 19 Category selections " & Err.Description)
            Fill_Warn_Array(locvars, "PBP_B19A_RED_MC_BENDESC_CATS", "19a - VBID category selections could not be validated: " & ex.Message, errormsgtype, ErrorCollection, "")
        End Try

    End Sub

End Module
