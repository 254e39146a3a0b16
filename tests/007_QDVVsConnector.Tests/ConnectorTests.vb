Imports System.CodeDom.Compiler
Imports System.Reflection
Imports System.Windows.Threading
Imports QDV_VsConnector

' The connector as the host and the IDE's extension use it, in this process: each test has its own
' copy of the sample estimate (so its own connector), the macro's solution written by the host, and
' the dispatcher pumped as the host's message loop does; message boxes are read and answered.
Public Class ConnectorTests
    Implements IDisposable

    ''' <summary>
    ''' Resolved four folders above the test binaries' folder. The sample estimate and the IDE stub
    ''' installer are found from here, and IdeFixture uses it too.
    ''' </summary>
    Friend Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../.."))
    ''' <summary>
    ''' The GUID in "N" format gives each test instance its own folder, so tests never share an
    ''' estimate or a solution. Dispose deletes it recursively.
    ''' </summary>
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "vsc" & Guid.NewGuid().ToString("N"))
    Private ReadOnly Document As QdvHost.EstimateDocument
    Private ReadOnly Connector As IVsConnector
    Private ReadOnly Project As String
    Private ReadOnly Shown As New List(Of String)
    ''' <summary>
    ''' Run's timer takes one answer per message box, in the order the boxes appear. It falls back
    ''' to OK once the queue is empty, so an unexpected box still closes.
    ''' </summary>
    Private ReadOnly Answers As New Queue(Of DialogResult)
    ''' <summary>
    ''' Runs after a box's text is recorded and before its answer is set. A test can use it to
    ''' change the project on disk while the box is still open.
    ''' </summary>
    Private OnBox As Action
    ''' <summary>
    ''' Both completion events add to this one counter. Tests compare it with the number of
    ''' connector calls, which shows that each call ends with one completion whether it saves, fails
    ''' or is cancelled.
    ''' </summary>
    Private Completed As Integer

    Public Sub New()
        Directory.CreateDirectory(Folder)
        ' The estimate is copied before the document is opened, so the document works on the copy
        ' and the sample stays unchanged.
        File.Copy(Path.Combine(Root, "007_QDVVsConnector/sample/estimate.xml"), Path.Combine(Folder, "estimate.xml"))
        Document = New QdvHost.EstimateDocument(Path.Combine(Folder, "estimate.xml"))
        Connector = VsConnectorProvider.GetConnector(Document, "ListRows", "1")
        ' Writes the macro's project into Folder under the macro's name, which is why Project
        ' points to ListRows/ListRows.vbproj.
        Qdv.Macro.VsProject.CreateSolutionFromMacro("ListRows", "1", Document, Folder, 3)
        Project = Path.Combine(Folder, "ListRows/ListRows.vbproj")
        AddHandler Connector.SaveMacroFromVisualStudioCompleted, Sub() Completed += 1
        AddHandler Connector.RunCompiledMacroCompleted, Sub() Completed += 1
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Folder, True)
    End Sub

    ' Calls the connector, then pumps the dispatcher until the queued work ran; each message box
    ' it shows is read (Mono's keeps its text in msgbox_text) and answered from Answers, else OK.
    Private Sub Run(action As Action)
        ' Tick is raised on this thread only while messages are pumped. That happens in a message
        ' box's modal loop or in PushFrame below, so boxes are answered from inside the
        ' connector's own call.
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   ' The type name matches Mono's message box form. ToList takes a
                                   ' snapshot because setting DialogResult closes the form and
                                   ' changes OpenForms.
                                   For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
                                       Shown.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
                                       OnBox?.Invoke()
                                       ' Setting DialogResult on a modal form closes it and makes
                                       ' its Show call return that value to the connector.
                                       box.DialogResult = If(Answers.Count > 0, Answers.Dequeue(), DialogResult.OK)
                                   Next
                               End Sub
        timer.Start()
        Try
            action()
            Dim frame As New DispatcherFrame()
            ' Background priority is lower than Normal, so the callback ending the frame runs only
            ' after work the connector queued at higher priority. Work queued earlier at the same
            ' priority also runs first.
            Dispatcher.CurrentDispatcher.BeginInvoke(DispatcherPriority.Background, New DispatcherOperationCallback(Function(f)
                                                                                                                      frame.Continue = False
                                                                                                                      Return Nothing
                                                                                                                  End Function), frame)
            Dispatcher.PushFrame(frame)
        Finally
            ' Disposed even when the action throws, so a stray timer cannot answer boxes for a
            ' later test.
            timer.Dispose()
        End Try
    End Sub

    Friend Shared Function Text(name As String) As String
        ' Looks up the connector's resource string for the current UI culture. This lets the
        ' assertions compare with the text the connector shows, whatever the language.
        Return New Resources.ResourceManager("QDV_VsConnector.Resources", GetType(VsConnector).Assembly).GetString(name)
    End Function

    Private Function StoredSource() As String
        ' Joins every stored file's text in order, so a before/after comparison covers all files
        ' of the macro.
        Return String.Join("|", Document.FindMacro("ListRows", "1").Files.Select(Function(f) f.Text))
    End Function

    Private Sub EditSource(find As String, replacement As String, Optional file As String = "ListRows/Startup.vb")
        file = Path.Combine(Folder, file)
        ' A plain Replace: when find is absent the file is rewritten unchanged, and the test's
        ' later assertions fail instead.
        IO.File.WriteAllText(file, IO.File.ReadAllText(file).Replace(find, replacement))
    End Sub

    <Fact>
    Public Sub OneConnectorPerOwnerMacroAndIdAndParametersAreWriteOnce()
        ' The provider keys connectors by document, macro name and ID. The same three give the
        ' same instance, while another ID or another document gives a new one.
        Assert.Same(Connector, VsConnectorProvider.GetConnector(Document, "ListRows", "1"))
        Assert.NotSame(Connector, VsConnectorProvider.GetConnector(Document, "ListRows", "2"))
        Assert.NotSame(Connector, VsConnectorProvider.GetConnector(New QdvHost.EstimateDocument(Path.Combine(Folder, "other.xml")), "ListRows", "1"))
        ' Assigning Parameters at this point is rejected with InvalidOperationException.
        Assert.Throws(Of InvalidOperationException)(Sub() VsConnectorProvider.Parameters = New VsConnectorParameters())
    End Sub

    <Fact>
    Public Sub SaveStoresTheChangedSourceInTheEstimate()
        ' The stored source then holds "{1} rows" where the sample had "{1} minute row(s)".
        EditSource("minute row(s)", "rows")
        Run(Sub() Connector.SaveMacroFromVisualStudio(Project))
        Assert.Contains("{1} rows", StoredSource())
        Assert.Empty(Shown)
        Assert.Equal(1, Completed)
    End Sub

    ' A second file makes the macro one the host's editor can't edit: declining the question keeps
    ' the stored macro.
    <Fact>
    Public Sub DecliningTheNotEditableQuestionSkipsTheSave()
        File.WriteAllText(Path.Combine(Folder, "ListRows/Helper.vb"), "Module Helper" & vbLf & "End Module")
        ' Adds Helper.vb to the project's compile items next to Startup.vb, so the project has two
        ' source files.
        EditSource("<Compile Include=""Startup.vb"" />", "<Compile Include=""Startup.vb"" /><Compile Include=""Helper.vb"" />", "ListRows/ListRows.vbproj")
        Dim before = StoredSource()
        Answers.Enqueue(DialogResult.No)
        Run(Sub() Connector.SaveMacroFromVisualStudio(Project))
        Assert.Equal({Text("MacroWillNotBeEditableInQdv")}, Shown)
        Assert.Equal(before, StoredSource())
        Assert.Equal(1, Completed)
    End Sub

    ' A reference with a folder must be copied beside the host: Retry reads the project again, and
    ' once the reference is gone the save goes on; Cancel skips it.
    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub ExternalDllsAreAskedForUntilGoneOrCancelled(retry As Boolean)
        ' The reference names a folder path without an extension. The question shows it as
        ' /opt/libs/Foo.dll together with the host's startup path, as the following assertions
        ' check.
        EditSource("<Reference Include=""System.Windows.Forms"" />", "<Reference Include=""/opt/libs/Foo"" />", "ListRows/ListRows.vbproj")
        EditSource("minute row(s)", "rows")
        Answers.Enqueue(DialogResult.Retry)
        If retry Then
            ' With retry, the reference is removed while the first box is open. Retry then
            ' re-reads a project without it: one box, and the edited source is saved.
            OnBox = Sub() EditSource("<Reference Include=""/opt/libs/Foo"" />", "", "ListRows/ListRows.vbproj")
        Else
            ' Without retry, the reference stays, so Retry leads to a second box. Cancel answers
            ' it: two boxes, and the source is not saved.
            Answers.Enqueue(DialogResult.Cancel)
        End If
        Run(Sub() Connector.SaveMacroFromVisualStudio(Project))
        Assert.Equal(If(retry, 1, 2), Shown.Count)
        Assert.Contains("/opt/libs/Foo.dll", Shown(0))
        Assert.Contains(LorsaTro.Common.CommonUtility.ApplicationStartupPath(), Shown(0))
        Assert.Equal(retry, StoredSource().Contains("{1} rows"))
        Assert.Equal(1, Completed)
    End Sub

    <Fact>
    Public Sub AMissingProjectIsReported()
        ' Both entry points check that the project exists. Each shows one message, and each still
        ' raises its completion, giving Shown.Count 2 and Completed 2.
        Run(Sub() Connector.SaveMacroFromVisualStudio(Path.Combine(Folder, "none.vbproj")))
        Run(Sub() Connector.SaveAndCompileMacroFromVisualStudio(Path.Combine(Folder, "none.vbproj")))
        Assert.Equal(String.Format(Text("ProjectCouldntBeFound"), Path.Combine(Folder, "none.vbproj")), Shown(0))
        Assert.Equal(2, Shown.Count)
        Assert.Equal(2, Completed)
    End Sub

    ' A project naming a file that isn't there can't be saved: the failure is shown each time, the
    ' stored macro stays, and the save still ends.
    <Fact>
    Public Sub ASaveThatFailsIsShownAndKeepsTheStoredMacro()
        ' Helper.vb is listed in the project but never written, so reading the project fails. The
        ' message names the missing file.
        EditSource("<Compile Include=""Startup.vb"" />", "<Compile Include=""Startup.vb"" /><Compile Include=""Helper.vb"" />", "ListRows/ListRows.vbproj")
        Dim before = StoredSource()
        Run(Sub() Connector.SaveMacroFromVisualStudio(Project))
        Run(Sub() Connector.SaveAndCompileMacroFromVisualStudio(Project))
        Assert.Equal(2, Shown.Count)
        Assert.All(Shown, Sub(text) Assert.Contains("Helper.vb", text))
        Assert.Equal(before, StoredSource())
        Assert.Equal(2, Completed)
    End Sub

    ' Without a programming licence: the warning each time, the licence message from the fourth
    ' compilation on, and the save goes ahead.
    <Fact>
    Public Sub SaveAndCompileWarnsWithoutLicenceAndStillSaves()
        ' CountCompilation is shared static state, so it is reset before this test relies on it.
        LorsaTro.Common.LicenseVersion.CountCompilation = 0
        EditSource("minute row(s)", "rows")
        Run(Sub() Connector.SaveAndCompileMacroFromVisualStudio(Project))
        Assert.Empty(Shown)
        Assert.Contains("{1} rows", StoredSource())
        ' From 3, the next compilation raises the count to 4, which is when NeedValidLicense is
        ' shown.
        LorsaTro.Common.LicenseVersion.CountCompilation = 3
        Run(Sub() Connector.SaveAndCompileMacroFromVisualStudio(Project))
        Assert.Equal({Text("NeedValidLicense")}, Shown)
        Assert.Equal(4, LorsaTro.Common.LicenseVersion.CountCompilation)
        ' Each of the two compilations left a WarnNoLicense form open. They are closed here so
        ' they don't stay among the open forms for later tests.
        Dim warnings = Application.OpenForms.OfType(Of QDV_Editor.WarnNoLicense)().ToList()
        Assert.Equal(2, warnings.Count)
        warnings.ForEach(Sub(w) w.Close())
        Assert.Equal(2, Completed)
    End Sub

    ' A macro compiled against the host's API: it marks the first row of each task and fails when
    ' the estimate has a global variable Fail.
    Private Function CompileMacro() As String
        Dim assembly = Path.Combine(Folder, "macro.dll")
        ' The only reference is the assembly holding QdvHost.Estimate, so the QDVUserAPI types in
        ' the source must resolve from it for the compilation to succeed.
        Dim result = New Microsoft.CSharp.CSharpCodeProvider().CompileAssemblyFromSource(
            New CompilerParameters({GetType(QdvHost.Estimate).Assembly.Location}, assembly),
            "namespace QDV_Macro { public class Startup { public static void EntryMethod(QDVUserAPI.QDVEstimate e, QDVUserAPI.CallingContext c) {
               if (e.CurrentWBS.GetGlobalVariableValue(""Fail"") != """") throw new System.Exception(""no such row"");
               foreach (var id in e.CurrentWBS.GetHexIDForScope("""", true)) e.CurrentWBS.set_SetMinutesFieldValueByProperty(id, 1, ""Done"", 1); } } }")
        ' A compile error fails the test here rather than later as a missing-assembly message.
        Assert.Empty(result.Errors)
        Return assembly
    End Function

    <Fact>
    Public Sub RunCompiledMacroRunsItOnTheEstimate()
        Run(Sub() Connector.RunCompiledMacro(CompileMacro()))
        Assert.Empty(Shown)
        ' The estimate is reloaded from disk, so Done being 1 on item 0002's first minute row
        ' shows that the run saved the document.
        Assert.Equal(1, QdvHost.Estimate.Load(Document.FullName).FindItem("0002").MinuteRows(0).GetValue("Done"))
        Assert.Equal(1, Completed)
    End Sub

    <Fact>
    Public Sub RunCompiledMacroShowsItsProblemOrTheMissingAssembly()
        Dim macro = CompileMacro()
        Dim estimate = QdvHost.Estimate.Load(Document.FullName)
        ' Written to the file before the run, so the macro reads Fail and throws instead of
        ' marking rows.
        estimate.GlobalVariables.SetValue("Fail", "yes")
        estimate.Save(Document.FullName)
        Run(Sub() Connector.RunCompiledMacro(macro))
        Run(Sub() Connector.RunCompiledMacro(Path.Combine(Folder, "none.dll")))
        ' The exception's message appears after the macro name and a line break. The missing DLL
        ' gets its own message, in call order.
        Assert.Equal({String.Format(Text("ErrorsReportedMacro"), "ListRows", vbCrLf, "no such row"),
                      String.Format(Text("CompiledAssemblyCouldntBeFound"), Path.Combine(Folder, "none.dll"))}, Shown)
        ' Done stays unset: the failing run left nothing on the row.
        Assert.Null(QdvHost.Estimate.Load(Document.FullName).FindItem("0002").MinuteRows(0).GetValue("Done"))
        Assert.Equal(2, Completed)
    End Sub

    ' Late-bound consumers by event name: each AddHandler adds one call, RemoveHandler takes its own
    ' away, an unknown event gives Nothing.
    <Fact>
    Public Sub HandlersByNameReachLateBoundConsumers()
        Dim consumer As New Consumer
        Connector.AddHandler("SaveMacroFromVisualStudioCompleted", consumer)
        ' Adding the same consumer twice gives two handles, so each save calls it twice.
        Dim second = Connector.AddHandler("SaveMacroFromVisualStudioCompleted", consumer)
        Dim runHandler = Connector.AddHandler("RunCompiledMacroCompleted", consumer)
        ' The connector has no event by that name.
        Assert.Null(Connector.AddHandler("Closed", consumer))
        Dim saveAndRun = Sub()
                             Run(Sub() Connector.SaveMacroFromVisualStudio(Project))
                             Run(Sub() Connector.RunCompiledMacro(Path.Combine(Folder, "none.dll")))
                         End Sub
        saveAndRun()
        ' Two saves come from the two handlers. The single run comes from
        ' RunCompiledMacroCompleted, raised even though none.dll is missing and its message box is
        ' answered OK.
        Assert.Equal({2, 1}, {consumer.Saves, consumer.Runs})
        Connector.RemoveHandler("SaveMacroFromVisualStudioCompleted", second)
        Connector.RemoveHandler("RunCompiledMacroCompleted", runHandler)
        saveAndRun()
        ' Only the first save handler remains after the removals: Saves goes from 2 to 3 and Runs
        ' stays 1.
        Assert.Equal({3, 1}, {consumer.Saves, consumer.Runs})
    End Sub

    ''' <summary>
    ''' Its method names match the event names passed to AddHandler. The counters record which
    ''' handlers were called.
    ''' </summary>
    Public Class Consumer
        Public Saves, Runs As Integer

        Public Sub SaveMacroFromVisualStudioCompleted()
            Saves += 1
        End Sub

        Public Sub RunCompiledMacroCompleted()
            Runs += 1
        End Sub
    End Class
End Class
