' Stand-in for the spreadsheet engine's worksheets: ClosedXML worksheets, indexed from zero.
Imports SpreadsheetGear.Shapes

Namespace SpreadsheetGear

    Public Interface IWorksheets
        Inherits IEnumerable(Of IWorksheet)
        Default ReadOnly Property Item(name As String) As IWorksheet
        Default ReadOnly Property Item(index As Integer) As IWorksheet
    End Interface

    Public Interface IWorksheet
        ReadOnly Property Cells As IRange
        ReadOnly Property Range As IRange
        Property Name As String
        ReadOnly Property Index As Integer
        ReadOnly Property WindowInfo As IWorksheetWindowInfo
        ReadOnly Property Shapes As IShapes
        Sub Protect(password As String)
        Sub Unprotect(password As String)
        Sub CopyAfter(sheet As IWorksheet)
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

        Default Public ReadOnly Property Item(index As Integer) As IWorksheet Implements IWorksheets.Item
            Get
                Return New Worksheet(Book.Worksheet(index + 1))
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of IWorksheet) Implements IEnumerable(Of IWorksheet).GetEnumerator
            Return InTabOrder(Book).Select(Function(s) CType(New Worksheet(s), IWorksheet)).ToList().GetEnumerator()
        End Function

        ''' <summary>The sheets in tab order; ClosedXML lists them in the order they were added.</summary>
        Friend Shared Function InTabOrder(book As XLWorkbook) As IEnumerable(Of IXLWorksheet)
            Return book.Worksheets.OrderBy(Function(s) s.Position)
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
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

        Public ReadOnly Property Range As IRange Implements IWorksheet.Range
            Get
                Return Cells
            End Get
        End Property

        Public Property Name As String Implements IWorksheet.Name
            Get
                Return Sheet.Name
            End Get
            Set(value As String)
                Sheet.Name = value
            End Set
        End Property

        Public ReadOnly Property Index As Integer Implements IWorksheet.Index
            Get
                Return Sheet.Position - 1
            End Get
        End Property

        Public ReadOnly Property WindowInfo As IWorksheetWindowInfo Implements IWorksheet.WindowInfo
            Get
                Return New WorksheetWindowInfo(Sheet)
            End Get
        End Property

        Public ReadOnly Property Shapes As IShapes Implements IWorksheet.Shapes
            Get
                Return ShapeList.For(Sheet)
            End Get
        End Property

        ' Protecting a protected sheet leaves it as it is. A WorkbookView lets no one type into
        ' the locked cells of a protected sheet; code still writes them.
        Public Sub Protect(password As String) Implements IWorksheet.Protect
            If Not Sheet.IsProtected Then Sheet.Protect(password)
        End Sub

        Public Sub Unprotect(password As String) Implements IWorksheet.Unprotect
            If Sheet.IsProtected Then Sheet.Unprotect(password)
        End Sub

        ' The copy goes right after the given sheet, named as spreadsheet programs name copies:
        ' "Name (2)", or the next number free in the workbook.
        Public Sub CopyAfter(sheet As IWorksheet) Implements IWorksheet.CopyAfter
            Dim number As Integer = 2
            Do While Me.Sheet.Workbook.Worksheets.Contains(CopyName(number))
                number += 1
            Loop
            Me.Sheet.CopyTo(CopyName(number), CType(sheet, Worksheet).Sheet.Position + 1)
        End Sub

        Private Function CopyName(number As Integer) As String
            Dim suffix As String = " (" & number & ")"
            Return Sheet.Name.Substring(0, Math.Min(Sheet.Name.Length, 31 - suffix.Length)) & suffix
        End Function
    End Class

End Namespace
