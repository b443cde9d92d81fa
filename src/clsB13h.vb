''' <summary>
''' Builds and validates the B13h add-on service subcategories. The constructor creates 14 fixed
''' services and then 38 user-named other services, numbered 1 to 52 through ehcOrder and catEnum.
''' It fetches each service's cost, patient-pay and limit fields by composing field names from its
''' add-on tag. AdditionalChecks runs the shared EHC and cost-sharing checks, then adds B13h rules
''' on other-service names, services listed for both limits, paired pay amounts and limit units. It
''' finds the other services by index, so it depends on the fixed-then-other order in subCats.
''' </summary>
Public Class clsB13h
    Inherits clsBaseCategory

    Public Sub New()
        Dim x As Integer
        Dim xSubCat As Subcat13h

        NotesField = v.PBP_B13H_NOTES


        Base1EHC = New Picklist(v.PBP_B13H_ADDL_SERVICES)

        _ehcFields = {
            v.PBP_B13H_LIMIT_SERVICES,
            v.PBP_B13H_MAXPLAN_SERVICES,
            v.PBP_B13H_WAIVER,
            v.PBP_B13H_PAYAMT,
            v.PBP_B13H_ADD_SRVCS_COINS_ITEMS,
            v.PBP_B13H_ADD_SRVCS_COPAY_ITEMS,
            v.PBP_B13H_AUTH_SERVICES,
            v.PBP_B13H_REF_SERVICES
        }

        ' add the fixed EHC's first  b13h1 - b13h14
        Dim stag() As String = {Nothing, "EPSDT", "TCCPW", "FBCS", "RCS", "FPS", "NHS", "HCBS", "PCS", "SDPAS", "PDNS", "CM_LTC", "IMDS", "ICFMRS", "CM"}
        ' Index 0 of stag is a Nothing placeholder, so the tags sit at 1 to 14 and x serves as
        ' both loop index and ehcOrder. For example, x = 3 gives tag FBCS, catEnum from "B13h3"
        ' and field PBP_B13H_COINS_FBCS_MIN.
        Dim upper As Integer = UBound(stag)
        For x = 1 To upper
            xSubCat = New Subcat13h With {.ehcOrder = x, .catEnum = basCategoryLookup.ToEnum("B13h" & x), .isNMC = True}
            xSubCat.addOn = stag(x)
            xSubCat.coinsMin = eVar($"PBP_B13H_COINS_{xSubCat.addOn}_MIN")
            xSubCat.coinsMax = eVar($"PBP_B13H_COINS_{xSubCat.addOn}_MAX")
            xSubCat.copayMin = eVar($"PBP_B13H_COPAY_{xSubCat.addOn}_MIN")
            xSubCat.copayMax = eVar($"PBP_B13H_COPAY_{xSubCat.addOn}_MAX")
            xSubCat.MinPatientPayAmount = eVar($"PBP_B13H_PAYAMT_{xSubCat.addOn}_MIN")
            xSubCat.MaxPatientPayAmount = eVar($"PBP_B13H_PAYAMT_{xSubCat.addOn}_MAX")

            ' additional values for limit section
            'PBP_B13H_LIMIT_UNIT_NUM_
            'PBP_B13H_LIMIT_UNIT_PER_
            'PBP_B13H_LIMIT_UNIT_TYPE_
            '<!-- Choose addOn abbreviation.   -->
            '<!-- In the Access database the abbreviation of the addOn is not   -->
            '<!-- always consistent for each addOn.    -->
            Dim loc As String
            loc = xSubCat.addOn
            ' The limit fields use shorter tags for two services: CM_LTC becomes CM_LT and ICFMRS
            ' becomes ICFMR here. The cost and pay-amount fields above keep the full tag.
            If loc = "CM_LTC" Then
                loc = "CM_LT"
            ElseIf loc = "ICFMRS" Then
                loc = "ICFMR"
            End If
            xSubCat.LimitUnitType = eVar($"PBP_B13H_LIMIT_UNIT_TYPE_{loc}")
            xSubCat.LimitValue = eVar($"PBP_B13H_LIMIT_UNIT_NUM_{loc}")
            xSubCat.LimitPeriodicity = eVar($"PBP_B13H_LIMIT_UNIT_PER_{loc}")

            xSubCat.notesField = Me.NotesField
            subCats.Add(xSubCat)
        Next

        ' add the other EHCs
        Dim y As Integer
        ' Numbering continues after the 14 fixed services. For example, y = 1 gives ehcOrder 15,
        ' catEnum from "B13h15" and tag OTHER1, and y = 38 gives number 52.
        For y = 1 To 38 'the number of "other" add-ons
            xSubCat = New Subcat13h With {.ehcOrder = 14 + y}
            xSubCat.catEnum = basCategoryLookup.ToEnum("B13h" & xSubCat.ehcOrder)
            xSubCat.isNMC = True
            xSubCat.addOn = $"OTHER{y}"
            xSubCat.coinsMin = eVar($"PBP_B13H_COINS_OTHER{y}_MIN")
            xSubCat.coinsMax = eVar($"PBP_B13H_COINS_OTHER{y}_MAX")
            xSubCat.copayMin = eVar($"PBP_B13H_COPAY_OTHER{y}_MIN")
            xSubCat.copayMax = eVar($"PBP_B13H_COPAY_OTHER{y}_MAX")
            xSubCat.OtherName = eVar($"PBP_B13H_ADDL_SERVICE_{xSubCat.addOn}")
            xSubCat.MinPatientPayAmount = eVar($"PBP_B13H_PAYAMT_{xSubCat.addOn}_MIN")
            xSubCat.MaxPatientPayAmount = eVar($"PBP_B13H_PAYAMT_{xSubCat.addOn}_MAX")

            ' additional values for limit section
            'PBP_B13H_LIMIT_UNIT_NUM_
            'PBP_B13H_LIMIT_UNIT_PER_
            'PBP_B13H_LIMIT_UNIT_TYPE_
            Dim loc As String
            loc = xSubCat.addOn
            ' Limit field names abbreviate the tag, so OTHER12 becomes OTH12, as in
            ' PBP_B13H_LIMIT_UNIT_NUM_OTH12.
            loc = loc.Replace("OTHER", "OTH")
            xSubCat.LimitUnitType = eVar($"PBP_B13H_LIMIT_UNIT_TYPE_{loc}")
            xSubCat.LimitValue = eVar($"PBP_B13H_LIMIT_UNIT_NUM_{loc}")
            xSubCat.LimitPeriodicity = eVar($"PBP_B13H_LIMIT_UNIT_PER_{loc}")

            xSubCat.notesField = Me.NotesField
            subCats.Add(xSubCat)

        Next

    End Sub
    ''' <summary>
    ''' Findings are recorded into errorcollection through Fill_Warn_Array. The function returns
    ''' True whether or not anything was recorded, and an exception at any step shows a message and
    ''' skips the remaining checks.
    ''' </summary>
    Protected Friend Overrides Function AdditionalChecks(ByVal locvars As Collection, ByRef errorcollection As Collection, ByVal section As String) As Boolean

        ' I'm not validating the add-on names for NMC. 
        '      There are two choices for B13h fixed items:
        '    Pick from the list of standard services
        '    Choose the other version and type in your own add-on. In this case you
        '    would not be required to provide the minimum copay or minimum coinsurance for NMCS.

        Dim x As Integer

        Try
            ' PBP_B13H covers a lot of ground - look at yes no mandatory conditions
            ' esp 3,4 and 5

            CheckEHC(locvars, errorcollection)

            ValidateGeneralCostSharing(locvars, errorcollection, section)


            Dim xSubCat As Subcat13h

            For x = 1 To 38 'number of other add-ons
                ' 52 - (38 - x) - 1 reduces to 13 + x, so x = 1 reads index 14 and x = 38 reads
                ' index 51. This matches the other services only while subCats holds the 14 fixed
                ' entries at indexes 0 to 13 followed by the 38 others.
                xSubCat = subCats(52 - (38 - x) - 1)
                'validate names of "Other" services
                'B13h - name isn't blank and > 2
                If Trim(GetValidateValue(xSubCat.OtherName)) <> Nothing Then
                    ' Blank names are skipped, since VB compares Nothing as an empty string. The
                    ' length is taken untrimmed, so "AB" is an error while " A " counts as 3 and
                    ' passes.
                    If Len(GetValidateValue(xSubCat.OtherName)) <= 2 Then
                        Fill_Warn_Array(locvars, xSubCat.OtherName, $"The Other {x} name of service must be more than 2 characters.", "ERROR", errorcollection, Nothing)
                    End If
                End If
            Next


            ' The overlap check runs only when both answers are "1". The & "" turns a Nothing
            ' value into an empty string before Trim.
            If Trim(GetValidateValue(v.PBP_B13H_LIMIT_YN) & "") = "1" And Trim(GetValidateValue(v.PBP_B13H_MAXPLAN_YN) & "") = "1" Then
                Dim OverlapList = New List(Of Integer)(New Picklist(v.PBP_B13H_LIMIT_SERVICES).CompareSame(New Picklist(v.PBP_B13H_MAXPLAN_SERVICES).BitString))

                If OverlapList.Count > 0 Then

                    For Each b In OverlapList

                        ' Each overlapping value is matched against ehcOrder, so 15 finds OTHER1.
                        ' A value with no matching subcategory, or one with an empty title,
                        ' produces no message.
                        Dim elemName = (From x1 In subCats Where x1.ehcOrder = b Select x1.SubCatTitle).FirstOrDefault()

                        If Not String.IsNullOrEmpty(elemName) Then

                            Fill_Warn_Array(locvars, v.PBP_B13H_LIMIT_SERVICES, Trim(elemName) & " cannot be selected for both the Additional Services limit and Additional Services Maximum Plan Benefit services.", "ERROR", errorcollection, Nothing)

                        End If

                    Next

                End If


            End If

            ' if one patient pay amount is provided, the other must exist
            For Each xSubCat In subCats
                ' Every subcategory, fixed or other, needs both patient-pay amounts or neither,
                ' and the error is attached to the missing one.
                If GetValidateValue(xSubCat.MinPatientPayAmount) = "" And GetValidateValue(xSubCat.MaxPatientPayAmount) <> "" Then
                    Fill_Warn_Array(locvars, xSubCat.MinPatientPayAmount, "A minimum patient pay amount must be entered if a maximum amount is entered.", "ERROR", errorcollection, Nothing)
                ElseIf GetValidateValue(xSubCat.MinPatientPayAmount) <> "" And GetValidateValue(xSubCat.MaxPatientPayAmount) = "" Then
                    Fill_Warn_Array(locvars, xSubCat.MaxPatientPayAmount, "A maximum patient pay amount must be entered if a minimum amount is entered.", "ERROR", errorcollection, Nothing)
                End If

                If basPBPShare.Equals(GetValidateValue(xSubCat.LimitUnitType), {"1", "2"}) AndAlso basPBPShare.Equals(GetValidateValue(xSubCat.LimitPeriodicity), {"5"}) Then
                    Fill_Warn_Array(locvars, xSubCat.LimitUnitType, $"The periodicity ""Every Session/Visit"" cannot be selected when the units ""Sessions"" or ""Visits"" are selected.", "ERROR", errorcollection, Nothing)
                End If

                ' Val reads leading digits and gives 0 for an empty or non-numeric value. So a
                ' limit of "25" fails, while "24" or an empty value passes.
                If basPBPShare.Equals(GetValidateValue(xSubCat.LimitUnitType), {"3"}) AndAlso basPBPShare.Equals(GetValidateValue(xSubCat.LimitPeriodicity), {"1"}) AndAlso Val(GetValidateValue(xSubCat.LimitValue)) > 24 Then
                    Fill_Warn_Array(locvars, xSubCat.LimitValue, $"If a service is limited by ""Hours"" with a periodicity of ""Every Day,"" the value of that limit cannot be greater than 24 hours.", "ERROR", errorcollection, Nothing)
                End If
            Next

        Catch ex As Exception
            Share.MsgBox("Error validating B13: H559x")
        End Try

        AdditionalChecks = True
    End Function


    ''' <summary>
    ''' Extends SubCat with each service's patient-pay, limit and other-name fields, plus the add-on
    ''' tag used to compose their field names.
    ''' </summary>
    Protected Friend Class Subcat13h
        Inherits SubCat
        Public LimitUnitType As v
        Public LimitValue As v
        Public LimitPeriodicity As v
        Public OtherName As v
        Public MinPatientPayAmount As v
        Public MaxPatientPayAmount As v
        ''' <summary>
        ''' Holds the full tag, such as FBCS or OTHER7, not the shortened form used for the limit
        ''' fields.
        ''' </summary>
        Public addOn As String ' the letter code of the addon
    End Class
End Class
