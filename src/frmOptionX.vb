Namespace IB_Data_Feed
Partial Friend Class frmOptionX
    Implements IAppEventsInterface

    Private _FormID As Integer
    Private mblnLoading As Boolean  ' is the Form Loading?
    Friend StockCode As String   'the stock symbol
    Friend OptCode As String     'the IB Contract Code for the option
    Friend OptInfo As OptionInfo  'info on the option
    Friend ConID As Integer     ' This Option's ConID
    Friend OPrice As OptionPrice    'live pricing info
    Friend MySlot As Integer        'the identifying slot number for this option

    Private mintLastTick As Integer     'last tick painted
    Private mintLastGeneral As Integer   'last general data painted
    Private mintLastGreek As Integer    'last Greeks painted
    Private mdatLastTrade As Date       'last trade time
    Private mintLastTrade As Integer    'last trade time level for colours
    Private msngLastBid As Single  'last bid price
    Private mblnBidChanging As Boolean 'is the bid currently changing price?
    Private mintPriceCounter As Integer  'this is a counter for the timer, setup to check the price every X ticks
    Private msngLastPrice As Single 'last recorded price from the BarManager, used to check for change
    Private msngStrike As Single ' The strike price for this option
    Private mblnCall As Boolean 'is this a Call Option?
    Private mblnInTheMoney As Boolean   'is this option in the money of the underlying price
    Private mblnBackNotSet As Boolean = True 'is the back colour set yet?
    Friend CloseUp As Boolean   'is the form being closed?
    Private mblnFocusMode As Boolean  'is the form in special focus mode?
    Private mintFocusCount As Integer   '>0 if we are currently displaying in focus mode
    Private mintPositionCountDown As Integer 'count down timer for positions
    Private mblnHeldLast As Boolean 'the Contracts Held was showing previously
    Private mdblLastCost As Double  'the original Average Cost
    'Public setting during moving and resizing
    Friend MoveForm As Boolean
    Friend MoveForm_MousePosition As Point

    Private Declare Function DestroyIcon Lib "user32" (ByVal hIcon As IntPtr) As Boolean

    Friend Property OptionFormID As Integer
        Get
            Return _FormID
        End Get
        Set(ByVal value As Integer)
            _FormID = value
        End Set
    End Property

    'these functions are custom
    Friend Sub Display(ByVal vblnResetPosition As Boolean)
        On Error Resume Next
        Dim strSlot As String
        mblnLoading = True
        lblStock.Text = StockCode
        ConID = OPrice.ConID

        OptControl.OptCode = OptCode
        OptControl.IsCall = OptInfo.IsCall

        ExpiryDateFormat()

        If OptInfo.IsCall Then
            Me.Text = StockCode & " " & OptInfo.StrikeString & " CALL"
            mblnCall = True
        Else
            Me.Text = StockCode & " " & OptInfo.StrikeString & " PUT"
        End If


        msngStrike = OptInfo.Strike

        If OptInfo.IsCall Then
            OptControl.lblCode.Text = FormatNumber(msngStrike, 2, TriState.False, TriState.False, TriState.False) & " CALL"
        Else
            OptControl.lblCode.Text = FormatNumber(msngStrike, 2, TriState.False, TriState.False, TriState.False) & " PUT"
        End If

        'set the spread to a negative
        'this ensures the display does not update correctly the first time.
        OptControl.Spread = -0.01

        OptControl.PriceSpread.Text = "starting-up"
        'put me at the top of the screen
        Me.Left = 0
        Me.Top = 200

        ' An empty slot string leaves the default position of 0,200 in place.
        strSlot = AppCommon.OSM.GetSlot(MySlot, vblnResetPosition)
        MoveIntoPlace(strSlot)
        Me.Height = AppCommon.OptionXHeight
        Me.Width = AppCommon.OptionXWidth


        ' The pins and held/cost labels are right-aligned to the client width. The same block is
        ' repeated in ResizeToStandard and ResizeEnd, so keep all three in step.
        picTopMostOff.Left = (ClientSize.Width - picTopMostOff.Width)
        picTopMostOn.Left = picTopMostOff.Left
        lblHeldLabel.Left = (ClientSize.Width - lblHeldLabel.Width)
        lblHeld.Left = lblHeldLabel.Left + 1
        lblCostLabel.Left = lblHeldLabel.Left
        lblCost.Left = lblCostLabel.Left + 1

        OptControl.lblCode.BorderStyle = BorderStyle.FixedSingle

        OptControl.TTip.SetToolTip(OptControl.lblCode, "Strike Price. Click here to open Order Window.")

        If OptInfo.IsCall Then
            picCall.Visible = True
            picPut.Visible = False
            picCall.Left = lblStock.Width + lblStock.Left + 3
            mblnBackNotSet = True   'just in case it hasn't been properly instantiated yet
            Me.BackColor = AppCommon.SlightGreen
        Else
            picCall.Visible = False
            picPut.Visible = True
            picPut.Left = lblStock.Width + lblStock.Left + 3
            ' The put icon comes from the only image in imgList, at index 0.
            Dim bmpPut As Bitmap = CType(imgList.Images(0), Bitmap)
            Dim hPutIcon As IntPtr = bmpPut.GetHicon()
            Dim icoPut As System.Drawing.Icon = System.Drawing.Icon.FromHandle(hPutIcon)
            Me.Icon = CType(icoPut.Clone(), System.Drawing.Icon)
            icoPut.Dispose()
            DestroyIcon(hPutIcon)
            bmpPut.Dispose()
            mblnBackNotSet = True   'just in case it hasn't been properly instantiated yet
            Me.BackColor = AppCommon.SlightRed
        End If

        ' The expiry label is offset by the call picture's width; the put and call pictures are
        ' both 16 wide.
        lblExpiry.Left = lblStock.Left + lblStock.Width + picCall.Width + 6

        Me.Show()
        If Me.WindowState = FormWindowState.Minimized Then Me.WindowState = FormWindowState.Normal

        'set the default position for this form
        MoveIntoPlace(strSlot)

        Me.BringToFront()

        ' Focus is not taken during the app's first minute.
        If Not AppCommon.FirstMinute Then
            AppCommon.SetAppFocus(Me.Handle)
        End If

        'tell windows not to display it on the taskbar
        Me.SetTopLevel(False)

        Me.SetTopLevel(True)

        'give the focus back 
        Me.Activate()

        ' This 250 ms interval is the unit behind every tick count in this form.
        tmrPaint.Interval = 250 'set the timer
        tmrPaint.Enabled = True
        mblnLoading = False

        ' A position reset runs last, so it overrides the saved slot and puts the form at 0,0.
        If vblnResetPosition Then
            Me.ResetFormPosition()
        End If
    End Sub


    Friend Sub BidAskMarkerChanged()
        On Error Resume Next
        OptControl.FixBidAskMarkers()
    End Sub

    Private Sub ExpiryDateFormat()
        'this sub formats the expiry date to a pleasant format for sight
        On Error Resume Next
        Dim intDays As Integer
        ' This is whole days from the market date to expiry; for example, Wednesday to Friday
        ' gives 2, shown as "2 Days". A negative value leaves the label text unchanged, and 7 or
        ' more days shows the short date.
        intDays = (OptInfo.ExpiryDate - AppCommon.MarketTime.Date).Days

        Select Case intDays
            Case < 0
            Case 0
                lblExpiry.Text = "Exp Today"
                lblExpiry.ForeColor = AppCommon.GridTextRed
                lblExpiry.Font = New Font(lblExpiry.Font, FontStyle.Bold)
            Case 1
                lblExpiry.Text = "Exp Tomorrow"
                lblExpiry.ForeColor = AppCommon.GridTextRed
            Case 2 To 6
                lblExpiry.Text = CStr(intDays) & " Days"
            Case Else
                lblExpiry.Text = FormatDateTime(OptInfo.ExpiryDate, DateFormat.ShortDate)
        End Select

    End Sub

    ''' <summary>
    ''' This replaces the call/put back colour set in Display and the red expiry colour set by
    ''' ExpiryDateFormat.
    ''' </summary>
    Private Sub FixDarkMode()
        On Error Resume Next
        OptControl.DarkModeChange()
        Me.ForeColor = AppCommon.MyForeColor
        Me.BackColor = AppCommon.MyBackColor
        lblCost.ForeColor = Me.ForeColor
        lblCostLabel.ForeColor = Me.ForeColor
        lblExpiry.ForeColor = Me.ForeColor
        lblHeld.ForeColor = Me.ForeColor
        lblHeldLabel.ForeColor = Me.ForeColor
        lblStock.ForeColor = Me.ForeColor

    End Sub

    Friend Sub FocusOnMe()
        On Error Resume Next
        Me.Focus()
        mblnFocusMode = True    'go into focus mode

        ' The first call adds 3 focus ticks and widens the form by 2. A call while already focused
        ' parks the form at 0,200, restarts the count at 3, widens it again and sets height +4.
        If mintFocusCount = 0 Then 'don't resize if I already in focus mode
            '3 clicks intense focus
            mintFocusCount += 3
            Me.Width = Me.Width + 2
        Else
            'parking

            'put me at the top of the screen
            Me.Left = 0
            Me.Top = 200
            'set me to resizing mode
            mintFocusCount = 3
            Me.Width = Me.Width + 2
            Me.Height = AppCommon.OptionXHeight + 4
        End If

    End Sub
    Private Function LastPriceChanged() As Single
        On Error Resume Next

        Dim sngLast As Single

        sngLast = AppCommon.TM.LastTickPrice(StockCode)

        ' If there is no tick price, this falls back to the bar price, which can still return 0
        ' and then fail the check in PaintOption.
        If sngLast < 0.01 Then
            sngLast = AppCommon.BM.LastRTBPrice(StockCode)
        End If
        Return sngLast
    End Function

    Private Sub MakeTopMost(ByVal vState As Boolean)
        On Error Resume Next
        picTopMostOff.Visible = Not vState
        picTopMostOn.Visible = vState
        Me.TopMost = vState
    End Sub
    Private Sub MoveIntoPlace(ByVal Value As String)
        'moves the form into the position currently saved
        On Error Resume Next

        If Len(Value) > 0 Then
            FormDimensionsFromString(Me, Value)
        End If

    End Sub

    Private Sub PaintOption()
        'this sub paints the option
        On Error Resume Next

        Dim ogi As OptionInfo 'temporary info for holiding general data
        Dim blnTickUpdated As Boolean   'flags if a tick or Ask-Bid upated
        Dim blnAskBidUpdated As Boolean   'has the ask/bid updated?
        Dim sngPrice As Single      'most recent price

        ' A new trade restarts the age colouring at 1200 ticks; at the 250 ms interval that is
        ' about 300 seconds, or 5 minutes.
        If mdatLastTrade < OPrice.LastTradeTime Then
            'new trade
            OptControl.LastTime = OPrice.LastTradeTime
            mintLastTrade = 1200
            mdatLastTrade = OPrice.LastTradeTime
        End If

        ' The Select runs before the decrement, so Case 1200 fires on the first tick after a
        ' trade. 480 is reached after 720 ticks (about 3 minutes), and 1 comes about 5 minutes
        ' after the trade.
        If mintLastTrade > 0 Then 'paint the colours accordingly
            Select Case mintLastTrade
                Case 480 'change the time to reflect how old it is
                    OptControl.lLastTime.BackColor = AppCommon.TimeGettingOldBack
                Case 1
                    OptControl.lLastTime.BackColor = AppCommon.TimeOLDBack
                Case 1200
                    OptControl.lLastTime.BackColor = Color.Transparent
            End Select
            'countdown the painting
            mintLastTrade -= 1
        End If

        If AppCommon.MarketOpen Then
            'handle the ITM/OTM check
            mintPriceCounter += 1
            ' The price check runs on every 4th tick only, which is about once a second at 250 ms.
            If mintPriceCounter > 3 Then
                'reset the counter
                mintPriceCounter = 0
                sngPrice = LastPriceChanged()

                'has the price actually changed and is valid
                If sngPrice <> msngLastPrice And sngPrice > 0.01 Then
                    'change Colours
                    If mblnCall Then
                        'if ITM is different than last time OR back colour is not set
                        If sngPrice > msngStrike Then
                            ' The colour is only repainted when the ITM state flips or when
                            ' mblnBackNotSet forces a repaint.
                            If Not mblnInTheMoney Or mblnBackNotSet Then
                                'render
                                If AppCommon.DarkMode Then OptControl.BackColor = AppCommon.BlackGreen Else OptControl.BackColor = AppCommon.SlightGreen
                                mblnInTheMoney = True
                                mblnBackNotSet = False
                            End If
                        Else
                            If mblnInTheMoney Or mblnBackNotSet Then
                                'render
                                If AppCommon.DarkMode Then OptControl.BackColor = AppCommon.OTMDarkCallColor Else OptControl.BackColor = AppCommon.OTMCallColor
                                mblnInTheMoney = False
                                mblnBackNotSet = False
                            End If
                        End If
                    Else
                        'if ITM is different than last time OR back colour is not set
                        If sngPrice > msngStrike Then
                            If mblnInTheMoney Or mblnBackNotSet Then
                                'render
                                If AppCommon.DarkMode Then OptControl.BackColor = AppCommon.OTMDarkPutColor Else OptControl.BackColor = AppCommon.OTMPutColor
                                mblnInTheMoney = False
                                mblnBackNotSet = False
                            End If
                        Else
                            If Not mblnInTheMoney Or mblnBackNotSet Then
                                'render
                                If AppCommon.DarkMode Then OptControl.BackColor = AppCommon.BlackRed Else OptControl.BackColor = AppCommon.SlightRed

                                mblnInTheMoney = True
                                mblnBackNotSet = False
                            End If
                        End If

                    End If

                    msngLastPrice = sngPrice
                End If
            End If
        End If

        'get the latest general data
        If mintLastGeneral < OPrice.LastGeneralData Then

            'update the info variables
            ogi = OptInfo

            'if this is a brand new option, needing a refresh.
            If AppCommon.OptionListVisible Then
                ' The option list is asked to repaint only when open interest first crosses 500,
                ' and only while that list is showing this stock.
                If OptInfo.OInt < 500 And OPrice.OInt >= 500 Then
                    'if we have the contract code painted on the form correctly
                    If OPrice.StockCode = AppCommon.CurrentStockCode Then
                        'refresh the option list
                        frmOptionList.RequestRepaintSoon()
                    End If
                End If
            End If

            'this option is new or repainting
            ogi.OInt = OPrice.OInt
            ogi.HighToday = OPrice.HighToday
            ogi.LowToday = OPrice.LowToday
            ' Volume is copied only when positive, so a zero update does not wipe a known volume.
            If OPrice.VolumeToday > 0 Then
                ogi.VolumeToday = OPrice.VolumeToday
            End If
            ogi = Nothing

            OptControl.HighPrice.Text = "$" & FormatNumber(OPrice.HighToday, 2, TriState.True, TriState.False, TriState.False)
            OptControl.LowPrice.Text = "$" & FormatNumber(OPrice.LowToday, 2, TriState.True, TriState.False, TriState.False)
            OptControl.OInt = OPrice.OInt
            OptControl.VolumeToday = OPrice.VolumeToday
            blnTickUpdated = True
            ' Each block compares its own stamp against the OPrice counter, so it paints once per
            ' new batch of data.
            OPrice.LastPainted = OPrice.LastGeneralData
            mintLastGeneral = OPrice.LastGeneralData
        End If

        If mintLastTick < OPrice.LastDataTick Then
            'this option is brand new or re-painting
            blnAskBidUpdated = AppCommon.OptionBidAskMarkers

            OptControl.AskPrice = OPrice.Ask
            OptControl.AskSize = OPrice.AskSize
            OptControl.BidPrice = OPrice.Bid
            OptControl.BidSize = OPrice.BidSize

            'set colour
            If msngLastBid > OPrice.Bid Then
                mblnBidChanging = True
                OptControl.lBidPrice.ForeColor = AppCommon.GridTextRed
            ElseIf msngLastBid < OPrice.Bid Then
                mblnBidChanging = True
                OptControl.lBidPrice.ForeColor = AppCommon.GridTextGreen
            Else
                'not changing
                If mblnBidChanging Then
                    'stop changing
                    OptControl.lBidPrice.ForeColor = AppCommon.MyForeColor
                    mblnBidChanging = False
                End If
            End If

            msngLastBid = OPrice.Bid
            OptControl.LastPrice = OPrice.LastPrice
            OptControl.Spread = OPrice.Spread()

            blnTickUpdated = True
            OPrice.LastPainted = OPrice.LastDataTick
            mintLastTick = OPrice.LastDataTick
        End If


        If blnTickUpdated Then
            If OptControl.SkullTestNeeded Then OptControl.SkullTest()
        End If

        'get the delta
        If mintLastGreek < OPrice.LastGreekData Then
            ' While the market is closed, mintLastGreek is not advanced, so pending Greeks are
            ' painted once it opens.
            If AppCommon.MarketOpen Then
                'update the variables in OptionInfo
                OptInfo.Delta = OPrice.Delta
                OptInfo.ImpVol = OPrice.ImpVol
                'delta
                OptControl.lDelta.Text = FormatNumber(OPrice.DeltaSimple, 0, TriState.False, TriState.False, TriState.False)
                'implied volatility
                If OPrice.ImpVol > 0 Then OptControl.ImpliedVolatility = OPrice.ImpVol
                OPrice.LastPainted = OPrice.LastGreekData
                mintLastGreek = OPrice.LastGreekData
            End If
        End If

        ' Closing is finished from inside the timer. Exit Sub skips the timer re-enable at the
        ' end, so no further tick runs after Dispose.
        If CloseUp Then
            'store the original screen settings
            Dim strXY As String = FormDimensionsToString(Me, False, True)
            AppCommon.OSM.SetSlot(MySlot, strXY)
            AppCommon.OSM.FreeSlot(MySlot)
            AppCommon.OSM.SnapClosing(Me._FormID)
            Me.Dispose()
            Exit Sub
        End If

        'update the wait
        If AppCommon.OptionWaitCount > 0 Then
            'this is so the option prices show the wait as OPRICE conflicts with STOCK
            If AppCommon.MarketOpen Then
                OptControl.PriceSpread.Text = AppCommon.OptionWaitCount.ToString & " second delay"
            Else
                OptControl.PriceSpread.Text = "Market Closed"
            End If
        End If


        If blnAskBidUpdated Then OptControl.FixBidAskMarkers()

        ' the menu timer has ticked so display the next message
        If mblnFocusMode Then
            mintFocusCount -= 1
            Select Case mintFocusCount
                Case 0 'message finished, go back to nomal
                    mblnFocusMode = False
                    OptControl.BackColor = AppCommon.MyBackColor
                    Me.Width = AppCommon.OptionXWidth
                    Me.Height = AppCommon.OptionXHeight
                    ' This forces the ITM colour to repaint on the very next tick. The counter is
                    ' set to 4, so it becomes 5 and passes the >3 test, and a last price of 0
                    ' makes any real price count as changed.
                    mblnBackNotSet = True
                    mintPriceCounter = 4
                    msngLastPrice = 0
                Case 1
                    OptControl.BackColor = Color.Beige
                Case 2
                    OptControl.BackColor = Color.LightBlue
                Case Else
            End Select

        End If

        'reset the timer
        tmrPaint.Enabled = True
    End Sub

    Friend Sub ResizeToStandard()
        On Error Resume Next
        ' ResizeEnd calls ResizeAllOptionX with mblnLoading set, so any ResizeToStandard reached
        ' during it returns here without resizing.
        If mblnLoading Or mblnFocusMode Then Exit Sub
        mblnLoading = True

        If Me.Width <> AppCommon.OptionXWidth Then Me.Width = AppCommon.OptionXWidth
        If Me.Height <> AppCommon.OptionXHeight Then Me.Height = AppCommon.OptionXHeight

        mblnLoading = False

        picTopMostOff.Left = (ClientSize.Width - picTopMostOff.Width)
        picTopMostOn.Left = picTopMostOff.Left
        lblHeldLabel.Left = (ClientSize.Width - lblHeldLabel.Width)
        lblHeld.Left = lblHeldLabel.Left + 1
        lblCostLabel.Left = lblHeldLabel.Left
        lblCost.Left = lblCostLabel.Left + 1
    End Sub
    Private Sub ResetFormPosition()
        On Error Resume Next
        Me.Left = 0
        Me.Top = 0
    End Sub

    Friend Sub UpdatePositions()
        On Error Resume Next
        Dim intHeld As Integer  'Contracts held
        Dim dblCost As Double   'avarage cost

        ' Setting this to 20 ticks at 250 ms gives roughly 5 seconds until the next position
        ' check.
        mintPositionCountDown = 20
        If mintPositionCountDown > 0 Then
            ' A ConID of 0 means no contract id has been taken from OPrice yet, so there is
            ' nothing to look up.
            If ConID > 0 Then
                intHeld = AppCommon.IBPM.ContractsHeld(ConID, "")

                If intHeld > 0 Then
                    lblHeld.Text = CStr(intHeld)
                    ' The labels are laid out and shown only on the change from not held to held.
                    If Not mblnHeldLast Then
                        lblHeldLabel.Left = (ClientSize.Width - lblHeldLabel.Width)
                        lblHeld.Left = lblHeldLabel.Left + 1
                        lblHeldLabel.Visible = True
                        lblHeld.Visible = True
                        mblnHeldLast = True
                        lblCostLabel.Left = (ClientSize.Width - lblCostLabel.Width)
                        lblCost.Left = lblCostLabel.Left + 1
                        lblCostLabel.Visible = True
                        lblCost.Visible = True
                        lblCost.Text = ""
                        lblCost.BringToFront()
                    End If

                    lblHeld.BringToFront()

                    'get the average cost
                    dblCost = AppCommon.IBPM.AverageCost(ConID, "") / 100

                    ' The cost text is only rewritten when the value changes. mdblLastCost goes
                    ' back to 0 when the position closes.
                    If dblCost <> mdblLastCost Then
                        mdblLastCost = dblCost
                        lblCost.Text = FormatNumber(mdblLastCost, 2)
                    End If
                Else
                    'cleanup
                    If mblnHeldLast Then
                        lblHeldLabel.Visible = False
                        lblHeld.Visible = False
                        mblnHeldLast = False
                        mdblLastCost = 0
                        lblCostLabel.Visible = False
                        lblCost.Visible = False
                    End If
                End If
            End If
        End If
    End Sub

    '==========================================================================
    '== Base Form Events and Functions

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        'ignore all copy and display events
        'e.g. TACD

        On Error Resume Next

        Select Case m.Msg
            'ignore the copy function
            Case WM_MenuChar
                ' WM_MENUCHAR gets the ignore result and never reaches the base WndProc; all other
                ' messages pass through.
                m.Result = AppCommon.TellWinProcIgnore
            Case Else
                MyBase.WndProc(m)
        End Select

    End Sub

    ''' <summary>
    ''' The timer is stopped before the slot is saved and freed, so no paint tick runs against a
    ''' closing form.
    ''' </summary>
    Private Sub frm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        On Error Resume Next
        Dim strPosition As String

        strPosition = FormDimensionsToString(Me, False, True)
        tmrPaint.Enabled = False
        AppCommon.OSM.SetSlot(MySlot, strPosition)
        AppCommon.OSM.FreeSlot(MySlot)
        AppCommon.OSM.SnapClosing(_FormID)
    End Sub

    Private Sub frm_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        On Error Resume Next

        ' The shared key handler goes first. ALT+Z moves this form to 0,0 only when that handler
        ' did not take the key.
        e.Handled = AppCommon.ProcessKeystroke(CShort(e.KeyCode), e.Shift, e.Control, e.Alt, Me)
        If Not e.Handled Then
            'passthrough is set to true, but we don't want to process the key.

            Select Case True
                Case AppCommon.LastKeyALTZ
                    ResetFormPosition()

            End Select

        End If

    End Sub

    Private Sub frmOptionX_ResizeEnd(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ResizeEnd
        If Not mblnLoading Then
            mblnLoading = True
            ' mblnLoading is held true so resizes made across all option windows are not treated
            ' as new user resizes.
            AppCommon.OSM.ResizeAllOptionX(Me)
            mblnLoading = False

            picTopMostOff.Left = (ClientSize.Width - picTopMostOff.Width)
            picTopMostOn.Left = picTopMostOff.Left
            lblHeldLabel.Left = (ClientSize.Width - lblHeldLabel.Width)
            lblHeld.Left = lblHeldLabel.Left + 1
            lblCostLabel.Left = lblHeldLabel.Left
            lblCost.Left = lblCostLabel.Left + 1
        End If
    End Sub

    Private Sub tmrPaint_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrPaint.Tick
        'this event handles the menu timer ticks
        On Error Resume Next
        ' The timer is turned back on at the end of PaintOption.
        tmrPaint.Enabled = False    'turn off so I have time to paint

        'now paint the option
        PaintOption()

        'count down the position timer
        mintPositionCountDown -= 1
        ' mintPositionCountDown starts at 0, so positions update on the first tick. After that,
        ' UpdatePositions resets the count to 20, giving about every 5 seconds.
        If mintPositionCountDown < 1 Then UpdatePositions()

    End Sub
    Friend Sub MoveForm_MouseDown(sender As Object, e As MouseEventArgs) Handles Me.MouseDown, OptControl.MouseDown, picCall.MouseDown,
                                                                                    picPut.MouseDown, lblExpiry.MouseDown
        ' All five controls share one drag. e.Location is relative to the control that got
        ' MouseDown, and move events keep coming from that same control while the button is held.
        If e.Button = MouseButtons.Left Then
            MoveForm = True
            Me.Cursor = Cursors.NoMove2D
            MoveForm_MousePosition = e.Location
        End If
    End Sub

    Friend Sub MoveForm_MouseMove(sender As Object, e As MouseEventArgs) Handles Me.MouseMove, OptControl.MouseMove,
                                                                                    picCall.MouseMove, picPut.MouseMove, lblExpiry.MouseMove
        If MoveForm Then
            Me.Location += e.Location - MoveForm_MousePosition
        End If
    End Sub

    Friend Sub MoveForm_MouseUp(sender As Object, e As MouseEventArgs) Handles Me.MouseUp, OptControl.MouseUp, picCall.MouseUp,
                                                                                picPut.MouseUp, lblExpiry.MouseUp
        If e.Button = MouseButtons.Left Then
            MoveForm = False
            Me.Cursor = Cursors.Default
        End If
    End Sub


    '== End Base Form Code
    '=====================================================================

    'control events
    Private Sub opt_ClickedShiftCode() Handles OptControl.ClickCodeShift
        'show the options window
        If Len(OptCode) > 0 Then AppCommon.OSM.StartBuyConfirm(OptCode, StockCode, False, My.Computer.Keyboard.ShiftKeyDown, True, "")
    End Sub
    Private Sub opt_ClickedBuy(ByVal OptCode As String) Handles OptControl.ClickBuy
        On Error Resume Next
        ' An empty code places no order. The OptCode parameter here hides the form's OptCode
        ' field.
        If Len(OptCode) > 0 Then AppCommon.IBOM.PlaceBuyOrder(OptCode, StockCode, "")
    End Sub
    Private Sub opt_ClickedDump(ByVal OptCode As String) Handles OptControl.ClickDump
        On Error Resume Next
        If Len(OptCode) > 0 Then AppCommon.IBOM.PlaceDumpOrder(OptCode, StockCode, "")
    End Sub
    Private Sub opt_ClickedSell(ByVal OptCode As String) Handles OptControl.ClickSell
        On Error Resume Next
        If Len(OptCode) > 0 Then AppCommon.IBOM.PlaceSellOrder(OptCode, StockCode, "")
    End Sub

    Private Sub lblStock_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblStock.MouseClick
        On Error Resume Next
        ' A right-click sends the stock to the mini view; a left-click changes the current stock
        ' only when it differs.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            'find the stock code in the grid, if it exists then make that the current
            AppCommon.SendStockCodeMini(StockCode)
        ElseIf e.Button = Windows.Forms.MouseButtons.Left Then
            If StockCode <> AppCommon.CurrentStockCode Then
                AppCommon.SendStockCodeChange(StockCode)
            End If
        End If

    End Sub

    Private Sub picTopMostOff_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picTopMostOff.Click
        On Error Resume Next
        MakeTopMost(True)
    End Sub

    Private Sub picTopMostOn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picTopMostOn.Click
        On Error Resume Next
        MakeTopMost(False)
    End Sub


    ''' <summary>
    ''' All four held/cost labels share this click.
    ''' </summary>
    Private Sub lblHeldLabel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblHeldLabel.Click, lblHeld.Click, lblCostLabel.Click, lblCost.Click
        On Error Resume Next
        AppCommon.SetFocusPositions(False)
    End Sub

    'events
    Sub AppFormEvent(ByVal eType As FormEventTypes) Implements IAppEventsInterface.AppFormEvent
        ' Only the DarkMode event is handled; all other event types are ignored.
        If eType = FormEventTypes.feDarkMode Then FixDarkMode()
    End Sub

    Private Sub opt_ClickedShiftCode(OptCode As String) Handles OptControl.ClickCodeShift
        'do nothing, not called from an option window
    End Sub
End Class
End Namespace
