' Shows a confirmation window for selling a held option position, with two send paths: a Close
' price and a separate Dump price that can be a market order. Display fills the window and starts
' tmrPaint, and each paint tick calls PaintOption, which redraws only what OPrice's change
' counters say is new and then re-arms the timer. FillPrices reads contracts held and suggested
' prices into MyOrder, and outside preview mode it sends the order as soon as a price and
' contracts exist. SendOrder validates the input, hides the form, fills IBOrder and IBContract,
' and queues the form with IBOM.AddCloseOrderToPending; in ALL mode SendAllOrders first queues one
' extra form for each further account holding the contract. If the form is still hidden 8 seconds
' after sending, tmrKillWait sets CloseUp and the next PaintOption saves its position, frees its
' slot and disposes it.
Namespace IB_Data_Feed
''' <summary>
''' Implements IAppEventsInterface so that application-wide dark-mode events reach AppFormEvent and
''' recolour the form.
''' </summary>
Friend Class frmCloseConfirm
    Implements IAppEventsInterface

#Region "MOVABLE FORM"
    ''' <summary>
    ''' True only between a left MouseDown and the matching MouseUp on the form, lblExpiry, picPut,
    ''' picCall or OptControl; while true, MouseMove drags the window.
    ''' </summary>
    Friend MoveForm As Boolean       'Declare variable.
    ''' <summary>
    ''' Mouse position at MouseDown, relative to the control that was pressed; MouseMove shifts the
    ''' form by the difference between this point and the current one.
    ''' </summary>
    Friend MoveForm_MousePosition As Point    'Declare variable.

#End Region

#Region "FIELDS"
    Friend StockCode As String
    Friend OptCode As String
    Friend OptInfo As OptionInfo
    Friend ConID As Integer
    ''' <summary>
    ''' Live price record for this option. Its LastGeneralData, LastDataTick and LastGreekData
    ''' counters are compared with the mintLast fields so that PaintOption redraws only the groups
    ''' that changed.
    ''' </summary>
    Friend OPrice As OptionPrice
    ''' <summary>
    ''' Holds the Price and Contracts that are sent. FillPrices fills them from held positions and
    ''' suggested prices, and OrderIsValid overwrites them from the text boxes just before sending.
    ''' </summary>
    Friend MyOrder As OrderInfo
    Friend IBOrder As IBApi.Order
    Friend IBContract As IBApi.Contract
    ''' <summary>
    ''' Position slot passed to OSM: Display reads the saved window dimensions from it, and closing
    ''' writes them back and frees it.
    ''' </summary>
    Friend MySlot As Integer
    ''' <summary>
    ''' True while the window waits for the user to confirm. False means FillPrices sends the order
    ''' by itself once a price and contracts are available; UnHide sets it back to True so a window
    ''' that was brought back never sends on its own.
    ''' </summary>
    Friend PreviewMode As Boolean = True
    ''' <summary>
    ''' Set by SendOrder before queueing. While it is set, FillPrices does not send automatically
    ''' and tmrReCalc skips its retry, so one form is not queued twice.
    ''' </summary>
    Friend Pending As Boolean
    ''' <summary>
    ''' Mirrors chkMarket and is written only in its CheckedChanged handler. SetMarketOrder changes
    ''' the checkbox, and the handler then updates this flag along with the visible controls.
    ''' </summary>
    Friend MarketOrder As Boolean
    Friend MarketOrderDump As Boolean
    Private _FormID As Integer
    ''' <summary>
    ''' True while Display fills the controls, so that selecting an account in code does not run
    ''' FillPrices through cmbAccount_SelectedIndexChanged. ExtraOrder sets it for the forms built
    ''' in SendAllOrders.
    ''' </summary>
    Private mblnLoading As Boolean
    Private mstrPosition As String
    ''' <summary>
    ''' Last OPrice.LastDataTick painted; a larger counter on OPrice means new bid, ask and last
    ''' data to show.
    ''' </summary>
    Private mintLastTick As Integer
    Private mintLastGeneral As Integer
    Private mintLastGreek As Integer
    Private mdatLastTrade As Date
    ''' <summary>
    ''' Age countdown for the last trade, set to 1200 when a newer trade time arrives and reduced by
    ''' one on each PaintOption call; its value drives the colour of OptControl.lLastTime.
    ''' </summary>
    Private mintLastTrade As Integer
    Private msngLastBid As Single
    ''' <summary>
    ''' True after a bid move has been coloured red or green, so that the next tick with no change
    ''' restores the normal colour once.
    ''' </summary>
    Private mblnBidChanging As Boolean
    Private msngLastAsk As Single
    ''' <summary>
    ''' Counts PaintOption calls while the market is open; the underlying price is re-checked on
    ''' every 4th call.
    ''' </summary>
    Private mintPriceCounter As Integer
    ''' <summary>
    ''' Last underlying stock price seen by PaintOption. CalcExitPrice uses it as the base for exit
    ''' prices, and setting it to 0 forces the next price check to repaint.
    ''' </summary>
    Private msngLastPrice As Single
    Private msngStrike As Single
    Private mblnCall As Boolean
    ''' <summary>
    ''' Current moneyness shown on OptControl; the background is repainted only when this flips or
    ''' mblnBackNotSet is true.
    ''' </summary>
    Private mblnInTheMoney As Boolean
    ''' <summary>
    ''' Forces the next price check to repaint the moneyness background; Display and the end of a
    ''' focus flash set it.
    ''' </summary>
    Private mblnBackNotSet As Boolean = True
    ''' <summary>
    ''' When true, the next PaintOption saves the window position, frees the slot, tells OSM the
    ''' form is closing and disposes it, instead of re-arming tmrPaint.
    ''' </summary>
    Friend CloseUp As Boolean
    Private mblnFocusMode As Boolean
    ''' <summary>
    ''' Steps left in the focus flash started by FocusOnMe; PaintOption reduces it by one on each
    ''' call and sets the colour at each step.
    ''' </summary>
    Private mintFocusCount As Integer
    ''' <summary>
    ''' Retries left before FillPrices gives up waiting for an option price; a FirstTime call sets
    ''' it to 8.
    ''' </summary>
    Private mintPriceCount As Integer
    ''' <summary>
    ''' Ticks left for the warning label; PostWarning sets it to 8 and UpdateWarning counts it down.
    ''' </summary>
    Private mintWarningCount As Integer
    Private msngLastAverageCost As Single
    ''' <summary>
    ''' Remember which parts the pending tmrReCalc retry should recompute, so a retry repeats the
    ''' same request that failed.
    ''' </summary>
    Private mblnCalcContract As Boolean = True
    Private mblnCalcPrice As Boolean = True
    Private msngDumpPrice As Single
    ''' <summary>
    ''' Mirrors chkALL when the account is an advisor account; in ALL mode SendOrder goes through
    ''' SendAllOrders.
    ''' </summary>
    Private mblnAllMode As Boolean
    Friend StartAsTopMost As Boolean
    ''' <summary>
    ''' True on the extra forms built by SendAllOrders; FormClosing then skips the OSM slot and
    ''' ClosingSellForm calls.
    ''' </summary>
    Friend OrderHolder As Boolean
    ''' <summary>
    ''' Account used for counts and orders. An empty value or "MIRINOR" means all accounts.
    ''' </summary>
    Friend Account As String

    ''' <summary>
    ''' Frees the icon handle returned by Bitmap.GetHicon once Display has cloned it into a managed
    ''' Icon.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("user32.dll")>
    Private Shared Function DestroyIcon(ByVal hIcon As IntPtr) As Boolean
    End Function

