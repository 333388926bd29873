' Plain data holder for one named auto trader's settings, with no behavior.
Namespace IB_Data_Feed
Public Class AutoTrader
    Public ATName As String
    Public Active As Boolean

    Public Delta As Integer
    Public SecondsMax As Integer
    Public TakeProfit As Integer

End Class
End Namespace
