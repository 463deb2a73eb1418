' Stands in for the spreadsheet application (Excel) that the add-in drives through
' CreateObject("Excel.Application") and late binding. It carries only the members the add-in calls.
' The workbook is built with ClosedXML. When the add-in makes the application visible, the
' workbook is saved as an .xlsx file: to the path in the environment variable MELLANEX_EXCEL_OUT
' (a file, or a folder that gets a timestamped file), else to a timestamped file in the temp
' folder. The path is printed as "Excel workbook saved: <path>".
Imports System.IO
Imports System.Runtime.InteropServices
Imports ClosedXML.Excel

Namespace Excel

    <ProgId("Excel.Application")>
    Public Class Application
        Private ReadOnly _workbooks As New Workbooks()
        Private _visible As Boolean

        Public Sub New()
        End Sub

        Public ReadOnly Property Workbooks As Workbooks
            Get
                Return _workbooks
            End Get
        End Property

        ' Sheets of the active (last added) workbook, 1-based.
        Public Function Worksheets(ByVal index As Integer) As Worksheet
            Return New Worksheet(_workbooks.Active.Worksheet(index))
        End Function

        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(ByVal value As Boolean)
                _visible = value
                If value AndAlso _workbooks.Active IsNot Nothing Then
                    Dim path As String = OutputPath()
                    _workbooks.Active.SaveAs(path)
                    Console.Out.WriteLine("Excel workbook saved: " & path)
                End If
            End Set
        End Property

        Private Shared Function OutputPath() As String
            Dim fileName As String = "MELLANEX-" & DateTime.Now.ToString("yyyyMMdd-HHmmss-fff") & ".xlsx"
            Dim target As String = Environment.GetEnvironmentVariable("MELLANEX_EXCEL_OUT")
            If String.IsNullOrEmpty(target) Then Return Path.Combine(Path.GetTempPath(), fileName)
            If Directory.Exists(target) OrElse target.EndsWith(Path.DirectorySeparatorChar) Then
                Directory.CreateDirectory(target)
                Return Path.Combine(target, fileName)
            End If
            Dim folder As String = Path.GetDirectoryName(Path.GetFullPath(target))
            Directory.CreateDirectory(folder)
            Return Path.GetFullPath(target)
        End Function
    End Class

    Public Class Workbooks
        Friend Active As XLWorkbook

        ' A new workbook with one empty sheet becomes the active one.
        Public Function Add() As Object
            Active = New XLWorkbook()
            Active.Worksheets.Add("Sheet1")
            Return Active
        End Function
    End Class

    Public Class Worksheet
        Private ReadOnly _sheet As IXLWorksheet

        Friend Sub New(ByVal sheet As IXLWorksheet)
            _sheet = sheet
        End Sub

        Public Function Cells(ByVal row As Integer, ByVal column As Integer) As CellRange
            Return New CellRange(_sheet.Cell(row, column).AsRange())
        End Function

        ' The rectangle that spans both ranges.
        Public Function Range(ByVal first As CellRange, ByVal last As CellRange) As CellRange
            Dim a As IXLRangeAddress = first.Cells.RangeAddress
            Dim b As IXLRangeAddress = last.Cells.RangeAddress
            Return New CellRange(_sheet.Range(Math.Min(a.FirstAddress.RowNumber, b.FirstAddress.RowNumber),
                                              Math.Min(a.FirstAddress.ColumnNumber, b.FirstAddress.ColumnNumber),
                                              Math.Max(a.LastAddress.RowNumber, b.LastAddress.RowNumber),
                                              Math.Max(a.LastAddress.ColumnNumber, b.LastAddress.ColumnNumber)))
        End Function

        Public Function Columns(ByVal column As Integer) As CellRange
            Return New CellRange(_sheet.Column(column))
        End Function

        Public Function Rows(ByVal row As Integer) As CellRange
            Return New CellRange(_sheet.Row(row))
        End Function
    End Class

    Public Class CellRange
        Friend ReadOnly Cells As IXLRange
        Private ReadOnly _column As IXLColumn
        Private ReadOnly _row As IXLRow

        Friend Sub New(ByVal cells As IXLRange)
            Me.Cells = cells
        End Sub

        Friend Sub New(ByVal column As IXLColumn)
            _column = column
        End Sub

        Friend Sub New(ByVal row As IXLRow)
            _row = row
        End Sub

        Public Sub AutoFit()
            If _column IsNot Nothing Then
                _column.AdjustToContents()
            Else
                _row.AdjustToContents()
            End If
        End Sub

        ' Deletes the column; the columns to its right move left with their values, styles and merges.
        Public Sub Delete()
            _column.Delete()
        End Sub

        ' Nothing for an empty cell (a merge leaves only its top-left cell filled).
        Public Property Value2 As Object
            Get
                Dim cell As IXLCell = Cells.FirstCell()
                If cell.Value.IsBlank Then Return Nothing
                Return cell.Value.ToString()
            End Get
            Set(ByVal value As Object)
                For Each cell As IXLCell In Cells.Cells()
                    cell.Value = XLCellValue.FromObject(value)
                Next
            End Set
        End Property

        Public WriteOnly Property NumberFormatLocal As String
            Set(ByVal value As String)
                Cells.Style.NumberFormat.Format = value
            End Set
        End Property

        Public ReadOnly Property Font As CellFont
            Get
                Return New CellFont(Cells)
            End Get
        End Property

        Public ReadOnly Property Interior As CellInterior
            Get
                Return New CellInterior(Cells)
            End Get
        End Property

        Public ReadOnly Property Borders As CellBorders
            Get
                Return New CellBorders(Cells)
            End Get
        End Property

        ' Excel constants: 1 general, 2/-4131 left, 3/-4108 centre, 4/-4152 right.
        Public WriteOnly Property HorizontalAlignment As Integer
            Set(ByVal value As Integer)
                Select Case value
                    Case 2, -4131
                        Cells.Style.Alignment.Horizontal = XLAlignmentHorizontalValues.Left
                    Case 3, -4108
                        Cells.Style.Alignment.Horizontal = XLAlignmentHorizontalValues.Center
                    Case 4, -4152
                        Cells.Style.Alignment.Horizontal = XLAlignmentHorizontalValues.Right
                    Case Else
                        Cells.Style.Alignment.Horizontal = XLAlignmentHorizontalValues.General
                End Select
            End Set
        End Property

        ' Get: whether the (first) cell lies in a merged area. Set True: merges the range after
        ' dropping the merges it overlaps; only the top-left value stays.
        Public Property MergeCells As Boolean
            Get
                Return Cells.FirstCell().IsMerged()
            End Get
            Set(ByVal value As Boolean)
                For Each merged As IXLRange In Cells.Worksheet.MergedRanges.Where(Function(m) m.Intersects(Cells)).ToList()
                    merged.Unmerge()
                Next
                If value Then Cells.Merge()
            End Set
        End Property
    End Class

    Public Class CellFont
        Private ReadOnly _cells As IXLRange

        Friend Sub New(ByVal cells As IXLRange)
            _cells = cells
        End Sub

        Public WriteOnly Property Bold As Boolean
            Set(ByVal value As Boolean)
                _cells.Style.Font.Bold = value
            End Set
        End Property
    End Class

    Public Class CellInterior
        Private ReadOnly _cells As IXLRange

        Friend Sub New(ByVal cells As IXLRange)
            _cells = cells
        End Sub

        ' Excel colour integer: red in the low byte, then green, then blue.
        Public WriteOnly Property Color As Integer
            Set(ByVal value As Integer)
                _cells.Style.Fill.BackgroundColor = XLColor.FromArgb(value And 255, (value >> 8) And 255, (value >> 16) And 255)
            End Set
        End Property
    End Class

    Public Class CellBorders
        Private ReadOnly _cells As IXLRange

        Friend Sub New(ByVal cells As IXLRange)
            _cells = cells
        End Sub

        ' -4142 (none) removes the lines; any other style draws thin lines on all outer and inner edges.
        Public WriteOnly Property LineStyle As Integer
            Set(ByVal value As Integer)
                Dim style As XLBorderStyleValues = If(value = -4142, XLBorderStyleValues.None, XLBorderStyleValues.Thin)
                _cells.Style.Border.OutsideBorder = style
                _cells.Style.Border.InsideBorder = style
            End Set
        End Property
    End Class

End Namespace
