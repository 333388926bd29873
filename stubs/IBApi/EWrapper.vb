' Stands in for the IBApi client library: the callbacks the program's MainForm receives.
Namespace IBApi

    ''' <summary>
    ''' Only the callbacks this program uses are declared here, while the library's EWrapper
    ''' declares many more, such as execDetails and commissionReport.
    ''' </summary>
    Public Interface EWrapper
        Sub connectAck()
        Sub connectionClosed()
        Sub [error](e As Exception)
        Sub [error](str As String)
        Sub [error](id As Integer, errorCode As Integer, errorMsg As String, advancedOrderRejectJson As String)
        Sub nextValidId(orderId As Integer)
        Sub managedAccounts(accountsList As String)
        Sub currentTime(time As Long)
        Sub tickPrice(tickerId As Integer, field As Integer, price As Double, attribs As TickAttrib)
        Sub tickSize(tickerId As Integer, field As Integer, size As Decimal)
        Sub tickString(tickerId As Integer, field As Integer, value As String)
        Sub tickGeneric(tickerId As Integer, field As Integer, value As Double)
        Sub tickOptionComputation(tickerId As Integer, field As Integer, tickAttrib As Integer, impliedVolatility As Double, delta As Double, optPrice As Double, pvDividend As Double, gamma As Double, vega As Double, theta As Double, undPrice As Double)
        Sub historicalData(reqId As Integer, bar As Bar)
        Sub historicalDataEnd(reqId As Integer, start As String, [end] As String)
        Sub realtimeBar(reqId As Integer, time As Long, open As Double, high As Double, low As Double, close As Double, volume As Decimal, wap As Decimal, count As Integer)
        Sub contractDetails(reqId As Integer, contractDetails As ContractDetails)
        Sub contractDetailsEnd(reqId As Integer)
        Sub securityDefinitionOptionParameter(reqId As Integer, exchange As String, underlyingConId As Integer, tradingClass As String, multiplier As String, expirations As HashSet(Of String), strikes As HashSet(Of Double))
        Sub securityDefinitionOptionParameterEnd(reqId As Integer)
        Sub openOrder(orderId As Integer, contract As Contract, order As Order, orderState As OrderState)
        Sub openOrderEnd()
        Sub orderStatus(orderId As Integer, status As String, filled As Decimal, remaining As Decimal, avgFillPrice As Double, permId As Integer, parentId As Integer, lastFillPrice As Double, clientId As Integer, whyHeld As String, mktCapPrice As Double)
        Sub position(account As String, contract As Contract, pos As Decimal, avgCost As Double)
        Sub positionEnd()
        Sub updateAccountValue(key As String, value As String, currency As String, accountName As String)
        Sub updatePortfolio(contract As Contract, position As Decimal, marketPrice As Double, marketValue As Double, averageCost As Double, unrealizedPNL As Double, realizedPNL As Double, accountName As String)
        Sub updateAccountTime(timestamp As String)
        Sub accountDownloadEnd(account As String)
        Sub accountSummary(reqId As Integer, account As String, tag As String, value As String, currency As String)
        Sub accountSummaryEnd(reqId As Integer)
    End Interface

End Namespace
