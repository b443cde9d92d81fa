' Manages the user list and the login and plan-ownership flags kept in the [user] and pbp tables
' of PBPDataConn. A login runs through ValidateUserLogin, which calls UserLoggedIn to read the
' flag and SetLogIn to write it; ResetLogInStatus clears a user's flag along with the flags of
' plans they own. Plan assignment reads a plan's in-use state through GetPlanIsInUseStatus before
' SetPlanUser stores the new owner, and DeleteUser refuses while the user has an open plan or is
' logged in. An isinuse value of "*" marks a logged-in user or an open plan. Several handlers
' consult the shared ShowErrors flag: when it is True they report the error, otherwise Resume Next
' skips the failing statement.
Imports Microsoft.VisualBasic.FileIO

Module basUser

    '------------------------------------------

    Function AssignPlanToUser(ByVal PlanQID As String, ByVal locSelectedUser As String, ByRef locCurrentUser As String, ByRef locMsg As String) As Boolean

        On Error Resume Next

        Dim planIsInUseStatus As Boolean
        If Not GetPlanIsInUseStatus(PlanQID, planIsInUseStatus, locCurrentUser) Then
            locMsg = "The plan status could not be read."
            Return False
        End If

        If Not planIsInUseStatus Then

            AssignPlanToUser = SetPlanUser(PlanQID, locSelectedUser, locMsg)

        Else

            AssignPlanToUser = False

            ' An in-use plan with a blank AbstraID is still refused, just without a name in the
            ' message.
            If locCurrentUser = "" Then
                locMsg = "The plan is open (in use)."
            Else
                locMsg = "The plan is open (in use) by " + locCurrentUser + "."
            End If

        End If

    End Function

    ''' <summary>
    ''' Doubles each apostrophe so a value can sit inside a single-quoted SQL literal; O'Neil
    ''' becomes O''Neil.
    ''' </summary>
    Private Function SqlText(ByVal value As String) As String
        Return Replace(value, "'", "''")
    End Function

    ''' <summary>
    ''' Hands SaveSQLToDBRaw the PBP table, a filter on the escaped QID, the abstraid column and the
    ''' new user ID. Any error returns False with its description in locMsg instead of raising.
    ''' </summary>
    Private Function SetPlanUser(ByVal locQID As String, ByVal locUserID As String, ByRef locMsg As String) As Boolean

        On Error GoTo PROC_ERR

        SaveSQLToDBRaw(PBPDataConn, "PBP", "qid = '" + SqlText(locQID) + "'", "abstraid", locUserID)

        Return True
