''' <summary>
''' Describes the B4a category as one non-NMC sub-category tagged B4a, whose coinsurance and copay
''' ranges and notes come from the B4a members of basAllVars.v, added to the inherited subCats list.
''' </summary>
Public Class clsB4a
    Inherits clsBaseCategory
    Sub New()
        NotesField = basAllVars.v.PBP_B4A_NOTES
        Dim SubCat As clsBaseCategory.SubCat
        SubCat = New clsBaseCategory.SubCat
        SubCat.catEnum = basCategoryLookup.c.B4a
        SubCat.isNMC = False
        SubCat.coinsMin = basAllVars.v.PBP_B4A_COINS_PCT_MC_MIN
        SubCat.coinsMax = basAllVars.v.PBP_B4A_COINS_PCT_MC_MAX
        SubCat.copayMin = basAllVars.v.PBP_B4A_COPAY_AMT_MC_MIN
        SubCat.copayMax = basAllVars.v.PBP_B4A_COPAY_AMT_MC_MAX
        SubCat.notesField = NotesField
        subCats.Add(SubCat)
    End Sub
End Class
