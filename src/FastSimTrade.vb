' Runs a simulated option-trading window. Each tick it follows the current stock, or SPX when
' locked, and subscribes a small option list around the last price. It fills two call and two put
' panels with the first contracts whose absolute delta reaches the chosen floor. A panel click
' plus BUY records a position at the current ask. The sell buttons, the price scale or Dump then
' set a target price, and the tick marks the position filled once bid or midpoint reaches it,
' showing the percent gain. mintGenState gates every step and SetGeneralState must follow each
' change so the panels match it; window, delta-range and lock settings persist under RegPath.
Namespace IB_Data_Feed
Public Class FastSimTrade
    Implements IAppEventsInterface

    ''' <summary>
    ''' Every persisted setting of this window (OnTop, DeltaRange, SPXLock, Location) is a value
    ''' under this one key; frm_FormClosing strips the HKEY_CURRENT_USER\ prefix to create it as a
    ''' subkey.
    ''' </summary>
    Private Const RegPath As String = "HKEY_CURRENT_USER\Software\ZalroRa\IBFastSimTrade"
    Private Const WindowTitle As String = "SIM Trade "
    ''' <summary>
    ''' Background the error and warning labels switch to when their countdown reaches 2, just
    ''' before they are hidden.
    ''' </summary>
    Private ReadOnly SimBackColor As Color = Color.DarkMagenta

    Private mstrCode As String
    ''' <summary>
    ''' Last underlying price shown in lblStockPrice. GetSubscriptions zeroes it and
    ''' LastPriceChanged sets it once a price above 0.01 is found; ForceReload and the chart marker
    ''' both depend on it being non-zero.
    ''' </summary>
    Private msngLastPrice As Single
    Private mblnMarketOpen As Boolean
    Friend rTM As StockTickManager
    Friend rBM As StockBarManager

    ''' <summary>
    ''' Passed as the third argument of GetSmallList when the code is SPX; UpDownToShow is used for
    ''' any other stock.
    ''' </summary>
    Private Const UpDownToShowSPX As Integer = 13
    Private Const UpDownToShow As Integer = 10
    ''' <summary>
    ''' Last traded prices of the upper (index 0) and lower (index 1) call panels, filled by
    ''' UpdatePrices and zeroed by ClearBuyPanels; sngLastPutPrices mirrors this for the put panels.
    ''' </summary>
    Private ReadOnly sngLastCallPrices(1) As Single
    Private ReadOnly sngLastPutPrices(1) As Single
    ''' <summary>
    ''' True only once GetSubscriptions obtains a list with both calls and puts; while false,
    ''' OneSecondEvent retries the subscription every tick and skips price updates.
    ''' </summary>
    Private mblnHaveSubscriptions As Boolean
    ''' <summary>
    ''' Set by SetDeltaRange and by SubscribeThese when contracts exist, cleared by SearchDeltas
    ''' once a second qualifying contract is found; while set, deltas are searched every tick
    ''' instead of only when the keep-alive count is 5 or more.
    ''' </summary>
    Private mblnSearchDeltas As Boolean = False
    ''' <summary>
    ''' Delta range in points chosen by the range labels (30, 50 or 70); mintDeltaBottomRange is
    ''' always kept at this minus 10 and is the lowest absolute delta, in points, a contract may
    ''' have to fill a panel.
    ''' </summary>
    Private mintMidDeltaRange As Integer
    Private mintDeltaBottomRange As Integer
    ''' <summary>
    ''' Ticks since the last KeepAlive: SearchDeltas runs while it is 5 or more and KeepAlive resets
    ''' it at 10, so a search happens on six consecutive ticks of each ten.
    ''' </summary>
    Private mintKeepAliveCount As Integer
    ''' <summary>
    ''' OptionInfo items currently subscribed; KeepAlive stamps each of them and SearchDeltas ranks
    ''' them. Replaced whole by SubscribeThese.
    ''' </summary>
    Private ActiveCalls As Collection
    Private ActivePuts As Collection
    Private mdatExpiry As DateTime
    Private mintErrorCounter As Integer
    Private mintWarningCount As Integer
    ''' <summary>
    ''' Value last written to offset 8 of the shared memory block by SendPriceEstimateToChart. Zero
    ''' means nothing is shown; resetting it to 0 lets the next estimate be written even if its
    ''' price difference exceeds 0.75.
    ''' </summary>
    Private msngLastSentPrice As Single
    ''' <summary>
    ''' Changed on every code write in ChangedStock and written to byte 0 of the shared block,
    ''' cycling 1 through 253 and never 0.
    ''' </summary>
    Private mbytIncrement As Byte
    ''' <summary>
    ''' Delta in points used to convert an option price difference into an underlying move; below 1
    ''' means no delta captured yet, so the next estimate takes the current one.
    ''' </summary>
    Private msngDeltaForMarker As Single

    ''' <summary>
    ''' Price record of the selected or bought contract; the sell paths read its Bid, Ask and
    ''' StockCode.
    ''' </summary>
    Friend OPrice As OptionPrice

    Private OptCode As String

    'Buy fields
    Private ContractType As String
    Private BuyOptCode As String
    Private BuyOptInfo As OptionInfo
    ''' <summary>
    ''' Per-contract dollar cost, the option price times 100: an ask of 2.35 gives 235.
    ''' BuyCostOption holds the per-share ask itself.
    ''' </summary>
    Private BuyCost As Double
    Private BuyCostOption As Double
    Private BuyFilled As Integer
    ''' <summary>
    ''' Simulated contracts held: SendBuyOrder sets 1 and SimFilled sets 0 through HoldingChanged,
    ''' which moves the sell states on to filled.
    ''' </summary>
    Private HoldingAmount As Integer
    Private SellCost As Double
    ''' <summary>
    ''' Target price of the pending simulated sell. Above zero it shows the Cancel button and lets
    ''' UpdatePriceGain fill (only above 0.1); SendCancelClose sets it back to 0.
    ''' </summary>
    Private SellPriceOption As Single


    ''' <summary>
    ''' Counts empty call lists seen by GetSubscriptions; the waiting warning is posted at most four
    ''' times.
    ''' </summary>
    Private mintWaitDataCountDown As Integer
    ''' <summary>
    ''' Selected panel: 0 none, 1 and 2 the upper and lower call, 3 and 4 the upper and lower put.
    ''' SearchDeltas leaves the contract of the selected panel untouched.
    ''' </summary>
    Private mintActiveBuyPanel As Integer
    ''' <summary>
    ''' Ticks left before an unclicked selection lapses back to NoState; SetCallPutSelect sets 20
    ''' and hovering over BUY pauses the count.
    ''' </summary>
    Private mintSelectCount As Integer
    ''' <summary>
    ''' When set outside SPX mode, ChangedStock follows SPX instead of the current stock code.
    ''' </summary>
    Friend LockSPX As Boolean
    Friend LastSubscribedCalls As Collection
    Friend LastSubscribedPuts As Collection
    Private mblnShowOther As Boolean

    ''' <summary>
    ''' Price records of the four panels in the order upper call, lower call, upper put, lower put,
    ''' as CheckGeniusMode expects.
    ''' </summary>
    Private ReadOnly OPrices(3) As OptionPrice
    ''' <summary>
    ''' Call volume over put volume for the upper pair (CPRatio1) and lower pair (CPRatio2).
    ''' </summary>
    Private CPRatio1 As Single
    Private CPRatio2 As Single
    ''' <summary>
    ''' _dayState is the freshly computed gem state and _recentState the one last painted;
    ''' PaintGeniusMode runs only when they differ.
    ''' </summary>
    Private _dayState As AppCommon.GemStates
    Private _recentState As AppCommon.GemStates


    Private mintGenState As GeneralStates
    ''' <summary>
    ''' The states are compared with &lt; and &gt;=, so their order matters: below BuyWaitState
    ''' there is no position and deltas may be searched and the stock changed; from BuyWaitState on
    ''' both are blocked.
    ''' </summary>
    Private Enum GeneralStates
        NoState = 0
        BuyReadyState = 1
        BuyWaitState = 2
        SellReadyState = 3
        SellWaitState = 4
        SellStateFilled = 5
        CompleteState = 6
    End Enum

    ''' <summary>
    ''' Builds the window only when it is not already visible, then on every call restores, raises
    ''' and focuses it and ends with ChangedStock. frm_FormClosing clears rTM, so after a fresh open
    ''' the first ChangedStock, possibly the one inside SPXLockChanged, only caches the tick and bar
    ''' managers; the final call does the real switch and subscription. ResetWindow additionally
    ''' puts the window back to its default place and size.
    ''' </summary>
    Friend Sub Display(ResetWindow As Boolean)
        On Error Resume Next
        If AppCommon.FastSimTradeVisible = False Then
            mblnShowOther = False
            lblStockPrice.ForeColor = AppCommon.PriceColor
            lblStockPrice.Font = New Font(lblStockPrice.Font, FontStyle.Bold)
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

            ' Panels are cleared and the active lists renewed before any subscription, so
            ' KeepAlive and SearchDeltas start from empty collections.
            ClearBuyPanels()
            ActiveCalls = New Collection
            ActivePuts = New Collection

            lblStockPrice.Top = OpCall1.Top
            lblExpiry.Top = lblStockPrice.Top + lblStockPrice.Height
            lblExpiryDate.Top = lblExpiry.Top
            lblNoBuyYet.Top = lblExpiryDate.Top + lblExpiryDate.Height + 1
            pScale.CreateLabels(11)

            mstrCode = AppCommon.CurrentStockCode
            Text = WindowTitle & mstrCode

            ' Default scale range before any buy; SetGeneralState picks a finer one in
            ' SellReadyState for cheap options.
            pScale.SetLabelPriceRange(0.1, 2)
            MoveIntoPlace()
            Show()

            If WindowState = FormWindowState.Minimized Then WindowState = FormWindowState.Normal
            ' Applied again after Show and the restore from minimized, so the saved dimensions
            ' land on the normal window.
            MoveIntoPlace()

            Dim RegKey As String
            RegKey = "OnTop"
            ' Any non-empty OnTop value means topmost; MakeTopMost writes "1" or an empty string,
            ' and False here keeps the value from being rewritten.
            Dim vstrPressed As String = My.Computer.Registry.GetValue(RegPath, RegKey, "")
            If Len(vstrPressed) > 0 Then
                MakeTopMost(True, False)
            Else
                MakeTopMost(False, False)
            End If
            tmrMarker.Enabled = AppCommon.RM.LuxuryEdition
            RegKey = "DeltaRange"

            ' DeltaRange is stored as text; without it the 30 range is used.
            vstrPressed = My.Computer.Registry.GetValue(RegPath, RegKey, "")
            If Len(vstrPressed) > 0 Then
                SetDeltaRange(CInt(vstrPressed))
            Else
                SetDeltaRange(30)
            End If
            mintDeltaBottomRange = mintMidDeltaRange - 10

            ' Starting in NoState also zeroes the buy cost and holding fields.
            mintGenState = GeneralStates.NoState
            SetGeneralState()
            InitControls()
            MarketMoodChanged(AppCommon.RM.MarketMoodBits)
            LastSubscribedCalls = New Collection
            LastSubscribedPuts = New Collection

            ' The stored lock is read only outside SPX mode and defaults to "True" when missing;
            ' in SPX mode SPXLockChanged forces the lock on.
            If AppCommon.RM.SPXMode = False Then
                If (My.Computer.Registry.GetValue(RegPath, "SPXLock", "True") = "True") Then
                    LockSPX = True
                Else
                    LockSPX = False
                End If
            End If
            SPXLockChanged(False)
            ' Set only after the setup, so a later call while open skips straight to the focus
            ' steps.
            AppCommon.FastSimTradeVisible = True
            tmrSecond.Enabled = True
        End If
        If WindowState = FormWindowState.Minimized Then WindowState = FormWindowState.Normal
        BringToFront()
        ' Focus is not taken while AppCommon reports the first minute.
        If Not AppCommon.FirstMinute Then
            AppCommon.SetAppFocus(Handle)
        End If
        SetTopLevel(True)

        Activate()

        StampCountChanged()

        If ResetWindow Then
            ResetFormPosition()
        End If

        ChangedStock()
    End Sub

    ''' <summary>
    ''' Sets mblnShowOther before closing so FastSimTrade_FormClosed disposes the form and hands
    ''' focus back through SetFocusFastTrade.
    ''' </summary>
    Friend Sub ShowOther()
        On Error Resume Next

        mblnShowOther = True
        Close()
    End Sub

    ''' <summary>
    ''' Shows the icon matching LockSPX and switches to SPX, or back to the current stock, only when
    ''' the shown code differs. StoreIt is False from Display so the value just read is not written
    ''' back. In SPX mode the lock is forced on and both icons are hidden.
    ''' </summary>
    Friend Sub SPXLockChanged(Optional StoreIt As Boolean = True)
        On Error Resume Next
        If AppCommon.RM.SPXMode = False Then
            If LockSPX = True Then
                imgLocked.Visible = True
                imgUnlock.Visible = False
                If mstrCode <> "SPX" Then
                    ChangedStock()
                End If
            Else
                imgLocked.Visible = False
                imgUnlock.Visible = True
                If mstrCode <> AppCommon.CurrentStockCode Then
                    ChangedStock()
                End If
            End If
            If StoreIt Then My.Computer.Registry.SetValue(RegPath, "SPXLock", LockSPX.ToString)
        Else
            LockSPX = True
            imgLocked.Visible = False
            imgUnlock.Visible = False
        End If
    End Sub


    ''' <summary>
    ''' Updates the position label; a holding of zero while selling or waiting to sell means the
    ''' simulated position is gone and moves the state to SellStateFilled.
    ''' </summary>
    Private Sub HoldingChanged(ByVal vintNewHolding As Integer)
        On Error Resume Next
        HoldingAmount = vintNewHolding
        If vintNewHolding > 0 Then
            SetPositionLabel("Cost $" & FormatNumber(BuyCost, 2) & vbCrLf & "Contracts: " & vintNewHolding.ToString & " " & ContractType)
        Else
            SetPositionLabel("No Contracts")
            frmIBErrors.AddDebug(-1, "HoldChange", "no contracts " & mintGenState.ToString)
            Select Case mintGenState

                Case GeneralStates.SellReadyState, GeneralStates.SellWaitState
                    'All options have been dumped so take us out of this mode
                    mintGenState = GeneralStates.SellStateFilled
                    SetGeneralState()
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Sets the label text and sizes it to the measured height at the label's width; text with a
    ''' line break gets twice the measured height, so the two-line cost and contracts message from
    ''' HoldingChanged fits. Empty text hides the label.
    ''' </summary>
    Private Sub SetPositionLabel(ByVal vstrMessage As String)
        On Error Resume Next
        lblPosition.Text = vstrMessage
        If lblPosition.Text.Length > 0 Then
            'Position the label 
            Using myGraph As Graphics = lblPosition.CreateGraphics
                Dim mySize As SizeF
                mySize = myGraph.MeasureString(vstrMessage, lblPosition.Font, lblPosition.Width)
                If vstrMessage.Contains(vbCrLf) Then
                    lblPosition.Height = Math.Ceiling(mySize.Height) * 2
                Else
                    lblPosition.Height = Math.Ceiling(mySize.Height)
                End If
            End Using
            lblPosition.Visible = True
        Else
            lblPosition.Visible = False
        End If
    End Sub


    ''' <summary>
    ''' Called from tmrSecond. Tracks market open changes, keeps subscriptions, deltas and prices
    ''' fresh while open, and drives the time-based state moves: lapse of an unclicked selection and
    ''' the sell-side gain and fill checks.
    ''' </summary>
    Private Sub OneSecondEvent()

        On Error Resume Next


        ' On the closed-to-open change the stock is resubscribed and a 20-tick warning posted; the
        ' rest of this tick is skipped.
        If mblnMarketOpen <> AppCommon.MarketOpen Then
            mblnMarketOpen = AppCommon.MarketOpen
            If AppCommon.MarketOpen = True Then
                ChangedStock()
                PostWarning("Waiting for Option data", 20)
                Exit Sub
            End If
        End If

        ' Nothing below runs while closed, including selection timeout and fill checks.
        If Not mblnMarketOpen Then Exit Sub

        mintKeepAliveCount += 1


        If AppCommon.MarketOpen Then
            'Market open
            If mblnHaveSubscriptions = False Then
                GetSubscriptions()
            End If

            If mblnHaveSubscriptions Then
                ' Deltas are re-searched only before a position exists.
                If mblnSearchDeltas Or mintKeepAliveCount >= 5 Then
                    If mintGenState < GeneralStates.BuyWaitState Then
                        SearchDeltas()
                    End If
                End If

                UpdatePrices()
                LastPriceChanged()
            End If


            ' Dormant options are removed right after KeepAlive has stamped every active contract
            ' with the current tick count.
            If mintKeepAliveCount >= 10 Then
                KeepAlive()
                AppCommon.OSM.RemoveDormantFastSimTradeOptions()
            End If
        End If
        ' A selection not clicked within mintSelectCount ticks, with the pointer off BUY, drops
        ' back to NoState.
        If mintGenState = GeneralStates.BuyReadyState Then
            If mintSelectCount > 0 Then
                If butBUY.Hovering Then
                    'Stay Selected
                Else
                    mintSelectCount -= 1
                    If mintSelectCount = 0 Then
                        'Finished waiting for the user to click on it    
                        mintGenState = GeneralStates.NoState
                        SetGeneralState()
                        Exit Sub
                    End If
                End If
            End If
        End If

        ' Moves on to selling once a holding exists; SendBuyOrder already goes straight to
        ' SellReadyState.
        If mintGenState = GeneralStates.BuyWaitState Then
            If HoldingAmount > 0 Then
                'Filled
                mintGenState = GeneralStates.SellReadyState
                SetGeneralState()
            End If
        Else
            If mintGenState = GeneralStates.SellReadyState Then
                UpdatePriceGain()
            End If
            If mintGenState = GeneralStates.SellWaitState Then
                ' The Cancel button follows whether a target sell price is still pending.
                butCancelClose.Visible = CanCancelClose()
                UpdatePriceGain()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Records a simulated buy of one contract at the selected contract's current ask; there is no
    ''' separate fill step, the state moves straight to SellReadyState. With an ask of 2.35,
    ''' BuyCostOption is 2.35 and BuyCost 235. Any earlier target and marker value are cleared.
    ''' </summary>
    Private Sub SendBuyOrder()
        On Error Resume Next
        If Len(BuyOptCode) = 0 Then Exit Sub

        HoldingAmount = 1

        OPrice = AppCommon.OSM.Items(AppCommon.FastSimTradeConID)
        BuyCostOption = OPrice.Ask
        BuyCost = BuyCostOption * 100

        SellPriceOption = 0
        msngLastSentPrice = 0

        mintGenState = GeneralStates.SellReadyState
        SetGeneralState()

        HoldingChanged(HoldingAmount)
        frmIBErrors.AddDebug(0, "Buy!", BuyOptCode)
    End Sub

    ''' <summary>
    ''' True while a target sell price is pending.
    ''' </summary>
    Private Function CanCancelClose() As Boolean
        On Error Resume Next
        If SellPriceOption > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Drops the pending target and its scale marker; the state stays SellWaitState, and with the
    ''' target at 0 UpdatePriceGain cannot fill until a new one is set.
    ''' </summary>
    Private Sub SendCancelClose()
        On Error Resume Next
        SellPriceOption = 0
        msngLastSentPrice = 0
        pScale.ClearSellPrice()
    End Sub

    ''' <summary>
    ''' Sets a target sell price at the buy price plus the given difference, rounded to cents. With
    ''' a buy at 2.40 and a difference of 0.24, the target is 2.64. SPX prices also go through
    ''' RoundPriceForSPX. Does nothing without a holding.
    ''' </summary>
    Private Sub SendSellAtPriceDifference(ByVal vsngPriceDifference As Single)
        On Error Resume Next
        If HoldingAmount <= 0 Then Exit Sub
        Dim sngPrice As Single = Math.Round(vsngPriceDifference + BuyCostOption, 2)
        If OPrice.StockCode = "SPX" Then
            AppCommon.IBOM.RoundPriceForSPX(sngPrice)
        End If
        SellPriceOption = sngPrice
        msngLastSentPrice = 0

        frmIBErrors.AddDebug(0, "SELL!@", FormatNumber(sngPrice, 2))

        mintGenState = GeneralStates.SellWaitState
        SetGeneralState()
        pScale.SetSellPrice(sngPrice, BuyCostOption)
    End Sub
    ''' <summary>
    ''' Sets a target at the rounded midpoint of bid and ask: bid 2.30 and ask 2.50 give 2.40.
    ''' Skipped when there is no holding or the bid is 0.01 or less.
    ''' </summary>
    Private Sub SendSellOrder()
        On Error Resume Next
        If HoldingAmount <= 0 Then Exit Sub
        If OPrice.Bid <= 0.01 Then Exit Sub
        Dim sngPrice As Single = Math.Round((OPrice.Ask + OPrice.Bid) / 2, 2)
        If OPrice.StockCode = "SPX" Then
            AppCommon.IBOM.RoundPriceForSPX(sngPrice)
        End If
        SellPriceOption = sngPrice
        msngLastSentPrice = 0

        frmIBErrors.AddDebug(0, "SELL!", "Sell Button " & FormatNumber(sngPrice, 2))

        mintGenState = GeneralStates.SellWaitState
        SetGeneralState()
        pScale.SetSellPrice(sngPrice, BuyCostOption)
    End Sub

    ''' <summary>
    ''' Sets the target at the current bid, rounded, so the next UpdatePriceGain normally fills it
    ''' at once. Skipped without a holding or with a bid of 0.01 or less.
    ''' </summary>
    Private Sub SendDumpOrder()
        On Error Resume Next
        If HoldingAmount <= 0 Then Exit Sub
        If OPrice.Bid <= 0.01 Then Exit Sub

        Dim sngPrice As Single = Math.Round(OPrice.Bid, 2)
        If OPrice.StockCode = "SPX" Then
            AppCommon.IBOM.RoundPriceForSPX(sngPrice)
        End If

        frmIBErrors.AddDebug(0, "Dump!!!", "Dump button " & FormatNumber(sngPrice, 2))
        mintGenState = GeneralStates.SellWaitState
        SetGeneralState()
        SellPriceOption = sngPrice
        msngLastSentPrice = 0
        pScale.SetSellPrice(sngPrice, BuyCostOption)
    End Sub

    ''' <summary>
    ''' Re-registers every active call and put with the option store under the FastSimTrade source
    ''' and stamps it with the current tick count, then restarts the keep-alive count.
    ''' </summary>
    Private Sub KeepAlive()
        On Error Resume Next
        ' Masking with Integer.MaxValue clears the sign bit, so the stamp stays non-negative after
        ' TickCount wraps.
        Dim lngTickCount As Integer = Environment.TickCount And Integer.MaxValue
        Dim rOption As OptionInfo
        Dim rPrice As OptionPrice
        For Each rOption In ActiveCalls
            rPrice = AppCommon.OSM.SetConIDItem(OptionSourceFlags.FromFastSimTrade, rOption.ConId)
            rPrice.LastPainted = lngTickCount
        Next
        For Each rOption In ActivePuts
            rPrice = AppCommon.OSM.SetConIDItem(OptionSourceFlags.FromFastSimTrade, rOption.ConId)
            rPrice.LastPainted = lngTickCount
        Next
        Me.mintKeepAliveCount = 0

    End Sub

    ''' <summary>
    ''' Clears the panels, then registers each call and put. LastSubscribedCalls and
    ''' LastSubscribedPuts are replaced only by non-empty lists, but ActiveCalls and ActivePuts
    ''' always take the new ones. FastSimTradeHasContracts is true when either list has items, and
    ''' then the contracts are stamped at once and a delta search is requested.
    ''' </summary>
    Private Sub SubscribeThese(ByVal rCalls As Collection, ByVal rPuts As Collection, ByVal L As OptionList)
        On Error Resume Next
        ClearBuyPanels()
        Dim o As OptionInfo
        Dim intCount As Integer
        If rCalls.Count > 0 Then
            For Each o In rCalls
                intCount += 1
                SubscribeOne(o)
            Next
            LastSubscribedCalls = rCalls
        End If

        ActiveCalls = rCalls
        If rPuts.Count > 0 Then
            For Each o In rPuts
                intCount += 1
                SubscribeOne(o)
            Next
            LastSubscribedPuts = rPuts
        End If

        ActivePuts = rPuts
        AppCommon.FastSimTradeHasContracts = intCount > 0
        If AppCommon.FastSimTradeHasContracts Then
            KeepAlive()
        End If
        mblnSearchDeltas = AppCommon.FastSimTradeHasContracts
    End Sub


    ''' <summary>
    ''' Registers one contract with the option store and copies its list data into the shared price
    ''' record. DeltaSimple is the absolute delta in points: -0.27 becomes 27.
    ''' </summary>
    Private Sub SubscribeOne(ByVal o As OptionInfo)

        On Error Resume Next

        Dim p As OptionPrice
        p = AppCommon.OSM.SetConIDItem(OptionSourceFlags.FromFastSimTrade, o.ConId)

        With p
            .LastPainted = Environment.TickCount And Integer.MaxValue

            .StockCode = mstrCode
            .OptCode = o.OptCode
            .ImpVol = o.ImpVol
            .Delta = o.Delta
            .DeltaSimple = Math.Abs(.Delta * 100)
            ' A zero volume from the list does not overwrite a volume the record already has.
            If o.VolumeToday > 0 Then .VolumeToday = o.VolumeToday
            .LowToday = o.LowToday
            .HighToday = o.HighToday
            .OInt = o.OInt
            ' The data flags are set to 1 only when the list carried a high or an implied
            ' volatility.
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
    ''' Reads each panel's contract from the option store into OPrices and shows its last price. The
    ''' gem state is computed only when all four panels have contracts, otherwise it is Unknown; the
    ''' icons are repainted only on a change.
    ''' </summary>
    Private Sub UpdatePrices()
        On Error Resume Next

        Dim rPrice As OptionPrice
        Dim i As Integer
        Dim blnOK As Boolean = True

        i = 0
        With OpCall1
            If .CONID > 0 Then
                rPrice = AppCommon.OSM.Items(.CONID)
                OPrices(0) = rPrice
                sngLastCallPrices(i) = rPrice.LastPrice
                .lLastPrice.Text = FormatNumber(sngLastCallPrices(i), 2)
            Else
                blnOK = False
            End If
        End With

        i = 1
        With OpCall2
            If .CONID > 0 Then
                rPrice = AppCommon.OSM.Items(.CONID)
                OPrices(1) = rPrice
                sngLastCallPrices(i) = rPrice.LastPrice
                .lLastPrice.Text = FormatNumber(sngLastCallPrices(i), 2)
            Else
                blnOK = False
            End If
        End With

        i = 0
        With OPPut1
            If .CONID > 0 Then
                rPrice = AppCommon.OSM.Items(.CONID)
                OPrices(2) = rPrice
                sngLastPutPrices(i) = rPrice.LastPrice
                .lLastPrice.Text = FormatNumber(sngLastPutPrices(i), 2)
            Else
                blnOK = False
            End If
        End With

        i = 1
        With OPPut2
            If .CONID > 0 Then
                rPrice = AppCommon.OSM.Items(.CONID)
                OPrices(3) = rPrice
                sngLastPutPrices(i) = rPrice.LastPrice
                .lLastPrice.Text = FormatNumber(sngLastPutPrices(i), 2)
            Else
                blnOK = False
            End If
        End With
        If blnOK Then
            CheckGeniusMode()
        Else
            _dayState = AppCommon.GemStates.Unknown
        End If
        If _dayState <> _recentState Then
            PaintGeniusMode()
        End If
    End Sub

    ''' <summary>
    ''' Shows the first expiry relative to the market date: "Today" in bold red, "Tomorrow" in red,
    ''' "n Days" below a week, otherwise the short date. With expiry on a Friday and the market date
    ''' Tuesday, vDiff.Days is 3 and the label reads "3 Days".
    ''' </summary>
    Private Sub ExpiryDateFormat()
        On Error Resume Next
        Dim vintDays As Integer

        Dim vDiff As TimeSpan = mdatExpiry - AppCommon.MarketTime.Date
        vintDays = vDiff.Days
        Select Case vintDays
            ' A past expiry leaves the label as it was.
            Case Is < 0
                'leave this missive alone for now
            Case 0
                lblExpiryDate.Text = "Today"
                lblExpiryDate.ForeColor = AppCommon.GridTextRed
                lblExpiryDate.Font = New Font(lblExpiryDate.Font, FontStyle.Bold)
            Case 1
                lblExpiryDate.Text = "Tomorrow"
                lblExpiryDate.ForeColor = AppCommon.GridTextRed
                lblExpiryDate.Font = New Font(lblExpiryDate.Font, FontStyle.Regular)
            Case Is < 7
                lblExpiryDate.Text = vintDays & " Days"
                lblExpiryDate.ForeColor = AppCommon.MyForeColor
                lblExpiryDate.Font = New Font(lblExpiryDate.Font, FontStyle.Regular)
            Case Else
                lblExpiryDate.Text = FormatDateTime(mdatExpiry, vbShortDate)
                lblExpiryDate.ForeColor = AppCommon.MyForeColor
                lblExpiryDate.Font = New Font(lblExpiryDate.Font, FontStyle.Regular)
        End Select
    End Sub

    ''' <summary>
    ''' Fills the upper and lower panel of each side with the two lowest-delta contracts whose
    ''' absolute delta reaches the floor and whose volume today exceeds 5. Each side needs more than
    ''' two contracts with an absolute delta above 0.01, otherwise its panels are cleared. Skipped
    ''' when nothing is subscribed or a position exists.
    ''' </summary>
    Private Sub SearchDeltas()
        On Error Resume Next
        If AppCommon.FastSimTradeHasContracts = False Then Exit Sub
        If mintGenState >= GeneralStates.BuyWaitState Then Exit Sub
        Dim rDelta As OptionInfo
        Dim rPrice As OptionPrice
        Dim sngDelta As Single
        Dim intLo1Con As Integer
        Dim intLo2Con As Integer
        Dim intLo1Delta As Single
        Dim intLo2Delta As Single
        Dim sngFilter As Single
        Dim intBoxCount As Integer
        ' Floor as a delta fraction: a mid range of 30 gives a bottom of 20 and a filter of 0.20.
        sngFilter = CSng(mintDeltaBottomRange / 100.0F)

        ' Keyed by absolute delta, so iteration runs from the lowest delta up. A second contract
        ' with an identical absolute delta makes Add throw, and On Error Resume Next leaves it
        ' out.
        Dim vOptions As New SortedList(Of Single, OptionPrice)
        Dim vOpt As KeyValuePair(Of Single, OptionPrice)
        For Each rDelta In ActiveCalls
            rPrice = AppCommon.OSM.Items(rDelta.ConId)
            If Not (rPrice Is Nothing) Then
                sngDelta = rPrice.Delta
                If Math.Abs(sngDelta) > 0.01 Then
                    vOptions.Add(Math.Abs(sngDelta), rPrice)
                End If
            End If
        Next

        If vOptions.Count > 2 Then
            ' Example: call deltas 0.12, 0.22, 0.31 and 0.45, all with volume, and a filter of
            ' 0.20 put 0.22 in the upper panel and 0.31 in the lower, shown as 22 and 31.
            For Each vOpt In vOptions
                sngDelta = vOpt.Key
                rPrice = vOpt.Value
                If Not (rPrice Is Nothing) Then
                    If rPrice.VolumeToday > 5 Then
                        If rPrice.Delta <> 0 Then
                            intBoxCount += 1
                            If Math.Abs(rPrice.Delta) >= sngFilter Then
                                If intLo1Con = 0 Then
                                    intLo1Con = rPrice.ConID
                                    intLo1Delta = Math.Abs(rPrice.Delta)
                                Else
                                    intLo2Con = rPrice.ConID
                                    intLo2Delta = Math.Abs(rPrice.Delta)
                                    Exit For
                                End If
                            End If
                        End If
                    End If

                End If
            Next
            ' The selected panel keeps its contract so a pending buy is not swapped underneath it.
            If mintActiveBuyPanel <> 1 Then
                OpCall1.HasCon(intLo1Con)
                OpCall1.lDelta.Text = FormatNumber(intLo1Delta * 100, 0)
            End If
            If mintActiveBuyPanel <> 2 Then
                OpCall2.HasCon(intLo2Con)
                OpCall2.lDelta.Text = FormatNumber(intLo2Delta * 100, 0)
            End If

            ' The search flag clears only once a second contract is found; otherwise searching
            ' continues every tick.
            If intLo2Con > 0 Then
                mblnSearchDeltas = False
            End If

        Else
            OpCall1.HasCon(0)
            OpCall2.HasCon(0)
        End If
        ' Contract picks are reset before the put pass so the call results do not carry over.
        intLo1Con = 0
        intLo2Con = 0
        vOptions = New SortedList(Of Single, OptionPrice)
        For Each rDelta In ActivePuts
            rPrice = AppCommon.OSM.Items(rDelta.ConId)
            If Not (rPrice Is Nothing) Then
                ' Put deltas are negative, so the absolute value is used as the key and in the
                ' floor test.
                sngDelta = Math.Abs(rPrice.Delta)
                If Math.Abs(sngDelta) > 0.01 Then
                    vOptions.Add(sngDelta, rPrice)
                End If
            End If
        Next
        If vOptions.Count > 2 Then
            For Each vOpt In vOptions
                sngDelta = vOpt.Key
                rPrice = vOpt.Value
                If Not (rPrice Is Nothing) Then
                    If rPrice.VolumeToday > 5 Then
                        If rPrice.Delta <> 0 Then
                            intBoxCount += 1
                            If Math.Abs(rPrice.Delta) >= sngFilter Then
                                If intLo1Con = 0 Then
                                    intLo1Con = rPrice.ConID
                                    intLo1Delta = Math.Abs(rPrice.Delta)
                                Else
                                    intLo2Con = rPrice.ConID
                                    intLo2Delta = Math.Abs(rPrice.Delta)
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                End If
            Next
            If mintActiveBuyPanel <> 3 Then
                OPPut1.HasCon(intLo1Con)
                OPPut1.lDelta.Text = FormatNumber(intLo1Delta * 100, 0)
            End If
            If mintActiveBuyPanel <> 4 Then
                OPPut2.HasCon(intLo2Con)
                OPPut2.lDelta.Text = FormatNumber(intLo2Delta * 100, 0)
            End If

            ' A missing second put keeps the search going and posts a short warning unless one is
            ' already showing.
            If intLo2Con > 0 Then
                mblnSearchDeltas = False
            ElseIf lblWarning.Visible = False Then
                PostWarning("Waiting for Delta values", 6)
            End If
        Else
            OPPut1.HasCon(0)
            OPPut2.HasCon(0)
        End If
    End Sub

    ''' <summary>
    ''' Switches the window to SPX when locked, otherwise to the current stock, then clears panels,
    ''' selection and gems and resubscribes. Refused once a position exists. The first call after
    ''' opening only caches the tick and bar managers.
    ''' </summary>
    Friend Sub ChangedStock()
        On Error Resume Next
        If rTM Is Nothing Then
            rTM = AppCommon.TM
            rBM = AppCommon.BM
        Else
            If mintGenState >= GeneralStates.BuyWaitState Then Exit Sub
            If LockSPX Then
                If mstrCode = "SPX" Then
                    Exit Sub
                Else
                    mstrCode = "SPX"
                End If
            Else
                If mstrCode = "" Then
                    mstrCode = "SPX"
                End If
                If mstrCode <> AppCommon.CurrentStockCode Then
                    mstrCode = AppCommon.CurrentStockCode
                End If
            End If
            If AppCommon.RM.RendaNia Then
                Text = "+SIM Trade " & mstrCode
            Else
                Text = WindowTitle & mstrCode
            End If
            ClearBuyPanels()
            ' The code is padded with spaces and cut to 5 characters at offset 1 of the shared
            ' block ("SPX" becomes "SPX  "), then the change counter is written at offset 0.
            AppSharedMemory.SMLUXout.WriteString(Mid(mstrCode & "     ", 1, 5), 1)
            mbytIncrement += 1
            If mbytIncrement > 253 Then mbytIncrement = 1
            AppSharedMemory.SMLUXout.WriteByte(mbytIncrement, 0)

            If mintGenState = GeneralStates.BuyReadyState Then
                mintGenState = GeneralStates.NoState
                SetGeneralState()
            End If

            ' The old gem state belongs to the previous code; forcing Unknown hides the icons
            ' until new volumes arrive.
            _dayState = AppCommon.GemStates.Unknown
            If _dayState <> _recentState Then
                PaintGeniusMode()
            End If

            mintGenState = GeneralStates.NoState
            SetGeneralState()

            ' Clearing the flag first makes OneSecondEvent keep retrying if this attempt finds no
            ' list.
            mblnHaveSubscriptions = False
            GetSubscriptions()

        End If
    End Sub

    ''' <summary>
    ''' Bit 0 of the mood bits shows the bad-mood picture, only in the luxury edition.
    ''' </summary>
    Friend Sub MarketMoodChanged(ByVal vbytMarketMoodBits As Byte)
        On Error Resume Next
        If AppCommon.RM.LuxuryEdition Then
            picMoodBad.Visible = (vbytMarketMoodBits And 1) > 0
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the option list around the last shown price and asks for fresh lists; clearing the
    ''' subscription flag makes the next tick subscribe again. Does nothing until a price above 0.01
    ''' is known.
    ''' </summary>
    Private Sub ForceReload()
        On Error Resume Next
        Dim L As OptionList
        Dim sngLastPrice As Single
        L = AppCommon.OLM.OptionLists(mstrCode)
        sngLastPrice = msngLastPrice
        If sngLastPrice > 0.01 Then
            mblnHaveSubscriptions = False
            L.StockBasePrice = sngLastPrice
            L.RebuildLists()
            AppCommon.OLM.UpdateOptionLists()
        End If

    End Sub

    ''' <summary>
    ''' Finds the last price (tick price, falling back to the real-time bar price) and, if the code
    ''' has option lists, takes a small list around it and subscribes its first expiry block. With
    ''' no price or no list, the subscription flag and the reload icon are cleared.
    ''' </summary>
    Private Sub GetSubscriptions()
        On Error Resume Next

        Dim L As OptionList
        Dim intCode As Integer

        For intCode = 0 To 3
            sngLastCallPrices(intCode) = 0
            sngLastPutPrices(intCode) = 0
        Next intCode
        Dim sngLastPrice As Single
        msngLastPrice = 0
        sngLastPrice = rTM.LastTickPrice(mstrCode)
        If sngLastPrice < 0.01 Then
            sngLastPrice = rBM.LastRTBPrice(mstrCode)
        End If
        If sngLastPrice > 0.01 Then
            If AppCommon.OLM.OptionLists.Contains(mstrCode) Then

                If mstrCode = "SPX" Then
                    L = AppCommon.OLM.GetSmallList(mstrCode, sngLastPrice, UpDownToShowSPX)
                Else
                    L = AppCommon.OLM.GetSmallList(mstrCode, sngLastPrice, UpDownToShow)
                End If
            Else
                mblnHaveSubscriptions = False
                picReload.Visible = False
                L = Nothing
            End If
        Else

            mblnHaveSubscriptions = False
            picReload.Visible = False
            L = Nothing
        End If
        If (L Is Nothing) Then
            mblnHaveSubscriptions = False
            picReload.Visible = False
            Exit Sub
        End If

        ' An empty call list means the data has not arrived; a waiting warning is posted at most
        ' four times.
        If L.Calls(0).Count = 0 Then
            If mintWaitDataCountDown < 4 Then
                mintWaitDataCountDown += 1
                If lblWarning.Visible = False Then
                    PostWarning("Waiting for Option Data", 30)
                End If
            End If
        End If
        SubscribeThese(L.Calls(0), L.Puts(0), L)
        mdatExpiry = L.ExpiryBlocks(0)
        ExpiryDateFormat()

        ' Subscribed only when both sides have contracts; the reload icon is offered just then.
        mblnHaveSubscriptions = (L.Calls(0).Count > 0) And (L.Puts(0).Count > 0)
        picReload.Visible = mblnHaveSubscriptions

    End Sub

    ''' <summary>
    ''' Resubscribes when the summary for the shown code changes.
    ''' </summary>
    Friend Sub ChangedOptionSummary(ByVal vstrStockCode As String)
        If vstrStockCode = mstrCode Then
            ChangedStock()
        End If
    End Sub


    ''' <summary>
    ''' Refreshes the price label from the tick price, or the bar price when the tick price is below
    ''' 0.01, and only when the value changed. Formatting without grouping shows, for example, "SPX
    ''' $4512.25".
    ''' </summary>
    Friend Sub LastPriceChanged()
        On Error Resume Next
        Dim sngNewPrice As Single
        sngNewPrice = rTM.LastTickPrice(mstrCode)
        If sngNewPrice < 0.01 Then
            sngNewPrice = rBM.LastRTBPrice(mstrCode)
        End If
        If sngNewPrice > 0.01 Then
            If msngLastPrice <> sngNewPrice Then
                lblStockPrice.Text = mstrCode & " $" & FormatNumber(sngNewPrice, 2, TriState.False, TriState.False, TriState.False)
                msngLastPrice = sngNewPrice
            End If
        End If
    End Sub


    ''' <summary>
    ''' Classifies the day from call-to-put volume on both panel pairs. Both ratios at 2 or more
    ''' give Emerald, at 10 or more DoubleEmerald; both at 0.5 or less give Ruby, at 0.1 or less
    ''' DoubleRuby; mixed ratios give None. Call volumes 300 and 250 against put volumes 100 and 120
    ''' give 3 and about 2.08, so Emerald.
    ''' </summary>
    Private Sub CheckGeniusMode()
        On Error Resume Next
        If mblnHaveSubscriptions Then
            'Good
        Else
            _dayState = AppCommon.GemStates.Unknown
            Exit Sub
        End If

        ' Any panel with no volume leaves the state Unknown, which also keeps the ratios from
        ' dividing by zero.
        If OPrices(2).VolumeToday < 1 Or OPrices(3).VolumeToday < 1 Then
            _dayState = AppCommon.GemStates.Unknown
            Exit Sub
        End If
        If OPrices(1).VolumeToday < 1 Or OPrices(0).VolumeToday < 1 Then
            _dayState = AppCommon.GemStates.Unknown
            Exit Sub
        End If

        CPRatio1 = OPrices(0).VolumeToday / OPrices(2).VolumeToday
        CPRatio2 = OPrices(1).VolumeToday / OPrices(3).VolumeToday
        If CPRatio1 >= 2 And CPRatio2 >= 2 Then
            If CPRatio1 >= 10 And CPRatio2 >= 10 Then
                _dayState = AppCommon.GemStates.DoubleEmerald
            Else
                _dayState = AppCommon.GemStates.Emerald
            End If

        ElseIf CPRatio1 <= 0.5 And CPRatio2 <= 0.5 Then
            If CPRatio1 <= 0.1 And CPRatio2 <= 0.1 Then
                _dayState = AppCommon.GemStates.DoubleRuby
            Else
                _dayState = AppCommon.GemStates.Ruby
            End If
        Else
            _dayState = AppCommon.GemStates.None
        End If
    End Sub


    ''' <summary>
    ''' Records the painted state first, so UpdatePrices and ChangedStock repaint only on the next
    ''' change; Unknown and None hide all gems.
    ''' </summary>
    Private Sub PaintGeniusMode()
        On Error Resume Next
        _recentState = _dayState
        Select Case _dayState
            Case AppCommon.GemStates.DoubleEmerald
                picEmerald.Visible = True
                picEmerald2.Visible = True
                picRuby.Visible = False
                picRuby2.Visible = False
            Case AppCommon.GemStates.Emerald
                picEmerald.Visible = True
                picEmerald2.Visible = False
                picRuby.Visible = False
                picRuby2.Visible = False
            Case AppCommon.GemStates.Ruby
                picRuby.Visible = True
                picRuby2.Visible = False
                picEmerald.Visible = False
                picEmerald2.Visible = False
            Case AppCommon.GemStates.DoubleRuby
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
    ''' Shows the panels for the current state and resets what it needs. NoState clears the
    ''' selection and zeroes cost and holding; the buying states show the buy panel and hide the
    ''' delta range once waiting; the sell states show sell and dump; the final states show the
    ''' result panel.
    ''' </summary>
    Private Sub SetGeneralState()
        On Error Resume Next
        Select Case mintGenState

            Case GeneralStates.NoState

                ClearCallPutSelect()
                pnlBuy.Visible = True
                butBUY.Visible = False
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

            Case GeneralStates.BuyReadyState

                pnlBuy.Visible = True
                lblNoBuyYet.Visible = False
                butBUY.Visible = True
                pnlSellDump.Visible = False
                pnlResult.Visible = False
                lblDeltaRange.Visible = True
                lblRange1.Visible = True
                lblRange2.Visible = True
                lblRange3.Visible = True

            Case GeneralStates.BuyWaitState

                pnlBuy.Visible = True
                lblNoBuyYet.Visible = False
                butBUY.Visible = False
                pnlSellDump.Visible = False
                pnlResult.Visible = False
                lblDeltaRange.Visible = False
                lblRange1.Visible = False
                lblRange2.Visible = False
                lblRange3.Visible = False

            Case GeneralStates.SellReadyState

                pnlBuy.Visible = False
                pnlSellDump.Visible = True
                butCancelClose.Visible = False
                pnlResult.Visible = False
                ' The color bar starts at zero gain. A cheaper option gets a finer scale: with a
                ' buy at 2.40 the step is 0.05 for SPX and 0.02 otherwise, and above 3 both use
                ' 0.1.
                pScale.MoveColorBar(0)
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
                butCancelClose.Visible = CanCancelClose()


            Case GeneralStates.SellStateFilled
                pnlBuy.Visible = False
                pnlSellDump.Visible = False
                butCancelClose.Visible = False
                ' SellStateFilled clears lblResult; ShowResult writes the percent afterwards.
                lblResult.Text = ""
                pnlResult.Visible = True

            Case GeneralStates.CompleteState
                pnlBuy.Visible = False
                pnlSellDump.Visible = False
                pnlResult.Visible = True

        End Select
    End Sub

    ''' <summary>
    ''' Changes the delta range. On a real change it clears the selection, persists the value, drops
    ''' an unclicked BUY back to NoState and tells the status window when visible. It always
    ''' recomputes the floor and requests a fresh delta search, even when the value is unchanged.
    ''' </summary>
    Friend Sub SetDeltaRange(ByVal MidDeltaRange As Integer)
        On Error Resume Next

        If mintMidDeltaRange <> MidDeltaRange Then
            ClearCallPutSelect()
            mintMidDeltaRange = MidDeltaRange
            My.Computer.Registry.SetValue(RegPath, "DeltaRange", MidDeltaRange.ToString)
            If mintGenState = GeneralStates.BuyReadyState Then
                mintGenState = GeneralStates.NoState
                SetGeneralState()
            End If
            If AppCommon.ATStatusVisible Then
                frmATStatus.SetDelta(MidDeltaRange)
            End If
        End If

        ' Only 30, 50 and 70 move the marker image; other values leave the marks as they were.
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
        mintDeltaBottomRange = mintMidDeltaRange - 10


        mblnSearchDeltas = True

    End Sub


    ''' <summary>
    ''' Writes an estimated underlying price to offset 8 of the shared block for a chart marker. The
    ''' option price difference is converted through delta in points. Before buying the target is
    ''' the last price plus 10%; after buying it is the sell target, or the cost plus 10%. With a
    ''' stock at 4500, an option last at 3.00, a target of 3.30 and delta 25, a call gives 4500 +
    ''' 100 × 0.30 / 25 = 4501.2; a put subtracts. In any other case a single 0 clears the marker.
    ''' </summary>
    Private Sub SendPriceEstimateToChart()
        On Error Resume Next
        Dim newPrice As Single = 0
        Dim sngPrice As Single
        Dim dblValue As Double
        Dim sngDifference As Single
        If mblnHaveSubscriptions = True Then
            If AppCommon.FastSimTradeConID > 0 Then
                If mintGenState < GeneralStates.CompleteState Then
                    If mintGenState < GeneralStates.BuyWaitState Then
                        ' OPrice is refreshed only before buying; after buying it still holds the
                        ' bought contract from butBUY.
                        OPrice = AppCommon.OSM.Items(AppCommon.FastSimTradeConID)
                        sngPrice = OPrice.LastPrice * 1.1F
                    Else
                        If SellPriceOption < 0.01 Then
                            sngPrice = CSng(BuyCostOption) * 1.1F
                        Else
                            sngPrice = SellPriceOption
                        End If
                    End If
                    dblValue = OPrice.DeltaSimple
                    sngDifference = sngPrice - OPrice.LastPrice
                    ' The delta is captured once and then refreshed only while the target is
                    ' within 1 of the option price, so a far target keeps the earlier delta.
                    If msngDeltaForMarker < 1 Then
                        msngDeltaForMarker = dblValue
                    Else
                        If Math.Abs(sngDifference) < 1 Then
                            msngDeltaForMarker = dblValue
                        End If
                    End If
                    LastPriceChanged()
                    If OPrice.IsCall Then
                        newPrice = msngLastPrice + (100 * sngDifference / msngDeltaForMarker)
                    Else
                        newPrice = msngLastPrice - (100 * sngDifference / msngDeltaForMarker)
                    End If

                    ' An estimate is written only while the price difference is at most 0.75, or
                    ' when no marker has been written yet, and only if it changed.
                    If (Math.Abs(sngDifference) <= 0.75) Or msngLastSentPrice < 1 Then
                        If msngLastSentPrice <> newPrice Then
                            AppSharedMemory.SMLUXout.WriteSingle(newPrice, 8)
                            msngLastSentPrice = newPrice
                        End If
                    End If

                Else
                    If msngLastSentPrice <> 0 Then
                        AppSharedMemory.SMLUXout.WriteSingle(0, 8)
                        msngLastSentPrice = 0
                    End If
                End If

            Else
                If msngLastSentPrice <> 0 Then
                    AppSharedMemory.SMLUXout.WriteSingle(0, 8)
                    msngLastSentPrice = 0
                End If
            End If
        Else
            If msngLastSentPrice <> 0 Then
                AppSharedMemory.SMLUXout.WriteSingle(0, 8)
                msngLastSentPrice = 0
            End If
        End If
    End Sub


    ''' <summary>
    ''' Moves the gain bar to the midpoint minus the buy price, rounded: a buy at 2.40 and a
    ''' midpoint of 2.55 give 0.15. With a target above 0.1, the position fills when the bid or the
    ''' midpoint reaches it.
    ''' </summary>
    Friend Sub UpdatePriceGain()
        On Error Resume Next
        Dim rPrice As OptionPrice
        Dim sngPriceMid As Single
        rPrice = AppCommon.OSM.Items(AppCommon.FastSimTradeConID)
        sngPriceMid = rPrice.MidPoint
        Dim sngBuyPrice As Single
        sngBuyPrice = sngPriceMid - CSng(BuyCostOption)
        sngBuyPrice = Math.Round(sngBuyPrice, 2)
        pScale.MoveColorBar(sngBuyPrice)
        If SellPriceOption > 0.1 Then
            If rPrice.Bid >= SellPriceOption Then
                SimFilled()
            ElseIf sngPriceMid >= SellPriceOption Then
                SimFilled()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Zeroes the holding first so HoldingChanged moves to SellStateFilled, then ShowResult moves
    ''' on to CompleteState.
    ''' </summary>
    Private Sub SimFilled()
        On Error Resume Next
        HoldingChanged(0)
        ShowResult()
    End Sub
    ''' <summary>
    ''' Shows the gain relative to the buy price: a buy at 2.00 and a sell at 2.20 give 10.0 %.
    ''' Gains above 0.01 % and losses below -0.01 % pick different images, anything between the
    ''' neutral one. The result timer is restarted at 5000 ms and then returns to NoState.
    ''' </summary>
    Private Sub ShowResult()
        On Error Resume Next
        lblResult.Text = ""

        Dim sngDiff As Double
        sngDiff = 100 * (SellPriceOption - BuyCostOption) / BuyCostOption
        lblResult.Top = picResult.Top + picResult.Height + 1
        lblResult.Left = 0
        lblResult.Width = ClientSize.Width
        lblResult.Height = ClientSize.Height - lblResult.Top

        lblResult.Text = FormatNumber(sngDiff, 1) & " %"
        lblResult.Visible = True
        lblResult.BringToFront()

        Select Case sngDiff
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
    ''' Empties all four panels and their last prices; the buy cost is zeroed only before a position
    ''' exists, so a refresh during a trade keeps it.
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
        If mintGenState < GeneralStates.BuyWaitState Then
            BuyCost = 0
            BuyCostOption = 0
            BuyFilled = 0
        End If
    End Sub


    ''' <summary>
    ''' Removes any panel highlight and the shared selected contract, so the chart marker and
    ''' FastSimTradeConID readers see no selection.
    ''' </summary>
    Private Sub ClearCallPutSelect()
        On Error Resume Next

        mintActiveBuyPanel = 0
        OpCall1.BackgroundImage = Nothing
        OpCall2.BackgroundImage = Nothing
        OPPut1.BackgroundImage = Nothing
        OPPut2.BackgroundImage = Nothing
        AppCommon.FastSimTradeConID = 0
        msngDeltaForMarker = 0
        OptCode = ""
    End Sub

    ''' <summary>
    ''' Highlights one panel (1 and 2 calls, 3 and 4 puts), publishes its contract through
    ''' FastSimTradeConID and enters BuyReadyState with a 20-tick timeout; a previous selection is
    ''' cleared first.
    ''' </summary>
    Private Sub SetCallPutSelect(ByVal vintPane As Short)
        On Error Resume Next
        If mintActiveBuyPanel > 0 Then
            ClearCallPutSelect()
        End If

        mintActiveBuyPanel = vintPane
        Select Case mintActiveBuyPanel
            Case 1
                OpCall1.BackgroundImage = picCallBack.Image
                AppCommon.FastSimTradeConID = OpCall1.CONID
                ContractType = "Call"
            Case 2
                OpCall2.BackgroundImage = picCallBack.Image
                AppCommon.FastSimTradeConID = OpCall2.CONID
                ContractType = "Call"
            Case 3
                OPPut1.BackgroundImage = picPutBack.Image
                AppCommon.FastSimTradeConID = OPPut1.CONID
                ContractType = "Put"
            Case 4
                OPPut2.BackgroundImage = picPutBack.Image
                AppCommon.FastSimTradeConID = OPPut2.CONID
                ContractType = "Put"
        End Select


        mintGenState = GeneralStates.BuyReadyState
        SetGeneralState()


        mintSelectCount = 20
        msngLastSentPrice = 0

        msngDeltaForMarker = 0

    End Sub

    ''' <summary>
    ''' Places the panels at the left edge and the top-most and reload icons in a row left of the
    ''' lighthouse icon.
    ''' </summary>
    Private Sub InitControls()
        On Error Resume Next
        pnlBuy.Left = 0
        pnlResult.Left = 0
        pnlSellDump.Left = 0


        picTopMostOff.Left = picLighthouse.Left - picTopMostOff.Width - 2
        picTopMostOn.Left = picTopMostOff.Left
        picReload.Left = picTopMostOff.Left - picTopMostOff.Width - 2

    End Sub

    ''' <summary>
    ''' The lighthouse shows while any option, buy-confirm or close-confirm count is above zero.
    ''' </summary>
    Friend Sub StampCountChanged()
        On Error Resume Next
        picLighthouse.Visible = (AppCommon.OptionXCount + AppCommon.BuyConfirmCount + AppCommon.CloseConfirmCount) > 0
    End Sub

    ''' <summary>
    ''' Disposes and returns focus only when ShowOther caused the close.
    ''' </summary>
    Private Sub FastSimTrade_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        If mblnShowOther Then
            On Error Resume Next
            MyBase.Dispose()
            AppCommon.SetFocusFastTrade(False)
        End If
    End Sub

    ''' <summary>
    ''' Stops the timers, drops the selection and manager references so the next Display starts
    ''' fresh, and saves the window dimensions under the registry key.
    ''' </summary>
    Private Sub frm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        On Error Resume Next
        AppCommon.FastSimTradeVisible = False
        tmrSecond.Enabled = False
        AppCommon.FastSimTradeConID = 0
        msngDeltaForMarker = 0
        tmrMarker.Enabled = False
        OptCode = ""
        rTM = Nothing
        rBM = Nothing
        My.Computer.Registry.CurrentUser.CreateSubKey(RegPath.Substring("HKEY_CURRENT_USER\".Length)).Close()
        ActiveCalls = Nothing
        ActivePuts = Nothing
        Dim vstrPressed As String
        vstrPressed = FormDimensionsToString(Me, False, False)
        My.Computer.Registry.SetValue(RegPath, "Location", vstrPressed)
    End Sub

    ''' <summary>
    ''' Unhandled keystrokes with ALT-Z recorded as the last key reset the window position.
    ''' </summary>
    Private Sub frm_KeyUp(sender As Object, e As KeyEventArgs) Handles MyBase.KeyUp
        On Error Resume Next
        e.Handled = AppCommon.ProcessKeystroke(e.KeyCode, e.Shift, e.Control, e.Alt, Me)
        If Not e.Handled Then
            If AppCommon.LastKeyALTZ Then
                ResetFormPosition()
            End If
        End If
    End Sub

    Private Sub FastSimTrade_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Layout is skipped while minimized because the client size is then not usable.
    ''' </summary>
    Private Sub frm_MinMaxWindow(sender As Object, e As EventArgs) Handles Me.SizeChanged

        On Error Resume Next
        If WindowState <> FormWindowState.Minimized Then
            ResizeControls()
        End If

    End Sub

    ''' <summary>
    ''' Either the result timer or a click on the result picture ends the result display and returns
    ''' to NoState.
    ''' </summary>
    Private Sub tmrResult_Tick(sender As Object, e As EventArgs) Handles picResult.Click, tmrResult.Tick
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
    ''' Takes the contract from the selected panel and buys it only when its price record has an
    ''' option code; that contract becomes OPrice, FastSimTradeConID and the marker delta.
    ''' </summary>
    Private Sub butBUY_Click(sender As Object, e As EventArgs) Handles butBUY.Click
        On Error Resume Next
        Dim intCON As Integer
        Select Case mintActiveBuyPanel
            Case 1
                intCON = OpCall1.CONID
                ContractType = "Call"
            Case 2
                intCON = OpCall2.CONID
                ContractType = "Call"
            Case 3
                intCON = OPPut1.CONID
                ContractType = "Put"
            Case 4
                intCON = OPPut2.CONID
                ContractType = "Put"
        End Select
        If intCON > 0 Then
            OPrice = AppCommon.OSM.Items(intCON)
            msngDeltaForMarker = OPrice.DeltaSimple
            OptCode = OPrice.OptCode
            If Len(OptCode) > 0 Then
                AppCommon.FastSimTradeConID = intCON
                BuyOptCode = OptCode
                SendBuyOrder()
            End If
        Else
            msngDeltaForMarker = 0
        End If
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
    ''' Only one lock icon is visible at a time, so both handlers toggle the lock the same way.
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
    ''' <summary>
    ''' The three range labels select 30, 50 and 70; the matching label is marked in SetDeltaRange.
    ''' </summary>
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
    ''' Targets a 10% gain over the buy price; the 5% and 20% labels work alike. With a buy at 2.40
    ''' the targets are 2.52, 2.64 and 2.88.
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
    ''' A panel click selects only while the market is open and the panel has a contract; with the
    ''' market closed it posts a warning instead. The other three panels work alike.
    ''' </summary>
    Private Sub OpCall1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OpCall1.Click, OpCall1.ClickFace
        On Error Resume Next
        If OpCall1.CONID > 0 And AppCommon.MarketOpen Then
            lblNoBuyYet.Visible = False
            butBUY.Visible = True
            SetCallPutSelect(1)
        ElseIf AppCommon.MarketOpen = False Then
            PostWarning("Market is closed", 8)
        End If
    End Sub

    Private Sub OpCall2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OpCall2.Click, OpCall2.ClickFace
        On Error Resume Next
        If OpCall2.CONID > 0 And AppCommon.MarketOpen Then
            lblNoBuyYet.Visible = False
            butBUY.Visible = True
            SetCallPutSelect(2)
        ElseIf AppCommon.MarketOpen = False Then
            PostWarning("Market is closed", 8)
        End If
    End Sub

    Private Sub OPPut1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OPPut1.Click, OPPut1.ClickFace
        On Error Resume Next
        If OPPut1.CONID > 0 And AppCommon.MarketOpen Then
            lblNoBuyYet.Visible = False
            butBUY.Visible = True
            SetCallPutSelect(3)
        ElseIf AppCommon.MarketOpen = False Then
            PostWarning("Market is closed", 8)
        End If
    End Sub

    Private Sub OPPut2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OPPut2.Click, OPPut2.ClickFace
        On Error Resume Next
        If OPPut2.CONID > 0 And AppCommon.MarketOpen Then
            lblNoBuyYet.Visible = False
            butBUY.Visible = True
            SetCallPutSelect(4)
        ElseIf AppCommon.MarketOpen = False Then
            PostWarning("Market is closed", 8)
        End If
    End Sub
    ''' <summary>
    ''' Hides the reload icon until GetSubscriptions finds both sides again.
    ''' </summary>
    Private Sub picReload_Click(sender As Object, e As EventArgs) Handles picReload.Click
        On Error Resume Next
        PostWarning("Requesting Option Data", 10)
        ForceReload()
        picReload.Visible = False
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
    ''' The scale passes an offset from the buy price, used as a sell target difference.
    ''' </summary>
    Private Sub pScale_ClickLabel(ByVal PriceOffset As Single) Handles pScale.ClickLabel
        On Error Resume Next
        SendSellAtPriceDifference(PriceOffset)
    End Sub
    ''' <summary>
    ''' Lays out the window from its width and client height. Option panels are 23% of the width and
    ''' half the height less 18, with puts in the column right of the calls. BUY, Sell, Dump and the
    ''' result picture are squares of the smaller of 45% of the width and 40% of the height. At
    ''' width 500 and client height 480 the square is min(225, 192) = 192, and BUY sits at x 250, y
    ''' 96.
    ''' </summary>
    Private Sub ResizeControls()
        On Error Resume Next
        Dim intCY As Integer

        intCY = Me.ClientSize.Height

        Dim vsize As Size = New Size(Width, intCY)
        pnlBuy.Size = vsize
        pnlSellDump.Size = vsize
        pnlResult.Size = vsize

        picLighthouse.Left = ClientSize.Width - picLighthouse.Width
        picTopMostOff.Left = picLighthouse.Left - picTopMostOff.Width - 2
        picTopMostOn.Left = picTopMostOff.Left
        picReload.Left = picTopMostOff.Left - picTopMostOff.Width - 2

        Dim vsize2 As Size
        vsize2 = New Size(Me.Width * 0.23, (intCY * 0.5F) - 18)
        OpCall1.Size = vsize2
        OpCall2.Size = vsize2
        OPPut1.Size = vsize2
        OPPut2.Size = vsize2
        OPPut1.Left = OpCall1.Width
        OPPut2.Left = OpCall1.Width
        OpCall2.Top = OpCall1.Top + OpCall1.Height
        OPPut2.Top = OpCall2.Top

        Dim intMidPoint As Integer
        Dim intCentrePoint As Integer
        intMidPoint = Me.Width \ 2
        intCentrePoint = intCY \ 2

        Dim intWH As Integer
        intWH = Math.Min(Me.Width * 0.45, intCY * 0.4)
        Dim vsize3 As Size
        vsize3 = New Size(intWH, intWH)
        butBUY.Size = vsize3
        butBUY.Left = intMidPoint
        butBUY.Top = intCY * 0.2
        imgLocked.Left = ClientSize.Width - imgLocked.Width
        imgLocked.Top = picLighthouse.Height
        imgUnlock.Left = imgLocked.Left
        imgUnlock.Top = imgLocked.Top
        butCancelClose.Width = intWH \ 2
        butCancelClose.Height = intWH \ 2
        butCancelClose.Top = butSell.Top + butSell.Height - (butCancelClose.Height \ 2)
        butCancelClose.Left = Me.Width - butCancelClose.Width - 3

        butDump.Size = vsize3
        butDump.Left = intMidPoint
        butDump.Top = intCentrePoint * 1.05

        butSell.Size = vsize3
        butSell.Left = intMidPoint
        butSell.Top = intCY * 0.1

        lblNoBuyYet.Left = intMidPoint
        lblNoBuyYet.Top = lblExpiryDate.Top + lblExpiryDate.Height + 1
        lblNoBuyYet.Font = OpCall1.lDelta.Font

        lblExpiry.Left = butBUY.Left
        lblExpiryDate.Left = lblExpiry.Left + lblExpiry.Width + 2
        lblStockPrice.Left = butBUY.Left
        lblDeltaRange.Top = butBUY.Top + butBUY.Height + 10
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

        pScale.Height = intCY
        pScale.Width = Me.Width * 0.35


        pScale.ResizeLabels()

        lblPosition.Left = pScale.Width

        lblPosition.Width = Me.Width * 0.65
        ' Re-applying the text recomputes the label height for its new width.
        SetPositionLabel(lblPosition.Text)

        lblSell5.Top = ClientSize.Height - lblSell5.Height - 2
        lblSell10.Top = lblSell5.Top
        lblSell20.Top = lblSell5.Top


        lblSell5.Left = lblPosition.Left
        lblSell10.Left = lblSell5.Left + lblSell5.Width + 4
        lblSell20.Left = lblSell10.Left + lblSell10.Width + 4
        lblSim2.Top = lblSell5.Top - lblSim2.Height
        lblSim2.Left = lblPosition.Left

        picResult.Size = vsize3
        picResult.Top = intCY * 0.2
        picResult.Left = (Me.Width - vsize3.Width) \ 2
        lblResult.Top = picResult.Top + picResult.Height + 1
        lblResult.Left = 0
        lblResult.Width = ClientSize.Width

    End Sub

    Private Sub FastTrade_ResizeEnd(sender As Object, e As EventArgs) Handles MyBase.ResizeEnd
        On Error Resume Next
        ResizeControls()
    End Sub

    ''' <summary>
    ''' Shows the icon for the other state, sets TopMost and, when asked, stores "1" for on or an
    ''' empty string for off.
    ''' </summary>
    Private Sub MakeTopMost(ByVal vState As Boolean, ByVal vblnStore As Boolean)
        On Error Resume Next
        picTopMostOff.Visible = Not vState
        picTopMostOn.Visible = vState
        TopMost = vState

        If vblnStore Then
            Dim vstrValue As String
            vstrValue = ""
            If vState Then
                vstrValue = "1"
            End If

            My.Computer.Registry.SetValue(RegPath, "OnTop", vstrValue)
        End If
    End Sub

    ''' <summary>
    ''' Restores the saved dimensions, or the top-left corner when none are stored.
    ''' </summary>
    Private Sub MoveIntoPlace()
        On Error Resume Next
        Dim vstrPressed As String
        vstrPressed = My.Computer.Registry.GetValue(RegPath, "Location", "")

        If Len(vstrPressed) > 0 Then
            FormDimensionsFromString(Me, vstrPressed)
        Else
            Left = 0
            Top = 0
        End If
    End Sub

    ''' <summary>
    ''' Puts the window at the top-left corner at 500 by 500 and unminimizes it.
    ''' </summary>
    Private Sub ResetFormPosition()
        On Error Resume Next
        Left = 0
        Top = 0
        WindowState = FormWindowState.Normal
        Width = 500
        Height = 500
    End Sub

    ''' <summary>
    ''' Shows an error as a warning while no position exists, and as the sell error once one does,
    ''' without changing the state.
    ''' </summary>
    Friend Sub PostIBError(vstrMessage As String)
        On Error Resume Next
        Select Case mintGenState
            Case GeneralStates.NoState, GeneralStates.BuyReadyState, GeneralStates.BuyWaitState
                PostWarning(vstrMessage, 16)
            Case Else
                'Do not alter state
                PostError(vstrMessage, 16)
        End Select
    End Sub

    ''' <summary>
    ''' Shows the error label for CountDown ticks of tmrErrorMsg; an empty message hides it and
    ''' stops the timer, which also stops a running warning countdown.
    ''' </summary>
    Friend Sub PostError(ByVal vstrMessage As String, Optional CountDown As Integer = 16)
        On Error Resume Next
        If Len(vstrMessage) > 0 Then

            tmrErrorMsg.Enabled = True
            mintErrorCounter = CountDown
            lblSellError.Text = vstrMessage
            lblSellError.Left = 0
            lblSellError.Width = ClientSize.Width
            lblSellError.BackColor = AppCommon.MyWarningBackColor
            lblSellError.ForeColor = Color.White
            lblSellError.Visible = True
            frmIBErrors.AddDebug(0, "Error", vstrMessage)
        Else
            tmrErrorMsg.Enabled = False

            lblSellError.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Counts the error down. At 2 the background changes to SimBackColor; at 0 the label hides and
    ''' the timer keeps running only if a warning still has ticks left.
    ''' </summary>
    Friend Sub UpdateError()
        On Error Resume Next

        mintErrorCounter -= 1
        Select Case mintErrorCounter
            Case 0
                tmrErrorMsg.Enabled = (mintWarningCount > 0)
                lblSellError.Visible = False
            Case 2
                lblSellError.BackColor = SimBackColor
        End Select
    End Sub

    ''' <summary>
    ''' Shows the warning label for WarningCount ticks; an empty message hides it and stops the
    ''' shared timer.
    ''' </summary>
    Friend Sub PostWarning(ByVal vstrMessage As String, Optional WarningCount As Integer = 8)
        On Error Resume Next
        If Len(vstrMessage) > 0 Then

            tmrErrorMsg.Enabled = True
            mintWarningCount = WarningCount
            lblWarning.Text = vstrMessage
            lblWarning.Left = 0
            lblWarning.Width = ClientSize.Width
            lblWarning.BackColor = AppCommon.MyWarningBackColor
            lblWarning.ForeColor = Color.White
            lblWarning.Visible = True
            frmIBErrors.AddDebug(0, "Warning", vstrMessage)
        Else
            tmrErrorMsg.Enabled = False
            lblWarning.Visible = False
        End If
    End Sub
    Private Sub UpdateWarning()
        On Error Resume Next
        mintWarningCount -= 1
        Select Case mintWarningCount
            Case 0
                tmrErrorMsg.Enabled = False
                lblWarning.Visible = False
            Case 2
                lblWarning.BackColor = SimBackColor
        End Select
    End Sub

    ''' <summary>
    ''' Errors count down first; a warning counts down only once the error counter has reached zero.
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
    ''' Runs only while enabled by Display, which turns it on in the luxury edition.
    ''' </summary>
    Private Sub tmrMarker_Tick(sender As Object, e As EventArgs) Handles tmrMarker.Tick
        SendPriceEstimateToChart()
    End Sub

    Public Sub AppFormEvent(eType As FormEventTypes) Implements IAppEventsInterface.AppFormEvent

    End Sub

End Class
End Namespace
