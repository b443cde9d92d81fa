' Holds module-wide shared state for data entry: screen and screenset variable collections, rules
' and controls grouped under string keys, and the data adapters in use.
Imports System.Windows.Forms
Imports System.Data.OleDb
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop
Imports Softrams.Utils
Imports Softrams.DBAccess

Friend Module PublicDeclares
	''' <summary>
	''' Win32 call that freezes window redrawing, or resumes it when given IntPtr.Zero; a nonzero
	''' result means success.
	''' </summary>
	<DllImport("user32", CharSet:=System.Runtime.InteropServices.CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Public Function LockWindowUpdate(ByVal hwndLock As IntPtr) As Integer
	End Function
	Public Voice
	Public backgroundWindow As frmLoadingNew
	Public de_public As clsPublicDeclares

	''' <summary>
	''' Created when the module first loads; the other fields stay Nothing until code assigns them.
	''' </summary>
	Public DataEntryOSBObject As New clsOSB
	Public DataAdapters As New List(Of OleDbDataAdapter)

	Public VarControlArray As ControlArray
	Public ScreenVars As Collection
	Public VarRules As RuleCollection
	Public startDataEntryflag As Boolean

	Public ScreensetVars As Collection

	Public ScreensetVarsMultiple As Collection

	Public ScreenControls As ControlCollection
	Public MasterVarcollection As Dictionary(Of String, clsdictmaster)
	Public ScreensetRecordSets As Collection
	Public Screens As Collection
	Public ValidatedVariables As Dictionary(Of String, String)
	Public sqlList As List(Of String)
	Public publicData As clsDataCache

	''' <summary>
	''' Each key maps to a list, so several rules can share one key.
	''' </summary>
	Public Class RuleCollection
		Inherits Dictionary(Of String, List(Of clsRule))

	End Class

	Public Class ControlCollection
		Inherits Dictionary(Of String, List(Of Windows.Forms.Control))

	End Class

End Module
