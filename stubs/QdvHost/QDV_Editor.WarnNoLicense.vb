' Stand-in for the host editor's warning that compiling macros needs a programming licence: a small
' window with the text, which it also writes to the console.
Namespace QDV_Editor

    Public Class WarnNoLicense
        Inherits Form

        Public Sub New()
            Text = "Programming licence"
            ClientSize = New Size(420, 120)
            Controls.Add(New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter,
                .Text = "Without a valid programming licence, macros can be saved but not compiled."})
        End Sub

        Protected Overrides Sub OnLoad(e As EventArgs)
            MyBase.OnLoad(e)
            Console.WriteLine("[{0}] {1}", Text, Controls(0).Text)
        End Sub
    End Class

End Namespace
