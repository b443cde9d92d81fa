' Maintains the application's user list in a grid: Load fills it from the user table, Add puts in
' placeholder rows, and edits, Delete and Reset act on the selected or edited rows. Save checks
' that every row has a name, then writes the rows and hides the form. Each grid row holds the name
' being edited and the saved name as it was loaded, and the two together tell Save whether a row
' is new, renamed or unchanged. The SQLDB symbol switches the form from the user table helpers to
' SQL statements on tblUsers.
Imports System.Data.OleDb

Public Class frmUserMaintenance

    Private Sub frmUserMaintenance_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            Me.Hide()
#If SQLDB Then
            ' Under SQLDB, closing is cancelled while When_You_Cannot_Cancel is set, so the form
            ' is only hidden; without the symbol it hides and then closes.
            e.Cancel = Not When_You_Cannot_Cancel Is Nothing
#End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub frmUserMaintenance_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
#If SQLDB Then
            pnlBlockShapeColor(pnlbottom)
#End If

            ' Clears any stored value from an earlier edit so the first CellEndEdit compares
            ' against an empty value.
            cPrevEditValueUsers = Nothing

            ' Save stays disabled until an edit, Add or Delete turns it on.
            btnSave.Enabled = False

            FillUsersListView()

        Catch ex As Exception
            Dim st As New StackTrace(New StackFrame(True))
            ShowErrorMsgBox(ex, st)
        End Try
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Try
            cancelUser = False
            Me.Cursor = Cursors.WaitCursor
            ' Commits a cell still in edit mode so its value is seen by both loops below.
            dgvUsers.EndEdit()

            'validate
            For Each row As DataGridViewRow In dgvUsers.Rows
                Dim sUID As String = row.Cells("UID").Value

                If sUID Is Nothing OrElse sUID.Length = 0 Then
                    MyErrorBox("Entry required in UID column.")
                    Me.Cursor = Cursors.Default

                    Exit Sub
                End If
            Next

            'save
            For Each row As DataGridViewRow In dgvUsers.Rows
                Dim iUserID As Integer = row.Cells("ID").Value
                Dim sUID As String = row.Cells("UID").Value
                Dim sActionName As String = row.Cells("ActionName").Value

                Dim bIsReader As Boolean = False
                Dim bIsWriter As Boolean = False
                Dim bIsAdmin As Boolean = False

                ' Any flag that cannot be read as a Boolean counts as False; the cells hold text
                ' such as "True" or "False" from FillUsersListView.
                Try
                    bIsReader = row.Cells("isReader").Value
                Catch
                    bIsReader = False
                End Try

                Try
                    bIsWriter = row.Cells("isWriter").Value
                Catch
                    bIsWriter = False
                End Try

                Try
                    bIsAdmin = row.Cells("isAdministrator").Value
                Catch
                    bIsAdmin = False
                End Try

                Dim connStr As String = ""
                Dim oleDBConnectString As String = ""

#If SQLDB Then
                makeOleDbConnectionString(oleDBConnectString)
                Dim dbSoft As New dbaccesshelper.cZalroRoDBFunctionsClass(bIsUsingDrarara, oleDBConnectString)

                ' Each row is written by its ID, with values passed through the sqlQuote,
                ' sqlBoolean and sqlNumber helpers.
                Dim sSQL As String = "update tblUsers " & _
                                     "set UID = " & sqlQuote(sUID) & ", " & _
                                     "activename = " & sqlQuote(sActionName) & ", " & _
                                     "isReader = " & sqlBoolean(bIsReader) & ", " & _
                                     "isWriter = " & sqlBoolean(bIsWriter) & ", " & _
                                     "isAdministrator = " & sqlBoolean(bIsAdmin) & " " & _
                                     "where id = " & sqlNumber(iUserID)

                dbSoft.runNoQuerySQL(sSQL, connStr)
#Else
                ' A row with no saved name is a new user; a renamed Super User is renamed everywhere,
                ' unless another user has that name.
                If sActionName = "" Then
                    If UserExists(sUID) Then
                        MyErrorBox("User " & sUID & " already exists.")
                    Else
                        AddNewUser(sUID, "U")
                    End If
                ElseIf sActionName <> sUID And bIsAdmin Then
                    ' The UCase test lets a change of letter case alone go through, even when
                    ' UserExists reports the name, e.g. "admin" saved and "Admin" typed.
                    If UserExists(sUID) And UCase(sUID) <> UCase(sActionName) Then
                        MyErrorBox("User " & sUID & " already exists.")
                    Else
                        UpdateSuperUser(sActionName, sUID)
                    End If
                End If
#End If
            Next

        Catch ex As Exception
            Dim st As New StackTrace(New StackFrame(True))
            ShowErrorMsgBox(ex, st)
        End Try

#If SQLDB Then
        pnlblockColorProperty(pnlbottom)
