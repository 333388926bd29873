' A form that shows the open positions in a grid and lets the user act on each row. A paint timer
' calls PaintList, which rebuilds every row from IBPM.dataList; it skips the rebuild when nothing
' has changed. Clicks on a row go to OSM or IBOM for tracking, closing, dumping or cancelling.
' Pending-order cells can also be refreshed alone through a one-shot timer. The window position,
' column widths and the top-most choice are read from the registry on first display and written
' back on closing.
Namespace IB_Data_Feed
Friend Class frmPositions
    Implements IAppEventsInterface

    Private Const RegPath As String = "HKEY_CURRENT_USER\Software\ZalroRa\IBPositions"
    ''' <summary>
    ''' Column indices into grd, in grid order. The same numbers form the "Col&lt;n&gt;" registry
    ''' keys that store column widths, so moving a column changes which saved width it receives.
    ''' </summary>
    Private Const clmAccount = 0
    Private Const clmStock = 1
    Private Const clmStrike = 2
    Private Const clmOptCode = 3
    Private Const clmHeld = 4
    Private Const clmIcon = 5
    Private Const clmCost = 6
    Private Const clmTotal = 7
    Private Const clmTrack = 8
    Private Const clmGainPercent = 9
    Private Const clmPending = 10
    Private Const clmCancel = 11
    Private Const clmClose = 12
    Private Const clmCloseAll = 13
    Private Const clmDump = 14
    Private Const clmDumpAll = 15
    ''' <summary>
    ''' A hidden column that holds each row's contract id as text. PaintPendCancel and the Cancel
    ''' click read it back later without going to the position list.
    ''' </summary>
    Private Const clmConID = 16

    ''' <summary>
    ''' ProcessingDone increments this. PaintList copies it into LastUpdateCounter, so a difference
    ''' between the two means new data is waiting to be painted.
    ''' </summary>
    Private UpdateCounter As Integer = 0
    Private LastUpdateCounter As Integer = 0
    ''' <summary>
    ''' Set by PaintList when any row is being tracked, and by row clicks that start tracking or
    ''' closing. While it is True, the next non-forced PaintList never skips.
    ''' </summary>
    Private mblnTrackOn As Boolean
    ''' <summary>
    ''' The three countdown controls in the bottom strip. InitControls fills this array, so AddTimer
    ''' depends on InitControls having run first.
    ''' </summary>
    Private ReadOnly TTimer(2) As CountDownTimer

    ''' <summary>
    ''' Shows the code on the first hidden countdown timer, passing 120. If all three timers are
    ''' visible, the message is dropped.
    ''' </summary>
    Friend Sub AddTimer(ByVal strCode As String)
        'add a message to the advisor timer
        For cnt As Integer = 0 To 2
            If Not TTimer(cnt).Visible Then
                TTimer(cnt).Display(strCode, 120)
                Exit For
            End If
        Next cnt
    End Sub

    Friend Sub AdvisorChanged()
        ' -- show the Account column only for advisor accounts
        grd.Columns(0).Visible = OMS.AdvisorAccount
        grd.Columns(clmCloseAll).Visible = OMS.AdvisorAccount
        grd.Columns(clmDumpAll).Visible = OMS.AdvisorAccount
    End Sub

    ''' <summary>
    ''' With DelayStart, only arms tmrDelay for 1.5 s, whose tick calls Display again without a
    ''' delay. On the first show, the form restores its saved location, top-most state and column
    ''' widths. Every call then brings the form to the front and forces a full repaint.
    ''' </summary>
    Friend Sub Display(Optional ByVal ResetWindow As Boolean = False, _
                       Optional ByVal DelayStart As Boolean = False)
        On Error Resume Next
        ' Without account access the form is never shown, and the paint interval is left
        ' untouched.
        If AccessAccount = False Then Exit Sub
        tmrPaint.Interval = 750

        If DelayStart Then
            tmrDelay.Interval = 1500
            tmrDelay.Enabled = True
            Exit Sub
        End If

        If PositionsVisible = False Then
            ' Placement runs again after Show and after restoring from minimized, because showing
            ' or restoring can move the form away from the saved bounds.
            MoveIntoPlace()
            Show()
            If Me.WindowState = FormWindowState.Minimized Then Me.WindowState = FormWindowState.Normal
            MoveIntoPlace()
            InitControls()

            ' -- turn on top-most if it was used before
            Dim strItem As String = "OnTop"
            Dim vntValue As String = My.Computer.Registry.GetValue(RegPath, strItem, "")
            ' Any non-empty stored value means top-most. False is passed for storing, so reading
            ' the setting never rewrites it.
            If Len(vntValue) > 0 Then
                MakeTopMost(True, False)
            Else
                MakeTopMost(False, False)
            End If

            ' Flags that a position refresh is wanted on the first show. PaintList sets the same
            ' flag after each forced paint.
            PositionsNeedUpdate = True
            ResizeControls()

        End If

        AdvisorChanged()
        picSettingsBuySell.Visible = AccessAccount

        PositionsVisible = True

        If WindowState = FormWindowState.Minimized Then WindowState = FormWindowState.Normal
        Me.BringToFront()
        If FirstMinute = False Then SetAppFocus(Handle)

        ' -- flick the TopLevel property to bring window to foreground
        SetTopLevel(False)
        SetTopLevel(True)
        Activate()

        PaintList(True)
        If ResetWindow = True Then ResetFormPosition()

    End Sub
    ''' <summary>
    ''' Applies the current light or dark palette to the form, the timer labels and the grid. It is
    ''' called from InitControls and again when a dark-mode event arrives. The labels copy the
    ''' form's ForeColor, so the form colours must be set first.
    ''' </summary>
    Private Sub FixDarkMode()
        On Error Resume Next
        With Me
            .ForeColor = MyForeColor
            .BackColor = MyBackColor
        End With
        lblTime.ForeColor = ForeColor
        TradeTimer1.lblCode.ForeColor = ForeColor
        TradeTimer1.lblTime.ForeColor = ForeColor

        TradeTimer2.lblCode.ForeColor = ForeColor
        TradeTimer2.lblTime.ForeColor = ForeColor

        TradeTimer3.lblCode.ForeColor = ForeColor
        TradeTimer3.lblTime.ForeColor = ForeColor

        With grd
            .ForeColor = ForeColor
            .DefaultCellStyle.SelectionBackColor = BackColor
            .DefaultCellStyle.SelectionForeColor = ForeColor
            .RowHeadersDefaultCellStyle.SelectionBackColor = Color.Empty

            ' Dark mode turns off header visual styles so the black header background actually
            ' shows. Light mode turns them back on.
            If DarkMode Then
                .RowsDefaultCellStyle.BackColor = Color.Black
                .AlternatingRowsDefaultCellStyle.BackColor = Color.FromArgb(20, 20, 20)
                .EnableHeadersVisualStyles = False
                .ColumnHeadersDefaultCellStyle.ForeColor = Color.White
                .ColumnHeadersDefaultCellStyle.BackColor = Color.Black
                .ColumnHeadersDefaultCellStyle.Font = New Font(grd.Font, FontStyle.Bold)

            Else
                .RowsDefaultCellStyle.BackColor = Color.LightGray
                .AlternatingRowsDefaultCellStyle.BackColor = SystemColors.Control
                .EnableHeadersVisualStyles = True
                .ColumnHeadersDefaultCellStyle.ForeColor = ForeColor
                .ColumnHeadersDefaultCellStyle.BackColor = BackColor
                .ColumnHeadersDefaultCellStyle.Font = New Font(grd.Font, FontStyle.Bold)
            End If

            .BackgroundColor = BackColor
        End With

    End Sub
    ''' <summary>
    ''' Prepares the grid and bottom strip before the first paint. It fixes the columns, empties the
    ''' rows, applies the palette and restores saved column widths. It also hides and registers the
    ''' three countdown timers.
    ''' </summary>
    Private Sub InitControls()
        'size the form
        On Error Resume Next
        Dim strData As String
        Dim intWidth As Integer

        For Each itm As DataGridViewColumn In grd.Columns
            ' Columns are fixed, with no sorting and no auto-size, so user widths persist and row
            ' order stays as in the position list.
            itm.SortMode = DataGridViewColumnSortMode.NotSortable
            itm.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
        Next itm

        grd.Rows.Clear()
        grd.RowCount = 0

        FixDarkMode()

        picTopMostOff.Left = 0
        picTopMostOn.Left = 0
        cmdExitAllBid.Left = picTopMostOff.Left + picTopMostOff.Width + 4

        lblTime.Left = cmdExitAllBid.Left

        grd.Columns(clmConID).Visible = False

        ' -- set column widths
        For clmnt As Integer = 0 To grd.Columns.Count
            ' A missing or non-numeric value leaves the designer width. A stored width below
            ' MinColWidth is raised to MinColWidth; for example, 5 becomes MinColWidth.
            strData = My.Computer.Registry.GetValue(RegPath, "Col" & _
                clmnt.ToString, "")
            If strData IsNot Nothing Then
                If Integer.TryParse(strData, intWidth) Then
                    If intWidth >= MinColWidth Then
                        grd.Columns(clmnt).Width = intWidth
                    Else
                        grd.Columns(clmnt).Width = MinColWidth
                    End If
                End If
            End If
        Next clmnt

        ' The action columns are shown here. AdvisorChanged, called later from Display, hides
        ' Account, CloseAll and DumpAll again for non-advisor accounts.
        grd.Columns(clmPending).Visible = True
        grd.Columns(clmCancel).Visible = True
        grd.Columns(clmClose).Visible = True
        grd.Columns(clmCloseAll).Visible = True
        grd.Columns(clmDump).Visible = True
        grd.Columns(clmDumpAll).Visible = True

        'initialise the timers
        TTimer(0) = TradeTimer1
        TTimer(1) = TradeTimer2
        TTimer(2) = TradeTimer3
        TTimer(0).Visible = False
        TTimer(1).Visible = False
        TTimer(2).Visible = False
    End Sub
    ''' <summary>
    ''' Shows whichever pin picture matches the state and sets TopMost. Only user clicks pass
    ''' vblnStore, which writes "1" for on and an empty string for off, the value Display tests.
    ''' </summary>
    Private Sub MakeTopMost(ByVal vState As Boolean, ByVal vblnStore As Boolean)
        On Error Resume Next
        picTopMostOff.Visible = Not vState
        picTopMostOn.Visible = vState
        TopMost = vState

        If vblnStore Then
            Dim strOnTop As String = ""
            If vState Then strOnTop = "1"
            My.Computer.Registry.SetValue(RegPath, "OnTop", strOnTop)
        End If

    End Sub
    ''' <summary>
    ''' Applies the saved bounds string, if one exists. With no saved value, the form keeps its
    ''' designer position.
    ''' </summary>
    Private Sub MoveIntoPlace()
        On Error Resume Next
        Dim strKeyName As String = "Location"
        Dim vstrData As String

        vstrData = My.Computer.Registry.GetValue(RegPath, strKeyName, "")

        If Len(vstrData) > 0 Then
            FormDimensionsFromString(Me, vstrData)
        End If

    End Sub
    ''' <summary>
    ''' Rebuilds all grid rows from IBPM.dataList, one row per position in list order. Cost, total,
    ''' tracking gain and close, dump and pending cells are filled from OSM and IBOM. A non-forced
    ''' call returns early unless there is new data, tracking is on, or a fill happened within the
    ''' last 5 market seconds.
    ''' </summary>
    Friend Sub PaintList(Optional ByVal ForcePaint As Boolean = False)
        'paint all the current positions
        On Error Resume Next
        Dim strText As String
        Dim sngPrice As Single
        Dim sngdif As Single
        Dim dcmOrders As Decimal
        Dim OSP As OptionPrice
        Dim intConID As Integer
        Dim currentRow As Integer = 0

        If ForcePaint = False Then
            If UpdateCounter = LastUpdateCounter Then
                If mblnTrackOn = False Then
                    ' -- must handle contract change events!!!
                    If MarketSeconds - LastPositionFilled > 5 Then
                        Exit Sub
                    End If
                End If
            End If
        End If

        ' The paint timer is off during the rebuild and is re-enabled at the end, so ticks cannot
        ' queue up behind a long paint.
        tmrPaint.Enabled = False

        LastUpdateCounter = UpdateCounter

        grd.Rows.Clear()
        grd.RowCount = 0

        grd.RowCount = IBPM.dataList.Count
        ' Cleared here and set again only if some row is tracked, so tracking that has ended stops
        ' forcing repaints.
        mblnTrackOn = False

        For Each op In IBPM.dataList

            'paint the positionStock
            grd.Rows(currentRow).Cells(clmStock).Value = _
                op.contract.Symbol

            ' Strikes of 0.01 or less (non-option rows) leave the Strike cell blank.
            If op.contract.Strike > 0.01F Then
                grd.Rows(currentRow).Cells(clmStrike).Value = _
                    FormatNumber(op.contract.Strike, 2)
            Else
                grd.Rows(currentRow).Cells(clmStrike).Value = ""
            End If

            intConID = op.ConID
            grd.Rows(currentRow).Cells(clmConID).Value = intConID.ToString

            grd.Rows(currentRow).Cells(clmOptCode).Value = op.contract.LocalSymbol
            grd.Rows(currentRow).Cells(clmHeld).Value = op.pos
            grd.Rows(currentRow).Cells(clmAccount).Value = op.account

            ' Option rows get a call/put label and a Total of avgCost × pos, or blank cost cells
            ' when avgCost is 0.01 or less. Other rows show only avgCost to 4 decimals. Any Right
            ' other than "C" is labelled PUT.
            If op.contract.SecType = "OPT" Then
                If op.avgCost > 0.01F Then
                    grd.Rows(currentRow).Cells(clmCost).Value = _
                        FormatNumber(op.avgCost, 3)
                    grd.Rows(currentRow).Cells(clmTotal).Value = _
                        FormatNumber(op.avgCost * op.pos, 2)
                Else
                    grd.Rows(currentRow).Cells(clmCost).Value = ""
                    grd.Rows(currentRow).Cells(clmTotal).Value = ""
                End If

                Select Case op.contract.Right
                    Case "C"
                        grd.Rows(currentRow).Cells(clmIcon).Value = "CALL"
                        grd.Rows(currentRow).Cells(clmIcon).Style.ForeColor = GridTextGreen
                    Case Else
                        grd.Rows(currentRow).Cells(clmIcon).Value = "PUT"
                        grd.Rows(currentRow).Cells(clmIcon).Style.ForeColor = GridTextRed
                End Select
            Else
                grd.Rows(currentRow).Cells(clmCost).Value = _
                    FormatNumber(op.avgCost, 4)
            End If

            If MarketOpen Then
                'see if this option is being tracked
                If OSM.Tracking(intConID) Then
                    mblnTrackOn = True
                    OSP = OSM.Items(intConID)
                    ' The midpoint is scaled by 100 to match avgCost. For example, mid 1.25 gives
                    ' 125; with avgCost 100 and pos 2, the gain is (125-100)×2 = 50 and the
                    ' percent is 125×100/100-100 = 25.0 %.
                    sngPrice = OSP.MidPoint * 100.0F '2009-04-28 Rev2.6a 2
                    sngdif = (sngPrice - op.avgCost) * op.pos
                    grd.Rows(currentRow).Cells(clmTrack).Value = _
                        FormatNumber(sngdif, 2)
                    grd.Rows(currentRow).Cells(clmGainPercent).Value = _
                        FormatNumber(sngPrice * 100.0F / op.avgCost - 100, 1) & " %"

                    If sngdif > 0.0F Then
                        grd.Rows(currentRow).Cells(clmTrack).Style.BackColor = GridBackGreen
                        grd.Rows(currentRow).Cells(clmGainPercent).Style.BackColor = GridBackGreen
                    Else
                        grd.Rows(currentRow).Cells(clmTrack).Style.BackColor = GridBackRed
                        grd.Rows(currentRow).Cells(clmGainPercent).Style.BackColor = GridBackRed
                    End If

                    ' Records which data tick has been painted for this tracked contract.
                    OSP.LastPainted = OSP.LastDataTick
                Else
                    grd.Rows(currentRow).Cells(clmTrack).Value = "Track"
                    grd.Rows(currentRow).Cells(clmGainPercent).Value = ""
                End If

                ' -- the Close portion
                If op.pos > 0 Then
                    grd.Rows(currentRow).Cells(clmClose).Value = "Close"
                    grd.Rows(currentRow).Cells(clmCloseAll).Value = "All"

                    grd.Rows(currentRow).Cells(clmDump).Value = "Dump"
                    grd.Rows(currentRow).Cells(clmDumpAll).Value = "ALL"

                    Select Case op.contract.Right
                        Case "C"
                            grd.Rows(currentRow).Cells(clmClose).Style.ForeColor = GridTextGreen
                            grd.Rows(currentRow).Cells(clmCloseAll).Style.ForeColor = GridTextGreen

                            grd.Rows(currentRow).Cells(clmDump).Style.ForeColor = GridTextGreen
                            grd.Rows(currentRow).Cells(clmDumpAll).Style.ForeColor = GridTextGreen

                        Case "P"
                            grd.Rows(currentRow).Cells(clmClose).Style.ForeColor = GridTextRed
                            grd.Rows(currentRow).Cells(clmCloseAll).Style.ForeColor = GridTextRed

                            grd.Rows(currentRow).Cells(clmDump).Style.ForeColor = GridTextRed
                            grd.Rows(currentRow).Cells(clmDumpAll).Style.ForeColor = GridTextRed

                    End Select

                    'with the new security, orders MUST include a contract name....
                    dcmOrders = IBOM.PendingContracts(intConID, op.account)
                    If dcmOrders <> 0 Then
                        grd.Rows(currentRow).Cells(clmPending).Value = _
                            dcmOrders.ToString
                        grd.Rows(currentRow).Cells(clmCancel).Value = "Cancel"
                    Else
                        grd.Rows(currentRow).Cells(clmPending).Value = ""
                        grd.Rows(currentRow).Cells(clmCancel).Value = ""
                    End If
                Else
                    grd.Rows(currentRow).Cells(clmClose).Value = "TWS"
                    grd.Rows(currentRow).Cells(clmCloseAll).Value = ""

                    grd.Rows(currentRow).Cells(clmDump).Value = "TWS"
                    grd.Rows(currentRow).Cells(clmDumpAll).Value = ""

                End If

                ' Subscriptions are refreshed on a forced paint, or when the current clock second
                ' mod 5 is 1 (seconds 1, 6, 11 …). The call sits inside the row loop.
                If ForcePaint Or Second(Now) Mod 5 = 1 Then _
                    IBPM.UpdateSubscriptions()

            Else '2008-11-29 Rev2.4b 
                ' Outside market hours, only the static columns are filled; tracking and action
                ' cells get "n/a" or stay empty.
                grd.Rows(currentRow).Cells(clmTrack).Value = "n/a"
                grd.Rows(currentRow).Cells(clmGainPercent).Value = ""
            End If

            currentRow += 1
        Next
        grd.Show()
        strText = "Last Update " & _
            FormatDateTime(Now, DateFormat.LongTime)
        lblTime.Text = strText

        ' A forced paint also flags that positions need updating.
        If ForcePaint Then PositionsNeedUpdate = True
        ' -- need this to stop multiple outstanding update attempts
        tmrPaint.Enabled = True

    End Sub
    ''' <summary>
    ''' Refreshes only the Pending and Cancel cells of the existing rows. It reads each row's hidden
    ''' contract id and account, so no full repaint is needed after order changes.
    ''' </summary>
    Private Sub PaintPendCancel()
        On Error Resume Next
        Dim intConID As Integer
        Dim dcmOrders As Decimal
        Dim strAccount As String '2008-11-30 Rev 2.4b

        For cnt As Integer = 0 To grd.RowCount - 1
            intConID = CInt(grd.Rows(cnt).Cells(clmConID).Value)
            strAccount = CStr(grd.Rows(cnt).Cells(clmAccount).Value)
            dcmOrders = _
                IBOM.PendingContracts(intConID, strAccount)
            If dcmOrders <> 0 Then
                grd.Rows(cnt).Cells(clmPending).Value = dcmOrders.ToString
                grd.Rows(cnt).Cells(clmCancel).Value = "Cancel"
            Else
                grd.Rows(cnt).Cells(clmPending).Value = ""
                grd.Rows(cnt).Cells(clmCancel).Value = ""
            End If
        Next cnt
    End Sub
    ''' <summary>
    ''' Bumping the counter makes the next paint tick see new data and do a full repaint.
    ''' </summary>
    Friend Sub ProcessingDone()
        On Error Resume Next
        UpdateCounter += 1
        tmrPaint.Enabled = True
    End Sub
    Private Sub ResetFormPosition()
        On Error Resume Next
        Me.Left = 0
        Me.Top = 0
    End Sub
    ''' <summary>
    ''' Lays out a 32-pixel bottom strip under the grid, which fills the rest. The exit button and
    ''' pin pictures sit at the left and the settings picture at the right edge. The three timers
    ''' run in a row after the exit button with 8-pixel gaps.
    ''' </summary>
    Private Sub ResizeControls()
        On Error Resume Next
        grd.Height = ClientSize.Height - 32
        grd.Width = ClientSize.Width - 2 * grd.Left

        cmdExitAllBid.Top = ClientSize.Height - 32
        lblTime.Top = cmdExitAllBid.Top + cmdExitAllBid.Height - 1

        picTopMostOff.Top = cmdExitAllBid.Top + 1
        picTopMostOn.Top = cmdExitAllBid.Top + 1

        picSettingsBuySell.Left = ClientSize.Width - picSettingsBuySell.Width
        picSettingsBuySell.Top = cmdExitAllBid.Top + 1

        TradeTimer1.Top = ClientSize.Height - 32
        TradeTimer1.Left = cmdExitAllBid.Left + cmdExitAllBid.Width + 8

        TradeTimer2.Top = TradeTimer1.Top
        TradeTimer2.Left = TradeTimer1.Left + TradeTimer1.Width + 8

        TradeTimer3.Top = TradeTimer1.Top
        TradeTimer3.Left = TradeTimer2.Left + TradeTimer2.Width + 8

    End Sub
    ''' <summary>
    ''' Defers the Pending and Cancel refresh to the tmrUpdatePend tick. Several calls before the
    ''' tick lead to a single PaintPendCancel.
    ''' </summary>
    Friend Sub UpdatePendCancel()
        On Error Resume Next
        tmrUpdatePend.Enabled = True '2008-10-20  
    End Sub
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        On Error Resume Next
        Select Case m.Msg
            ' Menu-char messages get TellWinProcIgnore as the result and never reach the base
            ' window procedure.
            Case WM_MenuChar
                m.Result = TellWinProcIgnore
            Case Else
                MyBase.WndProc(m)
        End Select

    End Sub
    ''' <summary>
    ''' Saves state before the form goes away: it clears the visible flag, stores bounds and column
    ''' widths, then tells IBPM the form is closing.
    ''' </summary>
    Private Sub frm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) _
            Handles Me.FormClosing
        On Error Resume Next
        Dim strData As String
        Dim intCounter As Integer
        Dim intvalue As Integer

        PositionsVisible = False

        ' Creates the key under the current-user hive by stripping the hive prefix from RegPath,
        ' so the SetValue calls below have a key to write into.
        My.Computer.Registry.CurrentUser.CreateSubKey(RegPath.Substring("HKEY_CURRENT_USER\".Length)).Close()

        ' -- store location
        strData = FormDimensionsToString(Me, False, False)
        My.Computer.Registry.SetValue(RegPath, "Location", strData)

        ' -- store the column widths
        intCounter = 0
        For Each clmn As DataGridViewColumn In grd.Columns
            intvalue = clmn.Width
            strData = intvalue.ToString
            ' A column narrower than MinColWidth is skipped and keeps its earlier saved width. The
            ' counter still advances, so key numbers stay aligned with column indices.
            If intvalue >= MinColWidth Then
                ' -- only register if a sensible value
                My.Computer.Registry.SetValue(RegPath, "Col" & _
                    intCounter.ToString, strData)
            End If
            intCounter += 1
        Next

        IBPM.ClosingForm()

    End Sub
    Private Sub frm_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        e.Handled = ProcessKeystroke(e.KeyCode, e.Shift, e.Control, e.Alt, Me)
        ' Alt+Z, when not consumed by the shared key handler, moves the form back to the top-left
        ' corner.
        If e.Handled = False Then
            If LastKeyALTZ Then ResetFormPosition()
        End If
    End Sub
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        ResizeControls()
    End Sub
    Private Sub frm_MinMaxWindow(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        On Error Resume Next
        ' Layout is skipped while minimized, so controls are not sized against the minimized
        ' client area.
        If WindowState <> FormWindowState.Minimized Then ResizeControls()
    End Sub
    Private Sub cmdExitAllBid_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExitAllBid.Click
        On Error Resume Next
        IBPM.ExitAllAtBid()
    End Sub
    ''' <summary>
    ''' Dispatches a click by column, using the row's option code, stock code, account and mouse
    ''' button. Header cells and rows without an option code are ignored. Columns without their own
    ''' case open the option view, and every branch that starts an order flow or view sets tracking
    ''' on.
    ''' </summary>
    Private Sub grd_CellMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles grd.CellMouseDown
        On Error Resume Next
        If e.ColumnIndex < 0 Then Exit Sub
        If e.RowIndex < 0 Then Exit Sub

        Dim strOptionCode As String = grd.Rows(e.RowIndex).Cells(clmOptCode).Value.ToString
        If Len(strOptionCode) = 0 Then Exit Sub

        Dim strCode As String
        Dim blnRight As Boolean
        Dim strAccount As String
        Dim intConID As Integer

        strCode = grd.Rows(e.RowIndex).Cells(clmStock).Value
        blnRight = False

        If e.Button = MouseButtons.Right Then blnRight = True
        strAccount = CStr(grd.Rows(e.RowIndex).Cells(clmAccount).Value)

        Select Case e.ColumnIndex
            ' A right click on the stock code sends it through SendStockCodeMini. A left click
            ' changes the current stock only when it differs.
            Case clmStock 'stock code 
                If e.Button = MouseButtons.Right Then
                    SendStockCodeMini(strCode)
                ElseIf e.Button = MouseButtons.Left Then
                    If strCode <> CurrentStockCode Then
                        SendStockCodeChange(strCode)
                    End If
                End If


            Case clmCancel 'pending orders

                If CBool(grd.Rows(e.RowIndex).Cells(clmCancel).Value _
                        = "Cancel") Then

                    ' The contract id comes from the hidden ConID column, and an id of zero or
                    ' less cancels nothing.
                    intConID = CInt(grd.Rows(e.RowIndex).Cells(clmConID).Value)
                    strAccount = CStr(grd.Rows(e.RowIndex).Cells(clmAccount).Value)
                    If intConID > 0 Then
                        IBOM.CancelPendingContracts(intConID, strAccount)
                    End If
                End If

                'closed clicked
            Case clmClose
                ' Acts only when the cell reads "Close", which PaintList writes for long positions
                ' while the market is open. "TWS" or an empty cell gets the message instead.
                If CBool(grd.Rows(e.RowIndex).Cells(clmClose).Value _
                            = "Close") Then
                    OSM.StartCloseConfirm(strOptionCode, _
                                          strCode, blnRight, _
                                          True, OMS.SellPreview, False, _
                                          strAccount)

                    mblnTrackOn = True
                Else
                    AudioMessageAndBox("Close", "Use IB/TWS for that position", _
                                       4)

                End If

            Case clmCloseAll
                ' The All variant checks the Close cell, because its own cell reads "All". It
                ' passes an empty account instead of the row's account.
                If CBool(grd.Rows(e.RowIndex).Cells(clmClose).Value _
                        = "Close") Then
                    OSM.StartCloseConfirm(strOptionCode, strCode, _
                                          blnRight, True, OMS.SellPreview, _
                                          False, "")
                    mblnTrackOn = True
                Else
                    AudioMessageAndBox("Close", "Use IB/TWS for that position", _
                                       4)
                End If


            Case clmDump
                ' Dump passes DumpPreview and True where Close passes SellPreview and False. The
                ' account rule matches Close: the row account here, and an empty string for the
                ' All column.
                If CBool(grd.Rows(e.RowIndex).Cells(clmDump).Value _
                            = "Dump") Then
                    OSM.StartCloseConfirm(strOptionCode, strCode, _
                                          blnRight, True, OMS.DumpPreview, _
                                          True, strAccount)
                    mblnTrackOn = True
                Else
                    AudioMessageAndBox("Dump", "Use IB/TWS for that position", _
                                       4)

                End If

            Case clmDumpAll
                If CBool(grd.Rows(e.RowIndex).Cells(clmDump).Value _
                            = "Dump") Then
                    OSM.StartCloseConfirm(strOptionCode, strCode, _
                                          blnRight, True, _
                                          OMS.DumpPreview, True, "")
                    mblnTrackOn = True
                Else
                    AudioMessageAndBox("Dump", "Use IB/TWS for that position", _
                                       4)

                End If

            Case Else
                OSM.StartOptionX(strOptionCode, strCode, blnRight)
                mblnTrackOn = True

        End Select

    End Sub
    ''' <summary>
    ''' Opens one of two buy/sell settings forms, depending on RM.SPXMode.
    ''' </summary>
    Private Sub picSettingsBuySell_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picSettingsBuySell.Click
        On Error Resume Next
        If RM.SPXMode Then
            frmBuySellSPX.Display(False)
        Else
            frmBuySellSettings.Display(False)
        End If


    End Sub
    ''' <summary>
    ''' The pin clicks store the choice, so the next first display restores it.
    ''' </summary>
    Private Sub picTopMostOff_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picTopMostOff.Click
        On Error Resume Next
        MakeTopMost(True, True)
    End Sub
    Private Sub picTopMostOn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picTopMostOn.Click
        On Error Resume Next
        MakeTopMost(False, True)
    End Sub
    Private Sub tmrPaint_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrPaint.Tick
        On Error Resume Next
        PaintList()
    End Sub
    ''' <summary>
    ''' One-shot: the timer is disabled before Display runs, so the delayed start fires once.
    ''' </summary>
    Private Sub tmrDelay_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrDelay.Tick
        On Error Resume Next
        tmrDelay.Enabled = False
        Display()
    End Sub
    Private Sub tmrUpdatePend_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrUpdatePend.Tick
        On Error Resume Next
        tmrUpdatePend.Enabled = False
        PaintPendCancel()
    End Sub

#Region "IAppEventsInterface implementation."

    ''' <summary>
    ''' Only the dark-mode event is acted on; the palette is reapplied in place. Every other event
    ''' type is ignored.
    ''' </summary>
    Public Sub AppFormEvent(ByVal eType As FormEventTypes) _
        Implements IAppEventsInterface.AppFormEvent
        Select Case eType
            Case FormEventTypes.feDarkMode
                FixDarkMode()
            Case Else
                ' -- do nothing for now
        End Select
    End Sub

#End Region

End Class
End Namespace
