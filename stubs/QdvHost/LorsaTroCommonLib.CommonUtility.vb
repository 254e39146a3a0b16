' Stand-in for the host's helper library (LorsaTroCommonLib.CommonUtility).
Namespace LorsaTroCommonLib
    Public NotInheritable Class CommonUtility

        ' Shows the folder in the desktop's file manager; False when the folder is missing or nothing
        ' opens it.
        Public Shared Function TryOpenDirectory(path As String) As Boolean
            Try
                If Not Directory.Exists(path) Then Return False
                Process.Start(New ProcessStartInfo(path) With {.UseShellExecute = True})
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

    End Class
End Namespace
