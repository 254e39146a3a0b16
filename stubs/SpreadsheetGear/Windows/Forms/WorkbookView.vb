' Stand-in for the spreadsheet engine's WorkbookView control: it holds a workbook set and shows
' the active workbook in a grid, one tab per worksheet, sized as the sheet's columns and rows, with
' the sheet's form-control combo boxes over it. The user selects cells (a heading selects whole
' columns or rows), switches tabs and types entries; the view raises the engine's events for them.
' Code changes a shown workbook between GetLock and ReleaseLock; the view redraws on ReleaseLock.
Imports System.Drawing
Imports System.IO
Imports SpreadsheetGear.Shapes

Namespace SpreadsheetGear.Windows.Forms

    Public Class WorkbookView
        Inherits UserControl

        Private WorkbookSet As New WorkbookSet
        Private WithEvents Grid As New DataGridView With {.Dock = DockStyle.Fill, .VirtualMode = True,
            .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .RowHeadersWidth = 50, .SelectionMode = DataGridViewSelectionMode.CellSelect}
        Private WithEvents SheetTabs As New TabControl With {.Dock = DockStyle.Bottom, .Alignment = TabAlignment.Bottom, .Height = 24}
        Private ReadOnly BoldFont As New System.Drawing.Font(Grid.Font, FontStyle.Bold)
        Private ReadOnly Overlays As New Dictionary(Of Shape, ComboBox)
        Private Sheet As IXLWorksheet
        ' The grid's scroll offsets when the combo boxes were last placed.
        Private PlacedAt As Point
        ' Set while the view itself changes its tabs, rows or selection, so no user event is raised.
        Private Busy As Boolean

        Public Event RangeSelectionChanged(sender As Object, e As RangeSelectionChangedEventArgs)
        Public Event CellBeginEdit(sender As Object, e As CellBeginEditEventArgs)
        Public Event CellEndEdit(sender As Object, e As CellEndEditEventArgs)
        Public Event ActiveTabChanged(sender As Object, e As ActiveTabChangedEventArgs)

        Public Sub New()
            Controls.Add(Grid)
            Controls.Add(SheetTabs)
            AddHandler WorkbookSet.Changed, AddressOf ShowActiveWorkbook
            AddHandler Range.Selected, AddressOf SelectRange
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            RemoveHandler Range.Selected, AddressOf SelectRange
            MyBase.Dispose(disposing)
        End Sub

        Public ReadOnly Property ActiveWorkbookSet As IWorkbookSet
            Get
                Return WorkbookSet
            End Get
        End Property

        ''' <summary>Setting it shows that workbook (the view takes its workbook set) and raises
        ''' ActiveTabChanged and RangeSelectionChanged.</summary>
        Public Property ActiveWorkbook As IWorkbook
            Get
                Return WorkbookSet.ActiveWorkbook
            End Get
            Set(value As IWorkbook)
                Dim book As Workbook = CType(value, Workbook)
                RemoveHandler WorkbookSet.Changed, AddressOf ShowActiveWorkbook
                WorkbookSet = book.WorkbookSet
                AddHandler WorkbookSet.Changed, AddressOf ShowActiveWorkbook
                ShowActiveWorkbook()
                RaiseEvent ActiveTabChanged(Me, New ActiveTabChangedEventArgs())
                RaiseSelection()
            End Set
        End Property

        ''' <summary>The sheet the view shows.</summary>
        Public ReadOnly Property ActiveWorksheet As IWorksheet
            Get
                Return If(Sheet Is Nothing, Nothing, New Worksheet(Sheet))
            End Get
        End Property

        Public ReadOnly Property ActiveSheet As IWorksheet
            Get
                Return ActiveWorksheet
            End Get
        End Property

        Public ReadOnly Property ActiveWorkbookWindowInfo As IWorkbookWindowInfo
            Get
                Return New WindowInfo(Me)
            End Get
        End Property

        Public Property FormulaBar As FormulaBar
        ' The view offers none of the engine's explorers or designer, so these are only kept.
        Public Property AllowChartExplorer As Boolean
        Public Property AllowEditCommands As Boolean
        Public Property AllowRangeExplorer As Boolean
        Public Property AllowShapeExplorer As Boolean
        Public Property AllowWorkbookDesigner As Boolean
        Public Property AllowWorkbookExplorer As Boolean
        Public Property BackgroundCalculation As Boolean

        ' The state is either a whole .xlsx file in base64 (which starts with the zip signature,
        ' "UEsDB") or the sheet names of a blank workbook separated by "/" (a character no sheet
        ' name holds). Setting it replaces the books of the set.
        Public WriteOnly Property WorkbookSetState As String
            Set(value As String)
                Do While WorkbookSet.Books.Count > 0
                    WorkbookSet.Books(0).Close()
                Loop
                Dim book As XLWorkbook
                If value.StartsWith("UEsDB") Then
                    book = New XLWorkbook(New MemoryStream(Convert.FromBase64String(value)))
                Else
                    book = New XLWorkbook()
                    For Each name As String In value.Split("/"c)
                        book.AddWorksheet(name)
                    Next
                End If
                WorkbookSet.Add(book)
            End Set
        End Property

        ''' <summary>The stand-in works on the user interface thread only, so there is nothing to lock.</summary>
        Public Sub GetLock()
        End Sub

        ''' <summary>Shows what code changed while it held the lock, sheets added, removed or
        ''' renamed too.</summary>
        Public Sub ReleaseLock()
            Dim names As IEnumerable(Of String) = If(WorkbookSet.ActiveWorkbook Is Nothing, {}, Worksheets.InTabOrder(WorkbookSet.ActiveWorkbook.Book).Select(Function(s) s.Name))
            If names.SequenceEqual(SheetTabs.TabPages.Cast(Of TabPage)().Select(Function(t) t.Text)) Then RefreshSheet() Else ShowActiveWorkbook()
        End Sub

        Private Sub ShowActiveWorkbook()
            Busy = True
            SheetTabs.TabPages.Clear()
            If WorkbookSet.ActiveWorkbook IsNot Nothing Then
                Dim sheets As IEnumerable(Of IXLWorksheet) = Worksheets.InTabOrder(WorkbookSet.ActiveWorkbook.Book)
                For Each s As IXLWorksheet In sheets
                    SheetTabs.TabPages.Add(s.Name)
                Next
                Dim active As IXLWorksheet = If(sheets.FirstOrDefault(Function(s) s.TabActive), sheets.First())
                SheetTabs.SelectedIndex = active.Position - 1
            End If
            ShowSheet()
            Busy = False
        End Sub

        ' A tab the user picks becomes the workbook's active sheet.
        Private Sub SheetTabs_SelectedIndexChanged(sender As Object, e As EventArgs) Handles SheetTabs.SelectedIndexChanged
            If Busy Then Return
            ShowSheet()
            Sheet?.SetTabActive()
            RaiseEvent ActiveTabChanged(Me, New ActiveTabChangedEventArgs())
        End Sub

        Private Sub ShowSheet()
            Dim wasBusy As Boolean = Busy
            Busy = True
            Sheet = Nothing
            If WorkbookSet.ActiveWorkbook IsNot Nothing AndAlso SheetTabs.SelectedIndex >= 0 Then
                Sheet = WorkbookSet.ActiveWorkbook.Book.Worksheet(SheetTabs.SelectedIndex + 1)
            End If
            Grid.RowCount = 0
            Grid.ColumnCount = 0
            RefreshSheet()
            Busy = wasBusy
        End Sub

        ' Grows the grid to the sheet's used cells, sizes its columns and rows as the sheet's
        ' (points at 96 dpi), shows the headings as the sheet sets them, and the combo boxes.
        Private Sub RefreshSheet()
            Dim wasBusy As Boolean = Busy
            Busy = True
            Dim lastCell As IXLCell = Sheet?.LastCellUsed()
            Dim columns As Integer = Math.Max(26, If(lastCell?.Address.ColumnNumber, 0))
            Dim rows As Integer = Math.Max(100, If(lastCell?.Address.RowNumber, 0))
            Dim info As WorksheetWindowInfo = If(Sheet Is Nothing, Nothing, New WorksheetWindowInfo(Sheet))
            Do While Grid.ColumnCount < columns
                Grid.ColumnCount += 1
                Dim column As DataGridViewColumn = Grid.Columns(Grid.ColumnCount - 1)
                column.HeaderText = XLHelper.GetColumnLetterFromNumber(column.Index + 1)
                column.SortMode = DataGridViewColumnSortMode.NotSortable
                If info IsNot Nothing Then column.Width = CInt(info.ColumnWidth(column.Index) * 4 / 3)
            Loop
            Do While Grid.RowCount < rows
                Grid.RowCount += 1
                If info IsNot Nothing Then Grid.Rows(Grid.RowCount - 1).Height = CInt(info.RowHeight(Grid.RowCount - 1) * 4 / 3)
            Loop
            Grid.RowHeadersVisible = Sheet Is Nothing OrElse Sheet.ShowRowColHeaders
            Grid.ColumnHeadersVisible = Grid.RowHeadersVisible
            ShowShapes()
            Grid.Invalidate()
            Busy = wasBusy
        End Sub

        Private Sub ShowShapes()
            Dim shapes As List(Of Shape) = If(Sheet Is Nothing, New List(Of Shape), ShapeList.For(Sheet).Items)
            For Each gone As Shape In Overlays.Keys.Where(Function(s) Not shapes.Contains(s)).ToList()
                Grid.Controls.Remove(Overlays(gone))
                Overlays(gone).Dispose()
                Overlays.Remove(gone)
            Next
            For Each shape As Shape In shapes
                Dim combo As ComboBox = Nothing
                If Not Overlays.TryGetValue(shape, combo) Then
                    combo = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Tag = shape}
                    AddHandler combo.SelectedIndexChanged, AddressOf Combo_SelectedIndexChanged
                    Overlays.Add(shape, combo)
                    Grid.Controls.Add(combo)
                End If
                Dim items As String() = shape.ListItems()
                If Not items.SequenceEqual(combo.Items.Cast(Of String)()) Then
                    combo.Items.Clear()
                    combo.Items.AddRange(items)
                End If
                combo.MaxDropDownItems = Math.Max(1, shape.DropDownLines)
                combo.SelectedIndex = If(shape.ListIndex < items.Length, shape.ListIndex, -1)
            Next
            PlaceShapes()
        End Sub

        Private Sub PlaceShapes() Handles Grid.Resize
            If Sheet Is Nothing Then Return
            PlacedAt = New Point(Grid.HorizontalScrollingOffset, Grid.VerticalScrollingOffset)
            Dim headings As Integer = If(Grid.ColumnHeadersVisible, Grid.ColumnHeadersHeight, 0)
            Dim left As Double = If(Grid.RowHeadersVisible, Grid.RowHeadersWidth, 0) - Grid.HorizontalScrollingOffset
            Dim top As Double = headings - Grid.VerticalScrollingOffset
            For Each pair As KeyValuePair(Of Shape, ComboBox) In Overlays
                pair.Value.SetBounds(CInt(left + pair.Key.Left * 4 / 3), CInt(top + pair.Key.Top * 4 / 3), CInt(pair.Key.Width * 4 / 3), pair.Value.Height)
                pair.Value.Visible = pair.Value.Top >= headings
            Next
        End Sub

        ' A choice in a combo box is its shape's ListIndex, which goes into the linked cell.
        Private Sub Combo_SelectedIndexChanged(sender As Object, e As EventArgs)
            If Busy Then Return
            Dim combo As ComboBox = CType(sender, ComboBox)
            If combo.SelectedIndex >= 0 Then CType(combo.Tag, Shape).ListIndex = combo.SelectedIndex
            Grid.Invalidate()
        End Sub

        Private Sub Grid_SelectionChanged(sender As Object, e As EventArgs) Handles Grid.SelectionChanged
            If Not Busy Then RaiseSelection()
        End Sub

        ' The selection is the block from the first to the last selected cell.
        Private Sub RaiseSelection()
            If Sheet Is Nothing OrElse Grid.SelectedCells.Count = 0 Then Return
            Dim cells As List(Of DataGridViewCell) = Grid.SelectedCells.Cast(Of DataGridViewCell)().ToList()
            RaiseEvent RangeSelectionChanged(Me, New RangeSelectionChangedEventArgs(New Range(Sheet.Range(
                cells.Min(Function(c) c.RowIndex) + 1, cells.Min(Function(c) c.ColumnIndex) + 1,
                cells.Max(Function(c) c.RowIndex) + 1, cells.Max(Function(c) c.ColumnIndex) + 1))))
        End Sub

        Private Sub Grid_ColumnHeaderMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles Grid.ColumnHeaderMouseClick
            If Sheet IsNot Nothing Then SelectRange(New Range(Sheet.Column(e.ColumnIndex + 1).AsRange()))
        End Sub

        ' Mono's grid raises no RowHeaderMouseClick: the click is tested for a row heading here.
        Private Sub Grid_MouseClick(sender As Object, e As MouseEventArgs) Handles Grid.MouseClick
            Dim hit As DataGridView.HitTestInfo = Grid.HitTest(e.X, e.Y)
            If Sheet IsNot Nothing AndAlso hit.Type = DataGridViewHitTestType.RowHeader Then SelectRange(New Range(Sheet.Row(hit.RowIndex + 1).AsRange()))
        End Sub

        ' Shows a range of the shown sheet as the selection and raises RangeSelectionChanged with it.
        Private Sub SelectRange(range As Range)
            If Sheet Is Nothing OrElse range.XlRange.Worksheet IsNot Sheet Then Return
            Dim address As IXLRangeAddress = range.XlRange.RangeAddress
            Busy = True
            Grid.ClearSelection()
            For row As Integer = address.FirstAddress.RowNumber - 1 To Math.Min(address.LastAddress.RowNumber, Grid.RowCount) - 1
                For column As Integer = address.FirstAddress.ColumnNumber - 1 To Math.Min(address.LastAddress.ColumnNumber, Grid.ColumnCount) - 1
                    Grid(column, row).Selected = True
                Next
            Next
            Busy = False
            RaiseEvent RangeSelectionChanged(Me, New RangeSelectionChangedEventArgs(range))
        End Sub

        ' The locked cells of a protected sheet take no entry; a handler may cancel any other.
        Private Sub Grid_CellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs) Handles Grid.CellBeginEdit
            Dim cell As IXLCell = Sheet?.Cell(e.RowIndex + 1, e.ColumnIndex + 1)
            If cell Is Nothing OrElse (Sheet.IsProtected AndAlso cell.Style.Protection.Locked) Then
                e.Cancel = True
                Return
            End If
            Dim args As New CellBeginEditEventArgs(New Range(cell.AsRange()).Formula)
            RaiseEvent CellBeginEdit(Me, args)
            e.Cancel = args.Cancel
            If args.Cancel Then Grid.Invalidate()
        End Sub

        ' An entry the cell's validation refuses shows its error message and is dropped.
        Private Sub Grid_CellValuePushed(sender As Object, e As DataGridViewCellValueEventArgs) Handles Grid.CellValuePushed
            Dim cell As IXLCell = Sheet.Cell(e.RowIndex + 1, e.ColumnIndex + 1)
            Dim entry As String = Convert.ToString(e.Value)
            If Not Validation.Accepts(cell, entry) Then
                MessageBox.Show(cell.GetDataValidation().ErrorMessage, "", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                Return
            End If
            Dim args As New CellEndEditEventArgs(entry)
            RaiseEvent CellEndEdit(Me, args)
            Dim target As New Range(cell.AsRange())
            target.Formula = args.Entry
            RefreshSheet()
        End Sub

        Private Sub Grid_KeyDown(sender As Object, e As KeyEventArgs) Handles Grid.KeyDown
            OnKeyDown(e)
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

        ' The combo boxes follow the grid as it scrolls (by bar, wheel or keyboard); those scrolled
        ' above the headings are hidden.
        Private Sub Grid_RowPostPaint(sender As Object, e As DataGridViewRowPostPaintEventArgs) Handles Grid.RowPostPaint
            If Grid.VerticalScrollingOffset <> PlacedAt.Y OrElse Grid.HorizontalScrollingOffset <> PlacedAt.X Then PlaceShapes()
            If Not Grid.RowHeadersVisible Then Return
            TextRenderer.DrawText(e.Graphics, (e.RowIndex + 1).ToString(), Grid.Font,
                New Rectangle(e.RowBounds.Left, e.RowBounds.Top, Grid.RowHeadersWidth, e.RowBounds.Height), Grid.ForeColor)
        End Sub

        ''' <summary>The view's scroll bars and sheet tabs.</summary>
        Private Class WindowInfo
            Implements IWorkbookWindowInfo

            Private ReadOnly View As WorkbookView

            Friend Sub New(view As WorkbookView)
                Me.View = view
            End Sub

            Public WriteOnly Property DisplayHorizontalScrollBar As Boolean Implements IWorkbookWindowInfo.DisplayHorizontalScrollBar
                Set(value As Boolean)
                    View.Grid.ScrollBars = If(value, View.Grid.ScrollBars Or ScrollBars.Horizontal, View.Grid.ScrollBars And Not ScrollBars.Horizontal)
                End Set
            End Property

            Public WriteOnly Property DisplayVerticalScrollBar As Boolean Implements IWorkbookWindowInfo.DisplayVerticalScrollBar
                Set(value As Boolean)
                    View.Grid.ScrollBars = If(value, View.Grid.ScrollBars Or ScrollBars.Vertical, View.Grid.ScrollBars And Not ScrollBars.Vertical)
                End Set
            End Property

            Public WriteOnly Property DisplayWorkbookTabs As Boolean Implements IWorkbookWindowInfo.DisplayWorkbookTabs
                Set(value As Boolean)
                    View.SheetTabs.Visible = value
                End Set
            End Property
        End Class
    End Class

End Namespace
