' Builds the validation category objects for sections B13, B14c and B14e. Each constructor fills
' the base class's subCats list with the screen variables for the coinsurance and copay ranges,
' the notes and, for B14, the periodicity fields. B14c derives its sub-categories by index from a
' static code array and resolves variable names from strings through eVar. It also splits the RAT
' entry into zero, one or two sub-categories, depending on a benefit description value. The
' AdditionalChecks overrides then walk subCats and add errors through Fill_Warn_Array. B13 defines
' no override.
Imports Softrams.AccessHelper
Imports PBP2022.basAllVars
Imports PBP2022.basPBPValidate
Public Class clsB14c
    Inherits clsBaseCategory
    ''' <summary>
    ''' Slot 0 is empty so that an index equals its category number: index 1 is "HEC" (B14c1) and
    ''' index 5 is "EDM" (B14c5, which AdditionalChecks tests by ID). There are 22 codes, so UBound
    ''' is 22.
    ''' </summary>
    Private Shared a14cCatsArray() As String = New String() {vbNullString, "HEC", "NTB", "SC", "MHC", "EDM", "TM", "RAT",
            "BSD", "CS", "ISA", "PRS", "MNT", "IMR", "RP", "WIG", "WM", "AT",
            "THMG", "ADCS", "HBPC", "IHSS", "SCE"}

    ''' <summary>
    ''' A B14c sub-category that also carries its code and its plan and enrollee periodicity
    ''' variables.
    ''' </summary>
    Protected Friend Class Subcat14c
        Inherits SubCat
        Public MaxPlanPeriodicity As v
        Public MaxEnrolleePeriodicity As v
        Public addOn As String
        ''' <summary>
        ''' The index i sets the display order, the category key and the code. For example, i = 7
        ''' gives key "B14c7" and code "RAT", so the periodicity variables become
        ''' PBP_B14C_MAXPLAN_PER_RAT and PBP_B14C_MAXENR_PER_RAT.
        ''' </summary>
        Protected Friend Sub New(ByVal i As Integer)
            ehcOrder = i
            catEnum = basCategoryLookup.ToEnum("B14c" & i)
            isNMC = True
            addOn = a14cCatsArray(i)
            ' Five codes get fixed variable names. For ADCS, HBPC, IHSS and SCE these match what
            ' the Else format would build. For THMG the plan name read is the one written here.
            If String.Compare(addOn, "THMG") = 0 Then
                MaxPlanPeriodicity = eVar("PBP_B14C_MAXPLAN_PER_THMS")
                MaxEnrolleePeriodicity = eVar("PBP_B14C_MAXENR_PER_THMG")
            ElseIf String.Compare(addOn, "ADCS") = 0 Then
                MaxPlanPeriodicity = eVar("PBP_B14C_MAXPLAN_PER_ADCS")
                MaxEnrolleePeriodicity = eVar("PBP_B14C_MAXENR_PER_ADCS")
            ElseIf String.Compare(addOn, "HBPC") = 0 Then
                MaxPlanPeriodicity = eVar("PBP_B14C_MAXPLAN_PER_HBPC")
                MaxEnrolleePeriodicity = eVar("PBP_B14C_MAXENR_PER_HBPC")
            ElseIf String.Compare(addOn, "IHSS") = 0 Then
                MaxPlanPeriodicity = eVar("PBP_B14C_MAXPLAN_PER_IHSS")
                MaxEnrolleePeriodicity = eVar("PBP_B14C_MAXENR_PER_IHSS")
            ElseIf String.Compare(addOn, "SCE") = 0 Then
                MaxPlanPeriodicity = eVar("PBP_B14C_MAXPLAN_PER_SCE")
                MaxEnrolleePeriodicity = eVar("PBP_B14C_MAXENR_PER_SCE")
            Else
                MaxPlanPeriodicity = eVar(String.Format("PBP_B14C_MAXPLAN_PER_{0}", addOn))
                MaxEnrolleePeriodicity = eVar(String.Format("PBP_B14C_MAXENR_PER_{0}", addOn))
            End If
        End Sub
        ''' <summary>
        ''' The code is passed in rather than read from the field because the RAT case appends "_WP"
        ''' or "_NH" first. The generic branch puts the code in the middle of the copay names. For
        ''' example, "RAT_WP" yields PBP_B14C_COINS_PCT_MIN_RAT_WP but
        ''' PBP_B14C_COPAY_RAT_WP_MIN_AMT. The five named codes use the suffix form for all four
        ''' names.
        ''' </summary>
        Protected Friend Sub CostSharingVars(addon As String)
            If String.Compare(addon, "THMG") = 0 Then
                coinsMin = eVar("PBP_B14C_COINS_PCT_MIN_THMG")
                coinsMax = eVar("PBP_B14C_COINS_PCT_MAX_THMG")
                copayMin = eVar("PBP_B14C_COPAY_MIN_AMT_THMG")
                copayMax = eVar("PBP_B14C_COPAY_MAX_AMT_THMG")
            ElseIf String.Compare(addon, "ADCS") = 0 Then
                coinsMin = eVar("PBP_B14C_COINS_PCT_MIN_ADCS")
                coinsMax = eVar("PBP_B14C_COINS_PCT_MAX_ADCS")
                copayMin = eVar("PBP_B14C_COPAY_MIN_AMT_ADCS")
                copayMax = eVar("PBP_B14C_COPAY_MAX_AMT_ADCS")
            ElseIf String.Compare(addon, "HBPC") = 0 Then
                coinsMin = eVar("PBP_B14C_COINS_PCT_MIN_HBPC")
                coinsMax = eVar("PBP_B14C_COINS_PCT_MAX_HBPC")
                copayMin = eVar("PBP_B14C_COPAY_MIN_AMT_HBPC")
                copayMax = eVar("PBP_B14C_COPAY_MAX_AMT_HBPC")
            ElseIf String.Compare(addon, "IHSS") = 0 Then
                coinsMin = eVar("PBP_B14C_COINS_PCT_MIN_IHSS")
                coinsMax = eVar("PBP_B14C_COINS_PCT_MAX_IHSS")
                copayMin = eVar("PBP_B14C_COPAY_MIN_AMT_IHSS")
                copayMax = eVar("PBP_B14C_COPAY_MAX_AMT_IHSS")
            ElseIf String.Compare(addon, "SCE") = 0 Then
                coinsMin = eVar("PBP_B14C_COINS_PCT_MIN_SCE")
                coinsMax = eVar("PBP_B14C_COINS_PCT_MAX_SCE")
                copayMin = eVar("PBP_B14C_COPAY_MIN_AMT_SCE")
                copayMax = eVar("PBP_B14C_COPAY_MAX_AMT_SCE")
            Else
                coinsMin = eVar(String.Format("PBP_B14C_COINS_PCT_MIN_{0}", addon))
                coinsMax = eVar(String.Format("PBP_B14C_COINS_PCT_MAX_{0}", addon))
                copayMin = eVar(String.Format("PBP_B14C_COPAY_{0}_MIN_AMT", addon))
                copayMax = eVar(String.Format("PBP_B14C_COPAY_{0}_MAX_AMT", addon))
            End If
        End Sub
    End Class
    ''' <summary>
    ''' Builds the B14c sub-category list in array order, one object per code except RAT, which may
    ''' add zero, one or two.
    ''' </summary>
    Public Sub New()
        Base1EHC = New Picklist(v.PBP_B14C_BENDESC_EHC)
        ' These are the four fields kept per category in the EHC table, which CheckEHC validates
        ' in AdditionalChecks.
        _ehcFields = {v.PBP_B14C_MAXPLAN_EHC, v.PBP_B14C_MAXENR_EHC, v.PBP_B14C_COINS_EHC, v.PBP_B14C_COPAY_EHC}
        Dim asc14c As Subcat14c
        ' The loop starts at 1 so the empty slot 0 is never turned into a sub-category.
        For j As Integer = 1 To UBound(a14cCatsArray)
            asc14c = New Subcat14c(j)
            Dim addOn As String = asc14c.addOn
            Select Case addOn
                Case "RAT" 'Special handling splits this EHC into two sub-categories: Web/Phone and Nursing Hotline
                    ' The RAT description value is read as flags by position. Character 2 = "1"
                    ' adds the Web/Phone sub-category and character 1 = "1" adds the Nursing
                    ' Hotline. So "11" adds both, "01" adds only Web/Phone, "10" adds only the
                    ' hotline, and "00" or an empty value adds no RAT entry at all.
                    If Mid(GetValidateValue(v.PBP_B14C_RAT_BENDESC_EHC), 2, 1) = "1" Then
                        'Add _WP
                        addOn &= "_WP"
                        asc14c.SubCatTitle = "Remote Access Technologies: Web/Phone-based technologies"
                        asc14c.CostSharingVars(addOn)
                        asc14c.notesField = eVar(String.Format("PBP_B14C_NOTES_{0}", asc14c.addOn))
                        'insert subCat into list
                        subCats.Add(asc14c)
                        ' The Web/Phone object is already in subCats, so the hotline branch needs
                        ' a fresh instance. Otherwise its title, cost-sharing and notes settings
                        ' would overwrite the entry just added. Both instances share the same
                        ' category key and order.
                        asc14c = New Subcat14c(j)
                    End If
                    ' This resets the local code to plain "RAT", dropping "_WP", so the hotline
                    ' names are built as "RAT_NH" and not "RAT_WP_NH".
                    addOn = asc14c.addOn
                    If Mid(GetValidateValue(v.PBP_B14C_RAT_BENDESC_EHC), 1, 1) = "1" Then
                        addOn &= "_NH"
                        asc14c.SubCatTitle = "Remote Access Technologies: Nursing Hotline"
                        asc14c.CostSharingVars(addOn)
                        ' The hotline has no periodicity fields. NoVar makes the periodicity notes
                        ' check in AdditionalChecks work with that value instead of a real field.
                        asc14c.MaxPlanPeriodicity = v.NoVar
                        asc14c.MaxEnrolleePeriodicity = v.NoVar
                        ' The hotline notes field is PBP_B14C_NOTES_RAT_2, while Web/Phone uses
                        ' PBP_B14C_NOTES_RAT.
                        asc14c.notesField = eVar(String.Format("PBP_B14C_NOTES_{0}_2", asc14c.addOn))
                        subCats.Add(asc14c)
                    End If
                ' Every other code uses its plain name for the cost-sharing and notes variables.
                Case Else
                    asc14c.CostSharingVars(addOn)
                    asc14c.notesField = eVar(String.Format("PBP_B14C_NOTES_{0}", addOn))
                    subCats.Add(asc14c)
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Every path returns True; problems are reported only through errorcollection. An exception
    ''' shows a message and still returns True, keeping any errors collected before it.
    ''' </summary>
    Protected Friend Overrides Function AdditionalChecks(ByVal locvars As Collection, ByRef errorcollection As Collection, ByVal section As String) As Boolean
        Dim ehcstring As String
        Try
            'First, check E3 cost-sharing designation
            ehcstring = ";" & GetValidateValue(v.PBP_A_TIER_NMC_BENDESC_CATS)
            'code to ensure any eligible supplemental benefits in Section A were assigned a specific cost sharing tier in section E3.
            If Trim(GetValidateValue(v.PBP_B14C_BENDESC_YN)) = "2" And InStr(ehcstring, ";14c") > 0 Then
                Fill_Warn_Array(locvars, v.PBP_B14C_BENDESC_YN, "One Or more Eligible Supplemental Benefits have been indicated As having tiered cost sharing In Section A. Please enter the tiered cost sharing For these categories, Or de -select them in Section A.", "ERROR", errorcollection)
                Return True
            End If
            'Check parameters that exist for every category and are stored in the EHC table
            CheckEHC(locvars, errorcollection)

            ' A RAT code can appear here twice, once for Web/Phone and once for the hotline, and
            ' each is validated separately.
            For Each sc As Subcat14c In subCats
                ' This applies only to the EDM sub-category when the plan type is "4". It flags
                ' every EHC field whose value contains the B14c5 ID.
                If sc.addOn = "EDM" AndAlso GetValidateValue("PBP_A_SPECIAL_NEED_PLAN_TYPE") = "4" Then
                    'Error for C-SNP PLANS choosing category 14c5 - Enhanced Disease Management.
                    For Each vr As v In AllEhcs
                        If GetValidateValue(vr).Contains(basCategoryLookup.ID(basCategoryLookup.c.B14c5)) Then Fill_Warn_Array(locvars, vr, "C-SNP plans cannot offer 14c5: Enhanced Disease Management.", "ERROR", errorcollection)
                    Next
                End If
                ValidateCostSharing(locvars, errorcollection, section, sc)
                'Check maximum amount field for value if there is a note
                Dim maxamount() As String = {eVar(sc.MaxPlanPeriodicity), eVar(sc.MaxEnrolleePeriodicity)}
                For Each m As String In maxamount
                    ' Mode 1 ties the notes requirement to the periodicity field's value.
                    If eVar(m) <> 0 Then CheckItem_for_Notes(m, eVar(sc.notesField), 1, PublicDeclares.ScreensetVars(m).fielddata, PublicDeclares.ScreensetVars(m).fieldvalue,
                         errorcollection, PublicDeclares.ScreensetVars)
                Next
                'Make sure any entered comments are 1000 characters or less.
                If Trim(GetValidateValue(sc.notesField) & "") <> vbNullString And Len(Trim(GetValidateValue(sc.notesField) & "")) > 1000 Then Fill_Warn_Array(locvars, sc.notesField, String.Format("Notes cannot be more than {0} characters.", 1000), "ERROR", errorcollection)
            Next
            'RP Notes/ Max enroll/ Other period
            '"We have no periodicity value entered for Max enrollee field so we are just going to do a note check
            Call CheckItem_for_Notes(eVar(v.PBP_B14C_RP_BENDESC_EHC), eVar(v.PBP_B14C_NOTES_RP), 2, PublicDeclares.ScreensetVars(eVar(v.PBP_B14C_RP_BENDESC_EHC)).fielddata, PublicDeclares.ScreensetVars(eVar(v.PBP_B14C_RP_BENDESC_EHC)).fieldvalue,
                        errorcollection, locvars)
            ' Val turns a blank answer into 0, so only an explicit 1 with empty trimmed notes
            ' raises the error.
            If Val(Trim(GetValidateValue(v.PBP_B14C_MNT_NMCD_YN))) = 1 And Trim(GetValidateValue(v.PBP_B14C_NOTES_MNT)) = vbNullString Then Fill_Warn_Array(locvars, v.PBP_B14C_MNT_NMCD_YN, "A note Is required If Non-Medicare-covered Diseases are covered under Medical Nutrition Therapy.", "ERROR", errorcollection)

        Catch ex As Exception
            ' This is reached for any exception thrown inside the Try, after which the function
            ' returns True.
            Share.MsgBox("Error validating B14: H92cc3")
        End Try
        Return True
    End Function

End Class

''' <summary>
''' Builds five fixed B14e sub-categories, none of them NMC, with explicitly named variables.
''' </summary>
Public Class clsB14e
    Inherits clsBaseCategory
    Protected Friend Class Subcat14e
        Inherits SubCat
        ''' <summary>
        ''' This is read by AdditionalChecks to decide whether notes are required.
        ''' </summary>
        Public MaxEnrolleePeriodicty As v
    End Class
    Public Sub New()
        Dim sc As New Subcat14e()
        sc.catEnum = basCategoryLookup.c.B14e1
        sc.isNMC = False
        sc.coinsMin = v.PBP_B14E_COINS_PCT_MIN_GLAUC
        sc.coinsMax = v.PBP_B14E_COINS_PCT_MAX_GLAUC
        sc.copayMin = v.PBP_B14E_COPAY_AMT_MIN_GLAUC
        sc.copayMax = v.PBP_B14E_COPAY_AMT_MAX_GLAUC
        sc.MaxEnrolleePeriodicty = v.PBP_B14E_MAXENR_PER_GLAUC
        sc.notesField = v.PBP_B14E_NOTES_GLAUC
        subCats.Add(sc)
        sc = New Subcat14e()
        sc.catEnum = basCategoryLookup.c.B14e2
        sc.isNMC = False
        sc.coinsMin = v.PBP_B14E_COINS_PCT_MIN_DIAB
        sc.coinsMax = v.PBP_B14E_COINS_PCT_MAX_DIAB
        sc.copayMin = v.PBP_B14E_COPAY_AMT_MIN_DIAB
        sc.copayMax = v.PBP_B14E_COPAY_AMT_MAX_DIAB
        sc.MaxEnrolleePeriodicty = v.PBP_B14E_MAXENR_PER_DIAB
        sc.notesField = v.PBP_B14E_NOTES_DIAB
        subCats.Add(sc)
        sc = New Subcat14e()
        sc.catEnum = basCategoryLookup.c.B14e3
        sc.isNMC = False
        sc.coinsMin = v.PBP_B14E_COINS_PCT_MIN_BAR
        sc.coinsMax = v.PBP_B14E_COINS_PCT_MAX_BAR
        sc.copayMin = v.PBP_B14E_COPAY_AMT_MIN_BAR
        sc.copayMax = v.PBP_B14E_COPAY_AMT_MAX_BAR
        sc.MaxEnrolleePeriodicty = v.PBP_B14E_MAXENR_PER_BAR
        sc.notesField = v.PBP_B14E_NOTES_BAR
        subCats.Add(sc)
        sc = New Subcat14e()
        sc.catEnum = basCategoryLookup.c.B14e4
        sc.isNMC = False
        sc.coinsMin = v.PBP_B14E_COINS_PCT_MIN_DRE
        sc.coinsMax = v.PBP_B14E_COINS_PCT_MAX_DRE
        sc.copayMin = v.PBP_B14E_COPAY_AMT_MIN_DRE
        sc.copayMax = v.PBP_B14E_COPAY_AMT_MAX_DRE
        sc.MaxEnrolleePeriodicty = v.PBP_B14E_MAXENR_PER_DRE
        sc.notesField = v.PBP_B14E_NOTES_DRE
        subCats.Add(sc)
        sc = New Subcat14e()
        sc.catEnum = basCategoryLookup.c.B14e5
        sc.isNMC = False
        sc.coinsMin = v.PBP_B14E_COINS_PCT_MIN_EKG
        sc.coinsMax = v.PBP_B14E_COINS_PCT_MAX_EKG
        sc.copayMin = v.PBP_B14E_COPAY_AMT_MIN_EKG
        sc.copayMax = v.PBP_B14E_COPAY_AMT_MAX_EKG
        sc.MaxEnrolleePeriodicty = v.PBP_B14E_MAXENR_PER_EKG
        sc.notesField = v.PBP_B14E_NOTES_EKG
        subCats.Add(sc)
    End Sub
    ''' <summary>
    ''' The general cost-sharing checks run once for the whole section, then each sub-category is
    ''' checked for the "Other" periodicity.
    ''' </summary>
    Protected Friend Overrides Function AdditionalChecks(ByVal locvars As Collection, ByRef errorcollection As Collection, ByVal section As String) As Boolean
        Dim Notes As String

        'Validate B14e standard fields
        ValidateGeneralCostSharing(locvars, errorcollection, section)
        ' Notes are trimmed before the test, so notes of only spaces count as empty. An enrollee
        ' periodicity of "6" with empty notes flags the notes field.
        For Each sc As Subcat14e In subCats
            'Adding code to ensure notes are entered if Other is selected.
            Notes = Trim(GetValidateValue(sc.notesField))
            If Notes = vbNullString Then
                If Trim(GetValidateValue(sc.MaxEnrolleePeriodicty)) = "6" Then
                    Fill_Warn_Array(locvars, sc.notesField, "''Other, Describe'' option was selected but nothing has been entered into the Notes field.", "ERROR", errorcollection)
                End If
            End If
        Next
        Return True
    End Function
End Class
''' <summary>
''' Builds seven B13 sub-categories, a through g, all NMC. With no AdditionalChecks override, any
''' checks come from clsBaseCategory.
''' </summary>
Public Class clsB13
    Inherits clsBaseCategory
    Public Sub New()
        Dim sc As New SubCat()
        sc.catEnum = basCategoryLookup.c.B13a
        sc.isNMC = True
        sc.coinsMin = v.PBP_B13A_COINS_PCT_MIN
        sc.coinsMax = v.PBP_B13A_COINS_PCT_MAX
        sc.copayMin = v.PBP_B13A_COPAY_AMT_MIN
        sc.copayMax = v.PBP_B13A_COPAY_AMT_MAX
        sc.notesField = v.PBP_B13A_NOTES
        subCats.Add(sc)
        sc = New SubCat()
        sc.catEnum = basCategoryLookup.c.B13b
        sc.isNMC = True
        sc.coinsMin = v.PBP_B13B_COINS_PCT_MIN
        sc.coinsMax = v.PBP_B13B_COINS_PCT_MAX
        sc.copayMin = v.PBP_B13B_COPAY_AMT_MIN
        sc.copayMax = v.PBP_B13B_COPAY_AMT_MAX
        sc.notesField = v.PBP_B13B_NOTES
        subCats.Add(sc)
        sc = New SubCat()
        sc.catEnum = basCategoryLookup.c.B13c
        sc.isNMC = True
        sc.coinsMin = v.PBP_B13C_COINS_PCT_MIN
        sc.coinsMax = v.PBP_B13C_COINS_PCT_MAX
        sc.copayMin = v.PBP_B13C_COPAY_AMT_MIN
        sc.copayMax = v.PBP_B13C_COPAY_AMT_MAX
        sc.notesField = v.PBP_B13C_NOTES
        subCats.Add(sc)
        sc = New SubCat()
        sc.catEnum = basCategoryLookup.c.B13d
        sc.isNMC = True
        sc.coinsMin = v.PBP_B13D_COINS_PCT_MIN
        sc.coinsMax = v.PBP_B13D_COINS_PCT_MAX
        sc.copayMin = v.PBP_B13D_COPAY_AMT_MIN
        sc.copayMax = v.PBP_B13D_COPAY_AMT_MAX
        sc.notesField = v.PBP_B13D_NOTES
        subCats.Add(sc)
        sc = New SubCat()
        sc.catEnum = basCategoryLookup.c.B13e
        sc.isNMC = True
        sc.coinsMin = v.PBP_B13E_COINS_PCT_MIN
        sc.coinsMax = v.PBP_B13E_COINS_PCT_MAX
        sc.copayMin = v.PBP_B13E_COPAY_AMT_MIN
        sc.copayMax = v.PBP_B13E_COPAY_AMT_MAX
        sc.notesField = v.PBP_B13E_NOTES
        subCats.Add(sc)
        sc = New SubCat()
        sc.catEnum = basCategoryLookup.c.B13f
        sc.isNMC = True
        sc.coinsMin = v.PBP_B13F_COINS_PCT_MIN
        sc.coinsMax = v.PBP_B13F_COINS_PCT_MAX
        sc.copayMin = v.PBP_B13F_COPAY_AMT_MIN
        sc.copayMax = v.PBP_B13F_COPAY_AMT_MAX
        sc.notesField = v.PBP_B13F_NOTES
        subCats.Add(sc)
        sc = New SubCat()
        sc.catEnum = basCategoryLookup.c.B13g
        sc.isNMC = True
        ' B13g's variable names place MIN, MAX, PCT and AMT in a different order from the other
        ' B13 entries.
        sc.coinsMin = v.PBP_B13G_COINS_MIN_PCT
        sc.coinsMax = v.PBP_B13G_COINS_MAX_PCT
        sc.copayMin = v.PBP_B13G_COPAY_MIN_AMT
        sc.copayMax = v.PBP_B13G_COPAY_MAX_AMT
        sc.notesField = v.PBP_B13G_NOTES
        subCats.Add(sc)
    End Sub
End Class
