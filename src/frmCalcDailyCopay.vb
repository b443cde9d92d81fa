''' <summary>
''' Lets the user choose day-supply counts for six pharmacy channels and hands them back through the
''' public arrDays grid. QID must be set before the form loads, since Load splits it into contract,
''' plan and segment labels. Load also fills arrDays with -1 and gives each combo box an integer
''' range with a default. On OK, PrepareReturnArray copies the selected numbers only for rows whose
''' checkbox is ticked. Rows that are left unticked, and columns a row never uses, keep -1.
''' </summary>
Public Class frmCalcDailyCopay
    Public QID As String = ""
    Const ROWS = 6
    Const COLS = 4

    ''' <summary>
    ''' Declared as (ROWS, COLS), so valid indices run 0..6 and 0..4. Only 1-based indices are ever
    ''' set, so row 0 and column 0 stay 0.
    ''' </summary>
    Public arrDays(ROWS, COLS) As Integer

    Private Sub frmCalcDailyCopay_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' QID needs at least 11 characters, split 5/3/3. A shorter QID throws, and the
            ' exception is swallowed, which can leave some labels unset.
            lblContractID.Text = QID.Substring(0, 5)
            lblPlanID.Text = QID.Substring(5, 3)

            ' A segment of "000" is shown as N/A instead of the digits.
            If QID.Substring(8, 3) = "000" Then
                lblSegmentID.Text = "N/A"
            Else
                lblSegmentID.Text = QID.Substring(8, 3)
            End If
        Catch ex As Exception

        End Try

        ' -1 marks a cell as not chosen. These bounds repeat ROWS and COLS, so all three must
        ' change together.
        For r As Integer = 1 To 6
            For c As Integer = 1 To 4
                arrDays(r, c) = -1
            Next
        Next

        ' initialize combo box
        InitRange(cmbStdRetail1M, 30, 34, 30)
        InitRange(cmbStdRetail2M, 60, 68, 60)
        InitRange(cmbStdRetail3M, 90, 102, 90)

        InitRange(cmbStdPrefRetail1M, 30, 34, 30)
        InitRange(cmbStdPrefRetail2M, 60, 68, 60)
        InitRange(cmbStdPrefRetail3M, 90, 102, 90)

        InitRange(cmbStdMailOrder1M, 30, 34, 30)
        InitRange(cmbStdMailOrder2M, 60, 68, 60)
        InitRange(cmbStdMailOrder3M, 90, 102, 90)

        InitRange(cmbStdPrefMailOrder1M, 30, 34, 30)
        InitRange(cmbStdPrefMailOrder2M, 60, 68, 60)
        InitRange(cmbStdPrefMailOrder3M, 90, 102, 90)

        InitRange(cmbOutOfNetwork1M, 30, 34, 30)
        InitRange(cmbOutOfNetworkOther, 10, 29, 10)

        InitRange(cmbLTCDrugs1M, 31, 34, 31)
    End Sub

    Private Sub InitRange(ByRef cmbElement As ComboBox, ByVal minValue As Integer, ByVal maxValue As Integer, Optional ByVal defaultValue As Integer = -1)
        cmbElement.Items.Clear()
        For i As Integer = minValue To maxValue
            cmbElement.Items.Add(i)
        Next

        ' The default becomes an index offset from minValue. For example, 90 in the range 90..102
        ' gives index 0. A default outside the range makes SelectedIndex throw.
        If defaultValue <> -1 Then cmbElement.SelectedIndex = defaultValue - minValue
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        PrepareReturnArray()
    End Sub

    ''' <summary>
    ''' Rows 1 to 6 follow the checkbox order below, and columns 1 to 3 follow the 1M/2M/3M combos.
    ''' Only row 5 uses column 4.
    ''' </summary>
    Private Sub PrepareReturnArray()
        If chkStdRetail.Checked Then
            arrDays(1, 1) = GetValueFromControl(cmbStdRetail1M)
            arrDays(1, 2) = GetValueFromControl(cmbStdRetail2M)
            arrDays(1, 3) = GetValueFromControl(cmbStdRetail3M)
        End If

        If chkStdPrefRetail.Checked Then
            arrDays(2, 1) = GetValueFromControl(cmbStdPrefRetail1M)
            arrDays(2, 2) = GetValueFromControl(cmbStdPrefRetail2M)
            arrDays(2, 3) = GetValueFromControl(cmbStdPrefRetail3M)
        End If

        If chkStdMailOrder.Checked Then
            arrDays(3, 1) = GetValueFromControl(cmbStdMailOrder1M)
            arrDays(3, 2) = GetValueFromControl(cmbStdMailOrder2M)
            arrDays(3, 3) = GetValueFromControl(cmbStdMailOrder3M)
        End If

        If chkStdPrefMailOrder.Checked Then
            arrDays(4, 1) = GetValueFromControl(cmbStdPrefMailOrder1M)
            arrDays(4, 2) = GetValueFromControl(cmbStdPrefMailOrder2M)
            arrDays(4, 3) = GetValueFromControl(cmbStdPrefMailOrder3M)
        End If

        If chkOutOfNetwork.Checked Then
            arrDays(5, 1) = GetValueFromControl(cmbOutOfNetwork1M)
            arrDays(5, 4) = GetValueFromControl(cmbOutOfNetworkOther)
        End If

        If chkLTCDrugs.Checked Then
            arrDays(6, 1) = GetValueFromControl(cmbLTCDrugs1M)
        End If
    End Sub

    Private Function GetValueFromControl(ByVal ctrl As Control, Optional ByVal defaultValue As Integer = -1) As Integer
        Dim val As Integer = defaultValue
        Try
            ' If the cast or the conversion fails, the result falls back to defaultValue.
            val = CInt(CType(ctrl, ComboBox).SelectedItem)
        Catch ex As Exception
            val = defaultValue
        End Try
        Return val
    End Function

    Private Sub btnSelectAll_Click(sender As Object, e As EventArgs) Handles btnSelectAll.Click
        ' Only the form's direct child controls are visited, so checkboxes inside a container
        ' would stay unchanged.
        For Each c As Control In Controls
            If TypeOf c Is CheckBox Then
                CType(c, CheckBox).Checked = True
            End If
        Next
    End Sub
End Class
