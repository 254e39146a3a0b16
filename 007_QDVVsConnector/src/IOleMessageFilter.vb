' Declares the COM message-filter interface under its standard IID with an IUnknown-based layout,
' so managed code can implement the callbacks COM makes about incoming, rejected and pending
' calls.
Imports System.Runtime.InteropServices

<ComImport>
<Guid("00000016-0000-0000-C000-000000000046")>
<InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Friend Interface IOleMessageFilter

    ''' <summary>
    ''' PreserveSig makes each method hand its raw integer result straight back to COM instead of
    ''' being turned into an exception.
    ''' </summary>
    <PreserveSig>
    Function HandleInComingCall(ByVal dwCallType As Integer,
                                ByVal hTaskCaller As IntPtr,
                                ByVal dwTickCount As Integer,
                                ByVal lpInterfaceInfo As IntPtr) As Integer

    <PreserveSig>
    Function RetryRejectedCall(ByVal hTaskCallee As IntPtr,
                               ByVal dwTickCount As Integer,
                               ByVal dwRejectType As Integer) As Integer

    <PreserveSig>
    Function MessagePending(ByVal hTaskCallee As IntPtr,
                            ByVal dwTickCount As Integer,
                            ByVal dwPendingType As Integer) As Integer
End Interface
