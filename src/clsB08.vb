''' <summary>
''' Builds the subcategory list for section B8a or B8b when the object is constructed. The
''' constructor picks a branch from the section value. In each branch it creates Subcat objects one
''' at a time, copies coinsurance and copay bounds and a notes value from members of v into each
''' one, and appends them to subCats. The order of the Add calls fixes the order in which the
''' entries appear in subCats.
''' </summary>
Public Class clsB08
    Inherits clsBaseCategory
    ''' <summary>
    ''' NotesField is never set for B8. Each subcategory gets its own notes field instead of a
    ''' shared one.
    ''' </summary>
    Public Sub New(ByVal section As basCategoryLookup.c)
        ' One variable is reused for every entry, but each entry starts from a New Subcat, so
        ' setting the next entry's fields does not touch the one already added to subCats.
        Dim xSubCat As Subcat

        Select Case section
            Case basCategoryLookup.c.B8a
                ' B8a covers two subcategories, each with its own notes field.
                xSubCat = New Subcat With {.catEnum = basCategoryLookup.c.B8a1, .isNMC = False}
                ' Each subcategory carries a min/max pair for coinsurance and another for copay,
                ' each read from its own field of v; isNMC is False for every B8 entry.
                xSubCat.coinsMin = v.PBP_B8A_COINS_PCT_DMC
                xSubCat.coinsMax = v.PBP_B8A_COINS_PCT_DMC_MAX
                xSubCat.copayMin = v.PBP_B8A_COPAY_MIN_DMC_AMT
                xSubCat.copayMax = v.PBP_B8A_COPAY_MAX_DMC_AMT
                xSubCat.notesField = v.PBP_B8A_DMC_NOTES
                subCats.Add(xSubCat)

                xSubCat = New Subcat With {.catEnum = basCategoryLookup.c.B8a2, .isNMC = False}
                xSubCat.coinsMin = v.PBP_B8A_COINS_PCT_LAB
                xSubCat.coinsMax = v.PBP_B8A_COINS_PCT_LAB_MAX
                xSubCat.copayMin = v.PBP_B8A_LAB_COPAY_AMT
                xSubCat.copayMax = v.PBP_B8A_LAB_COPAY_AMT_MAX
                xSubCat.notesField = v.PBP_B8A_LAB_NOTES
                subCats.Add(xSubCat)
            ' B8b covers three subcategories, each with its own notes field. Any other section
            ' value adds nothing.
            Case basCategoryLookup.c.B8b
                ' Entries are appended in the order B8b1, B8b2, B8b3, filled from the DRS, TMC and
                ' CMC fields of v respectively.
                xSubCat = New Subcat With {.catEnum = basCategoryLookup.c.B8b1, .isNMC = False}
                xSubCat.coinsMin = v.PBP_B8B_COINS_PCT_DRS
                xSubCat.coinsMax = v.PBP_B8B_COINS_PCT_DRS_MAX
                xSubCat.copayMin = v.PBP_B8B_COPAY_AMT_DRS
                xSubCat.copayMax = v.PBP_B8B_COPAY_AMT_DRS_MAX
                xSubCat.notesField = v.PBP_B8B_DRS_NOTES
                subCats.Add(xSubCat)

                xSubCat = New Subcat With {.catEnum = basCategoryLookup.c.B8b2, .isNMC = False}
                xSubCat.coinsMin = v.PBP_B8B_COINS_PCT_TMC
                xSubCat.coinsMax = v.PBP_B8B_COINS_PCT_TMC_MAX
                xSubCat.copayMin = v.PBP_B8B_COPAY_AMT_TMC
                xSubCat.copayMax = v.PBP_B8B_COPAY_AMT_TMC_MAX
                xSubCat.notesField = v.PBP_B8B_TMC_NOTES
                subCats.Add(xSubCat)

                xSubCat = New Subcat With {.catEnum = basCategoryLookup.c.B8b3, .isNMC = False}
                xSubCat.coinsMin = v.PBP_B8B_COINS_PCT_CMC
                xSubCat.coinsMax = v.PBP_B8B_COINS_PCT_CMC_MAX
                xSubCat.copayMin = v.PBP_B8B_COPAY_MC_AMT
                xSubCat.copayMax = v.PBP_B8B_COPAY_MC_AMT_MAX
                xSubCat.notesField = v.PBP_B8B_CMC_NOTES
                subCats.Add(xSubCat)
        End Select
    End Sub
End Class
