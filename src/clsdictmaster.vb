' Base variable plus an rx tier id and the fieldname to save under.
Option Strict Off
Option Explicit On

Public Class clsdictmaster
	Inherits clsBaseVariable
	Public rx_tier_id As String
    Public rx_SaveFieldname As String
End Class
