' Installs a COM message filter on the calling thread so that calls rejected by a busy COM server
' are retried instead of failing at once. Register swaps this filter in and Revoke removes it;
' only COM calls made between the two pass through the handlers below, so Register must run before
' the COM work and Revoke after it. Incoming calls are always accepted, pending messages get
' default processing, and only retry-later rejections are retried.
Imports System
Imports System.Runtime.InteropServices
Public Class MessageFilter
    Implements IOleMessageFilter

    Private Enum SERVERCALL As Integer
        SERVERCALL_HANDLED = 0
        SERVERCALL_RETRYLATER = 2
        SERVERCALL_REJECTED = 1
    End Enum

    Private Enum PENDINGMSG As Integer
        PENDINGMSG_CANCELCALL = 0
        PENDINGMSG_WAITNOPROCESS = 1
        PENDINGMSG_WAITDEFPROCESS = 2
    End Enum

    ' IOleMessageFilter functions.
    ' Start the filter.
    Public Shared Sub Register()
        Dim newFilter As IOleMessageFilter = New MessageFilter()
        Dim oldFilter As IOleMessageFilter = Nothing
        ' The filter handed back in oldFilter is discarded, so Revoke cannot restore it.
        CoRegisterMessageFilter(newFilter, oldFilter)
    End Sub

    ' Done with the filter, close it.
    Public Shared Sub Revoke()
        Dim oldFilter As IOleMessageFilter = Nothing
        ' Passing Nothing removes whatever filter is registered on this thread.
        CoRegisterMessageFilter(Nothing, oldFilter)
    End Sub

#Region "IOleMessageFilter Members"

    Private Function IOleMessageFilter_HandleInComingCall(ByVal dwCallType As Int32, _
        ByVal hTaskCaller As IntPtr, ByVal dwTickCount As Int32, ByVal lpInterfaceInfo As IntPtr) As Int32 _
        Implements IOleMessageFilter.HandleInComingCall
        ' Accepts every incoming call regardless of its type.
        Return CType(SERVERCALL.SERVERCALL_HANDLED, Int32)
    End Function
    ''' <summary>
    ''' wait till VS done with COM
    ''' </summary>
    Private Function IOleMessageFilter_MessagePending(ByVal hTaskCallee As System.IntPtr, ByVal dwTickCount As Int32, _
        ByVal dwPendingType As Int32) As Int32 Implements IOleMessageFilter.MessagePending

        ' Lets default message processing run while an outgoing call waits.
        Return CType(PENDINGMSG.PENDINGMSG_WAITDEFPROCESS, Int32)
    End Function

    Private Function IOleMessageFilter_RetryRejectedCall(ByVal hTaskCallee As System.IntPtr, ByVal dwTickCount As Int32, _
        ByVal dwRejectType As Int32) As Int32 Implements IOleMessageFilter.RetryRejectedCall

        ' Thread call was refused, try again.
        If dwRejectType = CType(SERVERCALL.SERVERCALL_RETRYLATER, Int32) Then
            ' retry thread call at once, if return value >=0 & <100.
            Return 99
        End If
        ' Too busy; cancel call.
        Return -1
    End Function

#End Region

#Region "COM Interop"

    ''' <summary>
    ''' Registers a filter for the calling thread and returns the one it replaced through oldFilter.
    ''' </summary>
    Private Declare Function CoRegisterMessageFilter Lib "ole32.dll" ( _
     ByVal newFilter As IOleMessageFilter, ByRef oldFilter As IOleMessageFilter) As Int32

#End Region

End Class
