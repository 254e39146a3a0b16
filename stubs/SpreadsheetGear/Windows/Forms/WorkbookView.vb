' Stand-in for the spreadsheet engine's WorkbookView control: it holds a workbook set and shows
' the active workbook in a read-only grid, one tab per worksheet.
Imports System.Drawing

Namespace SpreadsheetGear.Windows.Forms

    Public Class WorkbookView
        Inherits UserControl

        Private ReadOnly WorkbookSet As New WorkbookSet
        Private WithEvents Grid As New DataGridView With {.Dock = DockStyle.Fill, .VirtualMode = True, .ReadOnly = True,
            .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .RowHeadersWidth = 50}
        Private WithEvents SheetTabs As New TabControl With {.Dock = DockStyle.Bottom, .Alignment = TabAlignment.Bottom, .Height = 24}
        Private ReadOnly BoldFont As New System.Drawing.Font(Grid.Font, FontStyle.Bold)
        Private Sheet As IXLWorksheet

        Public Sub New()
            Controls.Add(Grid)
            Controls.Add(SheetTabs)
            AddHandler WorkbookSet.Changed, AddressOf ShowActiveWorkbook
        End Sub

        Public ReadOnly Property ActiveWorkbookSet As IWorkbookSet
            Get
                Return WorkbookSet
            End Get
        End Property

        Public ReadOnly Property ActiveWorkbook As IWorkbook
            Get
                Return WorkbookSet.ActiveWorkbook
            End Get
        End Property

        Public Property FormulaBar As FormulaBar

        ' The state is the sheet names of the view's starting blank workbook, separated by "/"
        ' (a character no sheet name holds). Setting it replaces the books of the set.
        Public Property WorkbookSetState As String
            Get
                If WorkbookSet.ActiveWorkbook Is Nothing Then Return ""
                Return String.Join("/", WorkbookSet.ActiveWorkbook.Book.Worksheets.Select(Function(s) s.Name))
            End Get
            Set(value As String)
                Do While WorkbookSet.Books.Count > 0
                    WorkbookSet.Books(0).Close()
                Loop
                Dim book As New XLWorkbook()
                For Each name As String In value.Split("/"c)
                    book.AddWorksheet(name)
                Next
                WorkbookSet.Add(book)
            End Set
        End Property

        Private Sub ShowActiveWorkbook()
            SheetTabs.TabPages.Clear()
            If WorkbookSet.ActiveWorkbook IsNot Nothing Then
                Dim sheets As IXLWorksheets = WorkbookSet.ActiveWorkbook.Book.Worksheets
                For Each s As IXLWorksheet In sheets
                    SheetTabs.TabPages.Add(s.Name)
                Next
                Dim active As IXLWorksheet = If(sheets.FirstOrDefault(Function(s) s.TabActive), sheets.First())
                SheetTabs.SelectedIndex = active.Position - 1
            End If
            ShowSheet()
        End Sub

        Private Sub ShowSheet() Handles SheetTabs.SelectedIndexChanged
            Sheet = Nothing
            If WorkbookSet.ActiveWorkbook IsNot Nothing AndAlso SheetTabs.SelectedIndex >= 0 Then
                Sheet = WorkbookSet.ActiveWorkbook.Book.Worksheet(SheetTabs.SelectedIndex + 1)
            End If
            Dim lastCell As IXLCell = Sheet?.LastCellUsed()
            Grid.RowCount = 0
            Grid.ColumnCount = Math.Max(26, If(lastCell?.Address.ColumnNumber, 0))
            For Each column As DataGridViewColumn In Grid.Columns
                column.HeaderText = XLHelper.GetColumnLetterFromNumber(column.Index + 1)
                column.SortMode = DataGridViewColumnSortMode.NotSortable
            Next
            Grid.RowCount = Math.Max(100, If(lastCell?.Address.RowNumber, 0))
            Grid.Invalidate()
        End Sub

        Private Sub Grid_CellValueNeeded(sender As Object, e As DataGridViewCellValueEventArgs) Handles Grid.CellValueNeeded
            If Sheet IsNot Nothing Then e.Value = Sheet.Cell(e.RowIndex + 1, e.ColumnIndex + 1).GetFormattedString()
        End Sub

        ' Shows the cell's bold, font colour, fill and right alignment; numbers align right too.
        Private Sub Grid_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles Grid.CellFormatting
            If Sheet Is Nothing OrElse e.RowIndex < 0 Then Return
            Dim cell As IXLCell = Sheet.Cell(e.RowIndex + 1, e.ColumnIndex + 1)
            Dim style As IXLStyle = cell.Style
            If style.Font.Bold Then e.CellStyle.Font = BoldFont
            If style.Font.FontColor.ColorType = XLColorType.Color Then e.CellStyle.ForeColor = style.Font.FontColor.Color
            If style.Fill.PatternType = XLFillPatternValues.Solid AndAlso style.Fill.BackgroundColor.ColorType = XLColorType.Color Then
                e.CellStyle.BackColor = style.Fill.BackgroundColor.Color
            End If
            If style.Alignment.Horizontal = XLAlignmentHorizontalValues.Right OrElse
                (style.Alignment.Horizontal = XLAlignmentHorizontalValues.General AndAlso cell.Value.IsUnifiedNumber) Then
                e.CellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            End If
        End Sub

        Private Sub Grid_RowPostPaint(sender As Object, e As DataGridViewRowPostPaintEventArgs) Handles Grid.RowPostPaint
            TextRenderer.DrawText(e.Graphics, (e.RowIndex + 1).ToString(), Grid.Font,
                New Rectangle(e.RowBounds.Left, e.RowBounds.Top, Grid.RowHeadersWidth, e.RowBounds.Height), Grid.ForeColor)
        End Sub
    End Class

End Namespace
