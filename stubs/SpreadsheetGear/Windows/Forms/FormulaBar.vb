' Stand-in for the spreadsheet engine's FormulaBar control: a plain control.
Namespace SpreadsheetGear.Windows.Forms

    Public Class FormulaBar
        Inherits UserControl
    End Class

End Namespace
