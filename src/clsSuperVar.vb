''' <summary>
''' Extends the base variable with per-field display and validation state: value, titles, enabled
''' and read-only flags, format, lookup, warning text, tab order, position and size, visibility,
''' tooltip, tier filter text, and minimum and maximum bounds with a message. The nested clsLookup
''' pairs a govalue with a golookup string.
''' </summary>
Public Class clsSuperVar
    Inherits clsBaseVariable

    Public value As String
	Public shorttitle As String
	Public disabled As Boolean
    Public svreadonly As Boolean
    Public mandatory As Boolean
    Public dataformat As String
    Public lookup As ICollection

	Public validation_warning_message As String
	Public warning_must_be_fixed As Boolean
	Public action_triggered As Boolean
	Public tabindex As Integer


    Public additional_properties As String
	Public additional_item_to_ignore As Boolean
	Public top As Long
	Public left As Long
	Public height As Long
	Public width As Long

    Public invisible As Boolean
	Public invisible_label As String
	Public list_display_option As Boolean

	Public fieldname_display As String
    Public fieldname_tooltip As String

    Public custom_tier_where As String
	Public custom_tier_where_id_fieldname As String

	Public invisible_text As String
	Public ValueEnglish As String
    Public minimum As String
    Public maximum As String
    Public minmax_message As String
    Public medicare_covered_outnetwork_max As String
    Public medicare_covered_innetwork_max As String

    Public Class clsLookup
        Public govalue As String
        Public golookup As String
    End Class
End Class
