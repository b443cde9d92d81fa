' Fills the B20 category with two fixed drug subcategories, chemotherapy drugs first and then
' other Part B drugs, both with isNMC False and both sharing PBP_B20_NOTES.
Imports PBP2022.basAllVars.v
Public Class clsB20
    Inherits clsBaseCategory

    Sub New()
        NotesField = PBP_B20_NOTES


        'Chemo drugs
        Dim typeA As New SubCat With {
            .SubCatTitle = "Medicare Part B Chemotherapy Drugs",
            .isNMC = False,
            .coinsMin = PBP_B20_COINS_MC_PCT,
            .coinsMax = PBP_B20_CHEMO_COINS_MAX_PCT,
            .copayMin = PBP_B20_COPAY_MIN_MC_AMT,
            .copayMax = PBP_B20_COPAY_MAX_MC_AMT,
            .notesField = NotesField
        }
        subCats.Add(typeA)

        'Other drugs
        typeA = New SubCat With {
            .SubCatTitle = "Other Medicare Part B Drugs",
            .isNMC = False,
            .coinsMin = PBP_B20_B_COINS_MIN_PCT,
            .coinsMax = PBP_B20_B_COINS_MAX_PCT,
            .copayMin = PBP_B20_B_MIN_COPAY,
            .copayMax = PBP_B20_B_COPAY_MAX,
            .notesField = NotesField
        }
        subCats.Add(typeA)



    End Sub

End Class
