''' <summary>
''' Builds a single non-NMC subcategory for section B12 from its coinsurance and copay min/max
''' fields and the section notes field.
''' </summary>
Public Class clsB12
    Inherits clsBaseCategory
    Public Sub New()
        ' B12
        Dim xSubCat As Subcat


        NotesField = v.PBP_B12_NOTES

        xSubCat = New Subcat With {.catEnum = basCategoryLookup.c.B12, .isNMC = False}
        xSubCat.coinsMin = v.PBP_B12_COINS_PCT_MC
        xSubCat.coinsMax = v.PBP_B12_COINS_MAX_PCT_MC
        xSubCat.copayMin = v.PBP_B12_COPAY_MC_AMT
        xSubCat.copayMax = v.PBP_B12_COPAY_MC_MAX_AMT
        xSubCat.notesField = Me.NotesField
        subCats.Add(xSubCat)

    End Sub
End Class
