''' <summary>
''' Holds a category's sub-categories and checks their cost-sharing and enhanced-benefit selections,
''' recording each problem through Fill_Warn_Array as an "ERROR". Subclasses fill subCats, Base1EHC
''' and _ehcFields. ValidateCostSharing runs the checks in order: AdditionalChecks first, which can
''' stop the rest, then the enhanced-benefit comparison, then per-subcategory range checks, then a
''' 50 percent coinsurance cap for subcategories whose isNMC is False. The enhanced-benefit check
''' takes one of two paths, a character-by-character comparison when Base1EHC is a v or a Picklist
''' comparison otherwise. Both paths turn flagged positions into messages by matching them to
''' SubCat.ehcOrder. The ValidateLimit helpers let subclasses apply their own coinsurance and copay
''' caps, against stored field values or against a DataRow.
''' </summary>
Public MustInherit Class clsBaseCategory
    ''' <summary>
    ''' Declared as Object because it holds either a Picklist or a v, and CheckEHC and AllEhcs
    ''' branch on which one it is.
    ''' </summary>
    Protected Property Base1EHC As Object
    Protected Property NotesField As v
    ''' <summary>
    ''' Fields compared against Base1EHC; ValidateCostSharing skips the enhanced-benefit check when
    ''' this is Nothing or empty.
    ''' </summary>
    Protected Property _ehcFields As v()
    Protected ReadOnly Property NumNMCCats As Integer
        Get
            ' The Count guard only short-circuits, because an empty list gives zero either way;
            ' this plus NumMCCats always equals subCats.Count.
            If subCats.Count > 0 Then
                Return subCats.Where(Function(x) x.isNMC).Count
            Else
                Return 0
            End If
        End Get
    End Property
    Protected ReadOnly Property NumMCCats As Integer
        Get
            If subCats.Count > 0 Then
                Return subCats.Where(Function(x) x.isNMC = False).Count
            Else
                Return 0
            End If
        End Get
    End Property
    ''' <summary>
    ''' Base1EHC comes first, followed by every _ehcFields entry. If Base1EHC is neither a Picklist
    ''' nor a v, only _ehcFields are returned. _ehcFields must be assigned, since AddRange throws on
    ''' Nothing.
    ''' </summary>
    Protected ReadOnly Property AllEhcs() As v()
        Get
            Dim t As New List(Of v)
            If TypeOf Base1EHC Is Picklist Then
                ' A Picklist is turned back into its field through eVar of its fieldname so it
                ' fits the list of v.
                t.Add(eVar(CType(Base1EHC, Picklist).fieldname))
            ElseIf TypeOf Base1EHC Is v Then
                t.Add(CType(Base1EHC, v))
            End If
            t.AddRange(_ehcFields)
            Return t.ToArray
        End Get
    End Property
    ''' <summary>
    ''' One sub-category of the benefit: its position in enhanced-benefit strings, its lookup key
    ''' and the fields that hold its cost-sharing values.
    ''' </summary>
    Public Class SubCat
#Region " Variables "
        ''' <summary>
        ''' Index into the expanded Base 1 string and into picklist comparison results; the
        ''' validators look up a title by matching a flagged index to this value.
        ''' </summary>
        Public ehcOrder As Integer
        Public catEnum As basCategoryLookup.c
        Private _subCatTitle As String
        Private _pickListID As String
        Public isNMC As Boolean
        ''' <summary>
        ''' Field identifiers, not values; validators read them through GetValidateValue or use eVar
        ''' of them as DataRow column names.
        ''' </summary>
        Public coinsMin As v
        Public coinsMax As v
        Public copayMin As v
        Public copayMax As v
        Public notesField As v
#End Region
#Region " Properties "
        Public Property SubCatTitle() As String
            Get
                ' The title is looked up once from catEnum and cached, so changing catEnum
                ' afterwards does not change the title.
                If String.IsNullOrEmpty(_subCatTitle) Then _subCatTitle = basCategoryLookup.Title(catEnum)
                ' With isNMC False and a looked-up title of "Dental", the getter returns
                ' "Medicare-covered Dental". A title already containing "Medicare" is returned
                ' unchanged, which keeps the prefix from being added twice. The setter stores the
                ' raw text and the prefix is applied on every read.
                If isNMC OrElse _subCatTitle.Contains("Medicare") Then Return _subCatTitle
                Return String.Format("Medicare-covered {0}", _subCatTitle)
            End Get
            Set(ByVal value As String)
                _subCatTitle = value
            End Set
        End Property
        Public Property pickListID() As String
            Get
                ' A nonzero catEnum fills an empty ID from the lookup. A zero catEnum leaves an
                ' empty ID as is. Nothing becomes String.Empty, so the getter never returns
                ' Nothing.
                If CInt(catEnum) <> 0 AndAlso String.IsNullOrEmpty(_pickListID) Then
                    _pickListID = basCategoryLookup.ID(catEnum)
                ElseIf IsNothing(_pickListID) Then
                    _pickListID = String.Empty
                End If
                Return _pickListID
            End Get
            Set(ByVal value As String)
                _pickListID = value
            End Set
        End Property
