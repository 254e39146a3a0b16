' Stand-in for the host estimating program: its Main is the host's part that loads
' plug-ins and macros. Usage: QdvHost <verb> ...
Module Program

    Function Main(args As String()) As Integer
        If args.Length = 0 Then
            Console.WriteLine("usage: QdvHost login <plug-in dll> <estimate file> <login> <profile,profile,...> [VARIABLE=value ...]")
            Console.WriteLine("       QdvHost gantt <add-on dll> <items file> <comparer type name>")
            Console.WriteLine("       QdvHost macro <macro dll> <estimate.xml> [selected HexIDs, comma separated]")
            Console.WriteLine("       QdvHost vs <connector dll> <estimate.xml> <macro name>, then commands: open | save | compile | run <macro assembly> | quit")
            Return 2
        End If
        Select Case args(0).ToLower()
            Case "login" : Return Login.Run(args)
            Case "gantt" : Return Gantt.Run(args)
            Case "macro" : Return Macro.Run(args)
            Case "vs" : Return Vs.Run(args)
        End Select
        Console.WriteLine("unknown verb: " & args(0))
        Return 2
    End Function

End Module
