' Stand-in for the host's list of catalogue databases (QDAPI.QDVDatabaseList): describing a database,
' and publishing a server database's views.
Namespace QDAPI
    Public NotInheritable Class QDVDatabaseList

        Public Shared Function CreateDatabaseInfo(path As String) As QDVDatabaseInfo
            Return New QDVDatabaseInfo(path)
        End Function

        ' The options (flags, index rebuilding) are the host's; the stand-in's publishing has none.
        Public Shared Sub PublishArticleDatabases(conMgr As LorsaTro.Data.ConnectionManager, waitBar As INotifyProgress, columnName As String, option1 As Boolean, option2 As Boolean, option3 As Boolean, option4 As Boolean, views As DataTable, reCreateIndexes As Boolean)
            Publish(conMgr, columnName, views)
        End Sub

        Public Shared Sub PublishSetDatabases(conMgr As LorsaTro.Data.ConnectionManager, waitBar As INotifyProgress, columnName As String, option1 As Boolean, option2 As Boolean, views As DataTable)
            Publish(conMgr, columnName, views)
        End Sub

        ' Each view (a value of the column, a manufacturer say) gets a tree of its own: a row of
        ' QDVPublishedDatabases with the next free TreeID, tree 1 being the catalogue's own tree. A
        ' name already published, ignoring case, keeps its tree.
        Private Shared Sub Publish(conMgr As LorsaTro.Data.ConnectionManager, columnName As String, views As DataTable)
            Dim published As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
            Using dr = conMgr.GetDataReader("select name, TreeID from QDVPublishedDatabases")
                While dr.Read()
                    published(dr.GetString(0)) = dr.GetInt32(1)
                End While
            End Using
            Dim treeID = published.Values.Concat({1}).Max()
            For Each row As DataRow In views.Rows
                Dim name = CStr(row(columnName))
                If published.ContainsKey(name) Then Continue For
                treeID += 1
                published(name) = treeID
                Using cmd = conMgr.CreateCommand("insert into QDVPublishedDatabases (name, TreeID) values (@name, @treeID)", Nothing, "@name", name, "@treeID", treeID)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Sub

    End Class
End Namespace
