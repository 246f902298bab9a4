Imports System.Runtime.InteropServices

''' <summary>
''' The Guid, the method order and PreserveSig must match the COM interface exactly, so that
''' integer results come back as they are and are not turned into exceptions.
''' </summary>
<ComImport(), Guid("00000016-0000-0000-C000-000000000046"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
Interface IOleMessageFilter
    ' Handle incoming thread requests.
    <PreserveSig()> _
    Function HandleInComingCall(ByVal dwCallType As Integer, ByVal hTaskCaller As IntPtr, ByVal dwTickCount As Integer, ByVal lpInterfaceInfo As IntPtr) As Integer

    ' Thread call was rejected, so try again.
    <PreserveSig()> _
    Function RetryRejectedCall(ByVal hTaskCallee As IntPtr, ByVal dwTickCount As Integer, _
            ByVal dwRejectType As Integer) As Integer

    ' Thread is outgoing call to asynchronous operation.
    <PreserveSig()> _
    Function MessagePending(ByVal hTaskCallee As IntPtr, ByVal dwTickCount As Integer, ByVal dwPendingType As Integer) As Integer
End Interface
