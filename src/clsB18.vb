' Builds the subcategories for a B18 section. Both branches first set the section's notes field,
' EHC description and coinsurance/copay EHC field pair, then add SubCats that copy that notes
' field. B18a adds three fixed entries. B18b adds one fixed entry and then, for each of three exam
' options, a pair of entries that share coinsurance fields but take their copays from different
' fields. Sections other than B18a and B18b add nothing.
Imports PBP2022.basAllVars.v
Public Class clsB18
    Inherits clsBaseCategory

    Sub New(ByVal section As basCategoryLookup.c)


        Select Case section

            Case basCategoryLookup.c.B18a

                NotesField = PBP_B18A_NOTES
                Base1EHC = PBP_B18A_BENDESC_EHC
                _ehcFields = {v.PBP_B18A_COINS_EHC, v.PBP_B18A_COPAY_EHC}

                Dim typeA As New SubCat
                typeA.catEnum = basCategoryLookup.c.B18a
                ' The B18a entries get ehcOrder 1, 2 and 0 in the order added, and this first one
                ' is the only B18a entry with isNMC False.
                typeA.ehcOrder = 1
                typeA.isNMC = False
                typeA.coinsMin = PBP_B18A_MED_COINS_PCT
                typeA.coinsMax = PBP_B18A_MED_COINS_PCT_MAX
                typeA.copayMin = PBP_B18A_COPAY_AMT
                typeA.copayMax = PBP_B18A_MED_COPAY_AMT_MAX
                typeA.notesField = NotesField
                subCats.Add(typeA)

                'Routine
                typeA = New SubCat
                typeA.catEnum = basCategoryLookup.c.B18a1
                typeA.ehcOrder = 2
                typeA.isNMC = True
                typeA.coinsMin = PBP_B18A_COINS_PCT_RHT
                typeA.coinsMax = PBP_B18A_COINS_PCT_MAX_RHT
                typeA.copayMin = PBP_B18A_COPAY_AMT_RHT
                typeA.copayMax = PBP_B18A_COPAY_AMT_MAX_RHT
                typeA.notesField = NotesField
                subCats.Add(typeA)

                typeA = New SubCat
                typeA.catEnum = basCategoryLookup.c.B18a2
                typeA.ehcOrder = 0
                typeA.isNMC = True
                typeA.coinsMin = PBP_B18A_COINS_PCT_FHA
                typeA.coinsMax = PBP_B18A_COINS_PCT_MAX_FHA
                typeA.copayMin = PBP_B18A_COPAY_AMT_FHA
                typeA.copayMax = PBP_B18A_COPAY_AMT_MAX_FHA
                typeA.notesField = NotesField
                subCats.Add(typeA)


            Case basCategoryLookup.c.B18b

                NotesField = PBP_B18B_NOTES
                Base1EHC = PBP_B18B_BENDESC_EHC
                _ehcFields = {v.PBP_B18B_COINS_EHC, v.PBP_B18B_COPAY_EHC}

                Dim StandardTypeA As New SubCat
                StandardTypeA.catEnum = basCategoryLookup.c.B18b1
                StandardTypeA.ehcOrder = 1
                StandardTypeA.isNMC = True
                StandardTypeA.coinsMin = PBP_B18B_COINS_PCT_AT_MIN
                StandardTypeA.coinsMax = PBP_B18B_COINS_PCT_AT_MAX
                StandardTypeA.copayMin = PBP_B18B_COPAY_AT_MIN_AMT
                StandardTypeA.copayMax = PBP_B18B_COPAY_AT_MAX_AMT
                StandardTypeA.notesField = NotesField
                subCats.Add(StandardTypeA)

                ' Each pass adds two SubCats, so B18b ends with seven entries: B18b1, then two
                ' each for B18b2, B18b3 and B18b4.
                For hgk = 2 To 4
                    ' Indices 0 and 1 are empty padding so that examOptions(hgk) lines up with hgk
                    ' 2 to 4; for example, hgk = 3 gives the token OE.
                    Dim examOptions() As String = {"", "", "IE", "OE", "OTE"}
                    Dim StandardTypeB As New SubCat
                    StandardTypeB.catEnum = basCategoryLookup.ToEnum("B18b" & hgk)
                    ' IIf returns Object, which is converted on assignment; hgk 2 and 3 keep their
                    ' own value as ehcOrder, and hgk 4 gets 0.
                    StandardTypeB.ehcOrder = IIf(hgk = 4, 0, hgk)
                    StandardTypeB.isNMC = True
                    StandardTypeB.coinsMin = eVar("PBP_B18B_COINS_PCT_" & examOptions(hgk) & "_MIN")
                    StandardTypeB.coinsMax = eVar("PBP_B18B_COINS_PCT_" & examOptions(hgk) & "_MAX")
                    ' This entry takes its copays from the PER_ fields, for example
                    ' PBP_B18B_COPAY_AMT_PER_IE_MIN when hgk = 2.
                    StandardTypeB.copayMin = eVar("PBP_B18B_COPAY_AMT_PER_" & examOptions(hgk) & "_MIN")
                    StandardTypeB.copayMax = eVar("PBP_B18B_COPAY_AMT_PER_" & examOptions(hgk) & "_MAX")
                    StandardTypeB.notesField = NotesField
                    subCats.Add(StandardTypeB)


                    Dim StandardTypeC As New SubCat
                    ' Shares the enum value, ehcOrder and coinsurance field names with the entry
                    ' just added; only the title suffix and the P2_ copay fields tell the two
                    ' apart.
                    StandardTypeC.catEnum = basCategoryLookup.ToEnum("B18b" & hgk)
                    ' &= appends the suffix to the title the SubCat already carries rather than
                    ' replacing it.
                    StandardTypeC.SubCatTitle &= " per two hearing aids"
                    StandardTypeC.ehcOrder = IIf(hgk = 4, 0, hgk)
                    StandardTypeC.isNMC = True
                    StandardTypeC.coinsMin = eVar("PBP_B18B_COINS_PCT_" & examOptions(hgk) & "_MIN")
                    StandardTypeC.coinsMax = eVar("PBP_B18B_COINS_PCT_" & examOptions(hgk) & "_MAX")
                    StandardTypeC.copayMin = eVar("PBP_B18B_COPAY_AMT_P2_" & examOptions(hgk) & "_MIN")
                    StandardTypeC.copayMax = eVar("PBP_B18B_COPAY_AMT_P2_" & examOptions(hgk) & "_MAX")
                    StandardTypeC.notesField = NotesField
                    subCats.Add(StandardTypeC)

                Next



        End Select

    End Sub
End Class
