' Stand-in for the spreadsheet engine's WorkbookView event arguments.
Namespace SpreadsheetGear.Windows.Forms

    Public Class RangeSelectionChangedEventArgs
        Inherits EventArgs

        ''' <summary>The cells the user selected (whole columns or rows when a heading was clicked).</summary>
        Public ReadOnly Property RangeSelection As IRange

        Friend Sub New(rangeSelection As IRange)
            Me.RangeSelection = rangeSelection
        End Sub
    End Class

    ''' <summary>Raised before the user edits a cell: a handler may change the entry or cancel the edit.</summary>
    Public Class CellBeginEditEventArgs
        Inherits EventArgs

        Public Property Entry As String
        Public Property Cancel As Boolean

        Friend Sub New(entry As String)
            Me.Entry = entry
        End Sub
    End Class

    ''' <summary>Raised when the user commits an entry, before it goes into the cell.</summary>
    Public Class CellEndEditEventArgs
        Inherits EventArgs

        Public Property Entry As String

        Friend Sub New(entry As String)
            Me.Entry = entry
        End Sub
    End Class

    Public Class ActiveTabChangedEventArgs
        Inherits EventArgs
    End Class

End Namespace
