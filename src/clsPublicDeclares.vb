''' <summary>
''' Shared application state held as public fields: connection strings, the current contract, plan
''' and segment, identifiers and override tables for the data-entry screen, form references, user
''' settings and tier read-only flags. Apart from their initial values, nothing here sets or checks
''' these fields. The two listbox switch fields start at 10, and the two cost tier strings and
''' ValidateMultipledataset start as Nothing. GenericWhere builds a WHERE clause on QID from
''' public_de_qid each time it is read, so it always reflects the latest value.
''' </summary>
Public Class clsPublicDeclares
    Public pbpplansconn As String
    Public Original_PBP_A_BEN_COV As String

    Public segment_id As String
    Public accessoptions As clsAccessibility
    Public tier As Boolean
    Public stepup As Boolean
    Public vbidPartC As Boolean
    Public contract_id As String
    Public plan_id As String
    Public plan_type As String
    Public public_manual As Boolean
    Public public_de_colorson As Boolean
    Public public_de_screensetname As String
    Public public_de_screenname As String
    Public public_screentitle As String
    Public public_de_squishid As String
    Public public_de_qid As String
    Public public_de_OPTID As String
    Public public_de_overridetable As String
    Public public_de_overridetable_set As String
    Public public_de_overridetable_sql As String
    Public public_validate_de_overridetable As String
    Public public_validate_de_overridetable_set As String
    Public public_validate_de_overridetable_sql As String
    Public public_de_dataconn As String
    Public public_de_vbidconn As String
    Public switch_edittype1_listbox As Integer = 10
    Public switch_edittype2_listbox As Integer = 10
    Public paintvertical As Boolean
    Public Original_PBP_C_POS_BENDESC_AMO As String
    Public Original_Standard_Bid_B_flag As String
    Public Original_Standard_Bid_C_flag As String
    Public Original_Standard_Bid_D_flag As String
    Public pubpassword As String
    Public pubdata_entry_time As String

    Public have_displayed_warning_popup As Boolean
    Public errorflag As Boolean

    Public pubmenuchoice As Integer
    Public startDataEntryflag As Boolean
    Public ghelpfile As String
    Public gapppath As String
    Public currentform As Windows.Forms.Form
    Public pubcallingform As Windows.Forms.Form
    Public pubuserid As String
    Public pubviewonly As Boolean
    Public ReadOnly Property GenericWhere() As String
        Get
            Return String.Format("WHERE QID = '{0}'", public_de_qid)
        End Get
    End Property
    Public ValidateMultipledataset As System.Data.DataSet = Nothing
    Public ValidateMultipledatasetWhere As String
Public ValidateMultipledatasetPcfile As String
Public UseValidateMultipleRecordset As Boolean
Public newfontsize As Integer

    Public ReadOnly_PreICL_Tier As Boolean
    Public ReadOnly_Gap_Tier As Boolean
    Public ReadOnly_OOPT_Tier As Boolean
    Public ReadOnly_Cost_OOPT_Tier As String = Nothing
    Public ReadOnly_Cost_GAP_Tier As String = Nothing
    Public ReadOnly_Excluded_OOPT_Tier As Boolean
    Public ReadOnly_Excluded_PreICL_Tier As Boolean
    Public rx_current_tier_id As String
    Public rx_current_tier_id_fieldname As String
End Class
