' Stand-in for the control set's Button: a WinForms button that shows its "Normal" small image.
Namespace Elegant.Ui

    Public Class Button
        Inherits System.Windows.Forms.Button

        Public Sub New()
            SmallImages = New ButtonImages(Me)
        End Sub

        Public Shadows WriteOnly Property FlatStyle As FlatStyle
            Set(value As FlatStyle)
                MyBase.FlatStyle = If(value = Elegant.Ui.FlatStyle.Flat, System.Windows.Forms.FlatStyle.Flat, System.Windows.Forms.FlatStyle.Standard)
            End Set
        End Property

        ''' <summary>The control set's designer identifier; only kept.</summary>
        Public Property Id As String
        Public ReadOnly Property SmallImages As ButtonImages
        ' The plain button has no visual theme; these are only kept.
        Public Property UseVisualThemeForBackground As Boolean
        Public Property UseVisualThemeForForeground As Boolean
    End Class

    Public Class ButtonImages
        Public ReadOnly Property Images As ControlImageCollection

        Friend Sub New(owner As Button)
            Images = New ControlImageCollection(owner)
        End Sub
    End Class

    Public Class ControlImageCollection
        Inherits List(Of ControlImage)

        Private ReadOnly Owner As Button

        Friend Sub New(owner As Button)
            Me.Owner = owner
        End Sub

        Public Shadows Sub AddRange(images As ControlImage())
            MyBase.AddRange(images)
            Owner.Image = Find(Function(i) i.Name = "Normal")?.Image
        End Sub
    End Class

End Namespace
