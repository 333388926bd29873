' Shows a title and message in a top-most popup, either at the screen origin or at the mouse
' pointer, and fades it out on a half-second timer. Both Display methods load Counter from
' CountDown. A ShowLengthSeconds of zero or less keeps the previous CountDown, so the last
' duration is reused.
Namespace IB_Data_Feed
Friend Class frmBigTextbox
    Implements IAppEventsInterface

    Friend CountDown As Integer
    Private Counter As Integer
    Private mousepos As Point

    Friend Declare Auto Function GetCursorPos Lib "User32.dll" (ByRef lpPoint As Point) As Integer

    Friend Sub Display(ByVal Title As String, ByVal Message As String, _
                Optional ByVal ShowLengthSeconds As Integer = 10)

        On Error Resume Next
        ' CountDown is in half-second ticks to match the 500 ms timer: 10 seconds becomes 20
        ' ticks.
        If ShowLengthSeconds > 0 Then CountDown = ShowLengthSeconds * 2
        Me.Opacity = 0.99
        Me.Text = Title
        lblMessage.Text = Message
        Counter = CountDown
        tmrFade.Interval = 500 : tmrFade.Enabled = True
        Me.Left = 0 : Me.Top = 0
        Me.TopMost = True
        Me.Show()
        Me.Activate()
    End Sub

    Friend Sub DisplayAtMouse(Title As String, Message As String, _
                            Optional ByVal ShowLengthSeconds As Integer = 8)

        On Error Resume Next
        If ShowLengthSeconds > 0 Then CountDown = ShowLengthSeconds * 2
        Me.Opacity = 0.99
        Me.Text = Title
        lblMessage.Text = Message
        Counter = CountDown
        tmrFade.Interval = 500 : tmrFade.Enabled = True
        Me.Cursor = New Cursor(Cursor.Current.Handle)
        ' GetCursorPos fills mousepos with screen coordinates, which become the form's top-left
        ' corner.
        GetCursorPos(mousepos)
        Me.Left = mousepos.X : Me.Top = mousepos.Y
        Me.TopMost = True
        Me.Show()
        Me.Activate()
    End Sub

    ''' <summary>
    ''' With 20 ticks, the popup drops TopMost at 6 (after 7 s), fades through 0.9, 0.75, 0.45 and
    ''' 0.2, and closes at 0 after 10 s.
    ''' </summary>
    Private Sub HalfSecond()
        On Error Resume Next
        Counter -= 1
        Select Case Counter
            Case 0
                Me.Hide() : Me.Close()
            Case 1
                Me.Opacity = 0.2
            Case 2
                Me.Opacity = 0.45
            Case 3
                Me.Opacity = 0.75
                Me.TopMost = False
            Case 4
                Me.Opacity = 0.9
                Me.TopMost = False
            Case 5 To 6
                Me.TopMost = False
        End Select
    End Sub

    Private Sub tmrFade_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrFade.Tick
        On Error Resume Next
        HalfSecond()
    End Sub

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Pixels painted in the form's back colour are drawn transparent, leaving only the text
        ' visible.
        Me.TransparencyKey = BackColor
    End Sub

    Protected Overrides Sub WndProc(ByRef m As Message)
        On Error Resume Next
        Select Case m.Msg
            Case WM_MenuChar : m.Result = TellWinProcIgnore
            Case Else : MyBase.WndProc(m)
        End Select
    End Sub

    Private Sub frm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' The timer is stopped so no further ticks run against a closing form.
        tmrFade.Enabled = False
    End Sub

    Public Sub AppFormEvent(eType As FormEventTypes) Implements IAppEventsInterface.AppFormEvent
        Exit Sub
    End Sub
End Class
End Namespace
