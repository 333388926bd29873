' Stands in for the IBApi client library: the data types the program reads and writes.
Namespace IBApi

    Public Class Contract
        Public Property ConId As Integer
        Public Property Symbol As String
        Public Property SecType As String
        Public Property LastTradeDateOrContractMonth As String
        Public Property Strike As Double
        Public Property Right As String
        Public Property Multiplier As String
        Public Property Exchange As String
        Public Property PrimaryExch As String
        Public Property Currency As String
        Public Property LocalSymbol As String
        Public Property TradingClass As String
        Public Property IncludeExpired As Boolean
    End Class

    Public Class Order
        Public Property OrderId As Integer
        Public Property Action As String
        Public Property TotalQuantity As Decimal
        Public Property OrderType As String
        Public Property LmtPrice As Double
        Public Property Tif As String
        Public Property Account As String
        Public Property FaProfile As String
        Public Property OutsideRth As Boolean
        Public Property Transmit As Boolean = True
    End Class

    Public Class ContractDetails
        Public Property Contract As New Contract
    End Class

    Public Class OrderState
        Public Property Status As String
    End Class

    ''' <summary>
    ''' Execution, CommissionReport, DeltaNeutralContract and TickAttrib have no members in this
    ''' stub, while the library classes carry fields such as TickAttrib's CanAutoExecute.
    ''' </summary>
    Public Class Execution
    End Class

    Public Class CommissionReport
    End Class

    Public Class DeltaNeutralContract
    End Class

    Public Class TickAttrib
    End Class

    Public Class TagValue
        Public Property Tag As String
        Public Property Value As String
    End Class

    Public Class Bar
        Public Property Time As String
        Public Property Open As Double
        Public Property High As Double
        Public Property Low As Double
        Public Property Close As Double
        Public Property Volume As Decimal
    End Class

End Namespace
