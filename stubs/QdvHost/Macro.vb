' Stand-in for the host's macro run: loads a macro DLL, calls QDV_Macro.Startup.EntryMethod with the arguments its
' parameters ask for, built from an estimate file, then, unless the macro cancels, saves the estimate
' and prints the minute values that changed.
Module Macro

    Function Run(args As String()) As Integer
        If args.Length < 3 Then
            Console.WriteLine("usage: QdvHost macro <macro dll> <estimate.xml> [selected HexIDs, comma separated]")
            Return 2
        End If
        Dim file = Path.GetFullPath(args(2))
        Dim before = QdvHost.Estimate.Load(file)
        Dim estimate = QdvHost.Estimate.Load(file)
        Dim selection = If(args.Length > 3, args(3), "")
        Dim context As New QDVUserAPI.CallingContext
        AddHandler AppDomain.CurrentDomain.AssemblyResolve, Function(sender, e) LoadBeside(args(1), e.Name)
        CallEntryMethod(Assembly.LoadFrom(Path.GetFullPath(args(1))), estimate, selection, context, file)
        If context.MustCancel Then
            Console.WriteLine("The macro cancelled: the estimate is not saved.")
            Return 1
        End If
        estimate.Save(file)
        Dim changes = 0
        Dim oldItems = before.ItemsInScope("")
        Dim items = estimate.ItemsInScope("")
        For i = 0 To items.Count - 1
            For r = 0 To items(i).MinuteRows.Count - 1
                For Each field In items(i).MinuteRows(r).Fields
                    Dim was = oldItems(i).MinuteRows(r).GetValue(field.Name)
                    If Not Object.Equals(was, field.Value) Then
                        Console.WriteLine("{0} row {1}: {2} {3} -> {4}", items(i).HexID, r + 1, field.Name, was, field.Value)
                        changes += 1
                    End If
                Next
            Next
        Next
        Console.WriteLine("{0} value(s) changed; estimate saved to {1}", changes, file)
        Return 0
    End Function

    ''' <summary>A library the macro needs that the host lacks, from the macro's folder (Nothing when not there).</summary>
    Private Function LoadBeside(macro As String, name As String) As Assembly
        Dim file = Path.Combine(Path.GetDirectoryName(Path.GetFullPath(macro)), New AssemblyName(name).Name & ".dll")
        Return If(IO.File.Exists(file), Assembly.LoadFrom(file), Nothing)
    End Function

    ''' <summary>Calls the macro's QDV_Macro.Startup.EntryMethod with the host's objects its parameters ask for.</summary>
    Friend Sub CallEntryMethod(macro As Assembly, estimate As QdvHost.Estimate, selection As String, context As QDVUserAPI.CallingContext, file As String)
        Dim entry = macro.GetType("QDV_Macro.Startup", True).GetMethod("EntryMethod")
        entry.Invoke(Nothing, entry.GetParameters().Select(Function(p) ArgumentFor(If(p.ParameterType.GetElementType(), p.ParameterType), estimate, selection, context, file)).ToArray())
    End Sub

    ''' <summary>The host's object for a parameter of the entry method, picked by its type.</summary>
    Private Function ArgumentFor(type As Type, estimate As QdvHost.Estimate, selection As String, context As QDVUserAPI.CallingContext, file As String) As Object
        If type Is GetType(QDVUserAPI.QDVEstimate) Then Return New QDVUserAPI.QDVEstimate(estimate, selection)
        If type Is GetType(Qdv.UserApi.IEstimate) Then Return New Qdv.UserApi.Estimate(estimate, selection, file)
        If type Is GetType(QDVUserAPI.CallingContext) OrElse type Is GetType(Qdv.UserApi.ICallingContext) Then Return context
        Throw New ArgumentException("The host has no argument of type " & type.FullName & " for the macro.")
    End Function

End Module
