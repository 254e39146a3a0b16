''' <summary>
''' No installed Visual Studio fits the devenv.exe asked for, or it could not be started. It is the
''' only error that opening a macro passes on to the caller.
''' </summary>
Public Class VisualStudioNotFoundException
    Inherits Exception

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
End Class
