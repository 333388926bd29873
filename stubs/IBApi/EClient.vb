' Stands in for the IBApi client library: the request side (SKELETON - to be implemented).
Namespace IBApi

    Public Class EClient
        Protected wrapper As EWrapper

        Public Sub New(wrapper As EWrapper)
            Me.wrapper = wrapper
        End Sub

        Public ReadOnly Property ServerVersion As Integer
        Public Function IsConnected() As Boolean
            Return False
        End Function
        Public Sub eConnect(host As String, port As Integer, clientId As Integer) : End Sub
        Public Sub eDisconnect() : End Sub
        Public Sub reqCurrentTime() : End Sub
        Public Sub reqManagedAccts() : End Sub
        Public Sub reqPositions() : End Sub
        Public Sub reqIds(numIds As Integer) : End Sub
        Public Sub reqAutoOpenOrders(autoBind As Boolean) : End Sub
        Public Sub reqAllOpenOrders() : End Sub
        Public Sub reqAccountUpdates(subscribe As Boolean, acctCode As String) : End Sub
        Public Sub reqAccountSummary(reqId As Integer, group As String, tags As String) : End Sub
        Public Sub cancelAccountSummary(reqId As Integer) : End Sub
        Public Sub placeOrder(id As Integer, contract As Contract, order As Order) : End Sub
        Public Sub cancelOrder(orderId As Integer, manualOrderCancelTime As String) : End Sub
        Public Sub reqMktData(tickerId As Integer, contract As Contract, genericTickList As String, snapshot As Boolean, regulatorySnapshot As Boolean, mktDataOptions As List(Of TagValue)) : End Sub
        Public Sub cancelMktData(tickerId As Integer) : End Sub
        Public Sub reqRealTimeBars(tickerId As Integer, contract As Contract, barSize As Integer, whatToShow As String, useRTH As Boolean, realTimeBarsOptions As List(Of TagValue)) : End Sub
        Public Sub cancelRealTimeBars(tickerId As Integer) : End Sub
        Public Sub reqHistoricalData(tickerId As Integer, contract As Contract, endDateTime As String, durationStr As String, barSizeSetting As String, whatToShow As String, useRTH As Integer, formatDate As Integer, keepUpToDate As Boolean, chartOptions As List(Of TagValue)) : End Sub
        Public Sub cancelHistoricalData(reqId As Integer) : End Sub
        Public Sub reqContractDetails(reqId As Integer, contract As Contract) : End Sub
        Public Sub reqSecDefOptParams(reqId As Integer, underlyingSymbol As String, futFopExchange As String, underlyingSecType As String, underlyingConId As Integer) : End Sub
    End Class

    Public Class EClientSocket
        Inherits EClient
        Public Sub New(wrapper As EWrapper)
            MyBase.New(wrapper)
        End Sub
    End Class

End Namespace
