' Stand-in for the spreadsheet engine's cell ranges: an IRange is a ClosedXML range; row and
' column indexes are zero-based and relative to the range, A1 addresses too; a defined name
' (any case) gives the range it names.
Imports System.Globalization

Namespace SpreadsheetGear

    Public Enum HAlign
        General
        Left
        Center
        Right
    End Enum

    Public Enum PasteType
        All
        Values
    End Enum

    Public Enum PasteOperation
        None
    End Enum

    Public Interface IRange
        Default ReadOnly Property Item(row As Integer, column As Integer) As IRange
        Default ReadOnly Property Item(row1 As Integer, column1 As Integer, row2 As Integer, column2 As Integer) As IRange
        Default ReadOnly Property Item(address As String) As IRange
        ReadOnly Property Cells As IRange
        Property Value As Object
        Property Formula As String
        ReadOnly Property Text As String
        ReadOnly Property Address As String
        ReadOnly Property Column As Integer
        ReadOnly Property CellCount As Integer
        ReadOnly Property Locked As Boolean
        ReadOnly Property Name As IName
        ReadOnly Property EntireRow As IRange
        ReadOnly Property Validation As IValidation
        ReadOnly Property Font As IFont
        ReadOnly Property Interior As IInterior
        WriteOnly Property HorizontalAlignment As HAlign
        ReadOnly Property Borders As IBorders
        Sub ClearContents()
        Sub [Select]()
        Sub Insert()
        Sub Delete()
        Sub Copy(destination As IRange, pasteType As PasteType, pasteOperation As PasteOperation, skipBlanks As Boolean, transpose As Boolean)
        Function GoalSeek(goal As Double, changingCell As IRange) As Boolean
    End Interface

    ''' <summary>The defined name of a range, read as its text (ToString): "" when no name covers exactly that range.</summary>
    Public Interface IName
    End Interface

    Friend Class Range
        Implements IRange

        Friend ReadOnly XlRange As IXLRange

        ''' <summary>Raised by Select; a view showing the range's sheet makes it its selection.</summary>
        Friend Shared Event Selected(range As Range)

        Friend Sub New(xlRange As IXLRange)
            Me.XlRange = xlRange
        End Sub

        Default Public ReadOnly Property Item(row As Integer, column As Integer) As IRange Implements IRange.Item
            Get
                Return New Range(XlRange.Cell(row + 1, column + 1).AsRange())
            End Get
        End Property

        Default Public ReadOnly Property Item(row1 As Integer, column1 As Integer, row2 As Integer, column2 As Integer) As IRange Implements IRange.Item
            Get
                Return New Range(XlRange.Range(row1 + 1, column1 + 1, row2 + 1, column2 + 1))
            End Get
        End Property

        ' An address ("$B$7", "A13:A15", "$F:$F") or a defined name of the sheet or the workbook.
        Default Public ReadOnly Property Item(address As String) As IRange Implements IRange.Item
            Get
                Dim named As IXLDefinedName = Nothing
                If XlRange.Worksheet.DefinedNames.TryGetValue(address, named) OrElse
                    XlRange.Worksheet.Workbook.DefinedNames.TryGetValue(address, named) Then Return New Range(named.Ranges.First())
                Return New Range(XlRange.Range(address))
            End Get
        End Property

        Public ReadOnly Property Cells As IRange Implements IRange.Cells
            Get
                Return Me
            End Get
        End Property

        ' Reads the first cell: Nothing when blank, a Double for numbers and dates, else the text,
        ' logical or error. Writing sets every cell of the range; a text starting with an apostrophe
        ' is stored as the text after it.
        Public Property Value As Object Implements IRange.Value
            Get
                Dim cellValue As XLCellValue = XlRange.FirstCell().Value
                Select Case cellValue.Type
                    Case XLDataType.Blank : Return Nothing
                    Case XLDataType.Boolean : Return cellValue.GetBoolean()
                    Case XLDataType.Text : Return cellValue.GetText()
                    Case XLDataType.Error : Return cellValue.ToString()
                    Case Else : Return cellValue.GetUnifiedNumber()
                End Select
            End Get
            Set(value As Object)
                Dim text As String = TryCast(value, String)
                If text IsNot Nothing AndAlso text.StartsWith("'") Then
                    XlRange.Value = text.Substring(1)
                    XlRange.Style.IncludeQuotePrefix = True
                Else
                    XlRange.Value = XLCellValue.FromObject(value, CultureInfo.CurrentCulture)
                End If
            End Set
        End Property

        ' The engine reads formulas written in the current culture; ClosedXML reads the invariant
        ' form, whose list separator is ",". A text without "=" is taken as typed into the cell: a
        ' number in the current culture is a number, anything else a text.
        Public Property Formula As String Implements IRange.Formula
            Get
                Dim cell As IXLCell = XlRange.FirstCell()
                Dim separator As String = CultureInfo.CurrentCulture.TextInfo.ListSeparator
                If cell.HasFormula Then Return "=" & If(separator = ",", cell.FormulaA1, cell.FormulaA1.Replace(",", separator))
                Return cell.Value.ToString(CultureInfo.CurrentCulture)
            End Get
            Set(value As String)
                If value IsNot Nothing AndAlso value.StartsWith("=") Then
                    Dim separator As String = CultureInfo.CurrentCulture.TextInfo.ListSeparator
                    XlRange.FormulaA1 = If(separator = ",", value, value.Replace(separator, ","))
                    Return
                End If
                Dim number As Double
                If value Is Nothing OrElse value = "" Then
                    XlRange.Clear(XLClearOptions.Contents)
                ElseIf value.StartsWith("'") Then
                    Me.Value = value
                ElseIf Double.TryParse(value, NumberStyles.Float Or NumberStyles.AllowThousands, CultureInfo.CurrentCulture, number) Then
                    XlRange.Value = number
                Else
                    XlRange.Value = value
                End If
            End Set
        End Property

        Public ReadOnly Property Text As String Implements IRange.Text
            Get
                Return XlRange.FirstCell().GetFormattedString()
            End Get
        End Property

        ' Absolute: "$B$7" for a cell, "$B$7:$C$9" for a block, "$F:$F" for whole columns, "$11:$11" for whole rows.
        Public ReadOnly Property Address As String Implements IRange.Address
            Get
                Dim first As IXLAddress = XlRange.RangeAddress.FirstAddress
                Dim last As IXLAddress = XlRange.RangeAddress.LastAddress
                If XlRange.IsEntireColumn() Then Return "$" & first.ColumnLetter & ":$" & last.ColumnLetter
                If XlRange.IsEntireRow() Then Return "$" & first.RowNumber & ":$" & last.RowNumber
                Dim text As String = "$" & first.ColumnLetter & "$" & first.RowNumber
                Return If(CellCount = 1, text, text & ":$" & last.ColumnLetter & "$" & last.RowNumber)
            End Get
        End Property

        ''' <summary>The zero-based column of the range's first cell.</summary>
        Public ReadOnly Property Column As Integer Implements IRange.Column
            Get
                Return XlRange.RangeAddress.FirstAddress.ColumnNumber - 1
            End Get
        End Property

        Public ReadOnly Property CellCount As Integer Implements IRange.CellCount
            Get
                Return XlRange.RowCount() * XlRange.ColumnCount()
            End Get
        End Property

        Public ReadOnly Property Locked As Boolean Implements IRange.Locked
            Get
                Return XlRange.FirstCell().Style.Protection.Locked
            End Get
        End Property

        Public ReadOnly Property Name As IName Implements IRange.Name
            Get
                Dim names = XlRange.Worksheet.DefinedNames.Concat(XlRange.Worksheet.Workbook.DefinedNames)
                Dim found As IXLDefinedName = names.FirstOrDefault(Function(n) n.Ranges.Any(AddressOf Covers))
                Return New DefinedName(If(found?.Name, ""))
            End Get
        End Property

        Private Function Covers(other As IXLRange) As Boolean
            Dim mine As IXLRangeAddress = XlRange.RangeAddress
            Dim theirs As IXLRangeAddress = other.RangeAddress
            Return other.Worksheet Is XlRange.Worksheet AndAlso
                theirs.FirstAddress.RowNumber = mine.FirstAddress.RowNumber AndAlso theirs.FirstAddress.ColumnNumber = mine.FirstAddress.ColumnNumber AndAlso
                theirs.LastAddress.RowNumber = mine.LastAddress.RowNumber AndAlso theirs.LastAddress.ColumnNumber = mine.LastAddress.ColumnNumber
        End Function

        Public ReadOnly Property EntireRow As IRange Implements IRange.EntireRow
            Get
                Dim address As IXLRangeAddress = XlRange.RangeAddress
                Return New Range(XlRange.Worksheet.Range(address.FirstAddress.RowNumber, 1, address.LastAddress.RowNumber, XLHelper.MaxColumnNumber))
            End Get
        End Property

        Public ReadOnly Property Validation As IValidation Implements IRange.Validation
            Get
                Return New Validation(XlRange)
            End Get
        End Property

        Public ReadOnly Property Font As IFont Implements IRange.Font
            Get
                Return New Font(XlRange.Style.Font)
            End Get
        End Property

        ' Whole rows take the fill as their own style, as the engine does.
        Public ReadOnly Property Interior As IInterior Implements IRange.Interior
            Get
                Dim rows As IXLRangeAddress = XlRange.RangeAddress
                If XlRange.IsEntireRow() Then Return New Interior(XlRange.Worksheet.Rows(rows.FirstAddress.RowNumber, rows.LastAddress.RowNumber).Style.Fill)
                Return New Interior(XlRange.Style.Fill)
            End Get
        End Property

        Public WriteOnly Property HorizontalAlignment As HAlign Implements IRange.HorizontalAlignment
            Set(value As HAlign)
                Dim alignments() As XLAlignmentHorizontalValues = {XLAlignmentHorizontalValues.General,
                    XLAlignmentHorizontalValues.Left, XLAlignmentHorizontalValues.Center, XLAlignmentHorizontalValues.Right}
                XlRange.Style.Alignment.Horizontal = alignments(value)
            End Set
        End Property

        Public ReadOnly Property Borders As IBorders Implements IRange.Borders
            Get
                Return New Borders(XlRange)
            End Get
        End Property

        Public Sub ClearContents() Implements IRange.ClearContents
            XlRange.Clear(XLClearOptions.Contents)
        End Sub

        Public Sub [Select]() Implements IRange.Select
            RaiseEvent Selected(Me)
        End Sub

        ' Rows as wide as the range (whole rows for an EntireRow) are inserted above it, shifting the
        ' cells below down; ClosedXML adjusts the formulas that refer to the moved cells.
        Public Sub Insert() Implements IRange.Insert
            XlRange.InsertRowsAbove(XlRange.RowCount())
        End Sub

        ' Whole rows shift the cells below up, whole columns those on the right left; a block shifts
        ' up when it is wider than tall, else left. ClosedXML adjusts the formulas.
        Public Sub Delete() Implements IRange.Delete
            Dim up As Boolean = Not XlRange.IsEntireColumn() AndAlso (XlRange.IsEntireRow() OrElse XlRange.ColumnCount() > XlRange.RowCount())
            XlRange.Delete(If(up, XLShiftDeletedCells.ShiftCellsUp, XLShiftDeletedCells.ShiftCellsLeft))
        End Sub

        ' All copies values, formulas (their relative references moved with them) and formats to
        ' the block starting at the destination's first cell; Values copies what the cells show
        ' now, formulas calculated (the source's blank cells are left out).
        Public Sub Copy(destination As IRange, pasteType As PasteType, pasteOperation As PasteOperation, skipBlanks As Boolean, transpose As Boolean) Implements IRange.Copy
            Dim target As IXLCell = CType(destination, Range).XlRange.FirstCell()
            If pasteType = PasteType.All Then
                XlRange.CopyTo(target)
                Return
            End If
            Dim first As IXLAddress = XlRange.RangeAddress.FirstAddress
            Dim values = XlRange.CellsUsed().Select(Function(c) (c.Address, c.Value)).ToList()
            For Each copied In values
                target.CellBelow(copied.Address.RowNumber - first.RowNumber).CellRight(copied.Address.ColumnNumber - first.ColumnNumber).Value = copied.Value
            Next
        End Sub

        ' Changes the changing cell until this cell's formula, calculated again at each try, gives
        ' the goal within 0.001: the secant method from the cell's value, up to 100 tries. The
        ' changing cell keeps its last try; False when the goal was not reached.
        Public Function GoalSeek(goal As Double, changingCell As IRange) As Boolean Implements IRange.GoalSeek
            Dim changing As IXLCell = CType(changingCell, Range).XlRange.FirstCell()
            Dim gap = Function(x As Double) As Double
                          changing.Value = x
                          Dim result As XLCellValue = XlRange.FirstCell().Value
                          Return If(result.IsUnifiedNumber, result.GetUnifiedNumber() - goal, Double.NaN)
                      End Function
            Dim x0 As Double = If(changing.Value.IsUnifiedNumber, changing.Value.GetUnifiedNumber(), 0)
            Dim x1 As Double = x0 + Math.Max(Math.Abs(x0) / 100, 1)
            Dim f0 As Double = gap(x0)
            If Math.Abs(f0) <= 0.001 Then Return True
            For i As Integer = 1 To 100
                Dim f1 As Double = gap(x1)
                If Math.Abs(f1) <= 0.001 Then Return True
                If Double.IsNaN(f0) OrElse Double.IsNaN(f1) OrElse f1 = f0 Then Return False
                Dim x2 As Double = x1 - f1 * (x1 - x0) / (f1 - f0)
                x0 = x1 : f0 = f1 : x1 = x2
            Next
            Return False
        End Function
    End Class

    Friend Class DefinedName
        Implements IName

        Private ReadOnly Name As String

        Friend Sub New(name As String)
            Me.Name = name
        End Sub

        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

End Namespace
