Imports PBP2022.basAllVars.v
''' <summary>
''' Vision category. Section B17a or B17b selects the subcategory set; other values add nothing.
''' </summary>
Public Class clsB17
    Inherits clsBaseCategory

    ''' <summary>
    ''' Fills the inherited subCats list and sets NotesField, Base1EHC and _ehcFields for the given
    ''' section. Each subcategory is fully configured before it is added, so the list order is the
    ''' order of the Add calls below.
    ''' </summary>
    Sub New(ByVal section As basCategoryLookup.c)

        ' With no Case Else, a section other than B17a or B17b leaves this constructor without
        ' assigning any of those members or adding to subCats.
        Select Case section

            Case basCategoryLookup.c.B17a

                ' Set before the subcategories, since each copies this notes field. B17a and B17b
                ' keep separate notes fields.
                NotesField = PBP_B17A_NOTES
                ' Base1EHC and _ehcFields get the B17a field names here, and the B17b case sets
                ' its own. Only one Case runs, so an instance carries one section's fields.
                Base1EHC = PBP_B17A_BENDESC_EHC
                ' Two entries: the coinsurance field comes first, then the copay field.
                _ehcFields = {v.PBP_B17A_COINS_EHC, v.PBP_B17A_COPAY_EHC}

                ' typeA is pointed at a New SubCat before each later block, so setting fields for
                ' the next subcategory never changes an entry already added to subCats.
                Dim typeA As New SubCat
                typeA.catEnum = basCategoryLookup.c.B17a
                typeA.ehcOrder = 1
                ' In each section the Medicare-covered subcategory is the only one with isNMC
                ' False, and it has enhanced-benefit order 1.
                typeA.isNMC = False
                ' Each subcategory carries a minimum and a maximum for coinsurance percent and for
                ' copay amount. This entry uses the MC fields, and the later entries use the REX,
                ' OTHER, CL, EGS, EGL, EGF and UPG fields in turn.
                typeA.coinsMin = PBP_B17A_COINS_PCT_MC_MIN
                typeA.coinsMax = PBP_B17A_COINS_PCT_MC_MAX
                typeA.copayMin = PBP_B17A_COPAY_AMT_MC_MIN
                typeA.copayMax = PBP_B17A_COPAY_AMT_MC_MAX
                typeA.notesField = NotesField
                subCats.Add(typeA)

                'Routine
                typeA = New SubCat
                typeA.catEnum = basCategoryLookup.c.B17a1
                ' Order 2 puts the routine subcategory directly after the Medicare-covered entry.
                typeA.ehcOrder = 2
                typeA.isNMC = True
                typeA.coinsMin = PBP_B17A_COINS_PCT_REX_MIN
                typeA.coinsMax = PBP_B17A_COINS_PCT_REX_MAX
                typeA.copayMin = PBP_B17A_COPAY_AMT_REX_MIN
                typeA.copayMax = PBP_B17A_COPAY_AMT_REX_MAX
                typeA.notesField = NotesField
                subCats.Add(typeA)

                typeA = New SubCat
                typeA.catEnum = basCategoryLookup.c.B17a2
                ' The last subcategory of B17a takes order 0 instead of 3.
                typeA.ehcOrder = 0
                typeA.isNMC = True
                typeA.coinsMin = PBP_B17A_COINS_PCT_OTHER_MIN
                typeA.coinsMax = PBP_B17A_COINS_PCT_OTHER_MAX
                typeA.copayMin = PBP_B17A_COPAY_AMT_OTHER_MIN
                typeA.copayMax = PBP_B17A_COPAY_AMT_OTHER_MAX
                typeA.notesField = NotesField
                ' After this Add, subCats holds B17a, B17a1 and B17a2, with ehcOrder 1, 2 and 0 in
                ' list order, so the entry with order 0 sits last in the list.
                subCats.Add(typeA)

            Case basCategoryLookup.c.B17b

                ' B17b's notes field is copied into all six subcategories of this section, so it
                ' must be set before the first one is built.
                NotesField = PBP_B17B_NOTES
                Base1EHC = PBP_B17B_BENDESC_EHC
                ' B17b's enhanced-benefit list has three entries, with a benefit description field
                ' ahead of the coinsurance and copay fields.
                _ehcFields = {PBP_B17B_INDV_MAXPLAN_BENDESC, v.PBP_B17B_COINS_EHC, v.PBP_B17B_COPAY_EHC}
                ' Each Case block is its own scope in Visual Basic, so typeA can be declared again
                ' here without clashing with the B17a block.
                Dim typeA As New SubCat
                typeA.catEnum = basCategoryLookup.c.B17b
                typeA.ehcOrder = 1
                ' As in B17a, only this first entry has isNMC False; all five that follow set it
                ' True.
                typeA.isNMC = False
                typeA.coinsMin = PBP_B17B_COINS_PCT_MC_MIN
                typeA.coinsMax = PBP_B17B_COINS_PCT_MC_MAX
                typeA.copayMin = PBP_B17B_COPAY_AMT_MC_MIN
                typeA.copayMax = PBP_B17B_COPAY_AMT_MC_MAX
                typeA.notesField = NotesField
                subCats.Add(typeA)

                'CL
                typeA = New SubCat
                ' Orders 2 through 5 follow the order in which B17b1 through B17b4 are added.
                typeA.catEnum = basCategoryLookup.c.B17b1
                typeA.ehcOrder = 2
                typeA.isNMC = True
                typeA.coinsMin = PBP_B17B_COINS_PCT_CL_MIN
                typeA.coinsMax = PBP_B17B_COINS_PCT_CL_MAX
                typeA.copayMin = PBP_B17B_COPAY_AMT_CL_MIN
                typeA.copayMax = PBP_B17B_COPAY_AMT_CL_MAX
                typeA.notesField = NotesField
                subCats.Add(typeA)

                'EGS
                typeA = New SubCat
                typeA.catEnum = basCategoryLookup.c.B17b2
                typeA.ehcOrder = 3
                typeA.isNMC = True
                typeA.coinsMin = PBP_B17B_COINS_PCT_EGS_MIN
                typeA.coinsMax = PBP_B17B_COINS_PCT_EGS_MAX
                typeA.copayMin = PBP_B17B_COPAY_AMT_EGS_MIN
                typeA.copayMax = PBP_B17B_COPAY_AMT_EGS_MAX
                typeA.notesField = NotesField
                subCats.Add(typeA)

                'EGL
                typeA = New SubCat
                typeA.catEnum = basCategoryLookup.c.B17b3
                typeA.ehcOrder = 4
                typeA.isNMC = True
                typeA.coinsMin = PBP_B17B_COINS_PCT_EGL_MIN
                typeA.coinsMax = PBP_B17B_COINS_PCT_EGL_MAX
                typeA.copayMin = PBP_B17B_COPAY_AMT_EGL_MIN
                typeA.copayMax = PBP_B17B_COPAY_AMT_EGL_MAX
                typeA.notesField = NotesField
                subCats.Add(typeA)


                'EGF
                typeA = New SubCat
                typeA.catEnum = basCategoryLookup.c.B17b4
                typeA.ehcOrder = 5
                typeA.isNMC = True
                typeA.coinsMin = PBP_B17B_COINS_PCT_EGF_MIN
                typeA.coinsMax = PBP_B17B_COINS_PCT_EGF_MAX
                typeA.copayMin = PBP_B17B_COPAY_AMT_EGF_MIN
                typeA.copayMax = PBP_B17B_COPAY_AMT_EGF_MAX
                typeA.notesField = NotesField
                subCats.Add(typeA)


                'UPG
                typeA = New SubCat
                typeA.catEnum = basCategoryLookup.c.B17b5
                ' The last subcategory, B17b5, takes order 0 rather than 6.
                typeA.ehcOrder = 0
                typeA.isNMC = True
                typeA.coinsMin = PBP_B17B_COINS_PCT_UPG_MIN
                typeA.coinsMax = PBP_B17B_COINS_PCT_UPG_MAX
                typeA.copayMin = PBP_B17B_COPAY_AMT_UPG_MIN
                typeA.copayMax = PBP_B17B_COPAY_AMT_UPG_MAX
                typeA.notesField = NotesField
                ' After this Add, subCats holds six entries whose ehcOrder values read 1, 2, 3, 4,
                ' 5 and 0 in list order. Code that sorts by ehcOrder would therefore move B17b5
                ' ahead of the Medicare-covered entry.
                subCats.Add(typeA)

        End Select

    End Sub

End Class
