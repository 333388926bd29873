' Shows a confirmation window for buying one option contract and turns its live quotes into an
' order. Display fills the window from OptInfo and OPrice and sets up the account list and saved
' position. It starts a 250 ms paint timer, and PaintOption re-arms that timer on every pass until
' CloseUp is set, repainting only when OPrice's update counters move past this form's copies of
' them. FillPrices asks MyOrder for a price and contract count, retrying through tmrReCalc while
' no usable quote exists. In preview mode the user presses Send; otherwise the form stays hidden
' and calls SendOrder itself. SendOrder fills the IBApi Order and Contract and hands the form to
' AppCommon.IBOM as a pending buy.
Option Strict Off
Option Explicit On

Imports IBApi

Namespace IB_Data_Feed
Friend Class frmBuyConfirm
    Implements IAppEventsInterface

    ''' <summary>
    ''' Buy is the only mode; OrderMode's setter configures the Send button and IBOrder for it.
    ''' </summary>
    Friend Enum BuyModes
        Buy
    End Enum

    ''' <summary>
    ''' Identifier passed to AppCommon.OSM.ClosingBuyForm when the form closes.
    ''' </summary>
    Private _FormID As Integer
    ''' <summary>
    ''' True while Display runs, so filling cmbAccount does not overwrite Account through its change
    ''' handler.
    ''' </summary>
    Private mblnLoading As Boolean

    Friend StockCode As String
    Friend OptCode As String
    Friend OptInfo As OptionInfo
    Friend ConID As Integer
    Friend OPrice As OptionPrice
    Friend MyOrder As OrderInfo
    Friend IBOrder As Order
    Friend IBContract As Contract
    Friend MySlot As Integer
    ''' <summary>
    ''' While True, FillPrices never sends the order and only the user's Send click does. Display
    ''' and UnHide set it to True; a non-preview Display sets it to False.
    ''' </summary>
    Friend PreviewMode As Boolean = True
    ''' <summary>
    ''' Set by SendOrder. Once True, FillPrices and tmrReCalc stop sending or recalculating, so one
    ''' form hands at most one order to IBOM.
    ''' </summary>
    Friend Pending As Boolean
    ''' <summary>
    ''' Mirrors chkMarket through chk_CheckedChanged and decides between MKT and LMT in SendOrder.
    ''' </summary>
    Friend MarketOrder As Boolean
    ''' <summary>
    ''' Position string read from the OSM slot in Display and reused by UnHide to put the form back
    ''' in the same place.
    ''' </summary>
    Private mstrPosition As String

    ''' <summary>
    ''' The next three fields hold the last OPrice tick, general-data and greek counters already
    ''' painted. PaintOption repaints a section only when OPrice's counter is greater than the copy
    ''' here.
    ''' </summary>
    Private mintLastTick As Integer
    Private mintLastGeneral As Integer
    Private mintLastGreek As Integer
    Private mdatLastTrade As Date
    ''' <summary>
    ''' Countdown in paint ticks since the last trade time changed; it drives the colour of the
    ''' last-trade time label.
    ''' </summary>
    Private mintLastTrade As Integer

    Private msngLastBid As Single
    Private mblnBidChanging As Boolean

    ''' <summary>
    ''' Counts paint ticks so the underlying price is checked only on every fourth one.
    ''' </summary>
    Private mintPriceCounter As Integer
    Private msngLastPrice As Single
    Private msngStrike As Single
    Private mblnCall As Boolean
    Private mblnInTheMoney As Boolean
    ''' <summary>
    ''' Forces the next in-the-money check to set OptControl's background even if the in-the-money
    ''' state has not changed.
    ''' </summary>
    Private mblnBackNotSet As Boolean = True

    ''' <summary>
    ''' Set by tmrKillWait; the next PaintOption saves the position, frees the slot and disposes the
    ''' form.
    ''' </summary>
    Friend CloseUp As Boolean
    Private mblnFocusMode As Boolean

    ''' <summary>
    ''' mintFocusCount counts the paint ticks left in the focus flash. mintPriceCount holds the
    ''' quote retries FillPrices has left. mintWarningCount holds the ticks left before the warning
    ''' hides.
    ''' </summary>
    Private mintFocusCount As Integer
    Private mintPriceCount As Integer
    Private mintWarningCount As Integer

    ''' <summary>
    ''' The flags from the last failed FillPrices call, replayed by tmrReCalc so a retry
    ''' recalculates the same parts.
    ''' </summary>
    Private mblnCalcContract As Boolean = True
    Private mblnCalcPrice As Boolean = True

    Friend Account As String
    Friend StartAsTopMost As Boolean
    Private mBuyMode As BuyModes
    Friend MoveForm As Boolean                                  'Used to check if form is to be moved or not
    Friend MoveForm_MousePosition As Point                      'Variable to determine a initial point when moving the form

    ''' <summary>
    ''' OptInfo and IBOrder must be set before this is assigned, because the setter reads
    ''' OptInfo.IsCall and writes IBOrder.
    ''' </summary>
    Friend Property OrderMode() As BuyModes
        Get
            Return mBuyMode
        End Get
        Set(ByVal Value As BuyModes)
            Select Case Value
                Case BuyModes.Buy
                    If OptInfo.IsCall Then
                        cmdSend.Text = "Buy CALL"
                        cmdSend.BackColor = AppCommon.BuyBackGreen
                    Else
                        cmdSend.Text = "Buy PUT"
                        cmdSend.BackColor = AppCommon.BuyBackRed
                    End If
                    ' Every Buy starts as a limit order; SendOrder may switch it to MKT later.
                    IBOrder.Action = "Buy"
                    IBOrder.OrderType = "LMT"
                ' Any other value leaves the button and IBOrder untouched but is still stored.
                Case Else
            End Select
            mBuyMode = Value
        End Set
    End Property

    Friend Property OptionFormID() As Integer
        Get
            Return _FormID
        End Get
        Set(ByVal Value As Integer)
            _FormID = Value
        End Set
    End Property

    ''' <summary>
    ''' Fills the form from OptInfo and OPrice and places it. With vblnPreview it shows the form for
    ''' the user to confirm; without it the form stays hidden and prices are filled at once, so
    ''' FillPrices can send the order automatically.
    ''' </summary>
    Friend Sub Display(ByVal vblnResetPosition As Boolean, ByVal vblnFillPrice As Boolean, ByVal vblnPreview As Boolean)
        On Error Resume Next
        mblnLoading = True
        tmrKillWait.Enabled = False
        picRecalc.Left = OptControl.Width - 8
        picRecalcPrice.Left = picRecalc.Left

        lblStock.Left = OptControl.Width
        lblStock.Text = StockCode
        ' Moves the Send button right when it would overlap the stock label. It lines up with
        ' txtPrice if that is already clear of the label, or else sits 4 pixels past the label.
        If cmdSend.Left < (lblStock.Left + lblStock.Width) Then
            If txtPrice.Left > (lblStock.Left + lblStock.Width) Then
                cmdSend.Left = txtPrice.Left
            Else
                cmdSend.Left = lblStock.Left + lblStock.Width + 4
            End If
        End If

        ConID = OPrice.ConID
        OptControl.OptCode = OptCode
        OptControl.IsCall = OptInfo.IsCall

        ExpiryDateFormat()
        If OptInfo.IsCall Then
            Me.Text = "Order " & StockCode & " " & OptInfo.StrikeString & " CALL"
            mblnCall = True
        Else
            Me.Text = "Order " & StockCode & " " & OptInfo.StrikeString & " PUT"
        End If

        cmbAccount.Visible = AppCommon.OMS.AdvisorAccount
        If AppCommon.OMS.AdvisorAccount Then
            ' Advisor accounts get the literal first entry followed by the split account ids. A
            ' stored Account other than that first entry is then selected by its text.
            cmbAccount.Items.Add("MIRINOR")
            cmbAccount.Items.AddRange(AppCommon.IBAM.AccountIdSplit)
            cmbAccount.SelectedIndex = 0
            If Account > "" Then
                If Account <> "MIRINOR" Then cmbAccount.Text = Account
            End If
        End If

        ' Without a price object there is nothing to show, so the form closes instead of starting
        ' the paint timer.
        If OPrice Is Nothing Then
            Me.Close()
        Else
            msngStrike = OptInfo.Strike
            If OptInfo.IsCall Then
                OptControl.lblCode.Text = FormatNumber(msngStrike, 2, TriState.False, TriState.False, TriState.False) & " CALL"
            Else
                OptControl.lblCode.Text = FormatNumber(msngStrike, 2, TriState.False, TriState.False, TriState.False) & " PUT"
            End If
            OptControl.Spread = -0.01
            OptControl.PriceSpread.Text = "starting-up"
            Me.Left = 0
            Me.Top = 200
            ' The slot's stored position, or a reset one when vblnResetPosition is set, overrides
            ' the default 0,200 placement.
            mstrPosition = AppCommon.OSM.GetSlotB(MySlot, vblnResetPosition)
            MoveIntoPlace(mstrPosition)
            If OptInfo.IsCall Then
                picCall.Visible = True
                picPut.Visible = False
                ' Both branches clear the background state so the first underlying price seen
                ' colours the option panel.
                mblnBackNotSet = True
            Else
                picCall.Visible = False
                picPut.Visible = True
                Me.Icon = System.Drawing.Icon.FromHandle(CType(imgList.Images(0), Bitmap).GetHicon)
                mblnBackNotSet = True
            End If
            FixDarkMode()
            If vblnPreview = True Then
                Me.Show()
                If Me.WindowState = FormWindowState.Minimized Then Me.WindowState = FormWindowState.Normal
                ' Placement is applied again after Show, in case showing or restoring from
                ' minimized moved the window.
                MoveIntoPlace(mstrPosition)
                If StartAsTopMost Then MakeTopMost(True)
                Me.BringToFront()
                If AppCommon.FirstMinute = False Then AppCommon.SetAppFocus(Me.Handle)
                Me.SetTopLevel(False)
                Me.SetTopLevel(True)
                PreviewMode = True
                Me.Activate()
            Else
                PreviewMode = False
                ' Without a preview nobody can press Send, so prices are always filled and
                ' FillPrices may send on its own.
                vblnFillPrice = True
            End If
            tmrPaint.Interval = 250
            ' The paint timer is one-shot per tick: tmrPaint_Tick disables it and PaintOption
            ' re-enables it.
            tmrPaint.Enabled = True
            If vblnFillPrice Then FillPrices(True)
            mblnLoading = False
        End If
    End Sub

    Friend Sub BAMarkerChanged()
        On Error Resume Next
        OptControl.FixBidAskMarkers()
    End Sub

    ''' <summary>
    ''' Computes the order through MyOrder.SetBuyValues; blnContracts and blnPrice choose which of
    ''' contract count and price are recalculated. A result counts as usable only when SetBuyValues
    ''' succeeds and the bid is above 0.01.
    ''' </summary>
    Friend Sub FillPrices(ByVal FirstTime As Boolean, Optional ByVal blnContracts As Boolean = True, Optional ByVal blnPrice As Boolean = True)
        On Error Resume Next
        ' A fresh request allows 8 retries. A quote that never arrives gives 9 attempts: counts 8
        ' down to 1 each arm tmrReCalc, and the attempt at 0 posts the warning.
        If FirstTime Then mintPriceCount = 8
        Select Case mBuyMode
            Case BuyModes.Buy
                ' When the price is kept, the typed price is loaded first so contracts are
                ' computed against it.
                If blnPrice = False Then MyOrder.Price = CSng(txtPrice.Text)
                ' Market-order pricing checks the box before the quote test; otherwise the box is
                ' cleared only once a usable quote arrives.
                If AppCommon.OMS.BuyAt = OrderBuySellPricing.BSDMarket Then SetMarketOrder(True)
                If MyOrder.SetBuyValues(blnContracts, blnPrice) And (MyOrder.OPrice.Bid > 0.01) Then
                    If AppCommon.OMS.BuyAt <> OrderBuySellPricing.BSDMarket Then SetMarketOrder(False)
                    If blnPrice Then
                        ' The price is rounded through the text box and read back, so
                        ' MyOrder.Price equals what the user sees, e.g. 1.237 becomes "1.24" and
                        ' then 1.24.
                        txtPrice.Text = FormatNumber(MyOrder.Price, 2, TriState.False, TriState.False, TriState.False)
                        MyOrder.Price = CSng(txtPrice.Text)
                    End If
                    If blnContracts Then txtContracts.Text = MyOrder.Contracts
                    ' A usable quote ends the retry sequence.
                    mintPriceCount = 0
                    If MyOrder.Contracts = 0 Then
                        If blnContracts = True Then
                            ' Zero contracts are explained as a missing balance when no cash
                            ' figure is known and the buy amount is a percentage. With a known
                            ' balance they are blamed on the price. With no balance and another
                            ' buy type, no warning is posted.
                            If AppCommon.LastCashAvailable = 0 Then
                                If AppCommon.OMS.BuyAmountType = OrderSettingBuyType.BuyPercent Then
                                    If PreviewMode = False Then UnHide()
                                    PostWarning("Account Balance not available here.")
                                End If
                            Else
                                If PreviewMode = False Then UnHide()
                                PostWarning("Zero Contracts due to price.")
                            End If
                        End If
                    Else
                        ' Automatic sending happens only for hidden, non-preview forms that have
                        ' not already sent.
                        If PreviewMode = False Then If Pending = False Then SendOrder()
                    End If
                Else
                    If blnContracts Then If MyOrder.Contracts > 0 Then txtContracts.Text = MyOrder.Contracts
                    ' When the retries are used up the hidden form is shown so the user sees the
                    ' warning. Otherwise the requested parts are remembered and tmrReCalc tries
                    ' again.
                    If mintPriceCount = 0 Then
                        If PreviewMode = False Then UnHide()
                        PostWarning("No Option Prices at this time.")
                    Else
                        mintPriceCount -= 1
                        tmrReCalc.Enabled = True
                        mblnCalcContract = blnContracts
                        mblnCalcPrice = blnPrice
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Labels the expiry by whole days from the market date. A negative count leaves the label as
    ''' it is. 0 and 1 give red "Today" and "Tomorrow" texts, 2 to 6 give e.g. "3 Days", and 7 or
    ''' more give the short date.
    ''' </summary>
    Private Sub ExpiryDateFormat()
        On Error Resume Next
        Dim lngDays As Integer
        lngDays = (OptInfo.ExpiryDate - AppCommon.MarketTime.Date).Days
        Select Case lngDays
            Case Is < 0
                Exit Sub
            Case 0
                lblExpiry.Text = "Exp Today"
                lblExpiry.ForeColor = AppCommon.GridTextRed
                lblExpiry.Font = New Font(lblExpiry.Font, FontStyle.Bold)
            Case 1
                lblExpiry.Text = "Exp Tomorrow"
                lblExpiry.ForeColor = AppCommon.GridTextRed
            Case Is < 7
                lblExpiry.Text = lngDays & " Days"
            Case Else
                lblExpiry.Text = FormatDateTime(OptInfo.ExpiryDate, DateFormat.ShortDate)
        End Select
    End Sub

    ''' <summary>
    ''' Reapplies AppCommon's current colours to the form and its controls; it is called from
    ''' Display and from the dark-mode app event.
    ''' </summary>
    Private Sub FixDarkMode()
        On Error Resume Next
        OptControl.DarkModeChange()
        Me.ForeColor = AppCommon.MyForeColor
        Me.BackColor = AppCommon.MyBackColor

        lblStock.ForeColor = Me.ForeColor
        Me.ForeColor = AppCommon.MyForeColor
        Me.BackColor = AppCommon.MyBackColor

        lblStockPrice.ForeColor = AppCommon.PriceColor
        lblPrice.ForeColor = Me.ForeColor
        lblExpiry.ForeColor = Me.ForeColor
        lblQty.ForeColor = Me.ForeColor
        lblMarket.ForeColor = Me.ForeColor
        lblWarning.ForeColor = Me.ForeColor

        cmbAccount.ForeColor = Me.ForeColor
        cmbAccount.BackColor = Me.BackColor

        txtPrice.ForeColor = Me.ForeColor
        txtPrice.BackColor = Me.BackColor

        txtContracts.ForeColor = Me.ForeColor
        txtContracts.BackColor = Me.BackColor

        chkMarket.ForeColor = Me.ForeColor
        chkMarket.BackColor = Me.BackColor
    End Sub

    ''' <summary>
    ''' Starts a short background flash on the option panel, which PaintOption counts down over
    ''' three ticks. A call while a flash is still running also moves the form back to 0,200 and
    ''' restarts the count.
    ''' </summary>
    Friend Sub FocusOnMe()
        On Error Resume Next
        Me.Focus()
        mblnFocusMode = True
        If mintFocusCount = 0 Then
            mintFocusCount += 3
            Me.Width = Me.Width + 2
        Else
            Me.Left = 0
            Me.Top = 200
            mintFocusCount = 3
            Me.Width = Me.Width + 2
        End If
        OptControl.BackColor = System.Drawing.Color.Beige
    End Sub

    ''' <summary>
    ''' Gets the underlying's last price from tick data, or from the RTB price when the tick price
    ''' is below 0.01. It refreshes the label only when the price differs from the last one
    ''' PaintOption recorded, and returns the price even if it is zero.
    ''' </summary>
    Private Function LastPriceChanged() As Single
        On Error Resume Next
        Dim sngPrice As Single
        sngPrice = AppCommon.TM.LastTickPrice(StockCode)
        If sngPrice < 0.01 Then sngPrice = AppCommon.BM.LastRTBPrice(StockCode)
        If sngPrice > 0.01 Then
            If msngLastPrice <> sngPrice Then
                lblStockPrice.Text = StockCode & " " & Chr(36) & FormatNumber(sngPrice, 2, TriState.False, TriState.False, TriState.False)
            End If
        End If
        Return sngPrice
    End Function

    ''' <summary>
    ''' StartAsTopMost is cleared so the later UnHide calls do not force topmost again after the
    ''' user has changed it.
    ''' </summary>
    Private Sub MakeTopMost(ByVal vState As Boolean)
        On Error Resume Next
        picTopMostOff.Visible = Not vState
        picTopMostOn.Visible = vState
        Me.TopMost = vState
        StartAsTopMost = False
    End Sub

    ''' <summary>
    ''' An empty position string leaves the form where it is.
    ''' </summary>
    Private Sub MoveIntoPlace(ByVal Value As String)
        On Error Resume Next
        If Len(Value) > 0 Then libStrings.FormDimensionsFromString(Me, Value)
    End Sub

    ''' <summary>
    ''' One paint pass: trade-time ageing, the in-the-money colour, general data, bid/ask, greeks,
    ''' then either close-up or re-arming the timer. Each data section runs only when its OPrice
    ''' counter has advanced past this form's copy.
    ''' </summary>
    Private Sub PaintOption()
        On Error Resume Next
        Dim optI As OptionInfo
        Dim strPosition As String
        Dim blnPainted As Boolean
        Dim blnNewBidAsk As Boolean
        Dim sngPrice As Single

        ' A newer trade restarts the age countdown at 1200 ticks, about 5 minutes at 250 ms. The
        ' label turns to the getting-old colour after 720 ticks (about 3 minutes) and to the old
        ' colour at the last tick.
        If mdatLastTrade < OPrice.LastTradeTime Then
            OptControl.LastTime = OPrice.LastTradeTime
            mintLastTrade = 1200
            mdatLastTrade = OPrice.LastTradeTime
        End If
        If mintLastTrade > 0 Then
            Select Case mintLastTrade
                Case 480
                    OptControl.lLastTime.BackColor = AppCommon.TimeGettingOldBack
                Case 1
                    OptControl.lLastTime.BackColor = AppCommon.TimeOLDBack
                Case 1200
                    OptControl.lLastTime.BackColor = System.Drawing.Color.Transparent
            End Select
            mintLastTrade -= 1
        End If

        If AppCommon.MarketOpen Then
            mintPriceCounter += 1
            ' Checks the underlying about once a second, on every fourth 250 ms tick.
            If mintPriceCounter > 3 Then
                mintPriceCounter = 0
                sngPrice = LastPriceChanged()

                If sngPrice <> msngLastPrice And sngPrice > 0.01 Then
                    ' A call is in the money when the underlying is above the strike, and a put
                    ' when it is at or below it. For example, with a strike of 50 and a price of
                    ' 52, a call turns green and a put gets the out-of-the-money colour. The
                    ' background changes only when that state flips or mblnBackNotSet is set.
                    If mblnCall Then
                        If sngPrice > msngStrike Then
                            If mblnInTheMoney = False Or mblnBackNotSet Then
                                If AppCommon.DarkMode Then
                                    OptControl.BackColor = AppCommon.BlackGreen
                                Else
                                    OptControl.BackColor = AppCommon.SlightGreen
                                End If
                                mblnInTheMoney = True
                                mblnBackNotSet = False
                            End If
                        Else
                            If mblnInTheMoney = True Or mblnBackNotSet Then
                                If AppCommon.DarkMode Then
                                    OptControl.BackColor = AppCommon.OTMDarkCallColor
                                Else
                                    OptControl.BackColor = AppCommon.OTMCallColor
                                End If
                                mblnInTheMoney = False
                                mblnBackNotSet = False
                            End If
                        End If
                    Else
                        If sngPrice > msngStrike Then
                            If mblnInTheMoney = True Or mblnBackNotSet Then
                                If AppCommon.DarkMode Then
                                    OptControl.BackColor = AppCommon.OTMDarkPutColor
                                Else
                                    OptControl.BackColor = AppCommon.OTMPutColor
                                End If
                                mblnInTheMoney = False
                                mblnBackNotSet = False
                            End If
                        Else
                            If mblnInTheMoney = False Or mblnBackNotSet Then
                                If AppCommon.DarkMode Then
                                    OptControl.BackColor = AppCommon.BlackRed
                                Else
                                    OptControl.BackColor = AppCommon.SlightRed
                                End If
                                mblnInTheMoney = True
                                mblnBackNotSet = False
                            End If
                        End If
                    End If
                    ' Stored only for prices above 0.01, so a missing price never becomes the
                    ' comparison value.
                    msngLastPrice = sngPrice
                End If
            End If
        Else
            lblStockPrice.Text = "Market Closed"
        End If

        If mintLastGeneral < OPrice.LastGeneralData Then
            optI = OptInfo
            If AppCommon.OptionListVisible Then
                ' Asks the option list to repaint when this option's open interest first reaches
                ' 500, provided it belongs to the stock the list is showing.
                If optI.OInt < 500 And OPrice.OInt >= 500 Then
                    If OPrice.StockCode = AppCommon.CurrentStockCode Then
                        frmOptionList.RequestRepaintSoon()
                    End If
                End If
            End If

            optI.OInt = OPrice.OInt
            optI.HighToday = OPrice.HighToday
            optI.LowToday = OPrice.LowToday
            ' A zero volume does not overwrite a volume already stored in OptInfo.
            If OPrice.VolumeToday > 0 Then optI.VolumeToday = OPrice.VolumeToday
            optI = Nothing
            OptControl.HighPrice.Text = "$" & FormatNumber(OPrice.HighToday, 2, TriState.True, TriState.False, TriState.False)
            OptControl.LowPrice.Text = "$" & FormatNumber(OPrice.LowToday, 2, TriState.True, TriState.False, TriState.False)
            OptControl.OInt = OPrice.OInt
            OptControl.VolumeToday = OPrice.VolumeToday
            blnPainted = True

            OPrice.LastPainted = OPrice.LastGeneralData
            mintLastGeneral = OPrice.LastGeneralData
        End If

        If mintLastTick < OPrice.LastDataTick Then
            blnNewBidAsk = AppCommon.OptionBidAskMarkers

            OptControl.AskPrice = OPrice.Ask
            OptControl.AskSize = OPrice.AskSize
            OptControl.BidPrice = OPrice.Bid
            OptControl.BidSize = OPrice.BidSize
            ' The bid turns red on a drop and green on a rise. On the first unchanged tick after a
            ' change it returns to the normal colour once.
            If msngLastBid > OPrice.Bid Then
                mblnBidChanging = True
                OptControl.lBidPrice.ForeColor = AppCommon.GridTextRed
            ElseIf msngLastBid < OPrice.Bid Then
                mblnBidChanging = True
                OptControl.lBidPrice.ForeColor = AppCommon.GridTextGreen
            Else
                If mblnBidChanging Then
                    OptControl.lBidPrice.ForeColor = AppCommon.MyForeColor
                    mblnBidChanging = False
                End If
            End If
            msngLastBid = OPrice.Bid

            OptControl.LastPrice = OPrice.LastPrice
            OptControl.Spread = OPrice.Spread()
            blnPainted = True
            OPrice.LastPainted = OPrice.LastDataTick
            mintLastTick = OPrice.LastDataTick
        End If

        If blnPainted Then
            ' The skull test is run only after a pass that painted general or tick data.
            If OptControl.SkullTestNeeded Then OptControl.SkullTest()
        End If

        If mintLastGreek < OPrice.LastGreekData Then

            ' While the market is closed the greek counter is not advanced, so the pending greeks
            ' are applied on the first pass after the open.
            If AppCommon.MarketOpen Then
                OptInfo.Delta = OPrice.Delta
                OptInfo.ImpVol = OPrice.ImpVol
                OptControl.lDelta.Text = FormatNumber(Math.Abs(OPrice.Delta) * 100, 0, TriState.False, TriState.False, TriState.False)
                If OPrice.ImpVol > 0 Then
                    OptControl.ImpliedVolatility = OPrice.ImpVol
                End If
                OPrice.LastPainted = OPrice.LastGreekData
                mintLastGreek = OPrice.LastGreekData
            End If
        End If

        ' The close-up path saves and frees the slot like FormClosing, then disposes without
        ' re-arming the timer, which ends the paint loop.
        If CloseUp Then
            strPosition = libStrings.FormDimensionsToString(Me, False, True)
            AppCommon.OSM.SetSlotB(MySlot, strPosition)
            AppCommon.OSM.FreeSlotB(MySlot)
            AppCommon.OSM.ClosingBuyForm(_FormID)
            Me.Dispose()
        Else
            If AppCommon.OptionWaitCount > 0 Then
                If AppCommon.MarketOpen Then
                    OptControl.PriceSpread.Text = (AppCommon.OptionWaitCount.ToString) & " second delay"
                Else
                    OptControl.PriceSpread.Text = "Market Closed"
                End If
            End If
            If blnNewBidAsk Then OptControl.FixBidAskMarkers()
            ' The focus flash runs from light blue to beige to the normal colour. At the end, the
            ' background flag and price counter are reset and the last price is cleared, so the
            ' very next pass recolours the in-the-money state.
            If mblnFocusMode Then
                mintFocusCount -= 1
                Select Case mintFocusCount
                    Case 0
                        mblnFocusMode = False
                        OptControl.BackColor = AppCommon.MyBackColor
                        mblnBackNotSet = True
                        mintPriceCounter = 4
                        msngLastPrice = 0
                    Case 1
                        OptControl.BackColor = System.Drawing.Color.Beige
                    Case 2
                        OptControl.BackColor = System.Drawing.Color.LightBlue
                End Select
            End If
            tmrPaint.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Shows the message for 8 ticks of tmrErrorMsg; UpdateWarning counts them down.
    ''' </summary>
    Friend Sub PostWarning(ByVal vstrMessage As String)
        On Error Resume Next
        tmrErrorMsg.Enabled = True
        mintWarningCount = 8
        lblWarning.Text = vstrMessage
        lblWarning.Left = picPut.Left
        lblWarning.BackColor = AppCommon.MyWarningBackColor
        lblWarning.Visible = True
    End Sub

    Private Sub ResetFormPosition()
        On Error Resume Next

        Me.Left = 0
        Me.Top = 0
    End Sub

    ''' <summary>
    ''' Does nothing unless OrderIsValid passes. Otherwise it hides the form, fills IBOrder and
    ''' IBContract from the form's state, marks the form pending and hands it to IBOM.
    ''' </summary>
    Private Sub SendOrder()
        On Error Resume Next
        If OrderIsValid() = False Then Exit Sub
        ' If the form is still hidden 8 seconds after sending, tmrKillWait closes it; UnHide
        ' makes it visible again and so keeps it alive.
        tmrKillWait.Interval = 8000
        tmrKillWait.Enabled = True

        Me.Hide()
        IBOrder.Tif = "Day"
        IBOrder.OutsideRth = False
        ' With order confirmation enabled, the order is built with Transmit set to False.
        IBOrder.Transmit = Not AppCommon.OMS.Confirm
        IBOrder.TotalQuantity = MyOrder.Contracts
        If OPrice.StockCode = "SPX" Then AppCommon.IBOM.RoundPriceForSPX(MyOrder.Price)
        IBOrder.LmtPrice = CStr(MyOrder.Price)

        If MarketOrder Then
            IBOrder.OrderType = "MKT"
        Else
            IBOrder.OrderType = "LMT"
        End If

        With IBContract
            .ConId = ConID
            ' Dots in the stock code become spaces in the contract symbol.
            .Symbol = Replace(StockCode, ".", " ")
            .LocalSymbol = OptCode
            .SecType = "OPT"
            .Currency = "USD"
            .Exchange = "SMART"
            .PrimaryExch = "ISLAND"
            .Strike = OptInfo.Strike
        End With

        Pending = True
        AppCommon.IBOM.AddBuyOrderToPending(Me)
    End Sub

    ''' <summary>
    ''' Shows a hidden form again in its saved position and switches it to preview mode, so a later
    ''' FillPrices no longer sends on its own. Being visible also stops tmrKillWait from closing it.
    ''' </summary>
    Friend Sub UnHide()
        On Error Resume Next
        MoveIntoPlace(mstrPosition)
        Me.Show()
        If Me.WindowState = FormWindowState.Minimized Then Me.WindowState = FormWindowState.Normal
        MoveIntoPlace(mstrPosition)
        If StartAsTopMost Then MakeTopMost(True)
        Me.BringToFront()
        If AppCommon.FirstMinute = False Then AppCommon.SetAppFocus(Me.Handle)
        Me.SetTopLevel(False)
        Me.SetTopLevel(True)
        Me.Activate()
        PreviewMode = True
    End Sub

    ''' <summary>
    ''' Counts down from 8: at 2 the warning background turns red, at 1 it returns to normal, and at
    ''' 0 the label hides and the timer stops.
    ''' </summary>
    Private Sub UpdateWarning()
        On Error Resume Next
        mintWarningCount -= 1
        Select Case mintWarningCount
            Case 2
                lblWarning.BackColor = AppCommon.GridBackRed
            Case 1
                lblWarning.BackColor = AppCommon.MyBackColor
            Case 0
                tmrErrorMsg.Enabled = False
                lblWarning.Visible = False
        End Select
    End Sub

    ''' <summary>
    ''' Any explicit price cancels a market order, so the typed or clicked price is the one used.
    ''' </summary>
    Friend Sub SetPrice(ByVal vsngPrice As Single)
        On Error Resume Next
        txtPrice.Text = FormatNumber(vsngPrice, 2, TriState.False, TriState.False, TriState.False)
        If MarketOrder Then SetMarketOrder(False)
    End Sub

    Friend Sub SetMarketOrder(ByVal vMarket As Boolean)
        On Error Resume Next
        chkMarket.Checked = vMarket
    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        On Error Resume Next
        Select Case m.Msg
            ' Menu-character messages are answered with AppCommon.TellWinProcIgnore instead of the
            ' default handling; all others pass to the base form.
            Case WM_MenuChar
                m.Result = AppCommon.TellWinProcIgnore
            Case Else
                MyBase.WndProc(m)
        End Select
    End Sub

    ''' <summary>
    ''' Saves the form's position into its slot before freeing the slot, so the next form in that
    ''' slot opens in the same place.
    ''' </summary>
    Private Sub frm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        On Error Resume Next
        Dim strPosition As String
        strPosition = libStrings.FormDimensionsToString(Me, False, True)
        tmrPaint.Enabled = False
        AppCommon.OSM.SetSlotB(MySlot, strPosition)
        AppCommon.OSM.FreeSlotB(MySlot)
        AppCommon.OSM.ClosingBuyForm(_FormID)
    End Sub

    Private Sub frm_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        On Error Resume Next
        Select Case e.KeyChar
            ' Escape closes the form.
            Case Chr(27)
                e.Handled = True
                Me.Close()
        End Select
    End Sub

    Private Sub frm_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        On Error Resume Next
        ' Keys AppCommon does not handle are checked for the ALT-Z flag, which moves the form to
        ' the top-left corner.
        e.Handled = AppCommon.ProcessKeystroke(e.KeyCode, e.Shift, e.Control, e.Alt, Me)
        If e.Handled = False Then
            If AppCommon.LastKeyALTZ Then ResetFormPosition()
        End If
    End Sub

    Private Sub frm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        lblStockPrice.Font = New Font(lblStockPrice.Font, FontStyle.Bold)

        picSettings.Top = 0
        picTopMostOff.Top = 0
        picTopMostOn.Top = 0

        lblStockPrice.Top = picSettings.Top
        lblStockPrice.Left = OptControl.Width
        picTopMostOff.Left = picSettings.Left - picTopMostOff.Width - 2
        picTopMostOn.Left = picTopMostOff.Left
    End Sub

    Private Sub tmrPaint_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrPaint.Tick
        On Error Resume Next
        tmrPaint.Enabled = False
        PaintOption()
    End Sub

    ''' <summary>
    ''' These handlers let the form be dragged by its background, the option panel, the call/put
    ''' pictures or the expiry label. The offset is measured relative to the control that got the
    ''' mouse-down.
    ''' </summary>
    Friend Sub MoveForm_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseDown, OptControl.MouseDown, picCall.MouseDown, picPut.MouseDown, lblExpiry.MouseDown
        If e.Button = MouseButtons.Left Then
            MoveForm = True
            Me.Cursor = Cursors.NoMove2D
            MoveForm_MousePosition = e.Location
        End If
    End Sub

    Friend Sub MoveForm_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseMove, OptControl.MouseMove, picCall.MouseMove, picPut.MouseMove, lblExpiry.MouseMove
        If MoveForm Then
            Me.Location = Me.Location + (e.Location - MoveForm_MousePosition)
        End If
    End Sub

    Friend Sub MoveForm_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseUp, OptControl.MouseUp, picCall.MouseUp, picPut.MouseUp, lblExpiry.MouseUp
        If e.Button = MouseButtons.Left Then
            MoveForm = False
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Each quote click copies that value into the price box when it is above 0.01, and SetPrice
    ''' clears the market order.
    ''' </summary>
    Private Sub OptControl_ClickAsk(ByVal Right As Boolean) Handles OptControl.ClickAsk
        On Error Resume Next
        If OPrice.Ask > 0.01 Then SetPrice(OPrice.Ask)
    End Sub

    Private Sub OptControl_ClickBid(ByVal Right As Boolean) Handles OptControl.ClickBid
        On Error Resume Next
        If OPrice.Bid > 0.01 Then SetPrice(OPrice.Bid)
    End Sub

    Private Sub OptControl_ClickHigh(ByVal Right As Boolean) Handles OptControl.ClickHigh
        On Error Resume Next
        If OPrice.HighToday > 0.01 Then SetPrice(OPrice.HighToday)
    End Sub

    Private Sub OptControl_ClickLast(ByVal Right As Boolean) Handles OptControl.ClickLast
        On Error Resume Next
        If OPrice.LastPrice > 0.01 Then SetPrice(OPrice.LastPrice)
    End Sub

    Private Sub OptControl_ClickLow(ByVal Right As Boolean) Handles OptControl.ClickLow
        On Error Resume Next
        If OPrice.LowToday > 0.01 Then SetPrice(OPrice.LowToday)
    End Sub

    Private Sub OptControl_ClickSpread(ByVal Right As Boolean) Handles OptControl.ClickSpread
        On Error Resume Next
        ' Uses the midpoint, e.g. a bid of 1.20 and an ask of 1.30 give 1.25; both sides must be
        ' above 0.01.
        If OPrice.Ask > 0.01 And OPrice.Bid > 0.01 Then SetPrice((OPrice.Ask + OPrice.Bid) * 0.5F)
    End Sub

    ''' <summary>
    ''' Retries a failed FillPrices with the remembered flags unless an order has already been
    ''' handed off.
    ''' </summary>
    Private Sub tmrReCalc_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrReCalc.Tick
        On Error Resume Next
        tmrReCalc.Enabled = False
        If Pending = False Then FillPrices(False, mblnCalcContract, mblnCalcPrice)
    End Sub

    ''' <summary>
    ''' Recalculates contracts at the typed price; picRecalcPrice recalculates the price and keeps
    ''' the contracts. Both start a fresh retry count.
    ''' </summary>
    Private Sub picRecalc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picRecalc.Click
        On Error Resume Next
        FillPrices(True, True, False)
    End Sub

    Private Sub picRecalcPrice_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picRecalcPrice.Click
        On Error Resume Next
        FillPrices(True, False, True)
    End Sub

    Private Sub picSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picSettings.Click
        On Error Resume Next
        frmBuySellSettings.Display(False)
    End Sub

    Private Sub picTopMostOff_Click(ByVal sender As Object, ByVal e As EventArgs) Handles picTopMostOff.Click
        On Error Resume Next
        MakeTopMost(True)
    End Sub

    Private Sub picTopMostOn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles picTopMostOn.Click
        On Error Resume Next
        MakeTopMost(False)
    End Sub

    Private Sub tmrErrorMsg_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrErrorMsg.Tick
        On Error Resume Next
        UpdateWarning()
    End Sub

    Private Sub cmdSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSend.Click
        On Error Resume Next
        SendOrder()
    End Sub

    ''' <summary>
    ''' Reads the text boxes into MyOrder with Val, so non-numeric text becomes 0. A missing price
    ''' fails only for limit orders with a bid above 0.01. Fewer than 1 contract always fails.
    ''' </summary>
    Private Function OrderIsValid() As Boolean
        On Error Resume Next
        MyOrder.Price = CSng(Val(txtPrice.Text))
        If MyOrder.Price < 0.01 And MarketOrder = False And MyOrder.OPrice.Bid > 0.01 Then
            PostWarning("Price not set.")
            txtPrice.Focus()
            Return False
        End If

        MyOrder.Contracts = CInt(Val(txtContracts.Text))
        If MyOrder.Contracts < 1 Then
            PostWarning("Missing #contracts")
            txtContracts.Focus()
            Return False
        End If

        Return True
    End Function

    Private Sub chk_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkMarket.CheckedChanged
        On Error Resume Next
        ' A market order hides the price box and shows the market label in its place.
        MarketOrder = chkMarket.Checked()
        txtPrice.Visible = Not MarketOrder
        lblMarket.Visible = MarketOrder
    End Sub

    Private Sub tmrKillWait_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrKillWait.Tick
        tmrKillWait.Enabled = False
        ' Only a form that was never unhidden after sending is closed, through CloseUp on the next
        ' paint.
        If Me.Visible = False Then CloseUp = True
    End Sub

    Private Sub cmbAccount_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbAccount.SelectedIndexChanged
        On Error Resume Next
        ' Ignores changes made while Display fills the list.
        If mblnLoading Then Exit Sub
        Account = cmbAccount.Text
    End Sub

    Private Sub lblStock_MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles lblStock.MouseClick
        On Error Resume Next
        ' A right-click sends the stock code to the mini view. A left-click changes the current
        ' stock only when it is a different one.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            AppCommon.SendStockCodeMini(StockCode)
        ElseIf e.Button = Windows.Forms.MouseButtons.Left Then
            If StockCode <> AppCommon.CurrentStockCode Then AppCommon.SendStockCodeChange(StockCode)
        End If

    End Sub

    ''' <summary>
    ''' Only dark-mode changes are acted on; other form events are ignored.
    ''' </summary>
    Public Sub AppFormEvent(eType As FormEventTypes) Implements IAppEventsInterface.AppFormEvent
        Select Case eType
            Case FormEventTypes.feDarkMode
                FixDarkMode()
        End Select
    End Sub

End Class
End Namespace
