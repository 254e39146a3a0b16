' Stand-in for the host's "edit in Visual Studio" for a macro of an estimate: loads the connector DLL, gets the
' connector for the macro and opens it in the IDE. Then it reads commands from the console and calls
' the connector as the IDE's extension does, taking it from the IDE's globals, while it pumps the
' dispatcher as the host's message loop does, and prints what happened.
Imports System.Windows.Threading

Module Vs

    Private Const Usage = "usage: QdvHost vs <connector dll> <estimate.xml> <macro name>   then commands: open | save | compile | run <macro assembly> | quit"

    Function Run(args As String()) As Integer
        If args.Length < 4 Then
            Console.WriteLine(Usage)
            Return 2
        End If
        Dim document As New QdvHost.EstimateDocument(args(2))
        Dim macro = QdvHost.Estimate.Load(document.FullName).Macros.FirstOrDefault(Function(m) m.Name = args(3))
        If macro Is Nothing Then
            Console.WriteLine("The estimate has no macro named {0}.", args(3))
            Return 1
        End If
        Dim provider = Assembly.LoadFrom(Path.GetFullPath(args(1))).GetType("QDV_VsConnector.VsConnectorProvider", True)
        Dim connector As Object = provider.GetMethod("GetConnector").Invoke(Nothing, New Object() {document, macro.Name, macro.ID})
        Dim extension As New Extension
        Dim command = "open"
        Do
            Dim words = command.Trim().Split({" "c}, 2)
            Try
                Select Case words(0)
                    Case "open"
                        connector.OpenMacroInVisualStudio()
                        ShowIde()
                    Case "save", "compile", "run"
                        extension.Call(words(0), If(words.Length > 1, Path.GetFullPath(words(1)), ""))
                        If words(0) <> "run" Then ShowMacro(document, macro)
                    Case ""
                    Case Else
                        Console.WriteLine(Usage)
                End Select
            Catch ex As Exception
                Console.WriteLine("{0}: {1}", ex.GetType().Name, ex.Message)
            End Try
            Console.WriteLine("command (open | save | compile | run <macro assembly> | quit):")
            command = Console.ReadLine()
        Loop Until command Is Nothing OrElse command.Trim() = "quit"
        Return 0
    End Function

    Private Sub ShowIde()
        Dim ide = VisualStudio.Ide.Instances.LastOrDefault()
        If ide Is Nothing Then
            Console.WriteLine("No IDE is open.")
        Else
            Console.WriteLine("IDE {0} open ({1} running): window visible {2}, activated {3} time(s), solution {4}", ide.Version, VisualStudio.Ide.Instances.Count, ide.MainWindow.Visible, CType(ide.MainWindow, VisualStudio.IdeWindow).Activations, ide.Solution.FullName)
        End If
    End Sub

    ''' <summary>Each file of the macro as the estimate file now holds it, and whether it changed since the start.</summary>
    Private Sub ShowMacro(document As QdvHost.EstimateDocument, start As QdvHost.EstimateMacro)
        For Each file In document.FindMacro(start.Name, start.ID).Files
            Dim before = start.Files.FirstOrDefault(Function(f) f.Name = file.Name)
            Console.WriteLine("  {0}: {1} characters, {2}", file.Name, file.Text.Length, If(before IsNot Nothing AndAlso before.Text = file.Text, "unchanged", "changed"))
        Next
    End Sub

    ''' <summary>The IDE's extension: it finds the connector in the IDE's globals, takes its events by
    ''' name and calls it for the project of the open solution.</summary>
    Private Class Extension
        Private Done As Boolean

        Public Sub [Call](command As String, assembly As String)
            Dim ide = VisualStudio.Ide.Instances.Last()
            Dim connector As Object = ide.Globals.VariableValue("QdvVsConnector")
            Dim project = Directory.GetFiles(Path.GetDirectoryName(ide.Solution.FullName), "*.vbproj", SearchOption.AllDirectories).First()
            Dim eventName = If(command = "run", "RunCompiledMacroCompleted", "SaveMacroFromVisualStudioCompleted")
            Dim handler As String = connector.AddHandler(eventName, Me)
            Done = False
            Select Case command
                Case "save" : connector.SaveMacroFromVisualStudio(project)
                Case "compile" : connector.SaveAndCompileMacroFromVisualStudio(project)
                Case "run" : connector.RunCompiledMacro(assembly)
            End Select
            Do Until Done
                Dim frame As New DispatcherFrame()
                Dispatcher.CurrentDispatcher.BeginInvoke(DispatcherPriority.Background, New DispatcherOperationCallback(Function(f)
                                                                                                                          CType(f, DispatcherFrame).Continue = False
                                                                                                                          Return Nothing
                                                                                                                      End Function), frame)
                Dispatcher.PushFrame(frame)
                Application.DoEvents()
            Loop
            connector.RemoveHandler(eventName, handler)
        End Sub

        Public Sub SaveMacroFromVisualStudioCompleted()
            Console.WriteLine("SaveMacroFromVisualStudioCompleted")
            Done = True
        End Sub

        Public Sub RunCompiledMacroCompleted()
            Console.WriteLine("RunCompiledMacroCompleted")
            Done = True
        End Sub
    End Class

End Module
