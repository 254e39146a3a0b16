' The host's Gantt chart: builds its groups and rows from a file and sorts them with an add-on's comparer, as a tree
' chart does: the items at the top among themselves, and each group's items among themselves, printed depth first.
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
        ' Each parent's items by the parent's key, "" for the items at the top.
        Dim children As New Dictionary(Of String, List(Of GanttItem))
        For Each line In File.ReadAllLines(args(2))
            If line.Trim() = "" Then Continue For
            Dim f = (line & ";;;;").Split(";"c)
            Dim parentKey = f(1).Trim()
            Dim parent = If(parentKey = "", Nothing, groups(parentKey))
            Dim item As GanttItem
            If f(2).Trim().ToUpper() = "GROUP" Then
                Dim group As New GroupItem(parent, f(0).Trim(), f(3))
                groups(group.Key) = group
                item = group
            Else
                item = New GanttItem(parent, f(0).Trim(), f(3))
            End If
            If f(4).Trim() <> "" Then item.SetProperty("PositionOnScreen", f(4).Trim())
            If Not children.ContainsKey(parentKey) Then children(parentKey) = New List(Of GanttItem)
            children(parentKey).Add(item)
        Next
        PrintSorted(children, "", comparer, 0)
        Return 0
    End Function

    Private Sub PrintSorted(children As Dictionary(Of String, List(Of GanttItem)), parentKey As String, comparer As IComparer(Of GanttItem), depth As Integer)
        Dim items As List(Of GanttItem) = Nothing
        If Not children.TryGetValue(parentKey, items) Then Return
        items.Sort(comparer)
        For Each item In items
            Dim position = item.GetProperty("PositionOnScreen")
            Console.WriteLine(New String(" "c, depth * 2) & item.Key & "  " & item.Text & If(position Is Nothing, "", "  (" & position.ToString() & ")"))
            If item.ItemType = GanttItemType.GROUP Then PrintSorted(children, item.Key, comparer, depth + 1)
        Next
    End Sub

End Module
