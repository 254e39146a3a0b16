' Stand-in for the host's data layer (LorsaTro.Data.ConnectionManager): one connection to a catalogue
' database, a local catalogue file (SQLite, through Mono's Mono.Data.Sqlite) or a server database
' (MariaDB, through MySqlConnector, addressed as mariadb://user:password@host:port/database). Every
' method opens the connection on demand and runs inside the current transaction; Dispose releases the
' connection, after which the manager can't be used.
Imports System.Data.Common
Imports Mono.Data.Sqlite
Imports MySqlConnector

Namespace LorsaTro.Data
    Public Class ConnectionManager
        Implements IDisposable

        Private ReadOnly _connection As DbConnection
        Private _transaction As DbTransaction

        Friend Sub New(path As String)
            If QDAPI.QdvDatabasePath.IsRemotePath(path) Then
                Dim address As New Uri(path.Trim())
                Dim user = address.UserInfo.Split({":"c}, 2)
                _connection = New MySqlConnection(New MySqlConnectionStringBuilder With {
                    .Server = address.Host, .Port = CUInt(If(address.Port > 0, address.Port, 3306)),
                    .UserID = Uri.UnescapeDataString(user(0)), .Password = If(user.Length > 1, Uri.UnescapeDataString(user(1)), ""),
                    .Database = address.AbsolutePath.Trim("/"c)}.ConnectionString)
            Else
                IsFileDatabase = True
                _connection = New SqliteConnection("Data Source=" & path)
            End If
        End Sub

        Public ReadOnly Property IsFileDatabase As Boolean

        Public ReadOnly Property Transaction As IDbTransaction
            Get
                Return _transaction
            End Get
        End Property

        Public Sub OpenConnection()
            If _connection.State <> ConnectionState.Open Then _connection.Open()
        End Sub

        Public Function BeginTransaction() As IDbTransaction
            OpenConnection()
            _transaction = _connection.BeginTransaction()
            Return _transaction
        End Function

        Public Sub Commit()
            _transaction.Commit()
            _transaction = Nothing
        End Sub

        Public Function GetDataReader(sql As String) As IDataReader
            Return CreateCommand(sql, Nothing).ExecuteReader()
        End Function

        Public Function ExecuteNonQuery(sql As String, tran As IDbTransaction) As Integer
            Using cmd = CreateCommand(sql, tran)
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        ' Nothing for no row or DBNull.
        Public Function GetScalarValue(sql As String, tran As IDbTransaction) As Object
            Using cmd = CreateCommand(sql, tran)
                Dim value = cmd.ExecuteScalar()
                Return If(value Is DBNull.Value, Nothing, value)
            End Using
        End Function

        ' The reader's schema table: a row per column with ColumnName, DataType and ColumnSize.
        Public Function GetTableSchema(tableName As String) As DataTable
            Using dr = CreateCommand("select * from `" & tableName & "` limit 0", Nothing).ExecuteReader()
                Return dr.GetSchemaTable()
            End Using
        End Function

        Public Function TableExists(tableName As String) As Boolean
            Dim sql = If(IsFileDatabase, "select count(*) from sqlite_master where type = 'table' and name = @name",
                "select count(*) from information_schema.tables where table_schema = database() and table_name = @name")
            Using cmd = CreateCommand(sql, Nothing, "@name", tableName)
                Return CLng(cmd.ExecuteScalar()) > 0
            End Using
        End Function

        Public Function ColumnExists(tableName As String, columnName As String) As Boolean
            Return GetTableSchema(tableName).Rows.Cast(Of DataRow)().Any(Function(r) String.Equals(CStr(r("ColumnName")), columnName, StringComparison.OrdinalIgnoreCase))
        End Function

        ' Dates are kept as numbers: OLE Automation dates.
        Public Function ToDbDateAsNumber(value As Date) As Double
            Return value.ToOADate()
        End Function

        ' A date as a catalogue file's DATETIME column returns it (Mono.Data.Sqlite reads it as a Date);
        ' Date.MinValue for none.
        Public Function ToDateTime(value As Object, dateOnly As Boolean) As Date
            Dim result = If(value Is DBNull.Value, Date.MinValue, CDate(value))
            Return If(dateOnly, result.Date, result)
        End Function

        ' A command on this connection, in the given or else the current transaction, with
        ' parameters given as name, value pairs.
        Friend Function CreateCommand(sql As String, tran As IDbTransaction, ParamArray nameValuePairs As Object()) As DbCommand
            OpenConnection()
            Dim cmd = _connection.CreateCommand()
            cmd.CommandText = sql
            cmd.Transaction = If(CType(tran, DbTransaction), _transaction)
            For i = 0 To nameValuePairs.Length - 2 Step 2
                Dim p = cmd.CreateParameter()
                p.ParameterName = CStr(nameValuePairs(i))
                p.Value = nameValuePairs(i + 1)
                cmd.Parameters.Add(p)
            Next
            Return cmd
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            _connection.Dispose()
        End Sub

    End Class
End Namespace
