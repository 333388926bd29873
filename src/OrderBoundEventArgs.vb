' Plain event payloads that carry order-binding and order-status values; both classes hold
' properties only.
Namespace IB_Data_Feed
Friend Class OrderBoundEventArgs
    Public Property orderId As Long
    Public Property apiClientId As Integer
    Public Property apiOrderId As Integer
End Class

''' <summary>
''' Status update for one order, with fill quantities held as Decimal and prices as Double.
''' </summary>
Friend Class OrderStatusEventArgs
    Public Property orderId As Integer
    Public Property status As String
    Public Property filled As Decimal
    Public Property remaining As Decimal
    Public Property avgFillPrice As Double
    Public Property permId As Integer
    Public Property parentId As Integer
    Public Property lastFillPrice As Double
    Public Property clientId As Integer
    Public Property whyHeld As String
    Public Property mktCapPrice As Double
End Class
End Namespace
