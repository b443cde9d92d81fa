' Builds the subcategories for one B16 section, chosen by the section argument. For B16a it adds
' four fixed SubCats. For B16b it sets the EHC description and field pair, adds a base SubCat,
' then generates seven more in a loop whose field names are assembled as strings and resolved
' through eVar. In each branch NotesField is set before any SubCat is built, so every entry shares
' that section's notes field. Sections other than B16a and B16b add nothing.
Imports PBP2022.basAllVars.v
Public Class clsB16
    Inherits clsBaseCategory

    Sub New(ByVal section As basCategoryLookup.c)


        Select Case section

            Case basCategoryLookup.c.B16a

                NotesField = PBP_B16A_NOTES

                Dim typeA As New SubCat
                typeA.catEnum = basCategoryLookup.c.B16a1
                ' ehcOrder runs 1, 2, 3 for the first three B16a entries and 0 for the fourth.
                typeA.ehcOrder = 1
                typeA.isNMC = True
                typeA.coinsMin = PBP_B16A_COINS_PCT_OE
                typeA.coinsMax = PBP_B16A_COINS_PCT_MAXOE
                typeA.copayMin = PBP_B16A_COPAY_AMT_OEMIN
                typeA.copayMax = PBP_B16A_COPAY_AMT_OEMAX
                typeA.notesField = NotesField
                subCats.Add(typeA)

                typeA = New SubCat
                typeA.catEnum = basCategoryLookup.c.B16a2
                typeA.ehcOrder = 2
                typeA.isNMC = True
                typeA.coinsMin = PBP_B16A_COINS_PCT_PC
                typeA.coinsMax = PBP_B16A_COINS_PCT_MAXPC
                typeA.copayMin = PBP_B16A_COPAY_AMT_PCMIN
                typeA.copayMax = PBP_B16A_COPAY_AMT_PCMAX
                typeA.notesField = NotesField
                subCats.Add(typeA)

                typeA = New SubCat
                typeA.catEnum = basCategoryLookup.c.B16a3
                typeA.ehcOrder = 3
                typeA.isNMC = True
                typeA.coinsMin = PBP_B16A_COINS_PCT_FT
                typeA.coinsMax = PBP_B16A_COINS_PCT_MAXFT
                typeA.copayMin = PBP_B16A_COPAY_AMT_FTMIN
                typeA.copayMax = PBP_B16A_COPAY_AMT_FTMAX
                typeA.notesField = NotesField
                subCats.Add(typeA)

                typeA = New SubCat
                typeA.catEnum = basCategoryLookup.c.B16a4
                typeA.ehcOrder = 0
                typeA.isNMC = True
                typeA.coinsMin = PBP_B16A_COINS_PCT_DX
                typeA.coinsMax = PBP_B16A_COINS_PCT_MAXDX
                typeA.copayMin = PBP_B16A_COPAY_AMT_DXMIN
                typeA.copayMax = PBP_B16A_COPAY_AMT_DXMAX
                typeA.notesField = NotesField
                subCats.Add(typeA)

            Case basCategoryLookup.c.B16b

                NotesField = PBP_B16B_NOTES
                Base1EHC = PBP_B16B_BENDESC_EHC
                ' _ehcFields holds the coinsurance EHC field followed by the copay EHC field; in
                ' this file only the B16b branch sets it and Base1EHC.
                _ehcFields = {v.PBP_B16B_COINS_EHC, v.PBP_B16B_COPAY_EHC}


                Dim typeA As New SubCat
                typeA.catEnum = basCategoryLookup.c.B16b
                typeA.ehcOrder = 1
                typeA.isNMC = False
                typeA.coinsMin = PBP_B16B_COINS_PCT_MC_MIN
                typeA.coinsMax = PBP_B16B_COINS_PCT_MC_MAX
                typeA.copayMin = PBP_B16B_COPAY_AMT_MC_MIN
                typeA.copayMax = PBP_B16B_COPAY_AMT_MC_MAX
                typeA.notesField = NotesField
                subCats.Add(typeA)

                ' The two empty leading entries are never read; they pad the array so that
                ' treatmentCats(tfa) lines up with the loop range 2 to 8.
                Dim treatmentCats() As String = {"", "", "ES", "DS", "RS", "END", "PERI", "EXT", "POO"}
                For tfa = 2 To 8


                    ' For tfa = 2 the token is ES, giving names such as PBP_B16B_COINS_PCT_ES_MIN;
                    ' eVar then resolves each of the four names for the SubCat fields.
                    Dim coinsMin As String = "PBP_B16B_COINS_PCT_[XX]_MIN".Replace("[XX]", treatmentCats(tfa))
                    Dim coinsMax As String = "PBP_B16B_COINS_PCT_[XX]_MAX".Replace("[XX]", treatmentCats(tfa))
                    Dim copayMin As String = "PBP_B16B_COPAY_AMT_[XX]_MIN".Replace("[XX]", treatmentCats(tfa))
                    Dim copayMax As String = "PBP_B16B_COPAY_AMT_[XX]_MAX".Replace("[XX]", treatmentCats(tfa))

                    typeA = New SubCat
                    ' Enum names are offset by one from tfa, so tfa 2 to 8 yields B16b1 through
                    ' B16b7 via basCategoryLookup.ToEnum.
                    typeA.catEnum = basCategoryLookup.ToEnum("B16b" & tfa - 1)
                    ' ehcOrder follows tfa for 2 to 7, continuing after the base entry's 1, while
                    ' the last pass (tfa = 8, POO) gets 0.
                    typeA.ehcOrder = If(tfa <> 8, tfa, 0)
                    typeA.isNMC = True
                    typeA.coinsMin = eVar(coinsMin)
                    typeA.coinsMax = eVar(coinsMax)
                    typeA.copayMin = eVar(copayMin)
                    typeA.copayMax = eVar(copayMax)
                    typeA.notesField = NotesField
                    subCats.Add(typeA)

                Next

        End Select

    End Sub


End Class
