' The host's login step: asks the custom-connection plug-in which profiles a login may open.
Module Login

    Function Run(args As String()) As Integer
        If args.Length < 5 Then
            Console.WriteLine("usage: QdvHost login <plug-in dll> <estimate file> <login> <profile,profile,...> [VARIABLE=value ...]")
            Return 2
        End If
        Dim plugIn = Assembly.LoadFrom(Path.GetFullPath(args(1))).GetType("Custom_Connection.clCustomConnection", True)
        Dim profiles As New Dictionary(Of String, String)
        For Each name In args(4).Split(","c)
            If name.Trim() <> "" Then profiles(name.Trim()) = name.Trim()
        Next
        Dim variables As New Dictionary(Of String, Object)
        For i = 5 To args.Length - 1
            Dim pair = args(i).Split(New Char() {"="c}, 2)
            variables(pair(0)) = If(pair.Length > 1, pair(1), "")
        Next
        Console.WriteLine("Plug-in version: " & plugIn.GetMethod("GetVersion").Invoke(Nothing, Nothing).ToString())
        Dim granted = CType(plugIn.GetMethod("GetUserProfileName").Invoke(Nothing, New Object() {args(3), variables, profiles, Path.GetFullPath(args(2))}), List(Of String))
        If granted Is Nothing Then
            Console.WriteLine("Login refused.")
        ElseIf granted.Count = 0 Then
            Console.WriteLine("No profile for " & args(3) & ".")
        Else
            Console.WriteLine("Profiles for " & args(3) & ": " & String.Join(", ", granted))
        End If
        Return 0
    End Function

End Module
