Imports IBApi
Namespace IB_Data_Feed
''' <summary>
''' Hidden form that owns the TWS connection and routes every callback to its receiver. Callbacks
''' arrive on the reader thread and are run on the UI thread through BeginInvoke; data callbacks
''' are routed by the request id series (ActiveTypes, id Mod 7 for ids above 700).
''' </summary>
Friend Class MainForm
    Implements EWrapper
    Implements IAppEventsInterface

    ''' <summary>
    ''' Each ConnectTWS attempt replaces this client, and the handlers below read the field when
    ''' they run, so they always use the newest client.
    ''' </summary>
    Friend m_api As EClientSocket
    ''' <summary>
    ''' Receiver for tick data; while it is Nothing, tick prices and RT_VOLUME strings of the tick
    ''' series are dropped.
    ''' </summary>
    Friend rTM As StockTickManager
    ''' <summary>
    ''' Receiver for real-time bars; while it is Nothing, those bars are dropped.
    ''' </summary>
    Friend rBM As StockBarManager
    ''' <summary>
    ''' Receiver for history bars and their end; while it is Nothing, both are dropped.
    ''' </summary>
    Friend rHM As StockHistoryManager

    ''' <summary>
    ''' The form passes itself as the EWrapper, so every socket callback lands on the methods of the
    ''' Router region.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' Created before any connect, so IBTWS is never Nothing.
        m_api = New EClientSocket(Me)
    End Sub

    ''' <summary>
    ''' Synchronous: on return ServerVersion is above 0 exactly when the handshake completed. Host ""
    ''' means this machine.
    ''' </summary>
    Friend Sub ConnectTWS(host As String, port As Integer, clientId As Integer)
        ' Errors from eConnect are swallowed here; success is judged only by ServerVersion.
        On Error Resume Next
        ' An open connection is kept as it is and no new client is made.
        If m_api.IsConnected() Then Exit Sub
        If host = "" Then host = "127.0.0.1"
        ' A fresh client for each attempt, so a failed attempt reports ServerVersion 0 even after an
        ' earlier connection.
        m_api = New EClientSocket(Me)
        ' eConnect returns only after the handshake has either completed or failed.
        m_api.eConnect(host, port, clientId)
        ' A failed attempt leaves TWSConnected and the status untouched.
        If m_api.ServerVersion > 0 Then
            AppCommon.TWSConnected = True
            AppCommon.UpdateConnectionStatus()
        End If
    End Sub

    ''' <summary>
    ''' Marks the connection lost; MainOneSecondEvent reconnects while IBStatus is below IBActive and
    ''' MinuteEvent subscribes the account again.
    ''' </summary>
    Private Sub Disconnected()
        ' The flags are cleared before the status is published, so anything the status update
        ' triggers already sees the connection as down.
        On Error Resume Next
        AppCommon.TWSConnected = False
        AppCommon.AccountSubscribed = False
        AppCommon.UpdateConnectionStatus()
        AppCommon.IBStatus = AppCommon.IBServerStatusCodes.IBInactive
        AppCommon.SM.SetStatus(AppCommon.IBServerStatusCodes.IBInactive)
    End Sub

    ''' <summary>
    ''' After the form closes, Post drops callbacks because the window is disposed.
    ''' </summary>
    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        On Error Resume Next
        m_api.eDisconnect()
    End Sub

    ''' <summary>
    ''' Does by hand what the minute refresh does: an account summary on the cash id, answered
    ''' through accountSummary and accountSummaryEnd.
    ''' </summary>
    Private Sub cmdReqAccountSummary_Click(sender As Object, e As EventArgs) Handles cmdReqAccountSummary.Click
        On Error Resume Next
        AppCommon.IBAM.RequestCash()
    End Sub

    ''' <summary>
    ''' The reply arrives through managedAccounts, which rebuilds the account list in IBAM.
    ''' </summary>
    Private Sub cmdReqAccts_Click(sender As Object, e As EventArgs) Handles cmdReqAccts.Click
        On Error Resume Next
        m_api.reqManagedAccts()
    End Sub

    ''' <summary>
    ''' Each order comes back through openOrder and goes to IBOM.AddOpenOrder.
    ''' </summary>
    Private Sub cmdReqAllOpenOrders_Click(sender As Object, e As EventArgs) Handles cmdReqAllOpenOrders.Click
        On Error Resume Next
        m_api.reqAllOpenOrders()
    End Sub

    Public Sub AppFormEvent(eType As FormEventTypes) Implements IAppEventsInterface.AppFormEvent
        Exit Sub
    End Sub

#Region "Router"
    ''' <summary>
    ''' Runs the action on the UI thread. Nothing runs once the window is gone (after Close).
    ''' </summary>
    Private Sub Post(a As Action)
        ' BeginInvoke does not wait for the action. Queued actions run in the order they were
        ' posted, so callbacks keep the order the reader thread received them in. Before the
        ' handle exists the action is dropped instead of throwing.
        On Error Resume Next
        If IsHandleCreated AndAlso Not IsDisposed Then BeginInvoke(New Action(Of Action)(AddressOf Run), a)
    End Sub
    ''' <summary>
    ''' Because of the handler here, an exception inside a posted action ends that action only. The
    ''' rest of that callback is lost and the queue goes on.
    ''' </summary>
    Private Sub Run(a As Action)
        On Error Resume Next
        a()
    End Sub

    ''' <summary>
    ''' The ActiveTypes series of a data request id, or -1 for ids of 700 and below.
    ''' </summary>
    Private Function Series(id As Integer) As Integer
        ' Example: id 705 gives 705 Mod 7 = 5, the stock contract-detail series; id 700 and the
        ' cash id 1 give -1, so no data route matches them.
        If id > ActiveTypes.AM_BaseValue Then Return id Mod ActiveTypes.AM_Mod_By
        Return -1
    End Function

    Public Sub connectAck() Implements EWrapper.connectAck
    End Sub

    Public Sub connectionClosed() Implements EWrapper.connectionClosed
        ' Only marks the loss; reconnecting is left to the timer events.
        Post(AddressOf Disconnected)
    End Sub

    Public Sub [error](e As Exception) Implements EWrapper.error
        ' The connection is checked when the action runs, not when the error arrived, so a socket
        ' that closed in between also counts as lost.
        Post(Sub()
                 AppCommon.WriteBackErrorMessage(-1, 0, e.Message)
                 If Not m_api.IsConnected() Then Disconnected()
             End Sub)
    End Sub

    Public Sub [error](str As String) Implements EWrapper.error
        ' Plain text errors have no request, so they are written with id -1 and code 0.
        Post(Sub() AppCommon.WriteBackErrorMessage(-1, 0, str))
    End Sub

    ''' <summary>
    ''' Contract detail errors go to SCM (stock Mod 5, option Mod 6). An option id must still be
    ''' pending in OLM, so an order id that happens to be 6 Mod 7 is not swallowed there.
    ''' </summary>
    Public Sub [error](id As Integer, errorCode As Integer, errorMsg As String, advancedOrderRejectJson As String) Implements EWrapper.error
        Post(Sub()
                 ' Example: id 705 (Mod 7 = 5) always goes to SCM; id 706 (Mod 7 = 6) goes there
                 ' only if OLM still has it pending, otherwise it is written back like any other
                 ' error.
                 If Series(id) = ActiveTypes.AMStockConID OrElse
                    (Series(id) = ActiveTypes.AMOptionConID AndAlso AppCommon.OLM.OptionReqIDs.ContainsKey(id)) Then
                     AppCommon.SCM.ErrorFromAPI(New ErrMsgEventArgs With {.id = id, .errorCode = errorCode, .errorMsg = errorMsg, .advancedOrderRejectJson = advancedOrderRejectJson})
                 Else
                     AppCommon.WriteBackErrorMessage(id, errorCode, errorMsg)
                 End If
             End Sub)
    End Sub

    ''' <summary>
    ''' The id sent at handshake is dropped while IBOM is not Ready, so MinuteEvent still runs
    ''' IBOM.FirstThings, which asks for ids itself (reqIds) and then takes this route.
    ''' </summary>
    Public Sub nextValidId(orderId As Integer) Implements EWrapper.nextValidId
        Post(Sub() If AppCommon.IBOM.Ready Then AppCommon.IBOM.SetNextOrderID(orderId))
    End Sub

    Public Sub currentTime(time As Long) Implements EWrapper.currentTime
        Post(Sub() AppCommon.TimeUpdateMarket(time))
    End Sub

    ''' <summary>
    ''' Tick fields 1, 2 and 4 are bid, ask and last in the IB tick type numbering. The tick series
    ''' ignores other fields, while the option snapshot series passes every field on to OSM.
    ''' </summary>
    Public Sub tickPrice(tickerId As Integer, field As Integer, price As Double, attribs As TickAttrib) Implements EWrapper.tickPrice
        Post(Sub()
                 Select Case Series(tickerId)
                     Case ActiveTypes.AMTick
                         If rTM Is Nothing Then Exit Sub
                         Select Case field
                             Case 1 : rTM.UpdateBid(tickerId, price)
                             Case 2 : rTM.UpdateAsk(tickerId, price)
                             Case 4 : rTM.UpdateTickPrice(tickerId, price)
                         End Select
                     Case ActiveTypes.AMOptionSnap
                         AppCommon.OSM.UpdatePrice(tickerId, field, price)
                 End Select
             End Sub)
    End Sub

    Public Sub tickSize(tickerId As Integer, field As Integer, size As Decimal) Implements EWrapper.tickSize
        ' Sizes are kept only for option snapshots; stock tick sizes are dropped.
        Post(Sub() If Series(tickerId) = ActiveTypes.AMOptionSnap Then AppCommon.OSM.UpdateSize(tickerId, field, size))
    End Sub

    ''' <summary>
    ''' Only field 48 (RT_VOLUME) has receivers.
    ''' </summary>
    Public Sub tickString(tickerId As Integer, field As Integer, value As String) Implements EWrapper.tickString
        ' Checked before posting, so other tick strings are never queued on the UI thread.
        If field <> 48 Then Exit Sub
        Post(Sub()
                 Select Case Series(tickerId)
                     Case ActiveTypes.AMTick
                         If rTM IsNot Nothing Then rTM.UpdateTickComplete(tickerId, value)
                     Case ActiveTypes.AMOptionSnap
                         AppCommon.OSM.UpdateTickVolume(tickerId, value)
                 End Select
             End Sub)
    End Sub

    Public Sub tickGeneric(tickerId As Integer, field As Integer, value As Double) Implements EWrapper.tickGeneric
        ' Generic ticks share OSM.UpdatePrice with price ticks, told apart there by field number.
        Post(Sub() If Series(tickerId) = ActiveTypes.AMOptionSnap Then AppCommon.OSM.UpdatePrice(tickerId, field, value))
    End Sub

    Public Sub tickOptionComputation(tickerId As Integer, field As Integer, tickAttrib As Integer, impliedVolatility As Double, delta As Double, optPrice As Double, pvDividend As Double, gamma As Double, vega As Double, theta As Double, undPrice As Double) Implements EWrapper.tickOptionComputation
        ' Only delta and implied volatility are passed on; the other greeks and the underlying
        ' price are dropped.
        Post(Sub() If Series(tickerId) = ActiveTypes.AMOptionSnap Then AppCommon.OSM.UpdateGreeks(tickerId, delta, impliedVolatility))
    End Sub

    Public Sub historicalData(reqId As Integer, bar As Bar) Implements EWrapper.historicalData
        Post(Sub()
                 If Series(reqId) = ActiveTypes.AMHistory AndAlso rHM IsNot Nothing Then
                     ' Prices are narrowed to Single and volume to Integer. A volume outside the
                     ' Integer range throws, and Run swallows it, so that bar is lost.
                     rHM.UpdateStockWithHistoryBar(reqId, bar.Time, CSng(bar.Open), CSng(bar.High), CSng(bar.Low), CSng(bar.Close), CInt(bar.Volume))
                 End If
             End Sub)
    End Sub

    Public Sub historicalDataEnd(reqId As Integer, start As String, [end] As String) Implements EWrapper.historicalDataEnd
        ' Marks the end of one history request in the history manager.
        Post(Sub() If Series(reqId) = ActiveTypes.AMHistory AndAlso rHM IsNot Nothing Then rHM.HistoryCameIn(reqId))
    End Sub

    Public Sub realtimeBar(reqId As Integer, time As Long, open As Double, high As Double, low As Double, close As Double, volume As Decimal, wap As Decimal, count As Integer) Implements EWrapper.realtimeBar
        Post(Sub()
                 If Series(reqId) = ActiveTypes.AMRTB AndAlso rBM IsNot Nothing Then
                     ' WAP and trade count are dropped.
                     rBM.UpdateRealTimeBars(reqId, time, CSng(open), CSng(high), CSng(low), CSng(close), CInt(volume))
                 End If
             End Sub)
    End Sub

    ''' <summary>
    ''' SCM tells stock (Mod 5) from option (Mod 6) details itself.
    ''' </summary>
    Public Sub contractDetails(reqId As Integer, contractDetails As ContractDetails) Implements EWrapper.contractDetails
        Post(Sub()
                 If Series(reqId) = ActiveTypes.AMStockConID OrElse Series(reqId) = ActiveTypes.AMOptionConID Then
                     ' Only the Contract part of the details is passed on.
                     AppCommon.SCM.GotContractDetails(reqId, contractDetails.Contract)
                 End If
             End Sub)
    End Sub

    ''' <summary>
    ''' Nothing is done at the end; SCM handles each detail as it arrives.
    ''' </summary>
    Public Sub contractDetailsEnd(reqId As Integer) Implements EWrapper.contractDetailsEnd
    End Sub

    Public Sub securityDefinitionOptionParameter(reqId As Integer, exchange As String, underlyingConId As Integer, tradingClass As String, multiplier As String, expirations As HashSet(Of String), strikes As HashSet(Of Double)) Implements EWrapper.securityDefinitionOptionParameter
        Post(Sub()
                 If Series(reqId) = ActiveTypes.AMOptionList Then
                     ' Each exchange row arrives as its own callback, so OLM may get several calls
                     ' for one reqId.
                     AppCommon.OLM.GotOptList(reqId, New SecurityDefinitionOptionParameterEventArgs With {
                        .reqId = reqId, .exchange = exchange, .underlyingConId = underlyingConId, .tradingClass = tradingClass,
                        .multiplier = multiplier, .expirations = expirations, .strikes = strikes})
                 End If
             End Sub)
    End Sub

    Public Sub securityDefinitionOptionParameterEnd(reqId As Integer) Implements EWrapper.securityDefinitionOptionParameterEnd
    End Sub

    Public Sub openOrder(orderId As Integer, contract As Contract, order As Order, orderState As OrderState) Implements EWrapper.openOrder
        ' Orders are routed without looking at the id series; orderId is not passed, and IBOM uses
        ' the order object.
        Post(Sub() AppCommon.IBOM.AddOpenOrder(order, contract, orderState))
    End Sub

    Public Sub openOrderEnd() Implements EWrapper.openOrderEnd
    End Sub

    Public Sub orderStatus(orderId As Integer, status As String, filled As Decimal, remaining As Decimal, avgFillPrice As Double, permId As Integer, parentId As Integer, lastFillPrice As Double, clientId As Integer, whyHeld As String, mktCapPrice As Double) Implements EWrapper.orderStatus
        ' permId, parentId, clientId and mktCapPrice are dropped.
        Post(Sub() AppCommon.IBOM.OrderStatusUpdate(orderId, status, filled, remaining, avgFillPrice, lastFillPrice, whyHeld))
    End Sub

    Public Sub position(account As String, contract As Contract, pos As Decimal, avgCost As Double) Implements EWrapper.position
        ' Positions and positionEnd are posted through the same queue, so ProcessingDone runs
        ' after every position that came before it.
        Post(Sub() AppCommon.IBPM.Process(New PositionEventArgs With {.account = account, .contract = contract, .pos = pos, .avgCost = avgCost}))
    End Sub

    Public Sub positionEnd() Implements EWrapper.positionEnd
        Post(Sub() AppCommon.IBPM.ProcessingDone())
    End Sub

    Public Sub managedAccounts(accountsList As String) Implements EWrapper.managedAccounts
        ' Routed without a request id check; IBAM replaces its account list on each reply.
        Post(Sub() AppCommon.IBAM.ManagedAccounts(New ManagedAccountsEventArgs With {.accountsList = accountsList}))
    End Sub

    Public Sub updateAccountValue(key As String, value As String, currency As String, accountName As String) Implements EWrapper.updateAccountValue
        ' IBAM keeps only the keys and account it wants.
        Post(Sub() AppCommon.IBAM.UpdateAccountValue(New UpdateAccountValueEventArgs With {.key = key, .value = value, .currency = currency, .accountName = accountName}))
    End Sub

    Public Sub updatePortfolio(contract As Contract, position As Decimal, marketPrice As Double, marketValue As Double, averageCost As Double, unrealizedPNL As Double, realizedPNL As Double, accountName As String) Implements EWrapper.updatePortfolio
        ' Goes through IBAM, which hands it on to IBPM.
        Post(Sub() AppCommon.IBAM.UpdatePortfolio(contract, position, marketPrice, marketValue, averageCost, unrealizedPNL, realizedPNL, accountName))
    End Sub

    ''' <summary>
    ''' Account time and download end are not used.
    ''' </summary>
    Public Sub updateAccountTime(timestamp As String) Implements EWrapper.updateAccountTime
    End Sub

    Public Sub accountDownloadEnd(account As String) Implements EWrapper.accountDownloadEnd
    End Sub

    Public Sub accountSummary(reqId As Integer, account As String, tag As String, value As String, currency As String) Implements EWrapper.accountSummary
        ' Every summary row is passed on; IBAM filters by its own cash request id.
        Post(Sub() AppCommon.IBAM.AccountSummary(New AccountSummaryEventArgs With {.reqId = reqId, .account = account, .tag = tag, .value = value, .currency = currency}))
    End Sub

    Public Sub accountSummaryEnd(reqId As Integer) Implements EWrapper.accountSummaryEnd
        ' IBAM cancels the summary here when the id is its cash id, which lets the same id be
        ' asked again.
        Post(Sub() AppCommon.IBAM.AccountSummaryEnd(reqId))
    End Sub
#End Region
End Class
End Namespace
