' Stand-in for the web service that the LorsaTro.Server provider (001_LorsaTroServer) reaches: it
' listens on http://127.0.0.1:{port}/ (port from the command line), takes the provider's JSON
' POSTs (open, execute, begin, commit, rollback, close) and runs them on MariaDB
' through MySqlConnector, one database connection and transaction per open client connection;
' parameters are input values (name, DbType, value).
' Errors answer status 500 with {"error": message}.
Imports MySqlConnector
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Module Program

    Private Class Session
        Public Connection As MySqlConnection
        Public Transaction As MySqlTransaction
    End Class

    Private ReadOnly sessions As New Dictionary(Of String, Session)

    Sub Main(args As String())
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & args(0) & "/")
        listener.Start()
        Console.WriteLine("Listening on http://127.0.0.1:" & args(0) & "/")
        Do
            Dim context = listener.GetContext()
            Task.Run(Sub() Answer(context))
        Loop
    End Sub

    Private Sub Answer(context As HttpListenerContext)
        Dim status = 200
        Dim reply As Object
        Try
            Dim request = JObject.Parse(New StreamReader(context.Request.InputStream).ReadToEnd())
            reply = Run(context.Request.Url.AbsolutePath.Trim("/"c), request)
        Catch ex As Exception
            status = 500
            reply = New With {.error = ex.Message}
        End Try
        Dim bytes = Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(reply))
        context.Response.StatusCode = status
        context.Response.ContentType = "application/json"
        ' One HTTP connection per request: Mono can abort at exit in a client that keeps one alive.
        context.Response.KeepAlive = False
        context.Response.OutputStream.Write(bytes, 0, bytes.Length)
        context.Response.Close()
    End Sub

    Private Function Run(verb As String, request As JObject) As Object
        If verb = "open" Then
            Dim builder As New MySqlConnectionStringBuilder With {.Server = request.Value(Of String)("server"), .Database = request.Value(Of String)("database"),
                .UserID = request.Value(Of String)("username"), .Password = request.Value(Of String)("password")}
            Dim connection As New MySqlConnection(builder.ConnectionString)
            connection.Open()
            Dim id = Guid.NewGuid.ToString
            SyncLock sessions
                sessions(id) = New Session With {.Connection = connection}
            End SyncLock
            Return New With {.session = id}
        End If

        Dim session As Session
        SyncLock sessions
            session = sessions(request.Value(Of String)("session"))
        End SyncLock
        Select Case verb
            Case "execute"
                Return Execute(session, request)
            Case "begin"
                session.Transaction = session.Connection.BeginTransaction(CType(request.Value(Of Integer)("isolationLevel"), IsolationLevel))
            Case "commit"
                session.Transaction.Commit()
                session.Transaction = Nothing
            Case "rollback"
                session.Transaction.Rollback()
                session.Transaction = Nothing
            Case "close"
                SyncLock sessions
                    sessions.Remove(request.Value(Of String)("session"))
                End SyncLock
                session.Connection.Close()
            Case Else
                Throw New ArgumentException("Unknown request: " & verb)
        End Select
        Return New Dictionary(Of String, Object)
    End Function

    Private Function Execute(session As Session, request As JObject) As Object
        Using command As New MySqlCommand(request.Value(Of String)("commandText"), session.Connection, session.Transaction)
            command.CommandType = CType(request.Value(Of Integer)("commandType"), CommandType)
            command.CommandTimeout = request.Value(Of Integer)("commandTimeout")
            For Each p In request("parameters")
                command.Parameters.Add(New MySqlParameter With {.ParameterName = p.Value(Of String)("name"), .DbType = CType(p.Value(Of Integer)("dbType"), DbType),
                    .Value = If(CType(p("value"), JValue).Value, DBNull.Value)})
            Next
            Select Case request.Value(Of String)("kind")
                Case "nonquery"
                    Return New With {.recordsAffected = command.ExecuteNonQuery()}
                Case "scalar"
                    Return New With {.scalar = command.ExecuteScalar()}
            End Select
            Dim rows As New List(Of Dictionary(Of String, Object))
            Using reader = command.ExecuteReader()
                While reader.Read()
                    Dim row As New Dictionary(Of String, Object)
                    For i = 0 To reader.FieldCount - 1
                        row(reader.GetName(i)) = If(reader.IsDBNull(i), Nothing, reader.GetValue(i))
                    Next
                    rows.Add(row)
                End While
            End Using
            Return New With {rows}
        End Using
    End Function

End Module
