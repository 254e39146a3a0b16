' Stand-in for the host's updater form qdv7_updater.UpgradeQDV7, which the updater start (004) hands over to:
' a plain form that shows what it was handed and the three .inf files it finds in the QDV folder.
' It also writes that text to the console when shown, so a run from a terminal can be read.
Namespace qdv7_updater
    Public Class UpgradeQDV7
        Inherits Form

        Private ReadOnly shownText As String

        Public Sub New(arguments As String, isManualUpdate As Boolean, createUnique As Boolean, qdvDir As String,
                       createUniqueSettings As Boolean, edition As String, flag7 As Boolean, flag8 As Boolean)
            Dim lines As New List(Of String) From {
                "Updater (stand-in)",
                "arguments: " & arguments, "isManualUpdate: " & isManualUpdate, "createUnique: " & createUnique,
                "qdvDir: " & qdvDir, "createUniqueSettings: " & createUniqueSettings, "edition: " & edition,
                "flags 7, 8: " & flag7 & ", " & flag8}
            For Each infName In {"QDVVersionNew.inf", "QDVUpdateOptions.inf", "QDVUpdateAddress.inf"}
                Dim fullName = Path.Combine(qdvDir, infName)
                lines.Add(infName & ": " & If(qdvDir <> "" AndAlso File.Exists(fullName), File.ReadAllText(fullName).Trim(), "(none)"))
            Next
            shownText = String.Join(Environment.NewLine, lines)
            Text = "Updater (stand-in)"
            ClientSize = New Size(560, 300)
            Dim box As New TextBox With {.Multiline = True, .ReadOnly = True, .Dock = DockStyle.Fill, .ScrollBars = ScrollBars.Both, .Text = shownText}
            Dim closeButton As New Button With {.Text = "Close", .Dock = DockStyle.Bottom}
            AddHandler closeButton.Click, Sub() Close()
            Controls.Add(box)
            Controls.Add(closeButton)
            AcceptButton = closeButton
            ActiveControl = closeButton
        End Sub

        Protected Overrides Sub OnShown(e As EventArgs)
            MyBase.OnShown(e)
            Console.WriteLine(shownText)
            Console.Out.Flush()
        End Sub

    End Class
End Namespace
