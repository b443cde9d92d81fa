' Builds a fixed set of 57 yes/no flags, one per benefit slot, from answers held in the class's
' OSB_Collection. The caller passes in a Collection; the method appends 57 clsValidate entries,
' sets every one to False, then turns single entries True when one or more of the linked answer
' fields holds "3". For the first three slots, the fields checked depend on a benefit coverage
' value read once at the start. All later slots check the same fields whatever that value is. Any
' runtime error stops the pass and shows a message box, and the flags set so far stay as they are.
Imports PBP2022.Share
Imports System.Data.OleDb
Imports ICSharpCode.SharpZipLib.Zip
Partial Public Class clsOSB
    Sub Load_SectB_OSB_Flags(ByRef inOSBFlagCol As Collection)

        Dim I As Integer
        Dim Q As New clsValidate
        ' Read once here, so the branch below depends on this single value.
        Dim BenelCoverage As String = basPBPValidate.GetBenefitCoverage

        ' From here on, any error jumps to the handler at the end. A missing key in OSB_Collection
        ' is one such error.
        On Error GoTo Err_Load_SectB_OSB_Flags

        ' Creates all 57 slots before any check, so every index used below exists.
        For I = 1 To 57
            Q = New clsValidate
            Q.fieldname = I
            Q.Value = Nothing
            inOSBFlagCol.Add(Q, Q.fieldname)
            ' This only drops the local reference; the object stays reachable through the
            ' collection.
            Q = Nothing
            ' Every flag starts False, so a slot ends True only through a matching check below.
            inOSBFlagCol(I).Value = False
        Next

        ' When coverage is "1", each of the first three slots looks at several answer fields, and
        ' any one "3" is enough. For any other value, only one field per slot is checked. Example:
        ' coverage "1" with only PBP_B1A_BENDESC_AMO_AD = "3" sets flag 1; coverage "2" with that
        ' same answer and a blank PBP_B1A_BENDESC_AMO_IACT_BONLY leaves flag 1 False.
        If BenelCoverage = "1" Then 'do NOT check eligible for pbp7311
            'don't change OSB flag from Page 2


            'Check for any Section B responses
            If OSB_Collection("PBP_B1A_BENDESC_AMO_UP").VALUE & Nothing = "3" _
                Or OSB_Collection("PBP_B1A_BENDESC_AMO_AD").VALUE & Nothing = "3" _
                Or OSB_Collection("PBP_B1A_BENDESC_AMO_NMCS").VALUE & Nothing = "3" _
                Then
                inOSBFlagCol(1).Value = True
            End If

            If OSB_Collection("PBP_B1B_BENDESC_AMO_AD").Value & Nothing = "3" _
                Or OSB_Collection("PBP_B1B_BENDESC_AMO_NMCS").Value & Nothing = "3" _
                Then
                inOSBFlagCol(2).Value = True
            End If

            If OSB_Collection("PBP_B2_BENDESC_AMO_NMCS").Value & Nothing = "3" _
                Or OSB_Collection("PBP_B2_BENDESC_AMO_AD").Value & Nothing = "3" _
                Then
                inOSBFlagCol(3).Value = True
            End If
        Else
            'check eligibility
            If (OSB_Collection("PBP_B1A_BENDESC_AMO_IACT_BONLY").Value & Nothing = "3") Then
                inOSBFlagCol(1).Value = True
            End If
            If (OSB_Collection("PBP_B1B_BENDESC_AMO_BONLY").Value & Nothing = "3") Then
                inOSBFlagCol(2).Value = True
            End If
            If (OSB_Collection("PBP_B2_BENDESC_AMO_BONLY").Value & Nothing = "3") Then
                inOSBFlagCol(3).Value = True
            End If
        End If

        ' Appending Nothing turns the stored value into a string, and a value of Nothing into an
        ' empty string. The comparison with "3" is then a plain text test, which is False for an
        ' unanswered field. From here on, every slot uses the same fields whatever the coverage
        ' value.
        If OSB_Collection("PBP_B3_BENDESC_AMO_CRS").Value & Nothing = "3" Then
            inOSBFlagCol(4).Value = True
        End If

        If OSB_Collection("PBP_B3_BENDESC_AMO_ICRS").Value & Nothing = "3" Then
            inOSBFlagCol(5).Value = True
        End If

        If OSB_Collection("PBP_B3_BENDESC_AMO_PRS").Value & Nothing = "3" Then
            inOSBFlagCol(6).Value = True
        End If

        If OSB_Collection("PBP_B3_BENDESC_AMO_SETPAD").Value & Nothing = "3" Then
            inOSBFlagCol(7).Value = True
        End If

        ' Slots 8 and 9 have no answer check; they are set False again and are still False when
        ' the method returns.
        inOSBFlagCol(8).Value = False '  Special Needs Bullet
        inOSBFlagCol(9).Value = False '  Special Needs Bullet
        If OSB_Collection("PBP_B4C_BENDESC_AMO_WEC").Value & Nothing = "3" _
            Or OSB_Collection("PBP_B4C_BENDESC_AMO_WUC").Value & Nothing = "3" _
            Or OSB_Collection("PBP_B4C_BENDESC_AMO_WET").Value & Nothing = "3" _
            Then
            inOSBFlagCol(10).Value = True
        End If


        ' Slots 11 to 13 are treated the same way and never become True in this method.
        inOSBFlagCol(11).Value = False '  Special Needs Bullet
        inOSBFlagCol(12).Value = False ' Special Needs Bullet
        inOSBFlagCol(13).Value = False ' Special Needs Bullet

        If OSB_Collection("PBP_B7B_BENDESC_AMO_RC").Value & Nothing = "3" _
            Or OSB_Collection("PBP_B7B_BENDESC_AMO_OTHER").Value & Nothing = "3" _
            Then
            inOSBFlagCol(14).Value = True
        End If

        ' Slots 15 to 17, 19 to 28, 30, 32 to 35, 43 and 46 to 48 are set False the same way, each
        ' at its own place in the sequence.
        inOSBFlagCol(15).Value = False
        inOSBFlagCol(16).Value = False
        inOSBFlagCol(17).Value = False

        If OSB_Collection("PBP_B7F_BENDESC_AMO_RF").Value & Nothing = "3" Then
            inOSBFlagCol(18).Value = True
        End If

        inOSBFlagCol(19).Value = False
        inOSBFlagCol(20).Value = False

        inOSBFlagCol(21).Value = False
        inOSBFlagCol(22).Value = False
        inOSBFlagCol(23).Value = False
        inOSBFlagCol(24).Value = False
        inOSBFlagCol(25).Value = False
        inOSBFlagCol(26).Value = False
        inOSBFlagCol(27).Value = False
        inOSBFlagCol(28).Value = False

        If OSB_Collection("PBP_B9D_BENDESC_AMO").Value & Nothing = "3" Then
            inOSBFlagCol(29).Value = True
        End If

        inOSBFlagCol(30).Value = False

        If OSB_Collection("PBP_B10B_BENDESC_AMO_PAL").Value & Nothing = "3" _
            Or OSB_Collection("PBP_B10B_BENDESC_AMO_AL").Value & Nothing = "3" _
            Then
            inOSBFlagCol(31).Value = True
        End If

        inOSBFlagCol(32).Value = False
        inOSBFlagCol(33).Value = False
        inOSBFlagCol(34).Value = False
        inOSBFlagCol(35).Value = False

        If OSB_Collection("PBP_B13A_BENDESC_AMO").Value & Nothing = "3" Then
            inOSBFlagCol(36).Value = True
        End If

        If OSB_Collection("PBP_B13B_BENDESC_AMO").Value & Nothing = "3" Then
            inOSBFlagCol(37).Value = True
        End If

        If OSB_Collection("PBP_B13C_BENDESC_AMO").Value & Nothing = "3" Then
            inOSBFlagCol(38).Value = True
        End If

        If OSB_Collection("PBP_B13D_BENDESC_AMO").Value & Nothing = "3" Then
            inOSBFlagCol(39).Value = True
        End If

        If OSB_Collection("PBP_B13E_BENDESC_AMO").Value & Nothing = "3" Then
            inOSBFlagCol(40).Value = True
        End If

        If OSB_Collection("PBP_B13F_BENDESC_AMO").Value & Nothing = "3" Then
            inOSBFlagCol(41).Value = True
        End If

        If OSB_Collection("PBP_B13G_BENDESC_AMO").Value & Nothing = "3" Then
            inOSBFlagCol(42).Value = True
        End If

        inOSBFlagCol(43).Value = False

        If OSB_Collection("PBP_B14B_BENDESC_RPE_AMO").Value & Nothing = "3" Then
            inOSBFlagCol(44).Value = True
        End If

        ' Flag 45 becomes True if any of these 22 fields is "3". VB's Or evaluates every operand,
        ' so every key in the list is looked up, even after an earlier field has already matched.
        ' One missing key sends control to the error handler, and flag 45 and all later slots are
        ' then left at False.
        If OSB_Collection("PBP_B14C_BENDESC_AMO_HEC").Value & Nothing = "3" _
            Or OSB_Collection("PBP_B14C_BENDESC_AMO_NTB").Value & Nothing = "3" _
            Or OSB_Collection("PBP_B14C_BENDESC_AMO_SC").Value & Nothing = "3" _
            Or OSB_Collection("PBP_B14C_BENDESC_AMO_MHC").Value & Nothing = "3" _
            Or OSB_Collection("PBP_B14C_BENDESC_AMO_EDM").Value & Nothing = "3" _
            Or OSB_Collection("PBP_B14C_BENDESC_AMO_TM").Value & Nothing = "3" _
            Or OSB_Collection("PBP_B14C_BENDESC_AMO_RAT").Value & Nothing = "3" _
            Or OSB_Collection("PBP_B14C_BENDESC_AMO_BSD").Value & Nothing = "3" _
            Or OSB_Collection("PBP_B14C_BENDESC_AMO_CS").Value & Nothing = "3" _
            Or OSB_Collection("PBP_B14C_BENDESC_AMO_ISA").Value & Nothing = "3" _
            Or OSB_Collection("PBP_B14C_BENDESC_AMO_PRS").Value & Nothing = "3" _
            Or OSB_Collection("PBP_B14C_BENDESC_AMO_MNT").Value & Nothing = "3" _
            Or OSB_Collection("PBP_B14C_BENDESC_AMO_IMR").Value & Nothing = "3" _
            Or OSB_Collection("PBP_B14C_BENDESC_AMO_RP").Value & Nothing = "3" _
            Or OSB_Collection("PBP_B14C_BENDESC_AMO_WIG").Value & Nothing = "3" _
            Or OSB_Collection("PBP_B14C_BENDESC_AMO_WM").Value & Nothing = "3" _
            Or OSB_Collection("PBP_B14C_BENDESC_AMO_AT").Value & Nothing = "3" _
            Or OSB_Collection("PBP_B14C_BENDESC_THP_MSG").Value & Nothing = "3" _
            Or OSB_Collection("PBP_B14C_BENDESC_ADCS").Value & Nothing = "3" _
            Or OSB_Collection("PBP_B14C_BENDESC_HBPC").Value & Nothing = "3" _
            Or OSB_Collection("PBP_B14C_BENDESC_IHSS").Value & Nothing = "3" _
            Or OSB_Collection("PBP_B14C_BENDESC_SCE").Value & Nothing = "3" _
            Then
            inOSBFlagCol(45).Value = True
        End If

        inOSBFlagCol(46).Value = False
        inOSBFlagCol(47).Value = False
        inOSBFlagCol(48).Value = False

        ' The same any-of test applies here and in the groups that follow. Each group owns exactly
        ' one flag position, so adding a field to a group changes only that flag.
        If OSB_Collection("PBP_B16A_BENDESC_AMO_PC").Value & Nothing = "3" _
            Or OSB_Collection("PBP_B16A_BENDESC_AMO_FT").Value & Nothing = "3" _
            Or OSB_Collection("PBP_B16A_BENDESC_AMO_DX").Value & Nothing = "3" _
            Or OSB_Collection("PBP_B16A_BENDESC_AMO_OE").Value & Nothing = "3" _
            Then
            inOSBFlagCol(49).Value = True
        End If

        If OSB_Collection("PBP_B16B_BENDESC_AMO_ES").Value & Nothing = "3" _
            Or OSB_Collection("PBP_B16B_BENDESC_AMO_DS").Value & Nothing = "3" _
            Or OSB_Collection("PBP_B16B_BENDESC_AMO_RS").Value & Nothing = "3" _
            Or OSB_Collection("PBP_B16B_BENDESC_AMO_END").Value & Nothing = "3" _
            Or OSB_Collection("PBP_B16B_BENDESC_AMO_PERI").Value & Nothing = "3" _
            Or OSB_Collection("PBP_B16B_BENDESC_AMO_EXT").Value & Nothing = "3" _
            Or OSB_Collection("PBP_B16B_BENDESC_AMO_POO").Value & Nothing = "3" _
            Then
            inOSBFlagCol(50).Value = True
        End If

        If OSB_Collection("PBP_B17A_BENDESC_AMO_REX").Value & Nothing = "3" _
            Or OSB_Collection("PBP_B17A_BENDESC_AMO_OTHER").Value & Nothing = "3" _
            Then
            inOSBFlagCol(51).Value = True
        End If

        If OSB_Collection("PBP_B17B_BENDESC_AMO_CL").Value & Nothing = "3" _
            Or OSB_Collection("PBP_B17B_BENDESC_AMO_EGI").Value & Nothing = "3" _
            Or OSB_Collection("PBP_B17B_BENDESC_AMO_EGF").Value & Nothing = "3" _
            Or OSB_Collection("PBP_B17B_BENDESC_AMO_UPG").Value & Nothing = "3" _
            Or OSB_Collection("PBP_B17B_BENDESC_AMO_EGS").Value & Nothing = "3" _
            Then
            inOSBFlagCol(52).Value = True
        End If

        If OSB_Collection("PBP_B18A_BENDESC_AMO_RHT").Value & Nothing = "3" _
            Or OSB_Collection("PBP_B18A_BENDESC_AMO_FHA").Value & Nothing = "3" _
            Then
            inOSBFlagCol(53).Value = True
        End If

        If OSB_Collection("PBP_B18B_BENDESC_AMO_IE").Value & Nothing = "3" _
            Or OSB_Collection("PBP_B18B_BENDESC_AMO_OE").Value & Nothing = "3" _
            Or OSB_Collection("PBP_B18B_BENDESC_AMO_OTE").Value & Nothing = "3" _
            Or OSB_Collection("PBP_B18B_BENDESC_AMO_AT").Value & Nothing = "3" _
            Then
            inOSBFlagCol(54).Value = True
        End If

        If OSB_Collection("PBP_B20_BENDESC_AMO").Value & Nothing = "3" Then
            inOSBFlagCol(55).Value = True
        End If

        ' The last two slots use the same "3" test, each on a single field of its own.
        If OSB_Collection("PBP_C_POS_BENDESC_AMO").Value & Nothing = "3" Then
            inOSBFlagCol(56).Value = True
        End If

        If OSB_Collection("PBP_C_VT_US_MO").Value & Nothing = "3" Then
            inOSBFlagCol(57).Value = True
        End If

        ' Leaving here keeps the normal path from falling into the handler.
        Exit Sub

' The handler only shows a message and does not raise the error again. The caller gets back the
' collection as it stood when the error happened: if the error came inside the creating loop,
' fewer than 57 items exist, and there is no return value to signal the failure.
Err_Load_SectB_OSB_Flags:
        MsgBox("An error occurred in clsOSB.Load_Sectb_OSB_Flags.  Please see your System Administrator." & vbCrLf & vbCrLf & "Error is:  " & Err.Description)

    End Sub
End Class
