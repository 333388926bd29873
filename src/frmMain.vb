' Main window of the feed. Its constructor turns command-line switches and the debugger state into
' shared mode flags before calling ServerStart. Its handlers pass buttons, keys and timer ticks on
' to app-wide routines. A user close is cancelled unless ShuttingDown is set, and in either case
' the window hides and AutoMode is set. Each of the three timers acts once per enable, because its
' handler turns the timer off; whatever sets Enabled again decides when the next tick comes.
Namespace IB_Data_Feed
Public Class frmMain
    Implements IAppEventsInterface

    Friend Sub Display()
        On Error Resume Next

        ' VB reads this as (WindowState = Maximized) = False. A minimized or normal window is set
        ' to Normal, and a maximized one keeps its state.
        If Me.WindowState = FormWindowState.Maximized = False Then
            Me.WindowState = FormWindowState.Normal
        End If

        SilentMode = False
        Me.Show()

        ' Status labels are emptied so that text from before the window was hidden does not show
        ' until the next SetStatus calls.
        lblStatus.Text = ""
        lblStatus2.Text = ""
        lblStatusOptions.Text = ""

        Me.Visible = True

        UpdateTime()
        Exit Sub
    End Sub
    Private Sub ResetFormPosition()
        On Error Resume Next

        Me.Left = 0
        Me.Top = 0
    End Sub
    Friend Sub UpdateTime()
        On Error Resume Next

        ' Shows the local clock first and MarketNow second, both in short time format.
        lblTime.Text = "Times " & FormatDateTime(Now(), DateFormat.ShortTime) & " " & FormatDateTime(MarketNow, DateFormat.ShortTime)
    End Sub

    Private Sub cmdStart_Click(sender As Object, e As EventArgs) Handles cmdStart.Click
        ' Only reachable when TestAvailable is set, because the constructor hides cmdStart
        ' otherwise.
        TestMode = Not TestMode
    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        On Error Resume Next

        Select Case (m.Msg)
            ' WM_MENUCHAR is sent for an Alt+key with no matching mnemonic; it is answered
            ' here and never reaches the base handler.
            Case WM_MenuChar
                m.Result = TellWinProcIgnore
            Case Else
                MyBase.WndProc(m)
        End Select
    End Sub

    Private Sub frm_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        On Error Resume Next

        ' Only user closes are intercepted. Other reasons, such as a Windows shutdown or an
        ' Application.Exit call, close the form normally.
        If e.CloseReason = CloseReason.UserClosing Then
            If ShuttingDown = False Then
                e.Cancel = True
            End If

            Me.Hide()

            AutoMode = True
        End If
    End Sub

    Private Sub frm_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        e.Handled = ProcessKeystroke(e.KeyCode, e.Shift, e.Control, e.Alt, Me)

        ' And evaluates both sides. The window moves back to the top-left corner only when
        ' ProcessKeystroke did not handle the key and LastKeyALTZ is set.
        If e.Handled = False And LastKeyALTZ = True Then
            ResetFormPosition()
        End If
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim tips As New System.Windows.Forms.ToolTip

        ' Delays are in milliseconds: a tip appears after 1 s, stays 5 s, and takes 0.5 s to
        ' switch between controls. ShowAlways keeps tips working while the form is inactive.
        tips.AutoPopDelay = 5000
        tips.InitialDelay = 1000
        tips.ReshowDelay = 500
        tips.ShowAlways = True
        tips.SetToolTip(lblTip, "Close this window when you are DONE for the trading day")
        tips.SetToolTip(lblStatus, "Stocks being watched")
        tips.SetToolTip(picShowData, "Click here to see Live status")
        tips.SetToolTip(cmdKill, "Exit Feed now")
        tips.SetToolTip(cmdRestart, "Restart data requests")
    End Sub
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        Dim clsString As String() = System.Environment.GetCommandLineArgs
        ' The first argument is the executable path, so it is searched along with the switches.
        ' InStr with CompareMethod.Text matches a switch anywhere in the joined text, ignoring
        ' case.
        Dim commandArguments As String = String.Join(", ", clsString)

        AutoMode = True

        If InStr(commandArguments, "-silent-", CompareMethod.Text) > 0 Then
            SilentMode = True
        End If

        ' The test and debug switches are checked after -silent-, so they override it. For
        ' example, "-silent- -debug-" ends with SilentMode False and DebugMode True.
        If InStr(commandArguments, "-test-", CompareMethod.Text) > 0 Then
            TestAvailable = True
            SilentMode = False
        End If

        If InStr(commandArguments, "-debug-", CompareMethod.Text) > 0 Then
            DebugMode = True
            SilentMode = False
        End If

        ' An attached debugger turns on the test, debug and dev flags whatever the arguments say.
        If System.Diagnostics.Debugger.IsAttached Then
            TestAvailable = True
            DebugMode = True
            SilentMode = False
            DevMode = True
        End If

        ' ServerStart runs after all flags are set, so it sees the final modes.
        ServerStart()
        cmdStart.Visible = TestAvailable

        Me.Left = 0
        Me.Top = 0
        lblTip.Visible = DevMode
    End Sub
    Friend Sub SetStatus(ByVal vstrMessage As String)
        On Error Resume Next

        ' The label is assigned only when the text differs, and any error from it is ignored.
        If lblStatus.Text <> vstrMessage Then
            lblStatus.Text = vstrMessage
        End If
    End Sub
    Friend Sub SetStatus2(ByVal vstrMessage As String)
        On Error Resume Next

        If lblStatus2.Text <> vstrMessage Then
            lblStatus2.Text = vstrMessage
        End If
    End Sub
    Friend Sub SetStatusOptions(ByVal vstrMessage As String)
        On Error Resume Next

        If lblStatusOptions.Text <> vstrMessage Then
            lblStatusOptions.Text = vstrMessage
        End If
    End Sub

    Private Sub picShowData_MouseDown(sender As Object, e As MouseEventArgs) Handles picShowData.MouseDown
        On Error Resume Next

        ' Only the left button opens the data and errors windows.
        If e.Button = MouseButtons.Left Then
            frmShowData.Display()
            frmIBErrors.Display(False)
        End If
    End Sub

    Private Sub cmdKill_Click(sender As Object, e As EventArgs) Handles cmdKill.Click
        On Error Resume Next

        EndApp()
        Exit Sub
    End Sub

    Private Sub cmdRestart_Click(sender As Object, e As EventArgs) Handles cmdRestart.Click
        On Error Resume Next

        RestartAllStocks()
        Exit Sub
    End Sub

    Private Sub tmrLastPrice_Tick(sender As Object, e As EventArgs) Handles tmrLastPrice.Tick
        On Error Resume Next

        ' The timer is turned off first so a tick is handled once. Then each option form whose
        ' visible flag is set is told the last price changed.
        tmrLastPrice.Enabled = False

        If OptionQuadVisible = True Then
            frmOptionQuad.LastPriceChanged()
        End If

        If OptionListVisible = True Then
            frmOptionList.LastPriceChanged()
        End If

        If OptionTabsVisible = True Then
            frmOptionTabs.LastPriceChanged()
        End If
    End Sub

    Private Sub tmrAction_Tick(sender As Object, e As EventArgs) Handles tmrAction.Tick
        On Error Resume Next

        If MarketStateChange = True Then
            MarketStateHasChanged()
        End If

        ' The timer is turned off after the work. On Error Resume Next still reaches this line if
        ' MarketStateHasChanged fails.
        tmrAction.Enabled = False
    End Sub

    Private Sub tmrMinuteCallBack_Tick(sender As Object, e As EventArgs) Handles tmrMinuteCallBack.Tick
        On Error Resume Next

        ' Turned off before MinuteEvent runs, so the handler fires once per enable even if
        ' MinuteEvent takes long.
        tmrMinuteCallBack.Enabled = False

        MinuteEvent()
    End Sub

    ''' <summary>
    ''' The body is empty, so this form ignores every form event it receives through the interface.
    ''' </summary>
    Public Sub AppFormEvent(eType As FormEventTypes) Implements IAppEventsInterface.AppFormEvent
    End Sub
End Class
End Namespace
