' Stand-in for the control set's ControlImage: an image with the name of the state it is drawn in.
Namespace Elegant.Ui

    Public Class ControlImage
        Public ReadOnly Property Name As String
        Public ReadOnly Property Image As Image

        Public Sub New(name As String, image As Image)
            Me.Name = name
            Me.Image = image
        End Sub
    End Class

End Namespace
