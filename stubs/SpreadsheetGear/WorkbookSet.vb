' Stand-in for the spreadsheet engine's workbook set (the books a view holds and how they calculate);
' the books themselves are ClosedXML workbooks.
Namespace SpreadsheetGear

    Public Enum Calculation
        Manual
        Automatic
    End Enum

    Public Interface IWorkbookSet
        Property BackgroundCalculation As Boolean
        Property Calculation As Calculation
        ReadOnly Property Workbooks As IWorkbooks
        Sub CalculateFull()
    End Interface

    Public Interface IWorkbooks
        Function Open(filename As String) As IWorkbook
    End Interface

    Friend Class WorkbookSet
        Implements IWorkbookSet, IWorkbooks

        Friend ReadOnly Books As New List(Of Workbook)
        ' Raised when the books or their calculated values change, so a view can redraw.
        Friend Event Changed()

        ' ClosedXML calculates a formula when its value is read; these two settings are only kept.
        Public Property BackgroundCalculation As Boolean Implements IWorkbookSet.BackgroundCalculation
        Public Property Calculation As Calculation = Calculation.Automatic Implements IWorkbookSet.Calculation

        ''' <summary>The book opened last; a view shows it.</summary>
        Friend ReadOnly Property ActiveWorkbook As Workbook
            Get
                Return Books.LastOrDefault()
            End Get
        End Property

        Public ReadOnly Property Workbooks As IWorkbooks Implements IWorkbookSet.Workbooks
            Get
                Return Me
            End Get
        End Property

        Public Function Open(filename As String) As IWorkbook Implements IWorkbooks.Open
            Return Add(New XLWorkbook(filename))
        End Function

        Friend Function Add(book As XLWorkbook) As Workbook
            Dim added As New Workbook(Me, book)
            Books.Add(added)
            RaiseEvent Changed()
            Return added
        End Function

        Friend Sub Remove(book As Workbook)
            Books.Remove(book)
            RaiseEvent Changed()
        End Sub

        Public Sub CalculateFull() Implements IWorkbookSet.CalculateFull
            For Each book As Workbook In Books
                book.Book.RecalculateAllFormulas()
            Next
            RaiseEvent Changed()
        End Sub
    End Class

End Namespace
