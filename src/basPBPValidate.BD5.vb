' Checks that the Section D supplemental-benefit category selections agree with the benefits
' entered in the Section B tables for the plan whose id is in de_public.public_de_qid. ValidateBD5
' first picks a run of Section B column names for the requested section, or all of them for "D".
' It builds a join over the matching PBPB tables and reads the PBPD row to get the MMP flag and
' the chosen category codes. It then walks two parallel lists, category codes from
' Load_Services_SubCat and column names from GetValidateBD5_MMPFields, and for each entry decides
' whether Section B holds a selection and whether the code is among the Section D choices.
' Mismatches become warnings through Fill_Warn_Array for "D", or status writes to the pbp table
' for a Section B section.
Imports System.Collections.Generic
Imports Microsoft.Office.Interop
Imports System.Text.RegularExpressions

Partial Module basPBPValidate


    ''' <summary>
    ''' Returns "NO" when sectionin matches no handled section or nothing disagrees. Returns "YES"
    ''' when a mismatch is found or the In-Network override applies, and "" when any step throws.
    ''' Warnings reach Errorcollection only when sectionin is "D"; otherwise sectionin is "B15" or a
    ''' prefix such as "B2" or "B14" that occurs in the column names below.
    ''' </summary>
    Public Function ValidateBD5(ByVal sectionin As String, ByVal locvars As Collection, ByRef Errorcollection As Collection) As String 'Ch.09 Benchmark : Section B optional supplemental benefits covered by Medicare
        ' fldstart and fldEnd bound the slice of lstfields used for one section; fldstart = 0
        ' means no column matched.
        Dim fldstart As Integer
        Dim fldEnd As Integer

        Dim rs As DataSet = Nothing
        Dim sql As String
        Dim lstfields As New List(Of String)
        Dim dbsected As String
        Dim errormsg As String
        Dim missing As String
        Dim missingselected As String
        Dim tmpstr As String = Nothing
        Dim severemsg1 As String = Nothing
        Dim severemsg2 As String = Nothing
        Dim severemsg3 As String = Nothing
        Dim pbpa_1 As Integer = 0
        Dim sfrom As String = Nothing
        Dim swhere As String = Nothing
        Dim sfields As String = Nothing
        Dim d_mmp_medcaid_bendesc_cats As String = Nothing
        Dim d_mmp_planCOV_bendesc_cats As String = Nothing
        Dim override_d5 As Boolean = False
        Dim k_idx As Integer = 0
        Dim BenCat As String = Nothing

        ' dbsected marks a Section B selection whose category code is absent from BenCat. errormsg
        ' marks a BenCat code with no Section B selection. missing and missingselected collect the
        ' display labels for each case, one per line.
        dbsected = "NO"
        errormsg = "NO"
        missing = ""
        missingselected = ""

        severemsg1 = "The following Non-Medicare benefits must be included in the benefits selected for the Medicaid and/or Plan-covered supplemental benefit services"


        severemsg2 = "The following benefits have been selected for either the Medicaid and/or Plan-covered supplemental benefits, however, In-Network benefits in Section B are not defined.  You must offer In-Network benefits in Section B for the following benefits or de-select the benefit service"


        ' severemsg3 is the message used in the override branch, when PBP_D_MMP_NM_YN is "2".
        severemsg3 = "Must equal Yes when Section B In-Network supplemental benefits are offered."

        'KNOWN ANSWERS (only items from D5 referenced in section b)


        'CATEGORY B1_1:
        lstfields.Add("blank")

        ' Index 0 holds the placeholder "blank" so every real column sits at index 1 or higher,
        ' which lets fldstart = 0 mean not found. The order matters: each section's columns must
        ' form one contiguous run for the scans below, and "D" selects every entry here as a real
        ' column.
        lstfields.Add("PBP_B1A_BENDESC_AMO_AD")
        lstfields.Add("PBP_B1A_BENDESC_AMO_NMCS")
        lstfields.Add("PBP_B1A_BENDESC_AMO_UP")
        lstfields.Add("PBP_B1B_BENDESC_AMO_AD")
        lstfields.Add("PBP_B1B_BENDESC_AMO_NMCS")

        lstfields.Add("PBP_B2_BENDESC_AMO_AD")
        lstfields.Add("PBP_B2_BENDESC_AMO_NMCS")

        lstfields.Add("PBP_B3_BENDESC_AMO_CRS")
        lstfields.Add("PBP_B3_BENDESC_AMO_ICRS")
        lstfields.Add("PBP_B3_BENDESC_AMO_PRS")
        lstfields.Add("PBP_B3_BENDESC_AMO_SETPAD")

        lstfields.Add("PBP_B4C_BENDESC_AMO_WEC")
        lstfields.Add("PBP_B4C_BENDESC_AMO_WUC")
        lstfields.Add("PBP_B4C_BENDESC_AMO_WET")

        lstfields.Add("PBP_B6_MM_SERVICES")

        lstfields.Add("PBP_B7B_BENDESC_AMO_RC")
        lstfields.Add("PBP_B7B_BENDESC_AMO_OTHER")
        lstfields.Add("PBP_B7C_MM_NMC_YN")
        lstfields.Add("PBP_B7F_BENDESC_AMO_RF")
        lstfields.Add("PBP_B7I_MM_ADDL_SERVICE_OTHER1")
        lstfields.Add("PBP_B7I_MM_ADDL_SERVICE_OTHER2")
        lstfields.Add("PBP_B9D_BENDESC_YN")

        lstfields.Add("PBP_B10B_BENDESC_AMO_PAL")
        lstfields.Add("PBP_B10B_BENDESC_AMO_AL")

        lstfields.Add("PBP_B11A_MM_SERVICES")
        lstfields.Add("PBP_B11B_MM_NMC_YN")
        lstfields.Add("PBP_B13A_BENDESC_YN")
        lstfields.Add("PBP_B13B_BENDESC_OTC")
        lstfields.Add("PBP_B13C_BENDESC_AMO")
        lstfields.Add("PBP_B13D_BENDESC_SERVICE")
        lstfields.Add("PBP_B13E_BENDESC_SERVICE")
        lstfields.Add("PBP_B13F_BENDESC_SERVICE")
        lstfields.Add("PBP_B13H_ADDL_SERVICES")

        lstfields.Add("PBP_B14B_BENDESC_RPE_AMO")
        lstfields.Add("PBP_B14C_BENDESC_AMO_HEC")
        lstfields.Add("PBP_B14C_BENDESC_AMO_NTB")
        lstfields.Add("PBP_B14C_BENDESC_AMO_SC")
        lstfields.Add("PBP_B14C_BENDESC_AMO_MHC")
        lstfields.Add("PBP_B14C_BENDESC_AMO_EDM")
        lstfields.Add("PBP_B14C_BENDESC_AMO_TM")
        lstfields.Add("PBP_B14C_BENDESC_AMO_RAT")
        lstfields.Add("PBP_B14C_BENDESC_AMO_BSD")
        lstfields.Add("PBP_B14C_BENDESC_AMO_CS")
        lstfields.Add("PBP_B14C_BENDESC_AMO_ISA")
        lstfields.Add("PBP_B14C_BENDESC_AMO_PRS")
        lstfields.Add("PBP_B14C_BENDESC_AMO_MNT")
        lstfields.Add("PBP_B14C_BENDESC_AMO_IMR")
        lstfields.Add("PBP_B14C_BENDESC_AMO_RP")
        lstfields.Add("PBP_B14C_BENDESC_AMO_WIG")
        lstfields.Add("PBP_B14C_BENDESC_AMO_WM")
        lstfields.Add("PBP_B14C_BENDESC_AMO_AT")
        lstfields.Add("PBP_B14C_BENDESC_THP_MSG")
        lstfields.Add("PBP_B14C_BENDESC_ADCS")
        lstfields.Add("PBP_B14C_BENDESC_HBPC")
        lstfields.Add("PBP_B14C_BENDESC_IHSS")
        lstfields.Add("PBP_B14C_BENDESC_SCE")

        ' These two columns belong to B15 but don't contain "B15", so that section is located by
        ' the "MRX_B_" prefix instead.
        lstfields.Add("MRX_B_HI_YN")
        lstfields.Add("MRX_B_HI_MCAID_YN")

        lstfields.Add("PBP_B16A_BENDESC_AMO_OE")
        lstfields.Add("PBP_B16A_BENDESC_AMO_PC")
        lstfields.Add("PBP_B16A_BENDESC_AMO_FT")
        lstfields.Add("PBP_B16A_BENDESC_AMO_DX")
        lstfields.Add("PBP_B16B_BENDESC_AMO_ES")
        lstfields.Add("PBP_B16B_BENDESC_AMO_DS")
        lstfields.Add("PBP_B16B_BENDESC_AMO_RS")
        lstfields.Add("PBP_B16B_BENDESC_AMO_END")
        lstfields.Add("PBP_B16B_BENDESC_AMO_PERI")
        lstfields.Add("PBP_B16B_BENDESC_AMO_EXT")
        lstfields.Add("PBP_B16B_BENDESC_AMO_POO")

        lstfields.Add("PBP_B17A_BENDESC_AMO_REX")
        lstfields.Add("PBP_B17A_BENDESC_AMO_OTHER")

        lstfields.Add("PBP_B17B_BENDESC_AMO_CL")
        lstfields.Add("PBP_B17B_BENDESC_AMO_EGF")
        lstfields.Add("PBP_B17B_BENDESC_AMO_EGI")
        lstfields.Add("PBP_B17B_BENDESC_AMO_EGS")
        lstfields.Add("PBP_B17B_BENDESC_AMO_UPG")

        lstfields.Add("PBP_B18A_BENDESC_AMO_RHT")
        lstfields.Add("PBP_B18A_BENDESC_AMO_FHA")
        lstfields.Add("PBP_B18B_BENDESC_AMO_AT")
        lstfields.Add("PBP_B18B_BENDESC_AMO_IE")
        lstfields.Add("PBP_B18B_BENDESC_AMO_OE")
        lstfields.Add("PBP_B18B_BENDESC_AMO_OTE")

        Try
            ' Doubles any single quote in the plan id so it can sit inside the quoted SQL literals
            ' built below.
            Dim qidsql As String = Replace(de_public.public_de_qid, "'", "''")

            '<<BENEFIT CATEGORY PROCESSING>>
            If sectionin = "B15" Then
                ' Finds the contiguous MRX_B_ run. Here that is indices 57 to 58, ended when index
                ' 59, a B16 column, fails the test.
                For i As Integer = 1 To lstfields.Count - 1 Step 1
                    If fldstart = 0 Then
                        If lstfields.Item(i).Contains("MRX_B_") Then fldstart = i
                    End If

                    If fldstart <> 0 Then
                        If Not lstfields.Item(i).Contains("MRX_B_") Then
                            fldEnd = i - 1
                            Exit For
                        End If
                    End If
                Next
            ElseIf sectionin <> "D" Then
                ' Other sections are found by substring. For "B2" the first hit is index 6 and
                ' index 8 (a B3 column) ends the run, giving 6 to 7. The scan stops at the first
                ' gap, so "B1" yields 1 to 5 even though the B10, B11, B13 and B14 names also
                ' contain "B1".
                For i As Integer = 1 To lstfields.Count - 1 Step 1
                    If fldstart = 0 Then
                        If lstfields.Item(i).Contains(sectionin) Then fldstart = i
                    End If

                    If fldstart <> 0 Then
                        If Not lstfields.Item(i).Contains(sectionin) Then
                            fldEnd = i - 1
                            Exit For
                        End If
                    End If
                Next
                ' A section at the end of the list, such as "B18" at indices 77 to 82, never meets
                ' a non-matching name, so its end is set to the last index here.
                If fldstart <> 0 And fldEnd = 0 Then fldEnd = lstfields.Count - 1
            ElseIf sectionin = "D" Then
                ' "D" takes every column after the placeholder.
                fldstart = 1
                fldEnd = lstfields.Count - 1
            End If
            '<<CONSISTENCY OF BENEFIT PROCESSING>>
            If sectionin = "B1" Then
                ' Each section branch names its table with a one-letter alias, filters on the plan
                ' id and appends its slice of column names; B1 and B13 also join their second-page
                ' tables on qid. For "B2" the field list becomes " b.qid
                ' ,PBP_B2_BENDESC_AMO_AD,PBP_B2_BENDESC_AMO_NMCS".
                sfrom = " PBPB1 a , PBPB1_2 a2 "
                swhere = "a.QID ='" & qidsql & "' and a.qid = a2.qid "
                sfields = " a.qid "

                For pbpa_1 = fldstart To fldEnd
                    sfields = sfields & "," & lstfields.Item(pbpa_1)
                Next

            ElseIf sectionin = "B2" Then
                sfrom = " PBPB2 b "
                swhere = "b.QID ='" & qidsql & "' "
                sfields = " b.qid "

                For pbpa_1 = fldstart To fldEnd
                    sfields = sfields & "," & lstfields.Item(pbpa_1)
                Next
            ElseIf sectionin = "B3" Then
                sfrom = " PBPB3 c "
                swhere = "c.QID ='" & qidsql & "' "
                sfields = " c.qid "

                For pbpa_1 = fldstart To fldEnd
                    sfields = sfields & "," & lstfields.Item(pbpa_1)
                Next
            ElseIf sectionin = "B4" Then
                sfrom = " PBPB4 d "
                swhere = "d.QID ='" & qidsql & "' "
                sfields = " d.qid "

                For pbpa_1 = fldstart To fldEnd
                    sfields = sfields & "," & lstfields.Item(pbpa_1)
                Next
            ElseIf sectionin = "B6" Then
                sfrom = " PBPB6 e "
                swhere = "e.QID ='" & qidsql & "' "
                sfields = " e.qid "

                For pbpa_1 = fldstart To fldEnd
                    sfields = sfields & "," & lstfields.Item(pbpa_1)
                Next
            ElseIf sectionin = "B7" Then
                sfrom = " PBPB7 f "
                swhere = "f.QID ='" & qidsql & "' "
                sfields = " f.qid "

                For pbpa_1 = fldstart To fldEnd
                    sfields = sfields & "," & lstfields.Item(pbpa_1)
                Next
            ElseIf sectionin = "B9" Then
                sfrom = " PBPB9 g "
                swhere = "g.QID ='" & qidsql & "' "
                sfields = " g.qid "

                For pbpa_1 = fldstart To fldEnd
                    sfields = sfields & "," & lstfields.Item(pbpa_1)
                Next
            ElseIf sectionin = "B10" Then
                sfrom = " PBPB10 h "
                swhere = "h.QID ='" & qidsql & "' "
                sfields = " h.qid "

                For pbpa_1 = fldstart To fldEnd
                    sfields = sfields & "," & lstfields.Item(pbpa_1)
                Next
            ElseIf sectionin = "B11" Then
                sfrom = " PBPB11 i "
                swhere = "i.QID ='" & qidsql & "' "
                sfields = " i.qid "

                For pbpa_1 = fldstart To fldEnd
                    sfields = sfields & "," & lstfields.Item(pbpa_1)
                Next


            ElseIf sectionin = "B13" Then
                sfrom = " PBPB13 j, PBPB13_2 j2 "
                swhere = "j.QID ='" & qidsql & "' and j.QID = j2.QID "
                sfields = " j.qid "

                For pbpa_1 = fldstart To fldEnd
                    sfields = sfields & "," & lstfields.Item(pbpa_1)
                Next

            ElseIf sectionin = "B14" Then
                sfrom = " PBPB14 k "
                swhere = "k.QID ='" & qidsql & "' "
                sfields = " k.qid "

                For pbpa_1 = fldstart To fldEnd
                    sfields = sfields & "," & lstfields.Item(pbpa_1)
                Next

            ElseIf sectionin = "B15" Then
                sfrom = " PBPB15 l "
                swhere = "l.QID ='" & qidsql & "' "
                sfields = " l.qid "

                For pbpa_1 = fldstart To fldEnd
                    sfields = sfields & "," & lstfields.Item(pbpa_1)
                Next

            ElseIf sectionin = "B16" Then
                sfrom = " PBPB16 m "
                swhere = "m.QID ='" & qidsql & "' "
                sfields = " m.qid "

                For pbpa_1 = fldstart To fldEnd
                    sfields = sfields & "," & lstfields.Item(pbpa_1)
                Next

            ElseIf sectionin = "B17" Then
                sfrom = " PBPB17 n "
                swhere = "n.QID ='" & qidsql & "' "
                sfields = " n.qid "

                For pbpa_1 = fldstart To fldEnd
                    sfields = sfields & "," & lstfields.Item(pbpa_1)
                Next

            ElseIf sectionin = "B18" Then
                sfrom = " PBPB18 o "
                swhere = "o.QID ='" & qidsql & "' "
                sfields = " o.qid "

                For pbpa_1 = fldstart To fldEnd
                    sfields = sfields & "," & lstfields.Item(pbpa_1)
                Next

            ElseIf sectionin = "D" Then
                ' "D" joins all the Section B tables on qid so one row carries every column in
                ' lstfields. If any one of those tables lacks a row for the plan, the join returns
                ' no row.
                sfrom = " PBPB1 a, PBPB1_2 a2, PBPB2 b, PBPB3 c, PBPB4 d, PBPB6 e, PBPB7 f, " & _
                        " PBPB9 g, PBPB10 h, " & _
                        " PBPB11 i, PBPB13 j, PBPB13_2 j2, PBPB14 k, PBPB15 l, " & _
                        "  PBPB16 m, PBPB17 n, PBPB18 o "

                swhere = " a.qid = a2.qid and a.qid = b.qid and a.QID ='" & qidsql & "' "
                swhere = swhere & " and a.qid = c.qid and a.qid = d.qid and a.qid = e.qid and a.qid = f.qid and a.qid = g.qid and a.qid = h.qid "
                swhere = swhere & " and a.qid = i.qid and a.qid = j.qid and a.qid = j2.qid and a.qid = k.qid and a.qid = l.qid and a.qid = m.qid and a.qid = n.qid and a.qid = o.qid "

                sfields = " a.qid "

                For pbpa_1 = 1 To lstfields.Count - 1
                    sfields = sfields & "," & lstfields.Item(pbpa_1)
                Next
            Else

                ' Any other sectionin returns "NO" here, before any database read.
                Return dbsected
            End If


            ' The PBPD row must exist, because Rows(0) on an empty result throws and the outer
            ' Catch then returns "".
            sql = "Select * FROM PBPD WHERE QID = '" & qidsql & "' "


            rs = Transaction.OpenRecordset(sql, PBPDataConn, Nothing)

            'medicare pref plans and medicare ma pd
            tmpstr = Trim(rs.Tables("BASE").Rows(0).Item("PBP_D_MMP_NM_YN") & "")


            'PBPB3 = MSIC
            'MMP not covered under DMP (ie exclusion)
            If tmpstr = "1" Then
                ' The category lists are read only when PBP_D_MMP_NM_YN is "1". Otherwise BenCat
                ' stays Nothing, every later lookup in it fails, and every Section B selection
                ' counts as missing.
                d_mmp_medcaid_bendesc_cats = Trim(rs.Tables("BASE").Rows(0).Item("PBP_D_MMP_MEDCAID_BENDESC_CATS") & "")
                d_mmp_planCOV_bendesc_cats = Trim(rs.Tables("BASE").Rows(0).Item("PBP_D_MMP_PLANCOV_BENDESC_CATS") & "")

                ' The two code lists are joined end to end. The lookups below expect every code to
                ' end with ";", and prefixing BenCat with ";" lets a whole-code search match the
                ' first code too: ";" & "a;bc;" contains ";bc;" but not ";b;".
                BenCat = d_mmp_medcaid_bendesc_cats & d_mmp_planCOV_bendesc_cats
            End If

            rs = Nothing

            'From B13:
            '       field label is for the page and the error message
            '       field name is for the db field name
            '       d_name is from B13 pg 2
            'From B14:
            '       d_name and the field name are the same

            Dim Bencat_list As List(Of KeyValuePair(Of String, String)) = Nothing
            ' Bencat_list and Bencat_pbpbfield_list are both read by k_idx, so entry n of each
            ' must describe the same benefit. Key is the code looked up in BenCat and Value is the
            ' label shown in messages. The field entry is the column, or "|"-separated columns,
            ' holding the Section B answer.
            Dim Bencat_pbpbfield_list As List(Of String)
            Bencat_list = Load_Services_SubCat(eVar(v.PBP_D_MMP_MEDCAID_BENDESC_CATS), False)


            Dim pbpb_idx_start As Integer = 0
            Dim pbpb_idx_end As Integer = 0

            Dim b_Ans As String
            Dim sfieldcor As String

            'Generic fieldnames / All checkbox fields
            Bencat_pbpbfield_list = GetValidateBD5_MMPFields()

            ' Reads the section's columns for this plan. With no row the checks are skipped, and
            ' since override_d5, dbsected and errormsg keep their defaults, the result is "NO".
            sql = "Select " & sfields & _
                  " FROM " & sfrom & _
                  " WHERE " & swhere
            rs = Transaction.OpenRecordset(sql, PBPDataConn, Nothing)

            If rs.Tables("BASE").Rows.Count > 0 Then

                override_d5 = False

                If sectionin = "B15" Then
                    ' Same run scan as above, but over the field list and starting at index 0;
                    ' here too a start of 0 means not found.
                    For i As Integer = 0 To Bencat_pbpbfield_list.Count - 1 Step 1
                        If pbpb_idx_start = 0 Then
                            If Bencat_pbpbfield_list.Item(i).Contains("MRX_B_") Then pbpb_idx_start = i
                        End If

                        If pbpb_idx_start <> 0 Then
                            If Not Bencat_pbpbfield_list.Item(i).Contains("MRX_B_") Then
                                pbpb_idx_end = i - 1
                                Exit For
                            End If
                        End If
                    Next

                ElseIf sectionin <> "D" Then
                    For i As Integer = 0 To Bencat_pbpbfield_list.Count - 1 Step 1
                        If pbpb_idx_start = 0 Then
                            If Bencat_pbpbfield_list.Item(i).Contains(sectionin) Then pbpb_idx_start = i
                        End If

                        If pbpb_idx_start <> 0 Then
                            If Not Bencat_pbpbfield_list.Item(i).Contains(sectionin) Then
                                pbpb_idx_end = i - 1
                                Exit For
                            End If
                        End If
                    Next
                ElseIf sectionin = "D" Then
                    ' "D" checks every entry of the field list.
                    pbpb_idx_start = 0
                    pbpb_idx_end = Bencat_pbpbfield_list.Count - 1
                End If

                b_Ans = Nothing
                Dim fieldstart As Integer = 0

                'fieldcor - db field name for the checkbox
                For k_idx = pbpb_idx_start To pbpb_idx_end
                    ' b_Ans is cleared for each entry so a selection found for one benefit never
                    ' carries into the next.
                    b_Ans = Nothing
                    'consistency field
                    sfieldcor = Bencat_list(k_idx).Key

                    ' Checkbox-style answers, meaning "_YN" columns and PBP_B13B_BENDESC_OTC,
                    ' count as selected only when the value is "1".
                    If InStr(Bencat_pbpbfield_list(k_idx), "_YN") > 0 Or Bencat_pbpbfield_list(k_idx) = "PBP_B13B_BENDESC_OTC" Then

                        '<<Multiple Fields>>
                        If Bencat_pbpbfield_list(k_idx).Contains("|") Then

                            Dim sarray() As String
                            ' Several columns joined by "|" act as one benefit, which counts as
                            ' selected when any of them is "1".
                            sarray = Split(Bencat_pbpbfield_list(k_idx), "|")
                            For i As Integer = LBound(sarray) To UBound(sarray)
                                If Trim(rs.Tables("BASE").Rows(0).Item(sarray(i)) & "") = "1" Then
                                    b_Ans = Trim(rs.Tables("BASE").Rows(0).Item(sarray(i)) & "")
                                End If
                            Next i

                        Else
                            '<<all CHECKBOXES>>
                            If Trim(rs.Tables("BASE").Rows(0).Item(Bencat_pbpbfield_list(k_idx)) & "") = "1" Then
                                b_Ans = Trim(rs.Tables("BASE").Rows(0).Item(Bencat_pbpbfield_list(k_idx)) & "")

                            End If
                        End If


                    ElseIf InStr(Bencat_pbpbfield_list(k_idx), "_SERVICES") > 0 Then
                        '<<LEAVE as IS, IT"s already been checked for is a selection>>

                        If Trim(rs.Tables("BASE").Rows(0).Item(Bencat_pbpbfield_list(k_idx)) & "") <> Nothing Then
                            '<<CHECKBOX TABLES>>
                            'form code n/a for b2 <<TABLE 1>> - NOT checkboxes
                            'form code - table label "If you will offer bundled occupational or physical therapy, visit CPT visit, separate CPT" = B6
                            'form code - table label "Did your plan submit encounter data to CMS?"  = B11
                            'form code #b2 code - "I group sets of 15 minutes   I treat each 15-minute unit of physical medicine (eg e.g., CPT codes 97110, 97112, 97113, 97116, or 97530) as a separate unit of service" = B13

                            Try
                                ' "_SERVICES" columns hold one flag per service, and k_idx minus a
                                ' fixed offset picks this entry's flag. The offsets 13, 26 and 36
                                ' therefore depend on where these entries sit in the field list
                                ' and must move with them. In VB, "<> Nothing" on a String tests
                                ' for an empty string, so only non-empty values reach this block.
                                If Bencat_pbpbfield_list(k_idx).Contains("B6") Then
                                    ' For B6 with k_idx 15 the offset is 2, so a value "0110"
                                    ' gives Substring(2,1) = "1" and the service counts as
                                    ' selected.
                                    fieldstart = 13 'buffer
                                    'field index issues are fixed here
                                    If (k_idx - fieldstart) > rs.Tables("BASE").Rows(0).Item(Bencat_pbpbfield_list(k_idx)).ToString.Length Then Throw New System.Exception


                                    ' An offset beyond the string length is thrown into the Catch
                                    ' below. An offset exactly equal to the length reads the first
                                    ' character instead.
                                    If (k_idx - fieldstart) = rs.Tables("BASE").Rows(0).Item(Bencat_pbpbfield_list(k_idx)).ToString.Length Then
                                        b_Ans = If(rs.Tables("BASE").Rows(0).Item(Bencat_pbpbfield_list(k_idx)).ToString.Substring(0, 1) = "1", "1", "")
                                    Else
                                        b_Ans = If(rs.Tables("BASE").Rows(0).Item(Bencat_pbpbfield_list(k_idx)).ToString.Substring(k_idx - fieldstart, 1) = "1", "1", "")
                                    End If
                                ElseIf Bencat_pbpbfield_list(k_idx).Contains("B11") Then
                                    fieldstart = 26 'buffer
                                    'field index issues are fixed here
                                    If (k_idx - fieldstart) > rs.Tables("BASE").Rows(0).Item(Bencat_pbpbfield_list(k_idx)).ToString.Length Then Throw New System.Exception

                                    If (k_idx - fieldstart) = rs.Tables("BASE").Rows(0).Item(Bencat_pbpbfield_list(k_idx)).ToString.Length Then
                                        b_Ans = If(rs.Tables("BASE").Rows(0).Item(Bencat_pbpbfield_list(k_idx)).ToString.Substring(0, 1) = "1", "1", "")
                                    Else
                                        b_Ans = If(rs.Tables("BASE").Rows(0).Item(Bencat_pbpbfield_list(k_idx)).ToString.Substring(k_idx - fieldstart, 1) = "1", "1", "")
                                    End If

                                ElseIf Bencat_pbpbfield_list(k_idx).Contains("B13") Then
                                    fieldstart = 36
                                    ' B13 stores tokens rather than positions. With k_idx 38 the
                                    ' token is ";13h2;", and the value "13h1;13h2;" with a ";"
                                    ' prepended contains it, so b_Ans becomes "1".
                                    Dim tmpB13h As String = ";" & "13h" & (k_idx - fieldstart) & ";"

                                    b_Ans = If(InStr(";" & rs.Tables("BASE").Rows(0).Item(Bencat_pbpbfield_list(k_idx)), tmpB13h) > 0, "1", "")

                                End If
                            Catch ex As Exception
                                ' A bad value shows a message naming the column and its content,
                                ' then skips only this entry, so it counts as neither selected nor
                                ' missing.
                                MsgBox(String.Format("Error in ValidateBD5. Cannot validate field {0} with data {1}. Please contact the helpdesk for assistance.", Bencat_pbpbfield_list(k_idx), rs.Tables("BASE").Rows(0).Item(Bencat_pbpbfield_list(k_idx)).ToString))
                                Continue For
                            End Try

                        End If
                    Else

                        ' Any other column counts as selected when its trimmed value is not empty.
                        If Trim(rs.Tables("BASE").Rows(0).Item(Bencat_pbpbfield_list(k_idx)) & "") <> Nothing Then
                            b_Ans = Trim(rs.Tables("BASE").Rows(0).Item(Bencat_pbpbfield_list(k_idx)) & "")
                        End If
                    End If

                    ' override_d5 records that at least one benefit in range is selected in
                    ' Section B, whatever BenCat holds.
                    If b_Ans <> Nothing Then
                        'CHECK for selection, add to the missing benefit list
                        override_d5 = True

                        ' A Section B selection whose code isn't in BenCat adds its label to
                        ' missing.
                        If InStr(";" & BenCat, ";" & sfieldcor & ";") = 0 Then

                            missing = missing & Bencat_list(k_idx).Value & vbNewLine
                            dbsected = "YES"
                        End If
                    Else
                        ' A BenCat code with no matching Section B selection adds its label to
                        ' missingselected.
                        If InStr(";" & BenCat, ";" & sfieldcor & ";") > 0 Then
                            missingselected = missingselected & Bencat_list(k_idx).Value & vbNewLine
                            errormsg = "YES"
                        End If

                        'END CHECK for selection
                    End If

                    sfieldcor = Nothing

                Next k_idx

            End If

            rs = Nothing

            ' When PBP_D_MMP_NM_YN is "2" and some benefit is selected, the In-Network override
            ' applies and the result is "YES" whether or not codes mismatch. BenCat is empty in
            ' this case, so missing lists every selected benefit.
            If override_d5 And tmpstr = "2" Then

                ValidateBD5 = "YES"

                'override In-Network Benefit questions

                If sectionin = "D" Then
                    If missing <> Nothing Then

                        ' For "D" the warning is attached to PBP_D_MMP_NM_YN and lists the
                        ' selected categories when there are any.
                        Fill_Warn_Array(locvars, "PBP_D_MMP_NM_YN", severemsg3 & " The following categories should be selected since In-Network supplemental benefits are offered in the following Section B categories: " & vbNewLine & missing, errormsgtype, Errorcollection, Nothing)

                    Else
                        Fill_Warn_Array(locvars, "PBP_D_MMP_NM_YN", severemsg3, errormsgtype, Errorcollection, Nothing)
                    End If

                Else

                    ' For a Section B section no warning is raised; the pbp row is updated
                    ' instead, passing status_d with "2" and status_A with "3". The where clauses
                    ' skip rows whose status is null or already "1". Appending '' to
                    ' PBP_A_FFS_BID_D_YN turns a null into an empty string in Access-style SQL, so
                    ' such rows still pass the <> test.
                    Transaction.SaveSQLToDBRaw(PBPDataConn, "pbp", " qid = '" & qidsql & "' and status_d is not null and status_d  <> '1' and PBP_A_FFS_BID_D_YN & '' <> '1' ", "status_d", "2")
                    Transaction.SaveSQLToDBRaw(PBPDataConn, "pbp", " qid = '" & qidsql & "' and status_A is not null and status_A  <> '1' ", "status_A", "3")

                End If

            ElseIf dbsected = "YES" Or errormsg = "YES" Then

                ' Both warnings can be raised in one call, and each reuses ValidateBD5 as a
                ' scratch buffer for its text.
                If sectionin = "D" Then
                    If missing <> "" Then
                        ValidateBD5 = severemsg1 & " Categories: " & vbNewLine & missing & vbNewLine & vbNewLine
                        Fill_Warn_Array(locvars, "PBP_D_MMP_NM_YN", ValidateBD5, errormsgtype, Errorcollection, Nothing)
                    End If

                    If missingselected <> "" Then
                        ValidateBD5 = severemsg2 & " Categories: " & vbNewLine & missingselected
                        Fill_Warn_Array(locvars, "PBP_D_MMP_NM_YN", ValidateBD5, errormsgtype, Errorcollection, Nothing)
                    End If
                Else

                    Transaction.SaveSQLToDBRaw(PBPDataConn, "pbp", " qid = '" & qidsql & "' and status_d is not null and status_d  <> '1' and PBP_A_FFS_BID_D_YN & '' <> '1' ", "status_d", "2")
                    Transaction.SaveSQLToDBRaw(PBPDataConn, "pbp", " qid = '" & qidsql & "' and status_A is not null and status_A  <> '1' ", "status_A", "3")

                End If

                ' "YES" is returned whatever message text was built above.
                ValidateBD5 = "YES"
            Else
                ' "NO" means nothing mismatched and the override didn't apply.
                ValidateBD5 = "NO"
            End If

        Catch ex As Exception
            ' Any failure, such as a missing PBPD row or an unknown column, shows a message and
            ' returns "", which callers can tell apart from "YES" and "NO".
            MsgBox("error occurred in ValidateBD5: " & ex.Message)
            ValidateBD5 = ""
        End Try
    End Function


End Module
