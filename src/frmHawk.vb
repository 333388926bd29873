' Shows one grid row per entry in AppCommon.HLM.Stocks, with its call:put day volume, last time,
' last tick price and strikes, and colors cells by the stock's day state and leaning. Display
' opens the form once per visible session: it restores the saved location and column widths from
' the registry, then MarketChanged sets the subscriptions and the repaint timer interval. Each
' tmrPaint tick goes through PaintStockCode to PaintList, which redraws either every row or only
' rows flagged Updated. On close, the location and column widths are written back under RegPath
' and HawkVisible is cleared, so the next Display initializes everything again.
Option Strict On
Option Explicit On

Imports System.Drawing
Imports System.Windows.Forms

Namespace IB_Data_Feed
Friend Class frmHawk
    Implements IAppEventsInterface

    ''' <summary>
    ''' Full registry path used by GetValue and SetValue; FormClosing strips the HKEY_CURRENT_USER
    ''' prefix from it to create the subkey before writing.
    ''' </summary>
    Const RegPath As String = "HKEY_CURRENT_USER\Software\ZalroRa\IBHawk"

    ''' <summary>
    ''' Clicking lblTime toggles this; when False, rows whose LastLeaning is 1 or less are hidden.
    ''' </summary>
    Private mblnShowAll As Boolean = True
    ''' <summary>
    ''' When this differs from HLM.ListVersion, PaintList forces a full repaint and resizes the grid
    ''' to the new stock count.
    ''' </summary>
    Private LastListVersion As Integer           ' throw away list stuff if version # changes

    ''' <summary>
    ''' Market state seen at the last MarketChanged; PaintList calls MarketChanged whenever this no
    ''' longer matches AppCommon.MarketOpen.
    ''' </summary>
    Private mblnMarket As Boolean               ' remember if market open or not
    ''' <summary>
    ''' Cached so lblOCount is rewritten and repositioned only when the count changes; it starts at
    ''' 0, so a count of 0 is not shown until it changes.
    ''' </summary>
    Private mintOptionDataActive As Integer     ' option data stocks currently active

    ''' <summary>
    ''' Setup runs only when HawkVisible is False, that is, on the first show after a close.
    ''' MoveIntoPlace runs again after a minimized window is restored. Focus is taken only once
    ''' FirstMinute is False. ResetWindow is applied last, so it overrides the restored location.
    ''' </summary>
    Friend Sub Display(Optional ByVal ResetWindow As Boolean = False)
        On Error Resume Next
        Me.Text = "Hawk View"

        If AppCommon.HawkVisible = False Then
            MoveIntoPlace()
            Me.Show()
            If Me.WindowState = FormWindowState.Minimized Then
                Me.WindowState = FormWindowState.Normal
            End If
            MoveIntoPlace()
            InitControls()
            MarketChanged()
        End If

        AppCommon.HawkVisible = True

        If WindowState = FormWindowState.Minimized Then
            Me.WindowState = FormWindowState.Normal
        End If

        Me.BringToFront()
        If AppCommon.FirstMinute = False Then
            AppCommon.SetAppFocus(Handle)
        End If

        SetTopLevel(False)
        SetTopLevel(True)
        Me.Activate()
        PaintList(True)

        If ResetWindow Then ResetFormPosition()

    End Sub

    ''' <summary>
    ''' Columns become unsortable and fixed-width, and the grid gets one placeholder row until
    ''' PaintList sizes it to the stock count.
    ''' </summary>
    Private Sub InitControls()
        On Error Resume Next
        Dim strX As String
        Dim lngX As Integer

        For Each col As DataGridViewColumn In grd.Columns
            col.SortMode = DataGridViewColumnSortMode.NotSortable
            col.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
        Next col
        grd.Rows.Clear()
        grd.RowCount = 1

        For lngX = 0 To grd.Columns.Count - 1
            ' Widths are stored as Col0, Col1 and so on. A non-numeric value is ignored, and a
            ' value below MinColWidth is raised to MinColWidth.
            strX = CType(My.Computer.Registry.GetValue(RegPath, "Col" & lngX.ToString, ""), String)
            If Len(strX) > 0 Then
                Dim intX As Integer
                If Integer.TryParse(strX, intX) Then
                    If intX >= MinColWidth Then
                        grd.Columns(lngX).Width = intX
                    Else
                        grd.Columns(lngX).Width = MinColWidth
                    End If
                End If
            End If
        Next lngX

    End Sub

    ''' <summary>
    ''' When the market is open, the grid is shown, stocks are subscribed only if HawkEagleReady,
    ''' and the list repaints every 2 s; when it is closed, the label replaces the grid, stocks are
    ''' unsubscribed, and the timer slows to 30 s.
    ''' </summary>
    Private Sub MarketChanged()
        On Error Resume Next
        mblnMarket = AppCommon.MarketOpen
        grd.Visible = AppCommon.MarketOpen
        lblMarketClosed.Visible = Not AppCommon.MarketOpen
        If AppCommon.MarketOpen Then
            If AppCommon.HawkEagleReady Then AppCommon.HLM.SubscribeAll()
            tmrPaint.Interval = 2000
        Else
            AppCommon.HLM.UnsubscribeAll()
            tmrPaint.Interval = 30000
        End If
    End Sub

    Private Sub MoveIntoPlace()
        On Error Resume Next
        ' put form in last saved default location
        ' BUT ONLY if had previously saved...

        Dim Key As String = "Location"
        ' With no saved Location, the form keeps its current position.
        Dim strData As String = CType(My.Computer.Registry.GetValue(RegPath, Key, ""), String)
        If Len(strData) > 0 Then
            libStrings.FormDimensionsFromString(Me, strData)
        End If
    End Sub

    ''' <summary>
    ''' Rows are matched to stocks by index in HLM.Stocks.Values, so the row count must equal
    ''' Stocks.Count; it is only reset when AllRows is True.
    ''' </summary>
    Friend Sub PaintList(ByVal AllRows As Boolean)
        On Error Resume Next
        Dim X As Integer

        If Me.LastListVersion <> AppCommon.HLM.ListVersion Then
            ' list has been rebuilt so do them all anyway
            AllRows = True
            Me.LastListVersion = AppCommon.HLM.ListVersion
        End If

        If AllRows Then grd.RowCount = AppCommon.HLM.Stocks.Count
        If mblnMarket <> AppCommon.MarketOpen Then MarketChanged()
        ' While the market is closed, the grid keeps whatever it last showed.
        If AppCommon.MarketOpen = False Then
            ' do not update screen with #'s if NOT open
            Exit Sub
        End If

        Dim Stk As TrackVolume
        Dim lngGreen As Integer = 0

        For X = 0 To AppCommon.HLM.Stocks.Count - 1

            Stk = AppCommon.HLM.Stocks.Values(X)                ' for readability

            If Stk.Updated = True Or AllRows Then
                ' Clearing the flag means partial repaints skip this stock until its source sets
                ' Updated again.
                Stk.Updated = False
                grd.Rows(X).Cells(0).Value = Stk.Code

                ' With HasZeros, only the code, time and visibility are written; price, strike and
                ' color cells keep their previous contents.
                If Stk.HasZeros Then
                    ' values might not be totally up-to-date
                    grd.Rows(X).Cells(1).Value = "Missing volume"
                Else
                    ' For example, DayCalls 1200 and DayPuts 800 display as "1200:800".
                    grd.Rows(X).Cells(1).Value = CType(Stk.DayCalls, String) & ":" & CType(Stk.DayPuts, String)

                    Select Case Stk.DayState
                        Case GemStates.GBuy, GemStates.GSell
                            grd.Rows(X).Cells(1).Style.BackColor = AppCommon.GridBackRed
                            lngGreen += 1
                        Case GemStates.GCover, GemStates.GRShort
                            grd.Rows(X).Cells(1).Style.BackColor = AppCommon.GridBackGreen
                            lngGreen += 1
                        Case Else
                            grd.Rows(X).Cells(1).Style.BackColor = AppCommon.MyBackColor
                    End Select

                    grd.Rows(X).Cells(3).Value = FormatNumber(AppCommon.TM.LastTickPrice(Stk.Code), 2)
                    ' A StrikeAbove of zero or less blanks both strike columns.
                    If Stk.StrikeAbove > 0 Then
                        grd.Rows(X).Cells(4).Value = FormatNumber(Stk.StrikeAbove, 2)
                        grd.Rows(X).Cells(5).Value = FormatNumber(Stk.StrikeBelow, 2)
                    Else
                        grd.Rows(X).Cells(4).Value = ""
                        grd.Rows(X).Cells(5).Value = ""
                    End If

                    ' The time cell (column 2) is colored by LastLeaning, using PaleTurquoise for
                    ' StrongRatio when there is no leaning.
                    Select Case Stk.LastLeaning
                        Case GemStates.GBuy, GemStates.GSell
                            grd.Rows(X).Cells(2).Style.BackColor = AppCommon.GridBackRed
                        Case GemStates.GCover, GemStates.GRShort
                            grd.Rows(X).Cells(2).Style.BackColor = AppCommon.GridBackGreen
                        Case Else
                            If Stk.StrongRatio Then
                                grd.Rows(X).Cells(2).Style.BackColor = Color.PaleTurquoise
                            Else
                                grd.Rows(X).Cells(2).Style.BackColor = AppCommon.MyBackColor
                            End If
                    End Select

                End If

                ' An hour of 0 is treated as having no time. The time turns gray when it is more
                ' than 4 minutes behind MarketNow; for example, 10:00:00 against 10:05:00 gives 5,
                ' so it is grayed.
                If Stk.LastTime.Hour > 0 Then
                    grd.Rows(X).Cells(2).Value = FormatDateTime(Stk.LastTime, DateFormat.LongTime)
                    If DateDiff(DateInterval.Minute, Stk.LastTime, AppCommon.MarketNow) > 4 Then
                        grd.Rows(X).Cells(2).Style.ForeColor = Color.LightGray
                    Else
                        grd.Rows(X).Cells(2).Style.ForeColor = AppCommon.MyForeColor
                    End If
                Else
                    grd.Rows(X).Cells(2).Value = ""
                End If

                ' Rows with a LastLeaning above 1 stay visible whatever mblnShowAll is.
                If Stk.LastLeaning > 1 Then
                    grd.Rows(X).Visible = True
                Else
                    grd.Rows(X).Visible = mblnShowAll
                End If

            End If

        Next X
        grd.Show()
        lblTime.Text = "Last Update " & FormatDateTime(AppCommon.MarketNow, DateFormat.LongTime)

        If AppCommon.OptionDataActive <> mintOptionDataActive Then
            mintOptionDataActive = AppCommon.OptionDataActive
            lblOCount.Text = AppCommon.OptionDataActive.ToString
            ' The label is re-anchored to the right edge after its text changes.
            lblOCount.Left = Me.ClientSize.Width - lblOCount.Width
        End If

    End Sub

    Private Sub PaintStockCode()
        On Error Resume Next
        ' Ticks in the first two seconds of a minute repaint every row; at the 2 s interval, a
        ' tick usually falls in that window once a minute.
        If Now.Second < 2 Then
            PaintList(True)
        Else
            PaintList(False)
        End If
    End Sub


    ''' <summary>
    ''' A fixed spot, used by Display(True) and by the Alt-Z fallback in frm_KeyUp.
    ''' </summary>
    Private Sub ResetFormPosition()
        On Error Resume Next
        Left = 0
        Top = 200
    End Sub

    Private Sub ResizeControls()
        On Error Resume Next
        ' The grid fills the client area except a 20-pixel strip at the bottom for the labels,
        ' with side margins equal to grd.Left.
        grd.Height = Me.ClientSize.Height - 20
        grd.Width = Me.ClientSize.Width - (2 * grd.Left)
        lblTime.Left = 2
        lblTime.Top = grd.Height + 1
        lblOCount.Top = lblTime.Top
        lblOCount.Left = Me.ClientSize.Width - lblOCount.Width
    End Sub


    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        On Error Resume Next

        Select Case m.Msg
            ' WM_MenuChar is answered with TellWinProcIgnore instead of the default handling; all
            ' other messages go to the base form.
            Case WM_MenuChar
                m.Result = AppCommon.TellWinProcIgnore  ' ignore the event
            Case Else
                MyBase.WndProc(m)
        End Select

    End Sub


    Private Sub frm_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        On Error Resume Next
        ' Cleared first so the timer stops repainting and the next Display runs full setup.
        AppCommon.HawkVisible = False

        ' set the registry value
        My.Computer.Registry.CurrentUser.CreateSubKey(RegPath.Substring("HKEY_CURRENT_USER\".Length)).Close()

        Dim strData As String = libStrings.FormDimensionsToString(Me, False, False)
        My.Computer.Registry.SetValue(RegPath, "Location", strData)

        Dim intWidth As Integer
        Dim intX As Integer = 0
        For Each col As DataGridViewColumn In grd.Columns
            intWidth = col.Width
            strData = intWidth.ToString()
            ' Widths below MinColWidth are not written, so the value previously saved for that
            ' column remains.
            If intWidth >= MinColWidth Then My.Computer.Registry.SetValue(RegPath, "Col" & intX.ToString, strData)
            intX += 1
        Next col

    End Sub

    Private Sub frm_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyUp
        ' The shared keystroke handler gets the key first; only if it declines and the last key
        ' was Alt-Z is the position reset.
        e.Handled = AppCommon.ProcessKeystroke(CType(e.KeyCode, Short), e.Shift, e.Control, e.Alt, Me)
        If e.Handled = False AndAlso AppCommon.LastKeyALTZ Then ResetFormPosition()
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ResizeEnd
        ResizeControls()
    End Sub

    Private Sub frm_MinMaxWindow(ByVal sender As Object, ByVal e As EventArgs) Handles Me.SizeChanged
        On Error Resume Next
        ' Skipped while minimized, when the client size would give the controls meaningless sizes.
        If Me.WindowState <> FormWindowState.Minimized Then ResizeControls()
    End Sub

    Private Sub grd_CellMouseDown(ByVal sender As Object, ByVal e As DataGridViewCellMouseEventArgs) Handles grd.CellMouseDown
        On Error Resume Next

        If e.ColumnIndex = 0 Then

            ' A header click (RowIndex -1) is ignored. A right-click sends the code to
            ' SendStockCodeMini; a left-click changes the current code only when it differs.
            If e.RowIndex >= 0 AndAlso e.RowIndex < grd.RowCount Then
                Dim strX As String = CType(grd.Rows(e.RowIndex).Cells(e.ColumnIndex).Value, String)
                Select Case e.Button
                    Case MouseButtons.Right
                        AppCommon.SendStockCodeMini(strX)
                    Case MouseButtons.Left
                        If strX <> AppCommon.CurrentStockCode Then
                            AppCommon.SendStockCodeChange(strX)
                        End If
                End Select
            End If

        End If

    End Sub

    Private Sub lblTime_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lblTime.Click
        On Error Resume Next
        mblnShowAll = Not mblnShowAll           ' toggle
        ' A full repaint is needed because visibility is otherwise only set on updated rows.
        PaintList(True)
    End Sub

    Private Sub tmrPaint_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrPaint.Tick
        On Error Resume Next
        ' Ticks do nothing while the form is closed.
        If AppCommon.HawkVisible Then PaintStockCode()
    End Sub

    Public Sub AppFormEvent(eType As FormEventTypes) Implements IAppEventsInterface.AppFormEvent

    End Sub
End Class
End Namespace
