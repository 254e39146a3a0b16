' Connects a macro owned by the host application to a Visual Studio instance and carries the macro
' back into the host from that instance. OpenMacroInVisualStudio either re-activates an IDE that
' is already open or calls LaunchVisualStudio, which builds a temporary solution, checks the
' bundled extension, registers this object in the IDE and opens the solution. The public run and
' save entry points only queue their Internal counterparts onto the dispatcher captured at
' construction, so those bodies always run on that thread whichever thread calls in. Each Internal
' body shows its own messages and then raises a completion event. AddHandler and RemoveHandler let
' late-bound clients subscribe to those events by name.
Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Windows.Threading
Imports Qdv.Macro
Imports Qdv.UserApi
Imports QDAPI
Imports QDVUserAPI
Imports LorsaTro.Common
Imports Resources = QDV_VsConnector.My.Resources.Resources

<ComVisible(True)>
Public Class VsConnector
    Implements IVsConnector

    ''' <summary>
    ''' Guards only the Devenv property, so reading and replacing the IDE instance are atomic with
    ''' respect to each other.
    ''' </summary>
    Private ReadOnly lock As New Object()
    ''' <summary>
    ''' Captured from the thread that constructs the connector; every queued call later runs on this
    ''' dispatcher's thread.
    ''' </summary>
    Private ReadOnly uiDispatcher As Dispatcher = Dispatcher.CurrentDispatcher
    Private params As New VsConnectorParameters()
    ''' <summary>
    ''' Maps the GUID returned by AddHandler to the wrapper delegate, so RemoveHandler can detach
    ''' the same delegate instance later.
    ''' </summary>
    Private handlers As New Dictionary(Of String, [Delegate])()

    Public Event RunCompiledMacroCompleted As Action Implements IVsConnector.RunCompiledMacroCompleted

    Public Event SaveMacroFromVisualStudioCompleted As Action Implements IVsConnector.SaveMacroFromVisualStudioCompleted

    Public Sub New(macroOwner As IMacroOwner, macroName As String, macroID As String, params As VsConnectorParameters)
        _MacroOwner = macroOwner
        _MacroName = macroName
        _MacroId = macroID
        ' Cloned so that later changes to the caller's parameters object do not affect this
        ' connector; a missing temp folder is derived from owner and macro name, e.g. owner "Est"
        ' and macro "Calc" give the project name "Est_Calc".
        Me.params = params.Clone()
        If Me.params.TmpVsProjectFolder Is Nothing Then
            Me.params.TmpVsProjectFolder = Me.params.GenerateTmpVsProjectFolderName(macroOwner.Name & "_" & macroName)
        End If
    End Sub

    ''' <summary>
    ''' Returns a 32-hex-digit GUID ("N" format, no hyphens) as the subscription token, or Nothing
    ''' for an event name that matches neither case, in which case nothing is subscribed.
    ''' </summary>
    Public Function [AddHandler](eventName As String, consumer As Object) As String Implements IVsConnector.AddHandler
        Dim handlerGuid As String = Nothing
        Select Case eventName
            Case "RunCompiledMacroCompleted"
                Dim runHandler As Action = Sub()
                                               Dim args As Object() = New Object() {}
                                               Try
                                                   ' Calls the consumer's method of the same name by
                                                   ' late binding, so the consumer needs no compiled
                                                   ' reference to this type; a COMException is
                                                   ' swallowed so it neither reaches the code raising
                                                   ' the event nor stops later handlers in the chain.
                                                   consumer.GetType().InvokeMember("RunCompiledMacroCompleted", BindingFlags.InvokeMethod, Nothing, consumer, args)
                                               Catch ex As COMException
                                               End Try
                                           End Sub
                AddHandler RunCompiledMacroCompleted, runHandler
                handlerGuid = Guid.NewGuid().ToString("N")
                handlers.Add(handlerGuid, runHandler)
            Case "SaveMacroFromVisualStudioCompleted"
                Dim saveHandler As Action = Sub()
                                                Dim args As Object() = New Object() {}
                                                Try
                                                    consumer.GetType().InvokeMember("SaveMacroFromVisualStudioCompleted", BindingFlags.InvokeMethod, Nothing, consumer, args)
                                                Catch ex As COMException
                                                End Try
                                            End Sub
                AddHandler SaveMacroFromVisualStudioCompleted, saveHandler
                handlerGuid = Guid.NewGuid().ToString("N")
                handlers.Add(handlerGuid, saveHandler)
        End Select
        Return handlerGuid
    End Function

    ''' <summary>
    ''' Collects references whose text contains a directory part; for example "C:\libs\Foo" differs
    ''' in length from its file name "Foo" and yields "C:\libs\Foo.dll", while a bare "System.Data"
    ''' is skipped.
    ''' </summary>
    Private Function FindUnknownDllReferences(projectFile As String) As List(Of String)
        Dim list As New List(Of String)()
        For Each reference As String In VsProject.GetReferencesFromVsProject(projectFile)
            If reference.Length <> Path.GetFileName(reference).Length Then
                list.Add(reference & ".dll")
            End If
        Next
        Return list
    End Function

    Private Sub LaunchVisualStudio()
        Try
            ' A Nothing result ends the launch before any IDE is started; the Finally still
            ' revokes the message filter.
            Dim inputSolutionFile As String = VsProject.CreateSolutionFromMacro(MacroName, MacroId, MacroOwner, params.TmpVsProjectFolder, 3)
            If inputSolutionFile Is Nothing Then
                Return
            End If
            MessageFilter.Register()
            Dim devenvPath As String = params.DevenvPath
            ' With no configured devenv path, falls back to the highest installed instance; if
            ' none is found the empty path is passed on as is.
            If String.IsNullOrEmpty(devenvPath) Then
                Dim highestInstalledVsInstance As VsSetupInstance = QDV_VsConnector.VsSetupConfiguration.GetHighestInstalledVsInstance()
                If highestInstalledVsInstance IsNot Nothing Then
                    devenvPath = highestInstalledVsInstance.DevenvPath
                End If
            End If
            Devenv = DevenvInstance.CreateInstance(devenvPath)
            Dim extensionsInfo As VsExtensionsInfo = VsExtensionsInfo.GetExtensionsInfo(Devenv)
            Dim vsixPath As String = Path.Combine(CommonUtility.ApplicationStartupPath(), extensionsInfo.QdvVsixFileName)
            ' An extension that is not enabled always ends the launch: if it is not installed
            ' either, the user is offered an install, otherwise only a message is shown.
            If Not extensionsInfo.IsQdvVsixEnabled() Then
                If Not extensionsInfo.IsQdvVsixInstalled() Then
                    Dim prompt As String = String.Format(Resources.MustInstallVSIXFirst, Devenv.DisplayName, extensionsInfo.QdvVsixFileName) & vbCrLf & vbCrLf & Resources.WantToInstallRightNow
                    If Common.MsgBox(prompt, MsgBoxStyle.YesNo Or MsgBoxStyle.Critical, Resources.QDVExtensionRequired, MsgBoxResult.Yes) = MsgBoxResult.Yes Then
                        Try
                            If Devenv IsNot Nothing Then
                                Devenv.CloseIde()
                                Devenv = Nothing
                            End If
                            ' Starting the .vsix path hands the file to its associated installer;
                            ' the IDE is closed first, and any failure here is ignored.
                            Process.Start(vsixPath)
                        Catch ex As Exception
                        End Try
                    End If
                    Return
                End If
                Common.MsgBox(String.Format(Resources.ExtensionDisabled, Devenv.DisplayName), MsgBoxStyle.Critical, Resources.QDVExtensionRequired, CType(0, MsgBoxResult))
                Return
            End If
            Dim installedData As VsExtensionData = extensionsInfo.GetInstalledQdvVsixData()
            If installedData IsNot Nothing Then
                Dim bundledData As VsExtensionData = extensionsInfo.GetVsixDataFromVsix(vsixPath, MacroOwner.QdvApi)
                If bundledData IsNot Nothing Then
                    Dim installedVersion As Version = Nothing
                    Dim bundledVersion As Version = Nothing
                    ' Offers an update only when both versions parse and the bundled one is
                    ' higher, e.g. bundled 2.1.0 against installed 2.0.5; a "No" answer continues
                    ' with the installed extension, and a "Yes" answer ends the launch without
                    ' opening the solution.
                    If Version.TryParse(installedData.Version, installedVersion) AndAlso Version.TryParse(bundledData.Version, bundledVersion) AndAlso bundledVersion.CompareTo(installedVersion) > 0 Then
                        Dim newerMessage As String = String.Format(Resources.NewerVsixExists, Devenv.DisplayName)
                        Dim prompt As String = newerMessage & vbCrLf & vbCrLf & Resources.WantToInstallRightNow
                        If Common.MsgBox(prompt, MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question, Resources.QDVExtensionRequired, MsgBoxResult.Yes) = MsgBoxResult.Yes Then
                            Try
                                If Devenv IsNot Nothing Then
                                    Devenv.CloseIde()
                                    Devenv = Nothing
                                End If
                                Process.Start(vsixPath)
                            Catch ex As Exception
                            End Try
                            Return
                        End If
                    End If
                End If
            End If
            ' Publishes this COM-visible object in the IDE's globals under "QdvVsConnector" before
            ' the solution is opened, then makes the window visible and hands control to the user.
            Devenv.Dte.Globals("QdvVsConnector") = Me
            Devenv.Dte.MainWindow.Visible = True
            Devenv.Dte.UserControl = True
            Devenv.Dte.Solution.Open(inputSolutionFile)
        Catch ex As VisualStudioNotFoundException
            ' A missing Visual Studio is passed on to the caller, whereas any other failure is
            ' reported in a message box and swallowed.
            Throw ex
        Catch ex As Exception
            Common.MsgBox(ex.Message, MsgBoxStyle.Critical, "", CType(0, MsgBoxResult))
            Return
        Finally
            ' On every exit path, an IDE instance that was created but did not end up open is
            ' closed and cleared, so OpenMacroInVisualStudio will launch anew next time.
            If Devenv IsNot Nothing AndAlso Not Devenv.IsVsOpened Then
                Devenv.CloseIde()
                Devenv = Nothing
            End If
            MessageFilter.Revoke()
        End Try
    End Sub

    Public Sub OpenMacroInVisualStudio() Implements IVsConnector.OpenMacroInVisualStudio
        ' Does nothing without a non-empty macro id and an owner.
        If MacroId <> "" AndAlso Not IsNothing(MacroOwner) Then
            MessageFilter.Register()
            ' An IDE that is still open is reused and only activated, so a second call does not
            ' start a second instance.
            If Devenv IsNot Nothing AndAlso Devenv.IsVsOpened Then
                Try
                    Devenv.Dte.MainWindow.Activate()
                Catch ex As Exception
                End Try
            Else
                LaunchVisualStudio()
                ' Registered again because LaunchVisualStudio revokes the filter in its Finally;
                ' if the launch left Devenv as Nothing, the activation below throws and is
                ' ignored.
                MessageFilter.Register()
                Try
                    Devenv.Dte.MainWindow.Activate()
                Catch ex As Exception
                End Try
            End If
            MessageFilter.Revoke()
        End If
    End Sub

    Private Property Devenv As DevenvInstance
        Get
            SyncLock lock
                Return _Devenv
            End SyncLock
        End Get
        Set(value As DevenvInstance)
            SyncLock lock
                _Devenv = value
            End SyncLock
        End Set
    End Property
    Private _Devenv As DevenvInstance

    ''' <summary>
    ''' Identifies the host process to callers, not the Visual Studio process.
    ''' </summary>
    Public ReadOnly Property ProcessId As Integer Implements IVsConnector.ProcessId
        Get
            Return Process.GetCurrentProcess().Id
        End Get
    End Property

    Public ReadOnly Property MacroId As String Implements IVsConnector.MacroId
        Get
            Return _MacroId
        End Get
    End Property
    Private ReadOnly _MacroId As String

    Public ReadOnly Property MacroOwner As IMacroOwner Implements IVsConnector.MacroOwner
        Get
            Return _MacroOwner
        End Get
    End Property
    Private ReadOnly _MacroOwner As IMacroOwner

    Public ReadOnly Property MacroName As String Implements IVsConnector.MacroName
        Get
            Return _MacroName
        End Get
    End Property
    Private ReadOnly _MacroName As String

    ''' <summary>
    ''' A Nothing or unknown token does nothing; the token is removed only when the event name
    ''' matches one of the two cases, so a wrong name leaves the subscription in place.
    ''' </summary>
    Public Sub [RemoveHandler](eventName As String, handlerGuid As String) Implements IVsConnector.RemoveHandler
        If handlerGuid IsNot Nothing Then
            Dim handler As [Delegate] = Nothing
            If Not handlers.TryGetValue(handlerGuid, handler) Then
                Return
            End If
            Select Case eventName
                Case "RunCompiledMacroCompleted"
                    Dim runHandler As Action = DirectCast(handler, Action)
                    RemoveHandler RunCompiledMacroCompleted, runHandler
                    handlers.Remove(handlerGuid)
                Case "SaveMacroFromVisualStudioCompleted"
                    Dim saveHandler As Action = DirectCast(handler, Action)
                    RemoveHandler SaveMacroFromVisualStudioCompleted, saveHandler
                    handlers.Remove(handlerGuid)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Returns as soon as the work is queued; callers learn of completion through
    ''' RunCompiledMacroCompleted.
    ''' </summary>
    Public Sub RunCompiledMacro(macroAssemblyPath As String) Implements IVsConnector.RunCompiledMacro
        SafelyCallMeFromAnyThread(New Action(Of String)(AddressOf RunCompiledMacroInternal), macroAssemblyPath)
    End Sub

    Private Sub RunCompiledMacroInternal(macroAssemblyPath As String)
        Dim args As New AsyncCompletedEventArgs(Nothing, False, Nothing)
        Try
            ' The active form returned here is used as the owner of the message boxes shown while
            ' running.
            Dim activeForm As Form = Utils.ShowActiveWindow()
            If File.Exists(macroAssemblyPath) Then
                Dim execProblems As String() = Nothing
                ' The context is labelled as called from Visual Studio, and its cancel flag and
                ' user object are reset before every run.
                Dim contextForUserMacros As ICommonCallingContext = MacroOwner.GetContextForUserMacros("Called_From_Visual_Studio", False, False)
                contextForUserMacros.MustCancel = False
                contextForUserMacros.UserDefinedObject = Nothing
                MacroOwner.RunCompiledNormalMacro(macroAssemblyPath, execProblems, contextForUserMacros, True, False)
                ' Only the first reported problem is shown to the user.
                If Not IsNothing(execProblems) Then
                    MessageBox.Show(activeForm, String.Format(Resources.ErrorsReportedMacro, MacroName, vbCrLf, execProblems(0)), "", MessageBoxButtons.OK, MessageBoxIcon.Hand)
                End If
            Else
                MessageBox.Show(activeForm, String.Format(Resources.CompiledAssemblyCouldntBeFound, macroAssemblyPath), "", MessageBoxButtons.OK, MessageBoxIcon.Hand)
            End If
        Catch exception As Exception
            args = New AsyncCompletedEventArgs(exception, False, Nothing)
            MessageBox.Show(exception.Message, "", MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Try
        ' Raised after success, a missing assembly or an exception alike, once any message is closed.
        RaiseEvent RunCompiledMacroCompleted()
    End Sub

    ''' <summary>
    ''' Queues the work and returns at once; completion is signalled by
    ''' SaveMacroFromVisualStudioCompleted, the same event the save-only path raises.
    ''' </summary>
    Public Sub SaveAndCompileMacroFromVisualStudio(projectFile As String) Implements IVsConnector.SaveAndCompileMacroFromVisualStudio
        SafelyCallMeFromAnyThread(New Action(Of String)(AddressOf SaveAndCompileMacroFromVisualStudioInternal), projectFile)
    End Sub

    ''' <summary>
    ''' Builds a macro from the project file, applies the licence check, asks about editability and
    ''' external DLLs, and saves only if no prompt vetoed it; the macro object is disposed on every
    ''' path.
    ''' </summary>
    Private Sub SaveAndCompileMacroFromVisualStudioInternal(projectFile As String)
        Try
            If File.Exists(projectFile) Then
                Using macro As QdvMacro = QdvMacro.CreateFromVsProject(MacroName, MacroId, projectFile, MacroOwner.QdvApi, 3)
                    ' Without programming rights a warning form is shown and a shared counter is
                    ' incremented; once it exceeds 3 a licence message is added, but the save
                    ' still goes ahead.
                    If Not LorsaTro.Common.LicenseVersion.ProgrammingAllowed() Then
                        Dim warning As New QDV_Editor.WarnNoLicense()
                        warning.Show()
                        LorsaTro.Common.LicenseVersion.CountCompilation += 1
                        If LorsaTro.Common.LicenseVersion.CountCompilation > 3 Then
                            Common.MsgBox(Resources.NeedValidLicense, MsgBoxStyle.Exclamation, Resources.ValidLicense, CType(0, MsgBoxResult))
                        End If
                    End If
                    Dim mustSave As Boolean = True
                    ' Asks only when the macro is editable in the host today but the project is
                    ' not; any answer other than Yes cancels the save.
                    If MacroOwner.IsMacroEditableInQdv(MacroName, MacroId) AndAlso Not VsProject.IsProjectEditableInQdv(projectFile) AndAlso Common.MsgBox(Resources.MacroWillNotBeEditableInQdv, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Resources.MacroWillNotBeEditableInQdvTitle, MsgBoxResult.Yes) <> MsgBoxResult.Yes Then
                        mustSave = False
                    End If
                    Dim startupPath As String = CommonUtility.ApplicationStartupPath()
                    Dim list As List(Of String) = FindUnknownDllReferences(projectFile)
                    ' Re-reads the project after each Retry and leaves the loop once no
                    ' directory-qualified reference remains; any answer other than Retry cancels
                    ' the save. The loop runs even if the editability prompt already cancelled it.
                    While list.Count > 0
                        Dim dllList As String = String.Join(vbCrLf, list)
                        If Common.MsgBox(String.Format(Resources.ExternalDllsNeedToBeCopied, startupPath, dllList), MsgBoxStyle.RetryCancel Or MsgBoxStyle.Critical, Resources.ExternalDllsNeedToBeCopiedTitle, MsgBoxResult.Cancel) <> MsgBoxResult.Retry Then
                            mustSave = False
                            Exit While
                        End If
                        list = FindUnknownDllReferences(projectFile)
                    End While
                    ' Passes True here where the save-only path passes False; otherwise both paths
                    ' save identically.
                    If mustSave Then
                        macro.SaveToMacroContainer(MacroOwner, True)
                    End If
                End Using
            Else
                Common.MsgBox(String.Format(Resources.ProjectCouldntBeFound, projectFile), MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
            End If
        Catch ex As Exception
            Common.MsgBox(ex.Message, MsgBoxStyle.Critical, "", CType(0, MsgBoxResult))
        End Try
        ' Raised in every case, including a cancelled save and a failure, once its message is closed.
        RaiseEvent SaveMacroFromVisualStudioCompleted()
    End Sub

    Public Sub SaveMacroFromVisualStudio(projectFile As String) Implements IVsConnector.SaveMacroFromVisualStudio
        SafelyCallMeFromAnyThread(New Action(Of String)(AddressOf SaveMacroFromVisualStudioInternal), projectFile)
    End Sub

    ''' <summary>
    ''' Follows the same steps as the compile path, minus the licence check, and passes False to
    ''' SaveToMacroContainer.
    ''' </summary>
    Private Sub SaveMacroFromVisualStudioInternal(projectFile As String)
        Try
            If File.Exists(projectFile) Then
                Using macro As QdvMacro = QdvMacro.CreateFromVsProject(MacroName, MacroId, projectFile, MacroOwner.QdvApi, 3)
                    Dim mustSave As Boolean = True
                    If MacroOwner.IsMacroEditableInQdv(MacroName, MacroId) AndAlso Not VsProject.IsProjectEditableInQdv(projectFile) AndAlso Common.MsgBox(Resources.MacroWillNotBeEditableInQdv, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Resources.MacroWillNotBeEditableInQdvTitle, MsgBoxResult.Yes) <> MsgBoxResult.Yes Then
                        mustSave = False
                    End If
                    Dim startupPath As String = CommonUtility.ApplicationStartupPath()
                    Dim list As List(Of String) = FindUnknownDllReferences(projectFile)
                    While list.Count > 0
                        Dim dllList As String = String.Join(vbCrLf, list)
                        If Common.MsgBox(String.Format(Resources.ExternalDllsNeedToBeCopied, startupPath, dllList), MsgBoxStyle.RetryCancel Or MsgBoxStyle.Critical, Resources.ExternalDllsNeedToBeCopiedTitle, MsgBoxResult.Cancel) <> MsgBoxResult.Retry Then
                            mustSave = False
                            Exit While
                        End If
                        list = FindUnknownDllReferences(projectFile)
                    End While
                    If mustSave Then
                        macro.SaveToMacroContainer(MacroOwner, False)
                    End If
                End Using
            Else
                Common.MsgBox(String.Format(Resources.ProjectCouldntBeFound, projectFile), MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
            End If
        Catch ex As Exception
            Common.MsgBox(ex.Message, MsgBoxStyle.Critical, "", CType(0, MsgBoxResult))
        End Try
        ' Raised whether the save happened, was cancelled or failed.
        RaiseEvent SaveMacroFromVisualStudioCompleted()
    End Sub

    ''' <summary>
    ''' BeginInvoke with Send, the highest dispatcher priority, queues the action ahead of other
    ''' pending work without waiting for it; it runs only while the captured dispatcher is
    ''' processing.
    ''' </summary>
    Private Sub SafelyCallMeFromAnyThread(a As Action)
        uiDispatcher.BeginInvoke(DispatcherPriority.Send, a)
    End Sub

    ''' <summary>
    ''' Same queuing as above, with the single string argument passed through to the action.
    ''' </summary>
    Private Sub SafelyCallMeFromAnyThread(a As Action(Of String), param As String)
        uiDispatcher.BeginInvoke(DispatcherPriority.Send, a, param)
    End Sub
End Class
