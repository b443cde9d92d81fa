' Builds the single subcategory for a B14 section: the constructor picks the B14b or B14d field
' set according to the section passed in and adds one SubCat, tagged with that section as its
' catEnum, to the inherited subCats list.
Imports PBP2022.basAllVars.v
Public Class clsB14
    Inherits clsBaseCategory

    Sub New(ByVal section As basCategoryLookup.c)


        ' Any section other than B14b or B14d matches no case, so subCats stays empty for it.
        Select Case section
            Case basCategoryLookup.c.B14b
                Dim typeA As New SubCat With {
                .catEnum = section,
                .isNMC = True,
                .coinsMin = PBP_B14B_COINS_PCT_RPE_MIN,
                .coinsMax = PBP_B14B_COINS_PCT_RPE_MAX,
                .copayMin = PBP_B14B_COPAY_AMT_RPE_MIN,
                .copayMax = PBP_B14B_COPAY_AMT_RPE_MAX,
                .notesField = PBP_B14B_NOTES
            }
                subCats.Add(typeA)
            Case basCategoryLookup.c.B14d
                Dim typeA As New SubCat With {
                .catEnum = section,
                .isNMC = False,
                .coinsMin = PBP_B14D_COINS_MC_MIN_PCT,
                .coinsMax = PBP_B14D_COINS_MC_MAX_PCT,
                .copayMin = PBP_B14D_COPAY_MC_MIN_AMT,
                .copayMax = PBP_B14D_COPAY_MC_MAX_AMT,
                .notesField = PBP_B14D_NOTES
            }
                subCats.Add(typeA)
        End Select
    End Sub
End Class
