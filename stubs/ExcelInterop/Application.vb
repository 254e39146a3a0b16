' Stand-in for the spreadsheet program's automation object, which 011 asks to open the workbook it
' saved. There is no spreadsheet program to show it in: Open reads the file as a workbook (ClosedXML)
' and says on the console that it did, with its sheets; a file that is no workbook throws.
Namespace Microsoft.Office.Interop.Excel

    Public Class Application
        Public Property Visible As Boolean
        Public ReadOnly Property Workbooks As New Workbooks

        ''' <summary>Nothing stays open, so there is nothing to close.</summary>
        Public Sub Quit()
        End Sub
    End Class

    Public Class Workbooks
        Public Sub Open(Filename As String)
            Using book As New ClosedXML.Excel.XLWorkbook(Filename)
                Console.WriteLine("Excel stand-in: opened {0}, sheets {1}", Filename, String.Join(", ", book.Worksheets.Select(Function(s) s.Name)))
            End Using
        End Sub
    End Class

End Namespace
