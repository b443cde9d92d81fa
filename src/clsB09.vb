''' <summary>
''' Builds the subcategory list for one of the B9 sections when the object is constructed. Each
''' handled branch first stores that section's notes value from v into NotesField. It then creates
''' one or two Subcat entries whose coinsurance and copay bounds come from v and whose notesField
''' copies Me.NotesField, so all entries of a section share the same notes. The NotesField
''' assignment has to come before the entries are built; if it came after them, they would take
''' whatever value NotesField held earlier.
''' </summary>
Public Class clsB09
    Inherits clsBaseCategory
    ''' <summary>
    ''' B9a and B9c each add two subcategories, while B9b and B9d add one that uses the section
    ''' itself as catEnum.
    ''' </summary>
    Public Sub New(ByVal section As basCategoryLookup.c)
        ' Each entry gets a New Subcat before its fields are set, which keeps every added entry
        ' separate from the next one built in the same variable.
        Dim xSubCat As Subcat

        Select Case section
            Case basCategoryLookup.c.B9a
                NotesField = v.PBP_B9A_NOTES
                xSubCat = New Subcat With {.catEnum = basCategoryLookup.c.B9a1, .isNMC = False}
                ' B9a1 takes the OHS fields of v and B9a2 the OBS fields, added in that order,
                ' both with isNMC False.
                xSubCat.coinsMin = v.PBP_B9A_COINS_OHS_PCT_MIN
                xSubCat.coinsMax = v.PBP_B9A_COINS_OHS_PCT_MAX
                xSubCat.copayMin = v.PBP_B9A_COPAY_OHS_AMT_MIN
                xSubCat.copayMax = v.PBP_B9A_COPAY_OHS_AMT_MAX
                xSubCat.notesField = Me.NotesField
                subCats.Add(xSubCat)

                xSubCat = New Subcat With {.catEnum = basCategoryLookup.c.B9a2, .isNMC = False}
                xSubCat.coinsMin = v.PBP_B9A_COINS_OBS_PCT_MIN
                xSubCat.coinsMax = v.PBP_B9A_COINS_OBS_PCT_MAX
                xSubCat.copayMin = v.PBP_B9A_COPAY_OBS_AMT_MIN
                xSubCat.copayMax = v.PBP_B9A_COPAY_OBS_AMT_MAX
                xSubCat.notesField = Me.NotesField
                subCats.Add(xSubCat)

            Case basCategoryLookup.c.B9b
                NotesField = v.PBP_B9B_NOTES

                ' catEnum is the section itself, because B9b has no sub-enums here.
                xSubCat = New Subcat With {.catEnum = section, .isNMC = False}
                xSubCat.coinsMin = v.PBP_B9B_COINS_PCT_MC
                xSubCat.coinsMax = v.PBP_B9B_COINS_PCT_MCMAX
                xSubCat.copayMin = v.PBP_B9B_COPAY_MC_AMT
                xSubCat.copayMax = v.PBP_B9B_COPAY_MC_AMT_MAX
                xSubCat.notesField = Me.NotesField
                subCats.Add(xSubCat)
            Case basCategoryLookup.c.B9c
                NotesField = v.PBP_B9C_NOTES
                ' B9c likewise yields two entries in order: B9c1 from the MCIS fields of v, then
                ' B9c2 from the MCGS fields.
                xSubCat = New Subcat With {.catEnum = basCategoryLookup.c.B9c1, .isNMC = False}
                xSubCat.coinsMin = v.PBP_B9C_COINS_MCIS_MINPCT
                xSubCat.coinsMax = v.PBP_B9C_COINS_MCIS_MAXPCT
                xSubCat.copayMin = v.PBP_B9C_COPAY_MCIS_MINAMT
                xSubCat.copayMax = v.PBP_B9C_COPAY_MCIS_MAXAMT
                xSubCat.notesField = Me.NotesField
                subCats.Add(xSubCat)

                xSubCat = New Subcat With {.catEnum = basCategoryLookup.c.B9c2, .isNMC = False}
                xSubCat.coinsMin = v.PBP_B9C_COINS_MCGS_MINPCT
                xSubCat.coinsMax = v.PBP_B9C_COINS_MCGS_MAXPCT
                xSubCat.copayMin = v.PBP_B9C_COPAY_MCGS_MINAMT
                xSubCat.copayMax = v.PBP_B9C_COPAY_MCGS_MAXAMT
                xSubCat.notesField = Me.NotesField
                subCats.Add(xSubCat)
            Case basCategoryLookup.c.B9d
                NotesField = v.PBP_B9D_NOTES
                ' As with B9b, catEnum is the section value B9d itself, so this single entry
                ' carries the same enum value as the section it belongs to.
                xSubCat = New Subcat With {.catEnum = section, .isNMC = False}
                xSubCat.coinsMin = v.PBP_B9D_COINS_PCT_MC_MIN
                xSubCat.coinsMax = v.PBP_B9D_COINS_PCT_MC_MAX
                xSubCat.copayMin = v.PBP_B9D_COPAY_MC_AMT_MIN
                xSubCat.copayMax = v.PBP_B9D_COPAY_MC_AMT_MAX
                xSubCat.notesField = Me.NotesField
                subCats.Add(xSubCat)
            ' Passing B9a1 or B9a2 directly, or any value not listed, adds no subcategories and
            ' leaves NotesField unset.
            Case basCategoryLookup.c.B9a1
            Case basCategoryLookup.c.B9a2
        End Select
    End Sub
End Class
