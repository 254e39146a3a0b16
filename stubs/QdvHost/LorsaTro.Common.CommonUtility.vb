' Stand-in for the host's LorsaTro.Common.CommonUtility; only the members its callers use.
' 005 imports both LorsaTroCommonLib and LorsaTro.Common and calls CommonUtility unqualified,
' so the one class lives here.
Namespace LorsaTro.Common

    Public Class CommonUtility
        ''' <summary>The host program's folder.</summary>
        Public Shared Function ApplicationStartupPath() As String
            Return Path.GetDirectoryName(GetType(CommonUtility).Assembly.Location)
        End Function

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
