''' <summary>
''' One idle timer per product ("QAC", "QACPP"). It is stopped while an analysis runs and restarted
''' after it; when it runs out while nothing analyses, the product licence is released.
''' </summary>
Public Class VSTimers

    ' Idle time in milliseconds before the licence is released.
    Private Const IdleTime As Double = 600000

    Private Shared timers As New Dictionary(Of String, System.Timers.Timer)

    Public Shared Sub StopTimer(ByVal state As Object)
        SyncLock timers
            If timers.ContainsKey(CStr(state)) Then
                timers(CStr(state)).Stop()
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Starts the product's timer from zero, creating it on first use.
    ''' </summary>
    Public Shared Sub RunTimer(ByVal state As Object)
        SyncLock timers
            If Not timers.ContainsKey(CStr(state)) Then
                Dim idle As New System.Timers.Timer(IdleTime)
                idle.AutoReset = False
                AddHandler idle.Elapsed, AddressOf OnIdle
                timers.Add(CStr(state), idle)
            End If
            timers(CStr(state)).Stop()
            timers(CStr(state)).Start()
        End SyncLock
    End Sub

    Private Shared Sub OnIdle(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        If Not (CommandsQA.isAnalysing Or GenerateProject.isAnalysing) Then
            LogFile.WriteLog("VSTimers: idle time over, release licence")
            Licence.ReleaseFlexLM(False)
        End If
    End Sub

End Class
