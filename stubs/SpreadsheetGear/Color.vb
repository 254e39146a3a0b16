' Stand-in for the spreadsheet engine's colours.
Namespace SpreadsheetGear

    Public Structure Color
        Private ReadOnly Argb As Integer

        Friend Sub New(color As System.Drawing.Color)
            Argb = color.ToArgb()
        End Sub

        Friend Function ToXLColor() As XLColor
            Return XLColor.FromArgb(Argb)
        End Function
    End Structure

    ''' <summary>
    ''' Only six colours are offered here, far fewer than the engine's Colors class provides.
    ''' </summary>
    Public NotInheritable Class Colors
        Public Shared ReadOnly Property Red As New Color(System.Drawing.Color.Red)
        Public Shared ReadOnly Property Blue As New Color(System.Drawing.Color.Blue)
        Public Shared ReadOnly Property Ivory As New Color(System.Drawing.Color.Ivory)
        Public Shared ReadOnly Property White As New Color(System.Drawing.Color.White)
        Public Shared ReadOnly Property LightGray As New Color(System.Drawing.Color.LightGray)
        Public Shared ReadOnly Property Linen As New Color(System.Drawing.Color.Linen)
    End Class

End Namespace
