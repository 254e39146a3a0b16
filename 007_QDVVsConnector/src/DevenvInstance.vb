Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' One Visual Studio driven through COM automation. Its DTE is made from the ProgId of the installed
''' version whose devenv.exe is asked for: "VisualStudio.DTE.14.0" for 2015, the major version and
''' ".0" from 2017 on.
''' </summary>
Friend Class DevenvInstance

    Private Sub New(dte As EnvDTE.DTE, instance As VsSetupInstance)
        _Dte = dte
        _DisplayName = instance.DisplayName
        _DevenvPath = Path.GetFullPath(instance.DevenvPath)
    End Sub

    Public ReadOnly Property Dte As EnvDTE.DTE

    ''' <summary>The IDE's name for the user, e.g. "Visual Studio 2015".</summary>
    Public ReadOnly Property DisplayName As String

    ''' <summary>The absolute path of its devenv.exe.</summary>
    Public ReadOnly Property DevenvPath As String

    ''' <summary>
    ''' An empty path, or one that no installed Visual Studio has, gives VisualStudioNotFoundException,
    ''' and so does an IDE whose automation object can't be made.
    ''' </summary>
    Public Shared Function CreateInstance(devenvPath As String) As DevenvInstance
        Dim instance As VsSetupInstance = Nothing
        If Not String.IsNullOrEmpty(devenvPath) Then
            instance = VsSetupConfiguration.GetInstalledVsInstances().FirstOrDefault(Function(i) IsSamePath(i.DevenvPath, devenvPath))
        End If
        If instance Is Nothing Then
            Throw New VisualStudioNotFoundException(String.Format("No installed Visual Studio was found at ""{0}"".", devenvPath))
        End If
        Dim progId As String = "VisualStudio.DTE." & instance.Version.Split("."c)(0) & ".0"
        Try
            Return New DevenvInstance(CType(CreateObject(progId), EnvDTE.DTE), instance)
        Catch ex As Exception
            Throw New VisualStudioNotFoundException(String.Format("{0} could not be started ({1}): {2}", instance.DisplayName, progId, ex.Message))
        End Try
    End Function

    Private Shared Function IsSamePath(path1 As String, path2 As String) As Boolean
        Return Not String.IsNullOrEmpty(path1) AndAlso String.Equals(Path.GetFullPath(path1), Path.GetFullPath(path2), StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' True while the IDE runs with its window shown, so it can be reused. False before it was shown,
    ''' and once the user closed it, when calls to it fail.
    ''' </summary>
    Public ReadOnly Property IsVsOpened As Boolean
        Get
            Try
                Return Dte.MainWindow.Visible
            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property

    ''' <summary>Quits the IDE and lets it go; an IDE already gone is no error.</summary>
    Public Sub CloseIde()
        Try
            Dte.Quit()
            If Marshal.IsComObject(Dte) Then Marshal.ReleaseComObject(Dte)
        Catch ex As Exception
        End Try
    End Sub
End Class
