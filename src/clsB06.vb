''' <summary>
''' Builds the B6 category in one of two shapes, chosen by the optional MMP flag, which defaults to
''' False. Without the flag, the category is one non-NMC sub-category tagged B6 that reads the plain
''' B6 range and notes fields. With the flag, it switches to the MM field set: a Base1EHC field,
''' four _ehcFields, the MM notes field, and four NMC sub-categories. Those sub-categories are
''' identified by titles from basCategoryLookup.Title rather than by catEnum, and each gets an
''' ehcOrder.
''' </summary>
Public Class clsB06
    Inherits clsBaseCategory
    Sub New(Optional MMP As Boolean = False)
        ' NotesField must be set before any SubCat copies it, since each sub-category's notesField
        ' takes the value NotesField holds at that moment.
        If MMP = False Then
            NotesField = basAllVars.v.PBP_B6_NOTES
            Dim SubCat As clsBaseCategory.SubCat
            SubCat = New clsBaseCategory.SubCat
            SubCat.catEnum = basCategoryLookup.c.B6
            SubCat.isNMC = False
            SubCat.coinsMin = basAllVars.v.PBP_B6_COINS_PCT_MC_MIN
            SubCat.coinsMax = basAllVars.v.PBP_B6_COINS_PCT_MC_MAX
            SubCat.copayMin = basAllVars.v.PBP_B6_COPAY_MC_AMT_MIN
            SubCat.copayMax = basAllVars.v.PBP_B6_COPAY_MC_AMT_MAX
            SubCat.notesField = NotesField
            subCats.Add(SubCat)
        Else
            Base1EHC = basAllVars.v.PBP_B6_MM_SERVICES
            ' Four fields are listed here, against two in the other categories that set
            ' _ehcFields; the extra two are a limit field and a waiver field.
            _ehcFields = {basAllVars.v.PBP_B6_MM_LIMIT_SERVICES, basAllVars.v.PBP_B6_MM_COINS_SERVICES, basAllVars.v.PBP_B6_MM_COPAY_SERVICES, basAllVars.v.PBP_B6_MMP_WAIVER_SRVC}
            NotesField = basAllVars.v.PBP_B6_MM_NOTES

            '## Additional Contracted Benefits
            Dim SubCat As clsBaseCategory.SubCat
            ' The MM sub-categories set SubCatTitle instead of catEnum, so their labels come from
            ' the titles looked up for B6_1 through B6_4.
            SubCat = New clsBaseCategory.SubCat
            SubCat.ehcOrder = 1
            SubCat.SubCatTitle = basCategoryLookup.Title(basCategoryLookup.c.B6_1)
            SubCat.isNMC = True
            SubCat.coinsMin = basAllVars.v.PBP_B6_MM_COINS_ADDL_MIN
            SubCat.coinsMax = basAllVars.v.PBP_B6_MM_COINS_ADDL_MAX
            SubCat.copayMin = basAllVars.v.PBP_B6_MM_COPAY_ADDL_MIN
            SubCat.copayMax = basAllVars.v.PBP_B6_MM_COPAY_ADDL_MAX
            SubCat.notesField = NotesField
            subCats.Add(SubCat)

            '## PCS
            SubCat = New clsBaseCategory.SubCat
            SubCat.ehcOrder = 2
            SubCat.SubCatTitle = basCategoryLookup.Title(basCategoryLookup.c.B6_2)
            SubCat.isNMC = True
            SubCat.coinsMin = basAllVars.v.PBP_B6_MM_COINS_PCS_MIN
            SubCat.coinsMax = basAllVars.v.PBP_B6_MM_COINS_PCS_MAX
            SubCat.copayMin = basAllVars.v.PBP_B6_MM_COPAY_PCS_MIN
            SubCat.copayMax = basAllVars.v.PBP_B6_MM_COPAY_PCS_MAX
            SubCat.notesField = NotesField
            subCats.Add(SubCat)

            '## Other Medical Services - 1
            SubCat = New clsBaseCategory.SubCat
            SubCat.ehcOrder = 3
            SubCat.SubCatTitle = basCategoryLookup.Title(basCategoryLookup.c.B6_3)
            SubCat.isNMC = True
            SubCat.coinsMin = basAllVars.v.PBP_B6_MM_COINS_OTHER1_MIN
            SubCat.coinsMax = basAllVars.v.PBP_B6_MM_COINS_OTHER1_MAX
            SubCat.copayMin = basAllVars.v.PBP_B6_MM_COPAY_OTHER1_MIN
            SubCat.copayMax = basAllVars.v.PBP_B6_MM_COPAY_OTHER1_MAX
            SubCat.notesField = NotesField
            subCats.Add(SubCat)

            '## Other Medical Services - 2
            SubCat = New clsBaseCategory.SubCat
            ' Numbering runs 1, 2, 3 and then 0 for the final sub-category, while the Add calls
            ' keep the list in the same order as the titles B6_1 to B6_4.
            SubCat.ehcOrder = 0
            SubCat.SubCatTitle = basCategoryLookup.Title(basCategoryLookup.c.B6_4)
            SubCat.isNMC = True
            SubCat.coinsMin = basAllVars.v.PBP_B6_MM_COINS_OTHER2_MIN
            SubCat.coinsMax = basAllVars.v.PBP_B6_MM_COINS_OTHER2_MAX
            SubCat.copayMin = basAllVars.v.PBP_B6_MM_COPAY_OTHER2_MIN
            SubCat.copayMax = basAllVars.v.PBP_B6_MM_COPAY_OTHER2_MAX
            SubCat.notesField = NotesField
            subCats.Add(SubCat)

        End If
    End Sub
End Class
