' Shows a notice at the mouse cursor that stays on top, then fades out and closes itself. Display
' sets the title and message and turns the length into half-second ticks held in Counter, then
' starts tmrFade. Each tick calls HalfSecond, which counts Counter down and lowers the opacity
' over the last four ticks before closing. Escape closes the notice early, and closing stops the
' timer.
Option Strict On
Option Explicit On
Namespace IB_Data_Feed
Public Class frmMBox
    Implements IAppEventsInterface

#Region "Set Mouse focus Pos"

    Declare Auto Function GetCursorPos Lib "User32.dll" Alias "GetCursorPos" (ByRef lpPoint As Point) As Int32
#End Region

    ' This form/class allows one to Open a notice that is always on top and fades out

    Friend CountDown As Integer

    Private Counter As Integer
    Private mousepos As New Point

    Friend Overloads Sub Display(Title As String, Message As String, Optional ShowLengthSeconds As Integer = 4)
        On Error Resume Next

        ' The length is counted in half-seconds, so the default 4 seconds gives 8 ticks; a zero or
        ' negative length keeps the earlier CountDown.
        If ShowLengthSeconds > 0 Then CountDown = 2 * ShowLengthSeconds

        Me.Opacity = 0.99
        Me.Text = Title
        lblMessage.Text = Message
        Counter = CountDown

        tmrFade.Interval = 500
        tmrFade.Enabled = True

        lblMessage.BackColor = Color.AntiqueWhite
        lblMessage.BorderStyle = BorderStyle.FixedSingle

        Cursor = New Cursor(Cursor.Current.Handle)
        ' The form's top-left corner is placed at the cursor's screen position.
        GetCursorPos(mousepos)
        Left = CInt(mousepos.X)
        Top = CInt(mousepos.Y)
        TopMost = True
        Show()
        Activate()
    End Sub

    Private Sub HalfSecond()

        On Error Resume Next
        Counter -= 1
        ' With 8 ticks the form stays at 0.99 for ticks 7 to 5, then fades through 0.95, 0.75,
        ' 0.45 and 0.2, and closes at 0, four seconds in.
        Select Case Counter
            Case 0
                Me.Hide()
                Me.Close()
            Case 1
                Me.Opacity = 0.2
            Case 2
                Me.Opacity = 0.45
            Case 3
                Me.Opacity = 0.75
                Me.TopMost = False
            Case 4
                Me.Opacity = 0.95
                Me.TopMost = False
        End Select
    End Sub

    Private Sub tmrFade_Tick(sender As Object, e As EventArgs) Handles tmrFade.Tick
        On Error Resume Next
        HalfSecond()
    End Sub
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The form background becomes see-through; the label keeps its own AntiqueWhite colour set
        ' in Display.
        Me.TransparencyKey = BackColor
    End Sub

    Protected Overrides Sub WndProc(ByRef m As Message)
        On Error Resume Next

        Select Case m.Msg
            ' WM_MenuChar gets AppCommon.TellWinProcIgnore as its result, and the default handling
            ' is skipped.
            Case WM_MenuChar
                m.Result = AppCommon.TellWinProcIgnore
            Case Else
                MyBase.WndProc(m)
        End Select
    End Sub

    Private Sub frmMBox_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        tmrFade.Enabled = False
    End Sub

    Private Sub frm_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        On Error Resume Next

        Select Case e.KeyChar
            Case ChrW(Keys.Escape) : e.Handled = True : Me.Close()
        End Select
    End Sub

    Private Sub frm_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        On Error Resume Next

        e.Handled = AppCommon.ProcessKeystroke(CShort(e.KeyCode), e.Shift, e.Control, e.Alt, Me)
    End Sub

    Public Sub AppFormEvent(eType As FormEventTypes) Implements IAppEventsInterface.AppFormEvent

    End Sub
End Class
End Namespace
