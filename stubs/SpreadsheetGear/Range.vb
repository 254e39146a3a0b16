' Stand-in for the spreadsheet engine's cell ranges: an IRange is a ClosedXML range; row and
' column indexes are zero-based and relative to the range, A1 addresses too.
Imports System.Globalization

Namespace SpreadsheetGear

    Public Enum HAlign
        General
        Left
        Center
        Right
    End Enum

    Public Interface IRange
        Default ReadOnly Property Item(row As Integer, column As Integer) As IRange
        Default ReadOnly Property Item(row1 As Integer, column1 As Integer, row2 As Integer, column2 As Integer) As IRange
        Default ReadOnly Property Item(address As String) As IRange
        Property Value As Object
        WriteOnly Property Formula As String
        ReadOnly Property Text As String
        ReadOnly Property Font As IFont
        ReadOnly Property Interior As IInterior
        WriteOnly Property HorizontalAlignment As HAlign
        ReadOnly Property Borders As IBorders
    End Interface

    Friend Class Range
        Implements IRange

        Friend ReadOnly XlRange As IXLRange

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

        Default Public ReadOnly Property Item(address As String) As IRange Implements IRange.Item
            Get
                Return New Range(XlRange.Range(address))
            End Get
        End Property

        ' Reads the first cell: Nothing when blank, a Double for numbers and dates, else the text,
        ' logical or error. Writing sets every cell of the range.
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
                XlRange.Value = XLCellValue.FromObject(value, CultureInfo.CurrentCulture)
            End Set
        End Property

        ' The engine reads formulas written in the current culture; ClosedXML reads the invariant
        ' form, whose list separator is ",".
        Public WriteOnly Property Formula As String Implements IRange.Formula
            Set(value As String)
                Dim separator As String = CultureInfo.CurrentCulture.TextInfo.ListSeparator
                XlRange.FormulaA1 = If(separator = ",", value, value.Replace(separator, ","))
            End Set
        End Property

        Public ReadOnly Property Text As String Implements IRange.Text
            Get
                Return XlRange.FirstCell().GetFormattedString()
            End Get
        End Property

        Public ReadOnly Property Font As IFont Implements IRange.Font
            Get
                Return New Font(XlRange.Style.Font)
            End Get
        End Property

        Public ReadOnly Property Interior As IInterior Implements IRange.Interior
            Get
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
    End Class

End Namespace
