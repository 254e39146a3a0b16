Imports System.Runtime.InteropServices

''' <summary>
''' Makes COM retry the calls that a busy IDE rejects, instead of failing them. COM keeps one filter
''' per thread. Where ole32 is absent there is no COM to filter, and Register and Revoke do nothing.
''' </summary>
Friend Class MessageFilter
    Implements IOleMessageFilter

    Private Const SERVERCALL_ISHANDLED As Integer = 0
    Private Const SERVERCALL_RETRYLATER As Integer = 2
    Private Const PENDINGMSG_WAITDEFPROCESS As Integer = 2

    <DllImport("ole32.dll")>
    Private Shared Function CoRegisterMessageFilter(newFilter As IOleMessageFilter, ByRef oldFilter As IOleMessageFilter) As Integer
    End Function

    Public Shared Sub Register()
        SetFilter(New MessageFilter())
    End Sub

    Public Shared Sub Revoke()
        SetFilter(Nothing)
    End Sub

    Private Shared Sub SetFilter(filter As IOleMessageFilter)
        Dim oldFilter As IOleMessageFilter = Nothing
        Try
            CoRegisterMessageFilter(filter, oldFilter)
        Catch ex As DllNotFoundException
        Catch ex As EntryPointNotFoundException
        End Try
    End Sub

    Private Function HandleInComingCall(dwCallType As Integer, hTaskCaller As IntPtr, dwTickCount As Integer, lpInterfaceInfo As IntPtr) As Integer Implements IOleMessageFilter.HandleInComingCall
        Return SERVERCALL_ISHANDLED
    End Function

    ''' <summary>A call the IDE turned away because it is busy is tried again at once; any other is cancelled.</summary>
    Private Function RetryRejectedCall(hTaskCallee As IntPtr, dwTickCount As Integer, dwRejectType As Integer) As Integer Implements IOleMessageFilter.RetryRejectedCall
        If dwRejectType = SERVERCALL_RETRYLATER Then
            Return 99
        End If
        Return -1
    End Function

    Private Function MessagePending(hTaskCallee As IntPtr, dwTickCount As Integer, dwPendingType As Integer) As Integer Implements IOleMessageFilter.MessagePending
        Return PENDINGMSG_WAITDEFPROCESS
    End Function
End Class
