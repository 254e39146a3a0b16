Imports System.Data.Common
Imports Newtonsoft.Json.Linq

''' <summary>
''' A command run by the web service on the connection's session, with its parameters.
''' </summary>
Public Class DbCommandService
    Inherits DbCommand

    ''' <summary>
    ''' Stored as the service's own CommandType and converted by integer value both ways, so the two
    ''' enums' members must share their numbers; this number is what Execute sends as commandType.
    ''' </summary>
    Private commandTypeValue As LorsaTro.Server.CommandType = LorsaTro.Server.CommandType.Text
    ''' <summary>
    ''' Backs the Parameters collection, so parameters added there are the ones Execute sends.
    ''' </summary>
    Private ReadOnly parameterList As New DbParameterCollectionService

    Public Overrides Property CommandText As String
    Public Overrides Property CommandTimeout As Integer = 30
    Public Overrides Property DesignTimeVisible As Boolean
    Public Overrides Property UpdatedRowSource As UpdateRowSource
    Protected Overrides Property DbConnection As DbConnection
    Protected Overrides Property DbTransaction As DbTransaction

    Public Overrides Property CommandType As System.Data.CommandType
        Get
            Return CType(CInt(commandTypeValue), System.Data.CommandType)
        End Get
        Set(value As System.Data.CommandType)
            commandTypeValue = CType(CInt(value), CommandType)
        End Set
    End Property

    Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
        Get
            Return parameterList
        End Get
    End Property

    ''' <summary>
    ''' The service runs each command to its end, so there is nothing to cancel or prepare.
    ''' </summary>
    Public Overrides Sub Cancel()
    End Sub

    Public Overrides Sub Prepare()
    End Sub

    Protected Overrides Function CreateDbParameter() As DbParameter
        Return New DbParameterService
    End Function

    ''' <summary>
    ''' The service returns the whole result set under "rows", and it is read into a list of
    ''' dictionaries before the reader exists; behavior is not sent.
    ''' </summary>
    Protected Overrides Function ExecuteDbDataReader(behavior As CommandBehavior) As DbDataReader
        Return New DBDataReaderService(Execute("reader")("rows").ToObject(Of List(Of Dictionary(Of String, Object))))
    End Function

    Public Overrides Function ExecuteNonQuery() As Integer
        Return Execute("nonquery").Value(Of Integer)("recordsAffected")
    End Function

    ''' <summary>
    ''' The JSON "scalar" token is converted to a plain Object, so its .NET type follows the JSON
    ''' value.
    ''' </summary>
    Public Overrides Function ExecuteScalar() As Object
        Return Execute("scalar")("scalar").ToObject(Of Object)
    End Function

    ''' <summary>
    ''' Posts to "execute" with the connection's session, which Open sets; Connection must be a
    ''' DbConnectionService, or DirectCast fails. No transaction is sent, since the service keys its
    ''' state by session.
    ''' </summary>
    Private Function Execute(kind As String) As JObject
        Dim conn = DirectCast(Connection, DbConnectionService)
        ' DbType goes as its integer value, e.g. DbType.Int32 is sent as 11.
        Dim sent = parameterList.Cast(Of DbParameter).Select(Function(p) New With {.name = p.ParameterName, .dbType = CInt(p.DbType), .value = p.Value})
        Return conn.Post("execute", New With {conn.session, kind, .commandText = CommandText, .commandType = CInt(commandTypeValue),
                                              .commandTimeout = CommandTimeout, .parameters = sent.ToList})
    End Function

End Class
