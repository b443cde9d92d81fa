''' <summary>
''' Describes the B5 category as one sub-category, not NMC and tagged B5, whose coinsurance and
''' copay ranges and notes come from the B5 members of basAllVars.v, added to the inherited subCats
''' list.
''' </summary>
Public Class clsB05
    Inherits clsBaseCategory
    Sub New()
        NotesField = basAllVars.v.PBP_B5_NOTES
        Dim SubCat As clsBaseCategory.SubCat
        SubCat = New clsBaseCategory.SubCat
        SubCat.catEnum = basCategoryLookup.c.B5
        SubCat.isNMC = False
        SubCat.coinsMin = basAllVars.v.PBP_B5_COINS_PCT_MIN
        SubCat.coinsMax = basAllVars.v.PBP_B5_COINS_PCT_MAX
        SubCat.copayMin = basAllVars.v.PBP_B5_COPAY_MCIA_AMT_MIN
        SubCat.copayMax = basAllVars.v.PBP_B5_COPAY_MCIA_AMT_MAX
        SubCat.notesField = NotesField
        subCats.Add(SubCat)
    End Sub
End Class
