Partial Module basPBPValidate

    ''' <summary>
    ''' Called for PPO plans (04, 31, 44, 47), which have separate plan-level deductibles in Section
    ''' D for in-network ("INN") and out-of-network ("OON") services. Returns "NO" when no Section B
    ''' category with its own deductible also falls under the plan-level deductible of that network;
    ''' otherwise the message text followed by the categories. For section "D" the Section D answers are the current
    ''' ones and the Section B flags come from the saved rows; for a B section ("B1", "B10") it is the
    ''' other way round, as in ValidateBD. dualEligible is pbpB15.MRX_B_HI_YN: when it is "1", B15
    ''' also offers a non-Medicare benefit, so its deductible is checked against the non-Medicare list
    ''' as well.
    ''' </summary>
    Public Function ValidateBD6(ByVal sectionin As String, ByVal dualEligible As String, ByVal network As String) As String
        Dim qidsql As String = Replace(de_public.public_de_qid, "'", "''")
        Dim dRow As DataRow = Nothing
        Dim bRows As New Dictionary(Of String, DataRow)
        Dim planCats As New Dictionary(Of String, String)
        Dim found As String = ""

        Try
            If sectionin <> "D" Then
                Dim dds As DataSet = Transaction.OpenRecordset("Select * FROM PBPD WHERE QID = '" & qidsql & "' ", PBPDataConn, Nothing)
                If dds.Tables("BASE").Rows.Count = 0 Then Return "NO"
                dRow = dds.Tables("BASE").Rows(0)
            End If

            ' The network's own deductible and its combined one; the non-network deductible counts
            ' as out-of-network. A _YN of "1" puts every category under it, as in ValidateBD;
            ' otherwise its _CATS list names them, a sub-category counting as its category
            ' ("10a1" as 10A, "3-1" as 3).
            Dim prefixes As String() = If(network = "OON", New String() {"PBP_D_OON_DEDUCT_", "PBP_D_COMB_DEDUCT_OON_", "PBP_D_NON_DEDUCT_"}, New String() {"PBP_D_INN_DEDUCT_", "PBP_D_COMB_DEDUCT_INN_"})
            For Each kind As String In {"M", "NM"}
                planCats(kind) = ";"
                For Each pfx As String In prefixes
                    Dim yn As String, cats As String
                    If sectionin = "D" Then
                        yn = Trim(GetValidateValue(pfx & kind & "_YN") & "")
                        cats = Trim(GetValidateValue(pfx & kind & "_CATS") & "")
                    Else
                        yn = Trim(dRow(pfx & kind & "_YN") & "")
                        cats = Trim(dRow(pfx & kind & "_CATS") & "")
                    End If
                    If yn = "1" Then
                        planCats(kind) = "ALL"
                        Exit For
                    End If
                    For Each cat As String In Split(UCase(cats), ";")
                        If cat <> "" Then planCats(kind) &= System.Text.RegularExpressions.Regex.Replace(cat, "^(\d+[A-Z]?)(-?\d+)?$", "$1") & ";"
                    Next
                Next
            Next

            ' Each check is {field, section, category code, "M" or "NM"}: the Medicare-covered
            ' deductible flags of ValidateBD and the non-Medicare ones of ValidateBD2.
            Dim MFields(39) As String, MSections(39) As String, MCodes(39) As String
            Get_SectionB_Deductible_Validation_Fields("VALIDATEBD6", MFields, MSections, MCodes)
            Dim checks As New List(Of String())
            For i As Integer = 1 To 39
                checks.Add(New String() {MFields(i), MSections(i), MCodes(i), "M"})
            Next
            For Each f As String In {"PBP_B4C_DED_YN", "PBP_B10B_DED_YN", "PBP_B13A_DED_YN", "PBP_B13B_DED_YN", "PBP_B13C_DED_YN", "PBP_B13D_DED_YN", "PBP_B13E_DED_YN", "PBP_B13F_DED_YN", "PBP_B13G_DED_YN", "PBP_B14B_DED_YN", "PBP_B14C_DED_YN", "PBP_B16A_DED_YN", "PBP_B16B_DED_YN", "PBP_B17A_DED_YN", "PBP_B17B_DED_YN", "PBP_B18A_DED_YN", "PBP_B18B_DED_YN"}
                Dim code As String = Split(f, "_")(1)
                checks.Add(New String() {f, System.Text.RegularExpressions.Regex.Match(code, "^B\d+").Value, code, "NM"})
            Next
            If dualEligible = "1" Then checks.Add(New String() {"MRX_B_DED_YN", "B15", "B15", "NM"})

            For Each chk As String() In checks
                If sectionin <> "D" And chk(1) <> sectionin Then Continue For
                Dim flag As String
                If sectionin = "D" Then
                    ' One read per Section B table; a missing row counts as no deductible.
                    Dim pc As String = MasterVarcollection(chk(0)).pcfile
                    If Not bRows.ContainsKey(pc) Then
                        Dim bds As DataSet = Transaction.OpenRecordset("Select * FROM " & pc & " WHERE QID = '" & qidsql & "' ", PBPDataConn, Nothing)
                        bRows(pc) = If(bds.Tables("BASE").Rows.Count > 0, bds.Tables("BASE").Rows(0), Nothing)
                    End If
                    flag = If(bRows(pc) Is Nothing, "", Trim(bRows(pc)(chk(0)) & ""))
                Else
                    flag = Trim(GetValidateValue(chk(0)) & "")
                End If
                If flag = "1" AndAlso (planCats(chk(3)) = "ALL" OrElse InStr(planCats(chk(3)), ";" & Mid(chk(2), 2) & ";") > 0) Then
                    Dim catEnum As c = ToEnum(chk(2))
                    Dim catText As String = String.Format("B{0}: {1}", ID(catEnum), Title(catEnum))
                    If InStr(found, catText) = 0 Then found &= If(found = "", "", ", ") & catText
                End If
            Next
        Catch ex As Exception
            Share.MsgBox("error occurred in ValidateBD6: " & ex.Message)
            Return "NO"
        End Try

        If found = "" Then Return "NO"
        Return "You entered both a service category-level deductible in Section B and a plan-level " & If(network = "OON", "Out-of-Network", "In-Network") & " deductible in Section D. Please review your plan's cost sharing. If there is one deductible amount payable for this service category, then you should remove either the service category-level deductible or the plan-level deductible. If both amounts apply then this indicates that the beneficiary pays both amounts. Categories:  " & found
    End Function

    ''' <summary>
    ''' Every non-Medicare category chosen in fieldname (a ";" list) must be offered in Section B as
    ''' a Mandatory ("2") or Optional ("3") supplemental benefit, read from the OSB_Collection that
    ''' ValidateD loads first. A category with no such benefit field in Section B is not checked.
    ''' </summary>
    Public Sub ValidateNonMedicareSelectedMandtory_Or_Optional(ByVal fieldname As String, ByVal locqid As String, ByVal locvars As Collection, ByRef ErrorCollection As Collection)
        Dim catlist As String = Trim(GetValidateValue(fieldname) & "")
        If catlist = "" Then Exit Sub
        Dim SubCats As Dictionary(Of String, String) = Load_Services_SubCat(fieldname, True)
        Dim bencov As String = GetBenefitCoverage()

        For Each catval As String In Split(catlist, ";")
            Dim checkcat As String = Trim(catval)
            If checkcat = "" Then Continue For
            Dim fields() As String = Nothing
            ' A single 14c benefit has its own field; a whole category has the list GetOSBFields gives.
            If checkcat = "3" Then
                ' GetOSBFields lists only the parts of category 3; its four benefits, as the Mandatory check has them.
                fields = New String() {"PBP_B3_BENDESC_AMO_CRS", "PBP_B3_BENDESC_AMO_ICRS", "PBP_B3_BENDESC_AMO_PRS", "PBP_B3_BENDESC_AMO_SETPAD"}
            ElseIf B14cAmoDict.ContainsKey("B" & UCase(checkcat)) Then
                fields = New String() {B14cAmoDict("B" & UCase(checkcat))}
            Else
                DataEntryOSBObject.GetOSBFields(checkcat, fields, bencov)
            End If
            If fields Is Nothing OrElse fields(0) Is Nothing Then Continue For

            Dim offered As Boolean = False
            For Each f As String In fields
                If DataEntryOSBObject.OSB_Collection.Contains(f) AndAlso InStr(";2;3;", ";" & (DataEntryOSBObject.OSB_Collection(f).value & "") & ";") > 0 Then offered = True
            Next
            If Not offered Then
                ' The title is the text after the first ":" of the picklist entry.
                Dim cattitle As String = If(SubCats.ContainsKey(checkcat), Trim(Mid(SubCats(checkcat), InStr(SubCats(checkcat), ":") + 1)), checkcat)
                Fill_Warn_Array(locvars, fieldname, cattitle & " category cannot be selected unless at least one Mandatory or Optional Benefit is offered in B" & UCase(checkcat), errormsgtype, ErrorCollection)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Section RX checks beyond the field rules, each under the condition that shows its screens:
    ''' the VBID packages when MRX_REDUCT_COST_YN is "1" (as FormEvents.Exit_Event), the VBID DS
    ''' screens for a VBID plan of benefit type "1", and the Senior Savings Model screens when
    ''' PBP_A_PDSS_MODEL_FLAG is "1" with benefit type "4" (as basSilverPlatter).
    ''' </summary>
    Private Sub ValidateRx(ByVal locqid As String, ByVal locvars As Collection, ByRef ErrorCollection As Collection)
        Dim qidsql As String = Replace(locqid, "'", "''")
        Try
            Dim bentype As String = Trim(GetValidateValue("MRX_BENEFIT_TYPE") & "")
            If Trim(GetValidateValue("MRX_REDUCT_COST_YN") & "") = "1" Then
                ' The regular benefit the packages are compared with: pre-ICL tiers, gap tiers and
                ' post-OOP threshold tiers.
                Dim RxTables As Array = New DataTable() {
                    Transaction.OpenRecordset("SELECT * FROM PBPMRX_T WHERE QID = '" & qidsql & "' and MRX_TIER_TYPE_ID = '" & cMRX_ICL_GROUPTYPE & "'", PBPDataConn, Nothing).Tables("BASE"),
                    Transaction.OpenRecordset("SELECT * FROM PBPMRX_T WHERE QID = '" & qidsql & "' and MRX_TIER_TYPE_ID = '" & cMRX_GAP_GROUPTYPE & "'", PBPDataConn, Nothing).Tables("BASE"),
                    Transaction.OpenRecordset("SELECT * FROM PBPMRX_P WHERE QID = '" & qidsql & "'", PBPDataConn, Nothing).Tables("BASE")}
                ValidateRx_VBID(locvars, ErrorCollection, RxTables)
            End If
            If Trim(GetValidateValue("PBP_A_VBID_INDICATOR") & "") = "1" And bentype = "1" Then
                ValidateRx_VBIDDS(locvars, ErrorCollection)
            End If
            If Trim(GetValidateValue("PBP_A_PDSS_MODEL_FLAG") & "") = "1" And bentype = "4" Then
                ValidateRx_SSM(locvars, ErrorCollection, locqid)
            End If
        Catch ex As Exception
            Share.MsgBox("An error occurred in ValidateRx.  Please see your System Administrator." & vbCrLf & vbCrLf & "Error is:  " & ex.Message)
        End Try
    End Sub

End Module
