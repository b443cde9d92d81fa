''' <summary>
''' Builds the B4c category from three NMC sub-categories, B4c1 to B4c3, each with its own
''' coinsurance and copay range fields and the shared notes field. The category also names a
''' Base1EHC field and two _ehcFields, and each sub-category is given an ehcOrder.
''' </summary>
Public Class clsB4c
    Inherits clsBaseCategory
    Sub New()
        Base1EHC = basAllVars.v.PBP_B4C_BENDESC_EHC
        _ehcFields = {basAllVars.v.PBP_B4C_COINS_EHC, basAllVars.v.PBP_B4C_COPAY_EHC}
        NotesField = basAllVars.v.PBP_B4C_NOTES
        '## WEC
        Dim SubCat As clsBaseCategory.SubCat
        ' A fresh SubCat is made for each block, so later assignments never change a row already
        ' added; the Add order sets the list order to B4c1, B4c2, B4c3.
        SubCat = New clsBaseCategory.SubCat
        SubCat.ehcOrder = 1
        SubCat.catEnum = basCategoryLookup.c.B4c1
        SubCat.isNMC = True
        SubCat.coinsMin = basAllVars.v.PBP_B4C_COINS_PCT_WEC_MIN
        SubCat.coinsMax = basAllVars.v.PBP_B4C_COINS_PCT_WEC_MAX
        SubCat.copayMin = basAllVars.v.PBP_B4C_COPAY_AMT_WEC_MIN
        SubCat.copayMax = basAllVars.v.PBP_B4C_COPAY_AMT_WEC_MAX
        SubCat.notesField = NotesField
        subCats.Add(SubCat)
        '## WUC
        SubCat = New clsBaseCategory.SubCat
        SubCat.ehcOrder = 2
        SubCat.catEnum = basCategoryLookup.c.B4c2
        SubCat.isNMC = True
        SubCat.coinsMin = basAllVars.v.PBP_B4C_COINS_PCT_WUC_MIN
        SubCat.coinsMax = basAllVars.v.PBP_B4C_COINS_PCT_WUC_MAX
        SubCat.copayMin = basAllVars.v.PBP_B4C_COPAY_AMT_WUC_MIN
        SubCat.copayMax = basAllVars.v.PBP_B4C_COPAY_AMT_WUC_MAX
        SubCat.notesField = NotesField
        subCats.Add(SubCat)
        '## WET
        SubCat = New clsBaseCategory.SubCat
        ' The last row gets ehcOrder 0 instead of 3, following the 1, 2, then 0 numbering used by
        ' the other categories that set EHC fields.
        SubCat.ehcOrder = 0
        SubCat.catEnum = basCategoryLookup.c.B4c3
        SubCat.isNMC = True
        SubCat.coinsMin = basAllVars.v.PBP_B4C_COINS_PCT_WET_MIN
        SubCat.coinsMax = basAllVars.v.PBP_B4C_COINS_PCT_WET_MAX
        SubCat.copayMin = basAllVars.v.PBP_B4C_COPAY_AMT_WET_MIN
        SubCat.copayMax = basAllVars.v.PBP_B4C_COPAY_AMT_WET_MAX
        SubCat.notesField = NotesField
        subCats.Add(SubCat)
    End Sub

End Class
