' A countdown window for one stock code that closes itself a little after reaching zero. Display
' resets the count and starts the 10-second timer, and each of its ticks subtracts 10 and calls
' UpdateNotice. At 30 seconds UpdateNotice swaps to the 1-second timer. That timer flashes the
' background and calls UpdateNotice again on each multiple of ten, which enlarges fonts, raises
' tray balloons, speaks at zero and finally calls UnloadMe. Clicking a balloon or the exit picture
' also calls UnloadMe.
Namespace IB_Data_Feed
Friend Class CountDownTimer
    Friend TimeLeft As Integer
    Friend StockCode As String
    Private WasNormalBack As Boolean = True
    ''' <summary>
    ''' Color.Empty marks the resting background as not yet captured.
    ''' </summary>
    Private NormalBack As Color = Color.Empty

    ''' <summary>
    ''' Duration should be a multiple of 10, because UpdateNotice reacts only to exact values. For
    ''' example, 125 would step 115, 105, and so on, skip 30 and never start the per-second phase.
    ''' </summary>
    Friend Sub Display(ByVal Code As String, Optional ByVal Duration As Integer = 120)
        tmr10Sec.Enabled = True
        tmrSec.Enabled = False
        ' The resting colour is captured only on the first display, so a redisplay during a red
        ' flash still restores the original colour.
        If NormalBack.IsEmpty Then NormalBack = Me.BackColor
        Me.BackColor = NormalBack
        WasNormalBack = True
        TimeLeft = Duration
        StockCode = Code
        lblCode.Text = StockCode
        lblCode.Font = Me.Font
        ' Fix truncates the minutes, so 90 gives 1 and 30 and shows "1:30".
        lblTime.Text = Fix(TimeLeft / 60) & ":" & Format$(TimeLeft Mod 60, "00")
        lblTime.Font = Me.Font
        picIcon.Image = icons.Images(2)
        picIcon.Refresh()
        picExit.Visible = False
        picIcon.Image = icons.Images(0)
        Me.Show()
        ' The exit picture is pinned to the form's right edge after the form is shown.
        picExit.Left = Me.Width - picExit.Width
    End Sub

    Private Sub UnloadMe()
        On Error Resume Next
        Me.Hide()
        tmr10Sec.Enabled = False
        tmrSec.Enabled = False
        TrayIcon.Visible = False
    End Sub

    Private Sub UpdateNotice()
        On Error Resume Next
        ' While the timer display is off, only the handover at 30 and the close at -10 run.
        If ShuttingDown Then Exit Sub
        If Not OMS.ShowTimer Then
            If TimeLeft = 30 Then
                tmrSec.Enabled = True
                tmr10Sec.Enabled = False
            ElseIf TimeLeft <= -10 Then
                UnloadMe()
            End If
            Exit Sub
        End If
        ' This branch only formats positive values, since negative times are drawn by tmrSec_Tick.
        lblTime.Text = Fix(TimeLeft / 60) & ":" & Format$(TimeLeft Mod 60, "00")
        Select Case TimeLeft
            Case 60
                lblCode.Font = lblFontLarge.Font
                lblTime.Font = lblFontLarge.Font
            Case 40
                Exit Sub
            Case 30
                TrayIcon.Visible = True
                With TrayIcon
                    .Icon = SystemIcons.Information
                    .BalloonTipText = StockCode & " at 30 seconds left"
                    .BalloonTipTitle = StockCode & " timer"
                    .BalloonTipIcon = ToolTipIcon.Info
                End With
                TrayIcon.ShowBalloonTip(2000)
                ' The handover stops the 10-second timer so the count isn't decremented twice.
                tmrSec.Enabled = True
                tmr10Sec.Enabled = False
                picIcon.Image = icons.Images(1)
                picIcon.Refresh()
            Case 20
                With TrayIcon
                    .Icon = SystemIcons.Information
                    .BalloonTipText = StockCode & " at 20 seconds left"
                    .BalloonTipTitle = StockCode & " timer"
                    .BalloonTipIcon = ToolTipIcon.Warning
                End With
                TrayIcon.ShowBalloonTip(2000)
            Case 10
                With TrayIcon
                    .Icon = SystemIcons.Exclamation
                    .BalloonTipText = StockCode & " at 10 seconds left"
                    .BalloonTipTitle = StockCode & " timer"
                    .BalloonTipIcon = ToolTipIcon.Error
                End With
                TrayIcon.ShowBalloonTip(2000)
                picIcon.Image = icons.Images(2)
                picIcon.Refresh()
            Case 0
                SendSpeech("#" & StockCode & "# timer")
            Case Is <= -10
                UnloadMe()
        End Select
    End Sub

    Friend Sub MoveForm_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove, lblCode.MouseMove, lblTime.MouseMove, picIcon.MouseMove
        picExit.Visible = True
    End Sub

    Private Sub tmr10Sec_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmr10Sec.Tick
        On Error Resume Next
        TimeLeft -= 10
        UpdateNotice()
    End Sub

    Private Sub TrayIcon_BalloonTipClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles TrayIcon.BalloonTipClicked
        On Error Resume Next
        UnloadMe()
    End Sub

    Private Sub picExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picExit.Click
        On Error Resume Next
        UnloadMe()
    End Sub

    Private Sub tmrSec_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrSec.Tick
        On Error Resume Next
        TimeLeft -= 1
        ' The absolute value keeps the sign out of the digits, so -5 shows as "-0:05".
        lblTime.Text = IIf(TimeLeft < 0, "-", "") & Fix(Math.Abs(TimeLeft) / 60) & ":" & Format$(Math.Abs(TimeLeft) Mod 60, "00")
        If WasNormalBack Then
            Me.BackColor = GridBackRed
        Else
            Me.BackColor = MyWarningBackColor
        End If
        ' Toggling every tick alternates the two colours once per second.
        WasNormalBack = Not WasNormalBack
        ' VB's Mod gives 0 for -10, so the close at -10 is still reached here.
        If TimeLeft Mod 10 = 0 Then
            UpdateNotice()
        End If
    End Sub

End Class
End Namespace
