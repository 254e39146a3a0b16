Imports System.Data.Common
Imports System.Net.Http
Imports System.Text
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' A connection to a database behind the web service. The connection string takes the keys of
''' the Database class (Proxy, the service's address; Server, DatabaseName, Username, Password).
''' Every call is a JSON POST to {Proxy}/{verb} on the HttpClient the factory shares; the service
''' keeps one database connection per open connection here, named by its session.
''' </summary>
Public Class DbConnectionService
    Inherits DbConnection

    Public client As HttpClient
    Friend session As String

    Private connectionStringValue As String
    Private db As New Database
    Private stateValue As ConnectionState = ConnectionState.Closed

    Public Overrides Property ConnectionString As String
        Get
            Return connectionStringValue
        End Get
        Set(value As String)
            Dim keys As New DbConnectionStringBuilder With {.ConnectionString = value}
            Dim read = Function(key As String) If(keys.ContainsKey(key), CStr(keys(key)), Nothing)
            db = New Database With {.Proxy = read("Proxy"), .Server = read("Server"), .DatabaseName = read("DatabaseName"),
                                    .Username = read("Username"), .Password = read("Password")}
            connectionStringValue = value
        End Set
    End Property

    Public Overrides ReadOnly Property Database As String
        Get
            Return db.DatabaseName
        End Get
    End Property

    Public Overrides ReadOnly Property DataSource As String
        Get
            Return db.Server
        End Get
    End Property

    ''' <summary>
    ''' ServerVersion and ChangeDatabase are required by DbConnection, but no caller uses them.
    ''' </summary>
    Public Overrides ReadOnly Property ServerVersion As String
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Public Overrides ReadOnly Property State As System.Data.ConnectionState
        Get
            Return CType(CInt(stateValue), System.Data.ConnectionState)
        End Get
    End Property

    Protected Overrides ReadOnly Property DbProviderFactory As DbProviderFactory
        Get
            Return DbProviderFactoryService.Instance
        End Get
    End Property

    Public Overrides Sub Open()
        Dim answer = Post("open", New With {.server = db.Server, .database = db.DatabaseName, .username = db.Username, .password = db.Password})
        session = answer.Value(Of String)("session")
        stateValue = ConnectionState.Open
    End Sub

    Public Overrides Sub ChangeDatabase(databaseName As String)
        Throw New NotImplementedException()
    End Sub

    Public Overrides Sub Close()
        If stateValue = ConnectionState.Open Then Post("close", New With {session})
        stateValue = ConnectionState.Closed
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then Close()
        MyBase.Dispose(disposing)
    End Sub

    Protected Overrides Function BeginDbTransaction(isolationLevel As IsolationLevel) As DbTransaction
        Post("begin", New With {session, .isolationLevel = CInt(isolationLevel)})
        Return New DbTransactionService(Me, isolationLevel)
    End Function

    Protected Overrides Function CreateDbCommand() As DbCommand
        Return New DbCommandService With {.Connection = Me}
    End Function

    ''' <summary>
    ''' Sends one request to the service; an answer with an error status raises its message.
    ''' </summary>
    Friend Function Post(verb As String, body As Object) As JObject
        Dim content As New StringContent(JsonConvert.SerializeObject(body), Encoding.UTF8, "application/json")
        Using response = client.PostAsync(db.Proxy.TrimEnd("/"c) & "/" & verb, content).GetAwaiter().GetResult()
            Dim answer = JObject.Parse(response.Content.ReadAsStringAsync().GetAwaiter().GetResult())
            If Not response.IsSuccessStatusCode Then Throw New DataException(answer.Value(Of String)("error"))
            Return answer
        End Using
    End Function

End Class
