' Bundles an order identifier with IBApi contract, order and order state objects, each Nothing
' until assigned.
Namespace IB_Data_Feed
Friend Class OpenOrderEventArgs

    Public Property orderId As Integer
    Public Property contract As IBApi.Contract
    Public Property order As IBApi.Order
    Public Property orderState As IBApi.OrderState

End Class
End Namespace
