' Example: 001_Query.exe <service address> <connection details> <sql> [@name=value ...]
' The connection details use the keys of LorsaTro.Server.Database (Server, DatabaseName, Username,
' Password); each @name=value becomes a parameter. A SELECT (or SHOW) prints its rows as
' tab-separated lines under a header; any other statement prints the rows it affected.
Module Program

    Function Main(args As String()) As Integer
        If args.Length < 3 Then
            Console.WriteLine("usage: 001_Query.exe <service address> <connection details> <sql> [@name=value ...]")
            Return 2
        End If
        Using connection = DbProviderFactoryService.Instance.CreateConnection()
            connection.ConnectionString = "Proxy=" & args(0) & ";" & args(1)
            connection.Open()
            Dim command = connection.CreateCommand()
            command.CommandText = args(2)
            For Each pair In args.Skip(3)
                Dim parameter = command.CreateParameter()
                parameter.ParameterName = pair.Substring(0, pair.IndexOf("="c))
                parameter.Value = pair.Substring(pair.IndexOf("="c) + 1)
                command.Parameters.Add(parameter)
            Next
            If Not {"SELECT", "SHOW"}.Contains(args(2).TrimStart().Split(" "c)(0).ToUpperInvariant()) Then
                Console.WriteLine(command.ExecuteNonQuery() & " row(s) affected")
                Return 0
            End If
            Using reader = command.ExecuteReader()
                Dim first = True
                While reader.Read()
                    If first Then Console.WriteLine(String.Join(vbTab, Enumerable.Range(0, reader.FieldCount).Select(Function(i) reader.GetName(i))))
                    first = False
                    Console.WriteLine(String.Join(vbTab, Enumerable.Range(0, reader.FieldCount).Select(Function(i) reader(i))))
                End While
            End Using
        End Using
        Return 0
    End Function

End Module
