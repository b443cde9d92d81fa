''' <summary>
''' Builds eight B3 rows: four Medicare-covered rows for B3_1 to B3_4, then four
''' non-Medicare-covered rows for the same four values in the same order.
''' </summary>
Public Class clsB03
    Inherits clsBaseCategory
    ''' <summary>
    ''' Sets the shared fields first, because every row built below copies NotesField into its own
    ''' notesField, so moving these assignments after the rows would leave those rows without the
    ''' notes field.
    ''' </summary>
    Sub New()
        Base1EHC = basAllVars.v.PBP_B3_BENDESC_EHC
        ' Holds two fields, the coinsurance one first and then the copay one.
        _ehcFields = {basAllVars.v.PBP_B3_COINS_EHC, basAllVars.v.PBP_B3_COPAY_EHC}
        NotesField = basAllVars.v.PBP_B3_NOTES
        '## Medical Necessary Section
        Dim SubCat As clsBaseCategory.SubCat
        ' Each row begins with New, so no value set on the row before carries into this one.
        SubCat = New clsBaseCategory.SubCat
        ' ehcOrder runs 1 to 7 across both sections and the final row gets 0, so the order of the
        ' eight Add calls matters.
        SubCat.ehcOrder = 1
        SubCat.catEnum = basCategoryLookup.c.B3_1
        SubCat.isNMC = False
        ' Medicare-covered rows read the fields with the _MC_ segment, and the suffix follows the
        ' row: CRS for B3_1, ICRS for B3_2, PRS for B3_3 and SETPAD for B3_4.
        SubCat.coinsMin = basAllVars.v.PBP_B3_COINS_PCT_MC_MIN_CRS
        SubCat.coinsMax = basAllVars.v.PBP_B3_COINS_PCT_MC_MAX_CRS
        SubCat.copayMin = basAllVars.v.PBP_B3_COPAY_AMT_MC_MIN_CRS
        SubCat.copayMax = basAllVars.v.PBP_B3_COPAY_AMT_MC_MAX_CRS
        ' All eight rows point at the same notes field, so they share one notes value.
        SubCat.notesField = NotesField
        ' Rows are kept in the order they are added, so this Medicare-covered B3_1 row is the
        ' first of the eight this constructor adds.
        subCats.Add(SubCat)
        ' This row follows the same pattern as the first, swapping only ehcOrder, catEnum and the
        ' ICRS suffix.
        SubCat = New clsBaseCategory.SubCat
        SubCat.ehcOrder = 2
        SubCat.catEnum = basCategoryLookup.c.B3_2
        SubCat.isNMC = False
        SubCat.coinsMin = basAllVars.v.PBP_B3_COINS_PCT_MC_MIN_ICRS
        SubCat.coinsMax = basAllVars.v.PBP_B3_COINS_PCT_MC_MAX_ICRS
        SubCat.copayMin = basAllVars.v.PBP_B3_COPAY_AMT_MC_MIN_ICRS
        SubCat.copayMax = basAllVars.v.PBP_B3_COPAY_AMT_MC_MAX_ICRS
        SubCat.notesField = NotesField
        subCats.Add(SubCat)
        SubCat = New clsBaseCategory.SubCat
        SubCat.ehcOrder = 3
        SubCat.catEnum = basCategoryLookup.c.B3_3
        SubCat.isNMC = False
        SubCat.coinsMin = basAllVars.v.PBP_B3_COINS_PCT_MC_MIN_PRS
        SubCat.coinsMax = basAllVars.v.PBP_B3_COINS_PCT_MC_MAX_PRS
        SubCat.copayMin = basAllVars.v.PBP_B3_COPAY_AMT_MC_MIN_PRS
        SubCat.copayMax = basAllVars.v.PBP_B3_COPAY_AMT_MC_MAX_PRS
        SubCat.notesField = NotesField
        subCats.Add(SubCat)
        SubCat = New clsBaseCategory.SubCat
        SubCat.ehcOrder = 4
        SubCat.catEnum = basCategoryLookup.c.B3_4
        SubCat.isNMC = False
        SubCat.coinsMin = basAllVars.v.PBP_B3_COINS_PCT_MC_MIN_SETPAD
        SubCat.coinsMax = basAllVars.v.PBP_B3_COINS_PCT_MC_MAX_SETPAD
        SubCat.copayMin = basAllVars.v.PBP_B3_COPAY_AMT_MC_MIN_SETPAD
        SubCat.copayMax = basAllVars.v.PBP_B3_COPAY_AMT_MC_MAX_SETPAD
        SubCat.notesField = NotesField
        subCats.Add(SubCat)

        '## Non Medical Necessary Section
        SubCat = New clsBaseCategory.SubCat
        ' The non-Medicare-covered rows continue the count from 5 after the four Medicare-covered
        ' rows.
        SubCat.ehcOrder = 5
        ' catEnum repeats the value of the matching Medicare-covered row. Only isNMC and the title
        ' tell the two rows apart.
        SubCat.catEnum = basCategoryLookup.c.B3_1
        ' This reads SubCat.catEnum, so the catEnum assignment above must stay before it.
        SubCat.SubCatTitle = basCategoryLookup.NMCTitle(SubCat.catEnum)
        SubCat.isNMC = True
        ' Non-Medicare-covered rows read the same fields minus the _MC_ segment, with the same
        ' suffix for each catEnum as in the first section, so B3_1 pairs with CRS in both.
        SubCat.coinsMin = basAllVars.v.PBP_B3_COINS_PCT_MIN_CRS
        SubCat.coinsMax = basAllVars.v.PBP_B3_COINS_PCT_MAX_CRS
        SubCat.copayMin = basAllVars.v.PBP_B3_COPAY_AMT_MIN_CRS
        SubCat.copayMax = basAllVars.v.PBP_B3_COPAY_AMT_MAX_CRS
        SubCat.notesField = NotesField
        subCats.Add(SubCat)
        SubCat = New clsBaseCategory.SubCat
        SubCat.ehcOrder = 6
        ' Like the B3_1 row above, the title is looked up only after catEnum is set.
        SubCat.catEnum = basCategoryLookup.c.B3_2
        SubCat.SubCatTitle = basCategoryLookup.NMCTitle(SubCat.catEnum)
        SubCat.isNMC = True
        SubCat.coinsMin = basAllVars.v.PBP_B3_COINS_PCT_MIN_ICRS
        SubCat.coinsMax = basAllVars.v.PBP_B3_COINS_PCT_MAX_ICRS
        SubCat.copayMin = basAllVars.v.PBP_B3_COPAY_AMT_MIN_ICRS
        SubCat.copayMax = basAllVars.v.PBP_B3_COPAY_AMT_MAX_ICRS
        SubCat.notesField = NotesField
        subCats.Add(SubCat)
        SubCat = New clsBaseCategory.SubCat
        SubCat.ehcOrder = 7
        SubCat.catEnum = basCategoryLookup.c.B3_3
        SubCat.SubCatTitle = basCategoryLookup.NMCTitle(SubCat.catEnum)
        SubCat.isNMC = True
        SubCat.coinsMin = basAllVars.v.PBP_B3_COINS_PCT_MIN_PRS
        SubCat.coinsMax = basAllVars.v.PBP_B3_COINS_PCT_MAX_PRS
        SubCat.copayMin = basAllVars.v.PBP_B3_COPAY_AMT_MIN_PRS
        SubCat.copayMax = basAllVars.v.PBP_B3_COPAY_AMT_MAX_PRS
        SubCat.notesField = NotesField
        subCats.Add(SubCat)
        SubCat = New clsBaseCategory.SubCat
        SubCat.ehcOrder = 0
        SubCat.catEnum = basCategoryLookup.c.B3_4
        SubCat.SubCatTitle = basCategoryLookup.NMCTitle(SubCat.catEnum)
        SubCat.isNMC = True
        ' The SETPAD suffix pairs this row with the fourth Medicare-covered row, the one with
        ' ehcOrder 4.
        SubCat.coinsMin = basAllVars.v.PBP_B3_COINS_PCT_MIN_SETPAD
        SubCat.coinsMax = basAllVars.v.PBP_B3_COINS_PCT_MAX_SETPAD
        SubCat.copayMin = basAllVars.v.PBP_B3_COPAY_AMT_MIN_SETPAD
        SubCat.copayMax = basAllVars.v.PBP_B3_COPAY_AMT_MAX_SETPAD
        SubCat.notesField = NotesField
        ' This last Add makes eight entries from this constructor, with the Medicare-covered rows
        ' in the first four places and the non-Medicare-covered rows in the last four.
        subCats.Add(SubCat)


    End Sub
End Class