#End If

        ' Reached after a caught exception as well as on success, so the form hides either way;
        ' only the empty name check above keeps it open.
        Me.Cursor = Cursors.Default
        Me.Hide()
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        Try
#If SQLDB Then
            Dim ostrConnect As String

            For Each row As DataGridViewRow In dgvUsers.SelectedRows
                Dim sUID As String = row.Cells("UID").Value
                Dim iID As Integer = row.Cells("ID").Value

                ostrConnect = gdbsoft.getConnectString

                Dim sQuery As String = "delete from tblUsers where id = " & iID

                gdbsoft.runNoQuerySQL(sQuery, ostrConnect)
            Next
#Else
            For Each row As DataGridViewRow In dgvUsers.SelectedRows
                Dim sMsg As String = Nothing
                ' Appending "" turns an empty cell into an empty string before DeleteUser is
                ' called; each failure shows its own message and the loop goes on.
                If Not DeleteUser(row.Cells("ActionName").Value & "", sMsg) Then MyErrorBox(sMsg)
            Next
            FillUsersListView()
#End If

            ' Without the SQLDB symbol, the users are deleted through basUser and the grid is filled
            ' again. With it, the rows are removed from the table but stay in the grid.
            btnSave.Enabled = True

            _bWasChangeMade = True
        Catch ex As Exception
            Dim st As New StackTrace(New StackFrame(True))
            ShowErrorMsgBox(ex, st)
        End Try

#If SQLDB Then
        pnlblockColorProperty(pnlbottom)
#End If

    End Sub

    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        Try
            ' The placeholder passes Save's empty name check, so the user is expected to replace
            ' it before saving.
            Dim uid As String = "--New User--"

            With dgvUsers
                ' Five cells, with only the first set; the saved-name cell stays empty, which
                ' marks the row as new for Save.
                Dim sRow(4) As String
                sRow(0) = uid
                .Rows.Add(sRow)

                ' Show the row being edited.
                .CurrentCell = .Rows(.Rows.Count - 1).Cells(0)
            End With

            _bWasChangeMade = True
            btnSave.Enabled = True

        Catch ex As Exception
            Dim st As New StackTrace(New StackFrame(True))
            ShowErrorMsgBox(ex, st)
        End Try

#If SQLDB Then
        pnlblockColorProperty(pnlbottom)
#End If

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Checked by CellMouseUp; Save sets it back to False.
        cancelUser = True
#If SQLDB Then
        pnlblockColorProperty(pnlbottom)
