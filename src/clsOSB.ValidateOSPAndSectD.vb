' Checks and reconciles a plan's optional supplemental packages (rows of pbpd_opt) against the
' Section B optional-benefit flags, and resets worksheet fields when the plan's benefit coverage
' changes. Validate_OSP_data only reads: it compares the categories listed in each package's
' PBP_D_OPT_SECB_CATS with the flags filled by Load_SectB_OSB_Flags and reports mismatches through
' Fill_Warn_Array. Validate_OSB_SectD_data_new writes: it drops categories whose Section D fields
' no longer qualify, deletes emptied packages and related step-up and out-of-network rows,
' refreshes the OSB collection, reloads the flags and may set status_d to 2.
' Validate_wkb_wkd_PARTAB_data compares the old and new PBP_A_BEN_COV, then clears fields, marks
' statuses incomplete or fills standard-bid data. The first two methods use 1-based arrays and
' collections of 57 category slots, and every public method shows runtime errors in a message box
' instead of raising them.
Partial Public Class clsOSB

    ''' <summary>
    ''' Returns False when a Section B flag has no package selecting its category.
    ''' Category-selection warnings are sent to ErrorCollection but leave the result True.
    ''' </summary>
    Public Function Validate_OSP_data(ByVal locqid As String, ByVal dataconn As String, ByVal locvars As Collection, ByVal errormsgtype As String, ByRef ErrorCollection As Collection) As Boolean

        ' Element 0 of each 57-slot array is never used; slot n holds category n.
        Dim locwarn_osb_section(57) As String
        Dim i As Integer
        Dim locds As DataSet = Nothing
        Dim loccatflag(57) As Boolean
        Dim locubound As Integer
        Dim loc_flag As Boolean
        Dim locarray() As String
        Dim loccnt As Integer
        Dim loc_opt_cat As Integer = 0
        Dim loccatnames(57) As String 'Names of OSB cat
        Dim loccatname As String
        Dim Sect_B_OSB_Flags As Collection

        On Error GoTo PROC_ERR
        Sect_B_OSB_Flags = New Collection

        For i = 1 To 57
            locwarn_osb_section(i) = Nothing
        Next

        Load_SectB_OSB_Flags(Sect_B_OSB_Flags)

        ' Packages are read in identifier order, so warnings come out package by package.
        locds = OpenRecordset("select * from pbpd_opt where qid='" & Replace(Trim(locqid), "'", "''") & "' order by pbp_d_opt_identifier", dataconn, Nothing)
        Load_OSP_Cat_Names(loccatnames)

        For loccnt = 1 To 57
            loccatflag(loccnt) = False
        Next

        Validate_OSP_data = True   'is OSP data in compliance

        loc_flag = False
        On Error Resume Next
        ' If the query failed or has no BASE table, the count stays 0 and the data is treated as
        ' having no packages.
        locubound = locds.Tables("BASE").Rows.Count
        On Error GoTo PROC_ERR

        ' With no packages, the method returns True at once unless at least one Section B flag is
        ' set.
        If locubound <= 0 Then        'skip this part if no rows
            For i = 1 To 57
                If Sect_B_OSB_Flags(i).Value = True Then
                    loc_flag = True
                    Exit For
                End If
            Next i
            If loc_flag = False Then
                Validate_OSP_data = True
                Exit Function
            End If
        Else
            For rowcnt As Integer = 0 To locds.Tables("BASE").Rows.Count - 1
                With locds.Tables("BASE").Rows(rowcnt)
                    ' Appending Nothing turns a DBNull cell into an empty string, so null and
                    ' empty lists are both skipped.
                    If .Item("PBP_D_OPT_SECB_CATS") & Nothing <> Nothing Then 'get SECB_CATS
                        ' Example: "1;5;" splits into {"1","5"}; RemoveEmptyEntries drops the
                        ' trailing empty piece.
                        locarray = (.Item("PBP_D_OPT_SECB_CATS") & Nothing).ToString.Split(";".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                        For i = 0 To UBound(locarray, 1)
                            loc_opt_cat = GetPicklistValue(locarray(i))
                            ' Marks the category as covered by some package; the required-category
                            ' loop below reads this.
                            loccatflag(loc_opt_cat) = True
                            loccatname = loccatnames(loc_opt_cat)

                            ' A category selected in a package but not flagged in Section B gives
                            ' a warning; categories 1 to 56 are worded as Section B and the rest
                            ' as Section C.
                            If Sect_B_OSB_Flags(loc_opt_cat).value = False Then 'if there is no OSB flag selected for question
                                If ((loc_opt_cat >= 1) And (loc_opt_cat <= 56)) Then
                                    Fill_Warn_Array(locvars, "PBP_D_OPT_SECB_CATS", " Section B" & Mid(Trim(loccatnames(loc_opt_cat)), InStr(loccatnames(loc_opt_cat), "#") + 1, InStr(loccatnames(loc_opt_cat), " ") - 1) & " does not include an Optional benefit, so the " & Trim(loccatnames(loc_opt_cat)) & " category should not be selected in Optional Supplemental Package #" & Val(.Item("PBP_D_OPT_IDENTIFIER")) & ".", errormsgtype, ErrorCollection, Nothing)
                                Else
                                    Fill_Warn_Array(locvars, "PBP_D_OPT_SECB_CATS", " Section C - " & Mid(Trim(loccatnames(loc_opt_cat)), InStr(loccatnames(loc_opt_cat), "#") + 1, InStr(loccatnames(loc_opt_cat), " ") - 1) & " does not include an Optional benefit, so the " & Trim(loccatnames(loc_opt_cat)) & " category should not be selected in Optional Supplemental Package #" & Val(.Item("PBP_D_OPT_IDENTIFIER")) & ".", errormsgtype, ErrorCollection, Nothing)
                                End If
                            End If
                        Next i
                    End If
                End With
            Next
        End If

        Dim locest_warning As String = "At least one optional supplemental benefit service for "

        'Determine if fields are required based on OSB section B flags
        For loccnt = 1 To 57
            ' A flagged category is required when there are no packages, or when packages exist
            ' but none of them selected it.
            If (Sect_B_OSB_Flags(loccnt).Value = True And (locubound <= 0 Or (locubound > 0 And loccatflag(loccnt) = False))) Then
                locwarn_osb_section(loccnt) = Trim(locest_warning) & Space(1) & Trim(loccatnames(loccnt)) & " is required."
                Validate_OSP_data = False   'is OSP data in compliance
            End If
        Next loccnt

        ' Missing-category warnings are collected first and sent only after the whole scan, in
        ' category order.
        If Validate_OSP_data = False Then
            For loccnt = 1 To 57
                If Trim(locwarn_osb_section(loccnt)) <> Nothing Then
                    Fill_Warn_Array(locvars, "PBP_D_OPT_SECB_CATS", locwarn_osb_section(loccnt), errormsgtype, ErrorCollection, Nothing)
                End If
            Next
        End If
        Sect_B_OSB_Flags = Nothing
        Exit Function

PROC_ERR:
        MsgBox("An error has occurred in clsOSB.Validate_OSP_Data.  Please see your System Administrator." & vbCrLf & vbCrLf & "Error is:  " & Err.Description & " (" & Err.Number & ")")
        ' After an error the data is reported as compliant, so the caller goes on as if no problem
        ' was found.
        Validate_OSP_data = True

    End Function
    ''' <summary>
    ''' Compares trimmed entries 1 through errubound with CatName and stops at the first match;
    ''' entry 0 is never examined, and errubound 0 gives False.
    ''' </summary>
    Private Function FindCat(ByRef locwarn_wkb_wkd() As String, ByRef errubound As Integer, ByRef CatName As String) As Boolean

        Dim i As Integer

        'initialize
        FindCat = False

        For i = 1 To errubound
            'Associate OSB catgories with error messages in those fields
            If (Trim(locwarn_wkb_wkd(i)) = Trim(CatName)) Then
                FindCat = True
                Exit For
            End If
        Next i

    End Function

    ''' <summary>
    ''' For each package it removes Section D categories whose fields no longer qualify, then checks
    ''' that every Section B flag is still covered by some package. Warnings go through DisplayWarn
    ''' at the end.
    ''' </summary>
    Public Sub Validate_OSB_SectD_data_new(ByVal locqid As String, ByRef wkb_section As String)

        'Validate that all relevant OSB categories in Section D are built in Section B and vice versa
        Dim SectD_InputFieldInfo As New OSB_SECTD_VAL_TYPE
        Dim pbpAMOTable As String
        Dim SectD_Condition As String
        Dim SectDOON_Condition As String
        Dim PBPOONTable As String
        Dim SectD_StepUpTable As String
        Dim SectB_BenCov As String
        Dim SectD_StndOBid As String
        Dim OSBRecCnt As Integer
        Dim Updated_SectB_OSB_Flags As Collection
        Dim DisplayMessage As Boolean
        Dim wrnmsgtype As String
        Dim wrnmsgsection As String
        Dim OSB_Start_Point As Integer
        Dim OSB_End_Point As Integer
        Dim St_Point As Integer
        Dim Ed_Point As Integer
        Dim OSBRecCnt2 As Integer
        Dim loccnt As Integer
        Dim locds As DataSet = Nothing
        Dim OSB_Fields() As String
        Dim ZString As String = vbNullString
        Dim loc_oson_cat_id As String
        Dim fieldlength As Integer
        Dim SectD_other As String
        Dim locbasecategory As String
        Dim ErrMsgArray(0) As String
        Dim CatNames(57) As String
        Dim SectD_OSB As String
        Dim Loci As Integer
        Dim Looj As Integer

        On Error GoTo PROC_ERR
        locds = New DataSet

        'Redimension variables
        ReDim SectD_InputFieldInfo.AMOField(57)
        ReDim SectD_InputFieldInfo.SectDOSB(57)
        ReDim SectD_InputFieldInfo.CategoryID(57)

        Load_OPTSup_Categories("PBP_D_OPT_SECB_CATS", CatNames, SectD_InputFieldInfo.CategoryID)  'Select the optional categories
        ' ErrMsgArray starts with one slot, so the index passed on to Update_OSB_Data starts at 0.
        fieldlength = UBound(ErrMsgArray, 1)
        For loccnt = 1 To 57
            SectD_InputFieldInfo.AMOField(loccnt) = False
            SectD_InputFieldInfo.SectDOSB(loccnt) = False
        Next

        SectB_BenCov = GetBenefitCoverage()   'BenefitCoverage PBP_A_BEN_COV
        SectD_StndOBid = GetStandardBidFlag("D")  'StandardBid is PBP_D_STD_BID

        'Variables to capture new OSB flags
        Updated_SectB_OSB_Flags = New Collection
        For loccnt = 1 To 57    'Loop thru PBP_D_OPT_SECB answers
            Dim SectB_Opt_to_SectDS = New clsValidate
            ' Entries are added in order and keyed by their index, so position n in this
            ' collection matches category n.
            SectB_Opt_to_SectDS.fieldname = loccnt
            SectB_Opt_to_SectDS.Value = Nothing
            Updated_SectB_OSB_Flags.Add(SectB_Opt_to_SectDS, SectB_Opt_to_SectDS.fieldname)
            SectB_Opt_to_SectDS = Nothing
            Updated_SectB_OSB_Flags(loccnt).Value = False  'Initialize all flags to 'false'
        Next loccnt

        OSBRecCnt2 = 0   'No warnings 
        ' Reads only the category lists and identifiers of the plan's packages, escaping quotes in
        ' the qid.
        locds = OpenRecordset("SELECT PBP_D_OPT_SECB_CATS,PBP_D_OPT_IDENTIFIER,PBP_D_OPT_OTHER_BENEFITS " & _
                            "FROM pbpd_opt WHERE qid = '" & Replace(Trim(locqid), "'", "''") & "'", de_public.public_de_dataconn, Nothing)
        pbpAMOTable = "pbpd_opt"
        SectD_Condition = " WHERE qid = '" & Replace(Trim(locqid), "'", "''") & "'"  'PBP_D_OPT_SECB_CATS 
        PBPOONTable = "pbpd_oon"
        SectDOON_Condition = ""
        SectD_StepUpTable = ""
        If locds.Tables("BASE").Rows.Count > 0 Then
            For OSBRecCnt = 0 To locds.Tables("BASE").Rows.Count - 1
                With locds.Tables("BASE").Rows(OSBRecCnt)
                    ' The leading semicolon lets the first entry match the ";id;" pattern used by
                    ' every InStr check below.
                    SectD_OSB = ";" & .Item("PBP_D_OPT_SECB_CATS") & Nothing
                    SectD_other = ";" & .Item("PBP_D_OPT_OTHER_BENEFITS") & Nothing
                    ' The start and end category slots to check come from the worksheet section
                    ' passed in.
                    GetBeginEndPositions(wkb_section, St_Point, Ed_Point, ZString)
                    OSB_Start_Point = St_Point
                    OSB_End_Point = Ed_Point

                    'Loop thru Section D
                    For Loci = OSB_Start_Point To OSB_End_Point
                        'Determine which fields need to be bypassed if blank
                        GetOSBFields(SectD_InputFieldInfo.CategoryID(Loci), OSB_Fields, SectB_BenCov)

                        If OSB_Fields Is Nothing Then
                            'Don't check any fields if this is not a benefit category field
                        Else
                            For Looj = LBound(OSB_Fields) To UBound(OSB_Fields)
                                'Obtain values of all optional variables based on DB screen
                                On Error Resume Next
                                ' "z" marks "no value": if the collection lookup fails under
                                ' Resume Next, the assignment is skipped and "z" remains.
                                loc_oson_cat_id = "z"
                                loc_oson_cat_id = If(OSB_Fields(Looj) Is Nothing, "z", OSB_Collection(OSB_Fields(Looj)).Value)
                                On Error GoTo PROC_ERR

                                If loc_oson_cat_id <> "z" Then
                                    ' A value of "3" in any of the category's fields sets
                                    ' AMOField, which keeps the category in the package.
                                    If loc_oson_cat_id = "3" Then
                                        SectD_InputFieldInfo.AMOField(Loci) = True
                                    End If
                                End If
                            Next Looj
                            'Bring back Supp Cat ID that do not have OSB flags selected   
                            If InStr(SectD_OSB, ";" & SectD_InputFieldInfo.CategoryID(Loci) & ";") > 0 Then
                                SectD_InputFieldInfo.SectDOSB(Loci) = True
                            End If
                        End If
                        ' Only a category that is listed in the package and has no field set to
                        ' "3" is removed.
                        If SectD_InputFieldInfo.AMOField(Loci) = False And SectD_InputFieldInfo.SectDOSB(Loci) = True Then
                            'Strip off leading ;
                            SectD_OSB = Mid(SectD_OSB, 2, Len(SectD_OSB))

                            Update_OSB_Data(SectD_OSB, Loci, fieldlength, CatNames, ErrMsgArray, SectD_InputFieldInfo.CategoryID(Loci))

                            'Restore ; that was stripped off
                            If SectD_OSB <> ";" Or SectD_OSB <> "" Then
                                SectD_OSB = ";" & SectD_OSB
                            End If

                            'SectB OSB and SectD OSB may have different name. SectD may be ;17a; and ;17b; and SectB always ;17;
                            If (InStr(";7b;7f;10b;16a;16b;17a;17b;18a;18b;", ";" & SectD_InputFieldInfo.CategoryID(Loci) & ";") > 0 And _
                                InStr(SectD_other, ";" & SectD_InputFieldInfo.CategoryID(Loci) & ";") = 0) Then
                                locbasecategory = Replace(SectD_InputFieldInfo.CategoryID(Loci), ";", "")
                                Dim FirstNum As String = ""
                                SectD_StepUpTable = GetStepUp_TableName(locbasecategory, FirstNum)
                                TransactionExecute(de_public.public_de_dataconn, "DELETE FROM " & SectD_StepUpTable & SectD_Condition & " AND PBP_D_OPT_IDENTIFIER='" & (.Item("PBP_D_OPT_IDENTIFIER") & Nothing) & "'")

                                ' Out-of-network rows are matched by the category ID with
                                ' semicolons removed and by the package identifier.
                                SectDOON_Condition = " and PBP_D_OPT_OON_CAT_ID = '" & Replace(SectD_InputFieldInfo.CategoryID(Loci), ";", "") & "'"
                                TransactionExecute(de_public.public_de_dataconn, "DELETE FROM " & PBPOONTable & SectD_Condition & SectDOON_Condition & " AND PBP_D_OPT_OON_IDENTIFIER='" & (.Item("PBP_D_OPT_IDENTIFIER") & Nothing) & "'")
                            End If
                        End If
                    Next Loci

                    ' A changed list is written back. When it is empty and the package has no
                    ' other benefits, the whole package row is deleted and counted instead.
                    If SectD_OSB <> ";" & .Item("PBP_D_OPT_SECB_CATS") & Nothing Then
                        If ((SectD_OSB = Nothing) Or (SectD_OSB = ";")) And (.Item("PBP_D_OPT_OTHER_BENEFITS") & Nothing = Nothing) Then
                            OSBRecCnt2 = OSBRecCnt2 + 1
                            TransactionExecute(de_public.public_de_dataconn, "DELETE FROM " & pbpAMOTable & SectD_Condition & " AND PBP_D_OPT_IDENTIFIER='" & (.Item("PBP_D_OPT_IDENTIFIER") & Nothing) & "'")
                        Else
                            'Strip off first character if it is a ';'
                            SectD_OSB = Mid(SectD_OSB, 2, Len(SectD_OSB))
                            SaveSQLToDatabase(pbpAMOTable, SectD_Condition & " AND PBP_D_OPT_IDENTIFIER='" & (.Item("PBP_D_OPT_IDENTIFIER") & Nothing) & "'", "PBP_D_OPT_SECB_CATS", SectD_OSB)
                            SectD_OSB = ";" & SectD_OSB
                        End If
                    End If

                    ' Flags build up across all packages, so a category stays flagged if any
                    ' package still lists it.
                    For loccnt = 1 To UBound(SectD_InputFieldInfo.CategoryID) Step 1
                        If InStr(SectD_OSB, ";" & SectD_InputFieldInfo.CategoryID(loccnt) & ";") > 0 Then
                            Updated_SectB_OSB_Flags(loccnt).Value = True
                        End If
                    Next
                End With
            Next
        End If
        locds.Dispose()

        ' Update_OSB_Collection runs before the Section B flags are reloaded, and those reloaded
        ' flags are compared next.
        Update_OSB_Collection(locqid)

        Dim Sect_B_OSB_Flags As New Collection
        Load_SectB_OSB_Flags(Sect_B_OSB_Flags)

        DisplayMessage = False
        'Now Validate that all of B OSB flags = True are accounted for in D (no missing categories in D)
        For Loci = 1 To 57
            ' One flagged Section B category that no package still lists is enough to show the
            ' message.
            If (Sect_B_OSB_Flags(Loci).Value = True) And (Updated_SectB_OSB_Flags(Loci).Value = False) Then
                DisplayMessage = True   'Display Orphagram 
                Exit For
            End If
        Next

        If OSBRecCnt2 > 0 Then  'Found a blank record so delete it and display message
            DisplayMessage = True
        End If

        ' Standard bids (flag "1") keep their Section D status. Otherwise, the update only applies
        ' where PBP_A_FFS_BID_D_YN is not '1'.
        If (DisplayMessage = True And SectD_StndOBid <> "1") Then
            'Change the status in PBP to show section D is incomplete and needs to be validated.
            Dim PBProw As DataRow = ScreensetRecordSets("PBP").zDataTable.rows(0)
            If ((PBProw("status_d") & Nothing <> "2") And (PBProw("status_d") & Nothing <> "1")) Then 'See if we override status if it is already 2 or 1. 1 means crosswalked.
                SaveSQLToDatabase("PBP", ScreensetRecordSets("PBP").where + " and PBP_A_FFS_BID_D_YN & '' <> '1' ", "status_d", "2")
            End If
        End If
        wrnmsgtype = "POSOPT"
        wrnmsgsection = "Section B"
        ' OSBRecCnt2 tells DisplayWarn how many blank packages were deleted.
        DisplayWarn(ErrMsgArray, OSBRecCnt2, wrnmsgtype, wrnmsgsection)

        CatNames = Nothing
        OSB_Fields = Nothing
        Exit Sub

PROC_ERR:
        MsgBox("An error occurred in clsOSB.Validate_OSB_SectD_Data_new.  Please see your System Administrator." & vbNewLine & vbNewLine & "Error is:  " + Err.Description)

    End Sub
    ''' <summary>
    ''' Works from the coverage value remembered in Original_PBP_A_BEN_COV versus the value now
    ''' saved in PBP. It only acts when the value has changed or when coverage and PARTAB are both
    ''' "1".
    ''' </summary>
    Public Sub Validate_wkb_wkd_PARTAB_data(ByVal locqid As String)

        Dim j As Integer
        Dim Original_BenCov As String = Nothing
        Dim BenCov As String = Nothing
        Dim Partab As String = Nothing
        Dim locflds() As String = {"1A", "1B", "2"}
        Dim locfld() As String
        Dim initial_select As String = Nothing
        Dim updatesql As String = Nothing
        Dim cusersrv As DataSet = Nothing
        Dim qitmupdatewhere As String = Nothing
        Dim qitmupdatesource As String = Nothing

        On Error GoTo PROC_ERR
        updatesql = "select * from PBP " & ScreensetRecordSets("PBP").where
        qitmupdatewhere = ScreensetRecordSets("PBP").where
        qitmupdatesource = "PBP"

        cusersrv = OpenRecordset(updatesql, de_public.public_de_dataconn, Nothing)
        Original_BenCov = Nothing
        BenCov = Nothing
        ' locfld uses slots 1 to 3; an upper bound of 0 means no status needs to change.
        ReDim locfld(0)
        initial_select = Nothing

        ' Rows(0) expects the PBP query to return a row; with none, the handler below shows the
        ' error.
        BenCov = Trim(cusersrv.Tables("BASE").Rows(0)("pbp_a_ben_cov") & Nothing)
        Original_BenCov = Trim(PublicDeclares.de_public.Original_PBP_A_BEN_COV & "")
        Partab = Trim(cusersrv.Tables("BASE").Rows(0)("PBP_A_FFS_BID_B_YN") & Nothing)

        ' Coverage that moved away from "2" marks the base (1A, 1B) and inpatient (2) statuses for
        ' the incomplete update, which runs only when PARTAB is "2".
        If Original_BenCov = "2" And Original_BenCov <> BenCov Then
            ReDim locfld(3)
            locfld(1) = "1A"    'base status
            locfld(2) = "1B"    'base status
            locfld(3) = "2"     'inupatient status
        ElseIf Original_BenCov = "1" And Original_BenCov <> BenCov Then
            ' Coverage that moved away from "1" builds a list such as ";1A;2;" of fields
            ' DoClearFields accepts. The list is at least ";", so Clear_wkb_PARTAB_Fields is
            ' called even when no field qualifies.
            For j = LBound(locflds) To UBound(locflds)
                'add temp to indicate we need to update fields
                If initial_select = Nothing Then
                    initial_select = ";"
                End If
                If DoClearFields(cusersrv, locflds(j), "B_PARTAB") Then
                    initial_select = initial_select & locflds(j) & ";"
                End If
            Next
        End If

        If UBound(locfld) > 0 Then       'update wkb status to 2 where PBP_A_BEN_COV <> PBP_C_BEN_COV and PBP_A_BEN_COV = 2
            If Partab = "2" Then
                Update_wkb_Status_To_Incomplete(qitmupdatesource, qitmupdatewhere, cusersrv, locfld)
            End If
        End If

        If Len(initial_select) > 0 Then
            Clear_wkb_PARTAB_Fields(locqid, initial_select)
        End If

        ' With coverage and PARTAB both "1", the B1 and B2 standard-bid data is filled from the
        ' plan type and network flag, and both statuses are set to "3".
        If BenCov = "1" And Partab = "1" Then
            StandaardBid_Populate(locqid, Trim(cusersrv.Tables("BASE").Rows(0)("pbp_a_plan_type") & Nothing), "B1", Trim(cusersrv.Tables("BASE").Rows(0)("pbp_A_network_flag") & Nothing))
            StandaardBid_Populate(locqid, Trim(cusersrv.Tables("BASE").Rows(0)("pbp_a_plan_type") & Nothing), "B2", Trim(cusersrv.Tables("BASE").Rows(0)("pbp_A_network_flag") & Nothing))
            SaveSQLToDatabase(qitmupdatesource, qitmupdatewhere, "status_b1", "3")
            SaveSQLToDatabase(qitmupdatesource, qitmupdatewhere, "status_b2", "3")
        End If

        cusersrv.Dispose()
        Exit Sub
PROC_ERR:
        MsgBox("An error occurred in clsOSB.validate_wkb_wkd_PARTAB_data.  Please see your System Administrator." & vbNewLine & vbNewLine & "Error is:  " + Err.Description)
        Exit Sub
    End Sub
End Class
