' Stand-in for the host's description of one catalogue database (QDAPI.QDVDatabaseInfo).
Namespace QDAPI
    Public Class QDVDatabaseInfo

        Public ReadOnly Property QdvDbPath As QdvDatabasePath
        Public ReadOnly Property ConnectionManager As LorsaTro.Data.ConnectionManager

        Friend Sub New(path As String)
            QdvDbPath = New QdvDatabasePath(path)
            ConnectionManager = Common.GetConnectionManager(path, "")
        End Sub

        ' The type is read for server databases only (005): their main table (Articles or Groups) tells
        ' it. Anything else is of neither type.
        Public ReadOnly Property QDVDatabaseType As Common.DatabaseType
            Get
                If ConnectionManager.TableExists("Articles") Then Return Common.DatabaseType.ArticleDatabase
                If ConnectionManager.TableExists("Groups") Then Return Common.DatabaseType.SetDatabase
                Return CType(0, Common.DatabaseType)
            End Get
        End Property

    End Class
End Namespace
