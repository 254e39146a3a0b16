' Stand-in for the spreadsheet program's automation object, which 011 asks to open the workbook it
' saved. Opening serves the workbook generation, which the stand-in does not do yet.
Namespace Microsoft.Office.Interop.Excel

    Public Class Application
        Public Property Visible As Boolean
        Public ReadOnly Property Workbooks As New Workbooks

        Public Sub Quit()
            Throw New NotImplementedException()
        End Sub
    End Class

    Public Class Workbooks
        Public Function Open(Filename As String) As Object
            Throw New NotImplementedException()
        End Function
    End Class

End Namespace
