' Stand-in for the spreadsheet engine's worksheets: ClosedXML worksheets.
Namespace SpreadsheetGear

    Public Interface IWorksheets
        Default ReadOnly Property Item(name As String) As IWorksheet
    End Interface

    Public Interface IWorksheet
        ReadOnly Property Cells As IRange
    End Interface

    Friend Class Worksheets
        Implements IWorksheets

        Private ReadOnly Book As XLWorkbook

        Friend Sub New(book As XLWorkbook)
            Me.Book = book
        End Sub

        ' Nothing when the book has no sheet of that name.
        Default Public ReadOnly Property Item(name As String) As IWorksheet Implements IWorksheets.Item
            Get
                Dim sheet As IXLWorksheet = Nothing
                If Book.TryGetWorksheet(name, sheet) Then Return New Worksheet(sheet)
                Return Nothing
            End Get
        End Property
    End Class

    Friend Class Worksheet
        Implements IWorksheet

        Friend ReadOnly Sheet As IXLWorksheet

        Friend Sub New(sheet As IXLWorksheet)
            Me.Sheet = sheet
        End Sub

        Public ReadOnly Property Cells As IRange Implements IWorksheet.Cells
            Get
                Return New Range(Sheet.AsRange())
            End Get
        End Property
    End Class

End Namespace
