' Shows a 50-row grid of stock codes or prices in three columns, written and cleared by slot
' number from elsewhere in the program. Each Set call paints its cell with the grey and text
' colours the one-second timer last chose, so the shade tells when a cell was updated. Display
' resets a minute counter, and the form disposes itself once that counter passes ten. Clicking a
' cell sends its text back as a stock code change, and the form height drives the grid height.
Option Strict Off
Option Explicit On
Namespace IB_Data_Feed
Public Class frmShowData
    Inherits System.Windows.Forms.Form
    Implements IAppEventsInterface

    ''' <summary>
    ''' Counts minute-timer ticks since the last Display call; the form disposes itself on the
    ''' eleventh tick.
    ''' </summary>
    Private mintMinutes As Integer
    ''' <summary>
    ''' Grey shade set once per second by tmrSecond_Tick and copied into every cell the Set methods
    ''' write.
    ''' </summary>
    Private CurrentBackColor As System.Drawing.Color
    ''' <summary>
    ''' Grey level behind CurrentBackColor, starting at 100 so the first tick gives 101.
    ''' </summary>
    Private ColorIndex As Integer = 100
    Private CurrentForeColor As System.Drawing.Color

    ''' <summary>
    ''' Slot is one-based, so slot 1 is grid row 0; a slot outside 1 to 50 raises an error that On
    ''' Error Resume Next skips.
    ''' </summary>
    Friend Sub ClearHist(Slot As Integer)
        On Error Resume Next
        grd.Rows(Slot - 1).Cells(0).Style.BackColor = MyBackColor
        grd.Rows(Slot - 1).Cells(0).Value = ""
    End Sub
    Friend Sub ClearRTB(Slot As Integer)
        On Error Resume Next
        grd.Rows(Slot - 1).Cells(1).Style.BackColor = MyBackColor
        grd.Rows(Slot - 1).Cells(1).Value = ""
    End Sub
    Friend Sub ClearTick(Slot As Integer)
        On Error Resume Next
        grd.Rows(Slot - 1).Cells(2).Style.BackColor = MyBackColor
        grd.Rows(Slot - 1).Cells(2).Value = ""
    End Sub
    Friend Sub Display()
        On Error Resume Next
        ' Restarting the count here means the self-dispose in tmrMinute_Tick comes eleven minutes
        ' after the latest Display, not the first.
        mintMinutes = 0
        tmrMinute.Interval = 60000
        tmrMinute.Enabled = True
        Me.txtAddress.Text = HostIPAddress
        Me.txtSocket.Text = HostSocket.ToString
        InitGrid()
        Me.Show()
        Me.Left = 0
        ShowDataVisible = True
        ' A minimized form is restored to Normal, while a maximized one keeps its state.
        If WindowState <> FormWindowState.Maximized Then
            WindowState = FormWindowState.Normal
        End If
        tmrSecond.Start()
    End Sub
    ''' <summary>
    ''' Column 0 holds the history code, column 1 the RTB value and column 2 the tick value, each
    ''' written with the current cycle colours.
    ''' </summary>
    Friend Sub SetHist(Code As String, Slot As Integer)
        On Error Resume Next
        grd.Rows(Slot - 1).Cells(0).Style.BackColor = CurrentBackColor
        grd.Rows(Slot - 1).Cells(0).Style.ForeColor = CurrentForeColor
        grd.Rows(Slot - 1).Cells(0).Value = Code
    End Sub
    Friend Sub SetRTB(Code As String, Slot As Integer, LastPrice As Single)
        On Error Resume Next
        grd.Rows(Slot - 1).Cells(1).Style.BackColor = CurrentBackColor
        grd.Rows(Slot - 1).Cells(1).Style.ForeColor = CurrentForeColor
        ' A price above 0.01 replaces the code: 12.5 shows as "12.50", while 0 or exactly 0.01
        ' shows Code instead.
        If LastPrice > 0.01 Then
            grd.Rows(Slot - 1).Cells(1).Value = FormatNumber(LastPrice, 2)
        Else
            grd.Rows(Slot - 1).Cells(1).Value = Code
        End If
    End Sub
    Friend Sub SetTick(Code As String, Slot As Integer, LastPrice As Single)
        On Error Resume Next
        grd.Rows(Slot - 1).Cells(2).Style.BackColor = CurrentBackColor
        grd.Rows(Slot - 1).Cells(2).Style.ForeColor = CurrentForeColor
        If LastPrice > 0.01 Then
            grd.Rows(Slot - 1).Cells(2).Value = FormatNumber(LastPrice, 2)
        Else
            grd.Rows(Slot - 1).Cells(2).Value = Code
        End If
    End Sub
    ''' <summary>
    ''' Runs in New and again in each Display call, so the grid is held at 50 rows every time the
    ''' form is shown.
    ''' </summary>
    Private Sub InitGrid()
        On Error Resume Next
        Dim dgvType As Type
        Dim pi As System.Reflection.PropertyInfo
        Me.grd.RowCount = 50
        Dim c As System.Windows.Forms.DataGridViewColumn
        For Each c In Me.grd.Columns

            ' Sorting is turned off so that row order always matches slot numbers.
            c.SortMode = DataGridViewColumnSortMode.NotSortable
            c.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
        Next

        ' DoubleBuffered is a protected member of the grid, so it is set through reflection.
        dgvType = Me.grd.GetType
        pi = dgvType.GetProperty("DoubleBuffered", _
          System.Reflection.BindingFlags.Instance Or _
          System.Reflection.BindingFlags.NonPublic)
        pi.SetValue(Me.grd, True, Nothing)

    End Sub
    Private Sub ResetFormPosition()
        On Error Resume Next
        Me.Left = 0
        Me.Top = 0
    End Sub
    Public Sub New()
        MyBase.New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        InitGrid()
    End Sub
    Private Sub frm_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Dim tt As New System.Windows.Forms.ToolTip
        tt.AutoPopDelay = 5000
        tt.InitialDelay = 1000
        tt.ReshowDelay = 500
        tt.ShowAlways = True

        tt.SetToolTip(Me.lblIPTips, "Location of the computer running TWS from IB")
        tt.SetToolTip(Me.grd, "Activity (by color) of the feed.")
        tt.SetToolTip(Me.picIB, "Show the data feed tool bar")

    End Sub
    Private Sub frmShowData_FormClosing(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        tmrSecond.Stop()
    End Sub
    Private Sub frm_ResizeEnd(sender As System.Object, e As System.EventArgs) Handles MyBase.ResizeEnd

        On Error Resume Next

        ' The grid fills the client area and leaves a 10-pixel bottom margin: a client height of
        ' 400 with grid top 40 gives a grid height of 350. The guard stops a zero or negative
        ' height.
        If Me.ClientSize.Height > Me.grd.Top + 10 Then

            Me.grd.Height = Me.ClientSize.Height - (Me.grd.Top + 10)

        End If

    End Sub
    Private Sub frm_MinMaxWindow(sender As System.Object, e As System.EventArgs) Handles MyBase.SizeChanged
        On Error Resume Next
        ' Skipped while minimized, since the client size then has no usable height.
        If Me.WindowState = System.Windows.Forms.FormWindowState.Minimized Then Exit Sub
        If Me.ClientSize.Height > Me.grd.Top + 10 Then
            Me.grd.Height = Me.ClientSize.Height - (Me.grd.Top + 10)
        End If
    End Sub
    Private Sub frm_VisibleChanged(sender As System.Object, e As System.EventArgs) Handles MyBase.VisibleChanged
        ' Keeps the shared visibility flag in step with hide and show as well as with Display.
        ShowDataVisible = Me.Visible
    End Sub
    Private Sub frm_KeyUp(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        On Error Resume Next
        ' Global keystrokes go to ProcessKeystroke first; ALT-Z is checked only when that call did
        ' not handle the key.
        e.Handled = ProcessKeystroke(e.KeyCode, e.Shift, e.Control, e.Alt, Me)
        If e.Handled = False Then 'Handle default keystrokes here (not global func keystrokes)
            If LastKeyALTZ Then 'reset form position on event of ALT-Z
                ResetFormPosition()
            End If
        End If
    End Sub
    ''' <summary>
    ''' WM_MENUCHAR is answered with TellWinProcIgnore and never reaches the base handler.
    ''' Every other message goes through unchanged.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        On Error Resume Next
        'Let windows preprocess
        Select Case m.Msg
            Case WM_MenuChar
                m.Result = TellWinProcIgnore
            Case Else
                MyBase.WndProc(m)
        End Select
    End Sub
    Private Sub picIB_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles picIB.MouseDown
        On Error Resume Next
        If e.Button = Windows.Forms.MouseButtons.Right Then
            frmMain.Display()
            frmMain.Activate()
        End If
    End Sub
    ''' <summary>
    ''' Only Display enables this timer, so the count starts from there.
    ''' </summary>
    Private Sub tmrMinute_Tick(sender As System.Object, e As System.EventArgs) Handles tmrMinute.Tick
        On Error Resume Next
        mintMinutes += 1
        If mintMinutes > 10 Then
            Me.Dispose()
        End If
    End Sub
    Private Sub grd_CellMouseDown(sender As Object, e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles grd.CellMouseDown
        On Error Resume Next
        ' if the user clicks on a stock and the symbol string is long enough, 
        ' generate a new entry in the feed grid.
        If e.RowIndex >= Me.grd.RowCount Then
            Exit Sub
        End If
        Dim strStockCode As String
        strStockCode = Me.grd.Rows(e.RowIndex).Cells(e.ColumnIndex).Value
        ' Empty cells produce a zero length and are ignored.
        If Len(strStockCode) <= 0 Then
            Exit Sub
        End If
        ' A right click always sends the code, but a left click sends it only when it differs from
        ' CurrentStockCode.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            SendStockCodeMini(strStockCode)
        ElseIf e.Button = Windows.Forms.MouseButtons.Left Then
            If strStockCode <> CurrentStockCode Then
                SendStockCodeChange(strStockCode)
            End If
        End If
    End Sub
    Public Sub AppFormEvent(eType As FormEventTypes) Implements IAppEventsInterface.AppFormEvent

    End Sub

    Private Sub tmrSecond_Tick(sender As System.Object, e As System.EventArgs) Handles tmrSecond.Tick

        ' The grey level climbs by one each second until it reaches 255. The step after that wraps
        ' to 0 and is raised to 90, so the shade cycles through 90 to 255.
        ColorIndex = (ColorIndex + 1) Mod 256
        If ColorIndex < 90 Then ColorIndex = 90

        CurrentBackColor = Color.FromArgb(ColorIndex, ColorIndex, ColorIndex)

        ' MarketSeconds is read as a packed 32-bit ARGB value; its alpha byte (0) is made opaque,
        ' as Windows' grid text ignores it while Mono would draw nothing.
        CurrentForeColor = Color.FromArgb(255, Color.FromArgb(MarketSeconds))

    End Sub
End Class
End Namespace
