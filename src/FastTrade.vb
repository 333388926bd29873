' Runs a trading window that shows two call and two put option contracts near a chosen delta for
' the current stock, or for SPX when locked, and lets the user buy one, close it and see the
' result. A one-second timer drives OneSecondEvent, which loads a small option list through
' GetSubscriptions, registers it with SubscribeThese and SubscribeOne, refills the panels with
' SearchDeltas and UpdatePrices, and advances the GeneralStates machine. mintGenState is the
' shared state: SetGeneralState redraws the panels from it, and ChangedStock and SearchDeltas do
' nothing once it reaches BuyWaitState, so the traded contract stays put. Orders are tied to this
' window by saving IBOM.LastOrderNumber before placing one and later binding to the first matching
' order at or above it. Settings are kept in the registry under RegPath.
Namespace IB_Data_Feed
Public Class FastTrade
    Implements IAppEventsInterface

    ''' <summary>
    ''' Full registry path including the hive name; Registry.GetValue and SetValue take it as is,
    ''' while frm_FormClosing strips the "HKEY_CURRENT_USER\" prefix to create the same subkey under
    ''' Registry.CurrentUser.
    ''' </summary>
    Private Const RegPath As String = "HKEY_CURRENT_USER\Software\ZalroRa\IBFastTrade"
    ''' <summary>
    ''' The trailing space lets the stock code follow directly in the caption, so code "SPX" gives
    ''' the title "Fast Trade SPX".
    ''' </summary>
    Private Const WindowTitle As String = "Fast Trade "
    ''' <summary>
    ''' Underlying code this window trades; it can differ from CurrentStockCode because ChangedStock
    ''' forces "SPX" while LockSPX is set.
    ''' </summary>
    Private mstrCode As String
    ''' <summary>
    ''' Last underlying price shown on lblStockPrice; GetSubscriptions resets it to 0,
    ''' LastPriceChanged sets it, and ForceReload and SendPriceEstimateToChart read it.
    ''' </summary>
    Private msngLastPrice As Single
    ''' <summary>
    ''' Cached copy of MarketOpen, compared each second so OneSecondEvent can spot the moment the
    ''' market opens.
    ''' </summary>
    Private mblnMarketOpen As Boolean

    ''' <summary>
    ''' Filled from TM and BM by the first ChangedStock after the form opens and set to Nothing on
    ''' closing; all underlying price lookups go through these two.
    ''' </summary>
    Friend rTM As StockTickManager
    Friend rBM As StockBarManager

    ''' <summary>
    ''' Strike count handed to OLM.GetSmallList for SPX; other codes use UpDownToShow.
    ''' </summary>
    Private Const UpDownToShowSPX As Integer = 13
    ''' <summary>
    ''' Besides the strike count for non-SPX lists, this value is reused as the keep-alive tick
    ''' threshold, the offset below the mid delta, a warning duration and a layout gap.
    ''' </summary>
    Private Const UpDownToShow As Integer = 10

    ''' <summary>
    ''' Last prices of the top (index 0) and bottom (index 1) call panels, written by UpdatePrices
    ''' and zeroed by ClearBuyPanels.
    ''' </summary>
    Private ReadOnly sngLastCallPrices(1) As Single

    Private ReadOnly sngLastPutPrices(1) As Single

    ''' <summary>
    ''' True only when the latest small list had both calls and puts; while False, OneSecondEvent
    ''' calls GetSubscriptions again on each tick.
    ''' </summary>
    Private mblnHaveSubscriptions As Boolean

    ''' <summary>
    ''' Asks OneSecondEvent to run SearchDeltas on the next tick; SubscribeThese and SetDeltaRange
    ''' set it, and SearchDeltas clears it once a second contract above the delta floor is found.
    ''' </summary>
    Private mblnSearchDeltas As Boolean = False
    ''' <summary>
    ''' Chosen delta range (30, 50 or 70); mintDeltaBottomRange is this minus UpDownToShow, so 50
    ''' gives 40, used as a 0.40 floor in SearchDeltas.
    ''' </summary>
    Private mintMidDeltaRange As Integer
    Private mintDeltaBottomRange As Integer
    ''' <summary>
    ''' Ticks since the last KeepAlive: at 5 or more SearchDeltas runs each tick, at 10 KeepAlive
    ''' restamps the contracts and resets it to 0.
    ''' </summary>
    Private mintKeepAliveCount As Integer

    ''' <summary>
    ''' OptionInfo collections from the last subscription; KeepAlive restamps them and SearchDeltas
    ''' ranks them by delta.
    ''' </summary>
    Private ActiveCalls As Collection
    Private ActivePuts As Collection

    ''' <summary>
    ''' Expiry of the first block of the current option list, shown by ExpiryDateFormat.
    ''' </summary>
    Private mdatExpiry As Date

    ''' <summary>
    ''' Ticks left for the error label and the warning label; tmrErrorMsg counts the error down
    ''' first and the warning only once the error counter is at 0.
    ''' </summary>
    Private mintErrorCounter As Integer
    Private mintWarningCount As Integer

    ''' <summary>
    ''' Last estimate written at offset 8 of SMLUXout; 0 means nothing sent or already cleared, and
    ''' a value below 1 lets the next estimate through unconditionally.
    ''' </summary>
    Private msngLastSentPrice As Single

    ''' <summary>
    ''' Change counter written to byte 0 of SMLUXout on each stock change; it runs 1 to 253 and then
    ''' wraps back to 1, so after the first change it is never 0.
    ''' </summary>
    Private mbytIncrement As Byte

    ''' <summary>
    ''' Delta on a 0 to 100 scale used to turn an option price difference into an underlying move; 0
    ''' (reset on selection and on close) makes SendPriceEstimateToChart take the current delta.
    ''' </summary>
    Private msngDeltaForMarker As Single

    ''' <summary>
    ''' Current OptionPrice, reassigned by butBUY_Click, SendSellOrder, SendDumpOrder and
    ''' SendPriceEstimateToChart; the sell paths read StockCode from it.
    ''' </summary>
    Friend OPrice As OptionPrice
    ''' <summary>
    ''' Option code of the selected contract, used for every sell order; ClearCallPutSelect empties
    ''' it.
    ''' </summary>
    Private OptCode As String
    ''' <summary>
    ''' "Call" or "Put", shown on the position label.
    ''' </summary>
    Private ContractType As String

    Private BuyOptCode As String
    Private BuyOptInfo As OptionInfo
    ''' <summary>
    ''' Order number saved just before a buy is placed; CanCancelBuy binds BuyOrderID to the first
    ''' BUY for the contract numbered at or above it.
    ''' </summary>
    Private PreBuyOrderID As Integer
    Private BuyOrderID As Integer
    Private BuyOrderError As String
    ''' <summary>
    ''' BuyCost is per contract (fill price times 100) and BuyCostOption per share rounded to cents,
    ''' e.g. a 2.45 fill gives 245 and 2.45.
    ''' </summary>
    Private BuyCost As Double
    Private BuyCostOption As Double
    Private BuyFilled As Integer
    ''' <summary>
    ''' Contracts held in the selected option; HoldingChanged sets it, and a value above 0 moves the
    ''' state machine into the sell states.
    ''' </summary>
    Private HoldingAmount As Integer

    ''' <summary>
    ''' Order number saved before a sell is placed; CanCancelClose binds SellOrderID from it the
    ''' same way as for buys.
    ''' </summary>
    Private PreSellOrderID As Integer
    Private SellOrderID As Integer
    Private SellCost As Double
    Private SellOrderError As String
    ''' <summary>
    ''' Limit price of the last sell order sent, or 0 when none is live; SendPriceEstimateToChart
    ''' aims at it.
    ''' </summary>
    Private SellPriceOption As Single

    ''' <summary>
    ''' Caps the "Waiting for Option Data" warning at four increments of this counter.
    ''' </summary>
    Private mintWaitDataCountDown As Integer
    ''' <summary>
    ''' Selected panel: 0 none, 1 and 2 the top and bottom call, 3 and 4 the top and bottom put;
    ''' SearchDeltas skips this panel so the chosen contract is not swapped.
    ''' </summary>
    Private mintActiveBuyPanel As Integer
    ''' <summary>
    ''' Ticks left before an unused selection returns to NoState; set to 20 by SetCallPutSelect and
    ''' paused while the mouse hovers over Buy.
    ''' </summary>
    Private mintSelectCount As Integer

    ''' <summary>
    ''' When True, ChangedStock pins mstrCode to "SPX" whatever CurrentStockCode says; kept in the
    ''' registry as "SPXLock".
    ''' </summary>
    Friend LockSPX As Boolean

    ''' <summary>
    ''' Replaced only when a new list is nonempty, so they hold the last nonempty calls and puts.
    ''' </summary>
    Friend LastSubscribedCalls As Collection
    Friend LastSubscribedPuts As Collection

    ''' <summary>
    ''' Set by ShowOther before Close so FastTrade_FormClosed disposes the form and calls
    ''' SetFocusFastSimTrade.
    ''' </summary>
    Private mblnShowOther As Boolean

    ''' <summary>
    ''' Prices of the four panels: 0 and 1 are the calls, 2 and 3 the puts; CheckGeniusMode compares
    ''' their volumes.
    ''' </summary>
    Private ReadOnly OPrices(3) As OptionPrice

    ''' <summary>
    ''' Call volume divided by put volume for the top pair (1) and the bottom pair (2).
    ''' </summary>
    Private CPRatio1 As Single
    Private CPRatio2 As Single
    ''' <summary>
    ''' _dayState is the newly computed gem state and _recentState the one last painted;
    ''' PaintGeniusMode is called when they differ.
    ''' </summary>
    Private _dayState As GemStates
    Private _recentState As GemStates

    ''' <summary>
    ''' The order of members matters: code tests "&lt; BuyWaitState" for no order yet, "&gt;=
    ''' BuyWaitState" for an order under way and "&lt; CompleteState" for an active trade.
    ''' </summary>
    Private Enum GeneralStates
        NoState
        BuyReadyState
        BuyWaitState
        SellReadyState
        SellWaitState
        SellStateFilled
        CompleteState
    End Enum

    Private mintGenState As GeneralStates

    ''' <summary>
    ''' Sets the window up on the first call after it was closed, then on every call restores,
    ''' focuses and refreshes it and switches to the current stock; ResetWindow also moves it to the
    ''' default place and size.
    ''' </summary>
    Friend Sub Display(ResetWindow As Boolean)
        On Error Resume Next
        If Not FastTradeVisible Then
            mblnShowOther = False
            lblStockPrice.ForeColor = PriceColor
            lblStockPrice.Font = New Font(lblStockPrice.Font, FontStyle.Bold)

            ' Starting size before the stored location is applied by MoveIntoPlace.
            Width = 500
            Height = 530

            OpCall1.lblTitle.Text = "Call"
            OpCall1.lblTitle.ForeColor = Color.Green
            OpCall1.lDelta.ForeColor = Color.Green

            OpCall2.lblTitle.Text = "Call"
            OpCall2.lblTitle.ForeColor = Color.Green
            OpCall2.lDelta.ForeColor = Color.Green

            OPPut1.lblTitle.Text = "Put"
            OPPut1.lblTitle.ForeColor = Color.Red
            OPPut1.lDelta.ForeColor = Color.Red

            OPPut2.lblTitle.Text = "Put"
            OPPut2.lblTitle.ForeColor = Color.Red
            OPPut2.lDelta.ForeColor = Color.Red

            ClearBuyPanels()

            picRuby.Left = picEmerald.Left
            picRuby2.Left = picEmerald2.Left

            ActiveCalls = New Collection
            ActivePuts = New Collection

            lblStockPrice.Top = OpCall1.Top

            lblExpiry.Top = lblStockPrice.Top + lblStockPrice.Height
            lblExpiryDate.Top = lblExpiry.Top

            ' Eleven price labels on the scale, first set to a 0.1 step; SetGeneralState changes
            ' the step once a contract is held.
            pScale.CreateLabels(11)

            mstrCode = CurrentStockCode
            Text = $"{WindowTitle}{mstrCode}"
            pScale.SetLabelPriceRange(0.1, 2)

            ' Placement is applied once before Show and again after a minimized window is restored
            ' (WindowState 1 is Minimized, 0 Normal).
            MoveIntoPlace()
            Show()

            If WindowState = 1 Then
                WindowState = 0
            End If

            MoveIntoPlace()

            Dim KeyName As String = "OnTop"
            Dim strValue As String
            ' A missing or empty "OnTop" value reads as "", which means not topmost; the False
            ' second argument keeps MakeTopMost from writing the setting back.
            strValue = My.Computer.Registry.GetValue(Me.RegPath, KeyName, "")

            If Len(strValue) > 0 Then
                MakeTopMost(True, False)
            Else
                MakeTopMost(False, False)
            End If

            ' The marker timer, which sends price estimates through SendPriceEstimateToChart, runs
            ' only when RM.LuxuryEdition is True.
            tmrMarker.Enabled = RM.LuxuryEdition

            KeyName = "DeltaRange"
            strValue = My.Computer.Registry.GetValue(Me.RegPath, KeyName, "")

            If Len(strValue) > 0 Then
                ' The stored range is a string and goes through CInt; with no value the range
                ' starts at 30.
                SetDeltaRange(CInt(strValue))
            Else
                SetDeltaRange(30)
            End If

            ' Same floor that SetDeltaRange computes, e.g. 30 minus UpDownToShow gives 20, a 0.20
            ' delta floor.
            mintDeltaBottomRange = mintMidDeltaRange - UpDownToShow

            mintGenState = GeneralStates.NoState
            SetGeneralState()
            picSettingsBuySell.Visible = AccessAccount
            InitControls()
            LastSubscribedCalls = New Collection
            LastSubscribedPuts = New Collection
            MarketMoodChanged(RM.MarketMoodBits)

            ' The lock setting is read only outside RM.SPXMode; a missing value defaults to
            ' "True", so the window starts locked to SPX.
            If RM.SPXMode = False Then
                If My.Computer.Registry.GetValue(Me.RegPath, "SPXLock", "True") = "True" Then
                    Me.LockSPX = True
                Else
                    Me.LockSPX = False
                End If
            End If

            ' False keeps SPXLockChanged from writing the value just read back to the registry.
            SPXLockChanged(False)

            ' Set last so the setup block above runs once per opening; frm_FormClosing clears it
            ' again.
            FastTradeVisible = True
            tmrSecond.Enabled = True

        End If

        If WindowState = 1 Then
            WindowState = 0
        End If

        BringToFront()
        If Not FirstMinute Then
            SetAppFocus(Handle)
        End If
        SetTopLevel(True)
        Activate()
        BuyAtUpdated()
        StampCountChanged()
        If ResetWindow Then
            ResetFormPosition()
        End If
        ' The first ChangedStock after opening only caches TM and BM, because rTM was cleared on
        ' closing; later calls here, or the next market-open tick, load the option list.
        ChangedStock()


    End Sub

    ''' <summary>
    ''' Closes the window and leaves mblnShowOther set so FastTrade_FormClosed disposes it and hands
    ''' focus over through SetFocusFastSimTrade.
    ''' </summary>
    Friend Sub ShowOther()
        On Error Resume Next
        mblnShowOther = True
        Close()
    End Sub

    ''' <summary>
    ''' Shows which pricing mode OMS.BuyAt holds by giving that icon a 3D border and the others
    ''' none, then resets all four backgrounds to the form colour.
    ''' </summary>
    Friend Sub BuyAtUpdated()
        On Error Resume Next
        Select Case OMS.BuyAt
            Case OrderBuySellPricing.BSDMarket
                picBSMarket.BorderStyle = BorderStyle.Fixed3D
                picBSAsk.BorderStyle = BorderStyle.None
                picBSMid.BorderStyle = BorderStyle.None
                picBSBid.BorderStyle = BorderStyle.None
            Case OrderBuySellPricing.BSAsk
                picBSMarket.BorderStyle = BorderStyle.None
                picBSAsk.BorderStyle = BorderStyle.Fixed3D
                picBSMid.BorderStyle = BorderStyle.None
                picBSBid.BorderStyle = BorderStyle.None
            Case OrderBuySellPricing.BSMid
                picBSMarket.BorderStyle = BorderStyle.None
                picBSAsk.BorderStyle = BorderStyle.None
                picBSMid.BorderStyle = BorderStyle.Fixed3D
                picBSBid.BorderStyle = BorderStyle.None
            Case OrderBuySellPricing.BSBid
                picBSMarket.BorderStyle = BorderStyle.None
                picBSAsk.BorderStyle = BorderStyle.None
                picBSMid.BorderStyle = BorderStyle.None
                picBSBid.BorderStyle = BorderStyle.Fixed3D
        End Select

        picBSMarket.BackColor = BackColor
        picBSAsk.BackColor = BackColor
        picBSMid.BackColor = BackColor
        picBSBid.BackColor = BackColor
    End Sub

    ''' <summary>
    ''' Outside RM.SPXMode, shows the lock or unlock icon and calls ChangedStock when mstrCode no
    ''' longer matches what the lock implies; in SPXMode the lock is forced on and both icons are
    ''' hidden.
    ''' </summary>
    Friend Sub SPXLockChanged(Optional StoreIt As Boolean = True)
        On Error Resume Next
        If RM.SPXMode = False Then
            If Me.LockSPX Then
                imgLocked.Visible = True
                imgUnlock.Visible = False
                If mstrCode <> "SPX" Then
                    ChangedStock()
                End If
            Else
                imgLocked.Visible = False
                imgUnlock.Visible = True
                If Me.mstrCode <> CurrentStockCode Then
                    ChangedStock()
                End If
            End If
            If StoreIt Then
                ' Stored as "True" or "False", the same text Display compares against.
                My.Computer.Registry.SetValue(Me.RegPath, "SPXLock", LockSPX.ToString)
            End If
        Else
            LockSPX = True
            imgLocked.Visible = False
            imgUnlock.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Records the contract count and updates the position label, e.g. BuyCost 245 and 2 contracts
    ''' give "Cost $245.00" and "Contracts: 2 Call"; reaching zero while a sell is ready or pending
    ''' marks the trade filled.
    ''' </summary>
    Private Sub HoldingChanged(vintNewHolding As Integer)
        On Error Resume Next
        HoldingAmount = vintNewHolding
        If vintNewHolding > 0 Then
            SetPositionLabel($"Cost ${FormatNumber(BuyCost, 2)}{vbCrLf}Contracts: {vintNewHolding.ToString} {ContractType}")
        Else
            SetPositionLabel("No Contracts")
            frmIBErrors.AddDebug(-1, "HoldChange", $"no contracts {mintGenState.ToString}")
            Select Case mintGenState
                Case GeneralStates.SellWaitState, GeneralStates.SellReadyState
                    ' SellStateFilled makes the next OneSecondEvent tick run ShowResult.
                    mintGenState = GeneralStates.SellStateFilled
                    SetGeneralState()
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Sets the position text and sizes the label from the measured text height, doubling it when
    ''' the text holds a line break; an empty text hides the label.
    ''' </summary>
    Private Sub SetPositionLabel(vstrMessage As String)
        On Error Resume Next
        lblPosition.Text = vstrMessage

        ' ResizeControls calls this again with the current text so the height is measured again
        ' after the width changes.
        If lblPosition.Text.Length > 0 Then
            Using g As Graphics = lblPosition.CreateGraphics
                Dim s As SizeF = g.MeasureString(vstrMessage, lblPosition.Font, lblPosition.Width)
                If vstrMessage.Contains(vbCrLf) Then
                    lblPosition.Height = (Math.Ceiling(s.Height)) * 2.0R
                Else
                    lblPosition.Height = Math.Ceiling(s.Height)
                End If
            End Using
            lblPosition.Visible = True
        Else
            lblPosition.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Per-second driver: follows market open and close, keeps subscriptions and panel prices
    ''' current, and moves the buy and sell states forward from holdings and order status.
    ''' </summary>
    Private Sub OneSecondEvent()
        On Error Resume Next

        ' When the market has just opened, the list is reloaded for the current code and the tick
        ' ends, so the rest starts on the next tick.
        If mblnMarketOpen <> MarketOpen Then
            mblnMarketOpen = MarketOpen
            If MarketOpen Then
                ChangedStock()
                PostWarning("Waiting for Option data", 20)
                Exit Sub
            End If
        End If

        ' While the market is closed nothing below runs, so the state machine does not advance.
        If Not mblnMarketOpen Then
            Exit Sub
        End If

        mintKeepAliveCount += 1

        If MarketOpen Then
            If Not mblnHaveSubscriptions Then
                GetSubscriptions()
            End If
            If mblnHaveSubscriptions Then
                ' Deltas are searched while a search is requested or once 5 ticks have passed
                ' since KeepAlive, but only before a buy is sent, so the panels keep the contract
                ' being traded.
                If mblnSearchDeltas Or mintKeepAliveCount >= 5 Then
                    If mintGenState < GeneralStates.BuyWaitState Then
                        SearchDeltas()
                    End If
                End If
                UpdatePrices()

                LastPriceChanged()
                PaintGeniusMode()
            End If
            ' Every UpDownToShow (10) ticks KeepAlive restamps the active contracts and resets the
            ' counter, then OSM.RemoveDormantFastTradeOptions is called.
            If mintKeepAliveCount >= UpDownToShow Then
                KeepAlive()
                OSM.RemoveDormantFastTradeOptions()
            End If
        End If

        ' A held position moves BuyReady to BuyWait and ends the tick; in BuyWait with an unbound
        ' order ID, CanCancelBuy binds it and a still-open buy remainder moves the state to
        ' SellReady.
        If HoldingAmount > 0 Then
            Select Case mintGenState
                Case GeneralStates.BuyReadyState
                    mintGenState = GeneralStates.BuyWaitState
                    SetGeneralState()
                    Exit Sub
                Case GeneralStates.BuyWaitState
                    If BuyOrderID = 0 Then
                        If CanCancelBuy() Then
                            mintGenState = GeneralStates.SellReadyState
                            SetGeneralState()
                        End If
                    End If
            End Select
        End If

        ' Selection timeout: SetCallPutSelect sets 20 ticks, each tick without the mouse on Buy
        ' takes one off, and reaching 0 drops the selection back to NoState.
        If mintGenState = GeneralStates.BuyReadyState Then
            If mintSelectCount > 0 Then
                If Not butBUY.Hovering Then
                    mintSelectCount -= 1
                    If mintSelectCount = 0 Then
                        mintGenState = GeneralStates.NoState
                        SetGeneralState()
                        Exit Sub
                    End If
                End If
            End If
        End If
        ' In BuyWait, a position moves on to SellReady; without one, the cancel button stays
        ' visible and CanCancelBuy is called to bind BuyOrderID once the new order appears.
        If mintGenState = GeneralStates.BuyWaitState Then
            If HoldingAmount > 0 Then
                mintGenState = GeneralStates.SellReadyState
                SetGeneralState()
            Else
                If BuyOrderID = 0 Then
                    butCancelBuy.Visible = True
                    CanCancelBuy()
                End If
            End If
        Else
            If mintGenState = GeneralStates.SellReadyState Then
                ' The second cancel button shows only while part of the buy order is still open
                ' and cancellable.
                butCancelBuy2.Visible = CanCancelBuy()
                UpdatePriceGain()
            End If
            If mintGenState = GeneralStates.SellWaitState Then
                butCancelClose.Visible = CanCancelClose()
                butCancelBuy2.Visible = False
                UpdatePriceGain()
            End If
            ' The fill found by HoldingChanged or OrderStatusUpdate is turned into a result here,
            ' and ShowResult moves the state to CompleteState.
            If mintGenState = GeneralStates.SellStateFilled Then
                ShowResult()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Remaining contracts of the first open, cancellable BUY order for FastTradeConID found in
    ''' AllOrderDetails; when none matches, the function ends and returns the Decimal default 0.
    ''' </summary>
    Private Function PendingBuyOrder() As Decimal
        On Error Resume Next

        If IBOM.AllOrderDetails.Count > 0 Then
            If FastTradeConID > 0 Then
                For Each OP As OrderPlaced In IBOM.AllOrderDetails.Values
                    If FastTradeConID = OP.ConID Then
                        If OP.Completed = False And OP.CanCancel Then
                            If UCase(OP.IBOrder.Action) = "BUY" Then
                                Return OP.Contracts - OP.filled
                                Exit For
                            End If
                        End If
                    End If
                Next
            End If
        End If

    End Function

    ''' <summary>
    ''' Remaining contracts of the first open, cancellable SELL order for FastTradeConID, or 0 when
    ''' none matches.
    ''' </summary>
    Private Function PendingCloseOrder() As Decimal
        On Error Resume Next

        If IBOM.AllOrderDetails.Count > 0 Then
            If FastTradeConID > 0 Then
                For Each OP As OrderPlaced In IBOM.AllOrderDetails.Values
                    If FastTradeConID = OP.ConID Then
                        If UCase(OP.IBOrder.Action) = "SELL" Then
                            If OP.Completed = False And OP.CanCancel Then
                                Return OP.Contracts - OP.filled
                                Exit For
                            End If
                        End If
                    End If
                Next
            End If


        End If

    End Function

    ''' <summary>
    ''' Places a buy for BuyOptCode: switches to BuyWait first so SearchDeltas and ChangedStock stop
    ''' changing the panels, saves the last order number for binding, clears earlier order state,
    ''' and goes back to NoState if IBOM returns an error text.
    ''' </summary>
    Private Sub SendBuyOrder()
        On Error Resume Next

        ' Nothing is sent without an option code; butBUY_Click sets BuyOptCode only after checking
        ' OptCode is not empty.
        If Len(BuyOptCode) = 0 Then
            Exit Sub
        End If

        mintGenState = GeneralStates.BuyWaitState
        SetGeneralState()

        PreBuyOrderID = IBOM.LastOrderNumber
        BuyOrderID = 0
        BuyOrderError = ""
        PreSellOrderID = 0
        SellOrderID = 0
        SellPriceOption = 0
        msngLastSentPrice = 0

        BuyOrderError = IBOM.PlaceBuyNowOrder(BuyOptCode, mstrCode, "", BuyOptInfo)
        If Len(BuyOrderError) > 0 Then
            PostWarning("Buy:" & BuyOrderError, 16)
            mintGenState = GeneralStates.NoState
            SetGeneralState()
        Else
            frmIBErrors.AddDebug(0, "Buy!", BuyOptCode)
        End If

    End Sub

    ''' <summary>
    ''' Binds BuyOrderID to the first BUY for the selected contract numbered at or above
    ''' PreBuyOrderID, e.g. with PreBuyOrderID 57, order 55 is skipped and 58 is bound; returns True
    ''' while that order is open, has contracts remaining and can be cancelled, otherwise False.
    ''' </summary>
    Private Function CanCancelBuy() As Boolean
        On Error Resume Next

        For Each OP As OrderPlaced In IBOM.AllOrderDetails.Values
            If OP.ConID = FastTradeConID Then
                If UCase(OP.IBOrder.Action) = "BUY" Then
                    If OP.OrderID >= PreBuyOrderID And BuyOrderID = 0 Then
                        BuyOrderID = OP.OrderID
                    End If
                    If BuyOrderID > 0 Then
                        If BuyOrderID = OP.OrderID Then
                            If Not OP.Completed Then
                                If OP.remaining > 0 And OP.CanCancel Then
                                    Return True
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next

    End Function

    ''' <summary>
    ''' Binds SellOrderID like CanCancelBuy does for buys, but returns True for any open,
    ''' cancellable SELL on the contract with contracts remaining, not just the bound one.
    ''' </summary>
    Private Function CanCancelClose() As Boolean
        On Error Resume Next

        For Each OP As OrderPlaced In IBOM.AllOrderDetails.Values
            If OP.ConID = FastTradeConID Then
                If UCase(OP.IBOrder.Action) = "SELL" Then
                    If OP.OrderID >= PreSellOrderID And SellOrderID = 0 Then
                        SellOrderID = OP.OrderID
                        frmIBErrors.AddDebug(0, "Fast", $"SellOrderID {SellOrderID.ToString}")
                    End If
                    If Not OP.Completed Then
                        If OP.remaining > 0 And OP.CanCancel Then
                            Return True
                        End If
                    End If
                End If
            End If
        Next

    End Function

    ''' <summary>
    ''' Cancels the bound buy order when an open, cancellable BUY exists for the selected contract;
    ''' with nothing filled the window returns to NoState, while a partly filled buy stays in its
    ''' state so the holdings move it to the sell side.
    ''' </summary>
    Private Sub SendCancelBuy()
        On Error Resume Next


        For Each OP As OrderPlaced In IBOM.AllOrderDetails.Values
            If OP.ConID = FastTradeConID Then
                If Not OP.Completed Then
                    If OP.remaining > 0 And OP.CanCancel Then
                        If OP.OrderID > 0 Then
                            If UCase(OP.IBOrder.Action) = "BUY" Then
                                IBOM.CancelOrder(BuyOrderID)
                                frmIBErrors.AddDebug(0, "Cancel", $"was Buy {BuyOptCode}")
                                If OP.filled = 0 Then
                                    mintGenState = GeneralStates.NoState
                                    SetGeneralState()
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Cancels the bound sell order when an open, cancellable SELL exists; the sell target and last
    ''' estimate are cleared first, an unfilled sell returns from SellWait to SellReady, and the
    ''' scale's sell mark is removed.
    ''' </summary>
    Private Sub SendCancelClose()
        On Error Resume Next

        SellPriceOption = 0
        msngLastSentPrice = 0

        For Each OP As OrderPlaced In IBOM.AllOrderDetails.Values
            If OP.ConID = FastTradeConID Then
                If Not OP.Completed Then
                    If OP.remaining > 0 And OP.CanCancel Then
                        If OP.OrderID > 0 Then
                            If UCase(OP.IBOrder.Action) = "SELL" Then
                                IBOM.CancelOrder(SellOrderID)
                                frmIBErrors.AddDebug(0, "Cancel", $"was Sell {BuyOptCode}")
                                If OP.filled = 0 Then
                                    If mintGenState = GeneralStates.SellWaitState Then
                                        mintGenState = GeneralStates.SellReadyState
                                        SetGeneralState()
                                    End If
                                End If
                                pScale.ClearSellPrice()
                            End If
                        End If
                    End If
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Sends a limit sell at cost plus the given difference, e.g. BuyCostOption 2.40 and 0.24 give
    ''' 2.64; pending orders are cancelled first and the order number is saved for binding, and SPX
    ''' prices go through IBOM.RoundPriceForSPX.
    ''' </summary>
    Private Sub SendSellAtPriceDifference(vsngPriceDifference As Single)

        On Error Resume Next

        If HoldingAmount > 0 Then
            IBOM.CancelAllPending()

            PreSellOrderID = IBOM.LastOrderNumber
            SellOrderID = 0

            Dim sngPrice As Single = Math.Round(vsngPriceDifference + BuyCostOption, 2)
            If OPrice.StockCode = "SPX" Then
                IBOM.RoundPriceForSPX(sngPrice)
            End If
            frmIBErrors.AddDebug(0, "SELL!@", FormatNumber(sngPrice, 2))
            SellOrderError = IBOM.PlaceSellNowOrder(OptCode, mstrCode, "", sngPrice, HoldingAmount)

            If Len(SellOrderError) = 0 Then
                mintGenState = GeneralStates.SellWaitState
                SetGeneralState()
                pScale.SetSellPrice(sngPrice, BuyCostOption)
                SellPriceOption = sngPrice
                msngLastSentPrice = 0
            End If
        Else
            SellOrderError = "No Contracts"
            ' Without contracts there is nothing to close, so the window resets and the error
            ' below is posted.
            mintGenState = GeneralStates.NoState
            SetGeneralState()
        End If

        ' A rejected or impossible sell shows as an error and removes any sell mark from the
        ' scale.
        If Len(SellOrderError) > 0 Then
            PostError(SellOrderError)
            pScale.ClearSellPrice()
        End If

    End Sub

    ''' <summary>
    ''' Sells the whole holding at the bid/ask midpoint rounded to cents, e.g. bid 1.20 and ask 1.30
    ''' give 1.25, after cancelling pending orders and saving the order number.
    ''' </summary>
    Private Sub SendSellOrder()
        On Error Resume Next

        If HoldingAmount > 0 Then
            IBOM.CancelAllPending()
            PreSellOrderID = IBOM.LastOrderNumber
            SellOrderID = 0

            OPrice = OSM.Items(FastTradeConID)
            ' A bid at or below 0.01 is treated as lost quote data; the order is skipped and the
            ' error path at the exit label runs.
            If OPrice.Bid <= 0.01 Then
                SellOrderError = "Option Info lost"
                GoTo SendSellOrder_exit
            End If
            Dim sngPrice As Single = Math.Round((OPrice.Ask + OPrice.Bid) / 2, 2)
            If OPrice.StockCode = "SPX" Then
                IBOM.RoundPriceForSPX(sngPrice)
            End If
            frmIBErrors.AddDebug(0, "SELL!", $"Sell Button {FormatNumber(sngPrice, 2)}")
            SellOrderError = IBOM.PlaceSellNowOrder(OptCode, mstrCode, "", sngPrice, HoldingAmount)

            If Len(SellOrderError) = 0 Then
                SellPriceOption = sngPrice
                msngLastSentPrice = 0
                mintGenState = GeneralStates.SellWaitState
                SetGeneralState()
                pScale.SetSellPrice(sngPrice, BuyCostOption)
            End If
        Else
            SellOrderError = "No Contracts"
            mintGenState = GeneralStates.NoState
            SetGeneralState()
        End If

SendSellOrder_exit:
        If Len(SellOrderError) > 0 Then
            PostError(SellOrderError)
            pScale.ClearSellPrice()
        End If
    End Sub

    ''' <summary>
    ''' Sells the whole holding at the current bid, e.g. bid 1.20 gives a 1.20 limit, using the same
    ''' cancel, numbering and error steps as SendSellOrder.
    ''' </summary>
    Private Sub SendDumpOrder()

        On Error Resume Next

        If HoldingAmount > 0 Then
            IBOM.CancelAllPending()
            PreSellOrderID = IBOM.LastOrderNumber
            SellOrderID = 0

            OPrice = OSM.Items(FastTradeConID)
            If OPrice.Bid <= 0.01 Then
                SellOrderError = "Option Info lost"
                GoTo SendDumpOrder_exit
            End If
            Dim sngPrice As Single = Math.Round(OPrice.Bid, 2)
            If OPrice.StockCode = "SPX" Then
                IBOM.RoundPriceForSPX(sngPrice)
            End If
            frmIBErrors.AddDebug(0, "Dump!!!", $"Dump button {FormatNumber(sngPrice, 2)}")
            SellOrderError = IBOM.PlaceSellNowOrder(OptCode, mstrCode, "", sngPrice, HoldingAmount)

            If Len(SellOrderError) = 0 Then
                SellPriceOption = sngPrice
                msngLastSentPrice = 0
                mintGenState = GeneralStates.SellWaitState
                SetGeneralState()
                pScale.SetSellPrice(sngPrice, BuyCostOption)
            End If
        Else
            SellOrderError = "No Contracts"
            mintGenState = GeneralStates.NoState
            SetGeneralState()
        End If

SendDumpOrder_exit:
        If Len(SellOrderError) > 0 Then
            PostError(SellOrderError)
            pScale.ClearSellPrice()
        End If


    End Sub

    ''' <summary>
    ''' Restamps LastPainted on each active call and put with the current tick count and resets the
    ''' keep-alive counter.
    ''' </summary>
    Private Sub KeepAlive()

        On Error Resume Next

        ' Environment.TickCount turns negative after about 24.9 days of uptime; masking with
        ' Integer.MaxValue clears the sign bit so the stamp stays non-negative.
        Dim I As Integer = Environment.TickCount And Integer.MaxValue
        Dim rOpInfo As OptionInfo
        Dim rOP As OptionPrice

        For Each rOpInfo In ActiveCalls
            rOP = OSM.SetConIDItem(FastOFID, rOpInfo.ConId)
            rOP.LastPainted = I
        Next
        For Each rOpInfo In ActivePuts
            rOP = OSM.SetConIDItem(FastOFID, rOpInfo.ConId)
            rOP.LastPainted = I
        Next
        mintKeepAliveCount = 0
    End Sub

    ''' <summary>
    ''' Clears the panels, registers every contract in both collections, and makes them the active
    ''' lists; FastTradeHasContracts and the search flag are set when at least one contract was
    ''' registered.
    ''' </summary>
    Private Sub SubscribeThese(rCalls As Collection, rPuts As Collection, L As OptionList)
        On Error Resume Next
        Dim Counter As Integer
        Dim rOpInfo As OptionInfo

        ClearBuyPanels()
        If rCalls.Count > 0 Then
            For Each rOpInfo In rCalls
                Counter += 1
                SubscribeOne(rOpInfo)
            Next
            ' The last-subscribed lists change only for nonempty input, while the active lists are
            ' replaced even by empty collections.
            LastSubscribedCalls = rCalls
        End If
        ActiveCalls = rCalls

        If rPuts.Count > 0 Then
            For Each rOpInfo In rPuts
                Counter += 1
                SubscribeOne(rOpInfo)
            Next
            LastSubscribedPuts = rPuts
        End If
        ActivePuts = rPuts

        FastTradeHasContracts = Counter > 0
        If FastTradeHasContracts Then
            KeepAlive()
        End If
        mblnSearchDeltas = FastTradeHasContracts

    End Sub

    ''' <summary>
    ''' Copies one contract's data from its OptionInfo into the OptionPrice returned by
    ''' OSM.SetConIDItem for FastOFID and stamps it with the masked tick count.
    ''' </summary>
    Private Sub SubscribeOne(o As OptionInfo)

        On Error Resume Next

        Dim rOP As OptionPrice = OSM.SetConIDItem(FastOFID, o.ConId)
        With rOP
            .LastPainted = Environment.TickCount And Integer.MaxValue
            .StockCode = mstrCode
            .OptCode = o.OptCode
            .ImpVol = o.ImpVol
            .Delta = o.Delta
            ' Delta on a 0 to 100 scale, e.g. -0.35 becomes 35, so calls and puts compare alike.
            .DeltaSimple = Math.Abs(.Delta * 100)
            ' A zero volume in the list does not overwrite a volume the OptionPrice already holds.
            If o.VolumeToday > 0 Then
                .VolumeToday = o.VolumeToday
            End If
            .LowToday = o.LowToday
            .HighToday = o.HighToday
            .OInt = o.OInt
            ' LastGeneralData and LastGreekData are set to 1 only when the list carries a day high
            ' above 0.005 or an implied volatility above 0.001.
            If o.HighToday > 0.005 Then
                .LastGeneralData = 1
            End If
            If o.ImpVol > 0.001 Then
                .LastGreekData = 1
            End If

            .IsCall = o.IsCall
        End With

    End Sub

    ''' <summary>
    ''' Reads each panel's contract from OSM, fills OPrices slots 0 and 1 with the calls and 2 and 3
    ''' with the puts, caches and shows the last prices, then works out the gem state.
    ''' </summary>
    Private Sub UpdatePrices()
        On Error Resume Next

        Dim rOP As OptionPrice
        Dim allPain As Boolean = True
        Dim ConNum As Integer = 0
        Dim sngValue As Single
        With OpCall1
            If .CONID > 0 Then
                rOP = OSM.Items(.CONID)
                OPrices(ConNum) = rOP
                sngValue = rOP.LastPrice
                sngLastCallPrices(ConNum) = sngValue
                .lLastPrice.Text = FormatNumber(sngValue, 2)
            Else
                allPain = False
            End If
        End With

        ConNum = 1

        With OpCall2
            If .CONID > 0 Then
                rOP = OSM.Items(.CONID)
                OPrices(ConNum) = rOP
                sngValue = rOP.LastPrice
                sngLastCallPrices(ConNum) = sngValue
                .lLastPrice.Text = FormatNumber(sngValue, 2)
            Else
                allPain = False
            End If
        End With


        ' ConNum is reused as the index into sngLastPutPrices, while the OPrices slots for puts
        ' are fixed at 2 and 3.
        ConNum = 0

        With OPPut1
            If .CONID > 0 Then
                rOP = OSM.Items(.CONID)
                OPrices(2) = rOP
                sngValue = rOP.LastPrice
                sngLastPutPrices(ConNum) = sngValue
                .lLastPrice.Text = FormatNumber(sngValue, 2)
            Else
                allPain = False
            End If
        End With


        ConNum = 1

        With OPPut2
            If .CONID > 0 Then
                rOP = OSM.Items(.CONID)
                OPrices(3) = rOP
                sngValue = rOP.LastPrice
                sngLastPutPrices(ConNum) = sngValue
                .lLastPrice.Text = FormatNumber(sngValue, 2)
            Else
                allPain = False
            End If
        End With

        ' The gem state needs all four panels filled; with any panel empty it becomes Unknown, and
        ' a change from the painted state is repainted.
        If allPain Then
            CheckGeniusMode()
        Else
            _dayState = GemStates.Unknown
        End If
        If _dayState <> _recentState Then
            PaintGeniusMode()
        End If

    End Sub

    ''' <summary>
    ''' Shows the expiry as a count of whole days from MarketTime's date, e.g. 3 days gives "3
    ''' Days"; 0 gives a bold red "Today", 1 a red "Tomorrow", 7 or more the short date, and a past
    ''' expiry leaves the label unchanged.
    ''' </summary>
    Private Sub ExpiryDateFormat()
        On Error Resume Next
        Dim TS As TimeSpan
        Dim intDays As Integer

        TS = (mdatExpiry - MarketTime.Date)
        intDays = TS.Days

        Select Case intDays
            Case Is < 0
            Case 0
                lblExpiryDate.Text = "Today"
                lblExpiryDate.ForeColor = GridTextRed
                lblExpiryDate.Font = New Font(lblExpiryDate.Font, FontStyle.Bold)
            Case 1
                lblExpiryDate.Text = "Tomorrow"
                lblExpiryDate.ForeColor = GridTextRed
                lblExpiryDate.Font = New Font(lblExpiryDate.Font, FontStyle.Regular)
            Case Is < 7
                lblExpiryDate.Text = $"{intDays.ToString} Days"
                lblExpiryDate.ForeColor = MyForeColor
                lblExpiryDate.Font = New Font(lblExpiryDate.Font, FontStyle.Regular)
            Case Else
                lblExpiryDate.Text = FormatDateTime(mdatExpiry, DateFormat.ShortDate)
                lblExpiryDate.ForeColor = MyForeColor
                lblExpiryDate.Font = New Font(lblExpiryDate.Font, FontStyle.Regular)
        End Select
    End Sub

    ''' <summary>
    ''' Fills the two call and two put panels with the first two contracts, in rising order of
    ''' absolute delta, whose delta reaches mintDeltaBottomRange / 100 and whose volume today is
    ''' above 5.
    ''' </summary>
    Private Sub SearchDeltas()
        On Error Resume Next

        Dim oP As OptionPrice
        Dim sngDelta As Single
        Dim intOnes As Integer
        Dim rOpInfo As OptionInfo
        Dim intHighIDMin As Integer
        Dim intHighIDMax As Integer
        Dim sngHighDeltaMin As Single
        Dim sngHighDeltaMax As Single

        If Not FastTradeHasContracts Then
            Exit Sub
        End If
        If mintGenState >= GeneralStates.BuyWaitState Then
            Exit Sub
        End If

        '//So, how do we find our AOR?
        '//Then what's safe?
        Dim sngSafeDeltaRange As Single = mintDeltaBottomRange / 100.0F

        ' A SortedList keyed by absolute delta gives ascending order; contracts with |delta| of
        ' 0.01 or less are left out, and when two share the same delta Add raises an error that On
        ' Error Resume Next skips, so the second one is left out.
        Dim SortedCalls As New SortedList(Of Single, OptionPrice)

        For Each rOpInfo In ActiveCalls

            oP = OSM.Items(rOpInfo.ConId)
            If oP IsNot Nothing Then
                sngDelta = oP.Delta
                If Math.Abs(sngDelta) > 0.01 Then
                    SortedCalls.Add(Math.Abs(sngDelta), oP)
                End If
            End If
        Next

        Dim oP2 As OptionPrice

        ' Needs at least three usable calls. Example with a 0.40 floor and deltas 0.22, 0.31,
        ' 0.43, 0.55, 0.61 all trading: 0.43 goes to the top panel and 0.55 to the bottom, shown
        ' as 43 and 55.
        If SortedCalls.Count > 2 Then

            '//Calls
            For Each kvp As KeyValuePair(Of Single, OptionPrice) In SortedCalls
                sngDelta = kvp.Key
                oP2 = kvp.Value
                If oP2 IsNot Nothing Then
                    If oP2.VolumeToday > 5 Then
                        If oP2.Delta <> 0.0 Then
                            intOnes += 1

                            If Math.Abs(oP2.Delta) >= sngSafeDeltaRange Then
                                If intHighIDMin = 0 Then
                                    intHighIDMin = oP2.ConID
                                    sngHighDeltaMin = Math.Abs(oP2.Delta)
                                Else
                                    intHighIDMax = oP2.ConID
                                    sngHighDeltaMax = Math.Abs(oP2.Delta)
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                End If
            Next

            ' The selected panel is not refilled, so the contract the user picked stays in place.
            If mintActiveBuyPanel <> 1 Then
                OpCall1.HasCon(intHighIDMin)
                OpCall1.lDelta.Text = FormatNumber(sngHighDeltaMin * 100, 0)
            End If
            If mintActiveBuyPanel <> 2 Then
                OpCall2.HasCon(intHighIDMax)
                OpCall2.lDelta.Text = FormatNumber(sngHighDeltaMax * 100, 0)
            End If

            ' Finding a second call ends the search request; the put pass below can end it as
            ' well.
            If intHighIDMax > 0 Then
                mblnSearchDeltas = False
            End If
        Else

            OpCall1.HasCon(0)
            OpCall2.HasCon(0)
        End If

        'Puts

        intHighIDMin = 0
        intHighIDMax = 0

        Dim SortedPuts As New SortedList(Of Single, OptionPrice)

        For Each rOpInfo In ActivePuts

            oP = OSM.Items(rOpInfo.ConId)
            If oP IsNot Nothing Then
                sngDelta = Math.Abs(oP.Delta)
                If Math.Abs(sngDelta) > 0.01 Then
                    SortedPuts.Add(sngDelta, oP)
                End If
            End If
        Next

        ' The same ranking for puts, using absolute delta, with a warning while no second put
        ' reaches the floor.
        If SortedPuts.Count > 2 Then

            For Each kvp As KeyValuePair(Of Single, OptionPrice) In SortedPuts
                sngDelta = kvp.Key
                oP2 = kvp.Value
                If oP2 IsNot Nothing Then
                    If oP2.VolumeToday > 5 Then
                        If oP2.Delta <> 0.0 Then
                            intOnes += 1

                            If Math.Abs(oP2.Delta) >= sngSafeDeltaRange Then
                                If intHighIDMin = 0 Then
                                    intHighIDMin = oP2.ConID
                                    sngHighDeltaMin = Math.Abs(oP2.Delta)
                                Else
                                    intHighIDMax = oP2.ConID
                                    sngHighDeltaMax = Math.Abs(oP2.Delta)
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                End If
            Next

            If mintActiveBuyPanel <> 3 Then
                OPPut1.HasCon(intHighIDMin)
                OPPut1.lDelta.Text = FormatNumber(sngHighDeltaMin * 100, 0)
            End If

            If mintActiveBuyPanel <> 4 Then
                OPPut2.HasCon(intHighIDMax)
                OPPut2.lDelta.Text = FormatNumber(sngHighDeltaMax * 100, 0)
            End If

            If intHighIDMax > 0 Then
                mblnSearchDeltas = False
            Else
                If Not lblWarning.Visible Then
                    PostWarning("Waiting for Delta values", 6)
                End If
            End If
        Else

            OPPut1.HasCon(0)
            OPPut2.HasCon(0)
        End If

    End Sub

    ''' <summary>
    ''' Switches the window to the code LockSPX and CurrentStockCode call for, tells the chart
    ''' output about it, resets the trade state and loads the new option list; nothing happens once
    ''' a buy has been sent.
    ''' </summary>
    Friend Sub ChangedStock()
        On Error Resume Next

        ' The first call after opening only caches TM and BM in rTM and rBM and returns.
        If rTM Is Nothing Then
            rTM = TM
            rBM = BM
            Exit Sub
        End If

        If mintGenState >= GeneralStates.BuyWaitState Then
            Exit Sub
        End If

        ' With the lock on and SPX already loaded there is nothing to switch; unlocked, an empty
        ' code starts at "SPX" and is then set to CurrentStockCode.
        If Me.LockSPX Then
            If mstrCode = "SPX" Then
                Exit Sub
            Else
                mstrCode = "SPX"
            End If
        Else
            If mstrCode = "" Then
                mstrCode = "SPX"
            End If

            If mstrCode <> CurrentStockCode Then
                mstrCode = CurrentStockCode
            End If
        End If

        If RM.RendaNia Then
            Text = "+" & WindowTitle & mstrCode
        Else
            Text = WindowTitle & mstrCode
        End If

        ClearBuyPanels()
        ' Writes the code padded or cut to five characters at offset 1, e.g. "SPX" becomes "SPX  "
        ' and "ABCDEF" becomes "ABCDE".
        SMLUXout.WriteString(Mid($"{mstrCode}     ", 1, 5), 1)
        mbytIncrement += 1
        If mbytIncrement > 253 Then mbytIncrement = 1
        ' The counter is bumped and written after the code, so its change follows the new code
        ' already being in place.
        SMLUXout.WriteByte(mbytIncrement, 0)

        If mintGenState = GeneralStates.BuyReadyState Then
            mintGenState = GeneralStates.NoState
            SetGeneralState()
        End If

        _dayState = GemStates.Unknown
        If _dayState <> _recentState Then
            PaintGeniusMode()
        End If

        mintGenState = GeneralStates.NoState
        SetGeneralState()

        ' Clearing the flag first means that if GetSubscriptions fails, OneSecondEvent keeps
        ' trying on later ticks.
        mblnHaveSubscriptions = False
        GetSubscriptions()

    End Sub

    ''' <summary>
    ''' Under RM.LuxuryEdition, bit 0 of the mood bits shows or hides the bad-mood icon, e.g. 3
    ''' shows it and 2 hides it.
    ''' </summary>
    Friend Sub MarketMoodChanged(vbytMarketMoodBits As Byte)
        On Error Resume Next
        If RM.LuxuryEdition Then
            picMoodBad.Visible = (vbytMarketMoodBits And 1) > 0
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the option list around the last underlying price and asks OLM to update its lists;
    ''' clearing mblnHaveSubscriptions makes the next tick subscribe again. Nothing happens while no
    ''' price above 0.01 is known.
    ''' </summary>
    Private Sub ForceReload()
        On Error Resume Next
        Dim rOL As OptionList = OLM.OptionLists(mstrCode)
        If msngLastPrice > 0.01 Then
            mblnHaveSubscriptions = False
            rOL.StockBasePrice = msngLastPrice
            rOL.RebuildLists()
            OLM.UpdateOptionLists()
        End If

    End Sub

    ''' <summary>
    ''' Takes the latest tick price, or the latest bar price when the tick price is below 0.01,
    ''' requests a small list around it for the current code, and subscribes the first expiry's
    ''' calls and puts; without a price or a list for the code it gives up until the next tick.
    ''' </summary>
    Private Sub GetSubscriptions()
        On Error Resume Next

        Dim rOL As OptionList
        Dim rLP As Single
        Dim intNum As Integer
        Do
            sngLastCallPrices(intNum) = 0
            sngLastPutPrices(intNum) = 0
            intNum += 1
        Loop Until intNum > 3

        msngLastPrice = 0.0R

        rLP = rTM.LastTickPrice(mstrCode)
        If rLP < 0.01 Then
            rLP = rBM.LastRTBPrice(mstrCode)
        End If

        If rLP > 0.01 Then
            If OLM.OptionLists.Contains(mstrCode) Then
                If mstrCode = "SPX" Then
                    ' SPX asks for UpDownToShowSPX (13) strikes, other codes for UpDownToShow
                    ' (10).
                    rOL = OLM.GetSmallList(mstrCode, rLP, UpDownToShowSPX)
                Else
                    rOL = OLM.GetSmallList(mstrCode, rLP, UpDownToShow)
                End If
            Else
                mblnHaveSubscriptions = False
                picReload.Visible = False
                Exit Sub
            End If
        Else
            mblnHaveSubscriptions = False
            picReload.Visible = False
            Exit Sub
        End If

        If rOL Is Nothing Then
            mblnHaveSubscriptions = False
            picReload.Visible = False
            GoTo GetSubscriptions_exit
        End If

        ' An empty first call block means data has not arrived yet; the warning is posted without
        ' hiding a warning already shown.
        If rOL.Calls(0).Count = 0 Then
            If mintWaitDataCountDown < 4 Then
                mintWaitDataCountDown += 1
                If Not lblWarning.Visible Then
                    PostWarning("Waiting for Option Data", 30)
                End If
            End If
        End If

        SubscribeThese(rOL.Calls(0), rOL.Puts(0), rOL)

        mdatExpiry = rOL.ExpiryBlocks(0)
        ExpiryDateFormat()

        ' Subscriptions count as present only when both calls and puts came back; the reload icon
        ' is shown only then.
        mblnHaveSubscriptions = rOL.Calls(0).Count > 0 And rOL.Puts(0).Count > 0
        picReload.Visible = mblnHaveSubscriptions

GetSubscriptions_exit:
    End Sub

    ''' <summary>
    ''' Reacts only to summaries for the code this window shows.
    ''' </summary>
    Friend Sub ChangedOptionSummary(vstrStockCode As String)
        If vstrStockCode = mstrCode Then
            ChangedStock()
        End If
    End Sub

    ''' <summary>
    ''' Refreshes the underlying price label, taking the tick price and falling back to the bar
    ''' price; the label changes only when the price moves, formatted without grouping, e.g. 4512.3
    ''' gives "SPX $4512.30".
    ''' </summary>
    Friend Sub LastPriceChanged()
        On Error Resume Next

        Dim sngLastPrice As Single

        sngLastPrice = rTM.LastTickPrice(mstrCode)
        If sngLastPrice < 0.01 Then
            sngLastPrice = rBM.LastRTBPrice(mstrCode)
        End If
        If sngLastPrice > 0.01 Then
            If msngLastPrice <> sngLastPrice Then
                lblStockPrice.Text = $"{mstrCode} ${FormatNumber(sngLastPrice, 2, TriState.False, TriState.False, TriState.False)}"
                msngLastPrice = sngLastPrice
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets _dayState from call-to-put volume ratios of the two panel rows: both at least 2 is
    ''' Emerald, both at least 10 DoubleEmerald, both at most 0.5 Ruby, both at most 0.1 DoubleRuby,
    ''' otherwise None.
    ''' </summary>
    Private Sub CheckGeniusMode()
        On Error Resume Next

        If Not mblnHaveSubscriptions Then
            _dayState = GemStates.Unknown
            Exit Sub
        End If

        ' Volumes below 1 in any panel give Unknown, which also keeps the divisions below off a
        ' zero put volume.
        If OPrices(2).VolumeToday < 1 Or OPrices(3).VolumeToday < 1 Then
            _dayState = GemStates.Unknown
            Exit Sub
        End If

        If OPrices(1).VolumeToday < 1 Or OPrices(0).VolumeToday < 1 Then
            _dayState = GemStates.Unknown
            Exit Sub
        End If


        ' Example: calls 300 and 250 against puts 100 and 20 give ratios 3.0 and 12.5; both reach
        ' 2 but not both 10, so the state is Emerald.
        CPRatio1 = OPrices(0).VolumeToday / OPrices(2).VolumeToday
        CPRatio2 = OPrices(1).VolumeToday / OPrices(3).VolumeToday

        If CPRatio1 >= 2.0F And CPRatio2 >= 2.0F Then
            If CPRatio1 >= 10.0F And CPRatio2 >= 10.0F Then
                _dayState = GemStates.DoubleEmerald
            Else
                _dayState = GemStates.Emerald
            End If
        ElseIf CPRatio1 <= 0.5F And CPRatio2 <= 0.5F Then
            If CPRatio1 <= 0.1F And CPRatio2 <= 0.1F Then
                _dayState = GemStates.DoubleRuby
            Else
                _dayState = GemStates.Ruby
            End If
        Else
            _dayState = GemStates.None
        End If


    End Sub

    ''' <summary>
    ''' Records the state being painted so UpdatePrices and ChangedStock repaint only on change; the
    ''' double states show both gem images, the single ones one, and Unknown or None hide all four.
    ''' </summary>
    Private Sub PaintGeniusMode()
        On Error Resume Next

        _recentState = _dayState
        Select Case _dayState

            Case GemStates.DoubleEmerald
                picEmerald.Visible = True
                picEmerald2.Visible = True
                picRuby.Visible = False
                picRuby2.Visible = False
            Case GemStates.Emerald
                picEmerald.Visible = True
                picEmerald2.Visible = False
                picRuby.Visible = False
                picRuby2.Visible = False
            Case GemStates.Ruby
                picRuby.Visible = True
                picRuby2.Visible = False
                picEmerald.Visible = False
                picEmerald2.Visible = False
            Case GemStates.DoubleRuby
                picRuby.Visible = True
                picRuby2.Visible = True
                picEmerald.Visible = False
                picEmerald2.Visible = False
            Case Else
                picEmerald.Visible = False
                picEmerald2.Visible = False
                picRuby.Visible = False
                picRuby2.Visible = False
        End Select

    End Sub

    ''' <summary>
    ''' Shows the panels for the current state; NoState also clears the selection and resets the buy
    ''' and sell bookkeeping, and SellReady sets the scale's price step.
    ''' </summary>
    Private Sub SetGeneralState()

        On Error Resume Next

        Select Case mintGenState
            Case GeneralStates.NoState
                ClearCallPutSelect()
                pnlBuy.Visible = True
                butBUY.Visible = False
                butCancelBuy.Visible = False
                lblNoBuyYet.Visible = True
                pnlSellDump.Visible = False
                pnlResult.Visible = False
                lblDeltaRange.Visible = True
                lblRange1.Visible = True
                lblRange2.Visible = True
                lblRange3.Visible = True

                BuyCost = 0
                BuyCostOption = 0
                BuyFilled = 0
                HoldingAmount = 0
                BuyOrderID = 0
                SellOrderID = 0
                SellOrderError = ""

            Case GeneralStates.BuyReadyState
                pnlBuy.Visible = True
                lblNoBuyYet.Visible = False
                butBUY.Visible = True
                butCancelBuy.Visible = False
                pnlSellDump.Visible = False
                pnlResult.Visible = False
                lblDeltaRange.Visible = True
                lblRange1.Visible = True
                lblRange2.Visible = True
                lblRange3.Visible = True
                SellOrderError = ""

            Case GeneralStates.BuyWaitState
                pnlBuy.Visible = True
                lblNoBuyYet.Visible = False
                butBUY.Visible = False
                butCancelBuy.Visible = True
                pnlSellDump.Visible = False
                pnlResult.Visible = False
                ' The delta range selectors are hidden once a buy is sent, so the range cannot
                ' change during the order.
                lblDeltaRange.Visible = False
                lblRange1.Visible = False
                lblRange2.Visible = False
                lblRange3.Visible = False
                SellOrderError = ""

            Case GeneralStates.SellReadyState
                pnlBuy.Visible = False
                pnlSellDump.Visible = True
                butCancelBuy.Visible = False
                butCancelBuy2.Visible = CanCancelBuy()
                butCancelClose.Visible = False
                pnlResult.Visible = False
                pScale.MoveColorBar(0)
                ' Scale step: SPX at a cost of 3 or less uses 0.05 and other codes 0.02; costs
                ' above 3 use 0.1.
                If mstrCode = "SPX" Then
                    pScale.SPXMode = True
                    If BuyCostOption <= 3 Then
                        pScale.SetLabelPriceRange(0.05, 2)
                    Else
                        pScale.SetLabelPriceRange(0.1, 2)
                    End If
                Else
                    pScale.SPXMode = False
                    If BuyCostOption <= 3 Then
                        pScale.SetLabelPriceRange(0.02, 2)
                    Else
                        pScale.SetLabelPriceRange(0.1, 2)
                    End If
                End If

            Case GeneralStates.SellWaitState
                pnlBuy.Visible = False
                pnlSellDump.Visible = True
                butCancelBuy2.Visible = False
                ' The close-cancel button follows whether a sell is still open and cancellable.
                butCancelClose.Visible = CanCancelClose()

            Case GeneralStates.SellStateFilled
                pnlBuy.Visible = False
                pnlSellDump.Visible = False
                butCancelClose.Visible = False
                lblResult.Text = ""
                pnlResult.Visible = True

            Case GeneralStates.CompleteState
                pnlBuy.Visible = False
                pnlSellDump.Visible = False
                pnlResult.Visible = True
        End Select
    End Sub

    ''' <summary>
    ''' Applies a delta range. A new value clears the selection, is saved to the registry, drops a
    ''' pending selection and is passed to the status window; every call marks the matching label
    ''' for 30, 50 or 70, recomputes the floor and requests a new search.
    ''' </summary>
    Friend Sub SetDeltaRange(MidDeltaRange As Integer)

        On Error Resume Next

        If mintMidDeltaRange <> MidDeltaRange Then
            ClearCallPutSelect()

            mintMidDeltaRange = MidDeltaRange
            My.Computer.Registry.SetValue(Me.RegPath, "DeltaRange", MidDeltaRange.ToString)

            If mintGenState = GeneralStates.BuyReadyState Then
                mintGenState = GeneralStates.NoState
                SetGeneralState()
            End If

            If ATStatusVisible Then
                frmATStatus.SetDelta(MidDeltaRange)
            End If
        End If

        Select Case MidDeltaRange
            Case 30
                lblRange1.ImageIndex = 1
                lblRange1.ImageAlign = ContentAlignment.MiddleCenter
                lblRange2.ImageIndex = -1
                lblRange3.ImageIndex = -1
            Case 50
                lblRange2.ImageIndex = 1
                lblRange2.ImageAlign = ContentAlignment.MiddleCenter
                lblRange1.ImageIndex = -1
                lblRange3.ImageIndex = -1
            Case 70
                lblRange3.ImageIndex = 1
                lblRange3.ImageAlign = ContentAlignment.MiddleCenter
                lblRange1.ImageIndex = -1
                lblRange2.ImageIndex = -1
        End Select
        ' Example: 70 gives a floor of 60, which SearchDeltas reads as 0.60.
        mintDeltaBottomRange = mintMidDeltaRange - UpDownToShow
        mblnSearchDeltas = True

    End Sub

    ''' <summary>
    ''' Sends the chart an estimate of the underlying price at which the option would reach a
    ''' target: 1.1 times its last price before buying, then the sell limit or 1.1 times the cost,
    ''' and writes 0 once to clear it when there is no active trade.
    ''' </summary>
    Private Sub SendPriceEstimateToChart()
        On Error Resume Next

        Dim sngEstimate As Single = 0

        If mblnHaveSubscriptions Then
            If FastTradeConID > 0 Then
                If mintGenState < GeneralStates.CompleteState Then
                    Dim sngOurPrice As Single
                    ' Before a buy the price is refreshed from OSM; afterwards OPrice is used as
                    ' last set by the buy or sell code.
                    If mintGenState < GeneralStates.BuyWaitState Then
                        OPrice = OSM.Items(FastTradeConID)
                        sngOurPrice = OPrice.LastPrice * 1.1F
                    Else
                        If SellPriceOption < 0.01 Then
                            sngOurPrice = CSng(BuyCostOption) * 1.1F
                        Else
                            sngOurPrice = SellPriceOption
                        End If
                    End If

                    Dim sngOurDelta As Single = OPrice.DeltaSimple
                    Dim sngDifference As Single = sngOurPrice - OPrice.LastPrice

                    ' The marker delta is taken when none is set, and later refreshed only while
                    ' the target is within 1 of the last price.
                    If msngDeltaForMarker < 1 Then
                        msngDeltaForMarker = sngOurDelta
                    Else
                        If Math.Abs(sngDifference) < 1 Then
                            msngDeltaForMarker = sngOurDelta
                        End If
                    End If

                    LastPriceChanged()
                    If OPrice.IsCall Then
                        ' Converts the price difference through delta: last 2.00, target 2.20 and
                        ' delta 40 give 100 × 0.20 / 40 = 0.5, so 4500 becomes 4500.5 for a call
                        ' or 4499.5 for a put.
                        sngEstimate = msngLastPrice + (100 * sngDifference / msngDeltaForMarker)
                    Else
                        sngEstimate = msngLastPrice - (100 * sngDifference / msngDeltaForMarker)
                    End If

                    ' A new estimate is sent only while the difference is within 0.75, or when
                    ' none has been sent yet.
                    If Math.Abs(sngDifference) <= 0.75 Or msngLastSentPrice < 1 Then
                        msngLastSentPrice = sngEstimate
                        SMLUXout.WriteSingle(sngEstimate, 8)
                    End If
                Else
                    If msngLastSentPrice <> 0 Then
                        SMLUXout.WriteSingle(0, 8)
                        msngLastSentPrice = 0
                    End If
                End If
            Else
                If msngLastSentPrice <> 0 Then
                    SMLUXout.WriteSingle(0, 8)
                    msngLastSentPrice = 0
                End If

            End If
        Else
            If msngLastSentPrice <> 0 Then
                SMLUXout.WriteSingle(0, 8)
                msngLastSentPrice = 0
            End If
        End If

    End Sub

    ''' <summary>
    ''' Handles order status for the selected contract: a filled BUY while in BuyWait records the
    ''' costs and holdings and moves to SellReady, a filled SELL while in SellWait records the sale
    ''' and marks the trade filled.
    ''' </summary>
    Friend Sub OrderStatusUpdate(o As OrderPlaced)

        On Error Resume Next

        If o.ConID = FastTradeConID Then
            Select Case UCase(o.IBOrder.Action)
                Case "BUY"
                    If o.status = "Filled" Then
                        If mintGenState = GeneralStates.BuyWaitState Then
                            BuyCost = o.avgFillPrice * 100
                            BuyCostOption = Math.Round(o.avgFillPrice, 2)
                            ' The state is set before HoldingChanged so SellReady picks its scale
                            ' step from the BuyCostOption just set.
                            mintGenState = GeneralStates.SellReadyState
                            SetGeneralState()
                            HoldingChanged(CInt(o.filled))
                        End If
                    End If
                Case "SELL"
                    If o.status = "Filled" Then
                        If mintGenState = GeneralStates.SellWaitState Then
                            SellCost = CSng(o.avgFillPrice * 100)
                            HoldingChanged(0)
                            mintGenState = GeneralStates.SellStateFilled
                            SetGeneralState()
                        End If
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Adds up option positions for the selected contract from IBPM.dataList, takes the cost from
    ''' avgCost (per contract, e.g. 245 becomes 2.45 per share), and calls HoldingChanged only when
    ''' the total differs from HoldingAmount.
    ''' </summary>
    Friend Sub UpdatePositions()
        On Error Resume Next

        Dim I As Integer = 0

        For Each oP As OnePosition In IBPM.dataList
            If oP.contract.SecType = "OPT" Then
                If oP.ConID = FastTradeConID Then
                    Select Case oP.contract.Right
                        Case "C"
                            I += oP.pos
                            BuyCostOption = Math.Round(oP.avgCost / 100, 2)
                            BuyCost = oP.avgCost
                            frmIBErrors.AddDebug(0, "Fast", $"Calls {HoldingAmount.ToString}")
                        Case "P"
                            I += oP.pos
                            BuyCostOption = Math.Round(oP.avgCost / 100, 2)
                            BuyCost = oP.avgCost
                            frmIBErrors.AddDebug(0, "Fast", $"Puts {HoldingAmount.ToString}")
                    End Select
                End If
            End If
        Next
        If HoldingAmount <> I Then
            HoldingChanged(I)
        End If


    End Sub

    ''' <summary>
    ''' Moves the scale's colour bar to the gain per share, e.g. midpoint 2.63 against cost 2.40
    ''' gives 0.23.
    ''' </summary>
    Friend Sub UpdatePriceGain()
        On Error Resume Next


        Dim rOP As OptionPrice = OSM.Items(FastTradeConID)

        Dim sngMid As Single = rOP.MidPoint
        Dim sngDifference As Single = sngMid - CSng(BuyCostOption)
        sngDifference = Math.Round(sngDifference, 2)

        pScale.MoveColorBar(sngDifference)


    End Sub

    ''' <summary>
    ''' Works out the trade result from average buy and sell fill prices of orders numbered from
    ''' BuyOrderID on, shows the percentage with a gain, loss or flat image, and moves to
    ''' CompleteState with a 5-second timer.
    ''' </summary>
    Private Sub ShowResult()
        Dim dblTot As Double, intTot As Integer

        Dim dblNowTot As Double, intNowTot As Integer

        On Error Resume Next

        frmIBErrors.AddDebug(FastTradeConID, "Fast", $"Show Result above {BuyOrderID.ToString}")

        lblResult.Text = ""

        For Each OP As OrderPlaced In IBOM.AllOrderDetails.Values
            If OP.ConID = FastTradeConID Then
                ' With BuyOrderID at 0, every order for the contract counts.
                If OP.OrderID >= BuyOrderID Then
                    Select Case UCase(OP.IBOrder.Action)
                        Case "BUY"
                            If OP.filled > 0 Then
                                dblTot += OP.avgFillPrice * CInt(OP.filled)
                                intTot += CInt(OP.filled)
                            End If
                        Case "SELL"
                            If Math.Abs(OP.filled) > 0 Then
                                dblNowTot += Math.Abs(OP.avgFillPrice) * Math.Abs(CInt(OP.filled))
                                intNowTot += Math.Abs(CInt(OP.filled))
                            End If
                    End Select
                End If
            End If
        Next
        frmIBErrors.AddDebug(FastTradeConID, "Fast", $"{FormatNumber(dblTot, 2)}x{intTot.ToString}  Sold:{FormatNumber(dblNowTot, 2)}x{intNowTot.ToString}")

        Dim rProfitPercent As Double
        If intTot > 0 And intNowTot > 0 Then
            dblTot /= intTot
            dblNowTot /= intNowTot
            ' Example: bought 2 at 2.40 and sold 2 at 2.64 gives 100 × 0.24 / 2.40 = 10.0 %.
            rProfitPercent = 100 * (dblNowTot - dblTot) / dblTot
            lblResult.Top = picResult.Top + picResult.Height + 1
            lblResult.Left = 0
            lblResult.Width = ClientSize.Width
            lblResult.Height = ClientSize.Height - lblResult.Top

            lblResult.Text = $"{FormatNumber(rProfitPercent, 1)} %"

            lblResult.Visible = True
            lblResult.BringToFront()
        Else
            rProfitPercent = 0

            lblResult.Text = "unknown"
            lblResult.Visible = False
        End If

        ' Image 2 marks a loss below -0.01 %, image 0 a gain above 0.01 %, image 1 anything in
        ' between, including the unknown case.
        Select Case rProfitPercent
            Case Is < -0.01
                picResult.BackgroundImage = imlResults.Images(2)
            Case Is > 0.01
                picResult.BackgroundImage = imlResults.Images(0)
            Case Else
                picResult.BackgroundImage = imlResults.Images(1)
        End Select

        tmrResult.Enabled = False
        tmrResult.Interval = 5000
        tmrResult.Enabled = True
        mintGenState = GeneralStates.CompleteState
        SetGeneralState()

    End Sub

    ''' <summary>
    ''' Empties the four panels with HasCon(0), zeroes their cached prices and resets the buy cost
    ''' figures.
    ''' </summary>
    Private Sub ClearBuyPanels()
        On Error Resume Next

        sngLastCallPrices(0) = 0
        OpCall1.HasCon(0)
        sngLastCallPrices(1) = 0
        OpCall2.HasCon(0)
        sngLastPutPrices(0) = 0
        OPPut1.HasCon(0)
        sngLastPutPrices(1) = 0
        OPPut2.HasCon(0)
        BuyCost = 0
        BuyCostOption = 0
        BuyFilled = 0

    End Sub


    ''' <summary>
    ''' Removes the highlight and selection: the panel index, FastTradeConID and OptCode are
    ''' cleared.
    ''' </summary>
    Private Sub ClearCallPutSelect()
        On Error Resume Next

        mintActiveBuyPanel = 0
        OpCall1.BackgroundImage = Nothing
        OpCall2.BackgroundImage = Nothing
        OPPut1.BackgroundImage = Nothing
        OPPut2.BackgroundImage = Nothing
        FastTradeConID = 0
        OptCode = ""

    End Sub

    ''' <summary>
    ''' Highlights panel 1 to 4, makes its contract FastTradeConID, moves to BuyReady, starts the
    ''' 20-tick selection countdown and resets the chart marker.
    ''' </summary>
    Private Sub SetCallPutSelect(vintPane As Short)
        On Error Resume Next

        If mintActiveBuyPanel > 0 Then
            ClearCallPutSelect()
        End If
        mintActiveBuyPanel = vintPane
        Select Case mintActiveBuyPanel
            Case 1
                OpCall1.BackgroundImage = picCallBack.Image
                FastTradeConID = OpCall1.CONID
                ContractType = "Call"

            Case 2
                OpCall2.BackgroundImage = picCallBack.Image

                FastTradeConID = OpCall2.CONID
                ContractType = "Call"
            Case 3
                OPPut1.BackgroundImage = picPutBack.Image

                FastTradeConID = OPPut1.CONID
                ContractType = "Put"
            Case 4
                OPPut2.BackgroundImage = picPutBack.Image

                FastTradeConID = OPPut2.CONID
                ContractType = "Put"
        End Select

        mintGenState = GeneralStates.BuyReadyState
        SetGeneralState()

        mintSelectCount = 20
        msngLastSentPrice = 0
        msngDeltaForMarker = 0

    End Sub

    ''' <summary>
    ''' Lines up the reload and topmost icons to the left of the lighthouse icon with 2-pixel gaps;
    ''' ResizeControls repeats this on each resize.
    ''' </summary>
    Private Sub InitControls()
        On Error Resume Next
        pnlBuy.Left = 0
        pnlResult.Left = 0
        pnlSellDump.Left = 0

        picTopMostOff.Left = (picLighthouse.Left - picTopMostOff.Width) - 2
        picTopMostOn.Left = picTopMostOff.Left
        picReload.Left = (picTopMostOff.Left - picTopMostOff.Width) - 2

    End Sub

    ''' <summary>
    ''' The lighthouse icon shows while any of the three counts is above 0.
    ''' </summary>
    Friend Sub StampCountChanged()
        On Error Resume Next
        picLighthouse.Visible = (OptionXCount + BuyConfirmCount + CloseConfirmCount) > 0
    End Sub

    ''' <summary>
    ''' Disposal and the focus handoff run only when ShowOther started the close.
    ''' </summary>
    Private Sub FastTrade_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        If mblnShowOther Then
            On Error Resume Next

            MyBase.Dispose()

            SetFocusFastSimTrade(False)

        End If

    End Sub
    ''' <summary>
    ''' Stops both timers, clears selection and cached managers so the next Display starts afresh,
    ''' makes sure the registry key exists and saves the window location.
    ''' </summary>
    Private Sub frm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        On Error Resume Next

        FastTradeVisible = False
        tmrSecond.Enabled = False
        FastTradeConID = 0
        msngDeltaForMarker = 0
        tmrMarker.Enabled = False
        ContractType = ""
        OptCode = ""

        rTM = Nothing
        rBM = Nothing

        My.Computer.Registry.CurrentUser.CreateSubKey(RegPath.Substring("HKEY_CURRENT_USER\".Length)).Close()

        ActiveCalls = Nothing
        ActivePuts = Nothing

        Dim strLoc As String
        strLoc = FormDimensionsToString(Me, False, False)
        My.Computer.Registry.SetValue(Me.RegPath, "Location", strLoc)

    End Sub

    ''' <summary>
    ''' Keys go to ProcessKeystroke first; an unhandled key when LastKeyALTZ is set puts the window
    ''' back in its default place.
    ''' </summary>
    Private Sub frm_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        On Error Resume Next

        e.Handled = ProcessKeystroke(CShort(e.KeyCode), e.Shift, e.Control, e.Alt, Me)
        If Not e.Handled Then
            If LastKeyALTZ Then
                ResetFormPosition()
            End If
        End If
    End Sub

    Private Sub FastTrade_Load(sender As Object, e As EventArgs) Handles Me.Load

    End Sub

    ''' <summary>
    ''' Minimized windows (WindowState 1) are not laid out.
    ''' </summary>
    Private Sub frm_MinMaxWindow(sender As Object, e As EventArgs) Handles Me.SizeChanged
        On Error Resume Next

        If WindowState = 1 Then
            Exit Sub
        End If
        ResizeControls()
    End Sub

    ''' <summary>
    ''' Clicking the result image ends the result display early, through the same handler the
    ''' 5-second timer uses.
    ''' </summary>
    Private Sub tmrResult_Tick(sender As Object, e As EventArgs) Handles tmrResult.Tick, picResult.Click


        On Error Resume Next
        tmrResult.Enabled = False
        mintGenState = GeneralStates.NoState
        SetGeneralState()

    End Sub

    Private Sub tmrSecond_Tick(sender As Object, e As EventArgs) Handles tmrSecond.Tick
        On Error Resume Next
        OneSecondEvent()
    End Sub

    ''' <summary>
    ''' Buys the contract in the selected panel: its option code is looked up in OSM, and no order
    ''' is sent when there is no selection or no code; the position label shows "pending" in every
    ''' case.
    ''' </summary>
    Private Sub butBUY_Click(sender As Object, e As EventArgs) Handles butBUY.Click

        On Error Resume Next

        Dim intThisID As Integer
        Select Case mintActiveBuyPanel
            Case 1
                intThisID = OpCall1.CONID
                ContractType = "Call"
            Case 2
                intThisID = OpCall2.CONID
                ContractType = "Call"
            Case 3
                intThisID = OPPut1.CONID
                ContractType = "Put"
            Case 4
                intThisID = OPPut2.CONID
                ContractType = "Put"
        End Select

        If intThisID > 0 Then
            OPrice = OSM.Items(intThisID)
            OptCode = OPrice.OptCode
            If Len(OptCode) > 0 Then
                FastTradeConID = intThisID
                BuyOptCode = OptCode
                SendBuyOrder()
                If Len(BuyOrderError) = 0 Then
                    mintGenState = GeneralStates.BuyWaitState
                    SetGeneralState()
                End If
            End If
        End If
        SetPositionLabel("pending")


    End Sub

    ''' <summary>
    ''' Both buy-cancel buttons cancel the same bound buy order.
    ''' </summary>
    Private Sub butCancelBuy_Click(sender As Object, e As EventArgs) Handles butCancelBuy.Click, butCancelBuy2.Click
        On Error Resume Next
        frmIBErrors.AddDebug(0, "Click", "BuyCancel")
        SendCancelBuy()
    End Sub

    Private Sub butCancelClose_Click(sender As Object, e As EventArgs) Handles butCancelClose.Click
        On Error Resume Next
        frmIBErrors.AddDebug(0, "Click", "SellCancel")
        SendCancelClose()
    End Sub

    Private Sub butDump_Click(sender As Object, e As EventArgs) Handles butDump.Click
        On Error Resume Next
        frmIBErrors.AddDebug(0, "Click", "Dump")
        SendDumpOrder()
    End Sub

    Private Sub butSell_Click(sender As Object, e As EventArgs) Handles butSell.Click
        On Error Resume Next
        frmIBErrors.AddDebug(0, "Click", "Sell")
        SendSellOrder()
    End Sub

    ''' <summary>
    ''' The same toggle serves both icons; SPXLockChanged saves it and switches the stock when
    ''' needed.
    ''' </summary>
    Private Sub imgLocked_Click(sender As Object, e As EventArgs) Handles imgLocked.Click
        On Error Resume Next
        LockSPX = Not LockSPX
        SPXLockChanged()
    End Sub

    Private Sub imgUnlock_Click(sender As Object, e As EventArgs) Handles imgUnlock.Click
        On Error Resume Next
        LockSPX = Not LockSPX
        SPXLockChanged()
    End Sub

    Private Sub lblRange1_Click(sender As Object, e As EventArgs) Handles lblRange1.Click
        On Error Resume Next
        SetDeltaRange(30)

    End Sub

    Private Sub lblRange2_Click(sender As Object, e As EventArgs) Handles lblRange2.Click
        On Error Resume Next
        SetDeltaRange(50)

    End Sub

    Private Sub lblRange3_Click(sender As Object, e As EventArgs) Handles lblRange3.Click
        On Error Resume Next
        SetDeltaRange(70)

    End Sub

    ''' <summary>
    ''' The quick sell labels set the limit at 5 %, 10 % or 20 % above the per-share cost, e.g. 10 %
    ''' of 2.40 adds 0.24.
    ''' </summary>
    Private Sub lblSell10_Click(sender As Object, e As EventArgs) Handles lblSell10.Click
        On Error Resume Next
        SendSellAtPriceDifference(BuyCostOption * 0.1)

    End Sub

    Private Sub lblSell20_Click(sender As Object, e As EventArgs) Handles lblSell20.Click
        On Error Resume Next
        SendSellAtPriceDifference(BuyCostOption * 0.2)

    End Sub

    Private Sub lblSell5_Click(sender As Object, e As EventArgs) Handles lblSell5.Click
        On Error Resume Next
        SendSellAtPriceDifference(BuyCostOption * 0.05)

    End Sub

    ''' <summary>
    ''' A panel can be picked only when it holds a contract and the market is open; a closed market
    ''' shows a warning, and an empty panel while open is ignored.
    ''' </summary>
    Private Sub OpCall1_Click(sender As Object, e As EventArgs) Handles OpCall1.Click, OpCall1.ClickFace
        On Error Resume Next

        If OpCall1.CONID > 0 And MarketOpen Then
            lblNoBuyYet.Visible = False
            butBUY.Visible = True
            SetCallPutSelect(1)
        ElseIf MarketOpen = False Then
            PostWarning("Market is closed")
        End If

    End Sub

    Private Sub OpCall2_Click(sender As Object, e As EventArgs) Handles OpCall2.Click, OpCall2.ClickFace
        On Error Resume Next

        If OpCall2.CONID > 0 And MarketOpen Then
            lblNoBuyYet.Visible = False
            butBUY.Visible = True
            SetCallPutSelect(2)
        ElseIf MarketOpen = False Then
            PostWarning("Market is closed")
        End If

    End Sub

    Private Sub OPPut1_Click(sender As Object, e As EventArgs) Handles OPPut1.Click, OPPut1.ClickFace
        On Error Resume Next

        If OPPut1.CONID > 0 And MarketOpen Then
            lblNoBuyYet.Visible = False
            butBUY.Visible = True
            SetCallPutSelect(3)
        ElseIf MarketOpen = False Then
            PostWarning("Market is closed")
        End If


    End Sub

    Private Sub OPPut2_Click(sender As Object, e As EventArgs) Handles OPPut2.Click, OPPut2.ClickFace
        On Error Resume Next

        If OPPut2.CONID > 0 And MarketOpen Then
            lblNoBuyYet.Visible = False
            butBUY.Visible = True
            SetCallPutSelect(4)
        ElseIf MarketOpen = False Then
            PostWarning("Market is closed")
        End If


    End Sub

    ''' <summary>
    ''' Each pricing icon stores its choice through OMS, redraws the highlight, and reloads the two
    ''' settings windows that are open so they show the same choice.
    ''' </summary>
    Private Sub picBSAsk_Click(sender As Object, e As EventArgs) Handles picBSAsk.Click
        On Error Resume Next

        OMS.BuyAt = OrderBuySellPricing.BSAsk
        OMS.SaveSettings()
        BuyAtUpdated()
        If BuySellSettingsSPXVisible Then
            frmBuySellSPX.LoadSettings()
        End If
        If BuySellSettingsVisible Then
            frmBuySellSettings.LoadSettings()
        End If

    End Sub

    Private Sub picBSBid_Click(sender As Object, e As EventArgs) Handles picBSBid.Click
        On Error Resume Next

        OMS.BuyAt = OrderBuySellPricing.BSBid
        OMS.SaveSettings()
        BuyAtUpdated()
        If BuySellSettingsSPXVisible Then
            frmBuySellSPX.LoadSettings()
        End If
        If BuySellSettingsVisible Then
            frmBuySellSettings.LoadSettings()
        End If

    End Sub

    Private Sub picBSMarket_Click(sender As Object, e As EventArgs) Handles picBSMarket.Click
        On Error Resume Next

        OMS.BuyAt = OrderBuySellPricing.BSDMarket
        OMS.SaveSettings()
        BuyAtUpdated()
        If BuySellSettingsSPXVisible Then
            frmBuySellSPX.LoadSettings()
        End If
        If BuySellSettingsVisible Then
            frmBuySellSettings.LoadSettings()
        End If

    End Sub

    Private Sub picBSMid_Click(sender As Object, e As EventArgs) Handles picBSMid.Click
        On Error Resume Next

        OMS.BuyAt = OrderBuySellPricing.BSMid
        OMS.SaveSettings()
        BuyAtUpdated()
        If BuySellSettingsSPXVisible Then
            frmBuySellSPX.LoadSettings()
        End If
        If BuySellSettingsVisible Then
            frmBuySellSettings.LoadSettings()
        End If

    End Sub

    ''' <summary>
    ''' The reload icon is hidden until GetSubscriptions shows it again after a successful
    ''' subscription.
    ''' </summary>
    Private Sub picReload_Click(sender As Object, e As EventArgs) Handles picReload.Click
        On Error Resume Next
        PostWarning("Requesting Option Data", UpDownToShow)

        ForceReload()
        picReload.Visible = False
    End Sub

    Private Sub picSettingsBuySell_Click(sender As Object, e As EventArgs) Handles picSettingsBuySell.Click
        On Error Resume Next

        frmBuySellSPX.Display(False)
    End Sub

    Private Sub picTopMostOff_Click(sender As Object, e As EventArgs) Handles picTopMostOff.Click
        On Error Resume Next
        MakeTopMost(True, True)
    End Sub

    Private Sub picTopMostOn_Click(sender As Object, e As EventArgs) Handles picTopMostOn.Click
        On Error Resume Next
        MakeTopMost(False, True)
    End Sub

    ''' <summary>
    ''' A scale label click sends a sell at cost plus that label's offset.
    ''' </summary>
    Private Sub pScale_ClickLabel(PriceOffset As Single) Handles pScale.ClickLabel
        On Error Resume Next
        SendSellAtPriceDifference(PriceOffset)
    End Sub

    ''' <summary>
    ''' Lays controls out in proportion to the window: panels take 23 % of the width and half the
    ''' height less 18, big buttons are squares of the smaller of 45 % of width and 40 % of height,
    ''' e.g. width 500 and height 491 give 196.
    ''' </summary>
    Private Sub ResizeControls()

        On Error Resume Next

        Dim intHeight As Integer = Me.ClientSize.Height
        Dim utilSize As Size, UpDownSize As Size

        utilSize = New Size(Me.Width, intHeight)
        pnlBuy.Size = utilSize
        pnlSellDump.Size = utilSize
        pnlResult.Size = utilSize

        picSettingsBuySell.Left = Me.ClientSize.Width - picSettingsBuySell.Width
        picLighthouse.Left = (picSettingsBuySell.Left - picLighthouse.Width) - 2
        picTopMostOff.Left = (picLighthouse.Left - picTopMostOff.Width) - 2
        picTopMostOn.Left = picTopMostOff.Left
        picReload.Left = (picTopMostOff.Left - picTopMostOff.Width) - 2

        UpDownSize = New Size(Me.Width * 0.23, intHeight * 0.5R - 18)


        OpCall1.Size = UpDownSize
        OpCall2.Size = UpDownSize
        OPPut1.Size = UpDownSize
        OPPut2.Size = UpDownSize

        OPPut1.Left = OpCall1.Width

        OPPut2.Left = OpCall1.Width


        OpCall2.Top = OpCall1.Top + OpCall1.Height
        OPPut2.Top = OpCall2.Top

        Dim intXmid As Integer = Me.Width \ 2
        Dim intYmid As Integer = intHeight \ 2

        ' Math.Min returns a Double; assigning it to an Integer rounds it, so 196.4 becomes 196.
        Dim buysize As Integer = Math.Min(Me.Width * 0.45, intHeight * 0.4)
        Dim utilityPoint As Size = New Size(buysize, buysize)

        butBUY.Size = utilityPoint
        butBUY.Left = intXmid
        butBUY.Top = intHeight * 0.2

        butCancelBuy.Size = utilityPoint
        butCancelBuy.Left = intXmid
        butCancelBuy.Top = butBUY.Top

        imgLocked.Left = Me.ClientSize.Width - imgLocked.Width
        imgLocked.Top = picSettingsBuySell.Height

        imgUnlock.Left = imgLocked.Left
        imgUnlock.Top = imgLocked.Top

        butCancelBuy2.Size = utilityPoint
        butCancelBuy2.Left = 0
        butCancelBuy2.Top = butBUY.Top

        butCancelClose.Width = buysize \ 2
        butCancelClose.Height = buysize \ 2

        butCancelClose.Top = butSell.Top + butSell.Height - (butCancelClose.Height \ 2)
        butCancelClose.Left = Me.Width - butCancelClose.Width - 3

        butDump.Size = utilityPoint
        butDump.Left = intXmid
        butDump.Top = intYmid * 1.05

        butSell.Size = utilityPoint
        butSell.Left = intXmid
        butSell.Top = intHeight * 0.1

        lblNoBuyYet.Left = intXmid
        lblNoBuyYet.Top = lblExpiryDate.Top + lblExpiryDate.Height + 1

        lblNoBuyYet.Font = OpCall1.lDelta.Font
        lblExpiry.Left = butBUY.Left

        lblExpiryDate.Left = lblExpiry.Left + lblExpiry.Width + 2

        lblStockPrice.Left = butBUY.Left

        lblDeltaRange.Top = butBUY.Top + butBUY.Height + UpDownToShow
        lblDeltaRange.Left = butBUY.Left
        lblDeltaRange.Font = lblNoBuyYet.Font

        lblRange1.Font = lblNoBuyYet.Font
        lblRange1.Left = butBUY.Left
        lblRange1.Top = lblDeltaRange.Top + lblDeltaRange.Height + 3

        lblRange2.Font = lblRange1.Font
        lblRange2.Left = lblRange1.Left
        lblRange2.Top = lblRange1.Top + lblRange1.Height + 3

        lblRange3.Font = lblRange1.Font
        lblRange3.Left = lblRange2.Left
        lblRange3.Top = lblRange2.Top + lblRange2.Height + 3

        ' The four pricing icons form a column 34 pixels from the right edge, 37 pixels apart,
        ' starting level with the first range label.
        picBSMarket.Top = lblRange1.Top
        picBSMarket.Left = ClientSize.Width - 34

        picBSAsk.Top = picBSMarket.Top + 37
        picBSAsk.Left = picBSMarket.Left

        picBSMid.Top = picBSAsk.Top + 37
        picBSMid.Left = picBSMarket.Left

        picBSBid.Top = picBSMid.Top + 37
        picBSBid.Left = picBSMarket.Left

        pScale.Height = intHeight
        pScale.Width = Me.Width * 0.35
        pScale.ResizeLabels()

        lblPosition.Left = pScale.Width
        lblPosition.Width = Me.Width * 0.65
        SetPositionLabel(lblPosition.Text)

        lblSell5.Top = ClientSize.Height - lblSell5.Height - 2
        lblSell10.Top = lblSell5.Top
        lblSell20.Top = lblSell5.Top

        lblSell5.Left = lblPosition.Left
        lblSell10.Left = lblSell5.Left + lblSell5.Width + 4
        lblSell20.Left = lblSell10.Left + lblSell10.Width + 4

        picResult.Size = utilityPoint
        picResult.Top = intHeight * 0.2
        picResult.Left = (Me.Width - utilityPoint.Width) \ 2


        lblResult.Top = picResult.Top + picResult.Height + 1
        lblResult.Left = 0
        lblResult.Width = ClientSize.Width


    End Sub

    Private Sub FastTrade_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
        On Error Resume Next

        ResizeControls()
    End Sub

    ''' <summary>
    ''' Shows the matching topmost icon, sets TopMost, and when asked saves "1" for on or an empty
    ''' string for off, which Display reads back as off.
    ''' </summary>
    Private Sub MakeTopMost(vState As Boolean, vblnStore As Boolean)
        On Error Resume Next


        picTopMostOff.Visible = Not vState
        picTopMostOn.Visible = vState
        Me.TopMost = vState
        If vblnStore Then
            Dim strValue As String = ""
            If vState Then
                strValue = "1"
            End If
            My.Computer.Registry.SetValue(Me.RegPath, "OnTop", strValue)
        End If
    End Sub

    ''' <summary>
    ''' Restores the saved location string with FormDimensionsFromString, or puts the window at the
    ''' top left when none is stored.
    ''' </summary>
    Private Sub MoveIntoPlace()
        On Error Resume Next

        Dim KeyName As String = "Location"
        Dim strValue As String
        strValue = My.Computer.Registry.GetValue(Me.RegPath, KeyName, "")

        If Len(strValue) > 0 Then
            FormDimensionsFromString(Me, strValue)
        Else
            Me.Left = 0
            Me.Top = 0

        End If
    End Sub

    ''' <summary>
    ''' Default placement: top left, normal state, 500 by 500.
    ''' </summary>
    Private Sub ResetFormPosition()
        On Error Resume Next
        Me.Left = 0
        Me.Top = 0
        Me.WindowState = 0
        Me.Width = 500
        Me.Height = 500

    End Sub

    ''' <summary>
    ''' Before anything is held, errors show as a 16-tick warning; from SellReady on they show in
    ''' the error label.
    ''' </summary>
    Friend Sub PostIBError(vstrMessage As String)
        On Error Resume Next
        Select Case mintGenState
            Case GeneralStates.NoState, GeneralStates.BuyReadyState, GeneralStates.BuyWaitState
                PostWarning(vstrMessage, 16)
            Case Else
                PostError(vstrMessage)
        End Select

    End Sub


    ''' <summary>
    ''' Shows a message in the error label for CountDown timer ticks and logs it; an empty message
    ''' hides the label and stops the timer.
    ''' </summary>
    Friend Sub PostError(vstrMessage As String, Optional CountDown As Integer = 16)
        On Error Resume Next

        If Len(vstrMessage) > 0 Then
            tmrErrorMsg.Enabled = True
            mintErrorCounter = CountDown
            lblSellError.Text = vstrMessage
            lblSellError.Left = 0
            lblSellError.Width = ClientSize.Width
            lblSellError.BackColor = MyWarningBackColor
            lblSellError.ForeColor = Color.White
            lblSellError.Visible = True

            frmIBErrors.AddDebug(0, "Error", vstrMessage)
        Else
            tmrErrorMsg.Enabled = False
            lblSellError.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Counts the error display down: at 2 ticks left the background returns to normal, at 0 the
    ''' label hides and the timer keeps running only if a warning is still counting.
    ''' </summary>
    Friend Sub UpdateError()
        On Error Resume Next


        mintErrorCounter -= 1
        Select Case mintErrorCounter
            Case 0
                tmrErrorMsg.Enabled = mintWarningCount > 0
                lblSellError.Visible = False
            Case 2
                lblSellError.BackColor = MyBackColor

        End Select

    End Sub

    ''' <summary>
    ''' Shows a message in the warning label for WarningCount timer ticks and logs it; an empty
    ''' message hides the label and stops the timer.
    ''' </summary>
    Friend Sub PostWarning(vstrMessage As String, Optional WarningCount As Integer = 8)
        On Error Resume Next

        If Len(vstrMessage) > 0 Then
            tmrErrorMsg.Enabled = True
            mintWarningCount = WarningCount
            lblWarning.Text = vstrMessage
            lblWarning.Left = 0
            lblWarning.Width = ClientSize.Width
            lblWarning.BackColor = MyWarningBackColor
            lblWarning.ForeColor = Color.White
            lblWarning.Visible = True

            frmIBErrors.AddDebug(0, "Warning", vstrMessage)
        Else
            tmrErrorMsg.Enabled = False
            lblWarning.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Counts the warning down: at 2 ticks left the background returns to normal, at 0 the label
    ''' hides and the timer stops.
    ''' </summary>
    Private Sub UpdateWarning()
        On Error Resume Next

        mintWarningCount -= 1

        Select Case mintWarningCount
            Case 0
                tmrErrorMsg.Enabled = False
                lblWarning.Visible = False
            Case 2
                lblWarning.BackColor = MyBackColor

        End Select

    End Sub

    ''' <summary>
    ''' The error count runs first; the warning counts only once the error reaches 0, e.g. an error
    ''' of 16 and a warning of 6 keep the warning up for 22 ticks.
    ''' </summary>
    Private Sub tmrErrorMsg_Tick(sender As Object, e As EventArgs) Handles tmrErrorMsg.Tick
        On Error Resume Next

        If mintErrorCounter > 0 Then
            UpdateError()
        Else
            UpdateWarning()
        End If


    End Sub

    ''' <summary>
    ''' Sends a new chart estimate on each marker tick; Display enables this timer only under
    ''' RM.LuxuryEdition.
    ''' </summary>
    Private Sub tmrMarker_Tick(sender As Object, e As EventArgs) Handles tmrMarker.Tick
        SendPriceEstimateToChart()
    End Sub

    Public Sub AppFormEvent(eType As FormEventTypes) Implements IAppEventsInterface.AppFormEvent

    End Sub
End Class
End Namespace
