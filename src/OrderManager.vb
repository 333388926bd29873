' Keeps a record of every order the session knows, keyed by order id in AllOrderDetails, and
' places new orders through the IBApi client in AppCommon.IBTWS. Buy confirm forms, close confirm
' forms and automatic orders wait in three queues. Queuing into idle queues calls reqIds, and the
' reply, handled by SetNextOrderID, loads the oldest queued order into the m_orderInfo,
' m_contractInfo and m_OptInfo fields, records it and calls placeOrder. ProcessPending loads
' further queued orders one at a time and ProcessOrderWaiting sends a loaded one, with
' OrderWaiting letting only one order be held between those steps. AddOpenOrder and
' OrderStatusUpdate take open-order and status reports, update the same entries, refresh open
' screens and speak status changes, while the highest id used is saved in the registry so
' numbering continues across runs.
Namespace IB_Data_Feed
Class OrderManager
    ''' <summary>
    ''' Set to True by FirstThings, and by SetNextOrderID when it is not only reserving an id for a
    ''' fast order; nothing in this class reads it back.
    ''' </summary>
    Friend Ready As Boolean
    ''' <summary>
    ''' Order id the next sent order will use. It stays 0 until SetNextOrderID runs, and
    ''' ProcessOrderWaiting moves it up by 10 when the id is already in AllOrderDetails.
    ''' </summary>
    Private mNextValidOrderID As Integer = 0
    ''' <summary>
    ''' True from the moment an order is queued until ProcessPending finds all three queues empty;
    ''' queuing while it is False is what sends the reqIds request.
    ''' </summary>
    Friend HavePending As Boolean
    ''' <summary>
    ''' The queues are read oldest first through Item(1), with buy forms served before close forms
    ''' and close forms before automatic orders; the two form queues are keyed by f.MyOrder.Key.
    ''' </summary>
    Friend PendingAddForms As New Collection
    Friend PendingCloseForms As New Collection
    Friend PendingAuto As New Collection
    ''' <summary>
    ''' True while the three m_ fields hold an order taken from a queue but not yet sent;
    ''' SetNextPendingAsNextOrder will not load another while it is set.
    ''' </summary>
    Friend OrderWaiting As Boolean
    Private m_orderInfo As IBApi.Order
    Private m_contractInfo As IBApi.Contract
    Private m_OptInfo As OptionInfo
    ''' <summary>
    ''' Every known order by id, whether placed here, reported as an open order or first seen in a
    ''' status update; being sorted, the loops below visit orders in ascending id.
    ''' </summary>
    Friend AllOrderDetails As New SortedList(Of Integer, OrderPlaced)
    Private Const RegPath As String = "HKEY_CURRENT_USER\Software\ZalroRa\IBBuySellStats"
    ''' <summary>
    ''' Read from the registry, or created there as 0, by GetStats; this class does not change them
    ''' afterwards.
    ''' </summary>
    Friend TradeCount As Integer
    Friend TradeConfirm As Integer

    ''' <summary>
    ''' Highest order id seen so far. SetNextOrderID never hands out an id below it, and saves it to
    ''' the registry each time an id is set.
    ''' </summary>
    Friend LastOrderNumber As Integer
    ''' <summary>
    ''' Ids wrap: once the next id would pass 20000000 it restarts at 1001, which is also the lowest
    ''' value GetLastOrderNumber allows.
    ''' </summary>
    Private Const OrderNumberBase As Integer = 1001
    Private Const OrderNumberMax As Integer = 20000000

    ''' <summary>
    ''' Last spoken status message and when it was spoken, used to keep the same message from
    ''' repeating within five seconds.
    ''' </summary>
    Private LastAudio As String
    Private LastAudioTime As Date

    ''' <summary>
    ''' Records an order from an open-order report, building a fresh entry from the contract and
    ''' order without filling its option details. Under On Error Resume Next a failing statement is
    ''' skipped and the rest still run, so the screens are refreshed and LastOrderNumber raised even
    ''' when the entry could not be stored.
    ''' </summary>
    Friend Sub AddOpenOrder(ByRef order As IBApi.Order, ByRef contract As IBApi.Contract, ByRef orderstate As IBApi.OrderState)
        On Error Resume Next
        Dim OnePlace As OrderPlaced = New OrderPlaced With {
            .IBContract = contract,
            .ConID = contract.ConId,
            .StockCode = contract.Symbol,
            .OptCode = contract.LocalSymbol,
            .IBOrder = order
        }
        OnePlace.FixAccountStatus()
        OnePlace.Contracts = order.TotalQuantity
        OnePlace.Price = order.LmtPrice
        OnePlace.OptInfo = New OptionInfo
        OnePlace.OrderID = order.OrderId
        ' A placeholder made by a status update is replaced, keeping its status. Any other entry
        ' already in the list is kept. The screens still get this new object.
        If AllOrderDetails.ContainsKey(OnePlace.OrderID) AndAlso AllOrderDetails.Item(OnePlace.OrderID).ConID = 0 Then
            With AllOrderDetails.Item(OnePlace.OrderID)
                OnePlace.status = .status
                OnePlace.filled = .filled
                OnePlace.remaining = .remaining
                OnePlace.avgFillPrice = .avgFillPrice
                OnePlace.lastFillPrice = .lastFillPrice
                OnePlace.whyHeld = .whyHeld
                OnePlace.lastUpdate = .lastUpdate
                OnePlace.CanCancel = .CanCancel
                OnePlace.Completed = .Completed
            End With
            AllOrderDetails.Item(OnePlace.OrderID) = OnePlace
        Else
            AllOrderDetails.Add(OnePlace.OrderID, OnePlace)
        End If
        If AppCommon.OpenOrdersVisible Then frmOpenOrders.OrderStatusUpdate(OnePlace)
        If AppCommon.FastTradeVisible Then FastTrade.OrderStatusUpdate(OnePlace)
        ' Raising the floor here means a later SetNextOrderID offered a lower id uses this one
        ' plus one instead.
        If OnePlace.OrderID > LastOrderNumber Then LastOrderNumber = OnePlace.OrderID


    End Sub


    ''' <summary>
    ''' Status report for one order. An id not yet known gets a placeholder with ConID 0 and
    ''' StockCode "??"; ConID 0 is the mark AddOpenOrder looks for when it swaps the placeholder for
    ''' a full entry while keeping these status fields.
    ''' </summary>
    Friend Sub OrderStatusUpdate(orderId As Integer, status As String, filled As Decimal,
                                 remaining As Decimal, avgFillPrice As Double, lastFillPrice As Double,
                                 whyHeld As String)

        Dim thisPos As OrderPlaced

        If AllOrderDetails.ContainsKey(orderId) Then
            thisPos = AllOrderDetails.Item(orderId)
        Else
            thisPos = New OrderPlaced With {
                .OrderID = orderId,
                .StockCode = "??",
                .ConID = 0,
                .IsCall = False,
                .OptCode = ""
            }
            AllOrderDetails.Add(thisPos.OrderID, thisPos)

            'we can get the contract in TWS@openOrder() 

        End If
        With thisPos
            .status = status
            .filled = filled
            .remaining = remaining
            .avgFillPrice = avgFillPrice
            .lastFillPrice = lastFillPrice
            .whyHeld = whyHeld
            .lastUpdate = AppCommon.MarketTime
            ' Only "Submitted" with quantity left is cancellable, and "Filled" marks the order
            ' completed even when remaining is above zero. Any other status, such as a cancel,
            ' leaves it neither, so PendingContracts, CancelPendingContracts, CancelAllPending and
            ' SpeakPending all skip it because each requires CanCancel.
            Select Case status
                Case "Submitted"
                    .CanCancel = (remaining > 0)
                    .Completed = False
                Case "Filled"
                    .Completed = True
                    .CanCancel = False
                Case Else
                    .CanCancel = False
                    .Completed = False
            End Select

            If .OrderID > LastOrderNumber Then LastOrderNumber = .OrderID

            If AppCommon.OpenOrdersVisible Then frmOpenOrders.OrderStatusUpdate(thisPos)
            If AppCommon.FastTradeVisible Then FastTrade.OrderStatusUpdate(thisPos)

            ' The first status change flags a positions refresh; if one is already flagged, a
            ' further one is flagged with a countdown of 5 instead.
            If AppCommon.PositionsNeedUpdate Then
                AppCommon.PositionsNeedMoreUpdate = True
                AppCommon.PositionsMoreCountDown = 5
            Else
                AppCommon.PositionsNeedUpdate = True
            End If

            If AppCommon.AudioLogVisible Then
                Dim PutCall As String
                ' A non-call order is spoken as a put only when its strike is above 0.5; otherwise
                ' it is spoken as "unknown".
                If .IsCall Then
                    PutCall = "Call"
                Else
                    If .Strike > 0.5F Then
                        PutCall = "Put"
                    Else
                        PutCall = "unknown"
                    End If
                End If

                ' The # marks enclose the symbol for speech and are stripped for the log, so
                ' "Submitted #XYZ# Call. 3 remaining" is logged as "Submitted XYZ Call. 3
                ' remaining".
                Dim vstrAudio As String
                Select Case status
                    Case "Submitted"
                        vstrAudio = "Submitted #" & .StockCode & "# " & PutCall & ". " & .remaining & " remaining"
                    Case "Filled"
                        If .remaining = 0 Then
                            vstrAudio = "Filled #" & .StockCode & "# " & PutCall & " complete"
                        Else
                            vstrAudio = "Filled #" & .StockCode & "# " & PutCall & ". " & .remaining & " remaining"
                        End If
                    Case Else
                        'show the raw status IB provides
                        vstrAudio = status & " " & .StockCode
                End Select

                ' Forgetting the last message after five seconds lets a repeat through: the same
                ' "Filled" text two seconds later stays silent, but six seconds later it is spoken
                ' again. The first message always passes, since LastAudioTime starts at the
                ' earliest Date.
                If (Now - LastAudioTime).TotalSeconds > 5 Then LastAudio = ""
                If LastAudio <> vstrAudio Then
                    LastAudio = vstrAudio
                    LastAudioTime = Now
                    If AppCommon.AudioLogVisible Then
                        frmAudioLog.AddMessage(Replace(vstrAudio, "#", ""))
                        AppCommon.SendSpeech(vstrAudio)
                    End If
                End If
            End If
        End With

    End Sub

    ''' <summary>
    ''' Takes the next valid id and also reserves ids for ProcessOrderNowFast. With LastOrderNumber
    ''' 5000, an offered 1200 becomes 5001 and an offered 6000 is used as is; a result of 20000001
    ''' wraps to 1001. The chosen id becomes the new LastOrderNumber and is saved before anything is
    ''' sent.
    ''' </summary>
    Friend Sub SetNextOrderID(NextID As Integer, Optional vblnNoPend As Boolean = False)
        'From  reqIds() fcn
        'We don't want to do this if TWS crashed an reconnected
        On Error Resume Next
        ' Only when no id has been seen yet is the saved number loaded; GetLastOrderNumber lifts
        ' it to at least 1001.
        If LastOrderNumber = 0 Then GetLastOrderNumber()
        If NextID < LastOrderNumber Then
            mNextValidOrderID = LastOrderNumber + 1
        Else
            mNextValidOrderID = NextID
        End If


        If mNextValidOrderID > OrderNumberMax Then mNextValidOrderID = OrderNumberBase


        LastOrderNumber = mNextValidOrderID
        SetLastOrderNumber()

        ' A reservation for a fast order stops here, leaving Ready, the queues and any waiting
        ' order untouched.
        If vblnNoPend Then Exit Sub

        Ready = True

        If AppCommon.ShuttingDown Then Exit Sub

        If AppCommon.TWSConnected = False Then Exit Sub

        ' Loads the oldest queued order only if none is already waiting, so one reply sends at
        ' most one order.
        If HavePending And (Not OrderWaiting) Then SetNextPendingAsNextOrder()

        If OrderWaiting Then
            ' The entry is stored under the new id before placeOrder, so a status update for that
            ' id finds the full entry rather than creating a placeholder.
            AddOrderToPlaced()
            AppCommon.IBTWS.placeOrder(mNextValidOrderID, m_contractInfo, m_orderInfo)
            If AppCommon.LogOrdersOnChart Then AppCommon.OOC.AddOrder(m_contractInfo, m_orderInfo, m_OptInfo)
            OrderWaiting = False
        End If
    End Sub

    ''' <summary>
    ''' Moves the oldest order of the first non-empty queue into the three m_ fields and sets
    ''' OrderWaiting; it does not send. Form orders are removed by key and their form told to close,
    ''' while automatic orders are removed by position 1.
    ''' </summary>
    Private Sub SetNextPendingAsNextOrder()
        On Error Resume Next
        If OrderWaiting Then Exit Sub

        If PendingAddForms.Count > 0 Then

            Dim f As frmBuyConfirm 'buy
            f = PendingAddForms.Item(1)
            m_orderInfo = f.IBOrder
            m_OptInfo = f.OptInfo


            ' On an advisor account, an account of "MIRINOR", empty or Nothing sends the order
            ' through the "MIRINOR" profile. Any other account clears the profile and names the
            ' account directly.
            If AppCommon.OMS.AdvisorAccount And (f.Account = "MIRINOR" Or f.Account = "" Or f.Account Is Nothing) Then
                f.IBOrder.FaProfile = "MIRINOR"
            Else
                f.IBOrder.FaProfile = vbNullString
                f.IBOrder.Account = f.Account
            End If

            m_contractInfo = f.IBContract
            OrderWaiting = True
            PendingAddForms.Remove(f.MyOrder.Key)
            f.CloseUp = True

        ElseIf PendingCloseForms.Count > 0 Then

            Dim f As frmCloseConfirm 'also sell
            f = PendingCloseForms.Item(1)
            m_orderInfo = f.IBOrder
            m_OptInfo = f.OptInfo

            If AppCommon.OMS.AdvisorAccount And (f.Account = "MIRINOR" Or f.Account = "" Or f.Account Is Nothing) Then
                f.IBOrder.FaProfile = "MIRINOR"
            Else
                f.IBOrder.FaProfile = vbNullString
                f.IBOrder.Account = f.Account
            End If

            m_contractInfo = f.IBContract
            OrderWaiting = True
            PendingCloseForms.Remove(f.MyOrder.Key)
            If f.OrderHolder Then f.ExtraCloseUp() Else f.CloseUp = True

        ElseIf PendingAuto.Count > 0 Then

            Dim f As AutomaticOrder
            f = PendingAuto.Item(1)
            PendingAuto.Remove(1)
            OrderWaiting = True
            m_orderInfo = f.IBOrder
            m_OptInfo = f.OptInfo
            m_contractInfo = f.IBContract


        End If

    End Sub

    ''' <summary>
    ''' Net quantity still working on a contract: each order that is not completed, is cancellable
    ''' and has quantity left adds its remaining amount when its action is BUY in any letter case
    ''' and subtracts it otherwise. A buy with 5 remaining and a sell with 2 remaining on the same
    ''' ConID give 3; with no match the result is 0.
    ''' </summary>
    Friend Function PendingContracts(ConID As Integer, Account As String) As Decimal
        Dim Rt As Decimal
        On Error Resume Next
        ' "MIRINOR" is treated like an empty account, which matches orders of every account. An
        ' order with an empty account matches any request.
        If Account = "MIRINOR" Then Account = ""
        With AppCommon.IBOM.AllOrderDetails.Values.GetEnumerator
            Do While .MoveNext
                With .Current
                    If Not .Completed Then
                        If .remaining > 0 And .CanCancel Then
                            If .ConID = ConID Then
                                If Account = "" Or .Account = "" Then
                                    If UCase(.IBOrder.Action) = "BUY" Then
                                        Rt += .remaining
                                    Else
                                        Rt -= .remaining
                                    End If
                                ElseIf Account = .Account Then
                                    If UCase(.IBOrder.Action) = "BUY" Then
                                        Rt += .remaining
                                    Else
                                        Rt -= .remaining
                                    End If
                                End If
                            End If


                        End If
                    End If
                End With
            Loop
        End With
        PendingContracts = Rt
    End Function

    ''' <summary>
    ''' An empty or "MIRINOR" account cancels for every account. Unlike PendingContracts, an order
    ''' with an empty account is not matched when a named account is given.
    ''' </summary>
    Friend Sub CancelPendingContracts(ConID As Integer, Account As String)
        On Error Resume Next
        If Account = "MIRINOR" Then Account = ""
        With AppCommon.IBOM.AllOrderDetails.Values.GetEnumerator
            Do While .MoveNext
                With .Current
                    If Not .Completed Then
                        ' Unlike PendingContracts, any non-zero remaining counts here, not only a
                        ' positive one.
                        If .remaining <> 0 And .CanCancel Then
                            If .ConID = ConID Then
                                If Account = "" Then
                                    ' Each match only sends a cancel request; the entry keeps
                                    ' CanCancel until a status update for it arrives, so a second
                                    ' call before then requests the same cancels again.
                                    CancelOrder(.OrderID)
                                ElseIf Account = .Account Then
                                    CancelOrder(.OrderID)
                                End If
                            End If
                        End If
                    End If
                End With
            Loop
        End With

    End Sub


    ''' <summary>
    ''' Stores the order held in the m_ fields under mNextValidOrderID, copying strike, expiry and
    ''' call flag from m_OptInfo so SpeakPending and the status messages can tell a call from a put.
    ''' </summary>
    Private Sub AddOrderToPlaced()
        On Error Resume Next
        Dim PlacedOrder As OrderPlaced
        PlacedOrder = New OrderPlaced()
        With PlacedOrder
            .IBContract = m_contractInfo
            .ConID = m_contractInfo.ConId
            .StockCode = m_contractInfo.Symbol
            .OptCode = m_contractInfo.LocalSymbol
            .IBOrder = m_orderInfo
            .FixAccountStatus()
            .Contracts = m_orderInfo.TotalQuantity
            .Price = m_orderInfo.LmtPrice
            .OptInfo = m_OptInfo
            .Strike = m_OptInfo.Strike
            .Expiry = m_OptInfo.Expiry
            .ExpiryDate = m_OptInfo.ExpiryDate
            .IsCall = m_OptInfo.IsCall

            .OrderID = mNextValidOrderID
            AllOrderDetails.Add(.OrderID, PlacedOrder)
        End With

    End Sub
    ''' <summary>
    ''' Sends an order at once without the queues or OrderWaiting. With mNextValidOrderID and
    ''' LastOrderNumber both 5000, the reservation yields 5001, which is saved and used for both the
    ''' entry and placeOrder. Unlike the queued path it writes a debug line instead of adding the
    ''' order to the chart log.
    ''' </summary>
    Friend Sub ProcessOrderNowFast(ByRef contractInfo As IBApi.Contract, ByRef orderInfo As IBApi.Order, ByRef OptInfo As OptionInfo)
        On Error Resume Next
        Dim PlacedOrder As OrderPlaced
        ' Reserves the next number and sends at once, skipping the pending queue. The entry is
        ' recorded before placeOrder.
        SetNextOrderID(mNextValidOrderID + 1, True)


        PlacedOrder = New OrderPlaced()
        With PlacedOrder
            .IBContract = contractInfo
            .ConID = contractInfo.ConId
            .StockCode = contractInfo.Symbol
            .OptCode = contractInfo.LocalSymbol
            .IBOrder = orderInfo
            .FixAccountStatus()
            .Contracts = orderInfo.TotalQuantity
            .Price = orderInfo.LmtPrice
            .OptInfo = OptInfo
            .Strike = OptInfo.Strike
            .Expiry = OptInfo.Expiry
            .ExpiryDate = OptInfo.ExpiryDate
            .IsCall = OptInfo.IsCall

            .OrderID = mNextValidOrderID

            frmIBErrors.AddDebug(mNextValidOrderID, "FastOrder", "Placed " & .OptCode & " " & FormatNumber(.Strike, 2))

            AllOrderDetails.Add(.OrderID, PlacedOrder)
        End With

        AppCommon.IBTWS.placeOrder(mNextValidOrderID, contractInfo, orderInfo)

    End Sub

    ''' <summary>
    ''' Sends an order already loaded by SetNextPendingAsNextOrder under the current
    ''' mNextValidOrderID; no new id is requested first.
    ''' </summary>
    Friend Sub ProcessOrderWaiting()
        'second step in order
        On Error Resume Next

        If OrderWaiting Then

            If AllOrderDetails.ContainsKey(mNextValidOrderID) Then 'on the rare occation we already ahve this ID in use. One time I console watched 10 orders at once with different option picks and a duplicate save occured (unlikely but not impossible)
                ' Skipping ahead 10 while leaving OrderWaiting set means the same order is tried
                ' again on the next call: if 5001 is taken, the next attempt uses 5011.
                mNextValidOrderID += 10
                Exit Sub
            End If


            AddOrderToPlaced()

            AppCommon.IBTWS.placeOrder(mNextValidOrderID, m_contractInfo, m_orderInfo)

            If AppCommon.LogOrdersOnChart Then AppCommon.OOC.AddOrder(m_contractInfo, m_orderInfo, m_OptInfo)

            OrderWaiting = False
        End If


    End Sub

    ''' <summary>
    ''' When all three queues are empty it clears HavePending, so the next queued order will request
    ''' an id again; otherwise it loads the oldest order if nothing is waiting, leaving
    ''' ProcessOrderWaiting to send it.
    ''' </summary>
    Friend Sub ProcessPending()
        On Error Resume Next
        If Not HavePending Then Exit Sub
        If PendingAddForms.Count = 0 Then
            If PendingCloseForms.Count = 0 Then
                If PendingAuto.Count = 0 Then
                    HavePending = False

                    Exit Sub
                End If
            End If
        End If

        If Not OrderWaiting Then SetNextPendingAsNextOrder()
    End Sub

    ''' <summary>
    ''' True when the positions held for the contract, asked for with an empty account, are above
    ''' zero.
    ''' </summary>
    Friend Function SellOkay(ConID As Integer) As Boolean
        On Error Resume Next
        SellOkay = AppCommon.IBPM.ContractsHeld(ConID, "") > 0

    End Function
    ''' <summary>
    ''' Only requests the cancel; the entry in AllOrderDetails is not changed here.
    ''' </summary>
    Friend Sub CancelOrder(OrderID As Integer)
        On Error Resume Next
        AppCommon.IBTWS.cancelOrder(OrderID, "")
        If AppCommon.LogOrdersOnChart Then AppCommon.OOC.CancelOrder(OrderID)
    End Sub
    ''' <summary>
    ''' Chooses between the in-the-money call in quad slot 1 and the out-of-the-money call in slot 0
    ''' and hands it to the buy confirm path with no account. Each guard stops with a spoken and
    ''' shown message; when the quad is hidden it is opened too, but the buy must be asked for
    ''' again.
    ''' </summary>
    Friend Sub BuyDefaultCall()
        On Error Resume Next
        'Supposed to place an order to buy the default call
        '2 - out of money call
        '1 - in money call
        If AppCommon.OptionQuadVisible = False Then
            AppCommon.AudioMessageAndBox("Buy Prevented", "The Option Quad is needed. Try again in 2 seconds", 5)
            With frmOptionQuad
                .Display(False)
                .rTM = AppCommon.TM
                .rBM = AppCommon.BM
            End With

            Exit Sub
        End If

        If AppCommon.QuadHasContracts = False Then
            AppCommon.AudioMessageAndBox("Buy Prevented", "The Option Quad lacks option information", 5)
            Exit Sub
        End If

        If AppCommon.MarketOpen = False Then
            AppCommon.AudioMessageAndBox("Buy Prevented", "Market is closed", 5)
            Exit Sub
        End If

        Dim InTheMoney As OptionPrice = frmOptionQuad.ShareOptionPrice(1)
        Dim OutOfTheMoney As OptionPrice = frmOptionQuad.ShareOptionPrice(0)

        If InTheMoney Is Nothing Then
            AppCommon.AudioMessageAndBox("Buy Prevented", "The Option Quad lacks option information", 5)
            Exit Sub
        End If
        If OutOfTheMoney Is Nothing Then
            AppCommon.AudioMessageAndBox("Buy Prevented", "The Option Quad lacks option information", 5)
            Exit Sub
        End If

        If InTheMoney.StockCode <> AppCommon.CurrentStockCode Then
            AppCommon.AudioMessageAndBox("Buy Prevented", "The Option Quad has old information", 5)
            Exit Sub
        End If

        Dim Chosen As OptionInfo = Nothing
        ' Comparisons are strict, so a tie picks the out-of-the-money option: open interest 120
        ' against 300, or 300 against 300, both choose slot 0. Open interest and volume only need
        ' the in-the-money figure above zero, implied volatility needs both above zero, and any
        ' other preference leaves Chosen empty, which stops the buy.
        Select Case AppCommon.OMS.BuyPreference
            Case OrderOptionBuyPreference.BestOpenInterest
                If InTheMoney.OInt > 0 Then
                    Chosen = If(InTheMoney.OInt > OutOfTheMoney.OInt, frmOptionQuad.ShareOptionInfo(1), frmOptionQuad.ShareOptionInfo(0))
                End If
            Case OrderOptionBuyPreference.HighestVolumeToday
                If InTheMoney.VolumeToday > 0 Then
                    Chosen = If(InTheMoney.VolumeToday > OutOfTheMoney.VolumeToday, frmOptionQuad.ShareOptionInfo(1), frmOptionQuad.ShareOptionInfo(0))
                End If
            Case OrderOptionBuyPreference.InTheMoney
                Chosen = frmOptionQuad.ShareOptionInfo(1)
            Case OrderOptionBuyPreference.OutOfMoney
                Chosen = frmOptionQuad.ShareOptionInfo(0)
            Case OrderOptionBuyPreference.LowestImpliedVolatility
                If InTheMoney.ImpVol > 0 And OutOfTheMoney.ImpVol > 0 Then
                    Chosen = If(InTheMoney.ImpVol < OutOfTheMoney.ImpVol, frmOptionQuad.ShareOptionInfo(1), frmOptionQuad.ShareOptionInfo(0))
                End If
        End Select

        If Chosen Is Nothing Then
            AppCommon.AudioMessageAndBox("Buy Prevented", "The Option Quad lacks enough option information", 5)
            Exit Sub
        End If
        ' Buying goes through PlaceBuyOrder and its confirm form rather than placing an order
        ' here.
        PlaceBuyOrder(Chosen.OptCode, InTheMoney.StockCode, "")

    End Sub
    ''' <summary>
    ''' Same guards and choice as BuyDefaultCall, over the in-the-money put in quad slot 2 and the
    ''' out-of-the-money put in slot 3; a tie again picks the out-of-the-money slot.
    ''' </summary>
    Friend Sub BuyDefaultPut()
        'Supposed to place an order to buy the default put
        On Error Resume Next
        If AppCommon.OptionQuadVisible = False Then
            AppCommon.AudioMessageAndBox("Buy Prevented", "The Option Quad is needed. Try again in 2 seconds", 5)
            With frmOptionQuad
                .Display(False)
                .rTM = AppCommon.TM
                .rBM = AppCommon.BM
            End With
            Exit Sub
        End If

        If AppCommon.QuadHasContracts = False Then
            AppCommon.AudioMessageAndBox("Buy Prevented", "The Option Quad lacks option information", 5)
            Exit Sub
        End If

        If AppCommon.MarketOpen = False Then
            AppCommon.AudioMessageAndBox("Buy Prevented", "Market is closed", 5)
            Exit Sub
        End If

        Dim InTheMoney As OptionPrice = frmOptionQuad.ShareOptionPrice(2)
        Dim OutOfTheMoney As OptionPrice = frmOptionQuad.ShareOptionPrice(3)

        If InTheMoney Is Nothing Then
            AppCommon.AudioMessageAndBox("Buy Prevented", "The Option Quad lacks option information", 5)
            Exit Sub
        End If
        If OutOfTheMoney Is Nothing Then
            AppCommon.AudioMessageAndBox("Buy Prevented", "The Option Quad lacks option information", 5)
            Exit Sub
        End If

        If InTheMoney.StockCode <> AppCommon.CurrentStockCode Then
            AppCommon.AudioMessageAndBox("Buy Prevented", "The Option Quad has old information", 5)
            Exit Sub
        End If

        Dim Chosen As OptionInfo = Nothing
        Select Case AppCommon.OMS.BuyPreference
            Case OrderOptionBuyPreference.BestOpenInterest
                If InTheMoney.OInt > 0 Then
                    Chosen = If(InTheMoney.OInt > OutOfTheMoney.OInt, frmOptionQuad.ShareOptionInfo(2), frmOptionQuad.ShareOptionInfo(3))
                End If
            Case OrderOptionBuyPreference.HighestVolumeToday
                If InTheMoney.VolumeToday > 0 Then
                    Chosen = If(InTheMoney.VolumeToday > OutOfTheMoney.VolumeToday, frmOptionQuad.ShareOptionInfo(2), frmOptionQuad.ShareOptionInfo(3))
                End If
            Case OrderOptionBuyPreference.InTheMoney
                Chosen = frmOptionQuad.ShareOptionInfo(2)
            Case OrderOptionBuyPreference.OutOfMoney
                Chosen = frmOptionQuad.ShareOptionInfo(3)
            Case OrderOptionBuyPreference.LowestImpliedVolatility
                If InTheMoney.ImpVol > 0 And OutOfTheMoney.ImpVol > 0 Then
                    Chosen = If(InTheMoney.ImpVol < OutOfTheMoney.ImpVol, frmOptionQuad.ShareOptionInfo(2), frmOptionQuad.ShareOptionInfo(3))
                End If
        End Select


        If Chosen Is Nothing Then
            AppCommon.AudioMessageAndBox("Buy Prevented", "The Option Quad lacks enough option information", 5)
            Exit Sub
        End If
        PlaceBuyOrder(Chosen.OptCode, InTheMoney.StockCode, "")

    End Sub

    ''' <summary>
    ''' Requests a cancel for every order that has quantity left, is cancellable and has a positive
    ''' id, and sets its HighlightCountdown to 20; Completed is not checked here. When nothing
    ''' qualifies it says so aloud.
    ''' </summary>
    Friend Sub CancelAllPending()
        On Error Resume Next
        Dim Found As Boolean
        With AllOrderDetails.Values.GetEnumerator()
            Do While .MoveNext
                With .Current
                    If .remaining <> 0 And .CanCancel Then
                        Select Case .OrderID
                            Case Is > 0
                                CancelOrder(.OrderID)
                                .HighlightCountdown = 20
                                Found = True
                        End Select
                    End If
                End With
            Loop
        End With

        If Found = False Then AppCommon.AudioMessage("No orders to cancel.")
    End Sub

    ''' <summary>
    ''' Builds an automatic limit sell for the whole position and queues it; it is sent later, once
    ''' an id reply or ProcessPending with ProcessOrderWaiting takes it from the queue.
    ''' </summary>
    Friend Sub ExitAtPrice(ByRef p As OnePosition, vdblPrice As Double)

        On Error Resume Next

        Dim AO As AutomaticOrder
        AO = CreateAutoCloseOrder(p, vdblPrice)

        AddAutoOrderToPending(AO)
    End Sub
    ''' <summary>
    ''' Builds a day limit order selling p.pos contracts of the position's option, in USD with SMART
    ''' routing, primary exchange ISLAND, the position's account and no advisor profile. The price
    ''' goes through FormatNumber to two places, so 1.236 becomes 1.24. Transmit is off when the
    ''' confirm setting is on, so the order is held in TWS rather than sent to market.
    ''' </summary>
    Friend Function CreateAutoCloseOrder(ByRef p As OnePosition, vdblPrice As Double) As AutomaticOrder
        On Error Resume Next

        Dim AO As AutomaticOrder
        AO = New AutomaticOrder()

        AO.OptInfo = New OptionInfo
        With AO.OptInfo
            .ConId = p.ConID
            .Strike = p.contract.Strike
            .OptCode = p.contract.LocalSymbol
            .IsCall = False
            ' The option counts as a call only when its right is "C"; anything else, including
            ' empty, is treated as not a call.
            If p.contract.Right = "C" Then .IsCall = True
        End With

        AO.IBContract = New IBApi.Contract()
        With AO.IBContract
            .ConId = p.ConID
            .Symbol = p.contract.Symbol
            .LocalSymbol = p.contract.LocalSymbol
            .SecType = "OPT"
            .Currency = "USD"
            .Exchange = "SMART"
            .PrimaryExch = "ISLAND"
            .Strike = AO.OptInfo.Strike
        End With 'IBContract
        AO.IBOrder = New IBApi.Order()
        With AO.IBOrder
            .Tif = "Day"
            .OutsideRth = False
            .Transmit = Not AppCommon.OMS.Confirm
            .TotalQuantity = p.pos
            .LmtPrice = FormatNumber(vdblPrice, 2)
            .Action = "Sell"
            .OrderType = "LMT"
            .FaProfile = vbNullString
            .Account = p.account
        End With

        CreateAutoCloseOrder = AO
    End Function


    ''' <summary>
    ''' Delegates the immediate buy to a BuyOptionNow for the FastTrade contract, hands back its
    ''' OptInfo through rOptInfo and returns its OrderError text.
    ''' </summary>
    Friend Function PlaceBuyNowOrder(OptCode As String, StockCode As String, Account As String, ByRef rOptInfo As OptionInfo) As String
        Dim BON As BuyOptionNow = New BuyOptionNow

        BON.StartBuyNow(OptCode, StockCode, Account, AppCommon.FastTradeConID)

        rOptInfo = BON.OptInfo

        PlaceBuyNowOrder = BON.OrderError
    End Function
    ''' <summary>
    ''' Opens a buy confirm form through AppCommon.OSM; when buy preview is on, a form that is still
    ''' hidden is shown.
    ''' </summary>
    Friend Function PlaceBuyOrder(OptCode As String, StockCode As String, Account As String) As String

        On Error Resume Next

        Dim MyForm As frmBuyConfirm
        MyForm = AppCommon.OSM.StartBuyConfirm(OptCode, StockCode, False, True, AppCommon.OMS.BuyPreview, Account)
        If AppCommon.OMS.BuyPreview Then
            If MyForm.Visible = False Then
                MyForm.UnHide()
            End If
        End If

    End Function
    ''' <summary>
    ''' Immediate sell through SellOptionNow at the given price and contract count, returning its
    ''' OrderError text.
    ''' </summary>
    Friend Function PlaceSellNowOrder(OptCode As String, StockCode As String, Account As String, vsngPrice As Single, vintContracts As Integer) As String
        Dim SON As SellOptionNow = New SellOptionNow

        SON.StartSellNow(OptCode, StockCode, Account, AppCommon.FastTradeConID, vsngPrice, vintContracts)

        PlaceSellNowOrder = SON.OrderError
    End Function
    ''' <summary>
    ''' Dump and plain sell both open a close confirm form; they differ in the flag passed, True for
    ''' a dump, and in which preview setting they use.
    ''' </summary>
    Friend Sub PlaceDumpOrder(OptCode As String, StockCode As String, Account As String)
        On Error Resume Next
        AppCommon.OSM.StartCloseConfirm(OptCode, StockCode, False, True, AppCommon.OMS.DumpPreview, True, Account)
    End Sub

    Friend Sub PlaceSellOrder(OptCode As String, StockCode As String, Account As String)
        On Error Resume Next
        AppCommon.OSM.StartCloseConfirm(OptCode, StockCode, False, True, AppCommon.OMS.SellPreview, False, Account)
    End Sub

    Friend Sub RoundPriceForSPX(ByRef Price As Single)
        On Error Resume Next
        'IB does not take price increments better than 0.05
        'BUT we need to allow .1.in-between prices because some
        'aircraft carriers have a limit of $4.20 on them which is not(sense)
        'dividible by .05, but is a valid limit order price.

        If Price >= 3.0 Then
            ' At 3.00 and above the price goes to the nearest 0.10, below it to the nearest 0.05:
            ' 3.27 becomes 3.3 and 2.33 becomes 2.35. Math.Round sends exact halves to the even
            ' neighbour, so 3.25 becomes 3.2, not 3.3.
            Price = Math.Round((Price * 10.0)) / 10.0
        Else
            Price = Math.Round((Price * 20.0)) / 20.0
        End If


    End Sub
    ''' <summary>
    ''' A missing or empty TradeCount is taken as a first run: the key is created and both counters
    ''' written as 0. A stored value CInt cannot convert is skipped by On Error Resume Next, leaving
    ''' that counter as it was.
    ''' </summary>
    Friend Sub GetStats()
        On Error Resume Next
        Dim strTrades As String
        Dim RegTest As String
        RegTest = My.Computer.Registry.GetValue(RegPath, "TradeCount", "")
        If Len(RegTest) > 0 Then
            strTrades = RegTest
            TradeCount = CInt(strTrades)
            TradeConfirm = CInt(My.Computer.Registry.GetValue(RegPath, "TradeConfirm", ""))
        Else
            ' CreateSubKey works relative to CurrentUser, so the hive prefix is cut from RegPath
            ' first.
            My.Computer.Registry.CurrentUser.CreateSubKey(RegPath.Substring("HKEY_CURRENT_USER\".Length)).Close()
            TradeCount = 0
            TradeConfirm = 0
            My.Computer.Registry.SetValue(RegPath, "TradeCount", CStr(TradeCount))
            My.Computer.Registry.SetValue(RegPath, "TradeConfirm", CStr(TradeConfirm))

        End If

    End Sub
    ''' <summary>
    ''' Reads the saved last order number; an empty or unreadable value fails the conversion and
    ''' leaves the old value, and anything below 1001 is raised to 1001.
    ''' </summary>
    Private Sub GetLastOrderNumber()
        On Error Resume Next
        LastOrderNumber = My.Computer.Registry.GetValue(RegPath, "LastOrderNumber", "")
        If LastOrderNumber < OrderNumberBase Then LastOrderNumber = OrderNumberBase
    End Sub
    Private Sub SetLastOrderNumber()
        On Error Resume Next
        My.Computer.Registry.SetValue(RegPath, "LastOrderNumber", CStr(LastOrderNumber))

    End Sub
    ''' <summary>
    ''' Loads the counters, and when the account can be accessed, loads the saved order number, asks
    ''' for the next valid id if none is known yet and requests automatic binding of orders entered
    ''' in TWS. Ready is set whether or not the account is accessible.
    ''' </summary>
    Friend Sub FirstThings()

        'From the OrderManager class initialize
        'This does not get executed by itself

        On Error Resume Next
        GetStats()
        If AppCommon.AccessAccount Then
            GetLastOrderNumber()
            If mNextValidOrderID = 0 Then
                AppCommon.IBTWS.reqIds(mNextValidOrderID)
            End If

            AppCommon.IBTWS.reqAutoOpenOrders(True)
        End If
        Ready = True

    End Sub

    ''' <summary>
    ''' Queues a buy form under its order key. Only an order that finds the queues idle requests an
    ''' id; orders added while HavePending is set wait for ProcessPending. The order timer is
    ''' launched for the stock when that setting is on.
    ''' </summary>
    Friend Sub AddBuyOrderToPending(ByRef f As frmBuyConfirm)
        On Error Resume Next
        Dim DidHavePending As Boolean = HavePending
        HavePending = True
        PendingAddForms.Add(f, f.MyOrder.Key)

        If Not DidHavePending Then AppCommon.IBTWS.reqIds(mNextValidOrderID)

        If AppCommon.OMS.ShowTimer Then AppCommon.LaunchTimer(f.StockCode)

    End Sub

    ''' <summary>
    ''' Same as AddBuyOrderToPending for close forms, without the timer.
    ''' </summary>
    Friend Sub AddCloseOrderToPending(ByRef f As frmCloseConfirm)
        On Error Resume Next
        Dim DidHavePending As Boolean = HavePending
        HavePending = True
        PendingCloseForms.Add(f, f.MyOrder.Key)

        If Not DidHavePending Then AppCommon.IBTWS.reqIds(mNextValidOrderID)

    End Sub

    ''' <summary>
    ''' Automatic orders are added without a key, so SetNextPendingAsNextOrder removes them by
    ''' position.
    ''' </summary>
    Friend Sub AddAutoOrderToPending(ByRef AO As AutomaticOrder)

        On Error Resume Next
        Dim DidHavePending As Boolean = HavePending
        HavePending = True
        PendingAuto.Add(AO)

        If Not DidHavePending Then AppCommon.IBTWS.reqIds(mNextValidOrderID)


    End Sub

    ''' <summary>
    ''' Speaks every order that is not completed and is cancellable, in ascending id. An order on
    ''' XYZ with action BUY and 2 calls left adds " #XYZ# BUY 2 CALLS.", with 1 left "CALL"; a
    ''' non-call with strike 0.5 or less adds "unknown" with no plural. With none found the whole
    ''' text is "No Pending Orders.".
    ''' </summary>
    Friend Sub SpeakPending()
        On Error Resume Next
        Dim Speak As String = "Pending: "
        Dim intFound As Integer = 0
        Dim mstrPart As String
        With AllOrderDetails
            If .Count > 0 Then
                With AllOrderDetails.Values.GetEnumerator()
                    Do While .MoveNext
                        With .Current
                            If (Not .Completed) And .CanCancel Then
                                mstrPart = "#" & .StockCode & "# " & .IBOrder.Action & " " & .remaining & " "
                                If .IsCall Then
                                    Speak = Speak & " " & mstrPart & "CALL"
                                    If .remaining > 1 Then Speak = Speak & "S"
                                Else
                                    If .Strike > 0.5F Then
                                        Speak = Speak & " " & mstrPart & "PUT"
                                        If .remaining > 1 Then Speak = Speak & "S"
                                    Else
                                        Speak = Speak & " " & mstrPart & "unknown"
                                    End If
                                End If
                                intFound += 1
                                Speak = Speak & "."
                            End If
                        End With
                    Loop
                End With
            End If
        End With

        If intFound = 0 Then Speak = "No Pending Orders."

        AppCommon.SendSpeech(Speak)

    End Sub

End Class
End Namespace
