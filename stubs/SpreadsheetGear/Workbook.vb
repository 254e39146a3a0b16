' Stand-in for the spreadsheet engine's workbook: a ClosedXML workbook in a workbook set.
Namespace SpreadsheetGear

    Public Enum FileFormat
        OpenXMLWorkbook
    End Enum

    Public Interface IWorkbook
        ReadOnly Property Worksheets As IWorksheets
        ReadOnly Property ActiveWorksheet As IWorksheet
        Sub Close()
        Sub SaveAs(filename As String, fileFormat As FileFormat)
    End Interface

    Friend Class Workbook
        Implements IWorkbook

        Friend ReadOnly WorkbookSet As WorkbookSet
        Friend ReadOnly Book As XLWorkbook

        Friend Sub New(workbookSet As WorkbookSet, book As XLWorkbook)
            Me.WorkbookSet = workbookSet
            Me.Book = book
        End Sub

        Public ReadOnly Property Worksheets As IWorksheets Implements IWorkbook.Worksheets
            Get
                Return New Worksheets(Book)
            End Get
        End Property

        ''' <summary>The sheet whose tab is active (kept by ClosedXML), else the first.</summary>
        Public ReadOnly Property ActiveWorksheet As IWorksheet Implements IWorkbook.ActiveWorksheet
            Get
                Return New Worksheet(If(Book.Worksheets.FirstOrDefault(Function(s) s.TabActive), Book.Worksheet(1)))
            End Get
        End Property

        Public Sub Close() Implements IWorkbook.Close
            WorkbookSet.Remove(Me)
            Book.Dispose()
        End Sub

        ' Formulas are evaluated on saving, so the file holds their values for readers that don't calculate.
        Public Sub SaveAs(filename As String, fileFormat As FileFormat) Implements IWorkbook.SaveAs
            Book.SaveAs(filename, New ClosedXML.Excel.SaveOptions With {.EvaluateFormulasBeforeSaving = True})
        End Sub
    End Class

End Namespace