#End If
        Me.Hide()

    End Sub

    ''' <summary>
    ''' Holds a cell's value as editing begins, for CellEndEdit to compare against.
    ''' </summary>
    Private cPrevEditValueUsers As String
    Private cancelUser As Boolean
    ''' <summary>
    ''' Both change markers are set here by Add, Delete and edits that pass the name check.
    ''' </summary>
    Private _bWasChangeMade As Boolean
    Private _iChangeCount As Integer
    Private Sub dgvUsers_CellBeginEdit(sender As Object, e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles dgvUsers.CellBeginEdit
        Try
            With dgvUsers
                Dim rowIndex As Integer = e.RowIndex
                Dim columnIndex As Integer = e.ColumnIndex
                ' A checkbox cell's Boolean is stored as its text, e.g. "True".
                cPrevEditValueUsers = .Rows(rowIndex).Cells(columnIndex).Value
            End With

#If SQLDB Then
            pnlUncheckShapeColor(pnlbottom)
#End If

        Catch ex As Exception
            Dim st As New StackTrace(New StackFrame(True))
            ShowErrorMsgBox(ex, st)
        End Try
    End Sub

    Private Sub dgvUsers_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvUsers.CellEndEdit
        Try
            With dgvUsers
                Dim row As DataGridViewRow = .Rows(e.RowIndex)
                Dim cell = row.Cells(e.ColumnIndex)

                ' A cell that shows an error leaves Save as it was and counts no change.
                If Not cell.ErrorText = String.Empty Then
                    Exit Sub
                End If

                .Refresh()
                ' Lets the repaint finish before the comparison and the UserExists lookup below.
                Application.DoEvents()

                btnSave.Enabled = True

                Dim sCurrEditValueUsers As String = row.Cells(e.ColumnIndex).Value


                ' Any column is compared, not only the name. Nothing and "" count as equal, so
                ' clearing an empty cell counts no change.
                If cPrevEditValueUsers <> sCurrEditValueUsers Then

                    ' A new value that matches an existing user is not counted as a change, though
                    ' Save stays enabled.
                    If UserExists(sCurrEditValueUsers) Then
                        'validation failed
                    Else
                        _bWasChangeMade = True
                        _iChangeCount += 1
                    End If

                End If

            End With

        Catch ex As Exception
            Dim st As New StackTrace(New StackFrame(True))
            ShowErrorMsgBox(ex, st)
        End Try

#If SQLDB Then
        pnlblockColorProperty(pnlbottom)
#End If
    End Sub

    ''' <summary>
    ''' Handling this event stops the grid from showing its own error dialog for a bad cell value.
    ''' </summary>
    Private Sub dgvUsers_DataError(sender As Object, e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgvUsers.DataError
    End Sub

    Private Sub dgvUsers_CellMouseUp(sender As Object, e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dgvUsers.CellMouseUp
        Dim bTrue As Boolean
        Dim sVarName As String
        Try
            ' After Cancel no click is acted on until Save resets the flag. Without SQLDB the
            ' handler does nothing more.
            If cancelUser Then Exit Sub

#If SQLDB Then
            With dgvUsers
                Dim rowIndex As Integer = e.RowIndex
                Dim columnIndex As Integer = e.ColumnIndex

                Dim sCurrEdit As String = .Rows(rowIndex).Cells("ActionName").Value

                If sCurrEdit = "" Then Exit Sub

                'we need to make sure that this entry is not checked out
                'if it is checked out, we check the modified datetime to see if it's been longer than 
                'the allowed time
                Dim sSQL As String = "SELECT modifiedDateTime from tblUsers where activeName = '" & Replace(sCurrEdit, "'", "''") & "'"
                Try
                    Dim ds As DataSet = getMdbDataset(sSQL)
                    Dim tm As Date
                    Dim iMinutes As Integer

                    tm = ds.Tables(0).Rows(0).Item(0)

                    iMinutes = DateDiff(DateInterval.Minute, tm, Date.Now)

                    ' Blocks only when the age is between one minute and gAllowedMinutes, e.g. 10
                    ' minutes against 30; a stamp under a minute old, or at or past the limit,
                    ' lets the click go on.
                    If (iMinutes < CInt(gAllowedMinutes)) AndAlso (iMinutes > 0) Then
                        If (cSaveUserDbUser = gcurrentuid) And (cSaveUserDbPwd = gcurrentpwd) Then
                            MyErrorBox("This entry is currently in use by you in another location which was opened " & iMinutes & " minutes ago.  Please finish your previous session.")
                        Else
                            MyErrorBox("This entry is currently in use.  Please try again later or contact the administrator to force the checkin of this entry.")
                        End If
                        Exit Sub
                    End If
                    bTrue = True

                Catch ex As Exception
                    'don't check for modifiedDateTime
                End Try

                sVarName = sCurrEdit

            End With

            _saveAllUserSettingsSelectedTab = gblnTabSelectedUsers
            gblnTabSelectedUsers = True

            btnSave.Enabled = True

            ' bSaved is True only when the check-out test ran and found the entry free.
            bSaved = bTrue
#End If


        Catch
        End Try
    End Sub

    Private Sub FillUsersListView()
        Dim ds As DataSet

        Try

            ' Rows are rebuilt from the table each time, so unsaved grid edits are lost.
            dgvUsers.Rows.Clear()

            'fill listview
            Dim sSQL As String = "SELECT * FROM [user] ORDER BY username"

            ds = OpenRecordset(sSQL, PBPDataConn)

            With dgvUsers
                Dim bAdmin As Boolean
                Dim bReader As Boolean
                Dim bWriter As Boolean


                ' A flag whose column is missing or cannot be converted, such as a null isWriter,
                ' is shown as True.
                For Each row As DataRow In ds.Tables(0).Rows
                    Try
                        ' Appending "" turns a null into "", so a null marker reads as False
                        ' rather than failing.
                        bReader = row.Item("isinuse") & "" = "*"
                    Catch
                        bReader = True
                    End Try

                    Try
                        bWriter = row.Item("isWriter")
                    Catch
                        bWriter = True
                    End Try

                    Try
                        ' Only an access code of "S" marks a Super User.
                        bAdmin = row.Item("access") & "" = "S"

                    Catch
                        bAdmin = True
                    End Try

                    Dim sRow(4) As String
                    ' The name goes into two cells; the second keeps the saved name, so Save can
                    ' detect a rename by comparing them.
                    sRow(0) = row.Item("username")
                    sRow(1) = row.Item("username")
                    ' The Booleans become the text "True" or "False" because the row array is
                    ' String.
                    sRow(2) = bAdmin
                    sRow(3) = bReader
                    sRow(4) = bWriter

                    .Rows.Add(sRow)
                    ' Save renames only the Super User, so a saved user's name is not edited here.
                    .Rows(.Rows.Count - 1).Cells("UID").ReadOnly = Not bAdmin
                Next
            End With

        Catch ex As Exception
            Dim st As New StackTrace(New StackFrame(True))
            ShowErrorMsgBox(ex, st)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the selected user's logged-in flag and the open flags of the user's plans.
    ''' </summary>
    Private Sub btnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReset.Click
        For Each row As DataGridViewRow In dgvUsers.SelectedRows
            ' Uses the saved name, so an unsaved rename in the grid does not change which user is
            ' reset.
            ResetLogInStatus(row.Cells("ActionName").Value & "")
        Next
        ' Refills the grid so the cleared flags show. Unlike the other handlers, an exception here
        ' is not caught.
        FillUsersListView()
    End Sub

    Private Sub ShowErrorMsgBox(ByVal ex As Exception, ByVal st As StackTrace)
        ' Only the exception message is shown to the user.
        Share.MsgBox(ex.Message)
    End Sub

    Private Sub MyErrorBox(ByVal msg As String)
        Share.MsgBox(msg)
    End Sub

End Class