#End Region
    End Class
    ''' <summary>
    ''' Public and created empty by the constructor; subclasses add the entries that every validator
    ''' here iterates.
    ''' </summary>
    Public subCats As List(Of SubCat)
#Region " Constructor "
    Protected Sub New()
        subCats = New List(Of SubCat)
    End Sub
#End Region
    ''' <summary>
    ''' Takes a string of length equal to the number of NMC categories, and
    ''' transforms it to the same length as the total number of categories.
    ''' Also includes a zero before non-NMC values, which will have special meaning
    ''' ('This benefit is not covered by Medicare').
    ''' </summary>
    ''' <remarks>This is used for comparing Base 1 to Base 2 or 3</remarks>
    Private Function TransformBase1String(ByVal base1val As String) As String
        ' A blank Base 1 value becomes one "0" per NMC category, which reads as nothing selected.
        Dim retStr As String = If(String.IsNullOrEmpty(base1val),
            New String("0", NumNMCCats), base1val)
        ' The MC placeholders go at index 1, so retStr needs at least one character when NumMCCats
        ' is above zero. For example, with 3 NMC and 2 MC categories, "101" becomes "16601" and
        ' blank becomes "06600", five characters, one per subcategory.
        Return If(NumMCCats > 0, retStr.Insert(1, New String("6", NumMCCats)), retStr)
    End Function
    ''' <summary>
    ''' Type here should always be either a v (Pbp_B1a or Pbp_B1c) or a
    ''' Picklist (the only ones with more than 12 cats)
    ''' </summary>
    Protected Friend Sub CheckEHC(ByRef locvars As Microsoft.VisualBasic.Collection, ByRef ErrorCollection As Collection)
        ' Only the runtime type of Base1EHC picks the path; a v or any other value goes to the
        ' checkbox comparison.
        If TypeOf Base1EHC Is Picklist Then
            ValidatePicklists(locvars, ErrorCollection)
        Else
            ValidateCheckBoxes(locvars, ErrorCollection)
        End If
    End Sub
    Private Sub ValidateCheckBoxes(ByRef locvars As Microsoft.VisualBasic.Collection, ByRef ErrorCollection As Collection)
        'take lookup string of length = cats in section (Base1EHC is always in Ben1, one less than # of cats), and convert it in to all cats
        Dim Base1CheckBoxString As String = Trim(CStr(basPBPValidate.GetValidateValue(Base1EHC)))
        ' After expansion the string is as long as subCats, so index x lines up with
        ' SubCat.ehcOrder.
        Base1CheckBoxString = TransformBase1String(Base1CheckBoxString)
        For Each ehc As v In _ehcFields
            Dim InvalidIndexes As New List(Of Integer)
            Dim ehcString As String = basPBPValidate.GetValidateValue(ehc)
            If Not String.IsNullOrEmpty(ehcString) Then
                Try
                    ' These three fields get a "6" at index 1 so their strings line up with the
                    ' expanded Base 1 string. "6" never equals "1", so that position can never be
                    ' flagged.
                    If ehc = v.PBP_B18B_COINS_EHC _
                        Or ehc = v.PBP_B18B_COPAY_EHC _
                        Or ehc = v.PBP_B17B_INDV_MAXPLAN_BENDESC Then
                        'Hack for b11/b2018b: In 2011, not asking plans that can for partial stay.
                        ehcString = ehcString.Insert(1, "6")
                    End If
                    If Not Base1CheckBoxString.Length = ehcString.Length Then Debug.Write("hold")
                    ' A position is invalid only when Base 1 has "0" and this field has "1". With
                    ' Base 1 "16601" and field "10011", only index 3 is flagged. "6" positions in
                    ' Base 1 never flag anything, because the test is for "0". The loop runs to
                    ' the Base 1 length, so a shorter field string throws and ends in the Catch
                    ' message.
                    For x As Integer = 0 To Base1CheckBoxString.Length - 1
                        'this should be x, not ehcOrder Hack
                        If CStr(Base1CheckBoxString.Chars(x)) = "0" And CStr(ehcString.Chars(x)) = "1" Then
                            InvalidIndexes.Add(x)
                        End If
                    Next
                Catch
                    Share.MsgBox("Error validating checkbox data")
                End Try
                If InvalidIndexes.Count > 0 Then
                    For Each x As Integer In InvalidIndexes
                        ' FirstOrDefault yields Nothing when no subcategory has this ehcOrder, and
                        ' the empty check then skips the message.
                        Dim s As String = (From ss As SubCat In subCats Where ss.ehcOrder = x Select ss.SubCatTitle).FirstOrDefault
                        If Not String.IsNullOrEmpty(s) Then
                            Fill_Warn_Array(locvars, eVar(ehc), String.Format("{0} cannot be selected unless the enhanced benefit is also selected on Base 1.",
                                                                         s),
                                                            "ERROR", ErrorCollection)
                        End If
                    Next
                End If
            End If
        Next
    End Sub
    Private Sub ValidatePicklists(ByRef locvars As Microsoft.VisualBasic.Collection, ByRef ErrorCollection As Collection)
        For Each ehc As v In _ehcFields
            ' Each enhanced-benefit field is wrapped as its own Picklist so its BitString can be
            ' compared against the Base 1 picklist.
            Dim pickList As New Picklist(ehc)
            'Not really expecting any results here, because we've already
            'validated EHCs. But not B-11 or B-2018A.

            'A cat can always be selected in pl1, unless that cat is also in pl3.
            '2018A and 2018B wil be 2 picklists.
            'A cat can always be selected in 2018A, unless that cat is selected in 2018B.
            Dim InvalidIndexes As New List(Of Integer)(CType(Base1EHC, Picklist).Compare(pickList.BitString))
            ' The indices returned by Compare are treated like the checkbox positions and are
            ' mapped to titles through ehcOrder. The message names the picklist's ListType so the
            ' user can tell which list is at fault.
            If InvalidIndexes.Count > 0 Then
                For Each x As Integer In InvalidIndexes
                    Dim s As String = (From ss As SubCat In subCats Where ss.ehcOrder = x Select ss.SubCatTitle).FirstOrDefault
                    If Not String.IsNullOrEmpty(s) Then
                        Fill_Warn_Array(locvars, eVar(pickList.fieldname), String.Format("{0} cannot be selected in the {1} picklist unless it is also selected on Base 1.", s, pickList.ListType), "ERROR", ErrorCollection)
                    End If
                Next
            End If
        Next
    End Sub
    Public Sub ValidateCostSharing(ByRef locvars As Microsoft.VisualBasic.Collection, ByRef errorcollection As Microsoft.VisualBasic.Collection, section As String)
        ' A True result from an override ends validation here, skipping the enhanced-benefit,
        ' range and coinsurance-cap checks.
        If AdditionalChecks(locvars, errorcollection, section) Then Exit Sub
        ' The enhanced-benefit check runs before the range checks, so its errors are added to the
        ' collection first.
        If Not IsNothing(_ehcFields) AndAlso _ehcFields.Count > 0 Then CheckEHC(locvars, errorcollection)
        ' After the range checks, the 50 percent cap is applied only if at least one subcategory
        ' has isNMC False.
        ValidateGeneralCostSharing(locvars, errorcollection, section)
        'Medicare-covered stuff in the Benefits and MOOP section
        If subCats.Any(Function(x) x.isNMC = False) Then ValidateMedicareCoveredCoinsurance(locvars, errorcollection)
    End Sub
    ''' <summary>
    ''' Checks a single subcategory's ranges only; it does not run AdditionalChecks, the
    ''' enhanced-benefit check or the coinsurance cap.
    ''' </summary>
    Public Sub ValidateCostSharing(ByRef locvars As Microsoft.VisualBasic.Collection, ByRef errorcollection As Microsoft.VisualBasic.Collection, section As String, cat As SubCat)
        basPBPValidate.CostShareRangeValidation(cat, locvars, errorcollection, section)
    End Sub
    Public Sub ValidateGeneralCostSharing(ByRef locvars As Microsoft.VisualBasic.Collection, ByRef errorcollection As Microsoft.VisualBasic.Collection, section As String)
        For Each cat As SubCat In subCats
            basPBPValidate.CostShareRangeValidation(cat, locvars, errorcollection, section)
        Next
    End Sub
    Private Sub ValidateMedicareCoveredCoinsurance(ByRef locvars As Microsoft.VisualBasic.Collection, ByRef errorcollection As Microsoft.VisualBasic.Collection)
        ' Only subcategories with isNMC False are capped, and only their coinsMax field is read.
        Dim subCatList As List(Of SubCat) = (From cat As SubCat In subCats
                                            Where cat.isNMC = False).ToList
        If subCatList.Count > 0 Then
            For Each cat As SubCat In subCatList
                ' Val reads leading digits and gives 0 for blank text, so an empty field passes,
                ' "55.5" is flagged and "60%" is read as 60.
                If Val(basPBPValidate.GetValidateValue(cat.coinsMax)) > 50 Then
                    Fill_Warn_Array(locvars, cat.coinsMax, String.Format("Per CMS policy, a plan cannot have a {0} coinsurance greater than {1}%.", _
                                                                         cat.SubCatTitle, 50),
                                                            "ERROR", errorcollection)
                End If
            Next
        End If
    End Sub
    Protected Friend Sub ValidateLimitCoins(ByVal fieldName As v, ByVal limit As Integer, ByVal catTitle As String, ByRef locvars As Microsoft.VisualBasic.Collection, ByRef errorcollection As Microsoft.VisualBasic.Collection, Optional ByVal dbVal As String = Nothing)
        ' In Visual Basic, comparing a String to Nothing with = is also True for "", so an empty
        ' dbVal falls back to the stored field value just as an omitted one does.
        Dim value As String = If(dbVal = Nothing, basPBPValidate.GetValidateValue(fieldName), dbVal)
        If Val(value) > limit Then
            Fill_Warn_Array(locvars, fieldName, String.Format("Per CMS policy, a plan cannot have a {0} coinsurance greater than {1}%.", _
                                                                 catTitle, limit),
                                                    "ERROR", errorcollection)
        End If
    End Sub
    Protected Friend Sub ValidateLimitCopay(ByVal fieldName As v, ByVal limit As Integer, ByVal catTitle As String, ByRef locvars As Microsoft.VisualBasic.Collection, ByRef errorcollection As Microsoft.VisualBasic.Collection, Optional ByVal dbVal As String = Nothing)
        ' The same fallback as in the coinsurance version: a blank or omitted dbVal means the
        ' stored value of fieldName is checked against the dollar limit.
        Dim value As String = If(dbVal = Nothing, basPBPValidate.GetValidateValue(fieldName), dbVal)
        If Val(value) > limit Then
            Fill_Warn_Array(locvars, fieldName, String.Format("Per CMS policy, a plan cannot have a {0} copayment greater than ${1}.", _
                                                                 catTitle, limit),
                                                    "ERROR", errorcollection)
        End If
    End Sub
    Protected Friend Sub ValidateLimitCoins(ByVal limit As Integer, ByRef locvars As Collection, ByRef errorcollection As Collection, Optional ByVal catId As String = Nothing)
        ' The subcategory is chosen by matching catId to pickListID. Without a catId, the only
        ' subcategory is used, which works only when subCats has exactly one entry.
        Dim cat As New SubCat
        If Not String.IsNullOrEmpty(catId) Then
            cat = (From c As SubCat In subCats
                   Where c.pickListID = catId
                   Select c).FirstOrDefault
        ElseIf subCats.Count = 1 Then
            cat = subCats(0)
        Else
            Debug.Write("oh crap")
        End If
        Dim min As String = basPBPValidate.GetValidateValue(cat.coinsMin)
        Dim max As String = basPBPValidate.GetValidateValue(cat.coinsMax)
        ' Min is tested first and ElseIf stops there, so when both values exceed the limit only
        ' the min field gets an error.
        If Val(min) > limit Then
            Fill_Warn_Array(locvars, cat.coinsMin, String.Format("Per CMS policy, a plan cannot have a {0} coinsurance greater than {1}%.", _
                                                                 cat.SubCatTitle, limit),
                                                    "ERROR", errorcollection)
        ElseIf Val(max) > limit Then
            Fill_Warn_Array(locvars, cat.coinsMax, String.Format("Per CMS policy, a plan cannot have a {0} coinsurance greater than {1}%.", _
                                                                     cat.SubCatTitle, limit),
                                                        "ERROR", errorcollection)
        End If
    End Sub
    Protected Friend Sub ValidateLimitCopay(ByVal limit As Integer, ByRef locvars As Collection, ByRef errorcollection As Collection, Optional ByVal catId As String = Nothing)
        ' Subcategory selection works as in the coinsurance overload: catId matched to pickListID,
        ' otherwise the single subcategory.
        Dim cat As New SubCat
        If Not String.IsNullOrEmpty(catId) Then
            cat = (From c As SubCat In subCats
                   Where c.pickListID = catId
                   Select c).FirstOrDefault
        ElseIf subCats.Count = 1 Then
            cat = subCats(0)
        Else
            Debug.Write("oh crap")
        End If
        Dim min As String = basPBPValidate.GetValidateValue(cat.copayMin)
        Dim max As String = basPBPValidate.GetValidateValue(cat.copayMax)
        ' As with coinsurance, a min over the limit is reported alone even when max is also over.
        If Val(min) > limit Then
            Fill_Warn_Array(locvars, cat.copayMin, String.Format("Per CMS policy, a plan cannot have a {0} copayment greater than ${1}.", _
                                                                 cat.SubCatTitle, limit),
                                                    "ERROR", errorcollection)
        ElseIf Val(max) > limit Then
            Fill_Warn_Array(locvars, cat.copayMax, String.Format("Per CMS policy, a plan cannot have a {0} copayment greater than ${1}.", _
                                                                 cat.SubCatTitle, limit),
                                                    "ERROR", errorcollection)
        End If
    End Sub
    ''' <summary>
    ''' This DataRow variant appends text to errMsg instead of filling the error collection. The
    ''' columns are named by eVar of the subcategory's coinsurance fields.
    ''' </summary>
    Protected Friend Sub ValidateLimitCoins(ByVal limit As Integer, ByVal dr As DataRow, ByRef errMsg As String, Optional ByVal catId As String = Nothing)
        Dim cat As New SubCat
        If Not String.IsNullOrEmpty(catId) Then
            cat = (From c As SubCat In subCats
                   Where c.pickListID = catId
                   Select c).FirstOrDefault
        ElseIf subCats.Count = 1 Then
            cat = subCats(0)
        Else
            Debug.Write("oh crap")
        End If
        Dim min As String = dr(eVar(cat.coinsMin)).ToString
        Dim max As String = dr(eVar(cat.coinsMax)).ToString
        ' Either bound over the limit adds one message followed by a newline, so a single call
        ' appends at most one line.
        If Val(min) > limit Or Val(max) > limit Then
            errMsg &= String.Format("Per CMS policy, a plan cannot have a {0} coinsurance greater than {1}%.",
                                     cat.SubCatTitle, limit) & vbNewLine
        End If
    End Sub
    ''' <summary>
    ''' The same as the coinsurance DataRow check, but it reads the copay columns and reports the
    ''' limit in dollars.
    ''' </summary>
    Protected Friend Sub ValidateLimitCopay(ByVal limit As Integer, ByVal dr As DataRow, ByRef errMsg As String, Optional ByVal catId As String = Nothing)
        Dim cat As New SubCat
        If Not String.IsNullOrEmpty(catId) Then
            cat = (From c As SubCat In subCats
                   Where c.pickListID = catId
                   Select c).FirstOrDefault
        ElseIf subCats.Count = 1 Then
            cat = subCats(0)
        Else
            Debug.Write("oh crap")
        End If
        Dim min As String = dr(eVar(cat.copayMin)).ToString
        Dim max As String = dr(eVar(cat.copayMax)).ToString
        If Val(min) > limit Or Val(max) > limit Then
            errMsg &= String.Format("Per CMS policy, a plan cannot have a {0} copayment greater than ${1}.",
                                     cat.SubCatTitle, limit) & vbNewLine
        End If
    End Sub
    ''' <summary>
    ''' The value comes from the column named by fieldname rather than from the subcategory's
    ''' fields. The subcategory is used only for the title in the message.
    ''' </summary>
    Protected Friend Sub ValidateLimitCopayByField(ByVal fieldname As String, ByVal limit As Integer, ByVal dr As DataRow, ByRef errMsg As String, Optional ByVal catId As String = Nothing)
        Dim cat As New SubCat
        If Not String.IsNullOrEmpty(catId) Then
            cat = (From c As SubCat In subCats
                   Where c.pickListID = catId
                   Select c).FirstOrDefault
        ElseIf subCats.Count = 1 Then
            cat = subCats(0)
        Else
            Debug.Write("oh crap")
        End If
        Dim value As String = dr(fieldname).ToString
        If Val(value) > limit Then
            errMsg &= String.Format("Per CMS policy, a plan cannot have a {0} copayment greater than ${1}.", _
                                    cat.SubCatTitle, limit) & vbNewLine
        End If
    End Sub
    ''' <summary>
    ''' Hook for subclasses. The base version returns False, so ValidateCostSharing runs every
    ''' standard check unless an override returns True.
    ''' </summary>
    Protected Friend Overridable Function AdditionalChecks(ByVal locvars As Microsoft.VisualBasic.Collection, ByRef errorcollection As Microsoft.VisualBasic.Collection, section As String) As Boolean
        Return False
    End Function
End Class
