' Holds the two settings a connector uses, the devenv path and the temporary solution folder;
' Clone gives each connector its own copy of them.
Imports System.IO

Public Class VsConnectorParameters
    Private _DevenvPath As String
    Private _TmpVsProjectFolder As String

    Public Sub New()
        DevenvPath = ""
        ' A Nothing folder tells the VsConnector constructor to derive one from the owner and
        ' macro names.
        _TmpVsProjectFolder = Nothing
    End Sub

    ''' <summary>
    ''' The normalised name is prefixed with "QDV_VsSolution_" under the user's temp directory, so
    ''' the same owner and macro always map to the same folder.
    ''' </summary>
    Friend Function GenerateTmpVsProjectFolderName(projectName As String) As String
        projectName = Qdv.Macro.VsProject.NormalizeSolutionProjectNameOrPath(projectName)
        Return Path.Combine(Path.GetTempPath(), "QDV_VsSolution_" & projectName)
    End Function

    Public Function Clone() As VsConnectorParameters
        Return DirectCast(MemberwiseClone(), VsConnectorParameters)
    End Function

    Public Property DevenvPath As String
        Get
            Return _DevenvPath
        End Get
        Set(value As String)
            _DevenvPath = value
        End Set
    End Property

    Public Property TmpVsProjectFolder As String
        Get
            Return _TmpVsProjectFolder
        End Get
        Set(value As String)
            _TmpVsProjectFolder = value
        End Set
    End Property
End Class
