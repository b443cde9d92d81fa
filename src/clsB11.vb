''' <summary>
''' Builds the subcategory list for sections B11a, B11b and B11c. Each subcategory is mapped to its
''' coinsurance and copay min/max fields and the section notes field, then added to subCats. B11a
''' has two layouts, chosen by MMP: a single subcategory keyed by the section itself, or three
''' titled NMC subcategories placed by ehcOrder, with Base1EHC and _ehcFields also set. B11b and
''' B11c each add two fixed subcategories with numbered catEnum values.
''' </summary>
Public Class clsB11
    Inherits clsBaseCategory

    Public Sub New(ByVal section As basCategoryLookup.c, Optional ByVal MMP As Boolean = False)
        Dim xSubCat As Subcat

        Select Case section
            Case basCategoryLookup.c.B11a
                ' With MMP left at its default False, the subcategory reuses the incoming section
                ' value as its catEnum, so it is B11a itself rather than a numbered child such as
                ' B11a1.
                If Not MMP Then
                    NotesField = v.PBP_B11A_NOTES

                    xSubCat = New Subcat With {.catEnum = section, .isNMC = False}
                    xSubCat.coinsMin = v.PBP_B11A_COINS_PCT_MC
                    xSubCat.coinsMax = v.PBP_B11A_COINS_PCT_MCMAX
                    xSubCat.copayMin = v.PBP_B11A_COPAY_MC_AMT
                    xSubCat.copayMax = v.PBP_B11A_COPAY_MCMAX_AMT
                    xSubCat.notesField = Me.NotesField
                    subCats.Add(xSubCat)
                Else
                    NotesField = v.PBP_B11A_MM_NOTES

                    ' Base1EHC and _ehcFields are assigned only in this MMP branch; the non-MMP
                    ' branch and the other sections leave them as the base class holds them.
                    Base1EHC = v.PBP_B11A_MM_SERVICES

                    _ehcFields = {
                        v.PBP_B11A_MM_COINS_SERVICES,
                        v.PBP_B11A_MM_COPAY_SERVICES
                    }

                    ' for this section, category a covers three "subcats"
                    xSubCat = New Subcat With {.ehcOrder = 1, .SubCatTitle = basCategoryLookup.Title(basCategoryLookup.c.B11a1), .isNMC = True}
                    ' The three MMP subcategories carry a title looked up from B11a1, B11a2 and
                    ' B11a3 instead of a catEnum. Their ehcOrder values are 1, 2 and then 0 for
                    ' the third, rather than 3.
                    xSubCat.coinsMin = v.PBP_B11A_MM_COINS_DME_MIN
                    xSubCat.coinsMax = v.PBP_B11A_MM_COINS_DME_MAX
                    xSubCat.copayMin = v.PBP_B11A_MM_COPAY_DME_MIN
                    xSubCat.copayMax = v.PBP_B11A_MM_COPAY_DME_MAX
                    xSubCat.notesField = Me.NotesField
                    subCats.Add(xSubCat)

                    xSubCat = New Subcat With {.ehcOrder = 2, .SubCatTitle = basCategoryLookup.Title(basCategoryLookup.c.B11a2), .isNMC = True}
                    xSubCat.coinsMin = v.PBP_B11A_MM_COINS_OTHER1_MIN
                    xSubCat.coinsMax = v.PBP_B11A_MM_COINS_OTHER1_MAX
                    xSubCat.copayMin = v.PBP_B11A_MM_COPAY_OTHER1_MIN
                    xSubCat.copayMax = v.PBP_B11A_MM_COPAY_OTHER1_MAX
                    xSubCat.notesField = Me.NotesField
                    subCats.Add(xSubCat)

                    xSubCat = New Subcat With {.ehcOrder = 0, .SubCatTitle = basCategoryLookup.Title(basCategoryLookup.c.B11a3), .isNMC = True}
                    xSubCat.coinsMin = v.PBP_B11A_MM_COINS_OTHER2_MIN
                    xSubCat.coinsMax = v.PBP_B11A_MM_COINS_OTHER2_MAX
                    xSubCat.copayMin = v.PBP_B11A_MM_COPAY_OTHER2_MIN
                    xSubCat.copayMax = v.PBP_B11A_MM_COPAY_OTHER2_MAX
                    xSubCat.notesField = Me.NotesField
                    subCats.Add(xSubCat)
                End If
            ' The B11b and B11c subcategories are all non-NMC and carry numbered catEnum values,
            ' unlike the MMP layout of B11a, which uses titles and ehcOrder.
            Case basCategoryLookup.c.B11b
                NotesField = v.PBP_B11B_NOTES
                xSubCat = New Subcat With {.catEnum = basCategoryLookup.c.B11b1, .isNMC = False}
                xSubCat.coinsMin = v.PBP_B11B_COINS_PCT_MC
                xSubCat.coinsMax = v.PBP_B11B_COINS_PCT_MCMAX
                xSubCat.copayMin = v.PBP_B11B_COPAY_MCMIN_AMT
                xSubCat.copayMax = v.PBP_B11B_COPAY_MCMAX_AMT
                xSubCat.notesField = Me.NotesField
                subCats.Add(xSubCat)

                xSubCat = New Subcat With {.catEnum = basCategoryLookup.c.B11b2, .isNMC = False}
                xSubCat.coinsMin = v.PBP_B11B_COINS_PCT_MCMS_MIN
                xSubCat.coinsMax = v.PBP_B11B_COINS_PCT_MCMS_MAX
                xSubCat.copayMin = v.PBP_B11B_COPAY_MCMS_MIN_AMT
                xSubCat.copayMax = v.PBP_B11B_COPAY_MCMS_MAX_AMT
                xSubCat.notesField = Me.NotesField
                subCats.Add(xSubCat)
            Case basCategoryLookup.c.B11c
                NotesField = v.PBP_B11C_NOTES
                xSubCat = New Subcat With {.catEnum = basCategoryLookup.c.B11c1, .isNMC = False}
                xSubCat.coinsMin = v.PBP_B11C_COINS_PCT_MCMIN
                xSubCat.coinsMax = v.PBP_B11C_COINS_PCT_MCMAX
                xSubCat.copayMin = v.PBP_B11C_COPAY_MCMIN_AMT
                xSubCat.copayMax = v.PBP_B11C_COPAY_MCMAX_AMT
                xSubCat.notesField = Me.NotesField
                subCats.Add(xSubCat)

                xSubCat = New Subcat With {.catEnum = basCategoryLookup.c.B11c2, .isNMC = False}
                xSubCat.coinsMin = v.PBP_B11C_COINS_DTSI_MCMIN_PCT
                xSubCat.coinsMax = v.PBP_B11C_COINS_DTSI_MCMAX_PCT
                xSubCat.copayMin = v.PBP_B11C_COPAY_DTSI_MCMIN_AMT
                xSubCat.copayMax = v.PBP_B11C_COPAY_DTSI_MCMAX_AMT
                xSubCat.notesField = Me.NotesField
                subCats.Add(xSubCat)
        End Select
    End Sub
End Class
