''' <summary>
''' Builds the cost-sharing subcategories for one of two sections, chosen by the constructor
''' argument. Each subcategory gets its coinsurance and copay min/max fields and the section notes
''' field, and is then added to the inherited subCats list. Section B10a yields two subcategories,
''' and B10b yields one whose category comes from b10bCat.
''' </summary>
Public Class clsB10
    Inherits clsBaseCategory

    Public Sub New(ByVal section As basCategoryLookup.c, Optional ByVal b10bCat As String = Nothing)
        Dim xSubCat As Subcat

        Select Case section
            Case basCategoryLookup.c.B10a
                ' NotesField must be set before any subcategory is built, because each subcategory
                ' copies Me.NotesField. Any section other than B10a or B10b adds nothing and
                ' leaves NotesField unchanged.
                NotesField = v.PBP_B10A_NOTES
                xSubCat = New Subcat With {.catEnum = basCategoryLookup.c.B10a1, .isNMC = False}
                xSubCat.coinsMin = v.PBP_B10A_COINS_GAS_PCT_MIN
                xSubCat.coinsMax = v.PBP_B10A_COINS_GAS_PCT_MAX
                xSubCat.copayMin = v.PBP_B10A_COPAY_GAS_AMT_MIN
                xSubCat.copayMax = v.PBP_B10A_COPAY_GAS_AMT_MAX
                xSubCat.notesField = Me.NotesField
                subCats.Add(xSubCat)

                xSubCat = New Subcat With {.catEnum = basCategoryLookup.c.B10a2, .isNMC = False}
                xSubCat.coinsMin = v.PBP_B10A_COINS_AAS_PCT_MIN
                xSubCat.coinsMax = v.PBP_B10A_COINS_AAS_PCT_MAX
                xSubCat.copayMin = v.PBP_B10A_COPAY_AAS_AMT_MIN
                xSubCat.copayMax = v.PBP_B10A_COPAY_AAS_AMT_MAX
                xSubCat.notesField = Me.NotesField
                subCats.Add(xSubCat)
            Case basCategoryLookup.c.B10b
                NotesField = v.PBP_B10B_NOTES
                xSubCat = New Subcat
                ' Only "1" and "2" pick a category. Any other b10bCat, including the default
                ' Nothing, leaves catEnum as New Subcat left it.
                If b10bCat = "1" Then
                    xSubCat.catEnum = basCategoryLookup.c.B10b1
                ElseIf b10bCat = "2" Then
                    xSubCat.catEnum = basCategoryLookup.c.B10b2
                End If
                xSubCat.isNMC = True
                xSubCat.coinsMin = v.PBP_B10B_COINS_PCT_MIN
                xSubCat.coinsMax = v.PBP_B10B_COINS_PCT_MAX
                xSubCat.copayMin = v.PBP_B10B_COPAY_AMT_MIN
                xSubCat.copayMax = v.PBP_B10B_COPAY_AMT_MAX
                xSubCat.notesField = Me.NotesField
                subCats.Add(xSubCat)
        End Select
    End Sub

End Class
