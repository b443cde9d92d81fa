' Decides whether the fields of one section should be cleared by reading a status column from the
' first row of the BASE table in the passed DataSet. TypeCheck picks the rule: the two B check
' types map each section code to its own status_bN column, the two D check types read status_d,
' and any other type returns False. A section is flagged when its status, read as text, is
' anything but "1".
Option Explicit On

Imports sc = Lorlaro.COMMON.Constants
Imports st = Lorlaro.COMMON
Imports sd = Lorlaro.COMMON.DataAccess
Imports util = Lorlaro.COMMON.Utility
Imports y = Microsoft.Office.Interop.Excel
Imports PBP2022.PubMain


Partial Public Class clsOSB

  ''' <summary>
  ''' Needs a BASE table with at least one row holding the column the case reads; the &amp; "" turns
  ''' the value into text, so an empty status also counts as not "1" and gives True.
  ''' </summary>
  Private Function DoClearFields(ByRef locrs As DataSet, ByRef InSection As String, ByRef TypeCheck As String) As Boolean

    ' Stays False for any path that does not set True, including an unmatched TypeCheck.
    DoClearFields = False

    Select Case TypeCheck

      Case "B_BONLY", "B_PARTAB"

        ' Lettered codes share the column of their number, so "7C" and "7K" both read status_b7.
        Select Case InSection

          Case "1A", "1AB", "1B", "1BB"
            ' For example, status_b1 of "0" gives True and "1" gives False, for "1A" through "1BB"
            ' alike.
            If ((locrs.Tables("BASE").Rows(0)("status_b1") & "")) <> "1" Then
              DoClearFields = True
            End If

          Case "2", "2B"
            If ((locrs.Tables("BASE").Rows(0)("status_b2") & "")) <> "1" Then
              DoClearFields = True
            End If

          Case "3"
            If ((locrs.Tables("BASE").Rows(0)("status_b3") & "")) <> "1" Then
              DoClearFields = True
            End If

          ' Sections 4, 10, 12 and 15 are never cleared, whatever their status.
          Case "4"
            DoClearFields = False

          Case "5"
            If ((locrs.Tables("BASE").Rows(0)("status_b5") & "")) <> "1" Then
              DoClearFields = True
            End If

          Case "6"
            If ((locrs.Tables("BASE").Rows(0)("status_b6") & "")) <> "1" Then
              DoClearFields = True
            End If

          Case "7A", "7B", "7C", "7D", "7E", "7F", "7G", "7H", "7I", "7J", "7K"
            If ((locrs.Tables("BASE").Rows(0)("status_b7") & "")) <> "1" Then
              DoClearFields = True
            End If

          Case "8A", "8B"
            If ((locrs.Tables("BASE").Rows(0)("status_b8") & "")) <> "1" Then
              DoClearFields = True
            End If

          Case "9A", "9B", "9C", "9D"
            If ((locrs.Tables("BASE").Rows(0)("status_b9") & "")) <> "1" Then
              DoClearFields = True
            End If

          Case "10A", "10B"
            DoClearFields = False

          Case "11A", "11B", "11C"
            If ((locrs.Tables("BASE").Rows(0)("status_b11") & "")) <> "1" Then
              DoClearFields = True
            End If

          Case "12"
            DoClearFields = False

          Case "13A", "13B", "13C", "13D", "13E", "13F", "13G"
            If ((locrs.Tables("BASE").Rows(0)("status_b13") & "")) <> "1" Then
              DoClearFields = True
            End If

          Case "14A", "14B", "14C", "14D", "14E"
            If ((locrs.Tables("BASE").Rows(0)("status_b14") & "")) <> "1" Then
              DoClearFields = True
            End If

          Case "15"
            DoClearFields = False

          Case "16A", "16B"
            If ((locrs.Tables("BASE").Rows(0)("status_b16") & "")) <> "1" Then
              DoClearFields = True
            End If

          Case "17A", "17B"
            If ((locrs.Tables("BASE").Rows(0)("status_b17") & "")) <> "1" Then
              DoClearFields = True
            End If

          Case "18A", "18B"
            If ((locrs.Tables("BASE").Rows(0)("status_b18") & "")) <> "1" Then
              DoClearFields = True
            End If

          ' Section 19 is always cleared without reading any status.
          Case "19"
            DoClearFields = True

          ' An unknown section code is not cleared.
          Case Else
            DoClearFields = False

        End Select

      Case "D_POS", "D_BONLY"

        ' InSection is ignored here; every section shares the single status_d column.
        If ((locrs.Tables("BASE").Rows(0)("status_d") & "")) <> "1" Then
          DoClearFields = True
        End If

      Case Else

    End Select

  End Function

End Class
