' Base variable extended with per-field screen settings: display name, tier filter text, notes and
' optional flags, disabled and read-only state, id and field length.
Option Strict Off
Option Explicit On

Public Class clsscreensetvars
    Inherits clsBaseVariable

    Public fieldname_display As String
    Public custom_tier_where As String
    Public custom_tier_where_id_fieldname As String

    Public may_require_notes As Boolean

    Public screenname As String
    Public disabled As Boolean
    Public svReadOnly As Boolean

    Public isoptional As Boolean

    Public notes As Boolean

    Public id As String

    Public fieldlen As String

End Class
