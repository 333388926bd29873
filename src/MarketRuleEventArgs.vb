' Holds a rule identifier with its price increments as an untyped System.Array.
Namespace IB_Data_Feed
Friend Class MarketRuleEventArgs

    Public Property marketRuleId As Integer

    Public Property priceIncrements As System.Array

End Class
End Namespace
