' Copies QDV article or set databases, stored as files in a local directory, into a non-file (SQL
' Server) target database of the same type. MigrateDatabases checks the target, gets table names
' and adapters from Initialize, truncates tables, optionally publishes views and reads their tree
' IDs, then imports each newest file inside one transaction through MigrateDatabase, CopyTableData
' and InsertData. Source rows are read through _conMgrSource, which MigrateDatabase replaces for
' each file, and written through adapters on the target connection. LogAction and
' IsCancellationPending must be assigned before a run, since they are invoked without a null
' check.
Imports System.IO
Imports System.Text
Imports QDAPI
Imports LorsaTro.Data

Public Class MigrateQDVDatabases

    Public Delegate Sub LogDelegate(ByVal text As String)
    Public Shared LogAction As LogDelegate

    Public Delegate Function CancellationPending() As Boolean
    Public Shared IsCancellationPending As CancellationPending

    Sub New(ByVal waitBar As INotifyProgress)
        _waitBar = waitBar
    End Sub

    Private _settings As Settings
    Private _waitBar As INotifyProgress
    ''' <summary>
    ''' Source connection for the file currently being imported; MigrateDatabase sets it, and
    ''' CopyTableData, CopyRelatedTableData and InsertData read it, so those only work while
    ''' MigrateDatabase runs.
    ''' </summary>
    Private _conMgrSource As ConnectionManager
    Private _conMgrTarget As ConnectionManager


    ''' <summary>
    ''' Does nothing when the source path is remote or the target is a file database, and cancels
    ''' when the target's database type differs from the chosen one; a missing source directory ends
    ''' the run after only the header log line.
    ''' </summary>
    Public Sub MigrateDatabases(ByVal settings As Settings)
        Dim di As QDVDatabaseInfo = QDVDatabaseList.CreateDatabaseInfo(settings.TargetPath)
        _conMgrTarget = di.ConnectionManager
        _settings = settings
        If Not QdvDatabasePath.IsRemotePath(settings.SourcePath) Then
            If Not _conMgrTarget.IsFileDatabase Then
                If (di.QDVDatabaseType <> _settings.DbType) Then
                    LogAction.Invoke($"Selected SQL Server database is NOT QDV {_settings.DbType.ToString} database.")
                    Throw New OperationCanceledException
                End If

                LogAction.Invoke($"Migrate {_settings.DbType.ToString} databases.{ControlChars.NewLine}Source: {settings.SourcePath}{ControlChars.NewLine}Target: {di.QdvDbPath.FriendlyName}{ControlChars.NewLine}{ControlChars.NewLine}")


                Dim mainTableName As String = Nothing, appendTableNames As IEnumerable(Of String) = Nothing, replaceTableNames As IEnumerable(Of String) = Nothing
                Dim viewNames As New List(Of String)
                Dim tblData As New List(Of TableData)
                Dim ext As String = Nothing
                Dim mainTa As TableAdapter = Nothing

                Dim sourceInfo As New DirectoryInfo(settings.SourcePath)
                If sourceInfo.Exists Then

                    Initialize(_settings.DbType, mainTableName, appendTableNames, replaceTableNames, tblData, ext, mainTa)

                    Dim tblNamesWithRelData = tblData.Select(Function(i) i.TA.TableName)
                    ' Tables imported per file before the main table; excluded names are removed
                    ' here and again from the truncate list, so they are neither emptied nor
                    ' copied.
                    Dim tableNames = replaceTableNames.Concat(appendTableNames).Except(_settings.ExcludedTableNames)

                    ' The match is on the lowercased extension, so ext must be lowercase; name
                    ' order decides which file supplies the replace-only tables.
                    Dim fileInfoList = sourceInfo.GetFiles().Where(Function(f) f.Extension.ToLowerInvariant = ext).OrderBy(Function(f) f.Name)

                    Using conMgrT = di.ConnectionManager
                        conMgrT.OpenConnection()

                        ' The settings tables are always emptied; with ReplaceAllData the main
                        ' table, its related tables and TreeTable (unless excluded) are emptied
                        ' too, otherwise new rows are appended to existing ones.
                        Dim tableNamesTruncate = replaceTableNames
                        If _settings.ReplaceAllData Then
                            tableNamesTruncate = tableNamesTruncate.Concat({mainTableName}).Concat(tblNamesWithRelData)
                            If Not _settings.ExcludedTableNames.Contains("TreeTable") Then
                                tableNamesTruncate = tableNamesTruncate.Concat({"TreeTable"})
                            End If

                        End If
                        TruncateTables(_conMgrTarget, tableNamesTruncate.Except(_settings.ExcludedTableNames))
                        ' Publishing runs before the transaction opens and returns the view-name
                        ' to tree-ID map used for TreeTable rows; the map is empty when
                        ' PublishViewsOn is None.
                        Dim tids As Dictionary(Of String, Integer) = PublishDatabase(fileInfoList, viewNames, mainTableName, settings.PublishViewsOn)
                        Using tran = conMgrT.BeginTransaction()
                            ' The adapters from Initialize were created before this transaction
                            ' existed, so they are bound to it here.
                            SetTATran(tran, {mainTa}.Concat(tblData.Select(Function(td) td.TA)))

                            For Each f In fileInfoList
                                If IsCancellationPending.Invoke Then Throw New OperationCanceledException
                                ' Only the file that Common.GetLatestDatabaseInDirectory reports
                                ' as newest is imported, compared without regard to case.
                                Dim latestDB As String = Common.GetLatestDatabaseInDirectory(f.FullName)
                                If f.FullName.ToLowerInvariant = latestDB.ToLowerInvariant Then
                                    LogAction.Invoke($"{Environment.NewLine}Import {f.Name}")

                                    MigrateDatabase(f.FullName, mainTableName, tblData, mainTa, tableNames, tids, settings.PublishViewsOn)

                                    ' After the first imported file FieldNames and SettingsTable
                                    ' drop out, so only that file's copies of them reach the
                                    ' target.
                                    tableNames = tableNames.Except(replaceTableNames)
                                Else
                                    LogAction.Invoke($"INFO: Skip {f.Name}, there is more recent version of this database: {New FileInfo(latestDB).Name}")
                                End If
                            Next
                            ' Reached only when every file imported without an exception;
                            ' cancellation or any failure leaves the transaction uncommitted when
                            ' it is disposed.
                            conMgrT.Commit()
                        End Using

                    End Using
                End If


            End If
        End If

    End Sub

    ''' <summary>
    ''' Registers one insert parameter per target column except RowID, sized by the schema's
    ''' ColumnSize; String, Double, Int32, Int64, Byte and byte-array columns get a matching DbType,
    ''' and any other type gets no explicit assignment.
    ''' </summary>
    Public Shared Sub AddTableColumnsToTableAdapter(conMgr As ConnectionManager, tableName As String, ta As TableAdapter)
        Dim tblSchema As DataTable = conMgr.GetTableSchema(tableName)
        For Each dr As DataRow In tblSchema.Rows
            If (dr("ColumnName") = "RowID") Then Continue For
            Dim columnDbType As DbType
            If (dr("DataType") = GetType(String)) Then
                columnDbType = DbType.String
            ElseIf (dr("DataType") = GetType(Double)) Then
                columnDbType = DbType.Double
            ElseIf (dr("DataType") = GetType(Integer)) Then
                columnDbType = DbType.Int32
            ElseIf (dr("DataType") = GetType(Int64)) Then
                columnDbType = DbType.Int64
            ElseIf (dr("DataType") = GetType(Byte)) Then
                columnDbType = DbType.Byte
            ElseIf (dr("DataType").FullName = "System.Byte[]") Then
                columnDbType = DbType.Binary
            End If
            ta.AddParameter(CType(dr("ColumnName"), String), columnDbType, CType(dr("ColumnSize"), Integer), Nothing)
        Next
    End Sub

    ''' <summary>
    ''' Copies each related row whose foreign key equals the source main row's RowID, rewriting that
    ''' key to the RowID the target assigned: source article 17 inserted as 905 has its rows keyed
    ''' 17 re-inserted with key 905. The values dictionary is reused, each row overwriting every
    ''' column read.
    ''' </summary>
    Private Sub CopyRelatedTableData(ta As TableAdapter, sourceRowID As Long, newRowID As Long, tableName As String, fKeyName As String)
        Dim values As New Dictionary(Of String, Object)
        Using dr = _conMgrSource.GetDataReader("select * from " & tableName & " where " & fKeyName & " = " & sourceRowID)
            While dr.Read
                For i = 0 To dr.FieldCount - 1
                    values(dr.GetName(i)) = dr.GetValue(i)
                Next
                values(fKeyName) = newRowID
                ta.Insert(values)
            End While
        End Using
    End Sub

    ''' <summary>
    ''' Copies all rows of one table only when it exists in both source and target. Defaults seeded
    ''' into values cover columns the target expects but an older source lacks; source columns
    ''' overwrite them row by row. With related tables, each inserted main row is followed by its
    ''' related rows.
    ''' </summary>
    Private Sub CopyTableData(ta As TableAdapter, relTables As IEnumerable(Of TableData))
        If _conMgrSource.TableExists(ta.TableName) AndAlso _conMgrTarget.TableExists(ta.TableName) Then
            Dim hasRels As Boolean = relTables IsNot Nothing AndAlso relTables.Any
            LogAction.Invoke("         Import " & ta.TableName & If(hasRels, " with related tables: " & String.Join(", ", relTables.Select(Function(td) td.TA.TableName)), ""))

            Dim values As New Dictionary(Of String, Object)
            Select Case ta.TableName
                Case "Groups"
                    If ta.InsertCommand.Parameters.Contains("@ArticleDate") AndAlso Not _conMgrSource.ColumnExists(ta.TableName, "ArticleDate") Then
                        values("ArticleDate") = _conMgrTarget.ToDbDateAsNumber(DateTime.Now)
                    End If
                    If ta.InsertCommand.Parameters.Contains("@KeepDepths") AndAlso Not _conMgrSource.ColumnExists(ta.TableName, "KeepDepths") Then
                        values("KeepDepths") = 0
                    End If
                    If ta.InsertCommand.Parameters.Contains("@SetImage") AndAlso Not _conMgrSource.ColumnExists(ta.TableName, "SetImage") Then
                        values("SetImage") = DBNull.Value
                    End If
                Case "FieldNames"
                    ' Starts empty and is replaced whenever the source has this column, since
                    ' InsertData writes every source field.
                    values("ColumnXLFormula") = ""
            End Select
            Dim rowCount As Integer
            Using dr As IDataReader = _conMgrSource.GetDataReader("select * from " & ta.TableName)
                While dr.Read
                    Dim resultRowID As Long = InsertData(dr, values, ta)
                    ' InsertData yields Long.MinValue for a row the adapter did not insert; such
                    ' rows are logged, not counted, and get no related rows.
                    If (resultRowID > Long.MinValue) Then
                        If (hasRels) Then
                            For Each td In relTables
                                CopyRelatedTableData(td.TA, CType(dr("RowID"), Long), resultRowID, td.TA.TableName, td.ForeignKeyName)
                            Next
                        End If
                        ' Tested before the increment, so the cancel check and progress dot happen
                        ' on the 1st, 201st, 401st inserted row and so on.
                        If (rowCount Mod 200 = 0) Then
                            If (IsCancellationPending.Invoke) Then Throw New OperationCanceledException
                            LogAction.Invoke(".")
                        End If
                        rowCount += 1
                    Else
                        LogAction.Invoke("WARNING: Row id " & dr("RowID").ToString & " was NOT inserted.")
                        If (IsCancellationPending.Invoke) Then Throw New OperationCanceledException
                    End If
                End While
            End Using
            If rowCount > 0 Then
                LogAction.Invoke("   (" & rowCount & " rows)")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens one source file into _conMgrSource, copies the per-file tables without relations and
    ''' then the main table with its related tables; the source connection is disposed on exit.
    ''' </summary>
    Private Sub MigrateDatabase(fullName As String, mainTableName As String, tableData As List(Of TableData), mainTa As TableAdapter, tableNames As IEnumerable(Of String), viewTreeIDs As Dictionary(Of String, Integer), viewsOn As PublishViewsOn)
        _conMgrSource = Common.GetConnectionManager(fullName, "")
        Using conMgrS = _conMgrSource
            conMgrS.OpenConnection()

            For Each tableName In tableNames
                Dim ta As TableAdapter = GetTableAdapter(_conMgrTarget, tableName)
                ' TreeTable rows get one TreeID per file: 1, unless views are published and the
                ' view name from the file's first main-table row matches a published name in upper
                ' case.
                If (tableName = "TreeTable") Then
                    Dim treeID As Integer = 1
                    If (viewsOn <> PublishViewsOn.None) Then
                        Dim dbViewName As String = GetDatabaseViewName(conMgrS, mainTableName, viewsOn.ToString)
                        If (dbViewName IsNot Nothing AndAlso viewTreeIDs.ContainsKey(dbViewName.ToUpper)) Then
                            treeID = viewTreeIDs(dbViewName.ToUpper)
                        End If
                    End If
                    ta.InsertCommand.Parameters("@TreeID").Value = treeID
                End If
                CopyTableData(ta, Nothing)
            Next

            CopyTableData(mainTa, tableData)
        End Using

    End Sub

    ''' <summary>
    ''' Runs TRUNCATE TABLE on each listed table the target has, skipping absent ones and checking
    ''' for cancellation before each.
    ''' </summary>
    Private Shared Sub TruncateTables(ByVal conMgr As ConnectionManager, ByVal tableNames As IEnumerable(Of String))
        If tableNames.Count > 0 Then
            LogAction.Invoke($"Truncate tables {String.Join(", ", tableNames)}")
        End If
        For Each tn In tableNames
            If IsCancellationPending.Invoke Then Throw New OperationCanceledException
            If conMgr.TableExists(tn) Then
                conMgr.ExecuteNonQuery("TRUNCATE TABLE " + tn, conMgr.Transaction)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Passes the view names as a one-column table, the column named after the PublishViewsOn
    ''' member, to the article or set publishing routine; the wait bar is stopped even if publishing
    ''' throws.
    ''' </summary>
    Private Sub PublishDatabases(ByVal viewNames As IEnumerable(Of String), conMgrT As ConnectionManager, dbType As Common.DatabaseType, ByVal viewsOn As PublishViewsOn)
        _waitBar.StartProcess($"Publish databases by {viewsOn.ToString} column", 100, True, False, 5000)
        LogAction.Invoke($"Publish databases by {viewsOn.ToString} column")
        Try
            Using dt As New DataTable
                dt.Columns.Add(New DataColumn(viewsOn.ToString, GetType(String)))
                For Each vn In viewNames
                    dt.Rows.Add(vn)
                Next
                If dbType = QDAPI.Common.DatabaseType.ArticleDatabase Then
                    QDVDatabaseList.PublishArticleDatabases(conMgrT, _waitBar, viewsOn.ToString, True, False, False, False, dt, My.Settings.ReCreateArticleIndexes)
                Else
                    QDVDatabaseList.PublishSetDatabases(conMgrT, _waitBar, viewsOn.ToString, True, False, dt)
                End If
            End Using
        Finally
            _waitBar.StopProcess()
        End Try
    End Sub

    ''' <summary>
    ''' Keys are upper-cased so lookups ignore case; two published names differing only in case
    ''' would make Add throw.
    ''' </summary>
    Private Function GetManufacturerTreeIDs(conMgrT As ConnectionManager) As Dictionary(Of String, Integer)
        _waitBar.StartProcess("Get Manufacturer Tree IDs", 100, True, False, 5000)
        Dim tids As New Dictionary(Of String, Integer)
        Try
            ' The target's connection manager is shared with the import that follows, so it stays
            ' open.
            conMgrT.OpenConnection()
            Using dr = conMgrT.GetDataReader("select name, TreeID from QDVPublishedDatabases")
                While dr.Read
                    tids.Add(dr.GetString(0).ToUpper, dr.GetInt32(1))
                End While
                Return tids
            End Using
        Finally
            _waitBar.StopProcess()
        End Try
    End Function

    ''' <summary>
    ''' Reads the column from the table's first row by RowID; the PublishViewsOn member name serves
    ''' directly as the column name, and callers treat Nothing as no view.
    ''' </summary>
    Private Function GetDatabaseViewName(conMgr As ConnectionManager, tableName As String, columnName As String) As String
        Return conMgr.GetScalarValue($"select {columnName} from {tableName} order by RowID limit 1", Nothing)
    End Function

    ''' <summary>
    ''' Fills values with every field of the current row and inserts it. ArticleDate and AlterDate
    ''' are converted from the source's date form to the target's numeric one; a 300-character
    ''' Description with a DescriptionMaxLength of 255 keeps its first 255 characters.
    ''' </summary>
    Private Function InsertData(ByVal dr As IDataReader, values As Dictionary(Of String, Object), ta As TableAdapter) As Long
        For iColumn As Integer = 0 To dr.FieldCount - 1
            Dim field As String = dr.GetName(iColumn)
            Select Case field
                Case "ArticleDate", "AlterDate"
                    values.Item(field) = _conMgrTarget.ToDbDateAsNumber(_conMgrSource.ToDateTime(dr.GetValue(iColumn), False))
                Case "Description"
                    Dim descr As String = dr.GetString(iColumn)
                    If (descr.Length > My.Settings.DescriptionMaxLength) Then
                        values.Item(field) = descr.Substring(0, My.Settings.DescriptionMaxLength)
                    Else
                        values(field) = descr
                    End If
                Case Else
                    values.Item(field) = dr.GetValue(iColumn)
            End Select
        Next
        Return ta.Insert(values)
    End Function

    ''' <summary>
    ''' Liefert die Tabellenname/Tree-ID zurück, sofern Manufacturer übernommen werden soll.
    ''' </summary>
    Private Function PublishDatabase(dbFiles As IEnumerable(Of FileInfo), viewNames As List(Of String), tableName As String, viewsOn As PublishViewsOn) As Dictionary(Of String, Integer)
        ' View names come only from the newest file of each name; a file that fails to open or
        ' read is logged and skipped. The test uses the stored settings, which the caller passes
        ' as viewsOn too.
        If (_settings.PublishViewsOn <> PublishViewsOn.None) Then
            For Each f In dbFiles
                Dim latestDB As String = Common.GetLatestDatabaseInDirectory(f.FullName)
                If f.FullName.ToLowerInvariant = latestDB.ToLowerInvariant Then
                    Try
                        Using conMgrS = Common.GetConnectionManager(f.FullName, "")
                            Dim viewName As String = GetDatabaseViewName(conMgrS, tableName, viewsOn.ToString)
                            If (viewName IsNot Nothing) Then
                                viewNames.Add(viewName)
                            End If
                        End Using
                    Catch ex As Exception
                        LogAction.Invoke($"ERROR: Get {viewsOn.ToString} from {f.Name} failed.")
                    End Try
                End If
            Next
            ' The main table name picks the type: Articles publishes article databases, anything
            ' else set databases.
            PublishDatabases(viewNames.Distinct, _conMgrTarget, If(tableName = "Articles", Common.DatabaseType.ArticleDatabase, Common.DatabaseType.SetDatabase), viewsOn)
            Return GetManufacturerTreeIDs(_conMgrTarget)
        Else
            Return New Dictionary(Of String, Integer)
        End If
    End Function
    ''' <summary>
    ''' Returns through its ByRef arguments the layout for the database type: FieldNames and
    ''' SettingsTable are replace-only, TreeTable (plus GlobalVars for sets) is appended, and
    ''' related tables link to the main table by IDInArticles or IDInGroups. The main adapter's
    ''' parameters come from the target schema.
    ''' </summary>
    Private Sub Initialize(DbType As Common.DatabaseType, ByRef mainTableName As String, ByRef appendTableNames As IEnumerable(Of String), ByRef replaceTableNames As IEnumerable(Of String), ByRef tblData As List(Of TableData), ByRef ext As String, ByRef ta As TableAdapter)
        replaceTableNames = {"FieldNames", "SettingsTable"}
        If (DbType = Common.DatabaseType.ArticleDatabase) Then
            mainTableName = "Articles"
            appendTableNames = {"TreeTable"}
            tblData.Add(New TableData(GetTableAdapter(_conMgrTarget, "ColumnsDataMT"), "IDInArticles"))
            tblData.Add(New TableData(GetTableAdapter(_conMgrTarget, "ColumnsDataWF"), "IDInArticles"))
            tblData.Add(New TableData(GetTableAdapter(_conMgrTarget, "xTendedFieldData"), "IDInArticles"))
            ext = Common.ArticleDatabaseExtension
        Else
            mainTableName = "Groups"
            appendTableNames = {"TreeTable", "GlobalVars"}
            tblData.Add(New TableData(GetTableAdapter(_conMgrTarget, "xTendedFieldData"), "IDInGroups"))
            ext = Common.SetDatabaseExtension
        End If

        ta = New TableAdapter(_conMgrTarget, mainTableName, False, Nothing, "RowID")
        AddTableColumnsToTableAdapter(_conMgrTarget, ta.TableName, ta)
    End Sub

    Private Sub SetTATran(tran As IDbTransaction, TAs As IEnumerable(Of TableAdapter))
        For Each ta In TAs
            ta.Transaction = tran
        Next
    End Sub

    ''' <summary>
    ''' Builds an adapter keyed on RowID with one parameter per target column, joined to whatever
    ''' transaction the connection holds at that moment.
    ''' </summary>
    Private Function GetTableAdapter(conMgr As ConnectionManager, tableName As String) As TableAdapter
        Dim ta As New TableAdapter(conMgr, tableName, False, Nothing, "RowID")
        ta.Transaction = conMgr.Transaction
        AddTableColumnsToTableAdapter(conMgr, tableName, ta)
        Select Case tableName
            Case "TreeTable", "GlobalVars" 'Beim Kopieren der Daten aus Set kann diese Tabelle bereits befüllt sein.
                ta.IgnoreDuplicatedPrimaryKeyOnInsert = True
        End Select

        Return ta
    End Function

End Class
