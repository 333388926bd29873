' Runs the application's periodic work from five Windows Forms timers, which tick on the UI
' thread's message loop. InitTimers sets every interval but starts only the one-second,
' five-second and option-update timers. The 250 ms error timer and the 330 ms auto-trade timer run
' only between their Start and Stop calls, whose public flags make repeated calls do nothing.
' KillTimers stops all five. The five-second tick checks the listener ping and may end the app;
' the other ticks pass work to RM, OLM, IB error processing and the main one-second event.
Namespace IB_Data_Feed
Module SharedFunctions
    '
    Public FastTimerRunning As Boolean
    Public AutoTraderOn As Boolean
    Private WithEvents tmrSlower, tmrSecond, tmrFast, tmrOptionUpdates, tmrAutoTrader As New System.Windows.Forms.Timer

    Friend Function TickNow() As Integer
        On Error Resume Next
        ' Clearing the sign bit keeps the value non-negative after Environment.TickCount wraps;
        ' for example, a raw count of -5 becomes 2147483643.
        TickNow = Environment.TickCount And &H7FFFFFFF
    End Function
    Public Sub InitTimers()
        tmrSecond.Interval = 1000
        tmrSecond.Start()
        tmrSlower.Interval = 5000
        tmrSlower.Start()
        tmrFast.Interval = 250
        tmrAutoTrader.Interval = 330
        tmrOptionUpdates.Interval = 7500
        tmrOptionUpdates.Start()
    End Sub
    Public Sub KillTimers()
        On Error Resume Next
        tmrSecond.Stop()
        tmrSlower.Stop()
        tmrOptionUpdates.Stop()
        StopFastTimer()
        StopAutoTradeTimer()
    End Sub

    Friend Sub StartAutoTradeTimer()
        On Error Resume Next
        If AutoTraderOn Then Exit Sub
        AutoTraderOn = True
        tmrAutoTrader.Start()
    End Sub
    Friend Sub StopAutoTradeTimer()
        On Error Resume Next
        If Not AutoTraderOn Then Exit Sub
        AutoTraderOn = False
        tmrAutoTrader.Stop()
    End Sub

    Public Sub StartFastTimer()
        On Error Resume Next
        If FastTimerRunning Then Exit Sub
        FastTimerRunning = True
        tmrFast.Start()
    End Sub
    Public Sub StopFastTimer()
        On Error Resume Next
        ' The flag is cleared even when the timer was not running, so the next StartFastTimer
        ' always starts it.
        If FastTimerRunning Then tmrFast.Stop()
        FastTimerRunning = False
    End Sub

    Private Sub TimerEventProcessor(ByVal myObject As Object, ByVal myEventArgs As EventArgs) Handles tmrSlower.Tick
        If Not RM.GetListenerPing Then
            ' This is masked the same way as TickNow and counts milliseconds, so 20000 means
            ' twenty seconds since RM.LastLiveTick while the listener ping is failing.
            Dim Ticks As Integer = Environment.TickCount And &H7FFFFFFF
            If AutoMode Then
                If Ticks - RM.LastLiveTick > 20000 Then
                    ' Stop everything
                    frmMBox.Display("Shutting down", "Blocked by AntiVirus or Firewall", 3)
                    EndApp()
                    Exit Sub
                End If
            End If
        End If
        If Not ShuttingDown Then SM.SetTick100()
    End Sub

    Private Sub TimerEventProcessorFast(ByVal myObject As Object, ByVal myEventArgs As EventArgs) Handles tmrFast.Tick
        On Error Resume Next
        If HaveIBError Then ProcessIBError()
    End Sub

    Private Sub TimerEventProcessorAutoTrade(ByVal myObject As Object, ByVal myEventArgs As EventArgs) Handles tmrAutoTrader.Tick
        On Error Resume Next
        RM.CheckATActions()
    End Sub

    Private Sub TimerEventProcessorSecond(ByVal myObject As Object, ByVal myEventArgs As EventArgs) Handles tmrSecond.Tick
        On Error Resume Next
        ' The main form is hidden in silent mode on the first tick only, and this runs before the
        ' shutdown check.
        If Not FirstSecondsDone Then
            If SilentMode Then frmMain.Hide()
            FirstSecondsDone = True
        End If
        If ShuttingDown Then Exit Sub
        MainOneSecondEvent()
    End Sub
    Private Sub TimerEventProcessorOption(ByVal myObject As Object, ByVal myEventArgs As EventArgs) Handles tmrOptionUpdates.Tick
        ' called ever 7.5 seconds
        On Error Resume Next
        If Not MarketOpen Then Exit Sub
        OLM.UpdateOptionLists()
    End Sub


End Module
End Namespace