#End Region

#Region "PROPERTIES"
    Private mBuyMode As BuyModes
    ''' <summary>
    ''' Setting the mode sets both button captions and colours by call or put and makes IBOrder a
    ''' Sell. Close always uses a limit order with chkMarket cleared, and the dump checkbox follows
    ''' OMS.DumpAt; Dump takes its order type from OMS.DumpAt. OptInfo and IBOrder must be assigned
    ''' before this is set. SendOrder later replaces OrderType using the checkbox of the side being
    ''' sent.
    ''' </summary>
    Friend Property OrderMode() As BuyModes
        Get
            Return mBuyMode
        End Get
        Set(value As BuyModes)
            Select Case value
                Case BuyModes.Close
                    If OptInfo.IsCall Then
                        cmdSend.Text = "Close CALL"
                        cmdDump.Text = "Dump CALL"
                        cmdSend.BackColor = BuyBackGreen
                        cmdDump.BackColor = BuyBackGreen
                    Else
                        cmdSend.Text = "Close PUT"
                        cmdDump.Text = "Dump PUT"
                        cmdSend.BackColor = BuyBackRed
                        cmdDump.BackColor = BuyBackRed
                    End If
                    IBOrder.Action = "Sell"
                    IBOrder.OrderType = "LMT"
                    SetMarketOrder(False)
                    SetMarketOrderDump(OMS.DumpAt = OrderBuySellPricing.BSDMarket)
                Case BuyModes.Dump
                    If OptInfo.IsCall Then
                        cmdSend.Text = "Close CALL"
                        cmdDump.Text = "Dump CALL"
                        cmdSend.BackColor = BuyBackGreen
                        cmdDump.BackColor = BuyBackGreen
                    Else
                        cmdSend.Text = "Close PUT"
                        cmdDump.Text = "Dump PUT"
                        cmdSend.BackColor = BuyBackRed
                        cmdDump.BackColor = BuyBackRed
                    End If
                    IBOrder.Action = "Sell"
                    SetMarketOrder(False)
                    If OMS.DumpAt = OrderBuySellPricing.BSDMarket Then
                        IBOrder.OrderType = "MKT"
                        SetMarketOrderDump(True)
                    Else
                        IBOrder.OrderType = "LMT"
                        SetMarketOrderDump(False)
                    End If
            End Select
            mBuyMode = value
        End Set
    End Property

    ''' <summary>
    ''' Picks which price FillPrices sends when it sends by itself: Close sends txtPrice through
    ''' SendOrder(False), Dump sends txtPriceDump through SendOrder(True).
    ''' </summary>
    Friend Enum BuyModes
        Close = 0
        Dump = 1
    End Enum

    Friend Property OptionFormID() As Integer
        Get
            Return _FormID
        End Get
        Set(ByVal value As Integer)
            _FormID = value
        End Set
    End Property
#End Region

#Region "MAIN ROUTINES"

    ''' <summary>
    ''' Fills and positions the form. vblnResetPosition is passed to OSM.GetSlotC, vblnFillPrice
    ''' asks for FillPrices at the end, and vblnPreview decides whether the window is shown for
    ''' confirmation. Without preview the form stays hidden and FillPrices is forced, so the order
    ''' can go out with no user step. mblnLoading stays set for the whole fill so that combo box
    ''' events are ignored.
    ''' </summary>
    Friend Sub Display(ByVal vblnResetPosition As Boolean, ByVal vblnFillPrice As Boolean, ByVal vblnPreview As Boolean)
        On Error Resume Next

        mblnLoading = True      'Suspend change processing
        tmrKillWait.Enabled = False

        lblStock.Text = StockCode
        ConID = OPrice.ConID
        ' Pins the settings icon to the right edge of the client area; frm_Load later places the
        ' topmost icons relative to it.
        picSettings.Left = Me.ClientSize.Width - picSettings.Width
        OptControl.OptCode = OptCode
        OptControl.IsCall = OptInfo.IsCall
        ExpiryDateFormat()
        ' Keeps the dump button clear of the stock label, 4 pixels to its right, with its
        ' exit-price label 5 pixels inside the button.
        If cmdDump.Left < (lblStock.Left + lblStock.Width) Then
            cmdDump.Left = lblStock.Left + lblStock.Width + 4
            lblExitDump.Left = cmdDump.Left + 5
        End If
        lblExitPrice.Left = cmdSend.Left + 5
    
        If OptInfo.IsCall Then
            Text = "Exit " & StockCode & " " & OptInfo.StrikeString & " CALL"
            mblnCall = True
        Else
            Text = "Exit " & StockCode & " " & OptInfo.StrikeString & " PUT"
        End If
       
        If OPrice Is Nothing Then
            Close()
            Exit Sub
        End If


        'Account data
        cmbAccount.Visible = OMS.AdvisorAccount
        ' The account picker and ALL checkbox are used only for advisor accounts; otherwise
        ' Account is not changed here.
        If OMS.AdvisorAccount Then
            ' Index 0 is "MIRINOR", which the code treats the same as an empty Account, meaning
            ' all accounts. Any other saved account is selected by its text.
            cmbAccount.Items.Add("MIRINOR")
            cmbAccount.Items.AddRange(IBAM.AccountIdSplit)
            cmbAccount.SelectedIndex = 0
            If Account > "" Then
                If Account <> "MIRINOR" Then
                    cmbAccount.Text = Account
                End If
            End If
            chkALL.Visible = True
            ' An empty Account or "MIRINOR" starts in ALL mode.
            If Account = "" Or Account = "MIRINOR" Then chkALL.Checked = True
            SetAllStatus()
            If mblnAllMode Then UpdateAllCount()
        End If


        msngStrike = OptInfo.Strike
        If OptInfo.IsCall Then
            OptControl.lblCode.Text = FormatNumber(msngStrike, 2, False, False, False) & " CALL"
        Else
            OptControl.lblCode.Text = FormatNumber(msngStrike, 2, False, False, False) & " PUT"
        End If

        OptControl.Spread = -0.01
        OptControl.PriceSpread.Text = "starting-up"

        ' Default position, replaced by the saved slot dimensions when OSM returns a non-empty
        ' string.
        Me.Left = 0
        Me.Top = 200

        mstrPosition = OSM.GetSlotC(MySlot, vblnResetPosition)      'read in position for the form
        MoveIntoPlace(mstrPosition)
        'Set(Fill in most values)
        If OptInfo.IsCall Then
            picCall.Visible = True
            picPut.Visible = False
            mblnBackNotSet = True
            BackColor = SlightGreen
        Else
            picCall.Visible = False
            picPut.Visible = True
            ' Puts use the first image list entry as the window icon. The handle is destroyed
            ' after cloning so that the Icon does not depend on it.
            Dim hIcon As IntPtr = CType(imgList.Images(0), System.Drawing.Bitmap).GetHicon
            Me.Icon = CType(System.Drawing.Icon.FromHandle(hIcon).Clone(), System.Drawing.Icon)
            DestroyIcon(hIcon)
            mblnBackNotSet = True
            BackColor = SlightRed
        End If

        lblAveCostLabel.Top = picCall.Top
        lblAveCost.Top = lblAveCostLabel.Top + lblAveCostLabel.Height
        ' Centres the stock label on the send button vertically; for example, a button 30 high and
        ' a label 14 high place the label 8 pixels below the button top.
        lblStock.Top = cmdSend.Top + (cmdSend.Height - lblStock.Height) * 0.5F

        ' The preview path matches UnHide. Dimensions are applied again after Show and after
        ' restoring from minimized, so they apply to the visible window, and tmrSlow starts the
        ' periodic cost and exit-price refresh.
        If vblnPreview Then
            Me.Show()
            If Me.WindowState = FormWindowState.Minimized Then
                Me.WindowState = FormWindowState.Normal
            End If
            MoveIntoPlace(mstrPosition)
            If StartAsTopMost Then MakeTopMost(True)
            tmrSlow.Enabled = True
            UpdateAverageCost()
            Me.BringToFront()
            If Not FirstMinute Then SetAppFocus(Me.Handle)
            ' Toggling SetTopLevel, together with BringToFront and Activate, brings the window
            ' forward.
            Me.SetTopLevel(False)
            Me.SetTopLevel(True)
            PreviewMode = True
            Activate()
        Else
            PreviewMode = False
            ' Without preview, prices are always filled, since FillPrices is what sends the hidden
            ' order.
            vblnFillPrice = True
        End If

        ' tmrPaint works one shot at a time: its tick disables it and PaintOption re-enables it,
        ' so this starts the paint loop.
        tmrPaint.Interval = 250     'start painting
        tmrPaint.Enabled = True
        If vblnFillPrice Then
            FillPrices(True, True, True)
        End If

        mblnLoading = False
    End Sub

    Friend Sub BAMarkerChanged()
        On Error Resume Next
        OptControl.FixBidAskMarkers()
    End Sub

    Friend Sub ExtraCloseUp()
        On Error Resume Next
        Dispose()
    End Sub

    ''' <summary>
    ''' Prepares a form built by SendAllOrders: setting mblnLoading keeps account combo changes from
    ''' running FillPrices on it.
    ''' </summary>
    Friend Sub ExtraOrder()
        On Error Resume Next
        mblnLoading = True      'Suspend change processing
    End Sub

