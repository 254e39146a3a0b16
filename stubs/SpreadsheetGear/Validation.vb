' Stand-in for the spreadsheet engine's data validation of a range, kept as ClosedXML data
' validation (saved with the workbook); a WorkbookView refuses an entry that breaks it.
Imports System.Globalization

Namespace SpreadsheetGear

    Public Enum ValidationType
        [Decimal]
    End Enum

    Public Enum ValidationAlertStyle
        [Stop]
    End Enum

    Public Enum ValidationOperator
        Between
    End Enum

    Public Interface IValidation
        WriteOnly Property ErrorMessage As String
        WriteOnly Property InputMessage As String
        Sub Delete()
        Sub Add(type As ValidationType, alertStyle As ValidationAlertStyle, validationOperator As ValidationOperator, formula1 As String, formula2 As String)
    End Interface

    Friend Class Validation
        Implements IValidation

        Private ReadOnly XlRange As IXLRange

        Friend Sub New(xlRange As IXLRange)
            Me.XlRange = xlRange
        End Sub

        Public WriteOnly Property ErrorMessage As String Implements IValidation.ErrorMessage
            Set(value As String)
                XlRange.GetDataValidation().ErrorMessage = value
            End Set
        End Property

        Public WriteOnly Property InputMessage As String Implements IValidation.InputMessage
            Set(value As String)
                XlRange.GetDataValidation().InputMessage = value
            End Set
        End Property

        Public Sub Delete() Implements IValidation.Delete
            XlRange.Worksheet.DataValidations.Delete(Function(v) v.Ranges.Any(Function(r) r.Intersects(XlRange)))
        End Sub

        ' The bounds are numbers written in the current culture.
        Public Sub Add(type As ValidationType, alertStyle As ValidationAlertStyle, validationOperator As ValidationOperator, formula1 As String, formula2 As String) Implements IValidation.Add
            Dim rule As IXLDataValidation = XlRange.CreateDataValidation()
            ' Both bounds must parse as plain numbers, so a bound written as a formula or cell
            ' reference throws here, unlike SpreadsheetGear, which accepts formulas; the type,
            ' alert style and operator arguments are ignored, and every rule becomes a decimal
            ' Between with a Stop alert.
            rule.Decimal.Between(Double.Parse(formula1, CultureInfo.CurrentCulture), Double.Parse(formula2, CultureInfo.CurrentCulture))
            rule.ErrorStyle = XLErrorStyle.Stop
        End Sub

        ''' <summary>True when the typed entry keeps the cell's decimal rule (or the cell has none).</summary>
        Friend Shared Function Accepts(cell As IXLCell, entry As String) As Boolean
            If Not cell.HasDataValidation Then Return True
            Dim rule As IXLDataValidation = cell.GetDataValidation()
            If rule.AllowedValues <> XLAllowedValues.Decimal OrElse rule.Operator <> XLOperator.Between Then Return True
            Dim number As Double
            Return Double.TryParse(entry, NumberStyles.Float, CultureInfo.CurrentCulture, number) AndAlso
                number >= Double.Parse(rule.MinValue, CultureInfo.InvariantCulture) AndAlso number <= Double.Parse(rule.MaxValue, CultureInfo.InvariantCulture)
        End Function
    End Class

End Namespace
