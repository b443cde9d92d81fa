' Fills the B15 category with two fixed subcategories, chemotherapy drugs first and then all other
' drugs, both with isNMC False and both pointing at the category-wide MRX_B_NOTES field.
Imports PBP2022.basAllVars.v
Public Class clsB15
    Inherits clsBaseCategory

    Sub New()
        ' Assigned first because each SubCat below copies NotesField at the moment it is built.
        NotesField = MRX_B_NOTES


        'Chemo drugs
        Dim typeA As New SubCat With {
            .catEnum = basCategoryLookup.c.B15_1,
            .isNMC = False,
            .coinsMin = MRX_B_CHEMO_COINS_MIN_PCT,
            .coinsMax = MRX_B_CHEMO_COINS_MAX_PCT,
            .copayMin = MRX_B_CHEMO_COPAY_AMT_MIN,
            .copayMax = MRX_B_CHEMO_COPAY_AMT_MAX,
            .notesField = NotesField
        }
        subCats.Add(typeA)

        'All other drugs
        typeA = New SubCat With {
            .catEnum = basCategoryLookup.c.B15_2,
            .isNMC = False,
            .coinsMin = MRX_B_COINS_MIN_PCT,
            .coinsMax = MRX_B_COINS_MAX_PCT,
            .copayMin = MRX_B_COPAY_MIN_AMT,
            .copayMax = MRX_B_COPAY_MAX_AMT,
            .notesField = NotesField
        }
        subCats.Add(typeA)



    End Sub

End Class