PROC_ERR:
        locMsg = Err.Description
        Return False
    End Function

    ''' <summary>
    ''' Reports through GetStatus whether the plan's IsInUse field holds anything, and through
    ''' CurrentUser who owns the plan; the function result says only whether the read worked. A QID
    ''' with no row makes Rows(0) fail, which sends control to the handler.
    ''' </summary>
    Private Function GetPlanIsInUseStatus(ByVal inPlanQID As String, ByRef GetStatus As Boolean, ByRef CurrentUser As String) As Boolean

        On Error GoTo PROC_ERR

        Dim rs As DataSet
        Dim db As DataRow
        rs = OpenRecordset("SELECT IsInUse, AbstraID FROM pbp WHERE qid = '" + SqlText(inPlanQID) + "'", PBPDataConn, Nothing)
        db = rs.Tables("BASE").Rows(0)
        ' Concatenating the field turns a database null into an empty string, so null, "" and
        ' blanks all mean not in use. Any other value, not only "*", means in use.
        If Trim(db("IsInUse") & Nothing) = Nothing Then
            GetStatus = False
            CurrentUser = Nothing
        Else
            GetStatus = True
            CurrentUser = Trim(db("AbstraID") & Nothing)
        End If
        db = Nothing
        rs.Dispose()

        Return True

PROC_ERR:
        If ShowErrors Then
            MsgBox("An error occurred in GetPlanIsInUseStatus.  Please see your System Administrator." + vbCrLf + vbCrLf + "Error is:  " + Err.Description)
        Else
            ' With ShowErrors off, the handler resumes at the statement after the one that failed
            ' instead of returning False.
            Resume Next
        End If

        GetPlanIsInUseStatus = False
        rs.Dispose()
    End Function
    ''' <summary>
    ''' Adds a [user] row with the given name and access code. A failure is shown only when
    ''' ShowErrors is on; otherwise it is skipped.
    ''' </summary>
    Sub AddNewUser(ByVal locUser As String, ByVal locAccess As String)
        On Error GoTo L0
        Dim locSQL As String
        locSQL = "INSERT INTO [user](USERNAME,ACCESS) VALUES ('" & SqlText(locUser) & "','" & SqlText(locAccess) & "')"
        TransactionExecute(PBPDataConn, locSQL)
        Exit Sub
L0:
        If ShowErrors Then
            MsgBox(Err.Description)
        Else
            Resume Next
        End If
    End Sub

    Function UserExists(ByVal locUser As String) As Boolean

        On Error Resume Next

        'this function should check for the existence of the entered userID
        'if it exists then return true, if not return false
        Dim rs As DataSet = Nothing
        Dim locSQL As String
        locSQL = "SELECT * FROM [user] WHERE USERNAME = '" & SqlText(locUser) & "'"
        rs = OpenRecordset(locSQL, PBPDataConn, Nothing)
        ' True only when the query returned a data set whose BASE table has at least one row for
        ' the exact username.
        If rs IsNot Nothing AndAlso rs.Tables("BASE").Rows.Count > 0 Then
            'found existing user
            UserExists = True
        Else
            'did not find existing user
            UserExists = False
        End If

        rs.Dispose()
        Exit Function

    End Function

    ''' <summary>
    ''' When the name changes, renames the super user in three places. CurrentUser is then set to
    ''' the new name in every case. Because of On Error Resume Next, a failed update does not stop
    ''' the later ones.
    ''' </summary>
    Sub UpdateSuperUser(ByVal oldSuperUser As String, ByVal newSuperUser As String)

        On Error Resume Next
        If oldSuperUser <> newSuperUser Then
            Dim ssql As String

            'In user table, change name of superuser to new name
            ssql = "UPDATE [user] SET username = '" + SqlText(newSuperUser) + "' WHERE Username = '" + SqlText(oldSuperUser) + "'"
            TransactionExecute(PBPDataConn, ssql)

            'In the plans database, set the superuser's name to the new name
            ssql = "UPDATE [user] SET username = '" + SqlText(newSuperUser) + "' WHERE access = 'S'"
            ' This update runs against PBPPlansConn and matches on access 'S' rather than the old
            ' name, so every S-access row there takes the new name.
            TransactionExecute(PBPPlansConn, ssql)


            'In the PBP table, change all assignments to old username to the new superuser username
            ssql = "UPDATE PBP SET abstraid = '" + SqlText(newSuperUser) + "' WHERE abstraid = '" + SqlText(oldSuperUser) + "'"
            ' Plans owned by the old name move to the new name, so the assignments carry over.
            TransactionExecute(PBPDataConn, ssql)

        End If

        CurrentUser = newSuperUser

    End Sub

    ''' <summary>
    ''' Deletes a user only when no plan is open under their name and they are not logged in,
    ''' checked in that order. Returns True only after the DELETE runs; otherwise it returns False
    ''' and locMsg explains. Plans that are merely assigned to the user, and not open, keep their
    ''' abstraid value.
    ''' </summary>
    Function DeleteUser(ByVal SelectedUser As String, ByRef locMsg As String) As Boolean

        On Error GoTo PROC_ERR

        'check if the user has any open plans - if so then do not delete
        Dim locSQL As String, rs As DataSet
        locSQL = "SELECT * FROM pbp WHERE abstraid = '" + SqlText(SelectedUser) + "' and isinuse = '*'"
        rs = OpenRecordset(locSQL, PBPDataConn, Nothing)

        If rs.Tables("BASE").Rows.Count > 0 Then
            ' Show user that cannot delete user
            ' Has plans open
            locMsg = "This user has a plan opened for data entry and may not be deleted."
            rs.Dispose()
        Else
            rs.Dispose()

            'need to delete from user table - if it is still in "IsInUse" mode then can't delete it

            locSQL = "SELECT * FROM [user] WHERE username = '" + SqlText(SelectedUser) + "' and isinuse = '*'"
            rs = OpenRecordset(locSQL, PBPDataConn, Nothing)

            If rs.Tables("BASE").Rows.Count > 0 Then
                ' Show user that cannot delete user
                ' User is logged in
                locMsg = "This user is currently logged in and may not be deleted."
                rs.Dispose()

            Else
                'delete this user

                rs.Dispose()
                locSQL = "DELETE FROM [user] WHERE username = '" & SqlText(SelectedUser) & "'"
                TransactionExecute(PBPDataConn, locSQL)

                DeleteUser = True
            End If

        End If

        Exit Function

PROC_ERR:

        If ShowErrors Then
            locMsg = "An error occurred in DeleteUser:  " + Err.Description
        Else
            Resume Next
        End If
        rs.Dispose()

    End Function
    ''' <summary>
    ''' Clears the logged-in flag on the user's [user] row and the in-use flag on every plan they
    ''' own, returning True once both updates have run.
    ''' </summary>
    Function ResetLogInStatus(ByVal locUser As String) As Boolean

        On Error GoTo L0

        'update the user table and resets the isinuse to null
        Dim locSQL As String

        locSQL = "UPDATE [user] SET isinuse = NULL WHERE username='" & SqlText(locUser) & "'"
        TransactionExecute(PBPDataConn, locSQL)

        locSQL = "update pbp set isinuse = null where isinuse is not null and abstraid = '" & SqlText(locUser) & "'"
        TransactionExecute(PBPDataConn, locSQL)

        ResetLogInStatus = True
        Exit Function
