' Stand-in for the host's description of one catalogue database (QDAPI.QDVDatabaseInfo).
Namespace QDAPI
    Public Class QDVDatabaseInfo

        Public ReadOnly Property QdvDbPath As QdvDatabasePath
        Public ReadOnly Property ConnectionManager As LorsaTro.Data.ConnectionManager

        Friend Sub New(path As String)
            QdvDbPath = New QdvDatabasePath(path)
            ConnectionManager = Common.GetConnectionManager(path, "")
        End Sub

        ' A file's type is its extension; a server database's is its main table (Articles or Groups).
        ' Anything else is of neither type.
        Public ReadOnly Property QDVDatabaseType As Common.DatabaseType
            Get
                If ConnectionManager.IsFileDatabase Then
                    Dim ext = Path.GetExtension(QdvDbPath.FullPath).ToLowerInvariant()
                    If ext = Common.ArticleDatabaseExtension Then Return Common.DatabaseType.ArticleDatabase
                    If ext = Common.SetDatabaseExtension Then Return Common.DatabaseType.SetDatabase
                ElseIf ConnectionManager.TableExists("Articles") Then
                    Return Common.DatabaseType.ArticleDatabase
                ElseIf ConnectionManager.TableExists("Groups") Then
                    Return Common.DatabaseType.SetDatabase
                End If
                Return CType(0, Common.DatabaseType)
            End Get
        End Property

    End Class
End Namespace
