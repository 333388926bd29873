' Pairs a request identifier with an integer market data type; both default to zero.
Namespace IB_Data_Feed
Friend Class MarketDataTypeEventArgs

    Public Property reqId As Integer

    Public Property marketDataType As Integer

End Class
End Namespace
