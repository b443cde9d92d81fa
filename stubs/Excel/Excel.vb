' Stands in for the Excel interop (Microsoft.Office.Interop.Excel and Microsoft.Office.Core), used
' by the BPT jobs (basBPT*.vb, late-bound) and the data, history and patch report exports. Only the
' types and members the program uses; it hands on to EPPlus 4.5.3.3, which opens, edits and saves
' real .xlsx/.xlsm files (keeping their macros) without Excel. No macro is ever run.
Imports System.Globalization
Imports System.IO
Imports OfficeOpenXml
Imports OfficeOpenXml.Style

Namespace Global.Microsoft.Office.Core

    Public Enum MsoAutomationSecurity
        msoAutomationSecurityForceDisable = 3
    End Enum

End Namespace

Namespace Global.Microsoft.Office.Interop.Excel

    Public Enum XlHAlign
        xlHAlignCenter = -4108
        xlHAlignLeft = -4131
    End Enum

    Public Enum XlVAlign
        xlVAlignBottom = -4107
        xlVAlignTop = -4160
    End Enum

    Public Enum XlLineStyle
        xlContinuous = 1
    End Enum

    ''' <summary>One Excel instance and the workbooks it has open.</summary>
    Public Class Application
        Public Property DisplayAlerts As Boolean = True
        Public Property ScreenUpdating As Boolean = True
        Public Property Visible As Boolean
        Public Property AutomationSecurity As Global.Microsoft.Office.Core.MsoAutomationSecurity
        Public ReadOnly Property Workbooks As New Workbooks

        Public ReadOnly Property ActiveWorkbook As Workbook
            Get
                Return Workbooks.Active
            End Get
        End Property

        ''' <summary>A range on the active sheet, taken as the first sheet of the active workbook.</summary>
        Public ReadOnly Property Range(ByVal Cell1 As Object, Optional ByVal Cell2 As Object = Nothing) As Range
            Get
                Return ActiveWorkbook.Worksheets(1).Range(Cell1, Cell2)
            End Get
        End Property

        ''' <summary>Closes every open workbook without saving it.</summary>
        Public Sub Quit()
            Do While Workbooks.List.Count > 0
                Workbooks.List(0).Close(False)
            Loop
        End Sub
    End Class

    Public Class ApplicationClass
        Inherits Application
    End Class

    Public Class Workbooks
        Friend ReadOnly List As New List(Of Workbook)
        Friend Active As Workbook

        Public Function Open(ByVal Filename As String) As Workbook
            If Not File.Exists(Filename) Then Throw New FileNotFoundException("'" & Filename & "' could not be found.", Filename)
            Return Adopt(New ExcelPackage(New FileInfo(Filename)))
        End Function

        ''' <summary>A new workbook with one empty sheet, "Sheet1".</summary>
        Public Function Add(Optional ByVal Template As Object = Nothing) As Workbook
            Dim package As New ExcelPackage()
            package.Workbook.Worksheets.Add("Sheet1")
            Return Adopt(package)
        End Function

        Private Function Adopt(ByVal package As ExcelPackage) As Workbook
            Active = New Workbook(Me, package)
            List.Add(Active)
            Return Active
        End Function
    End Class

    Public Class Workbook
        Friend ReadOnly Package As ExcelPackage
        Private ReadOnly Owner As Workbooks
        Public Property Saved As Boolean

        Friend Sub New(ByVal owner As Workbooks, ByVal package As ExcelPackage)
            Me.Owner = owner
            Me.Package = package
        End Sub

        Public ReadOnly Property Worksheets As Sheets
            Get
                Return New Sheets(Me)
            End Get
        End Property

        Public ReadOnly Property Sheets As Sheets
            Get
                Return New Sheets(Me)
            End Get
        End Property

        Public ReadOnly Property Styles As Styles
            Get
                Return New Styles(Package)
            End Get
        End Property

        Public Sub Save()
            Package.Save()
            Saved = True
        End Sub

        ''' <summary>Closes without saving: the program always saves first.</summary>
        Public Sub Close(Optional ByVal SaveChanges As Object = Nothing, Optional ByVal Filename As Object = Nothing, Optional ByVal RouteWorkbook As Object = Nothing)
            Package.Dispose()
            Owner.List.Remove(Me)
            If Owner.Active Is Me Then Owner.Active = Owner.List.LastOrDefault()
        End Sub
    End Class

    ''' <summary>The sheets of a workbook, 1-based; a String index is a sheet name in any letter case.</summary>
    Public Class Sheets
        Private ReadOnly Book As Workbook

        Friend Sub New(ByVal book As Workbook)
            Me.Book = book
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Book.Package.Workbook.Worksheets.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Object) As Worksheet
            Get
                Dim all As IEnumerable(Of ExcelWorksheet) = Book.Package.Workbook.Worksheets
                Dim found As ExcelWorksheet
                If TypeOf Index Is String Then
                    found = all.FirstOrDefault(Function(s) String.Equals(s.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                Else
                    found = all.ElementAtOrDefault(CInt(Index) - 1)
                End If
                ' Excel's "Subscript out of range" (error 9).
                If found Is Nothing Then Throw New IndexOutOfRangeException()
                Return New Worksheet(Book, found)
            End Get
        End Property
    End Class

    Public Class Worksheet
        Private ReadOnly Book As Workbook
        Private ReadOnly Sheet As ExcelWorksheet

        Friend Sub New(ByVal book As Workbook, ByVal sheet As ExcelWorksheet)
            Me.Book = book
            Me.Sheet = sheet
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return Sheet.Name
            End Get
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Sheet, 1, 1, ExcelPackage.MaxRows, ExcelPackage.MaxColumns)
            End Get
        End Property

        ''' <summary>An address such as "B2" or "A1:B1", or the block spanning two cells (Ranges).</summary>
        Public ReadOnly Property Range(ByVal Cell1 As Object, Optional ByVal Cell2 As Object = Nothing) As Range
            Get
                Dim first As Range = Corner(Cell1)
                If Cell2 Is Nothing OrElse TypeOf Cell2 Is System.Reflection.Missing Then Return first
                Dim last As Range = Corner(Cell2)
                Return New Range(Sheet, Math.Min(first.Row1, last.Row1), Math.Min(first.Col1, last.Col1), Math.Max(first.Row2, last.Row2), Math.Max(first.Col2, last.Col2))
            End Get
        End Property

        Private Function Corner(ByVal cell As Object) As Range
            If TypeOf cell Is Range Then Return cell
            Dim address As New ExcelAddress(CStr(cell))
            Return New Range(Sheet, address.Start.Row, address.Start.Column, address.End.Row, address.End.Column)
        End Function

        ''' <summary>Saves the whole workbook as .xlsx under Filename; the other arguments are ignored.</summary>
        Public Sub SaveAs(ByVal Filename As String, Optional ByVal FileFormat As Object = Nothing, Optional ByVal Password As Object = Nothing,
                          Optional ByVal WriteResPassword As Object = Nothing, Optional ByVal ReadOnlyRecommended As Object = Nothing,
                          Optional ByVal CreateBackup As Object = Nothing, Optional ByVal AddToMru As Object = Nothing,
                          Optional ByVal TextCodepage As Object = Nothing, Optional ByVal TextVisualLayout As Object = Nothing,
                          Optional ByVal Local As Object = Nothing)
            Book.Package.SaveAs(New FileInfo(Filename))
            Book.Saved = True
        End Sub
    End Class

    ''' <summary>A block of cells from (Row1, Col1) to (Row2, Col2) on one sheet.</summary>
    Public Class Range
        Private ReadOnly Sheet As ExcelWorksheet
        Friend ReadOnly Row1, Col1, Row2, Col2 As Integer
        ' True for the Columns view, whose AutoFit sizes columns; the Rows view's AutoFit does nothing.
        Private ReadOnly IsColumns As Boolean

        Friend Sub New(ByVal sheet As ExcelWorksheet, ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer, Optional ByVal isColumns As Boolean = False)
            Me.Sheet = sheet
            Me.Row1 = row1
            Me.Col1 = col1
            Me.Row2 = row2
            Me.Col2 = col2
            Me.IsColumns = isColumns
        End Sub

        Private ReadOnly Property Cells As ExcelRange
            Get
                Return Sheet.Cells(Row1, Col1, Row2, Col2)
            End Get
        End Property

        ''' <summary>
        ''' The cell's value (Nothing when empty; an array for several cells). Set, it goes to every
        ''' cell (of merged cells, the first); a String is read the way Excel reads typed input unless the cell is formatted as
        ''' Text: "001" becomes the number 1 and "true" the Boolean True.
        ''' </summary>
        Public Property Value As Object
            Get
                Return Cells.Value
            End Get
            Set(ByVal value As Object)
                Dim text As String = TryCast(value, String)
                Dim number As Double, flag As Boolean
                If text IsNot Nothing AndAlso Sheet.Cells(Row1, Col1).Style.Numberformat.Format <> "@" Then
                    If Double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, number) AndAlso Not Double.IsNaN(number) AndAlso Not Double.IsInfinity(number) Then
                        value = number
                    ElseIf Boolean.TryParse(text.Trim(), flag) Then
                        value = flag
                    End If
                End If
                ' Only the top-left cell of merged cells holds a value.
                If Cells.Merge Then Sheet.Cells(Row1, Col1).Value = value Else Cells.Value = value
            End Set
        End Property

        ''' <summary>The cell at (RowIndex, ColumnIndex) counted from this range's top-left cell, as a Range; set, its value.</summary>
        Default Public Property Item(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As Object
            Get
                Return New Range(Sheet, Row1 + RowIndex - 1, Col1 + ColumnIndex - 1, Row1 + RowIndex - 1, Col1 + ColumnIndex - 1)
            End Get
            Set(ByVal value As Object)
                CType(Item(RowIndex, ColumnIndex), Range).Value = value
            End Set
        End Property

        Public ReadOnly Property EntireColumn As Range
            Get
                Return New Range(Sheet, 1, Col1, ExcelPackage.MaxRows, Col2)
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return New Range(Sheet, Row1, Col1, Row2, Col2)
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return New Range(Sheet, Row1, Col1, Row2, Col2, True)
            End Get
        End Property

        ''' <summary>
        ''' Columns: widens each column to fit its cells, never narrower than it is (EPPlus skips
        ''' wrapped and merged cells). Rows: nothing; Excel sizes rows when it opens the file.
        ''' </summary>
        Public Sub AutoFit()
            If Not IsColumns Then Return
            For c As Integer = Col1 To Col2
                Sheet.Column(c).AutoFit(Sheet.Column(c).Width)
            Next
        End Sub

        ''' <summary>Applies the named style (made by Styles.Add); on whole columns it becomes their style.</summary>
        Public WriteOnly Property Style As Object
            Set(ByVal value As Object)
                Cells.StyleName = CStr(value)
            End Set
        End Property

        Public WriteOnly Property ColumnWidth As Object
            Set(ByVal value As Object)
                For c As Integer = Col1 To Col2
                    Sheet.Column(c).Width = CDbl(value)
                Next
            End Set
        End Property

        Public Sub Merge()
            Cells.Merge = True
        End Sub

        Public WriteOnly Property HorizontalAlignment As XlHAlign
            Set(ByVal value As XlHAlign)
                Cells.Style.HorizontalAlignment = If(value = XlHAlign.xlHAlignCenter, ExcelHorizontalAlignment.Center, ExcelHorizontalAlignment.Left)
            End Set
        End Property

        Public WriteOnly Property VerticalAlignment As XlVAlign
            Set(ByVal value As XlVAlign)
                Cells.Style.VerticalAlignment = If(value = XlVAlign.xlVAlignTop, ExcelVerticalAlignment.Top, ExcelVerticalAlignment.Bottom)
            End Set
        End Property

        Public ReadOnly Property Font As Font
            Get
                Return New Font(Cells.Style.Font)
            End Get
        End Property

        Public ReadOnly Property Interior As Interior
            Get
                Return New Interior(Cells.Style.Fill)
            End Get
        End Property

        Public ReadOnly Property Borders As Borders
            Get
                Return New Borders(Cells.Style.Border)
            End Get
        End Property
    End Class

    Public Class Styles
        Private ReadOnly Package As ExcelPackage

        Friend Sub New(ByVal package As ExcelPackage)
            Me.Package = package
        End Sub

        ''' <summary>A new named style, based on Normal.</summary>
        Public Function Add(ByVal Name As String) As Style
            Return New Style(Package.Workbook.Styles.CreateNamedStyle(Name).Style)
        End Function
    End Class

    Public Class Style
        Private ReadOnly Format As ExcelStyle

        Friend Sub New(ByVal format As ExcelStyle)
            Me.Format = format
        End Sub

        Public ReadOnly Property Font As Font
            Get
                Return New Font(Format.Font)
            End Get
        End Property

        Public WriteOnly Property HorizontalAlignment As XlHAlign
            Set(ByVal value As XlHAlign)
                Format.HorizontalAlignment = If(value = XlHAlign.xlHAlignCenter, ExcelHorizontalAlignment.Center, ExcelHorizontalAlignment.Left)
            End Set
        End Property

        Public WriteOnly Property VerticalAlignment As XlVAlign
            Set(ByVal value As XlVAlign)
                Format.VerticalAlignment = If(value = XlVAlign.xlVAlignTop, ExcelVerticalAlignment.Top, ExcelVerticalAlignment.Bottom)
            End Set
        End Property

        Public WriteOnly Property WrapText As Boolean
            Set(ByVal value As Boolean)
                Format.WrapText = value
            End Set
        End Property
    End Class

    Public Class Font
        Private ReadOnly Format As ExcelFont

        Friend Sub New(ByVal format As ExcelFont)
            Me.Format = format
        End Sub

        Public WriteOnly Property Name As String
            Set(ByVal value As String)
                Format.Name = value
            End Set
        End Property

        Public WriteOnly Property Size As Single
            Set(ByVal value As Single)
                Format.Size = value
            End Set
        End Property

        Public WriteOnly Property Bold As Boolean
            Set(ByVal value As Boolean)
                Format.Bold = value
            End Set
        End Property
    End Class

    Public Class Interior
        Private ReadOnly Fill As ExcelFill

        Friend Sub New(ByVal fill As ExcelFill)
            Me.Fill = fill
        End Sub

        ''' <summary>An OLE (BGR) colour, as ColorTranslator.ToOle gives; fills the cells solid.</summary>
        Public WriteOnly Property Color As Integer
            Set(ByVal value As Integer)
                Fill.PatternType = ExcelFillStyle.Solid
                Fill.BackgroundColor.SetColor(ColorTranslator.FromOle(value))
            End Set
        End Property
    End Class

    Public Class Borders
        Private ReadOnly Edges As Border

        Friend Sub New(ByVal edges As Border)
            Me.Edges = edges
        End Sub

        ''' <summary>xlContinuous (the only style used): a thin line on every edge of every cell.</summary>
        Public WriteOnly Property LineStyle As XlLineStyle
            Set(ByVal value As XlLineStyle)
                Edges.Top.Style = ExcelBorderStyle.Thin
                Edges.Bottom.Style = ExcelBorderStyle.Thin
                Edges.Left.Style = ExcelBorderStyle.Thin
                Edges.Right.Style = ExcelBorderStyle.Thin
            End Set
        End Property
    End Class

End Namespace
