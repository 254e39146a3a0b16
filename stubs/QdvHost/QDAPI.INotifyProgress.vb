' Stand-in for the host's progress interface QDAPI.INotifyProgress: what its long tasks report to.
Namespace QDAPI
    Public Interface INotifyProgress
        Sub SetLogging(enabled As Boolean, logFile As String, newFile As Boolean)
        Sub StartProcess(text As String, maximum As Integer, canCancel As Boolean, showPercent As Boolean, showAfterMilliseconds As Integer)
        Sub StopProcess()
    End Interface
End Namespace