L0:
        If ShowErrors Then
            MsgBox(Err.Description)
        Else
            Resume Next
        End If


    End Function
    ''' <summary>
    ''' Returns every username in [user], sorted by name.
    ''' </summary>
    Function GetPBPUsers() As DataSet

        Dim rs As DataSet
        Dim ssql As String

        ssql = "SELECT " & _
                "username " & _
                "FROM [user] " & _
            "ORDER BY " & _
                "username"
        rs = OpenRecordset(ssql, PBPDataConn, Nothing)
        Return rs

    End Function

    ''' <summary>
    ''' Admits a user whom UserLoggedIn reports as not logged in, marking them logged in through
    ''' SetLogIn. An already logged-in user is refused unless their access is "S", in which case the
    ''' super user may choose to continue; the flag stays set either way.
    ''' </summary>
    Function ValidateUserLogin(ByVal locUserName As String, ByRef locUserAccessLevel As String, ByRef locErrMsg As String) As Boolean


        ' A name with no [user] row also counts as not logged in, so it reaches SetLogIn, whose
        ' UPDATE then matches no row.
        If Not UserLoggedIn(locUserName, locUserAccessLevel) Then
            SetLogIn(locUserName, True)
            locErrMsg = Nothing
            ValidateUserLogin = True
        Else
            If locUserAccessLevel <> "S" Then
                locErrMsg = "User already logged in"
                ValidateUserLogin = False
            Else
                If MsgBoxYN("Super User is already logged in (this can occur if software is abnormally terminated).  Do you want to continue?.") = vbNo Then
                    locErrMsg = Nothing
                    ValidateUserLogin = False
                Else
                    locErrMsg = Nothing
                    ValidateUserLogin = True
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns True only when the user's row has isinuse exactly "*". AccessLevel is filled from
    ''' ACCESS whenever the row exists and is left untouched when it does not. A blank or whitespace
    ''' name returns False before any query runs.
    ''' </summary>
    Private Function UserLoggedIn(ByVal CheckUser As String, ByRef AccessLevel As String) As Boolean

        '--------------------------------------------------------
        '   Procedure Name: UserLoggedIn
        '   Purpose: Tests whether CheckUser is currently logged
        '       in.
        '   Inputs:
        '   Outputs: Boolean
        '--------------------------------------------------------

        On Error GoTo PROC_ERR

        Dim rs As DataSet = Nothing

        If Trim(CheckUser & "") = Nothing Then Return False

        rs = OpenRecordset("SELECT * FROM [user] WHERE username = '" + SqlText(CheckUser) + "'", PBPDataConn, Nothing)

        If rs.Tables("BASE").Rows.Count > 0 Then
            If rs.Tables("BASE").Rows(0)("isinuse") & "" = "*" Then
                UserLoggedIn = True
                AccessLevel = Trim(rs.Tables("BASE").Rows(0)("ACCESS") & Nothing)
            Else
                UserLoggedIn = False
                AccessLevel = Trim(rs.Tables("BASE").Rows(0)("ACCESS") & Nothing)
            End If
        Else
            UserLoggedIn = False
        End If

        rs.Dispose()

        Exit Function

PROC_ERR:

        If ShowErrors Then
            MsgBox("An error occurred in UserLoggedIn.  Please see your System Administrator." + vbCrLf + vbCrLf + "Error is:  " + Err.Description)
        Else
            Resume Next
        End If

        UserLoggedIn = False
        rs.Dispose()

    End Function

    ''' <summary>
    ''' Writes "*" or NULL to isinuse for the trimmed name through TransactionExecuteNoMessage and
    ''' returns True. With ShowErrors on, an error shows a message and returns False.
    ''' </summary>
    Function SetLogIn(ByVal CheckUser As String, ByVal LoggedIn As Boolean) As Boolean


        '--------------------------------------------------------
        '   Procedure Name: SetLogIn
        '   Purpose: Sets or clears the logged-in flag of
        '       CheckUser.
        '   Inputs:
        '   Outputs: Boolean
        '--------------------------------------------------------

        On Error GoTo PROC_ERR

        Dim ssql As String
        Dim cUser As String

        ' Trimming means leading or trailing spaces in CheckUser do not stop a match against a
        ' stored name without them.
        cUser = Trim(CheckUser)
        If LoggedIn Then
            ssql = "UPDATE [user] SET isinuse  = '*' WHERE username = '" + SqlText(cUser) + "'"

        Else
            ssql = "UPDATE [user] SET isinuse  = NULL WHERE username = '" + SqlText(cUser) + "'"
        End If

        TransactionExecuteNoMessage(PBPDataConn, ssql)

        Return True

PROC_ERR:

        If ShowErrors Then
            MsgBox("An error occurred in SetLogIn.  Please see your System Administrator." + vbCrLf + vbCrLf + "Error is:  " + Err.Description)
        Else
            Resume Next
        End If

        Return False

    End Function


End Module