#End Region

#Region "FILLPRICES"

    ''' <summary>Fill Prices in controls</summary>
    Friend Sub FillPrices(ByVal FirstTime As Boolean, Optional ByVal blnContracts As Boolean = True, Optional ByVal blnPrice As Boolean = True)
        ' Works in three steps: contracts held, the dump price, then the sell price, followed by
        ' either an automatic send or a retry. With FirstTime the retry budget is 8, and each
        ' failed call with a price requested takes one from it and starts tmrReCalc; the call made
        ' when it reaches 0 posts "No Option Prices at this time." That gives up to 9 attempts.
        Dim intCount As Integer
        On Error Resume Next

        If FirstTime Then mintPriceCount = 8

        If blnContracts Then
            If OMS.AdvisorAccount Then
                ' A named advisor account counts only that account's contracts. An empty Account
                ' or "MIRINOR" counts all accounts.
                If Account > "" And Account <> "MIRINOR" Then
                    intCount = IBPM.ContractsHeld(MyOrder.OptCode, Account)
                Else
                    intCount = IBPM.ContractsHeld(MyOrder.OptCode, "")
                End If
            Else
                intCount = IBPM.ContractsHeld(MyOrder.OptCode, "")
            End If
            ' The held count overwrites both MyOrder.Contracts and the text box, replacing
            ' anything the user typed.
            MyOrder.Contracts = intCount
            txtContracts.Text = MyOrder.Contracts
            ' With nothing held no send can happen, so a hidden form is shown to make the warning
            ' visible.
            If MyOrder.Contracts = 0 Then
                If Not PreviewMode Then UnHide()
                PostWarning("Zero Contracts held.")
            End If
        End If

        If blnPrice = False Then Exit Sub

        ' The dump price is recalculated only while dump is not a market order. The dump step must
        ' run before SetSellValues, because both leave their result in the shared MyOrder.Price.
        If chkMarketDump.Checked = False Then
            If MyOrder.SetDumpValues = False Then
                'Price available - set as limit
                SetMarketOrderDump(False)
                txtPriceDump.Text = FormatNumber(MyOrder.Price, 2, False, False, False)
                ' The dump price is kept only when there is a live bid above 0.01.
                If MyOrder.OPrice.Bid > 0.01F Then
                    msngDumpPrice = MyOrder.Price
                End If
            Else
                'Price not available - set as MARKET
                SetMarketOrderDump(True)
            End If
        End If

        'Price
        MyOrder.SetSellValues()

        ' A send needs both a usable price and a live bid; for example, a price of 1.20 with a bid
        ' of 0 still counts as no price and goes to the retry branch.
        If MyOrder.Price >= 0.01F And MyOrder.OPrice.Bid > 0.01F Then
            SetMarketOrder(False)
            txtPrice.Text = FormatNumber(MyOrder.Price, 2, False, False, False)
            ' Sends by itself only when contracts are held, the form is not in preview and nothing
            ' was sent yet.
            If MyOrder.Contracts > 0 Then
                If (PreviewMode = False) Then
                    If Pending = False Then
                        'order ready to send BUY one now
                        If mBuyMode = BuyModes.Close Then
                            SendOrder(False)
                        Else
                            SendOrder(True)
                        End If
                    End If
                End If
            End If
        Else
            'no option price for this as yet - try again later
            If mintPriceCount = 0 Then
                If PreviewMode = False Then
                    UnHide()
                End If
                PostWarning("No Option Prices at this time.")
            Else
                mintPriceCount -= 1
                tmrReCalc.Enabled = True
                ' Saves which parts were requested so tmrReCalc_Tick repeats the same partial
                ' fill.
                mblnCalcContract = blnContracts
                mblnCalcPrice = blnPrice
            End If
        End If

    End Sub

    Private Sub FixDarkMode()
        On Error Resume Next
        OptControl.DarkModeChange()
        ' The form colours are set first, because most controls below copy the form's ForeColor
        ' and BackColor; the stock price keeps its own PriceColor.
        Me.ForeColor = MyForeColor
        Me.BackColor = MyBackColor
        lblStock.ForeColor = ForeColor
        lblStockPrice.ForeColor = PriceColor
        lblAll.ForeColor = ForeColor
        lblAveCost.ForeColor = ForeColor
        lblAveCostLabel.ForeColor = ForeColor
        lblExitDump.ForeColor = ForeColor
        lblExitPrice.ForeColor = ForeColor
        lblPrice.ForeColor = ForeColor
        lblExpiry.ForeColor = ForeColor
        lblQty.ForeColor = ForeColor
        lblMarket.ForeColor = ForeColor
        lblMarketDump.ForeColor = ForeColor
        lblWarning.ForeColor = ForeColor
        cmbAccount.ForeColor = ForeColor
        cmbAccount.BackColor = BackColor
        txtPrice.ForeColor = ForeColor
        txtPrice.BackColor = BackColor
        txtPriceDump.ForeColor = ForeColor
        txtPriceDump.BackColor = BackColor
        txtContracts.ForeColor = ForeColor
        txtContracts.BackColor = BackColor
        chkMarket.ForeColor = ForeColor
        chkMarket.BackColor = BackColor
        chkMarketDump.ForeColor = ForeColor
        chkMarketDump.BackColor = BackColor
        chkALL.ForeColor = ForeColor
        chkALL.BackColor = BackColor
    End Sub

    ''' <summary>
    ''' Shows expiry as calendar days from MarketTime's date. For example, 0 gives a bold red "Exp
    ''' Today", 1 a red "Exp Tomorrow", 3 gives "3 Days", and 7 or more shows the short date. A
    ''' negative count leaves the label unchanged.
    ''' </summary>
    Private Sub ExpiryDateFormat()
        On Error Resume Next
        Dim intDays As Integer
        intDays = (OptInfo.ExpiryDate - MarketTime.Date).Days
        Select Case intDays
            Case Is < 0
                Exit Sub ' error - should not happen!
            Case 0
                lblExpiry.Text = "Exp Today"
                lblExpiry.ForeColor = GridTextRed
                lblExpiry.Font = New Font(lblExpiry.Font, FontStyle.Bold)
            Case 1
                lblExpiry.Text = "Exp Tomorrow"
                lblExpiry.ForeColor = GridTextRed
            Case Is < 7
                lblExpiry.Text = intDays & " Days"
            Case Else
                lblExpiry.Text = FormatDateTime(OptInfo.ExpiryDate, DateFormat.ShortDate)
        End Select
    End Sub

    ''' <summary>
    ''' In ALL mode the account picker and contract box are hidden and lblAll shows the combined
    ''' count instead; for non-advisor accounts nothing changes.
    ''' </summary>
    Private Sub SetAllStatus()
        On Error Resume Next
        If OMS.AdvisorAccount Then
            mblnAllMode = chkALL.Checked
            cmbAccount.Visible = Not mblnAllMode
            lblAll.Visible = mblnAllMode
            txtContracts.Visible = Not mblnAllMode
        End If
    End Sub

    ''' <summary>
    ''' Counts contracts held for ConID across all accounts, since the account argument is empty.
    ''' </summary>
    Private Sub UpdateAllCount()
        On Error Resume Next
        Dim intCount As Integer
        intCount = IBPM.ContractsHeld(ConID, "")
        lblAll.Text = intCount & " ALL"
    End Sub

#End Region

#Region "FOCUS"
    ''' <summary>
    ''' Starts a 3-step colour flash that PaintOption runs down: 2 shows light blue, 1 beige, and 0
    ''' restores the normal colour and forces the moneyness background to repaint. A call while a
    ''' flash is already running also moves the window back to (0, 200). Each call widens the form
    ''' by 2 pixels.
    ''' </summary>
    Friend Sub FocusOnMe()
        On Error Resume Next
        Me.Focus()
        mblnFocusMode = True
        If mintFocusCount = 0 Then
            mintFocusCount += 3
            Me.Width += 2
        Else
            Me.Left = 0
            Me.Top = 200
            mintFocusCount = 3
            Me.Width += 2
        End If
        OptControl.BackColor = System.Drawing.Color.Beige
    End Sub

#End Region

#Region "PAINTING"
    ''' <summary>
    ''' Gets the underlying price from TM, falling back to BM when TM gives less than 0.01. The
    ''' label is rewritten only when the price differs from msngLastPrice. The price is returned
    ''' even when it is not usable, so the caller filters it, and msngLastPrice is left for
    ''' PaintOption to update.
    ''' </summary>
    Private Function LastPriceChanged() As Single
        Dim sngPrice As Single
        On Error Resume Next
        'Price of underlying stock
        sngPrice = TM.LastTickPrice(StockCode)
        If sngPrice < 0.01F Then
            sngPrice = BM.LastRTBPrice(StockCode)
        End If
        If sngPrice > 0.01F Then
            If msngLastPrice <> sngPrice Then
                'Update stock price
                lblStockPrice.Text = StockCode & " $" & FormatNumber(sngPrice, 2, False, False, False)
            End If
        End If

        Return sngPrice
    End Function

    ''' <summary>
    ''' Swaps the on/off icons and sets TopMost. Clearing StartAsTopMost means a later UnHide does
    ''' not force topmost again after the user changed it.
    ''' </summary>
    Private Sub MakeTopMost(ByVal vState As Boolean)
        On Error Resume Next
        picTopMostOff.Visible = Not vState
        picTopMostOn.Visible = vState
        TopMost = vState
        StartAsTopMost = False
    End Sub

    ''' <summary>
    ''' An empty dimension string leaves the window where it is.
    ''' </summary>
    Private Sub MoveIntoPlace(ByVal Value As String)
        On Error Resume Next
        If Len(Value) > 0 Then
            FormDimensionsFromString(Me, Value)
        End If
    End Sub

    ''' <summary>
    ''' Runs once per paint tick. It ages the last-trade colour, checks the underlying price every
    ''' 4th call, and repaints the general, tick and greek groups whose OPrice counters moved. It
    ''' then either closes the form through CloseUp or runs the focus flash and re-arms tmrPaint.
    ''' </summary>
    Private Sub PaintOption()
        Dim sngPrice As Single
        Dim blnChanged As Boolean
        Dim blnMarkerChange As Boolean
        On Error Resume Next
        ' A newer trade time restarts the age countdown at 1200; on this same call the 1200 case
        ' clears the colour to transparent.
        If mdatLastTrade < OPrice.LastTradeTime Then
            OptControl.LastTime = OPrice.LastTradeTime
            mintLastTrade = 20 * 60     '20 mins
            mdatLastTrade = OPrice.LastTradeTime
        End If
        ' Colour changes happen only at exact counts: 480 marks the trade as getting old and 1 as
        ' old. After the count reaches 0 the colour stays as it is until a newer trade arrives.
        If mintLastTrade > 0 Then
            Select Case mintLastTrade
                Case 8 * 60     '8 mins
                    OptControl.lLastTime.BackColor = TimeGettingOldBack
                Case 1      '1 second
                    'set back color
                    OptControl.lLastTime.BackColor = TimeOLDBack
                Case 20 * 60    '20 mins
                    'set back color
                    OptControl.lLastTime.BackColor = System.Drawing.Color.Transparent
            End Select
            mintLastTrade -= 1
        End If

        If MarketOpen = True Then
            mintPriceCounter += 1
            ' Counts 1, 2, 3, 4, so the check runs on the 4th call. The end of a focus flash sets
            ' the count to 4 so the next call checks at once.
            If mintPriceCounter > 3 Then
                mintPriceCounter = 0

                'Price of underlying stock
                sngPrice = LastPriceChanged()
                ' A call is in the money when the stock is above the strike, and a put when it is
                ' at or below it. For example, with a strike of 50, a stock at 52 paints a call
                ' green and a put out of the money; at exactly 50 the call is out of the money and
                ' the put is in the money.
                If msngLastPrice <> sngPrice And sngPrice > 0.01F Then
                    If mblnCall Then
                        If sngPrice > msngStrike Then
                            If mblnInTheMoney = False Or mblnBackNotSet Then
                                If DarkMode Then
                                    OptControl.BackColor = BlackGreen
                                Else
                                    OptControl.BackColor = SlightGreen
                                End If
                                mblnInTheMoney = True
                                mblnBackNotSet = False
                            End If
                        Else
                            If mblnInTheMoney Or mblnBackNotSet Then
                                If DarkMode Then
                                    OptControl.BackColor = OTMDarkCallColor
                                Else
                                    OptControl.BackColor = OTMCallColor
                                End If
                                mblnInTheMoney = False
                                mblnBackNotSet = False
                            End If
                        End If
                    Else
                        If sngPrice > msngStrike Then
                            If mblnInTheMoney Or mblnBackNotSet Then
                                If DarkMode Then
                                    OptControl.BackColor = OTMDarkPutColor
                                Else
                                    OptControl.BackColor = OTMPutColor
                                End If
                                mblnInTheMoney = False
                                mblnBackNotSet = False
                            End If
                        Else
                            If mblnInTheMoney = False Or mblnBackNotSet Then
                                If DarkMode Then
                                    OptControl.BackColor = BlackRed
                                Else
                                    OptControl.BackColor = SlightRed
                                End If

                                mblnInTheMoney = True
                                mblnBackNotSet = False
                            End If
                        End If
                    End If
                    msngLastPrice = sngPrice
                    ' Exit prices depend on the stock price just stored, so they are refreshed
                    ' only when it changes.
                    UpdateExitStockPrices()
                End If
            End If
        Else
            lblStockPrice.Text = "Market Closed"
        End If

        If mintLastGeneral < OPrice.LastGeneralData Then
            With OptInfo
                If OptionListVisible Then
                    ' When open interest crosses 500, the option list repaints if it shows this
                    ' stock. The old value in OptInfo must be compared before it is overwritten
                    ' below.
                    If .OInt < 500 And OPrice.OInt >= 500 Then
                        If OPrice.StockCode = CurrentStockCode Then
                            frmOptionList.RequestRepaintSoon()
                        End If
                    End If
                End If
                .OInt = OPrice.OInt
                .HighToday = OPrice.HighToday
                .LowToday = OPrice.LowToday
                ' A zero volume update keeps the last known volume in OptInfo.
                If OPrice.VolumeToday > 0 Then
                    .VolumeToday = OPrice.VolumeToday
                End If
            End With
            OptControl.HighPrice.Text = "$" & FormatNumber(OPrice.HighToday, 2, Microsoft.VisualBasic.TriState.True, False, False)
            OptControl.LowPrice.Text = "$" & FormatNumber(OPrice.LowToday, 2, Microsoft.VisualBasic.TriState.True, False, False)
            OptControl.OInt = OPrice.OInt
            OptControl.VolumeToday = OPrice.VolumeToday

            blnChanged = True
            OPrice.LastPainted = OPrice.LastGeneralData
            mintLastGeneral = OPrice.LastGeneralData
        End If

        If mintLastTick < OPrice.LastDataTick Then
            blnMarkerChange = OptionBidAskMarkers
            OptControl.AskPrice = OPrice.Ask
            OptControl.AskSize = OPrice.AskSize
            OptControl.BidPrice = OPrice.Bid
            OptControl.BidSize = OPrice.BidSize
            ' A falling bid is coloured red and a rising one green; the first unchanged tick after
            ' a move restores the normal colour.
            If msngLastBid > OPrice.Bid Then
                mblnBidChanging = True
                OptControl.lBidPrice.ForeColor = GridTextRed
            ElseIf msngLastBid < OPrice.Bid Then
                mblnBidChanging = True
                OptControl.lBidPrice.ForeColor = GridTextGreen
            ElseIf mblnBidChanging Then
                OptControl.lBidPrice.ForeColor = MyForeColor
                mblnBidChanging = False
            End If
            msngLastBid = OPrice.Bid
            msngLastAsk = OPrice.Ask
            OptControl.LastPrice = OPrice.LastPrice
            OptControl.Spread = OPrice.Spread

            blnChanged = True
            OPrice.LastPainted = OPrice.LastDataTick
            mintLastTick = OPrice.LastDataTick
        End If

        If blnChanged Then
            ' The skull test runs only after a general or tick update painted something.
            If OptControl.SkullTestNeeded Then OptControl.SkullTest()
        End If

        ' Greeks are painted only while the market is open. Otherwise the counter is not advanced,
        ' so the latest greeks are painted once it opens. Delta is shown as an absolute
        ' percentage; for example, -0.45 shows as 45.
        If mintLastGreek < OPrice.LastGreekData Then
            If MarketOpen Then
                OptInfo.Delta = OPrice.Delta
                OptInfo.ImpVol = OPrice.ImpVol
                'DELTA CHANGES
                OptControl.lDelta.Text = FormatNumber(Math.Abs(OPrice.Delta) * 100.0F, 0, False, False, False)
                If OPrice.ImpVol > 0 Then OptControl.ImpliedVolatility = OPrice.ImpVol
                OPrice.LastPainted = OPrice.LastGreekData
                mintLastGreek = OPrice.LastGreekData
            End If
        End If

        ' On the close path tmrPaint is not re-enabled, so painting stops and the form disposes
        ' itself after saving its slot.
        If CloseUp Then
            Dim strDimensions As String
            strDimensions = FormDimensionsToString(Me, False, True)
            OSM.SetSlotC(MySlot, strDimensions)
            OSM.FreeSlotC(MySlot)
            OSM.ClosingSellForm(_FormID)
            Dispose()
        Else
            'Display other messages
            If OptionWaitCount > 0 Then
                If MarketOpen Then
                    OptControl.PriceSpread.Text = OptionWaitCount.ToString & " second delay"
                Else
                    OptControl.PriceSpread.Text = "Market Closed"
                End If
            End If
            If blnMarkerChange Then OptControl.FixBidAskMarkers()

            If mblnFocusMode Then
                mintFocusCount -= 1
                Select Case mintFocusCount
                    Case 0
                        mblnFocusMode = False
                        OptControl.BackColor = MyBackColor
                        mblnBackNotSet = True
                        mintPriceCounter = 4    'reset ready for the next change
                        msngLastPrice = 0
                    Case 1
                        OptControl.BackColor = Color.Beige
                    Case 2
                        OptControl.BackColor = Color.LightBlue
                End Select
            End If
            ' Re-arms the one-shot paint timer for the next cycle.
            tmrPaint.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Counts down the 8 ticks set by PostWarning: ticks at 7 down to 3 keep the warning colour, 2
    ''' turns it red, 1 restores the normal colour, and 0 hides the label and stops the timer.
    ''' </summary>
    Private Sub UpdateWarning()
        On Error Resume Next
        mintWarningCount -= 1
        Select Case mintWarningCount
            Case 2
                lblWarning.BackColor = GridBackRed

            Case 1
                lblWarning.BackColor = MyBackColor
            Case 0
                tmrErrorMsg.Enabled = False
                lblWarning.Visible = False
        End Select
    End Sub

    ''' <summary>
    ''' Moves the window to the screen corner; frm_KeyUp uses it for ALT-Z.
    ''' </summary>
    Private Sub ResetFormPosition()
        On Error Resume Next
        Me.Left = 0
        Me.Top = 0
    End Sub

    ''' <summary>
    ''' vblnDump chooses the dump or close price box. A market checkbox that is set gets cleared so
    ''' the typed price box becomes visible again, and the exit-price labels are recalculated for
    ''' the new price.
    ''' </summary>
    Friend Sub SetPrice(ByVal vsngPrice As Single, ByVal vblnDump As Boolean)
        On Error Resume Next
        If vblnDump Then
            txtPriceDump.Text = FormatNumber(vsngPrice, 2, False, False, False)
            If MarketOrderDump Then
                SetMarketOrderDump(False)    ' this will display the price
            End If
        Else
            txtPrice.Text = FormatNumber(vsngPrice, 2, False, False, False)
            If MarketOrder Then
                SetMarketOrder(False)    ' this will display the price
            End If
        End If
        UpdateExitStockPrices()
    End Sub

    ''' <summary>
    ''' Only the checkbox is set here; its CheckedChanged handler updates MarketOrder and swaps the
    ''' price box and Market label.
    ''' </summary>
    Friend Sub SetMarketOrder(ByVal vMarket As Boolean)
        On Error Resume Next
        chkMarket.Checked = vMarket
    End Sub

    Friend Sub SetMarketOrderDump(ByVal vMarket As Boolean)
        On Error Resume Next
        chkMarketDump.Checked = vMarket
    End Sub
#End Region

#Region "ERRORS"
    ''' <summary>
    ''' A new warning restarts the 8-tick countdown in full, even when an earlier warning is still
    ''' showing.
    ''' </summary>
    Friend Sub PostWarning(ByVal vstrMessage As String)
        On Error Resume Next
        tmrErrorMsg.Enabled = True
        mintWarningCount = 8
        lblWarning.Text = vstrMessage
        lblWarning.Left = picPut.Left
        lblWarning.BackColor = MyWarningBackColor
        lblWarning.Visible = True
    End Sub
#End Region

#Region "SENDING ORDER"
    ''' <summary>
    ''' Walks all positions for ConID with a positive holding. The first such account reuses this
    ''' form's Account and quantity; each later account gets a new hidden form with the same limit
    ''' price, action and order type, its own account and quantity, and the key suffix ".2", ".3"
    ''' and so on. For example, with holdings A 5, B 3, C 0, this form sells 5 for A, a new form
    ''' sells 3 for B with key "K.2", C is skipped, and this form is queued last.
    ''' </summary>
    Private Sub SendAllOrders(ByVal vblnDump As Boolean)
        On Error Resume Next

        Dim objOption As frmCloseConfirm
        Dim intPosition As Integer   'loop for number of accounts with some of this stock/contract


        Dim oP As OnePosition
        Dim cHeld As Integer = 0

        For Each oP In IBPM.dataList
            If oP.ConID = ConID Then
                cHeld = oP.pos
                If cHeld > 0 Then
                    intPosition += 1
                    If intPosition = 1 Then
                        'handle first account
                        Account = oP.account 'save account name
                        ' Replaces the quantity SendOrder took from the text box with this
                        ' account's actual holding.
                        IBOrder.TotalQuantity = cHeld
                    Else
                        'create SELL ORDER
                        objOption = New frmCloseConfirm
                        ' Must run before the new form is filled so its loading flag is already
                        ' set.
                        objOption.ExtraOrder()      'turn off other dialog windows
                        objOption.OrderHolder = True
                        objOption.Account = oP.account
                        objOption.MyOrder = New OrderInfo With {.OPrice = OPrice}
                        objOption.MyOrder.CopyFromOPrice()
                        objOption.MyOrder.Key = MyOrder.Key & "." & intPosition.ToString
                        objOption.OptInfo = New OptionInfo
                        With objOption.OptInfo
                            .ConId = ConID
                            .Strike = OptInfo.Strike
                            .OptCode = OptInfo.OptCode
                            .IsCall = OptInfo.IsCall
                        End With
                        objOption.IBContract = New IBApi.Contract
                        With objOption.IBContract
                            .ConId = ConID
                            .Symbol = StockCode
                            .LocalSymbol = OptCode
                            .SecType = "OPT"
                            .Currency = "USD"
                            .Exchange = "SMART"
                            .PrimaryExch = "ISLAND"
                            .Strike = OptInfo.Strike
                        End With
                        objOption.IBOrder = New IBApi.Order
                        With objOption.IBOrder
                            'value would vary with fixed or dynamic price
                            .Tif = "Day"
                            .OutsideRth = False
                            .Transmit = Not OMS.Confirm
                            .TotalQuantity = cHeld

                            ' Copies the order settings from this form's IBOrder, which SendOrder
                            ' fills completely before it calls this routine.
                            .LmtPrice = IBOrder.LmtPrice
                            .Action = IBOrder.Action
                            .OrderType = IBOrder.OrderType
                            .FaProfile = vbNullString
                            .Account = oP.account
                        End With

                        IBOM.AddCloseOrderToPending(objOption)

                    End If
                End If
            End If
        Next oP

        IBOM.AddCloseOrderToPending(Me)


    End Sub

    ''' <summary>
    ''' Validation writes the typed price and contract count into MyOrder, and only then is the
    ''' order built. The form is hidden and the kill timer started before queueing, so a queued form
    ''' disappears and later closes unless UnHide shows it again.
    ''' </summary>
    Private Sub SendOrder(ByVal vblnDump As Boolean)
        On Error Resume Next
        'send order to IB using messager

        If OrderIsValid(vblnDump) = False Then Exit Sub

        ' After 8000 ms tmrKillWait closes the form, but only if it is still hidden. A window
        ' brought back by UnHide survives.
        tmrKillWait.Interval = 8000
        tmrKillWait.Enabled = True
        tmrSlow.Enabled = False

        Me.Hide()

        IBOrder.Tif = "Day"
        IBOrder.OutsideRth = False
        IBOrder.Transmit = Not OMS.Confirm
        IBOrder.TotalQuantity = MyOrder.Contracts
        ' SPX prices go through IBOM.RoundPriceForSPX before MyOrder.Price is copied into the
        ' limit price.
        If OPrice.StockCode = "SPX" Then
            IBOM.RoundPriceForSPX(MyOrder.Price)
        End If
        IBOrder.LmtPrice = CStr(MyOrder.Price)
        ' Order type comes from the market checkbox of the side being sent, replacing what OrderMode set.
        If If(vblnDump, MarketOrderDump, MarketOrder) Then
            IBOrder.OrderType = "MKT"
        Else
            IBOrder.OrderType = "LMT"
        End If


        With IBContract
            .ConId = ConID
            .Symbol = StockCode
            .LocalSymbol = OptCode
            .SecType = "OPT"
            .Currency = "USD"
            .Exchange = "SMART"
            .PrimaryExch = "ISLAND"
            .Strike = OptInfo.Strike
        End With

        ' Pending is set before queueing so that FillPrices and tmrReCalc cannot send this form
        ' again.
        Pending = True
        If mblnAllMode Then
            SendAllOrders(vblnDump)
        Else
            IBOM.AddCloseOrderToPending(Me)
        End If

    End Sub
#End Region

#Region "UNHIDE"
    ''' <summary>
    ''' Shows the form again for the user to confirm. Because the form becomes visible, a running
    ''' tmrKillWait no longer closes it, and PreviewMode keeps FillPrices from sending it by itself.
    ''' </summary>
    Friend Sub UnHide()
        On Error Resume Next
        MoveIntoPlace(mstrPosition)
        Me.Show()
        If Me.WindowState = FormWindowState.Minimized Then
            Me.WindowState = FormWindowState.Normal
        End If
        MoveIntoPlace(mstrPosition)
        Me.BringToFront()
        If Not FirstMinute Then SetAppFocus(Me.Handle)
        Me.SetTopLevel(False)
        Me.SetTopLevel(True)
        Activate()
        PreviewMode = True
        If StartAsTopMost Then MakeTopMost(True)
        tmrSlow.Enabled = True
        UpdateAverageCost()
    End Sub
#End Region

#Region "AVERAGE COST"

    ''' <summary>
    ''' Average cost from IBPM divided by 100; for example, 250 shows as "$2.50". At 0.001 or below
    ''' the label is cleared, which also stops its click from setting a price.
    ''' </summary>
    Private Sub UpdateAverageCost()
        On Error Resume Next

        msngLastAverageCost = IBPM.AverageCost(ConID, "") / 100.0
        If msngLastAverageCost > 0.001F Then
            lblAveCost.Text = "$" & FormatNumber(msngLastAverageCost, 2)
        Else
            lblAveCost.Text = ""

        End If
    End Sub

#End Region

#Region "UPDATE EXIT PRICE"

    ''' <summary>
    ''' For each side not set to market with a numeric price, shows the stock price at which the
    ''' option would reach that price, followed by its distance from the current stock price. The
    ''' label is blank when CalcExitPrice gives 0.01 or less.
    ''' </summary>
    Private Sub UpdateExitStockPrices()
        Dim sngExit As Single
        Dim sngStockExit As Single
        On Error Resume Next

        If MarketOrderDump = False Then
            If IsNumeric(txtPriceDump.Text) Then
                'valid
                sngExit = txtPriceDump.Text
                sngStockExit = CalcExitPrice(sngExit)
                'Option decreases in value as the stock price rises.
                Dim sngDiff As Single
                ' For example, a call with the stock at 100, bid 2.00, delta 0.5 and target 2.50
                ' gives an exit of 101, shown as "101.00  -1.00". A put with delta -0.5 and the
                ' same numbers gives 99, and the difference of 1 is negated to -1.00.
                sngDiff = msngLastPrice - sngStockExit
                If mblnCall = False Then sngDiff = -sngDiff
                If sngStockExit > 0.01F Then
                    lblExitDump.Text = FormatNumber(sngStockExit, 2, False, False, False) & "  " & FormatNumber(sngDiff, 2, False, False, False)
                Else
                    lblExitDump.Text = ""
                End If
            Else
                'empty
                lblExitDump.Text = ""
            End If
        End If

        If MarketOrder = False Then
            If IsNumeric(txtPrice.Text) Then
                'valid
                sngExit = txtPrice.Text
                'msngLastPrice is option price
                'OPrice.Delta (per option/call) is the change in option price for a $1 move in the stock
                sngStockExit = CalcExitPrice(sngExit)
                'Option decreases in value as the stock price rises.
                'mblnCall SHOULD work on everything
                Dim sngDiff As Single
                sngDiff = msngLastPrice - sngStockExit
                If mblnCall = False Then sngDiff = -sngDiff
                If sngStockExit > 0.01F Then
                    lblExitPrice.Text = FormatNumber(sngStockExit, 2, False, False, False) & "  " & FormatNumber(sngDiff, 2, False, False, False)
                Else
                    lblExitPrice.Text = ""
                End If
            Else
                'empty
                lblExitPrice.Text = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' Assumes a straight-line move: stock exit = stock + (target option price - last bid) / delta,
    ''' with the last bid as the current option price. It returns 0 when the delta is within ±0.01,
    ''' or when its sign does not match the type (positive for calls, negative for puts).
    ''' </summary>
    Private Function CalcExitPrice(ByVal vsngOptExit As Single) As Single
        Dim sngStockExit As Single

        If OptInfo.Delta > 0.01F Then
            Dim cDelta As Single
            cDelta = OptInfo.Delta
            If mblnCall Then sngStockExit = msngLastPrice + (vsngOptExit - msngLastBid) / cDelta
        ElseIf OptInfo.Delta < -0.01F Then
            Dim cDelta As Single
            cDelta = OptInfo.Delta
            If mblnCall = False Then
                sngStockExit = msngLastPrice + (vsngOptExit - msngLastBid) / cDelta
            End If
        End If

        Return sngStockExit

    End Function

#End Region

#Region "STATUS CHANGE"

    ''' <summary>
    ''' WM_MENUCHAR is answered with TellWinProcIgnore and never reaches the base window procedure.
    ''' Every other message passes through.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As Message)
        On Error Resume Next
        Select Case m.Msg
            Case WM_MenuChar
                m.Result = TellWinProcIgnore
                Exit Sub
        End Select
        MyBase.WndProc(m)
    End Sub

