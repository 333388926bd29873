' Shows a four-slot option quad for the current stock: two calls and two puts at the strike
' nearest the last stock price and the next strike below it. ChangedStock picks an expiry block
' from AppCommon.OLM and calls FindStrikePrices, which chooses the contracts and subscribes each
' slot through SubscribeOptionForQuad. A 250 ms paint timer drives PaintQuad and PaintOne, which
' copy OptionPrice values into the controls only when the price object's data counters have moved
' past the counters kept here. A one-second timer runs OneSecondEvent for price checks,
' dormant-subscription cleanup and a call/put volume-ratio gem indicator. Slot indexes 0 to 3 map
' to optCallOTM, optCallITM, OptPutITM and OptPutOTM in every parallel array.
Imports System.Math

Namespace IB_Data_Feed
Friend Class frmOptionQuad
    Implements IAppEventsInterface

    ''' <summary>
    ''' Full registry key name, including the hive, as My.Computer.Registry.GetValue and SetValue
    ''' expect; it holds the "OnTop" and "Location" values, and frm_FormClosing strips the hive
    ''' prefix to create the subkey under CurrentUser.
    ''' </summary>
    Private Const RegPath As String = "HKEY_CURRENT_USER\Software\ZalroRa\IBOptionQuad"
    ''' <summary>
    ''' Caption prefix; ChangedStock appends the stock code, giving "Option Quad SPY" when no code
    ''' is set.
    ''' </summary>
    Private Const WindowTitle As String = "Option Quad "
    ''' <summary>
    ''' Pixel thickness of the picVert and picHor divider lines; ResizeControls subtracts it before
    ''' halving the client area.
    ''' </summary>
    Private ReadOnly LineThickness As Integer = 2
    ''' <summary>
    ''' Calls and Puts are the collections of the selected expiry block; this form reads only their
    ''' counts, to decide whether contracts exist.
    ''' </summary>
    Private Calls As Collection
    Private Puts As Collection
    Private ReadOnly EDate As Date
    ''' <summary>
    ''' Keyed by strike, so FindStrikePrices can find the nearest strike and step to its neighbours
    ''' by index.
    ''' </summary>
    Private SortedCalls As SortedList(Of Single, OptionInfo)
    Private SortedPuts As SortedList(Of Single, OptionInfo)
    ''' <summary>
    ''' Set by Display while OptionWaitCount is above zero; OneSecondEvent clears it and hides the
    ''' pacing panel once the count drops below 1.
    ''' </summary>
    Private mblnStartupPeriod As Boolean
    ''' <summary>
    ''' mblnChangedCodes and mintChangeCount drive the background flash in PaintQuad, which lowers
    ''' the counter by one on each paint pass.
    ''' </summary>
    Private mblnChangedCodes As Boolean
    Private mintChangeCount As Integer
    ''' <summary>
    ''' Each array is declared with upper bound 3 and so holds the four slots 0 to 3. A zero
    ''' contract id means the slot has no subscription, and PaintQuad skips that slot.
    ''' </summary>
    Private ReadOnly _ConIDs(3) As Integer
    ''' <summary>
    ''' OPrices holds the live price objects returned by AppCommon.OSM.SetConIDItem; OptInfos holds
    ''' the option-list entries for the same slots.
    ''' </summary>
    Private ReadOnly OPrices(3) As OptionPrice
    Private ReadOnly OptInfos(3) As OptionInfo
    ''' <summary>
    ''' These three mirror OptionPrice.LastDataTick, LastGeneralData and LastGreekData. A group of
    ''' fields is repainted only when the object's counter is greater than the stored one, so
    ''' resetting a counter to zero forces a repaint.
    ''' </summary>
    Private ReadOnly mintLastTick(3) As Integer
    Private ReadOnly mintLastGeneral(3) As Integer
    Private ReadOnly mintLastGreek(3) As Integer
    ''' <summary>
    ''' mdatLastTrade is the last trade time shown. mintLastTrade counts down the paint passes since
    ''' that trade, starting at 1200, and drives the age colouring of the trade time.
    ''' </summary>
    Private ReadOnly mdatLastTrade(3) As Date
    Private ReadOnly mintLastTrade(3) As Integer
    ''' <summary>
    ''' msngLastBid is the bid from the previous tick pass, and mblnBidChanging marks a slot whose
    ''' bid colour must return to normal once the bid stops moving.
    ''' </summary>
    Private ReadOnly msngLastBid(3) As Single
    Private ReadOnly mblnBidChanging(3) As Boolean
    Private mstrCode As String
    ''' <summary>
    ''' Counts paint passes after a stock change; PaintQuad reruns FindStrikePrices when it reaches
    ''' 20.
    ''' </summary>
    Private mintCodeChange As Integer
    ''' <summary>
    ''' -1 means no expiry block is selected, and FindStrikePrices and CheckGeniusMode then do
    ''' nothing useful.
    ''' </summary>
    Private mintBlock As Integer = -1
    Private mdatExpiry As Date
    ''' <summary>
    ''' True while a stock price above 0.01 is available; it decides whether the four option
    ''' controls may be visible.
    ''' </summary>
    Private mblnHaveGoodPrice As Boolean
    ''' <summary>
    ''' msngLastStrikePrice is the nearest strike, shown in the upper slots. msngLastStrikeBelow is
    ''' the next lower strike, or 0.02 when there is none. msngLastStrikeAbove is the next higher
    ''' strike, or -99999 when there is none. Together they form the band that LastPriceChanged
    ''' tests.
    ''' </summary>
    Private msngLastPrice As Single
    Private msngLastStrikeAbove As Single
    Private msngLastStrikePrice As Single
    Private msngLastStrikeBelow As Single
    ''' <summary>
    ''' Counts consecutive seconds in which the price sits outside the strike band.
    ''' </summary>
    Private mintWaitCount As Integer
    ''' <summary>
    ''' Cached copy of AppCommon.OptionDataActive, so lblOCount is rewritten only when the value
    ''' changes.
    ''' </summary>
    Private mintOptionDataActive As Integer
    ''' <summary>
    ''' Set on every stock change, so the first strike selection for a new stock does not flash.
    ''' </summary>
    Private mblnNewStock As Boolean
    ''' <summary>
    ''' Counts seconds between calls to RemoveDormantQuadItems.
    ''' </summary>
    Private mintSecond As Integer
    ''' <summary>
    ''' Mutual guards: mblnBlockUnsubscribe is raised around FindStrikePrices, and
    ''' mblnBlockSubscribe around dormant-item removal, so neither starts while the other runs.
    ''' </summary>
    Private mblnBlockUnsubscribe As Boolean
    Private mblnBlockSubscribe As Boolean
    ''' <summary>
    ''' Last seen market-open state; OneSecondEvent reloads the stock when it changes to open.
    ''' </summary>
    Private mblnMarketOpen As Boolean
    ''' <summary>
    ''' CPRatio1 is the volume of call slot 0 divided by put slot 2; CPRatio2 is call slot 1 divided
    ''' by put slot 3.
    ''' </summary>
    Private CPRatio1 As Single
    Private CPRatio2 As Single
    ''' <summary>
    ''' _dayState is the newly computed gem state and _recentState the one last painted;
    ''' PaintGeniusMode runs only when they differ.
    ''' </summary>
    Private _dayState As AppCommon.GemStates
    Private _recentState As AppCommon.GemStates
    ''' <summary>
    ''' Supply the last stock price: tick price first, real-time bar price as fallback. They are
    ''' assigned from outside this form, passed on to the option tabs form, and released on close.
    ''' </summary>
    Friend rTM As StockTickManager
    Friend rBM As StockBarManager
    Public Sub New()
        'This call is required by the designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub
    ''' <summary>
    ''' Only the first call while the quad is not marked visible restores position and top-most
    ''' state, builds the controls, starts both timers and loads the stock. Every call then brings
    ''' the form forward, updates the buy/sell settings button and the lighthouse icon, and, when
    ''' ResetWindow is set, moves the form to the top left.
    ''' </summary>
    Friend Sub Display(ResetWindow As Boolean)
        'Display and move into place

        On Error Resume Next
        If AppCommon.OptionQuadVisible = False Then
            ' Starts true so that, if no price is found, OneSecondEvent's no-price branch runs on
            ' its first pass and hides the slots behind the waiting text.
            mblnHaveGoodPrice = True
            ' Places the reload icon where the gray gem box sits.
            picRefresh.Left = picGrayBox.Left

            MoveIntoPlace()  'inits settings if need be

            Me.Show()

            If Me.WindowState = FormWindowState.Minimized Then Me.WindowState = FormWindowState.Normal

            ' Applied again after Show and after restoring from minimized, so the stored location
            ' is the one in effect.
            MoveIntoPlace()

            'Remember IB top-most here.
            Dim OnTop As String = "OnTop"
            ' Any non-empty stored value means top-most. vblnStore is False, so reading the
            ' setting does not write it back.
            Dim v As String = My.Computer.Registry.GetValue(RegPath, OnTop, "")
            If Len(v) > 0 Then
                MakeTopMost(True, False)
            Else
                MakeTopMost(False, False)
            End If

            ' While contract codes are still being gathered, the pacing panel shows the startup
            ' message instead of the quad.
            If AppCommon.OptionWaitCount > 0 Then
                mblnStartupPeriod = True
                SetPacingMessageVisible(True, True)
            End If

            InitControls()

            SetOptBackgroundNormal()

            ResizeControls()

            ' tmrPaint_Tick disables the timer and PaintQuad enables it again at its end, so paint
            ' passes never overlap.
            tmrPaint.Interval = 250
            tmrPaint.Enabled = True

            tmrSecond.Enabled = True

            AppCommon.OptionQuadVisible = True

            ChangedStock()

        End If

        ' The buy/sell settings icon appears only when AppCommon.AccessAccount is set, checked on
        ' every Display call.
        picSettingsBuySell.Visible = AppCommon.AccessAccount

        Me.BringToFront()
        ' Focus is not forced during the first minute.
        If Not AppCommon.FirstMinute Then
            AppCommon.SetAppFocus(Me.Handle)
        End If
        Me.SetTopLevel(True)
        Me.Activate()

        'info
        StampCountChanged()

        If ResetWindow Then
            ResetFormPosition()
        End If

    End Sub
    ''' <summary>
    ''' Passes the changed bid/ask marker setting on to each of the four option controls.
    ''' </summary>
    Friend Sub BAMarkerChanged()
        'markers took place in IBFeed settings
        'I need to pass that routine to all the controls here.

        On Error Resume Next
        optCallITM.FixBidAskMarkers()
        optCallOTM.FixBidAskMarkers()
        OptPutITM.FixBidAskMarkers()
        OptPutOTM.FixBidAskMarkers()

    End Sub
    ''' <summary>
    ''' Resets the strike band, wait count, block and painted values, then selects the expiry block
    ''' for the current code. With a usable block it stores that block's contracts and, if a price
    ''' is known, picks the strikes. The pacing panel then shows the no-options message or is
    ''' hidden. When OptionWaitCount is non-zero, OneSecondEvent runs at once with its timer paused,
    ''' so a timer tick cannot run it at the same time.
    ''' </summary>
    Friend Sub ChangedStock()
        'We have a new stock. Get the dates and clean out the old data

        On Error Resume Next
        mstrCode = AppCommon.CurrentStockCode
        mintCodeChange = 0

        ' An empty code falls back to SPY, so the quad always has a symbol to load.
        If mstrCode = "" Then
            mstrCode = "SPY"
        End If

        Me.Text = WindowTitle & mstrCode

        'disables reload button
        picRefresh.Visible = False

        'we will want to get the prices again
        msngLastStrikeAbove = 0
        msngLastStrikePrice = 0
        msngLastStrikeBelow = 0
        msngLastPrice = 0
        mintWaitCount = 0
        mintBlock = -1

        ClearOldValues()

        Dim OL As OptionList
        Dim intBlock As Integer = -1

        ' Forces the gem display to gray until volumes for the new contracts arrive.
        _dayState = AppCommon.GemStates.Unknown
        If _dayState <> _recentState Then
            PaintGeniusMode()
        End If

        If AppCommon.OLM.OptionLists.Contains(mstrCode) Then
            OL = AppCommon.OLM.OptionLists.Item(mstrCode)
            ' All three branches make the same call, so the chosen block depends only on
            ' OptionRolloverDays and the list itself.
            If OL.Completed Then
                intBlock = OL.DetermineBlockNumber(AppCommon.OptionRolloverDays)
            Else
                If AppCommon.OptionRolloverDays < OL.HighestExpiryDays Then
                    intBlock = OL.DetermineBlockNumber(AppCommon.OptionRolloverDays)
                Else
                    intBlock = OL.DetermineBlockNumber(AppCommon.OptionRolloverDays)
                End If
            End If

            mblnNewStock = True

            ' Four paint passes of flashing: PaintQuad lowers the count to 3, 2, 1 and 0, showing
            ' getting-old, white and getting-old backgrounds, then the normal one.
            If AppCommon.OptionQuadFlash Then
                mblnChangedCodes = True
                mintChangeCount = 4
            End If

            ' A negative block means no usable expiry; the method shows the no-options message,
            ' blanks the expiry label, offers the reload icon and stops with mintBlock still -1.
            If intBlock >= 0 Then
                mdatExpiry = OL.ExpiryBlocks(intBlock)
                Calls = OL.Calls(intBlock)
                Puts = OL.Puts(intBlock)
                SortedCalls = OL.GetSortedCalls(intBlock)
                SortedPuts = OL.GetSortedPuts(intBlock)
                mintBlock = intBlock
            Else
                SetPacingMessageVisible(True, True)
                lblExpiryDate.Text = ""
                If Len(mstrCode) > 0 Then
                    picRefresh.Visible = True
                End If
                Exit Sub
            End If

            'cosmetic
            ExpiryDateFormat()

            ' msngLastPrice was zeroed above, so the price label is always rewritten here whenever
            ' a price above 0.01 exists.
            Dim sngPrice As Single = LastPriceChanged()
            If sngPrice > 0.01 Then
                msngLastPrice = sngPrice
                ' Raising mblnBlockUnsubscribe keeps dormant-item removal from running while the
                ' slots are resubscribed; if removal is in progress, selection waits for the
                ' one-second or paint checks.
                If Not mblnBlockSubscribe Then
                    mblnBlockUnsubscribe = True
                    FindStrikePrices()
                    mblnBlockUnsubscribe = False
                End If
            End If

            Dim intCount As Integer
            intCount = Calls.Count + Puts.Count
            ' No contracts in the block yet, so the no-options pacing message stays in place of
            ' the quad.
            If intCount = 0 Then
                SetPacingMessageVisible(True, True)

            Else
                'This is version 2 to find strike prices. When there's no wait count.
                If AppCommon.OptionWaitCount = 0 Then
                    If pnlPacing.Visible Then SetPacingMessageVisible(False)
                Else
                    'If First pacing set the timer
                    If pnlPacing.Visible Then SetPacingMessageVisible(False)
                    tmrSecond.Enabled = False
                    OneSecondEvent()
                    tmrSecond.Enabled = True
                End If
            End If
        End If

    End Sub
    Friend Sub ChangedOptionSummary(vstrStockCode As String)
        'The Stock that was being changed has changed? Do we care?

        On Error Resume Next
        If vstrStockCode = mstrCode Then
            ChangedStock()
        End If

    End Sub
    ''' <summary>
    ''' Sets _dayState from today's volumes: call slot 0 against put slot 2, and call slot 1 against
    ''' put slot 3. Both ratios at least 2 give Emerald, and both at least 10 give Double Emerald.
    ''' Both at most 0.5 give Ruby, and both at most 0.1 give Double Ruby. Anything else gives None.
    ''' A slot volume below 1 gives Unknown. Example: 3000/1000 = 3 and 2500/200 = 12.5 give
    ''' Emerald, because only one ratio reaches 10. With no list entry for the code, or no block,
    ''' the state is left as it was.
    ''' </summary>
    Private Sub CheckGeniusMode()
        'determines if the day is one or the other
        On Error Resume Next

        'reasons to not
        ' no block list
        ' no calls or no puts.
        ' no volumes

        'reasons to
        ' volumes to compare.
        ' put call ratio

        If AppCommon.OLM.OptionLists.Contains(mstrCode) Then
            If mintBlock = -1 Then
                Exit Sub
            End If
            If Calls.Count + Puts.Count = 0 Then
                _dayState = AppCommon.GemStates.Unknown
                Exit Sub
            Else
                'check the volumes. Which ones aren't there?
                If OPrices(2).VolumeToday < 1 Or OPrices(3).VolumeToday < 1 Then
                    _dayState = AppCommon.GemStates.Unknown
                    Exit Sub
                ElseIf OPrices(1).VolumeToday < 1 Or OPrices(0).VolumeToday < 1 Then
                    _dayState = AppCommon.GemStates.Unknown
                    Exit Sub
                Else
                    'divide the volumes
                    CPRatio1 = OPrices(0).VolumeToday / OPrices(2).VolumeToday
                    CPRatio2 = OPrices(1).VolumeToday / OPrices(3).VolumeToday
                    'test the volumes
                    If CPRatio1 >= 2 And CPRatio2 >= 2 Then
                        ' Double Emerald needs both ratios at 10 or more; one is not enough.
                        If CPRatio1 >= 10 And CPRatio2 >= 10 Then
                            'Double Emerald
                            _dayState = AppCommon.GemStates.DoubleEmerald
                        Else
                            'Emerald
                            _dayState = AppCommon.GemStates.Emerald
                        End If
                    ElseIf CPRatio1 <= 0.5 And CPRatio2 <= 0.5 Then
                        'Both are labeled ruby. But are they both Double Ruby.
                        If CPRatio1 <= 0.1 And CPRatio2 <= 0.1 Then
                            _dayState = AppCommon.GemStates.DoubleRuby
                        Else
                            'Only one pair is, so Ruby
                            _dayState = AppCommon.GemStates.Ruby
                        End If
                    Else
                        'Neither pair is emerald or ruby
                        _dayState = AppCommon.GemStates.None
                    End If
                End If

            End If
        End If
    End Sub
    ''' <summary>
    ''' Blanks the four controls and resets the paint counters; mintLastTrade and msngLastBid are
    ''' left as they are.
    ''' </summary>
    Private Sub ClearOldValues()
        'Blank the values of the quad

        On Error Resume Next
        optCallOTM.Clear()
        optCallITM.Clear()
        OptPutITM.Clear()
        OptPutOTM.Clear()
        ' The counters go back to 0 with the blanked values, so every slot paints them again on the
        ' next pass.
        Array.Clear(mintLastGeneral, 0, mintLastGeneral.Length)
        Array.Clear(mintLastTick, 0, mintLastTick.Length)
        Array.Clear(mintLastGreek, 0, mintLastGreek.Length)
        ' The default Date compares lower than any real trade time, so PaintOne shows the trade
        ' time again.
        Array.Clear(mdatLastTrade, 0, mdatLastTrade.Length)
    End Sub
    ''' <summary>
    ''' Takes whole days between the expiry and the date part of market time. Zero shows bold red
    ''' "Today", 1 shows red "Tomorrow", 2 to 6 show "N Days", and 7 or more show the short date. A
    ''' past expiry leaves the label untouched. Example: an expiry 5 days out shows "5 Days".
    ''' </summary>
    Private Sub ExpiryDateFormat()
        'label needs to highlight what is going on with the Expiry date
        'either Today(red) Tomorrow(black) Days until expiry(black) < 8
        'or date in same format as options list

        On Error Resume Next
        Dim ts As TimeSpan
        Dim intDays As Integer

        ts = mdatExpiry - AppCommon.MarketTime.Date
        intDays = ts.Days
        Select Case intDays
            Case Is < 0
                Exit Sub
            Case 0
                lblExpiryDate.Text = "Today"
                lblExpiryDate.ForeColor = AppCommon.GridTextRed
                lblExpiryDate.Font = New Font(lblExpiryDate.Font, FontStyle.Bold)
            Case 1
                lblExpiryDate.Text = "Tomorrow"
                lblExpiryDate.ForeColor = AppCommon.GridTextRed
                lblExpiryDate.Font = New Font(lblExpiryDate.Font, FontStyle.Regular)
            Case Is < 7
                lblExpiryDate.Text = CStr(intDays) & " Days"
                lblExpiryDate.ForeColor = AppCommon.MyForeColor
                lblExpiryDate.Font = New Font(lblExpiryDate.Font, FontStyle.Regular)
            Case Else
                lblExpiryDate.Text = FormatDateTime(mdatExpiry, DateFormat.ShortDate)
                lblExpiryDate.ForeColor = AppCommon.MyForeColor
                lblExpiryDate.Font = New Font(lblExpiryDate.Font, FontStyle.Regular)
        End Select
    End Sub
    ''' <summary>
    ''' Does nothing but gray the gems when there is no block, fewer than 4 contracts, or no price.
    ''' Otherwise it reselects when no lower strike is set yet, when the price is below the lower
    ''' strike, or when the price is above the nearest strike and a higher strike exists. Example:
    ''' if FindNearestOption returns 100 among strikes 99, 100 and 101, the upper slots show 100 and
    ''' the lower slots 99. A later price of 98.9, or of 100.2, triggers a new selection. Only slots
    ''' whose contract id changed are resubscribed and repainted.
    ''' </summary>
    Private Sub FindStrikePrices()
        'after the last price has changed, we know were using the wrong options
        'given the OptionSummary waiting count, this may not occur until
        'the last item is collected. 

        'There is a second level of waiting with
        'mintWaitCount which goes up to give it 2 seconds of runways and
        'remove inactive options.


        On Error Resume Next

        If mintBlock = -1 Then
            'should paint the quad with gray
            _dayState = AppCommon.GemStates.Unknown
            If _dayState <> _recentState Then
                PaintGeniusMode()
            End If
            Exit Sub
        End If

        Dim intCount As Integer
        intCount = Me.Calls.Count + Me.Puts.Count

        If intCount < 4 Then
            'should paint the quad with gray
            _dayState = AppCommon.GemStates.Unknown
            If _dayState <> _recentState Then
                PaintGeniusMode()
            End If
            Exit Sub
        End If

        If msngLastPrice < 0.01 Then
            'should paint the quad with gray
            _dayState = AppCommon.GemStates.Unknown
            If _dayState <> _recentState Then
                PaintGeniusMode()
            End If
            Exit Sub
        End If

        'look to see if we are past a line in the sand
        Dim blnChanged As Boolean
        Dim blnFlash As Boolean
        Dim OInfo As OptionInfo
        Dim intIndex As Integer


        'With the sortedlists, we should find the position with the price given
        'and go backwards and forwards by one.

        If msngLastStrikeBelow < 0.01 Then
            blnChanged = True
        ElseIf msngLastPrice < msngLastStrikeBelow Then
            blnChanged = True
        ElseIf msngLastPrice > msngLastStrikePrice And msngLastStrikeAbove > 0 Then
            blnChanged = True
        End If

        If blnChanged Then
            'Get New Codes and subscribe to 4 prices.
            OInfo = AppCommon.OLM.FindNearestOption(SortedCalls, msngLastPrice)
            If Not OInfo Is Nothing Then
                ' Flashing happens only when replacing an earlier selection, and never for the
                ' first selection of a new stock.
                If msngLastStrikeBelow > 0.01 Then blnFlash = AppCommon.OptionQuadFlash
                If mblnNewStock Then blnFlash = False

                ' The nearest call's position in the sorted list; the neighbouring strikes sit at
                ' index minus one and plus one.
                intIndex = SortedCalls.IndexOfKey(OInfo.Strike)

                Dim OLess As OptionInfo
                Dim OHigher As OptionInfo
                OLess = SortedCalls.Values(intIndex - 1)
                OHigher = SortedCalls.Values(intIndex + 1)

                'amalgamate the strike codes and values.
                msngLastStrikePrice = OInfo.Strike
                If OLess Is Nothing Then
                    ' 0.02 stays above the 0.01 test, so the missing lower strike alone does not
                    ' force reselection on the next call.
                    msngLastStrikeBelow = 0.02
                Else
                    msngLastStrikeBelow = OLess.Strike
                End If

                If OHigher Is Nothing Then
                    ' The negative value fails every "above zero" test, so a price above the top
                    ' strike never triggers reselection.
                    msngLastStrikeAbove = -99999
                Else
                    msngLastStrikeAbove = OHigher.Strike
                End If

                ' The nearest strike labels the OTM call and the ITM put; the next lower strike
                ' labels the ITM call and the OTM put.
                optCallOTM.lblCode.Text = FormatNumber(msngLastStrikePrice, 2, TriState.False, TriState.False, TriState.False) & " Call"
                optCallITM.lblCode.Text = FormatNumber(msngLastStrikeBelow, 2, TriState.False, TriState.False, TriState.False) & " Call"
                OptPutITM.lblCode.Text = FormatNumber(msngLastStrikePrice, 2, TriState.False, TriState.False, TriState.False) & " Put"
                OptPutOTM.lblCode.Text = FormatNumber(msngLastStrikeBelow, 2, TriState.False, TriState.False, TriState.False) & " Put"

                'maybe should blank values
                ClearOldValues()

                ' Only a slot whose contract differs is resubscribed and repainted from scratch.
                ' Unchanged slots keep their colours and show their values again on the next pass.
                If _ConIDs(0) <> OInfo.ConId Then
                    'subscribe to option if you need to
                    SubscribeOptionForQuad(OInfo, 0)
                    ' QuadHasContracts lets OneSecondEvent start dormant-item cleanup and lets
                    ' SendStatsAudio report on the slots.
                    AppCommon.QuadHasContracts = True
                    PaintOne(optCallOTM, 0, True)
                End If

                If _ConIDs(1) <> OLess.ConId Then
                    If Not OLess Is Nothing Then
                        'possible that the last price is in the outer reaches of the option list.
                        SubscribeOptionForQuad(OLess, 1)
                        AppCommon.QuadHasContracts = True
                    End If
                    PaintOne(optCallITM, 1, True)
                End If
                ' Puts are searched separately in SortedPuts with the same price: slot 2 takes the
                ' nearest put strike and slot 3 the next lower one.
                OInfo = AppCommon.OLM.FindNearestOption(SortedPuts, msngLastPrice)

                If Not OInfo Is Nothing Then

                    intIndex = SortedPuts.IndexOfKey(OInfo.Strike)
                    OLess = SortedPuts.Values(intIndex - 1)

                    If _ConIDs(2) <> OInfo.ConId Then
                        'subscribe to option if you need to
                        SubscribeOptionForQuad(OInfo, 2)
                        AppCommon.QuadHasContracts = True
                        PaintOne(OptPutITM, 2, True)
                    End If

                    If _ConIDs(3) <> OLess.ConId Then
                        If Not OLess Is Nothing Then
                            'possible that the last price is in the outer reaches of the option list.
                            SubscribeOptionForQuad(OLess, 3)
                            AppCommon.QuadHasContracts = True
                        End If
                        PaintOne(OptPutOTM, 3, True)
                    End If

                End If
                'flash the codes.
                If blnFlash Then
                    ' Seven paint passes: sky blue alternating with getting-old, then white,
                    ' getting-old and finally the normal colours.
                    mblnChangedCodes = True
                    mintChangeCount = 7
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the current dark or light palette: each control first, then green call labels and
    ''' red put labels, then the form, labels and pacing panel.
    ''' </summary>
    Private Sub FixDarkMode()
        'set the dark or light appearance to them all

        On Error Resume Next
        optCallITM.DarkModeChange()
        optCallOTM.DarkModeChange()
        OptPutITM.DarkModeChange()
        OptPutOTM.DarkModeChange()

        If AppCommon.DarkMode Then
            optCallITM.lblCode.ForeColor = AppCommon.SlightGreen
            optCallOTM.lblCode.ForeColor = AppCommon.SlightGreen
            OptPutITM.lblCode.ForeColor = AppCommon.SlightRed
            OptPutOTM.lblCode.ForeColor = AppCommon.SlightRed
        Else
            optCallITM.lblCode.ForeColor = AppCommon.BlackGreen
            optCallOTM.lblCode.ForeColor = AppCommon.BlackGreen
            OptPutITM.lblCode.ForeColor = AppCommon.BlackRed
            OptPutOTM.lblCode.ForeColor = AppCommon.BlackRed
        End If

        'controls
        Me.ForeColor = AppCommon.MyForeColor
        Me.BackColor = AppCommon.MyBackColor
        lblExpiryDate.ForeColor = Me.ForeColor
        lblExpiry.ForeColor = Me.ForeColor
        lblPacing.ForeColor = Me.ForeColor

        pnlPacing.BackColor = AppCommon.MyWarningBackColor

        lblStockPrice.ForeColor = AppCommon.PriceColor

    End Sub
    ''' <summary>
    ''' Switches the four controls into quad mode, applies colours and sets fixed positions;
    ''' ResizeControls sets sizes and the right-hand and lower positions.
    ''' </summary>
    Private Sub InitControls()
        'hi-jack some of the subroutines in the option control

        On Error Resume Next
        optCallITM.QuadMode()
        optCallOTM.QuadMode()
        OptPutITM.QuadMode()
        OptPutOTM.QuadMode()

        FixDarkMode()

        optCallITM.Left = 0
        optCallOTM.Left = 0
        OptPutITM.Top = optCallOTM.Top
        picVert.Top = optCallOTM.Top
        picVert.Width = LineThickness
        picHor.Left = 0
        picHor.Height = LineThickness
        pnlPacing.Top = optCallOTM.Top
        pnlPacing.Left = 0

        lblStockPrice.Font = New Font(lblStockPrice.Font, FontStyle.Bold)

    End Sub
    ''' <summary>
    ''' Returns the tick price or, if that is below 0.01, the real-time bar price. It rewrites the
    ''' label only when the value differs from msngLastPrice, and leaves storing msngLastPrice to
    ''' the caller.
    ''' </summary>
    Friend Function LastPriceChanged() As Single
        'The stockcode we are interested in has had the last price change

        On Error Resume Next
        'what we trying to verify is the last price of the stock
        LastPriceChanged = rTM.LastTickPrice(mstrCode)
        If LastPriceChanged < 0.01 Then
            LastPriceChanged = rBM.LastRTBPrice(mstrCode)
        End If

        If LastPriceChanged > 0.01 Then
            If msngLastPrice <> LastPriceChanged Then
                lblStockPrice.Text = mstrCode & " $" & FormatNumber(LastPriceChanged, 2, TriState.False, TriState.False, TriState.False)
            End If
        End If
    End Function
    ''' <summary>
    ''' Once a strike is set, counts calls, one per second from OneSecondEvent, in which
    ''' msngLastPrice lies outside the band, and reselects on the fourth in a row. Example: the
    ''' price stays above the nearest strike, the count goes 1, 2, 3, 4, and at 4 FindStrikePrices
    ''' runs. If subscription is blocked, the count keeps rising and selection is tried again on the
    ''' next call. Without a strike the gems go gray.
    ''' </summary>
    Friend Sub LastPriceChanged(vsngPrice As Single)
        'a nod to the timer... keeps things together.

        On Error Resume Next
        If msngLastStrikePrice > 0.01 Then
            If msngLastPrice > msngLastStrikePrice And msngLastStrikeAbove > 0 _
            Or msngLastPrice < msngLastStrikeBelow Then
                mintWaitCount += 1
                'stuck in was going for 3 seconds
                If mintWaitCount > 3 Then
                    If Not mblnBlockSubscribe Then
                        mblnBlockUnsubscribe = True
                        mintWaitCount = 0
                        FindStrikePrices()
                        mblnBlockUnsubscribe = False
                    End If
                End If
            Else
                mintWaitCount = 0
            End If
        Else
            _dayState = AppCommon.GemStates.Unknown
            If _dayState <> _recentState Then
                PaintGeniusMode()
            End If
        End If

    End Sub
    ''' <summary>
    ''' Shows the icon for the opposite action and sets TopMost. When vblnStore is set, it writes
    ''' "1" for on and an empty string for off, matching the length test in Display.
    ''' </summary>
    Private Sub MakeTopMost(ByVal vState As Boolean, ByVal vblnStore As Boolean)
        'the underling form should be top-most
        On Error Resume Next

        picTopMostOff.Visible = Not vState
        picTopMostOn.Visible = vState

        Me.TopMost = vState
        If vblnStore Then
            ' keep top-most on registry
            Dim OnTop As String = "OnTop"
            Dim strValue As String = ""
            If vState Then
                strValue = "1"
            End If
            My.Computer.Registry.SetValue(RegPath, OnTop, strValue)
        End If

    End Sub
    ''' <summary>
    ''' Restores the stored bounds string with FormDimensionsFromString, or places the form at the
    ''' top left when none is stored.
    ''' </summary>
    Private Sub MoveIntoPlace()
        'Move to a standard bottom location

        On Error Resume Next

        Dim strKey As String
        Dim v As String

        strKey = "Location"

        v = My.Computer.Registry.GetValue(RegPath, strKey, "")

        If Len(v) > 0 Then
            FormDimensionsFromString(Me, v)
        Else
            'default to top left
            Me.Left = 0
            Me.Top = 0
        End If
    End Sub
    ''' <summary>
    ''' Runs in a fixed order each second: market-open change, price refresh and band test, slot
    ''' visibility, dormant-item cleanup, end of the startup period, active-data count, and finally
    ''' the gem state.
    ''' </summary>
    Private Sub OneSecondEvent()
        'there are a batch of one second events that might occur if we dwell on this quad.
        'compare the footprints of the options quad with what we have.

        'Also will be using mintWaitCount as a reference.

        On Error Resume Next

        ' A change to market open reloads the whole stock so that fresh contracts are picked.
        If mblnMarketOpen <> AppCommon.MarketOpen Then
            mblnMarketOpen = AppCommon.MarketOpen
            If AppCommon.MarketOpen Then
                ChangedStock()
            End If
        End If

        'show change in stock price
        Dim sngPrice As Single
        sngPrice = rTM.LastTickPrice(mstrCode)
        If sngPrice < 0.01 Then
            sngPrice = rBM.LastRTBPrice(mstrCode)
        End If

        If sngPrice > 0.01 Then
            If msngLastPrice <> sngPrice Then
                lblStockPrice.Text = mstrCode & " $" & FormatNumber(sngPrice, 2, TriState.False, TriState.False, TriState.False)
                msngLastPrice = sngPrice
            End If
            'at this point this is an event handler.
            'The price has changed.
            LastPriceChanged(sngPrice)

            ' When a price returns, the slots are shown again unless the pacing panel covers them.
            If mblnHaveGoodPrice = False Then
                mblnHaveGoodPrice = True
                lblStockPrice.ForeColor = AppCommon.PriceColor
                If pnlPacing.Visible = False Then
                    optCallOTM.Visible = True
                    optCallITM.Visible = True
                    OptPutOTM.Visible = True
                    OptPutITM.Visible = True
                End If
            End If

        Else
            ' Losing the price hides all four slots and shows the waiting text once, on the change
            ' only.
            If mblnHaveGoodPrice Then
                mblnHaveGoodPrice = False
                lblStockPrice.Text = "Waiting for stock prices."
                lblStockPrice.ForeColor = AppCommon.MyWarningBackColor
                optCallOTM.Visible = False
                optCallITM.Visible = False
                OptPutOTM.Visible = False
                OptPutITM.Visible = False
                _dayState = AppCommon.GemStates.Unknown
            End If
        End If

        'garbage disposal
        If AppCommon.QuadHasContracts Then
            mintSecond += 1
            If mintSecond > 2 Then
                If Not mblnBlockUnsubscribe Then
                    mblnBlockSubscribe = True
                    AppCommon.OSM.RemoveDormantQuadItems()
                    mblnBlockSubscribe = False
                    mintSecond = 0
                End If
            End If
        End If

        'Cancel startup
        If mblnStartupPeriod Then
            If AppCommon.OptionWaitCount < 1 Then
                mblnStartupPeriod = False
                SetPacingMessageVisible(False)
            End If
        End If

        ' lblOCount is realigned to the right edge after its text changes.
        If AppCommon.OptionDataActive <> mintOptionDataActive Then
            mintOptionDataActive = AppCommon.OptionDataActive
            lblOCount.Text = AppCommon.OptionDataActive.ToString
            lblOCount.Left = Me.ClientSize.Width - lblOCount.Width
        End If

        'update Gem State
        CheckGeniusMode()
        ' Either branch reports the current state to AppCommon.TG each second.
        If _dayState <> _recentState Then
            PaintGeniusMode()
        Else
            AppCommon.TG.UpdateStatus(mstrCode, _dayState)
        End If

    End Sub
    ''' <summary>
    ''' Records _recentState before painting, so callers' comparisons stop triggering. It shows one
    ''' or two emerald or ruby pictures, or the gray box for Unknown and None, and then reports the
    ''' state.
    ''' </summary>
    Private Sub PaintGeniusMode()
        'when the state changes, paint it.

        On Error Resume Next

        _recentState = _dayState
        Select Case _dayState
            Case AppCommon.GemStates.DoubleEmerald
                picEmerald.Visible = True
                picEmerald2.Visible = True
                picRuby.Visible = False
                picRuby2.Visible = False
                picGrayBox.Visible = False
            Case AppCommon.GemStates.Emerald
                picEmerald.Visible = True
                picEmerald2.Visible = False
                picRuby.Visible = False
                picRuby2.Visible = False
                picGrayBox.Visible = False
            Case AppCommon.GemStates.Ruby
                picRuby.Visible = True
                picRuby2.Visible = False
                picEmerald.Visible = False
                picEmerald2.Visible = False
                picGrayBox.Visible = False
            Case AppCommon.GemStates.DoubleRuby
                picRuby.Visible = True
                picRuby2.Visible = True
                picEmerald.Visible = False
                picEmerald2.Visible = False
                picGrayBox.Visible = False
            Case Else
                'Unknown or None
                picGrayBox.Visible = True
                picEmerald.Visible = False
                picEmerald2.Visible = False
                picRuby.Visible = False
                picRuby2.Visible = False
        End Select
        AppCommon.TG.UpdateStatus(mstrCode, _dayState)
    End Sub
    ''' <summary>
    ''' Refreshes one slot from OPrices and OptInfos. With vblnFirst it first resets the counters
    ''' and the control for a new contract. Trade time, general data, tick data and greeks are each
    ''' written only when their counter has advanced. The buy and sell buttons are then set on every
    ''' pass.
    ''' </summary>
    Private Sub PaintOne(ByRef OptControl As OptionControl, ByVal intIndex As Integer, vblnFirst As Boolean)
        'Paint a control
        'we assume there is an option id at intIndex

        On Error Resume Next

        Dim OP As OptionPrice
        Dim OI As OptionInfo

        Dim blnGetData As Boolean
        Dim blnChangedMarker As Boolean

        OP = OPrices(intIndex)
        OI = OptInfos(intIndex)
        ' Masking with Integer.MaxValue keeps the stamp non-negative after TickCount wraps.
        OP.LastPainted = Environment.TickCount And Integer.MaxValue

        If vblnFirst Then
            mintLastGeneral(intIndex) = 0
            mintLastTick(intIndex) = 0
            mintLastGreek(intIndex) = 0

            msngLastBid(intIndex) = 0
            OptControl.OptCode = OI.OptCode
            OptControl.IsCall = OI.IsCall
            OptControl.LastTime = Nothing
            mdatLastTrade(intIndex) = Nothing
            OptControl.LastPrice = 0
            OptControl.SetBuyButton(False)
            OptControl.SetSellButtons(False)
        End If

        ' A new trade restarts the countdown at 1200 passes.
        If mdatLastTrade(intIndex) < OP.LastTradeTime Then
            OptControl.LastTime = OP.LastTradeTime
            mintLastTrade(intIndex) = 20 * 60
            mdatLastTrade(intIndex) = OP.LastTradeTime
        End If

        ' The countdown colours the trade time: transparent on the first pass, getting-old with
        ' 480 left, old with 1 left. At a paint interval of at least 250 ms, getting-old appears
        ' after 720 passes, about three minutes or more.
        If mintLastTrade(intIndex) > 0 Then

            Select Case mintLastTrade(intIndex)
                Case 8 * 60
                    OptControl.lLastTime.BackColor = AppCommon.TimeGettingOldBack
                Case 1
                    OptControl.lLastTime.BackColor = AppCommon.TimeOLDBack
                Case 20 * 60 'original setting
                    OptControl.lLastTime.BackColor = Drawing.Color.Transparent
            End Select

            mintLastTrade(intIndex) -= 1

        End If

        ' Copies open interest, high, low and positive volume back to the OptionInfo so other
        ' views share them. The option list is asked to repaint when the volume crosses 500 for
        ' the current stock; the test reads OI before the values are written through o.
        If mintLastGeneral(intIndex) < OP.LastGeneralData Then
            'only place these numbers.

            Dim o As OptionInfo
            o = OI
            If AppCommon.OptionListVisible Then
                If OI.VolumeToday < 500 And OP.VolumeToday >= 500 Then
                    If OP.StockCode = AppCommon.CurrentStockCode Then 'market open
                        'Note: when the market is open the stock restocks with ibfeed
                        frmOptionList.RequestRepaintSoon()
                    End If
                End If
            End If

            o.OInt = OP.OInt
            o.HighToday = OP.HighToday
            o.LowToday = OP.LowToday
            If OP.VolumeToday > 0 Then o.VolumeToday = OP.VolumeToday
            o = Nothing


            OptControl.HighPrice.Text = "$" & FormatNumber(OP.HighToday, 2, TriState.True, TriState.False, TriState.False)
            OptControl.LowPrice.Text = "$" & FormatNumber(OP.LowToday, 2, TriState.True, TriState.False, TriState.False)
            OptControl.OInt = OP.OInt

            OptControl.VolumeToday = OP.VolumeToday
            blnGetData = True
            mintLastGeneral(intIndex) = OP.LastGeneralData
        End If
        ' New tick data updates bid and ask, last price and spread, and colours the bid: red when
        ' it falls, green when it rises from a previous bid above 0.01, and normal again on the
        ' first unchanged pass after a move.
        If mintLastTick(intIndex) < OP.LastDataTick Then

            blnChangedMarker = AppCommon.OptionBidAskMarkers

            OptControl.AskPrice = OP.Ask
            OptControl.AskSize = OP.AskSize

            OptControl.BidPrice = OP.Bid

            OptControl.BidSize = OP.BidSize


            If msngLastBid(intIndex) > OP.Bid Then
                'going down
                mblnBidChanging(intIndex) = True
                OptControl.lBidPrice.ForeColor = AppCommon.GridTextRed
            ElseIf msngLastBid(intIndex) < OP.Bid Then
                'going up
                mblnBidChanging(intIndex) = True
                If msngLastBid(intIndex) > 0.01 Then
                    OptControl.lBidPrice.ForeColor = AppCommon.GridTextGreen
                End If

            Else
                'no change
                If mblnBidChanging(intIndex) Then
                    OptControl.lBidPrice.ForeColor = AppCommon.MyForeColor
                    mblnBidChanging(intIndex) = False
                End If
            End If
            msngLastBid(intIndex) = OP.Bid

            OptControl.LastPrice = OP.LastPrice
            OptControl.Spread = OP.Spread

            blnGetData = True
            mintLastTick(intIndex) = OP.LastDataTick
        End If

        ' The skull test runs only after new general or tick data, and only when the control asks
        ' for it.
        If blnGetData Then
            If OptControl.SkullTestNeeded Then OptControl.SkullTest()
        End If

        ' Greeks are applied only while the market is open. When it is closed, the counter is left
        ' unchanged, so the data is applied once it opens. Delta is shown as an absolute
        ' percentage: -0.45 shows "45".
        If mintLastGreek(intIndex) < OP.LastGreekData Then
            If AppCommon.MarketOpen Then

                OI.Delta = OP.Delta
                OI.ImpVol = OP.ImpVol

                OptControl.lDelta.Text = FormatNumber(Abs(OP.Delta) * 100, 0, TriState.False, TriState.False, TriState.False)

                If OP.ImpVol > 0 Then
                    OptControl.ImpliedVolatility = OP.ImpVol
                End If

                mintLastGreek(intIndex) = OP.LastGreekData
            End If
        End If

        If blnChangedMarker Then
            OptControl.FixBidAskMarkers()
        End If

        'rules for buying?
        OptControl.SetBuyButton(True)

        'sell?
        If AppCommon.IBOM.SellOkay(OP.ConID) Then
            OptControl.SetSellButtons(True)
        Else
            OptControl.SetSellButtons(False)
        End If


    End Sub
    ''' <summary>
    ''' If no code is set, it calls ChangedStock, which sets a default code, and returns. Otherwise
    ''' it advances the flash, reruns strike selection on the 20th pass after a stock change, and
    ''' repaints each slot that has a contract. It always re-enables the paint timer.
    ''' </summary>
    Private Sub PaintQuad()
        ' we have a short cycle (maybe 10 milliseconds). Best of all the events are done.

        'if the codes change, we display the quad in the open
        'better not to do work in here


        On Error Resume Next

        Dim strCode As String

        strCode = Me.mstrCode

        If strCode = "" Then
            tmrPaint.Enabled = True
            ChangedStock()
            Exit Sub
        End If

        If mblnChangedCodes Then
            If mintChangeCount > 0 Then
                mintChangeCount -= 1
                Select Case mintChangeCount
                    Case 0
                        'need to set it to the proper background
                        SetOptBackgroundNormal()
                        mblnChangedCodes = False
                    Case 1
                        SetOptBackgroundColors(AppCommon.TimeGettingOldBack)
                    Case 2
                        SetOptBackgroundColors(Color.White)
                    Case 3
                        SetOptBackgroundColors(AppCommon.TimeGettingOldBack)
                    Case 4
                        SetOptBackgroundColors(Color.SkyBlue)
                    Case 5
                        SetOptBackgroundColors(AppCommon.TimeGettingOldBack)
                    Case 6
                        SetOptBackgroundColors(Color.SkyBlue)
                    Case 7
                        SetOptBackgroundColors(AppCommon.TimeGettingOldBack)
                End Select
            End If
        End If

        mintCodeChange += 1
        ' ChangedStock resets the counter, so this check fires once per stock change. If
        ' subscription is blocked at that pass, it is not retried later. With block 0 the counter
        ' drops to 10, so the check repeats every 10 passes.
        If mintCodeChange = 20 Then
            'Might have finished them.
            If mintBlock <> 0 Then
                If Not mblnBlockSubscribe Then
                    mblnBlockUnsubscribe = True
                    FindStrikePrices()
                    mblnBlockUnsubscribe = False
                    mblnNewStock = False
                End If
            Else
                'Application does not use Block 0. 
                mintCodeChange = 10
            End If

        End If

        'Calls
        Dim OptControl As OptionControl

        ' Each slot is painted only when it has a contract id; the control goes through a ByRef
        ' local and is assigned back.
        If _ConIDs(0) > 0 Then
            OptControl = optCallOTM
            PaintOne(OptControl, 0, False)
            optCallOTM = OptControl
        End If

        If _ConIDs(1) > 0 Then
            OptControl = optCallITM
            PaintOne(OptControl, 1, False)
            optCallITM = OptControl
        End If

        If _ConIDs(2) > 0 Then
            OptControl = OptPutITM
            PaintOne(OptControl, 2, False)
            OptPutITM = OptControl
        End If

        If _ConIDs(3) > 0 Then
            OptControl = OptPutOTM
            PaintOne(OptControl, 3, False)
            OptPutOTM = OptControl
        End If

        tmrPaint.Enabled = True

    End Sub
    ''' <summary>
    ''' Hides the reload icon and, for a non-empty code, adds the code to the option-list manager
    ''' and asks IBManager to update its options.
    ''' </summary>
    Private Sub ReloadOptions()
        'we may want to reload the options from IB.

        On Error Resume Next
        picRefresh.Visible = False
        If Len(mstrCode) > 0 Then
            AppCommon.OLM.Add(mstrCode)
            IBManager.UpdateOption(mstrCode)
        End If

    End Sub
    Private Sub ResetFormPosition()
        'Sling the form to the top left of the screen

        On Error Resume Next
        Me.Left = 0
        Me.Top = 0

    End Sub
    ''' <summary>
    ''' Splits the client area into four quadrants around the dividers. Example: client width 402
    ''' gives intHalf (402-2)*0.5 = 200, so the left controls are 199 wide and the right ones start
    ''' at 202. Client height 300 with controls at top 40 gives (300-2-40)*0.5 = 129. Half values
    ''' round to even on conversion to Integer, so 200.5 becomes 200.
    ''' </summary>
    Private Sub ResizeControls()
        'Control sizes and locations
        'no Dock we have to do it ourselves
        On Error Resume Next
        Dim intHalf As Integer
        Dim intHalfY As Integer

        ' A hidden form is not laid out; Display calls this after Show.
        If Not Me.Visible Then Exit Sub

        intHalf = (Me.ClientSize.Width - LineThickness) * 0.5
        intHalfY = (Me.ClientSize.Height - LineThickness - optCallOTM.Top) * 0.5

        lblOCount.Left = Me.ClientSize.Width - lblOCount.Width
        picOptionList.Left = Me.ClientSize.Width - picOptionList.Width
        picLighthouse.Left = picOptionList.Left - picLighthouse.Width - 2
        picTopMostOff.Left = picLighthouse.Left - picTopMostOff.Width - 2
        picTopMostOn.Left = picTopMostOff.Left

        ' The pacing panel is sized only while visible, which is why SetPacingMessageVisible
        ' changes visibility before calling this.
        If pnlPacing.Visible Then
            pnlPacing.Width = Me.ClientSize.Width
            pnlPacing.Height = intHalfY
            lblPacing.Width = pnlPacing.Width - 4
            lblPacing.Height = pnlPacing.Height
        End If

        optCallOTM.Width = intHalf - 1
        optCallOTM.Height = intHalfY - 1

        OptPutITM.Width = intHalf
        OptPutITM.Height = intHalfY - 1
        OptPutITM.Left = intHalf + LineThickness

        picVert.Left = intHalf
        picVert.Height = Me.Height
        picHor.Width = Me.Width
        picHor.Top = intHalfY + optCallOTM.Top
        picHor.Height = LineThickness

        optCallITM.Top = picHor.Top + LineThickness
        optCallITM.Width = intHalf - 1
        optCallITM.Height = intHalfY

        OptPutOTM.Top = optCallITM.Top
        OptPutOTM.Width = intHalf
        OptPutOTM.Height = intHalfY
        OptPutOTM.Left = OptPutITM.Left

    End Sub
    Friend Sub RolloverChanged()
        'The options list might have rolledover and done a reload. We must do the same.

        On Error Resume Next
        ChangedStock()
    End Sub
    ''' <summary>
    ''' Speaks a count of good, poor and bad calls and puts from StatusOption. Example: slot 0 good
    ''' and slot 1 poor give "1 good call 1 poor call ". It speaks fixed messages instead when there
    ''' is no price, no contracts or no rated slot.
    ''' </summary>
    Friend Sub SendStatsAudio()
        'Send Stats verbally when called from keystroke

        On Error Resume Next
        Dim strMessage As String
        Dim intGoodCall As Integer
        Dim intBadCall As Integer
        Dim intPoorCall As Integer
        Dim intGoodPut As Integer
        Dim intBadPut As Integer
        Dim intPoorPut As Integer

        If mblnHaveGoodPrice Then
            If AppCommon.QuadHasContracts Then
                Select Case StatusOption(optCallOTM, 0)
                    Case -1
                        intBadCall = 1
                    Case 1
                        intGoodCall = 1
                    Case -2
                        intPoorCall = 1
                End Select

                Select Case StatusOption(optCallITM, 1)
                    Case -1
                        intBadCall += 1
                    Case 1
                        intGoodCall += 1
                    Case -2
                        intPoorCall += 1
                End Select

                Select Case StatusOption(OptPutITM, 2)
                    Case -1
                        intBadPut = 1
                    Case 1
                        intGoodPut = 1
                    Case -2
                        intPoorPut = 1
                End Select
                Select Case StatusOption(OptPutOTM, 3)
                    Case -1
                        intBadPut += 1
                    Case 1
                        intGoodPut += 1
                    Case -2
                        intPoorPut += 1
                End Select

                If intGoodCall > 0 Then
                    strMessage = CStr(intGoodCall) & " good call "
                End If
                If intPoorCall > 0 Then
                    strMessage = strMessage & CStr(intPoorCall) & " poor call "
                End If
                If intBadCall > 0 Then
                    strMessage = strMessage & CStr(intBadCall) & " bad call "
                End If

                If intGoodPut > 0 Then
                    strMessage = strMessage & CStr(intGoodPut) & " good put "
                End If
                If intPoorPut > 0 Then
                    strMessage = strMessage & CStr(intPoorPut) & " poor put "
                End If
                If intBadPut > 0 Then
                    strMessage = strMessage & CStr(intBadPut) & " bad put"
                End If
                If Len(strMessage) = 0 Then
                    strMessage = "Missing Quad information."
                End If

            Else
                strMessage = "Quad needs contracts."
            End If
        Else
            strMessage = "Waiting for stock prices."
        End If

        AppCommon.SendSpeech(strMessage)

    End Sub
    ''' <summary>
    ''' Chooses the message by OptionWaitCount and vblnNoOptionsYet, grays the gems and hides the
    ''' gem pictures. Hiding the panel repaints the gems if needed. The four slots end up visible
    ''' only when the panel is hidden and a good price exists.
    ''' </summary>
    Private Sub SetPacingMessageVisible(bVisible As Boolean, Optional vblnNoOptionsYet As Boolean = False)
        'If the options are not ready, let's not draw on the board.

        On Error Resume Next
        If bVisible Then
            Dim strMessage As String

            If AppCommon.OptionWaitCount > 0 Then
                strMessage = "During the first minutes the contract codes are being gathered. " &
                    "Afterwards, the data feed subscriptions will follow your current stock choice and " &
                    "has limitations set by IB."
                pnlPacing.BackColor = AppCommon.TimeOLDBack

            Else
                If vblnNoOptionsYet = True Then
                    strMessage = "Waiting for Option Contract data from IB. The current stock you are viewing will be given " &
                        "priority over the other items to be loaded. Start the Day Trader 15 " &
                        "minutes before the market opens."
                    pnlPacing.BackColor = AppCommon.TimeGettingOldBack
                Else
                    strMessage = "Interactive Broker limits the number of items " &
                        "that can be viewed simultaneously. " &
                        "While you are scrolling through stocks, options contracts are added and removed " &
                        "to the stream. This needs to be managed. When you've settled on to a stock, " &
                        "this form will fill in the details."
                    pnlPacing.BackColor = AppCommon.MyBackColor
                End If

            End If

            lblPacing.Text = strMessage
            _dayState = AppCommon.GemStates.Unknown
            If _dayState <> _recentState Then
                PaintGeniusMode()
            End If
            picEmerald.Visible = False
            picEmerald2.Visible = False
            picRuby.Visible = False
            picRuby2.Visible = False
        Else
            If _dayState <> _recentState Then
                PaintGeniusMode()
            End If
        End If

        pnlPacing.Visible = bVisible
        ResizeControls()

        'clear the picture

        If bVisible = False Then
            ' Refreshing the vertical divider clears the area the panel covered.
            picVert.Refresh()
        End If

        optCallOTM.Visible = Not bVisible And mblnHaveGoodPrice
        OptPutITM.Visible = Not bVisible And mblnHaveGoodPrice
        optCallITM.Visible = Not bVisible And mblnHaveGoodPrice
        OptPutOTM.Visible = Not bVisible And mblnHaveGoodPrice

    End Sub
    ''' <summary>
    ''' Returns the OptionInfo of slot 0 to 3; an index outside that range leaves the result as
    ''' Nothing under On Error Resume Next.
    ''' </summary>
    Friend Function ShareOptionInfo(intIndex As Integer) As OptionInfo
        'Provide a heads up on an option we have subscribed to.
        'we use frmOptionList to provide an option display to hand clicks and keys.

        On Error Resume Next

        ShareOptionInfo = OptInfos(intIndex)

    End Function
    ''' <summary>
    ''' Returns the live OptionPrice of slot 0 to 3, or Nothing for an index outside that range.
    ''' </summary>
    Friend Function ShareOptionPrice(intIndex As Integer) As OptionPrice
        'Provide a heads up on an option we have subscribed to.
        'We use frmOptionList to display these option selections

        On Error Resume Next

        ShareOptionPrice = OPrices(intIndex)

    End Function
    ''' <summary>
    ''' Unknown and None are both spoken as "No Gems".
    ''' </summary>
    Friend Sub SpeakGems()
        'Read out the current colours

        On Error Resume Next

        Dim strMessage As String

        Select Case _dayState
            Case AppCommon.GemStates.Ruby
                strMessage = "Ruby"
            Case AppCommon.GemStates.DoubleRuby
                strMessage = "Double Ruby"
            Case AppCommon.GemStates.Emerald
                strMessage = "Emerald"
            Case AppCommon.GemStates.DoubleEmerald
                strMessage = "Double Emerald"
            Case Else
                strMessage = "No Gems"
        End Select

        AppCommon.SendSpeech(strMessage)

    End Sub
    ''' <summary>
    ''' Rates a slot: -1 when the skull shows after a fresh skull test, -2 when implied volatility
    ''' is 0.3 or more, 1 otherwise, and 0 when the slot has no contract.
    ''' </summary>
    Private Function StatusOption(ByRef OptControl As OptionControl, ByVal intIndex As Integer) As Integer
        'is called to see.

        On Error Resume Next

        If _ConIDs(intIndex) > 0 Then

            OptControl.SkullTest()

            If OptControl.SkullVisible Then
                StatusOption = -1
            ElseIf OptControl.ImpliedVolatility >= 0.3 Then
                StatusOption = -2
            Else
                StatusOption = 1
            End If

        Else
            'data not available
            StatusOption = 0
        End If

    End Function
    ''' <summary>
    ''' Stores the contract id and list entry for slot i and gets the slot's price object from OSM
    ''' under QuadOFID. It seeds the object with list values, so the quad shows data before the feed
    ''' sends any. Setting the general and greek counters to 1 while the slot counters are zeroed
    ''' makes the next PaintOne draw them. Example: HighToday 1.25 gives LastGeneralData 1, which is
    ''' greater than 0, so the values are painted. Delta -0.37 gives DeltaSimple 37.
    ''' </summary>
    Private Sub SubscribeOptionForQuad(ByRef o As OptionInfo, ByVal i As Integer)
        'allow the Quad to reuse IBFeed's OptionX capability without adding a new layer

        On Error Resume Next

        Dim OP As OptionPrice

        _ConIDs(i) = o.ConId
        'keep the auto info on hand
        OptInfos(i) = o

        'starts the ball rolling
        OP = AppCommon.OSM.SetConIDItem(QuadOFID, o.ConId)
        OPrices(i) = OP

        'populate OPrice's static values so we do not have to retrieve them continuously
        With OP
            .LastPainted = Environment.TickCount And Integer.MaxValue

            .StockCode = mstrCode
            .OptCode = o.OptCode
            .ImpVol = o.ImpVol
            .Delta = o.Delta
            .DeltaSimple = CInt(Abs(.Delta * 100))
            If o.VolumeToday > 0 Then .VolumeToday = o.VolumeToday
            .LowToday = o.LowToday
            .HighToday = o.HighToday
            .OInt = o.OInt

            'if you want everything on the next tick.
            If o.HighToday > 0.005 Then .LastGeneralData = 1
            If o.ImpVol > 0.001 Then .LastGreekData = 1

        End With
        'setting to zero prep work to draw

        mintLastTick(i) = 0
        mintLastGeneral(i) = 0
        mintLastGreek(i) = 0
        mintLastTrade(i) = 0

        msngLastBid(i) = 0
        mblnBidChanging(i) = False

    End Sub
    ''' <summary>
    ''' Gives all four controls one background colour for the flash steps in PaintQuad.
    ''' </summary>
    Private Sub SetOptBackgroundColors(vColor As Color)
        'in order to flash the top row as the option stock symbols change
        'set the appropriate background color

        On Error Resume Next
        optCallOTM.BackColor = vColor
        optCallITM.BackColor = vColor
        OptPutOTM.BackColor = vColor
        OptPutITM.BackColor = vColor

    End Sub
    ''' <summary>
    ''' Restores the palette colours, with ITM slots coloured differently from OTM slots.
    ''' </summary>
    Private Sub SetOptBackgroundNormal()
        'reset them after the flash

        On Error Resume Next
        If AppCommon.DarkMode Then
            optCallOTM.BackColor = AppCommon.OTMDarkCallColor
            optCallITM.BackColor = AppCommon.BlackGreen
            OptPutOTM.BackColor = AppCommon.OTMDarkPutColor
            OptPutITM.BackColor = AppCommon.BlackRed
        Else
            optCallOTM.BackColor = AppCommon.OTMCallColor
            optCallITM.BackColor = AppCommon.SlightGreen
            OptPutOTM.BackColor = AppCommon.OTMPutColor
            OptPutITM.BackColor = AppCommon.SlightRed
        End If
    End Sub
    ''' <summary>
    ''' The lighthouse icon shows while any option window, buy confirmation or close confirmation is
    ''' open.
    ''' </summary>
    Friend Sub StampCountChanged()
        'Show whether popups exist or not.

        On Error Resume Next
        If AppCommon.OptionXCount + AppCommon.BuyConfirmCount + AppCommon.CloseConfirmCount > 0 Then
            picLighthouse.Visible = True
        Else
            picLighthouse.Visible = False
        End If

    End Sub
    ''' <summary>
    ''' Answers the menu-character message with AppCommon.TellWinProcIgnore instead of default
    ''' handling; every other message goes to the base form.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As Message)
        'this is an ugly way to ignore messages without checking the routine its at. 

        On Error Resume Next

        Select Case m.Msg
            Case WM_MenuChar
                m.Result = AppCommon.TellWinProcIgnore
            Case Else
                MyBase.WndProc(m)
        End Select

    End Sub
    ''' <summary>
    ''' Marks the quad hidden, stops both timers, drops the price managers and saves the form
    ''' bounds. The substring removes "HKEY_CURRENT_USER\" so the key is created relative to
    ''' CurrentUser.
    ''' </summary>
    Private Sub frm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        On Error Resume Next

        AppCommon.OptionQuadVisible = False
        tmrSecond.Enabled = False
        'do not change mblnChangedCodes = False

        tmrPaint.Enabled = False

        rTM = Nothing
        rBM = Nothing

        'we are already storing top-most, so there is not need to reset it.

        'When closing, store the form position in the registry.
        Dim strKey As String
        Dim s As String
        ' create key if not there.

        My.Computer.Registry.CurrentUser.CreateSubKey(RegPath.Substring(Len("HKEY_CURRENT_USER\"))).Close()
        strKey = "Location"
        s = FormDimensionsToString(Me, False, False)
        My.Computer.Registry.SetValue(RegPath, strKey, s)

    End Sub
    ''' <summary>
    ''' Keys go to the shared keystroke handler first; if it does not take the key and the last key
    ''' was Alt+Z, the form moves to the top left.
    ''' </summary>
    Private Sub frm_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        On Error Resume Next

        e.Handled = AppCommon.ProcessKeystroke(e.KeyCode, e.Shift, e.Control, e.Alt, Me)
        If e.Handled = False Then
            If AppCommon.LastKeyALTZ Then
                ResetFormPosition()
            End If
        End If

    End Sub
    ''' <summary>
    ''' The layout is rebuilt once, when a resize or move ends.
    ''' </summary>
    Private Sub frm_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
        On Error Resume Next
        'IBFeed moves to set grain.

        ResizeControls()

    End Sub
    ''' <summary>
    ''' Each slot's code click opens an option window for that contract; empty codes are ignored, as
    ''' in the handlers below.
    ''' </summary>
    Private Sub opt_ClickedCode(OptCode As String) Handles optCallOTM.ClickedCode, OptPutITM.ClickedCode,
        optCallITM.ClickedCode, OptPutOTM.ClickedCode
        On Error Resume Next
        If Len(OptCode) > 0 Then
            AppCommon.OSM.StartOptionX(OptCode, mstrCode, False)
        End If
    End Sub
    Private Sub opt_ClickCodeShift(OptCode As String) Handles optCallOTM.ClickCodeShift, OptPutITM.ClickCodeShift,
        optCallITM.ClickCodeShift, OptPutOTM.ClickCodeShift
        'ALT-Click option starts buy confirm

        On Error Resume Next
        If Len(OptCode) > 0 Then
            ' Passes whether Shift is held at the time of the click.
            AppCommon.OSM.StartBuyConfirm(OptCode, mstrCode, False, My.Computer.Keyboard.ShiftKeyDown, True, "")
        End If
    End Sub
    Private Sub opt_ClickedBuy(OptCode As String) Handles optCallOTM.ClickBuy, OptPutITM.ClickBuy,
        optCallITM.ClickBuy, OptPutOTM.ClickBuy
        On Error Resume Next
        If Len(OptCode) > 0 Then
            AppCommon.IBOM.PlaceBuyOrder(OptCode, mstrCode, "")
        End If
    End Sub
    Private Sub opt_ClickedDump(OptCode As String) Handles optCallOTM.ClickDump, OptPutITM.ClickDump,
        optCallITM.ClickDump, OptPutOTM.ClickDump
        On Error Resume Next
        If Len(OptCode) > 0 Then
            AppCommon.IBOM.PlaceDumpOrder(OptCode, mstrCode, "")
        End If
    End Sub
    Private Sub opt_ClickedSell(OptCode As String) Handles optCallOTM.ClickSell, OptPutITM.ClickSell,
        optCallITM.ClickSell, OptPutOTM.ClickSell
        On Error Resume Next
        If Len(OptCode) > 0 Then
            AppCommon.IBOM.PlaceSellOrder(OptCode, mstrCode, "")
        End If
    End Sub
    ''' <summary>
    ''' Drops focus from the open orders and positions forms before showing all stamps.
    ''' </summary>
    Private Sub picLighthouse_Click(sender As Object, e As EventArgs) Handles picLighthouse.Click
        'clear the top and let it be known.
        On Error Resume Next

        If AppCommon.OpenOrdersVisible Then AppCommon.SetFocusOpenOrders(False)
        If AppCommon.PositionsVisible Then AppCommon.SetFocusPositions(False)

        AppCommon.OSM.ShowAllStamps()

    End Sub
    ''' <summary>
    ''' The price managers are handed over only if the tabs form reports itself visible after
    ''' Display.
    ''' </summary>
    Private Sub picOptionList_Click(sender As Object, e As EventArgs) Handles picOptionList.Click
        On Error Resume Next

        Dim fOT As frmOptionTabs

        fOT = frmOptionTabs
        fOT.Display(False)
        If AppCommon.OptionTabsVisible Then
            fOT.rTM = Me.rTM
            fOT.rBM = Me.rBM
        End If
        fOT = Nothing

    End Sub
    Private Sub picSettingsBuySell_Click(sender As Object, e As EventArgs) Handles picSettingsBuySell.Click
        On Error Resume Next
        Dim fSettings As IB_Data_Feed.frmBuySellSettings
        fSettings = frmBuySellSettings
        fSettings.Display(False)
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
    ''' Disabling the timer first keeps passes from overlapping; PaintQuad enables it again when
    ''' done.
    ''' </summary>
    Private Sub tmrPaint_Tick(sender As Object, e As EventArgs) Handles tmrPaint.Tick
        'to save cpu when sitting on the same stock, repaint slowly.

        On Error Resume Next
        tmrPaint.Enabled = False
        PaintQuad()
    End Sub
    Private Sub tmrSecond_Tick(sender As Object, e As EventArgs) Handles tmrSecond.Tick
        On Error Resume Next
        OneSecondEvent()
    End Sub

    Private Sub picRefresh_Click(sender As Object, e As EventArgs) Handles picRefresh.Click
        'reload the options.
        On Error Resume Next
        ReloadOptions()

    End Sub
    ''' <summary>
    ''' Only dark-mode events are handled; they repaint the palette.
    ''' </summary>
    Public Sub AppFormEvent(eType As FormEventTypes) Implements IAppEventsInterface.AppFormEvent
        Select Case eType
            Case FormEventTypes.feDarkMode
                FixDarkMode()
        End Select

    End Sub
End Class
End Namespace
