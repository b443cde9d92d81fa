' Checks the plan fields in one benefit section and adds a warning for each field whose value
' conflicts with a Standard Bid. Each function maps a section code such as "B1" or "VTUS" to a
' fixed list of field names and reads each field through GetValidateValue. On a match, it passes
' the field name and a fixed message to Fill_Warn_Array, which records the warning against locvars
' and ErrorCollection. ValidateOptionalBenefits flags the value "3",
' ValidateStandardBidManatoryBenefits flags "2", and both use the same section-to-field table.
' Findings leave only through ErrorCollection, because neither function sets its own result, so
' both return False.
Imports PBPNetVB
Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices.Marshal
Partial Module basPBPValidate
    ''' <summary>
    ''' Warns on each field of the given section whose value is "3". inSection is only read here,
    ''' though it is passed ByRef.
    ''' </summary>
    Private Function ValidateOptionalBenefits(ByVal locvars As Collection, ByRef inSection As String, ByRef ErrorCollection As Collection) As Boolean

        'Oct 2021
        Dim i As Integer
        ' Holds the field names to check for the section; it is filled once by the Select Case
        ' below and only read after that.
        Dim avblock_list As New List(Of String)

        ' Any run-time error in the lookup or in the warning call jumps to the handler, which ends
        ' the check, so fields after the failing one in the list are not examined.
        On Error GoTo error_Renamed
        ' The match is on the exact code, so "B7B" and "B7F" give different lists, and "B7" on its
        ' own falls to Case Else.
        Select Case inSection
            Case "B1"
                avblock_list.Add("PBP_B1A_BENDESC_AMO_UP")
                avblock_list.Add("PBP_B1A_BENDESC_AMO_AD")
                avblock_list.Add("PBP_B1A_BENDESC_AMO_NMCS")
                avblock_list.Add("PBP_B1A_BENDESC_AMO_IACT_BONLY")
                avblock_list.Add("PBP_B1B_BENDESC_AMO_AD")
                avblock_list.Add("PBP_B1B_BENDESC_AMO_NMCS")
                avblock_list.Add("PBP_B1B_BENDESC_AMO_BONLY")
            Case "B2"
                avblock_list.Add("PBP_B2_BENDESC_AMO_NMCS")
                avblock_list.Add("PBP_B2_BENDESC_AMO_AD")
                avblock_list.Add("PBP_B2_BENDESC_AMO_BONLY")
            Case "B3"
                avblock_list.Add("PBP_B3_BENDESC_AMO_CRS")
                avblock_list.Add("PBP_B3_BENDESC_AMO_ICRS")
                avblock_list.Add("PBP_B3_BENDESC_AMO_PRS")
                avblock_list.Add("PBP_B3_BENDESC_AMO_SETPAD")
            Case "B4"
                avblock_list.Add("PBP_B4C_BENDESC_AMO_WEC")
                avblock_list.Add("PBP_B4C_BENDESC_AMO_WUC")
                avblock_list.Add("PBP_B4C_BENDESC_AMO_WET")
            Case "B7B"
                avblock_list.Add("PBP_B7B_BENDESC_AMO_RC")
                avblock_list.Add("PBP_B7B_BENDESC_AMO_OTHER")
            Case "B7F"
                avblock_list.Add("PBP_B7F_BENDESC_AMO_RF")
            Case "B9"
                avblock_list.Add("PBP_B9D_BENDESC_AMO")
            Case "B10B"
                avblock_list.Add("PBP_B10B_BENDESC_AMO_PAL")
                avblock_list.Add("PBP_B10B_BENDESC_AMO_AL")
            Case "B13"
                avblock_list.Add("PBP_B13A_BENDESC_AMO")
                avblock_list.Add("PBP_B13B_BENDESC_AMO")
                avblock_list.Add("PBP_B13C_BENDESC_AMO")
                avblock_list.Add("PBP_B13D_BENDESC_AMO")
                avblock_list.Add("PBP_B13E_BENDESC_AMO")
                avblock_list.Add("PBP_B13F_BENDESC_AMO")
                avblock_list.Add("PBP_B13G_BENDESC_AMO")
            Case "B14"
                avblock_list.Add("PBP_B14B_BENDESC_RPE_AMO")
            Case "B16A"
                avblock_list.Add("PBP_B16A_BENDESC_AMO_OE")
                avblock_list.Add("PBP_B16A_BENDESC_AMO_PC")
                avblock_list.Add("PBP_B16A_BENDESC_AMO_FT")
                avblock_list.Add("PBP_B16A_BENDESC_AMO_DX")
            Case "B16B"
                avblock_list.Add("PBP_B16B_BENDESC_AMO_ES")
                avblock_list.Add("PBP_B16B_BENDESC_AMO_DS")
                avblock_list.Add("PBP_B16B_BENDESC_AMO_RS")
                avblock_list.Add("PBP_B16B_BENDESC_AMO_END")
                avblock_list.Add("PBP_B16B_BENDESC_AMO_PERI")
                avblock_list.Add("PBP_B16B_BENDESC_AMO_EXT")
                avblock_list.Add("PBP_B16B_BENDESC_AMO_POO")
            Case "B17"
                avblock_list.Add("PBP_B17A_BENDESC_AMO_REX")
                avblock_list.Add("PBP_B17A_BENDESC_AMO_OTHER")
                avblock_list.Add("PBP_B17B_BENDESC_AMO_CL")
                avblock_list.Add("PBP_B17B_BENDESC_AMO_EGS")
                avblock_list.Add("PBP_B17B_BENDESC_AMO_EGI")
                avblock_list.Add("PBP_B17B_BENDESC_AMO_EGF")
                avblock_list.Add("PBP_B17B_BENDESC_AMO_UPG")
            Case "B18"
                avblock_list.Add("PBP_B18A_BENDESC_AMO_RHT")
                avblock_list.Add("PBP_B18A_BENDESC_AMO_FHA")
                avblock_list.Add("PBP_B18B_BENDESC_AMO_IE")
                avblock_list.Add("PBP_B18B_BENDESC_AMO_OE")
                avblock_list.Add("PBP_B18B_BENDESC_AMO_OTE")
                avblock_list.Add("PBP_B18B_BENDESC_AMO_AT")
            Case "B20"
                avblock_list.Add("PBP_B20_BENDESC_AMO")
            Case "POS"
                avblock_list.Add("PBP_C_POS_BENDESC_AMO")
            Case "VTUS"
                avblock_list.Add("PBP_C_VT_US_MO")
            ' A code with no list, such as "B5", leaves the function at once, returning the
            ' default False and adding no warnings.
            Case Else
                Exit Function
        End Select

        ' Fields are checked in list order, and one warning is added per matching field, so "B13"
        ' can give up to seven warnings in one call.
        For i = 0 To avblock_list.Count - 1

            ' Example: with inSection "B7B", if PBP_B7B_BENDESC_AMO_RC reads "3" and
            ' PBP_B7B_BENDESC_AMO_OTHER reads "1", only the first field gets a warning.
            If GetValidateValue(avblock_list(i)) = "3" Then
                ' The field name ties the warning to that field; the message text is the same for
                ' every field and section.
                Fill_Warn_Array(locvars, avblock_list(i), "Optional enhanced benefits cannot be offered when a Standard Bid is offered for Section D.", errormsgtype, ErrorCollection, Nothing)
            End If

        Next

        ' This is the normal end, and the result was never assigned, so the caller gets False here
        ' as well.
        Exit Function