#End Region

#Region "FORM LOAD/CLOSE"
    Private Sub frm_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        On Error Resume Next
        Dim strDimensions As String
       
        ' Dimensions are read first, and painting is stopped so PaintOption does not run during
        ' close.
        strDimensions = FormDimensionsToString(Me, False, True)
        tmrPaint.Enabled = False
        ' Extra forms from SendAllOrders skip the slot bookkeeping, which belongs to the form
        ' holding MySlot.
        If OrderHolder = False Then
            OSM.SetSlotC(MySlot, strDimensions)
            OSM.FreeSlotC(MySlot)
            OSM.ClosingSellForm(_FormID)
        End If

    End Sub

    Private Sub frm_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        On Error Resume Next
        Select Case e.KeyChar
            ' Escape closes the form, which saves its position through FormClosing.
            Case = vbEsc
                e.Handled = True
                Close()
        End Select
    End Sub

    Private Sub frm_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        On Error Resume Next
        ' Shared key handling runs first; only keys it does not handle can trigger the ALT-Z
        ' position reset.
        e.Handled = ProcessKeystroke(CShort(e.KeyCode), e.Shift, e.Control, e.Alt, Me)
        If e.Handled = False Then
            If LastKeyALTZ Then
                ResetFormPosition()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Lays out the top strip: the settings and topmost icons sit at the top edge, the stock price
    ''' sits right of OptControl, and the topmost icons sit 2 pixels left of the settings icon. This
    ''' relies on Display having placed picSettings before the first Show.
    ''' </summary>
    Private Sub frm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblStockPrice.Font = New Font(lblStockPrice.Font, FontStyle.Bold)
        picSettings.Top = 0
        picTopMostOff.Top = 0
        picTopMostOn.Top = 0
        lblStockPrice.Top = picSettings.Top
        lblStockPrice.Left = OptControl.Width
        picTopMostOff.Left = picSettings.Left - picTopMostOff.Width - 2
        picTopMostOn.Left = picTopMostOff.Left
        FixDarkMode()
    End Sub
#End Region

#Region "EVENTS"

    Private Sub tmrPaint_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrPaint.Tick
        On Error Resume Next
        ' The timer is disabled before painting so ticks cannot overlap; PaintOption turns it back
        ' on.
        tmrPaint.Enabled = False
        PaintOption()
    End Sub

    Friend Sub MoveForm_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown, lblExpiry.MouseDown, picPut.MouseDown, picCall.MouseDown, OptControl.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Left Then
            MoveForm = True
            Me.Cursor = Cursors.NoMove2D
            'Store the current location of mouse.
            MoveForm_MousePosition = e.Location
        End If
    End Sub

    Friend Sub MoveForm_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove, lblExpiry.MouseMove, picPut.MouseMove, picCall.MouseMove, OptControl.MouseMove
        If MoveForm Then
            'If we should move this form...
            'Move our form to the start location plus move distance.
            Me.Location = Me.Location + (e.Location - MoveForm_MousePosition)
        End If
    End Sub


    Friend Sub MoveForm_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp, lblExpiry.MouseUp, picPut.MouseUp, picCall.MouseUp, OptControl.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Left Then
            MoveForm = False
            Me.Cursor = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Right says whether the click sets the dump price or the close price; prices of 0.01 or less
    ''' are ignored, here and in the other click handlers.
    ''' </summary>
    Private Sub OptControl_ClickAsk(ByVal Right As Boolean) Handles OptControl.ClickAsk
        On Error Resume Next
        If OPrice.Ask > 0.01F Then SetPrice(OPrice.Ask, Right)
    End Sub

    Private Sub OptControl_ClickBid(ByVal Right As Boolean) Handles OptControl.ClickBid
        On Error Resume Next
        If OPrice.Bid > 0.01F Then SetPrice(OPrice.Bid, Right)
    End Sub

    Private Sub OptControl_ClickHigh(ByVal Right As Boolean) Handles OptControl.ClickHigh
        On Error Resume Next
        If OPrice.HighToday > 0.01F Then SetPrice(OPrice.HighToday, Right)
    End Sub

    Private Sub OptControl_ClickLast(ByVal Right As Boolean) Handles OptControl.ClickLast
        On Error Resume Next
        If OPrice.LastPrice > 0.01F Then SetPrice(OPrice.LastPrice, Right)
    End Sub

    Private Sub OptControl_ClickLow(ByVal Right As Boolean) Handles OptControl.ClickLow
        On Error Resume Next
        If OPrice.LowToday > 0.01F Then SetPrice(OPrice.LowToday, Right)
    End Sub

    Private Sub OptControl_ClickSpread(ByVal Right As Boolean) Handles OptControl.ClickSpread
        On Error Resume Next
        ' Uses the midpoint; for example, ask 2.10 and bid 2.00 set 2.05.
        If OPrice.Ask > 0.01F And OPrice.Bid > 0.01F Then SetPrice((OPrice.Ask + OPrice.Bid) * 0.5F, Right)
    End Sub
#End Region

#Region "BUTTON CLICKS"
    Private Sub tmrReCalc_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrReCalc.Tick
        On Error Resume Next
        ' One-shot retry from FillPrices, skipped if the order has already been sent.
        tmrReCalc.Enabled = False
        If Not Pending Then FillPrices(False, mblnCalcContract, mblnCalcPrice)
    End Sub

    Private Sub picRecalc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picRecalc.Click
        On Error Resume Next
        ' Recounts contracts only, with a fresh retry budget, and refreshes the ALL total for
        ' advisor accounts.
        FillPrices(True, True, False)
        If OMS.AdvisorAccount Then UpdateAllCount()
    End Sub

    Private Sub picRecalcPrice_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picRecalcPrice.Click
        On Error Resume Next
        FillPrices(True, False, True)
    End Sub

    Private Sub picSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picSettings.Click
        On Error Resume Next
        frmBuySellSettings.Display(False)
    End Sub

    Private Sub picTopMostOff_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picTopMostOff.Click
        On Error Resume Next
        MakeTopMost(True)
    End Sub

    Private Sub picTopMostOn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picTopMostOn.Click
        On Error Resume Next
        MakeTopMost(False)
    End Sub

    Private Sub tmrErrorMsg_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrErrorMsg.Tick
        On Error Resume Next
        UpdateWarning()
    End Sub

    Private Sub cmdSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSend.Click
        On Error Resume Next
        SendOrder(False)
    End Sub

    Private Sub cmdDump_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDump.Click
        On Error Resume Next
        SendOrder(True)
    End Sub

    ''' <summary>
    ''' Val reads a leading number, so "2.5x" gives 2.5 and "abc" gives 0. A zero price passes when
    ''' that side is a market order, but the contract count must be at least 1. Every check that
    ''' fails posts a warning and puts focus on the field at fault.
    ''' </summary>
    Private Function OrderIsValid(ByVal vblnDump As Boolean) As Boolean
        On Error Resume Next

        If Not vblnDump Then
            MyOrder.Price = Val(txtPrice.Text)
            If MyOrder.Price < 0.01F And Not MarketOrder Then
                PostWarning("Price not set.")
                txtPrice.Focus()
                OrderIsValid = False
                Exit Function
            End If
        Else
            MyOrder.Price = Val(txtPriceDump.Text)
            If MyOrder.Price < 0.01F And Not MarketOrderDump Then
                PostWarning("Price not set.")
                txtPriceDump.Focus()
                OrderIsValid = False
                Exit Function
            End If
        End If

        MyOrder.Contracts = Val(txtContracts.Text)
        If MyOrder.Contracts < 1 Then
            PostWarning("Missing #contracts")
            txtContracts.Focus()
            OrderIsValid = False
            Exit Function

        End If

        OrderIsValid = True

    End Function

    Private Sub chk_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMarket.CheckedChanged
        On Error Resume Next
        ' Hides the price box and its exit label while Market is checked; the Market label takes
        ' their place.
        MarketOrder = chkMarket.Checked
        txtPrice.Visible = Not MarketOrder
        lblMarket.Visible = MarketOrder
        lblExitPrice.Visible = Not MarketOrder
    End Sub

    Private Sub chkD_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMarketDump.CheckedChanged
        On Error Resume Next
        MarketOrderDump = chkMarketDump.Checked
        txtPriceDump.Visible = Not MarketOrderDump
        lblMarketDump.Visible = MarketOrderDump
        lblExitDump.Visible = Not MarketOrderDump
    End Sub
