' Stand-in for the host's database dialog (QDAPI.frmSelectDatabase): a plain dialog where a local
' catalogue file is typed or picked, or a server database address is typed
' (mariadb://user:password@host:port/database). It creates no database.
Namespace QDAPI
    Public Class frmSelectDatabase
        Inherits Form

        Public Enum EAllowedDatabaseTypes
            Any = 0
        End Enum

        Private ReadOnly txtPath As New TextBox With {.Left = 12, .Top = 32, .Width = 430, .Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right}

        Public Property SelectPathMode As Boolean
        ' Databases created in the dialog; the stand-in's dialog creates none.
        Public ReadOnly Property JustAddedDatabases As New List(Of String)

        ' The host's list options (which types, creating, servers) are not offered by the plain dialog.
        Public Sub New(api As Common, allowedTypes As EAllowedDatabaseTypes, option1 As Boolean, option2 As Boolean, waitBar As INotifyProgress, owner As Object)
            Text = "Select database"
            FormBorderStyle = FormBorderStyle.FixedDialog
            MinimizeBox = False
            MaximizeBox = False
            StartPosition = FormStartPosition.CenterScreen
            ClientSize = New Size(540, 100)
            Dim browse As New Button With {.Text = "Browse...", .Left = 450, .Top = 30, .Width = 80}
            Dim ok As New Button With {.Text = "OK", .Left = 370, .Top = 65, .Width = 75, .DialogResult = DialogResult.OK, .Enabled = False}
            Dim cancel As New Button With {.Text = "Cancel", .Left = 455, .Top = 65, .Width = 75, .DialogResult = DialogResult.Cancel}
            Controls.Add(New Label With {.Text = "Catalogue file, or server database (mariadb://user:password@host:port/database):", .Left = 12, .Top = 10, .AutoSize = True})
            Controls.AddRange({txtPath, browse, ok, cancel})
            AcceptButton = ok
            CancelButton = cancel
            AddHandler txtPath.TextChanged, Sub() ok.Enabled = SelectedDatabase <> ""
            AddHandler browse.Click, AddressOf BrowseFile
        End Sub

        Public ReadOnly Property SelectedDatabase As String
            Get
                Return txtPath.Text.Trim()
            End Get
        End Property

        Public ReadOnly Property SelectedDatabaseInfo As QDVDatabaseInfo
            Get
                Return QDVDatabaseList.CreateDatabaseInfo(SelectedDatabase)
            End Get
        End Property

        Private Sub BrowseFile(sender As Object, e As EventArgs)
            Dim patterns = "*" & Common.ArticleDatabaseExtension & ";*" & Common.SetDatabaseExtension
            Using dlg As New OpenFileDialog With {.Title = Text, .Filter = "Catalogue files (" & patterns & ")|" & patterns & "|All files (*.*)|*.*"}
                If dlg.ShowDialog(Me) = DialogResult.OK Then txtPath.Text = dlg.FileName
            End Using
        End Sub

    End Class
End Namespace
