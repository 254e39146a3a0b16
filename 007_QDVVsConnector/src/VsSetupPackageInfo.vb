' Represents one package requirement or installed package as an ID plus an optional version range.
' TryParse splits text at the first "[" or "(", whichever comes earlier.
Imports Microsoft.VisualStudio.Setup.Configuration

Public Class VsSetupPackageInfo

    Public Property ID As String

    Public Property Version As String

    Public Sub New(ByVal id As String, ByVal version As String)
        Me.ID = id
        Me.Version = version
    End Sub

    Public Shared Function TryParse(ByVal str As String) As VsSetupPackageInfo
        If str Is Nothing Then Return Nothing
        str = str.Trim()
        If str.Length = 0 Then Return Nothing

        Dim id As String = str

        Dim version As String = ""

        ' For example "Comp.X [15.0,16.0)" gives ID "Comp.X" and version "[15.0,16.0)", keeping
        ' the bracket.
        Dim idx As Integer = str.IndexOf("["c)
        If idx >= 0 Then
            Dim i As Integer = str.IndexOf("("c)
            If i >= 0 Then
                If i < idx Then
                    idx = i
                End If
            End If
        Else
            idx = str.IndexOf("("c)
        End If

        ' Text that starts with a bracket has no ID and is rejected.
        If idx = 0 Then Return Nothing

        ' When there is no bracket at all, idx stays -1 and the whole text becomes the ID with an
        ' empty version.
        If idx > 0 Then

            id = str.Substring(0, idx).Trim()
            version = str.Substring(idx)
        End If

        Return New VsSetupPackageInfo(id, version)
    End Function

    Public Overrides Function ToString() As String
        Return $"{ID} {Version}"
    End Function

End Class
