' Stand-in for the spreadsheet engine's factory: opens a workbook file (or makes a blank one) in a
' workbook set of its own.
Imports System.Globalization

Namespace SpreadsheetGear

    Public NotInheritable Class Factory

        ''' <summary>ClosedXML reads the file's numbers and dates as the file stores them, whatever the culture.</summary>
        Public Shared Function GetWorkbook(filename As String, culture As CultureInfo) As IWorkbook
            Return New WorkbookSet().Add(New XLWorkbook(filename))
        End Function

        ''' <summary>A blank workbook with one sheet, "Sheet1".</summary>
        Public Shared Function GetWorkbook() As IWorkbook
            Dim book As New XLWorkbook()
            book.AddWorksheet("Sheet1")
            Return New WorkbookSet().Add(book)
        End Function

    End Class

End Namespace
