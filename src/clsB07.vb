''' <summary>
''' Builds one B7 category, selected by the section argument, by setting NotesField and adding one
''' or more sub-categories with coinsurance and copay range fields to subCats. Most sections produce
''' a single non-NMC sub-category. B7e and B7h split into two non-NMC rows, and B7b and B7f add NMC
''' rows beside a medically necessary row and also set Base1EHC and _ehcFields. The optional MMP
''' flag, default False, is read only for B7c and B7i, where it switches to the MM field set. A
''' section value with no matching Case leaves the category with no sub-categories.
''' </summary>
Public Class clsB07
    Inherits clsBaseCategory
    Sub New(section As basCategoryLookup.c, Optional MMP As Boolean = False)
        ' Each Case declares its own local SubCat, which Visual Basic allows because every Case
        ' block is a separate scope.
        Select Case section
            Case basCategoryLookup.c.B7a
                ' For B7a the single sub-category uses section itself as catEnum, which equals B7a
                ' because this Case runs only on that value.
                NotesField = basAllVars.v.PBP_B7A_NOTES
                Dim SubCat As clsBaseCategory.SubCat
                SubCat = New clsBaseCategory.SubCat
                SubCat.catEnum = section
                SubCat.isNMC = False
                SubCat.coinsMin = basAllVars.v.PBP_B7A_COINS_PCT_MC_MIN
                SubCat.coinsMax = basAllVars.v.PBP_B7A_COINS_PCT_MC_MAX
                SubCat.copayMin = basAllVars.v.PBP_B7A_COPAY_AMT_MC_MIN
                SubCat.copayMax = basAllVars.v.PBP_B7A_COPAY_AMT_MC_MAX
                SubCat.notesField = NotesField
                subCats.Add(SubCat)
            Case basCategoryLookup.c.B7b
                NotesField = basAllVars.v.PBP_B7B_NOTES
                ' B7b fills Base1EHC and two _ehcFields (coinsurance and copay EHC), and its three
                ' sub-categories then carry ehcOrder values 1, 2 and 0.
                Base1EHC = basAllVars.v.PBP_B7B_BENDESC_EHC
                _ehcFields = {basAllVars.v.PBP_B7B_COINS_EHC, basAllVars.v.PBP_B7B_COPAY_EHC}
                '## Medically Necessary Section
                Dim SubCat As clsBaseCategory.SubCat
                ' The first row keeps catEnum as section and isNMC False, so the medically
                ' necessary range fields sit under the B7b tag itself.
                SubCat = New clsBaseCategory.SubCat
                SubCat.ehcOrder = 1
                SubCat.catEnum = section
                SubCat.isNMC = False
                SubCat.coinsMin = basAllVars.v.PBP_B7B_COINS_PCT_MC_MIN
                SubCat.coinsMax = basAllVars.v.PBP_B7B_COINS_PCT_MC_MAX
                SubCat.copayMin = basAllVars.v.PBP_B7B_COPAY_MC_AMT_MIN
                SubCat.copayMax = basAllVars.v.PBP_B7B_COPAY_MC_AMT_MAX
                SubCat.notesField = NotesField
                subCats.Add(SubCat)
                ' A new SubCat is created before the variable is reused, so setting its fields
                ' does not reach the row just added to subCats.
                SubCat = New clsBaseCategory.SubCat
                SubCat.ehcOrder = 2
                ' The second and third rows are NMC rows tagged B7b1 and B7b2, reading the RC and
                ' OTHER range fields respectively.
                SubCat.catEnum = basCategoryLookup.c.B7b1
                SubCat.isNMC = True
                SubCat.coinsMin = basAllVars.v.PBP_B7B_COINS_PCT_RC_MIN
                SubCat.coinsMax = basAllVars.v.PBP_B7B_COINS_PCT_RC_MAX
                SubCat.copayMin = basAllVars.v.PBP_B7B_COPAY_RC_AMT_MIN
                SubCat.copayMax = basAllVars.v.PBP_B7B_COPAY_RC_AMT_MAX
                SubCat.notesField = NotesField
                subCats.Add(SubCat)
                SubCat = New clsBaseCategory.SubCat
                ' The last row gets ehcOrder 0 rather than 3, matching the 1, 2, then 0 pattern
                ' used wherever ehcOrder is assigned.
                SubCat.ehcOrder = 0
                SubCat.catEnum = basCategoryLookup.c.B7b2
                SubCat.isNMC = True
                SubCat.coinsMin = basAllVars.v.PBP_B7B_COINS_PCT_OTHER_MIN
                SubCat.coinsMax = basAllVars.v.PBP_B7B_COINS_PCT_OTHER_MAX
                SubCat.copayMin = basAllVars.v.PBP_B7B_COPAY_OTHER_AMT_MIN
                SubCat.copayMax = basAllVars.v.PBP_B7B_COPAY_OTHER_AMT_MAX
                SubCat.notesField = NotesField
                subCats.Add(SubCat)
            Case basCategoryLookup.c.B7c
                ' B7c is one of two sections that read MMP; with the default False it builds the
                ' same single-row shape as B7a.
                If MMP = False Then
                    NotesField = basAllVars.v.PBP_B7C_NOTES
                    Dim SubCat As clsBaseCategory.SubCat
                    SubCat = New clsBaseCategory.SubCat
                    SubCat.catEnum = section
                    SubCat.isNMC = False
                    SubCat.coinsMin = basAllVars.v.PBP_B7C_COINS_PCT_MC_MIN
                    SubCat.coinsMax = basAllVars.v.PBP_B7C_COINS_PCT_MC_MAX
                    SubCat.copayMin = basAllVars.v.PBP_B7C_COPAY_MC_AMT_MIN
                    SubCat.copayMax = basAllVars.v.PBP_B7C_COPAY_MC_AMT_MAX
                    SubCat.notesField = NotesField
                    subCats.Add(SubCat)
                Else
                    ' The MM branch switches to the MM notes field before the SubCat copies it;
                    ' reversing these steps would give the sub-category whatever NotesField held
                    ' before.
                    NotesField = basAllVars.v.PBP_B7C_MM_NOTES
                    Dim SubCat As clsBaseCategory.SubCat
                    SubCat = New clsBaseCategory.SubCat
                    ' The MM row has no catEnum and takes its label from
                    ' basCategoryLookup.NMCTitle(section); unlike the MM forms of B6 and B7i, it
                    ' sets neither Base1EHC nor ehcOrder.
                    SubCat.SubCatTitle = basCategoryLookup.NMCTitle(section)
                    SubCat.isNMC = True
                    SubCat.coinsMin = basAllVars.v.PBP_B7C_MM_COINS_PCT_MIN
                    SubCat.coinsMax = basAllVars.v.PBP_B7C_MM_COINS_PCT_MAX
                    SubCat.copayMin = basAllVars.v.PBP_B7C_MM_COPAY_AMT_MIN
                    SubCat.copayMax = basAllVars.v.PBP_B7C_MM_COPAY_AMT_MAX
                    SubCat.notesField = NotesField
                    subCats.Add(SubCat)
                End If

            Case basCategoryLookup.c.B7d
                ' B7d follows the single-row pattern, but its copay fields are named COPAY_AMT_MC
                ' rather than COPAY_MC_AMT, so names copied from another section need checking one
                ' by one.
                NotesField = basAllVars.v.PBP_B7D_NOTES
                Dim SubCat As clsBaseCategory.SubCat
                SubCat = New clsBaseCategory.SubCat
                SubCat.catEnum = section
                SubCat.isNMC = False
                SubCat.coinsMin = basAllVars.v.PBP_B7D_COINS_PCT_MC_MIN
                SubCat.coinsMax = basAllVars.v.PBP_B7D_COINS_PCT_MC_MAX
                SubCat.copayMin = basAllVars.v.PBP_B7D_COPAY_AMT_MC_MIN
                SubCat.copayMax = basAllVars.v.PBP_B7D_COPAY_AMT_MC_MAX
                SubCat.notesField = NotesField
                subCats.Add(SubCat)
            Case basCategoryLookup.c.B7e
                NotesField = basAllVars.v.PBP_B7E_NOTES
                ' B7e has no row tagged with section itself; it splits into two non-NMC rows, B7e1
                ' reading the MCIS range fields and B7e2 reading the MCGS ones, both sharing the
                ' B7E notes field.
                Dim SubCat As clsBaseCategory.SubCat
                '## Medically Necessary Section
                SubCat = New clsBaseCategory.SubCat
                SubCat.catEnum = basCategoryLookup.c.B7e1
                SubCat.isNMC = False
                ' Here the bounds use MINPCT/MAXPCT and MINAMT/MAXAMT names rather than the
                ' MIN/MAX suffixes used elsewhere.
                SubCat.coinsMin = basAllVars.v.PBP_B7E_COINS_MCIS_MINPCT
                SubCat.coinsMax = basAllVars.v.PBP_B7E_COINS_MCIS_MAXPCT
                SubCat.copayMin = basAllVars.v.PBP_B7E_COPAY_MCIS_MINAMT
                SubCat.copayMax = basAllVars.v.PBP_B7E_COPAY_MCIS_MAXAMT
                SubCat.notesField = NotesField
                subCats.Add(SubCat)
                SubCat = New clsBaseCategory.SubCat
                SubCat.catEnum = basCategoryLookup.c.B7e2
                SubCat.isNMC = False
                SubCat.coinsMin = basAllVars.v.PBP_B7E_COINS_MCGS_MINPCT
                SubCat.coinsMax = basAllVars.v.PBP_B7E_COINS_MCGS_MAXPCT
                SubCat.copayMin = basAllVars.v.PBP_B7E_COPAY_MCGS_MINAMT
                SubCat.copayMax = basAllVars.v.PBP_B7E_COPAY_MCGS_MAXAMT
                SubCat.notesField = NotesField
                subCats.Add(SubCat)
            Case basCategoryLookup.c.B7f
                NotesField = basAllVars.v.PBP_B7F_NOTES
                ' B7f takes its Base1EHC from the RF benefit description field rather than a
                ' BENDESC_EHC field as in B7b, while its _ehcFields pair mirrors B7b's coinsurance
                ' and copay EHC fields.
                Base1EHC = basAllVars.v.PBP_B7F_BENDESC_RF
                _ehcFields = {basAllVars.v.PBP_B7F_COINS_EHC, basAllVars.v.PBP_B7F_COPAY_EHC}
                '## Medically Necessary Section
                Dim SubCat As clsBaseCategory.SubCat
                SubCat = New clsBaseCategory.SubCat
                SubCat.ehcOrder = 1
                ' Both B7f rows set catEnum to section, so the two rows share the B7f tag and are
                ' told apart by isNMC and by the title set only on the second.
                SubCat.catEnum = section
                SubCat.isNMC = False
                SubCat.coinsMin = basAllVars.v.PBP_B7F_COINS_PCT_MC_MIN
                SubCat.coinsMax = basAllVars.v.PBP_B7F_COINS_PCT_MC_MAX
                SubCat.copayMin = basAllVars.v.PBP_B7F_COPAY_MC_AMT_MIN
                SubCat.copayMax = basAllVars.v.PBP_B7F_COPAY_MC_AMT_MAX
                SubCat.notesField = NotesField
                subCats.Add(SubCat)
                '## Routine Section
                SubCat = New clsBaseCategory.SubCat
                SubCat.ehcOrder = 0
                SubCat.catEnum = section
                ' This routine row is the only one in this file that sets both catEnum and
                ' SubCatTitle.
                SubCat.SubCatTitle = basCategoryLookup.NMCTitle(section)
                SubCat.isNMC = True
                SubCat.coinsMin = basAllVars.v.PBP_B7F_COINS_PCT_RF_MIN
                SubCat.coinsMax = basAllVars.v.PBP_B7F_COINS_PCT_RF_MAX
                SubCat.copayMin = basAllVars.v.PBP_B7F_COPAY_RF_AMT_MIN
                SubCat.copayMax = basAllVars.v.PBP_B7F_COPAY_RF_AMT_MAX
                SubCat.notesField = NotesField
                subCats.Add(SubCat)
            Case basCategoryLookup.c.B7g
                NotesField = basAllVars.v.PBP_B7G_NOTES
                Dim SubCat As clsBaseCategory.SubCat
                '## Single Row Definitions
                SubCat = New clsBaseCategory.SubCat
                ' B7g uses one row whose minimum fields carry no MIN suffix: the minimums come
                ' from COINS_PCT_MC and COPAY_MC_AMT, and the maximums from the fields with MAX in
                ' their names.
                SubCat.catEnum = section
                SubCat.isNMC = False
                SubCat.coinsMin = basAllVars.v.PBP_B7G_COINS_PCT_MC
                SubCat.coinsMax = basAllVars.v.PBP_B7G_COINS_MAX_PCT_MC
                SubCat.copayMin = basAllVars.v.PBP_B7G_COPAY_MC_AMT
                SubCat.copayMax = basAllVars.v.PBP_B7G_COPAY_MC_MAX_AMT
                SubCat.notesField = NotesField
                subCats.Add(SubCat)
            Case basCategoryLookup.c.B7h
                NotesField = basAllVars.v.PBP_B7H_NOTES
                Dim SubCat As clsBaseCategory.SubCat
                '## Medically Necessary Section
                SubCat = New clsBaseCategory.SubCat
                SubCat.catEnum = basCategoryLookup.c.B7h1
                SubCat.isNMC = False
                SubCat.coinsMin = basAllVars.v.PBP_B7H_COINS_MCIS_MINPCT
                SubCat.coinsMax = basAllVars.v.PBP_B7H_COINS_MCIS_MAXPCT
                SubCat.copayMin = basAllVars.v.PBP_B7H_COPAY_MCIS_MINAMT
                SubCat.copayMax = basAllVars.v.PBP_B7H_COPAY_MCIS_MAXAMT
                SubCat.notesField = NotesField
                subCats.Add(SubCat)
                SubCat = New clsBaseCategory.SubCat
                SubCat.catEnum = basCategoryLookup.c.B7h2
                SubCat.isNMC = False
                SubCat.coinsMin = basAllVars.v.PBP_B7H_COINS_MCGS_MINPCT
                SubCat.coinsMax = basAllVars.v.PBP_B7H_COINS_MCGS_MAXPCT
                SubCat.copayMin = basAllVars.v.PBP_B7H_COPAY_MCGS_MINAMT
                SubCat.copayMax = basAllVars.v.PBP_B7H_COPAY_MCGS_MAXAMT
                SubCat.notesField = NotesField
                subCats.Add(SubCat)

            Case basCategoryLookup.c.B7i
                ' With MMP False, B7i is one non-NMC row, and catEnum is written as the literal
                ' B7i, which here equals section.
                If MMP = False Then
                    NotesField = basAllVars.v.PBP_B7I_NOTES
                    Dim SubCat As clsBaseCategory.SubCat
                    SubCat = New clsBaseCategory.SubCat
                    SubCat.catEnum = basCategoryLookup.c.B7i
                    SubCat.isNMC = False
                    SubCat.coinsMin = basAllVars.v.PBP_B7I_COINS_PCT_MC_MIN
                    SubCat.coinsMax = basAllVars.v.PBP_B7I_COINS_PCT_MC_MAX
                    SubCat.copayMin = basAllVars.v.PBP_B7I_COPAY_MC_AMT_MIN
                    SubCat.copayMax = basAllVars.v.PBP_B7I_COPAY_MC_AMT_MAX
                    SubCat.notesField = NotesField
                    subCats.Add(SubCat)
                Else
                    NotesField = basAllVars.v.PBP_B7I_MM_NOTES
                    ' In MM form, B7i sets Base1EHC to the MM services field and lists two
                    ' _ehcFields, coinsurance and copay, without the limit and waiver fields that
                    ' the MM form of B6 has.
                    Base1EHC = basAllVars.v.PBP_B7I_MM_SERVICES
                    _ehcFields = {basAllVars.v.PBP_B7I_MM_COINS_SERVICES, basAllVars.v.PBP_B7I_MM_COPAY_SERVICES}
                    '## Other Medical Services - 1
                    Dim SubCat As clsBaseCategory.SubCat
                    SubCat = New clsBaseCategory.SubCat
                    SubCat.ehcOrder = 1
                    ' Rows are identified by titles looked up for B7i1 and B7i2 instead of by
                    ' catEnum, and are numbered ehcOrder 1 and then 0.
                    SubCat.SubCatTitle = basCategoryLookup.Title(basCategoryLookup.c.B7i1)
                    SubCat.isNMC = True
                    SubCat.coinsMin = basAllVars.v.PBP_B7I_MM_COINS_OTHER1_MIN
                    SubCat.coinsMax = basAllVars.v.PBP_B7I_MM_COINS_OTHER1_MAX
                    SubCat.copayMin = basAllVars.v.PBP_B7I_MM_COPAY_OTHER1_MIN
                    SubCat.copayMax = basAllVars.v.PBP_B7I_MM_COPAY_OTHER1_MAX
                    SubCat.notesField = NotesField
                    subCats.Add(SubCat)
                    '## Other Medical Services - 2
                    SubCat = New clsBaseCategory.SubCat
                    SubCat.ehcOrder = 0
                    SubCat.SubCatTitle = basCategoryLookup.Title(basCategoryLookup.c.B7i2)
                    SubCat.isNMC = True
                    SubCat.coinsMin = basAllVars.v.PBP_B7I_MM_COINS_OTHER2_MIN
                    SubCat.coinsMax = basAllVars.v.PBP_B7I_MM_COINS_OTHER2_MAX
                    SubCat.copayMin = basAllVars.v.PBP_B7I_MM_COPAY_OTHER2_MIN
                    SubCat.copayMax = basAllVars.v.PBP_B7I_MM_COPAY_OTHER2_MAX
                    SubCat.notesField = NotesField
                    subCats.Add(SubCat)
                End If
            Case basCategoryLookup.c.B7j
                ' B7j is a plain single row: catEnum B7j, isNMC False, the MC range fields and the
                ' B7J notes field.
                NotesField = basAllVars.v.PBP_B7J_NOTES
                Dim SubCat As clsBaseCategory.SubCat
                SubCat = New clsBaseCategory.SubCat
                SubCat.catEnum = basCategoryLookup.c.B7j
                SubCat.isNMC = False
                SubCat.coinsMin = basAllVars.v.PBP_B7J_COINS_PCT_MC_MIN
                SubCat.coinsMax = basAllVars.v.PBP_B7J_COINS_PCT_MC_MAX
                SubCat.copayMin = basAllVars.v.PBP_B7J_COPAY_MC_AMT_MIN
                SubCat.copayMax = basAllVars.v.PBP_B7J_COPAY_MC_AMT_MAX
                SubCat.notesField = NotesField
                subCats.Add(SubCat)
            Case basCategoryLookup.c.B7k
                NotesField = basAllVars.v.PBP_B7K_NOTES
                Dim SubCat As clsBaseCategory.SubCat
                SubCat = New clsBaseCategory.SubCat
                SubCat.catEnum = basCategoryLookup.c.B7k
                SubCat.isNMC = False
                ' As with B7g, the B7k minimums come from the fields without MIN in their names
                ' (COINS_PCT_MC and COPAY_MC_AMT), and the maximums from the MAX fields.
                SubCat.coinsMin = basAllVars.v.PBP_B7K_COINS_PCT_MC
                SubCat.coinsMax = basAllVars.v.PBP_B7K_COINS_MAX_PCT_MC
                SubCat.copayMin = basAllVars.v.PBP_B7K_COPAY_MC_AMT
                SubCat.copayMax = basAllVars.v.PBP_B7K_COPAY_MC_MAX_AMT
                SubCat.notesField = NotesField
                subCats.Add(SubCat)
        End Select
    End Sub
End Class
