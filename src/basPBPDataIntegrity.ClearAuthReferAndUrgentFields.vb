Partial Module basPBPDataIntegrity

    ''' <summary>
    ''' Plans without a provider network, PFFS (PFFS_PLAN_TYPES) and MSA (07, 41), require neither
    ''' authorization nor referral, so those answers of worksheet WKSHTB plus b_section ("1".."20")
    ''' only apply to the other plan types. A plan type change that loses them nulls the section's
    ''' AUTH/REFER/REF answers on locQID; a change that gains them leaves them to be entered. Either
    ''' way the section is reopened: status "2" unless it is null or "1".
    ''' </summary>
    Public Sub Clear_WKB_Auth_Refer_Fields(ByVal locQID As String, ByVal oldPlanType As String, ByVal newPlanType As String, ByVal b_section As String)
        Dim mds As DataSet
        Dim m As Integer
        Dim fname As String
        Dim oldApplies As Boolean = InStr(PFFS_PLAN_TYPES & "07;41;", ";" & oldPlanType & ";") = 0
        Dim newApplies As Boolean = InStr(PFFS_PLAN_TYPES & "07;41;", ";" & newPlanType & ";") = 0

        If oldApplies = newApplies Then Exit Sub
        locQID = Replace(locQID, "'", "''")

        If oldApplies Then
            mds = Transaction.OpenRecordset("select distinct m.pcfile, m.fieldname from master m, views v, screenlevel_xwalktest s where m.fieldname=v.fieldname and v.screenname=s.screenname and s.screensetname='WKSHTB" & Replace(b_section, "'", "''") & "' order by m.pcfile", PBPDictConn, Nothing)
            For m = 0 To mds.Tables("BASE").Rows.Count - 1
                fname = mds.Tables("BASE").Rows(m).Item("fieldname") & ""
                If (InStr(fname, "_AUTH") > 0 Or InStr(fname, "_REFER") > 0 Or InStr(fname & "_", "_REF_") > 0) And InStr(fname, "_LBL") = 0 Then
                    Transaction.TransactionExecute(If(InStr(mds.Tables("BASE").Rows(m).Item("pcfile") & "", "VBID") > 0, VBIDDataConn, PBPDataConn), "UPDATE " & mds.Tables("BASE").Rows(m).Item("pcfile") & " SET " & fname & "=null where qid='" & locQID & "'")
                End If
            Next
            mds.Dispose()
        End If
        Transaction.SaveSQLToDBRaw(PBPDataConn, "pbp", " qid = '" & locQID & "' and status_b" & b_section & " is not null and status_b" & b_section & " <> '1' ", "status_b" & b_section, "2")
    End Sub

    ''' <summary>
    ''' Section B4 only. The emergency and urgent visit questions (PBP_B4A_MAX_VISIT,
    ''' PBP_B4B_MAX_VISIT) apply to every plan type but the cost plans 18 and 19, as ValidateB4
    ''' requires them. Urgently needed services are those received outside the network, so the
    ''' urgent one also needs a network: it does not apply with network flag "2" (no network).
    ''' A change that loses a question nulls it on locQID; losing or gaining one reopens B4.
    ''' </summary>
    Public Sub Clear_WKB4_Urgent_Fields(ByVal locQID As String, ByVal oldPlanType As String, ByVal newPlanType As String, ByVal b_section As String, ByVal oldnetworkflag As String, ByVal newnetworkflag As String)
        If b_section <> "4" Then Exit Sub
        Dim oldEmerg As Boolean = Not isCostPlan(oldPlanType)
        Dim newEmerg As Boolean = Not isCostPlan(newPlanType)
        Dim oldUrgent As Boolean = oldEmerg And oldnetworkflag <> "2"
        Dim newUrgent As Boolean = newEmerg And newnetworkflag <> "2"

        If oldEmerg = newEmerg And oldUrgent = newUrgent Then Exit Sub
        locQID = Replace(locQID, "'", "''")

        If oldEmerg And Not newEmerg Then
            Transaction.TransactionExecute(PBPDataConn, "UPDATE PBPB4 set PBP_B4A_MAX_VISIT=null where qid='" & locQID & "'")
        End If
        If oldUrgent And Not newUrgent Then
            Transaction.TransactionExecute(PBPDataConn, "UPDATE PBPB4 set PBP_B4B_MAX_VISIT=null where qid='" & locQID & "'")
        End If
        Transaction.SaveSQLToDBRaw(PBPDataConn, "pbp", " qid = '" & locQID & "' and status_b4 is not null and status_b4 <> '1' ", "status_b4", "2")
    End Sub

End Module
