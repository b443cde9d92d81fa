' Fills a caller-supplied string array with the PBP field names to check for one benefit category
' code. The single method resizes the array for each code, so the array's length and order are the
' whole result. Categories 1a, 1b and 2 also depend on a benefit-coverage flag of "1" or "2". Many
' categories get a one-slot array holding Nothing. Any runtime error, including an unknown
' category, is caught by the method's own handler and shown in a message box instead of reaching
' the caller.
Option Strict Off
Option Explicit On

Partial Public Class clsOSB


#Region "Fields"
#End Region

#Region "Constants"
#End Region


    ''' <summary>
    ''' Only inTmpChkFields is changed here. currCat and inBenCov are passed ByRef but only read.
    ''' The caller's array is replaced by a freshly sized one whose upper bound is always the last
    ''' index written, so the caller can loop from 0 to UBound.
    ''' </summary>
    Public Sub GetOSBFields(ByRef currCat As String, ByRef inTmpChkFields() As String, ByRef inBenCov As String)

        ' This handler also catches the ApplicationException thrown for an unknown category.
        ' Callers therefore never see an exception from this method; after a failure they get back
        ' whatever array the method last left in place.
        On Error GoTo ErrHandler

        ' The category code is matched as an exact string. A code not listed here falls to Case
        ' Else.
        Select Case currCat
            Case "1a" 'PBP Section 2.	Your Benefits and Costs
                'list the fields here in the same order they are in the table
                If inBenCov = "1" Then
                    ' ReDim without Preserve throws away the caller's old contents. For example,
                    ' "1a" with inBenCov "1" yields three names at indexes 0 to 2.
                    ReDim inTmpChkFields(2)
                    inTmpChkFields(0) = "PBP_B1A_BENDESC_AMO_UP"
                    inTmpChkFields(1) = "PBP_B1A_BENDESC_AMO_AD"
                    inTmpChkFields(2) = "PBP_B1A_BENDESC_AMO_NMCS"
                ElseIf inBenCov = "2" Then
                    ' With inBenCov "2" only one field applies. For any other inBenCov value,
                    ' neither branch runs and the caller's array comes back unchanged, not
                    ' emptied.
                    ReDim inTmpChkFields(0)
                    inTmpChkFields(0) = "PBP_B1A_BENDESC_AMO_IACT_BONLY"
                End If

            Case "1b" 'PBP Section 2.	Your Benefits and Costs
                'list the fields here in the same order they are in the table
                If inBenCov = "1" Then
                    ReDim inTmpChkFields(1)
                    inTmpChkFields(0) = "PBP_B1B_BENDESC_AMO_AD"
                    inTmpChkFields(1) = "PBP_B1B_BENDESC_AMO_NMCS"
                ElseIf inBenCov = "2" Then
                    ReDim inTmpChkFields(0)
                    inTmpChkFields(0) = "PBP_B1B_BENDESC_AMO_BONLY"
                End If
            ' For "2" the order is NMCS then AD, the reverse of "1b". A caller reading by index
            ' gets exactly the order written here.
            Case "2"
                If inBenCov = "1" Then
                    ReDim inTmpChkFields(1)
                    inTmpChkFields(0) = "PBP_B2_BENDESC_AMO_NMCS"
                    inTmpChkFields(1) = "PBP_B2_BENDESC_AMO_AD"
                ElseIf inBenCov = "2" Then
                    ReDim inTmpChkFields(0)
                    inTmpChkFields(0) = "PBP_B2_BENDESC_AMO_BONLY"
                End If
            ' Section 3 is keyed by four sub-codes, "3-1" to "3-4", and each maps to a single
            ' field.
            Case "3-1"
                ReDim inTmpChkFields(0)
                inTmpChkFields(0) = "PBP_B3_BENDESC_AMO_CRS"
            Case "3-2"
                ReDim inTmpChkFields(0)
                inTmpChkFields(0) = "PBP_B3_BENDESC_AMO_ICRS"
            Case "3-3"
                ReDim inTmpChkFields(0)
                inTmpChkFields(0) = "PBP_B3_BENDESC_AMO_PRS"
            Case "3-4"
                ReDim inTmpChkFields(0)
                inTmpChkFields(0) = "PBP_B3_BENDESC_AMO_SETPAD"
            Case "4a"
                ' A one-element array holding Nothing stands for a category with no fields to
                ' check. The array is still a valid length-1 array, so code that indexes slot 0
                ' will not fail, but it has to test that slot for Nothing.
                ReDim inTmpChkFields(0)
                inTmpChkFields(0) = Nothing
            Case "4b"
                'Will handle like 4a, but will be split into two
                'Categories when we see it in a plan.
                ReDim inTmpChkFields(0)
                inTmpChkFields(0) = Nothing
            Case "4c"
                ReDim inTmpChkFields(2)
                inTmpChkFields(0) = "PBP_B4C_BENDESC_AMO_WEC"
                inTmpChkFields(1) = "PBP_B4C_BENDESC_AMO_WUC"
                inTmpChkFields(2) = "PBP_B4C_BENDESC_AMO_WET"
            Case "5"
                ReDim inTmpChkFields(0)
                inTmpChkFields(0) = Nothing
            Case "6"
                ReDim inTmpChkFields(0)
                inTmpChkFields(0) = Nothing
            Case "7a"
                ReDim inTmpChkFields(0)
                inTmpChkFields(0) = Nothing

            Case "7b"
                ReDim inTmpChkFields(1)
                inTmpChkFields(0) = "PBP_B7B_BENDESC_AMO_RC"
                inTmpChkFields(1) = "PBP_B7B_BENDESC_AMO_OTHER"
            Case "7c"
                ReDim inTmpChkFields(0)
                inTmpChkFields(0) = Nothing
            Case "7d"
                ReDim inTmpChkFields(0)
                inTmpChkFields(0) = Nothing
            Case "7e"
                ReDim inTmpChkFields(0)
                inTmpChkFields(0) = Nothing
            Case "7f"
                ReDim inTmpChkFields(0)
                ' Unlike most of the 7x codes around it, "7f" has a real field name, so it must
                ' stay a non-empty entry.
                inTmpChkFields(0) = "PBP_B7F_BENDESC_AMO_RF"
            Case "7g"
                ReDim inTmpChkFields(0)
                inTmpChkFields(0) = Nothing
            Case "7h"
                ReDim inTmpChkFields(0)
                inTmpChkFields(0) = Nothing
            Case "7i"
                ReDim inTmpChkFields(0)
                inTmpChkFields(0) = Nothing
            Case "7j"
                ReDim inTmpChkFields(0)
                inTmpChkFields(0) = Nothing
            Case "7k"
                ReDim inTmpChkFields(0)
                inTmpChkFields(0) = Nothing
            Case "8a"
                ReDim inTmpChkFields(0)
                inTmpChkFields(0) = Nothing
            Case "8b"
                ReDim inTmpChkFields(0)
                inTmpChkFields(0) = Nothing
            Case "9a"
                ReDim inTmpChkFields(0)
                inTmpChkFields(0) = Nothing
            Case "9b"
                ReDim inTmpChkFields(0)
                inTmpChkFields(0) = Nothing
            Case "9c"
                ReDim inTmpChkFields(0)
                inTmpChkFields(0) = Nothing
            Case "9d"
                ReDim inTmpChkFields(0)
                inTmpChkFields(0) = "PBP_B9D_BENDESC_AMO"
            Case "10a"
                ReDim inTmpChkFields(0)
                inTmpChkFields(0) = Nothing
            Case "10b"
                ReDim inTmpChkFields(1)
                inTmpChkFields(0) = "PBP_B10B_BENDESC_AMO_PAL"
                inTmpChkFields(1) = "PBP_B10B_BENDESC_AMO_AL"
            Case "11a"
                ReDim inTmpChkFields(0)
                inTmpChkFields(0) = Nothing
            Case "11b"
                ReDim inTmpChkFields(0)
                inTmpChkFields(0) = Nothing
            Case "11c"
                ReDim inTmpChkFields(0)
                inTmpChkFields(0) = Nothing
            Case "12"
                ReDim inTmpChkFields(0)
                inTmpChkFields(0) = Nothing
            ' Codes 13a to 13g each map to one field that follows the same PBP_B13?_BENDESC_AMO
            ' pattern.
            Case "13a"
                ReDim inTmpChkFields(0)
                inTmpChkFields(0) = "PBP_B13A_BENDESC_AMO"
            Case "13b"
                ReDim inTmpChkFields(0)
                inTmpChkFields(0) = "PBP_B13B_BENDESC_AMO"
            Case "13c"
                ReDim inTmpChkFields(0)
                inTmpChkFields(0) = "PBP_B13C_BENDESC_AMO"
            Case "13d"
                ReDim inTmpChkFields(0)
                inTmpChkFields(0) = "PBP_B13D_BENDESC_AMO"
            Case "13e"
                ReDim inTmpChkFields(0)
                inTmpChkFields(0) = "PBP_B13E_BENDESC_AMO"
            Case "13f"
                ReDim inTmpChkFields(0)
                inTmpChkFields(0) = "PBP_B13F_BENDESC_AMO"
            Case "13g"
                ReDim inTmpChkFields(0)
                inTmpChkFields(0) = "PBP_B13G_BENDESC_AMO"
            Case "14a"
                ReDim inTmpChkFields(0)
                inTmpChkFields(0) = Nothing
            Case "14b"
                ReDim inTmpChkFields(0)
                inTmpChkFields(0) = "PBP_B14B_BENDESC_RPE_AMO"
            Case "14c"
                ' An upper bound of 21 gives 22 slots, indexes 0 to 21, which matches the 22
                ' assignments below. If a name is added without raising this bound, the extra
                ' assignment raises an index error. The handler then catches it, and the array
                ' comes back partly filled.
                ReDim inTmpChkFields(21)
                inTmpChkFields(0) = "PBP_B14C_BENDESC_AMO_HEC"
                inTmpChkFields(1) = "PBP_B14C_BENDESC_AMO_NTB"
                inTmpChkFields(2) = "PBP_B14C_BENDESC_AMO_SC"
                inTmpChkFields(3) = "PBP_B14C_BENDESC_AMO_MHC"
                inTmpChkFields(4) = "PBP_B14C_BENDESC_AMO_EDM"
                inTmpChkFields(5) = "PBP_B14C_BENDESC_AMO_TM"
                inTmpChkFields(6) = "PBP_B14C_BENDESC_AMO_RAT"
                inTmpChkFields(7) = "PBP_B14C_BENDESC_AMO_BSD"
                inTmpChkFields(8) = "PBP_B14C_BENDESC_AMO_CS"
                inTmpChkFields(9) = "PBP_B14C_BENDESC_AMO_ISA"
                inTmpChkFields(10) = "PBP_B14C_BENDESC_AMO_PRS"
                inTmpChkFields(11) = "PBP_B14C_BENDESC_AMO_MNT"
                inTmpChkFields(12) = "PBP_B14C_BENDESC_AMO_IMR"
                inTmpChkFields(13) = "PBP_B14C_BENDESC_AMO_RP"
                inTmpChkFields(14) = "PBP_B14C_BENDESC_AMO_WIG"
                inTmpChkFields(15) = "PBP_B14C_BENDESC_AMO_WM"
                inTmpChkFields(16) = "PBP_B14C_BENDESC_AMO_AT"
                inTmpChkFields(17) = "PBP_B14C_BENDESC_THP_MSG"
                inTmpChkFields(18) = "PBP_B14C_BENDESC_ADCS"
                inTmpChkFields(19) = "PBP_B14C_BENDESC_HBPC"
                inTmpChkFields(20) = "PBP_B14C_BENDESC_IHSS"
                inTmpChkFields(21) = "PBP_B14C_BENDESC_SCE"
            Case "14d"
                ReDim inTmpChkFields(0)
                inTmpChkFields(0) = Nothing
            Case "14e"
                ReDim inTmpChkFields(0)
                inTmpChkFields(0) = Nothing
            Case "15"
                ReDim inTmpChkFields(0)
                inTmpChkFields(0) = Nothing
            Case "16a"
                ' The upper bound is always one less than the number of names: 16a sizes to 3 for
                ' four fields, and 16b sizes to 6 for seven.
                ReDim inTmpChkFields(3)
                inTmpChkFields(0) = "PBP_B16A_BENDESC_AMO_PC"
                inTmpChkFields(1) = "PBP_B16A_BENDESC_AMO_FT"
                inTmpChkFields(2) = "PBP_B16A_BENDESC_AMO_DX"
                inTmpChkFields(3) = "PBP_B16A_BENDESC_AMO_OE"
            Case "16b"
                ReDim inTmpChkFields(6)
                inTmpChkFields(0) = "PBP_B16B_BENDESC_AMO_ES"
                inTmpChkFields(1) = "PBP_B16B_BENDESC_AMO_DS"
                inTmpChkFields(2) = "PBP_B16B_BENDESC_AMO_RS"
                inTmpChkFields(3) = "PBP_B16B_BENDESC_AMO_END"
                inTmpChkFields(4) = "PBP_B16B_BENDESC_AMO_PERI"
                inTmpChkFields(5) = "PBP_B16B_BENDESC_AMO_EXT"
                inTmpChkFields(6) = "PBP_B16B_BENDESC_AMO_POO"
            Case "17a"
                ReDim inTmpChkFields(1)
                inTmpChkFields(0) = "PBP_B17A_BENDESC_AMO_REX"
                inTmpChkFields(1) = "PBP_B17A_BENDESC_AMO_OTHER"
            Case "17b"
                ReDim inTmpChkFields(4)
                inTmpChkFields(0) = "PBP_B17B_BENDESC_AMO_CL"
                inTmpChkFields(1) = "PBP_B17B_BENDESC_AMO_EGI"
                inTmpChkFields(2) = "PBP_B17B_BENDESC_AMO_EGS"
                inTmpChkFields(3) = "PBP_B17B_BENDESC_AMO_EGF"
                inTmpChkFields(4) = "PBP_B17B_BENDESC_AMO_UPG"
            Case "18a"
                ReDim inTmpChkFields(1)
                inTmpChkFields(0) = "PBP_B18A_BENDESC_AMO_RHT"
                inTmpChkFields(1) = "PBP_B18A_BENDESC_AMO_FHA"
            Case "18b"
                ReDim inTmpChkFields(3)
                inTmpChkFields(0) = "PBP_B18B_BENDESC_AMO_IE"
                inTmpChkFields(1) = "PBP_B18B_BENDESC_AMO_OE"
                inTmpChkFields(2) = "PBP_B18B_BENDESC_AMO_OTE"
                inTmpChkFields(3) = "PBP_B18B_BENDESC_AMO_AT"
            Case "20"
                ReDim inTmpChkFields(0)
                inTmpChkFields(0) = "PBP_B20_BENDESC_AMO"
            Case "POS"
                ReDim inTmpChkFields(0)
                inTmpChkFields(0) = "PBP_C_POS_BENDESC_AMO"
            Case "VT"
                ReDim inTmpChkFields(0)
                inTmpChkFields(0) = "PBP_C_VT_US_MO"
            ' The throw does not leave the method. On Error GoTo sends it to ErrHandler, which
            ' turns the exception message into a message box. Because the Case Else path runs no
            ' ReDim, the array keeps its incoming contents.
            Case Else
                Throw New ApplicationException("Unexpected category: '" & currCat & "'.  Please let Dana know.")
        End Select
        ' Exit Sub stops the normal path from running into ErrHandler, which would otherwise show
        ' an error box after every successful call.
        Exit Sub
ErrHandler:
        ' Err.Description holds the message of whatever exception was raised. The sub ends
        ' normally after this call, so callers cannot tell from the return that anything failed.
        Share.MsgBox("An error occurred in GetOSBFields" & Err.Description)

    End Sub


End Class
