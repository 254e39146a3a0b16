Imports QDV_VsConnector

' The IDE stand-in installed by stubs/VisualStudio/install.sh in a temporary registry and home: this
' process reads HKLM through MONO_REGISTRY_PATH (set before its first registry use, put back after),
' and the host's vs verb runs as a user runs it, with HOME, MONO_REGISTRY_PATH and TMPDIR pointed
' into the temporary folder, so the real registry and home stay untouched.
Public Class IdeFixture
    Implements IDisposable

    ''' <summary>
    ''' Holds the temporary registry, the home folders, tmp, the installed IDE stub (vs14) and the
    ''' estimate for all tests of the class.
    ''' </summary>
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "ide" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Captured before the fixture changes it, so Dispose can put it back.
    ''' </summary>
    Private ReadOnly OldRegistryPath As String = Environment.GetEnvironmentVariable("MONO_REGISTRY_PATH")

    Public Sub New()
        ' Created up front because the host runs with TMPDIR here. The macro's solution is written
        ' under tmp/QDV_VsSolution_estimate_ListRows.
        Directory.CreateDirectory(Path.Combine(Folder, "tmp"))
        File.Copy(Path.Combine(ConnectorTests.Root, "007_QDVVsConnector/sample/estimate.xml"), Path.Combine(Folder, "estimate.xml"))
        ' The script receives the install folder, and HOME and MONO_REGISTRY_PATH are set only for
        ' its process.
        Dim install As New ProcessStartInfo("bash", String.Format("""{0}"" ""{1}""", Path.Combine(ConnectorTests.Root, "stubs/VisualStudio/install.sh"), Path.Combine(Folder, "vs14"))) With {.UseShellExecute = False}
        install.EnvironmentVariables("HOME") = Path.Combine(Folder, "home")
        install.EnvironmentVariables("MONO_REGISTRY_PATH") = Path.Combine(Folder, "registry")
        Using p = Process.Start(install)
            ' The exit code is not checked, so a failed install shows up only in the tests'
            ' assertions.
            p.WaitForExit()
        End Using
        ' Set after the install so this process's registry reads, such as VsSetupConfiguration's,
        ' see the temporary registry.
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Folder, "registry"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", OldRegistryPath)
        Directory.Delete(Folder, True)
    End Sub
End Class

Public Class IdeTests
    Implements IClassFixture(Of IdeFixture)

    Private ReadOnly Folder As String

    Public Sub New(fixture As IdeFixture)
        ' The fixture is shared by every test in the class: one install, one estimate and one tmp
        ' folder for all of them.
        Folder = fixture.Folder
    End Sub

    Private Shared Function Xdotool(args As String) As String
        Using p = Process.Start(New ProcessStartInfo("xdotool", args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim text = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            ' xdotool search prints one window ID per line and nothing when no window matches,
            ' which gives an empty string after Trim.
            Return text.Trim()
        End Using
    End Function

    ' Runs "QdvHost vs" on the macro ListRows, which opens it, then the commands; a message box with
    ' the title answer is answered with keys. Returns what the host printed.
    Private Function Host(commands As String, Optional home As String = "home", Optional registry As String = "registry", Optional answer As String = Nothing, Optional keys As String = "Return") As String
        Dim bin = AppDomain.CurrentDomain.BaseDirectory
        Dim info As New ProcessStartInfo("mono", String.Format("""{0}"" vs ""{1}"" ""{2}"" ListRows", Path.Combine(bin, "QdvHost.exe"), Path.Combine(bin, "QDVVsConnector.dll"), Path.Combine(Folder, "estimate.xml"))) With {
            .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True}
        info.EnvironmentVariables("HOME") = Path.Combine(Folder, home)
        info.EnvironmentVariables("MONO_REGISTRY_PATH") = Path.Combine(Folder, registry)
        info.EnvironmentVariables("TMPDIR") = Path.Combine(Folder, "tmp")
        ' Makes Mono resolve file paths without regard to case and directory separators.
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p = Process.Start(info)
            ' Reading starts before input is written, so a full output pipe cannot block the host
            ' while the test waits.
            Dim output = p.StandardOutput.ReadToEndAsync()
            ' The commands end with quit, and closing stdin ends the host's command loop.
            p.StandardInput.Write(commands & vbLf & "quit" & vbLf)
            p.StandardInput.Close()
            If answer IsNot Nothing Then
                Dim id = ""
                ' Polls up to 150 times, 200 ms apart, so for about 30 seconds. It looks for a
                ' window whose title equals answer exactly (anchored pattern) and stops early if
                ' the host has exited.
                For i = 1 To 150
                    id = Xdotool("search --name ""^" & answer & "$""")
                    If id <> "" OrElse p.HasExited Then Exit For
                    Threading.Thread.Sleep(200)
                Next
                Assert.True(id <> "", "no window " & answer)
                Threading.Thread.Sleep(500)
                ' The first matching window is focused, and --sync waits until it has focus before
                ' keys are sent.
                Xdotool("windowfocus --sync " & id.Split(CChar(vbLf))(0))
                ' "Return" presses the focused default button, while "Tab Return" first moves
                ' focus to the next button.
                Xdotool("key " & keys)
            End If
            ' Kills a host still running after 60 s. Result then waits for the output stream to
            ' end.
            If Not p.WaitForExit(60000) Then p.Kill()
            Return output.Result
        End Using
    End Function

    <Fact>
    Public Sub OpenStartsTheIdeWithTheMacrosSolutionAndASecondOpenOnlyActivatesIt()
        Dim solution = Path.Combine(Folder, "tmp/QDV_VsSolution_estimate_ListRows/ListRows.sln")
        Dim output = Host("open")
        ' The vs verb's own open gives the first activation and the "open" command the second,
        ' with the IDE count staying at 1.
        Assert.Contains("IDE 14.0 open (1 running): window visible True, activated 1 time(s), solution " & solution, output)
        Assert.Contains("IDE 14.0 open (1 running): window visible True, activated 2 time(s), solution " & solution, output)
        ' Startup.vb in the written solution matches the macro text stored in the estimate.
        Assert.Equal(New QdvHost.EstimateDocument(Path.Combine(Folder, "estimate.xml")).FindMacro("ListRows", "1").Files(0).Text,
                     File.ReadAllText(Path.Combine(Folder, "tmp/QDV_VsSolution_estimate_ListRows/ListRows/Startup.vb")))
    End Sub

    <Fact>
    Public Sub WithoutAnInstalledIdeTheCallerGetsVisualStudioNotFound()
        ' The "none" registry folder does not exist, so no installed IDE is found.
        Assert.Contains("VisualStudioNotFoundException: No installed Visual Studio was found", Host("", registry:="none"))
    End Sub

    ' The extension is installed but not enabled for this user: the message, and the IDE is closed.
    <Fact>
    Public Sub ADisabledExtensionIsReportedAndTheIdeClosed()
        ' The install enabled the extension only under the "home" folder, so the HOME folder
        ' "other" sees it as disabled.
        Dim output = Host("", home:="other", answer:="QDV extension required")
        Assert.Contains(String.Format(ConnectorTests.Text("ExtensionDisabled"), "Visual Studio 2015"), output)
        Assert.Contains("No IDE is open.", output)
    End Sub

    ' A newer extension beside the host is offered; declining it goes on opening the macro.
    <Fact>
    Public Sub ANewerExtensionIsOfferedAndDecliningOpensTheMacro()
        Dim vsix = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "QdvMacros.VsPackage.2010-2015.vsix")
        ' A VSIX beside the host with the installed manifest, its version raised from 1.0 to 1.2,
        ' so it counts as newer.
        Using zip = IO.Compression.ZipFile.Open(vsix, IO.Compression.ZipArchiveMode.Create), writer As New StreamWriter(zip.CreateEntry("extension.vsixmanifest").Open())
            writer.Write(File.ReadAllText(Directory.GetFiles(Path.Combine(Folder, "vs14"), "*.vsixmanifest", SearchOption.AllDirectories)(0)).Replace("<Version>1.0<", "<Version>1.2<"))
        End Using
        Try
            ' Tab Return presses the second button, which declines the offer.
            Dim output = Host("", answer:="QDV extension required", keys:="Tab Return")
            Assert.Contains(String.Format(ConnectorTests.Text("NewerVsixExists"), "Visual Studio 2015"), output)
            Assert.Contains("IDE 14.0 open (1 running): window visible True, activated 1 time(s), solution " & Folder, output)
        Finally
            ' Removed even on failure, so later tests don't see a newer VSIX.
            File.Delete(vsix)
        End Try
    End Sub

    <Fact>
    Public Sub InstalledIdesAreReadFromTheRegistry()
        Dim ide = Path.Combine(Folder, "vs14")
        Dim instance = Assert.Single(VsSetupConfiguration.GetInstalledVsInstances())
        ' All paths are built from the install folder with "/", and the installation path ends
        ' with a separator.
        Assert.Equal({"Visual Studio 2015", "14.0", ide & "/Common7/IDE/devenv.exe", ide & "/Common7/IDE/Extensions", ide & "/"},
                     {instance.DisplayName, instance.Version, instance.DevenvPath, instance.ExtensionsFolder, instance.InstallationPath})
        ' Only version 14.0 was installed, so asking for 12.0 gives Nothing.
        Assert.Null(VsSetupConfiguration.GetInstalledVsInstance("12.0", "Visual Studio 2013"))
    End Sub

    ' Without the setup helper (no setup COM server here) only ID requirements can be checked.
    <Fact>
    Public Sub RequiredPackagesAreParsedAndLookedUpById()
        ' Trims the text, then splits it into the ID and the version range that follows.
        Dim parsed = VsSetupPackageInfo.TryParse(" Pkg.A [1.0,2.0) ")
        Assert.Equal({"Pkg.A", "[1.0,2.0)"}, {parsed.ID, parsed.Version})
        Assert.Equal("", VsSetupPackageInfo.TryParse("Pkg.B").Version)
        ' Text starting with a range and no ID does not parse.
        Assert.Null(VsSetupPackageInfo.TryParse("(1.0)"))
        Dim instance As New VsSetupInstance()
        instance.Packages.Add(New VsSetupPackageInfo("Pkg.A", "1.5"))
        instance.Packages.Add(New VsSetupPackageInfo("Pkg.B", "3.0"))
        ' Requirements are separated by ";" and the whitespace around them is ignored. A blank
        ' list is satisfied.
        Assert.True(instance.ContainsRequiredPackagesOrWorkloads("Pkg.A; Pkg.B"))
        Assert.True(instance.ContainsRequiredPackagesOrWorkloads(" "))
        Assert.False(instance.ContainsRequiredPackagesOrWorkloads("Pkg.A;Pkg.C"))
        ' This returns false even though Pkg.A 1.5 lies inside [1.0,2.0): a requirement with a
        ' version range is not met here.
        Assert.False(instance.ContainsRequiredPackagesOrWorkloads("Pkg.A [1.0,2.0)"))
    End Sub
End Class
