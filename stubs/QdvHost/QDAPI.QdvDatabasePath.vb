' Stand-in for the host's catalogue database path (QDAPI.QdvDatabasePath): a local catalogue file, or a
' server database written as mariadb://user:password@host:port/database.
Namespace QDAPI
    Public Class QdvDatabasePath

        Public ReadOnly Property FullPath As String

        Public Sub New(fullPath As String)
            Me.FullPath = fullPath
        End Sub

        Public Shared Function IsRemotePath(path As String) As Boolean
            Return path IsNot Nothing AndAlso path.Trim().StartsWith("mariadb://", StringComparison.OrdinalIgnoreCase)
        End Function

        ' The file name, or "database on host:port" without the user and password.
        Public ReadOnly Property FriendlyName As String
            Get
                If Not IsRemotePath(FullPath) Then Return Path.GetFileName(FullPath)
                Dim address As New Uri(FullPath.Trim())
                Return address.AbsolutePath.Trim("/"c) & " on " & address.Host & ":" & If(address.Port > 0, address.Port, 3306)
            End Get
        End Property

    End Class
End Namespace
