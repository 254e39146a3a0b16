' Stand-in for the spreadsheet engine's window settings of a worksheet: headings (kept as the
' ClosedXML sheet's row and column headers setting) and the sheet's geometry in points.
Namespace SpreadsheetGear

    Public Interface IWorkbookWindowInfo
        WriteOnly Property DisplayHorizontalScrollBar As Boolean
        WriteOnly Property DisplayVerticalScrollBar As Boolean
        WriteOnly Property DisplayWorkbookTabs As Boolean
    End Interface

    Public Interface IWorksheetWindowInfo
        WriteOnly Property DisplayHeadings As Boolean
        Function ColumnToPoints(column As Double) As Double
        Function RowToPoints(row As Double) As Double
    End Interface

    Friend Class WorksheetWindowInfo
        Implements IWorksheetWindowInfo

        Private ReadOnly Sheet As IXLWorksheet

        Friend Sub New(sheet As IXLWorksheet)
            Me.Sheet = sheet
        End Sub

        Public WriteOnly Property DisplayHeadings As Boolean Implements IWorksheetWindowInfo.DisplayHeadings
            Set(value As Boolean)
                Sheet.ShowRowColHeaders = value
            End Set
        End Property

        ''' <summary>Points from the sheet's left edge to the zero-based column (a fraction goes into it).</summary>
        Public Function ColumnToPoints(column As Double) As Double Implements IWorksheetWindowInfo.ColumnToPoints
            Return ToPoints(column, AddressOf ColumnWidth)
        End Function

        ''' <summary>Points from the sheet's top edge to the zero-based row (a fraction goes into it).</summary>
        Public Function RowToPoints(row As Double) As Double Implements IWorksheetWindowInfo.RowToPoints
            Return ToPoints(row, AddressOf RowHeight)
        End Function

        ' A column width in characters of the default font is about 7 pixels a character plus 5,
        ' at 0.75 point a pixel.
        Friend Function ColumnWidth(index As Integer) As Double
            Return (Sheet.Column(index + 1).Width * 7 + 5) * 0.75
        End Function

        Friend Function RowHeight(index As Integer) As Double
            Return Sheet.Row(index + 1).Height
        End Function

        Private Shared Function ToPoints(position As Double, size As Func(Of Integer, Double)) As Double
            Dim whole As Integer = CInt(Math.Floor(position))
            Dim points As Double = 0
            For i As Integer = 0 To whole - 1
                points += size(i)
            Next
            Return points + (position - whole) * size(whole)
        End Function
    End Class

End Namespace
