' Stand-in for the control set's waiting bar (Elegant.Ui.QDV.WaitingBar) that the host's long tasks
' report to. It shows no window: once logging is on, it writes each process it is told of to its
' log file.
Namespace Elegant.Ui.QDV
    Public Class WaitingBar
        Implements QDAPI.INotifyProgress

        Private _logFile As String

        Public Sub New(owner As Object, parent As Object)
        End Sub

        Public Sub SetLogging(enabled As Boolean, logFile As String, newFile As Boolean) Implements QDAPI.INotifyProgress.SetLogging
            _logFile = If(enabled, logFile, Nothing)
            If enabled AndAlso newFile Then File.WriteAllText(logFile, "")
        End Sub

        Public Sub StartProcess(text As String, maximum As Integer, canCancel As Boolean, showPercent As Boolean, showAfterMilliseconds As Integer) Implements QDAPI.INotifyProgress.StartProcess
            Log("Start: " & text)
        End Sub

        Public Sub StopProcess() Implements QDAPI.INotifyProgress.StopProcess
            Log("Done")
        End Sub

        Private Sub Log(text As String)
            If _logFile Is Nothing Then Return
            SyncLock Me
                File.AppendAllText(_logFile, Now.ToString("yyyy-MM-dd HH:mm:ss ") & text & Environment.NewLine)
            End SyncLock
        End Sub

    End Class
End Namespace
