' Plain data classes that carry the parameters of IBApi callbacks from the receiving code to its
' event handlers, one class per callback type. They hold no logic, no validation and no defaults
' beyond the language's own, so integers start at zero and strings, contracts and collections
' start as Nothing until the sender fills them. Being Friend, they are visible only inside this
' assembly.
Imports IBApi
Namespace IB_Data_Feed
Friend Class AccountDownloadEndEventArgs
    Public Property account As String
End Class

Friend Class AccountSummaryEndEventArgs
    Public Property reqId As Integer
End Class

Friend Class AccountSummaryEventArgs
    Public Property reqId As Integer
    Public Property account As String
    Public Property tag As String
    Public Property value As String
    Public Property currency As String
End Class

Friend Class AccountUpdateMultiEndEventArgs
    Public Property reqId As Integer
End Class

Friend Class AccountUpdateMultiEventArgs
    Public Property reqId As Integer
    Public Property account As String
    Public Property modelCode As String
    Public Property key As String
    Public Property value As String
    Public Property currency As String
End Class

Friend Class BondContractDetailsEventArgs
    Public Property reqId As Integer
    ''' <summary>
    ''' Written fully qualified, yet it names the same IBApi type that ContractDetailsEventArgs
    ''' reaches through the import.
    ''' </summary>
    Public Property contractDetails As IBApi.ContractDetails
End Class

Friend Class CommissionReportEventArgs
    Public Property commissionReport As CommissionReport

End Class

Friend Class ContractDetailsEndEventArgs
    Public Property reqId As Integer

End Class

Friend Class ContractDetailsEventArgs
    Public Property reqId As Integer
    Public Property contractDetails As ContractDetails

End Class

Friend Class CurrentTimeEventArgs
    Public Property time As Long
End Class

Friend Class DeltaNeutralValidationEventArgs
    Public Property reqId As Integer
    Public Property deltaNeutralContract As DeltaNeutralContract
End Class

Friend Class DisplayGroupListEventArgs
    Public Property reqId As Integer
    Public Property groups As String
End Class

Friend Class DisplayGroupUpdatedEventArgs
    Public Property reqId As Integer
    Public Property contractInfo As String
End Class

Friend Class ErrMsgEventArgs
    Public Property id As Integer
    Public Property errorCode As Integer
    Public Property errorMsg As String
    Public Property advancedOrderRejectJson As String

End Class

Friend Class ExecDetailsEndEventArgs
    Public Property reqId As Integer
End Class

Friend Class ExecDetailsEventArgs
    Public Property reqId As Integer
    Public Property contract As Contract
    Public Property execution As Execution
End Class

Friend Class FamilyCodesEventArgs
    ''' <summary>
    ''' Typed as the untyped Array base class, so a handler must cast each element to use it; it
    ''' stays Nothing until assigned.
    ''' </summary>
    Public Property familyCodes As Array
End Class

Friend Class FundamentalDataEventArgs
    Public Property reqId As Integer
    Public Property data As String
End Class

Friend Class HeadTimestampEventArgs
    ''' <summary>
    ''' Named requestId rather than reqId as in the other classes, so code that matches replies to
    ''' requests by id must use this name here.
    ''' </summary>
    Public Property requestId As Integer
    Public Property timeStamp As String
End Class
Friend Class PositionEventArgs
    Public Property account As String
    Public Property contract As Contract
    Public Property pos As Decimal
    Public Property avgCost As Double
End Class

Friend Class SecurityDefinitionOptionParameterEventArgs
    Public Property reqId As Integer
    Public Property exchange As String
    Public Property underlyingConId As Integer
    Public Property tradingClass As String
    Public Property multiplier As String
    ''' <summary>
    ''' These sets keep each expiration and strike only once and give no order, so a caller that
    ''' needs a sorted list must sort it.
    ''' </summary>
    Public Property expirations As HashSet(Of String)
    Public Property strikes As HashSet(Of Double)
End Class
End Namespace