#End Region

#Region "Common Control Clicks"

    Private Sub lblStock_MouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles lblStock.MouseClick
        On Error Resume Next
        ' A right-click sends the stock to the mini view; a left-click switches the main stock
        ' unless it is already the current one.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            'Method functioning for right-mouse-click - Company Details
            SendStockCodeMini(StockCode)
        Else
            If e.Button = Windows.Forms.MouseButtons.Left Then
                If StockCode <> CurrentStockCode Then   'ignore if already on the current stock
                    SendStockCodeChange(StockCode)
                End If
            End If
        End If
    End Sub

    Private Sub tmrKillWait_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrKillWait.Tick
        tmrKillWait.Enabled = False
        ' A form still hidden is closed through CloseUp on the next paint.
        If Not Me.Visible Then
            CloseUp = True
        End If
    End Sub

    ''' <summary>
    ''' Runs only while the window is shown for confirmation; SendOrder stops it when the form is
    ''' hidden.
    ''' </summary>
    Private Sub tmrSlow_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrSlow.Tick
        UpdateAverageCost()
        UpdateExitStockPrices()
        If mblnAllMode Then UpdateAllCount()
    End Sub

    Private Sub lblAveCost_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblAveCostLabel.MouseClick, lblAveCost.MouseClick
        On Error Resume Next
        If msngLastAverageCost > 0.01F Then
            ' A left-click sets the close price to the average cost and a right-click sets the
            ' dump price.
            SetPrice(msngLastAverageCost, e.Button = Windows.Forms.MouseButtons.Right)
        End If
    End Sub

    Private Sub cmbAccount_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAccount.SelectedIndexChanged
        On Error Resume Next
        ' Selecting an account in code during Display is ignored; a user choice recounts contracts
        ' without touching prices.
        If mblnLoading = False Then
            Account = cmbAccount.Text
            FillPrices(False, True, False)
        End If
    End Sub

    Private Sub chkALL_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkALL.CheckedChanged, chkALL.Click
        ' The count is refreshed before SetAllStatus shows or hides lblAll.
        UpdateAllCount()
        SetAllStatus()
    End Sub

    Private Sub txtPrice_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPrice.TextChanged
        On Error Resume Next
        UpdateExitStockPrices()
    End Sub

    Private Sub txtPriceDump_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPriceDump.TextChanged
        On Error Resume Next
        UpdateExitStockPrices()
    End Sub

#End Region
#Region "Look & Feel"
    ''' <summary>
    ''' Only the dark-mode event is handled; other event types are ignored.
    ''' </summary>
    Public Sub AppFormEvent(eType As FormEventTypes) Implements IAppEventsInterface.AppFormEvent
        Select Case eType
            Case FormEventTypes.feDarkMode
                FixDarkMode()
        End Select
    End Sub
#End Region
End Class
End Namespace
