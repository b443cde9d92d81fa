' Partial Windows Forms form class holding a designer-generated menu, print and background-worker
' components, together with a shared refresh flag, three load-state flags and a title string that
' the rest of the class works with.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmPBPManagement
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets methods elsewhere in the class attach to these menu items through Handles
    ''' clauses.
    ''' </summary>
    Friend WithEvents MenuItem54 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem55 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem56 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem57 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem58 As System.Windows.Forms.MenuItem
    Friend WithEvents MainMenu3 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem59 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem60 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem61 As System.Windows.Forms.MenuItem
    Friend WithEvents PrintForm3 As Microsoft.VisualBasic.PowerPacks.Printing.PrintForm
    Friend WithEvents BackgroundWorker3 As System.ComponentModel.BackgroundWorker

    ''' <summary>
    ''' Shared, so every instance of this form reads and writes one value.
    ''' </summary>
    Public Shared ForceRefresh As Boolean
    ''' <summary>
    ''' Boolean fields start False until code sets them.
    ''' </summary>
    Private PerformingInitialLoad As Boolean
    Private PerformingContractLoad As Boolean
    Private PerformingPlanLoad As Boolean
    Private FormTitle As String

End Class
