' The host's Gantt chart: builds its groups and rows from a file and sorts them with an add-on's comparer.
' File lines: key;parent key;GROUP or ROW;text;PositionOnScreen (parent key and position may be empty).
Imports KS.Gantt

Module Gantt

    Function Run(args As String()) As Integer
        If args.Length < 4 Then
            Console.WriteLine("usage: QdvHost gantt <add-on dll> <items file> <comparer type name>")
            Return 2
        End If
        Dim comparerType = Assembly.LoadFrom(Path.GetFullPath(args(1))).GetType(args(3), True)
        Dim comparer = CType(Activator.CreateInstance(comparerType), IComparer(Of GanttItem))
        Dim groups As New Dictionary(Of String, GroupItem)
        Dim items As New List(Of GanttItem)
        For Each line In File.ReadAllLines(args(2))
            If line.Trim() = "" Then Continue For
            Dim f = (line & ";;;;").Split(";"c)
            Dim parent = If(f(1).Trim() = "", Nothing, groups(f(1).Trim()))
            Dim item As GanttItem
            If f(2).Trim().ToUpper() = "GROUP" Then
                Dim group As New GroupItem(parent, f(0).Trim(), f(3))
                groups(group.Key) = group
                item = group
            Else
                item = New GanttItem(parent, f(0).Trim(), f(3))
            End If
            If f(4).Trim() <> "" Then item.SetProperty("PositionOnScreen", f(4).Trim())
            items.Add(item)
        Next
        items.Sort(comparer)
        For Each item In items
            Dim depth = 0
            Dim p = item.ParentItem
            While p IsNot Nothing
                depth += 1
                p = p.ParentItem
            End While
            Dim position = item.GetProperty("PositionOnScreen")
            Console.WriteLine(New String(" "c, depth * 2) & item.Key & "  " & item.Text & If(position Is Nothing, "", "  (" & position.ToString() & ")"))
        Next
        Return 0
    End Function

End Module
