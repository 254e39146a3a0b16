' Stand-in for the host's wrapper of its main window (QDAPI.clGuiWrapper): the window that owns the
' host's dialogs and the waiting bar they report to. Nothing reads them back in the stand-in.
Namespace QDAPI
    Public Class clGuiWrapper
        Public Sub New(owner As Object, waitBar As INotifyProgress)
        End Sub
    End Class
End Namespace
