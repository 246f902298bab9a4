' Declares the COM message filter interface under its fixed interface ID, so a managed object can
' be passed to ole32 as an IUnknown-based filter for the calling thread.
Imports System.Runtime.InteropServices

<ComImport(), _
 Guid("00000016-0000-0000-C000-000000000046"), _
 InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
Friend Interface IOleMessageFilter
    
    ''' <summary>
    ''' PreserveSig keeps each Int32 return as the raw result the COM runtime reads, instead of
    ''' mapping it to exceptions.
    ''' </summary>
    <PreserveSig()> _
    Function HandleInComingCall( _
                 ByVal dwCallType As Int32, _
                 ByVal hTaskCaller As IntPtr, _
                 ByVal dwTickCount As Int32, _
                 ByVal lpInterfaceInfo As IntPtr _
                 ) As Int32

    <PreserveSig()> _
    Function RetryRejectedCall( _
                 ByVal hTaskCallee As IntPtr, _
                 ByVal dwTickCount As Int32, _
                 ByVal dwRejectType As Int32 _
                 ) As Int32

    <PreserveSig()> _
    Function MessagePending( _
                 ByVal hTaskCallee As IntPtr, _
                 ByVal dwTickCount As Int32, _
                 ByVal dwPendingType As Int32 _
                 ) As Int32
End Interface