' Shows the error text and number to the user in a message box instead of raising the error to the
' caller.
error_Renamed:
        Share.MsgBox("An error has occurred in PBPerrordll (general) ValidateOptionalBenefits.  Please see your System Administrator. " & vbNewLine & vbNewLine & "Error: " & Err.Description & " (" & CStr(Err.Number) & ")")

        Return False
    End Function
    ''' <summary>
    ''' Uses the same section table and loop as ValidateOptionalBenefits but warns where a field's
    ''' value is "2", with a message about Section C. The two lists are copied field for field, so a
    ''' field added to only one of them is checked for only one of the two values.
    ''' </summary>
    Private Function ValidateStandardBidManatoryBenefits(ByVal locvars As Collection, ByRef inSection As String, ByRef ErrorCollection As Collection) As Boolean

        'Oct 2021
        Dim i As Integer
        Dim avblock_list As New List(Of String)

        ' As in ValidateOptionalBenefits, an error stops the loop and skips the remaining fields
        ' in the list.
        On Error GoTo error_Renamed
        Select Case inSection
            Case "B1"
                avblock_list.Add("PBP_B1A_BENDESC_AMO_UP")
                avblock_list.Add("PBP_B1A_BENDESC_AMO_AD")
                avblock_list.Add("PBP_B1A_BENDESC_AMO_NMCS")
                avblock_list.Add("PBP_B1A_BENDESC_AMO_IACT_BONLY")
                avblock_list.Add("PBP_B1B_BENDESC_AMO_AD")
                avblock_list.Add("PBP_B1B_BENDESC_AMO_NMCS")
                avblock_list.Add("PBP_B1B_BENDESC_AMO_BONLY")
            Case "B2"
                avblock_list.Add("PBP_B2_BENDESC_AMO_NMCS")
                avblock_list.Add("PBP_B2_BENDESC_AMO_AD")
                avblock_list.Add("PBP_B2_BENDESC_AMO_BONLY")
            Case "B3"
                avblock_list.Add("PBP_B3_BENDESC_AMO_CRS")
                avblock_list.Add("PBP_B3_BENDESC_AMO_ICRS")
                avblock_list.Add("PBP_B3_BENDESC_AMO_PRS")
                avblock_list.Add("PBP_B3_BENDESC_AMO_SETPAD")
            Case "B4"
                avblock_list.Add("PBP_B4C_BENDESC_AMO_WEC")
                avblock_list.Add("PBP_B4C_BENDESC_AMO_WUC")
                avblock_list.Add("PBP_B4C_BENDESC_AMO_WET")
            Case "B7B"
                avblock_list.Add("PBP_B7B_BENDESC_AMO_RC")
                avblock_list.Add("PBP_B7B_BENDESC_AMO_OTHER")
            Case "B7F"
                avblock_list.Add("PBP_B7F_BENDESC_AMO_RF")
            Case "B9"
                avblock_list.Add("PBP_B9D_BENDESC_AMO")
            Case "B10B"
                avblock_list.Add("PBP_B10B_BENDESC_AMO_PAL")
                avblock_list.Add("PBP_B10B_BENDESC_AMO_AL")
            Case "B13"
                avblock_list.Add("PBP_B13A_BENDESC_AMO")
                avblock_list.Add("PBP_B13B_BENDESC_AMO")
                avblock_list.Add("PBP_B13C_BENDESC_AMO")
                avblock_list.Add("PBP_B13D_BENDESC_AMO")
                avblock_list.Add("PBP_B13E_BENDESC_AMO")
                avblock_list.Add("PBP_B13F_BENDESC_AMO")
                avblock_list.Add("PBP_B13G_BENDESC_AMO")
            Case "B14"
                avblock_list.Add("PBP_B14B_BENDESC_RPE_AMO")
            Case "B16A"
                avblock_list.Add("PBP_B16A_BENDESC_AMO_OE")
                avblock_list.Add("PBP_B16A_BENDESC_AMO_PC")
                avblock_list.Add("PBP_B16A_BENDESC_AMO_FT")
                avblock_list.Add("PBP_B16A_BENDESC_AMO_DX")
            Case "B16B"
                avblock_list.Add("PBP_B16B_BENDESC_AMO_ES")
                avblock_list.Add("PBP_B16B_BENDESC_AMO_DS")
                avblock_list.Add("PBP_B16B_BENDESC_AMO_RS")
                avblock_list.Add("PBP_B16B_BENDESC_AMO_END")
                avblock_list.Add("PBP_B16B_BENDESC_AMO_PERI")
                avblock_list.Add("PBP_B16B_BENDESC_AMO_EXT")
                avblock_list.Add("PBP_B16B_BENDESC_AMO_POO")
            Case "B17"
                avblock_list.Add("PBP_B17A_BENDESC_AMO_REX")
                avblock_list.Add("PBP_B17A_BENDESC_AMO_OTHER")
                avblock_list.Add("PBP_B17B_BENDESC_AMO_CL")
                avblock_list.Add("PBP_B17B_BENDESC_AMO_EGS")
                avblock_list.Add("PBP_B17B_BENDESC_AMO_EGI")
                avblock_list.Add("PBP_B17B_BENDESC_AMO_EGF")
                avblock_list.Add("PBP_B17B_BENDESC_AMO_UPG")
            Case "B18"
                avblock_list.Add("PBP_B18A_BENDESC_AMO_RHT")
                avblock_list.Add("PBP_B18A_BENDESC_AMO_FHA")
                avblock_list.Add("PBP_B18B_BENDESC_AMO_IE")
                avblock_list.Add("PBP_B18B_BENDESC_AMO_OE")
                avblock_list.Add("PBP_B18B_BENDESC_AMO_OTE")
                avblock_list.Add("PBP_B18B_BENDESC_AMO_AT")
            Case "B20"
                avblock_list.Add("PBP_B20_BENDESC_AMO")
            Case "POS"
                avblock_list.Add("PBP_C_POS_BENDESC_AMO")
            Case "VTUS"
                avblock_list.Add("PBP_C_VT_US_MO")
            ' An unlisted code returns False without running any checks.
            Case Else
                Exit Function
        End Select

        For i = 0 To avblock_list.Count - 1

            ' Example: with inSection "B20", a value of "2" in PBP_B20_BENDESC_AMO adds one
            ' warning here; a value of "3" adds none here but is flagged by
            ' ValidateOptionalBenefits.
            If GetValidateValue(avblock_list(i)) = "2" Then
                Fill_Warn_Array(locvars, avblock_list(i), "Mandatory enhanced benefits cannot be offered when a Standard Bid is offered for Section C.", errormsgtype, ErrorCollection, Nothing)
            End If

        Next

        Exit Function
error_Renamed:
        Share.MsgBox("An error has occurred in PBPerrordll (general) ValidateStandardBidManatoryBenefits.  Please see your System Administrator. " & vbNewLine & vbNewLine & "Error: " & Err.Description & " (" & CStr(Err.Number) & ")")

        ' The error path also returns False, so the result alone does not tell a caller whether an
        ' error happened or warnings were added.
        Return False
    End Function
End Module
