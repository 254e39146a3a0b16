' Stand-in for the host's table adapter (LorsaTro.Data.TableAdapter): inserts rows into one table
' through a command with a parameter "@" & column for each column added. The migration (005) inserts
' only into server databases.
Imports System.Data.Common
Imports MySqlConnector

Namespace LorsaTro.Data
    Public Class TableAdapter

        Private ReadOnly _conMgr As ConnectionManager

        Public ReadOnly Property TableName As String
        Public Property Transaction As IDbTransaction
        ' A row whose key is already in the table is then left out, and Insert returns Long.MinValue.
        Public Property IgnoreDuplicatedPrimaryKeyOnInsert As Boolean
        Public ReadOnly Property InsertCommand As DbCommand

        ' The host's reading options (filling, a filter) and its key column serve reading and
        ' updating, which the stand-in does not do: the key column is filled by the database.
        Public Sub New(conMgr As ConnectionManager, tableName As String, fill As Boolean, filter As String, keyColumn As String)
            _conMgr = conMgr
            Me.TableName = tableName
            InsertCommand = conMgr.CreateCommand("", Nothing)
        End Sub

        Public Sub AddParameter(columnName As String, dbType As DbType, size As Integer, sourceColumn As String)
            Dim p = InsertCommand.CreateParameter()
            p.ParameterName = "@" & columnName
            p.DbType = dbType
            p.Size = size
            p.SourceColumn = If(sourceColumn, columnName)
            p.Value = DBNull.Value
            InsertCommand.Parameters.Add(p)
        End Sub

        ' Sets the parameters named by the keys (other keys are ignored, other parameters keep their
        ' values) and inserts a row; returns its new key.
        Public Function Insert(values As Dictionary(Of String, Object)) As Long
            For Each kv In values
                If InsertCommand.Parameters.Contains("@" & kv.Key) Then InsertCommand.Parameters("@" & kv.Key).Value = If(kv.Value, DBNull.Value)
            Next
            Dim params = InsertCommand.Parameters.Cast(Of DbParameter)()
            InsertCommand.CommandText = "insert into `" & TableName & "` (" & String.Join(", ", params.Select(Function(p) "`" & p.SourceColumn & "`")) &
                ") values (" & String.Join(", ", params.Select(Function(p) p.ParameterName)) & ")"
            _conMgr.OpenConnection()
            InsertCommand.Transaction = CType(Transaction, DbTransaction)
            Try
                InsertCommand.ExecuteNonQuery()
            Catch ex As MySqlException When IgnoreDuplicatedPrimaryKeyOnInsert AndAlso ex.ErrorCode = MySqlErrorCode.DuplicateKeyEntry
                Return Long.MinValue
            End Try
            Return CLng(_conMgr.GetScalarValue("select last_insert_id()", Transaction))
        End Function

    End Class
End Namespace
