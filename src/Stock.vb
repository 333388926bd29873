' Keeps one symbol's intraday minute bars and sends its contract and option-list requests to TWS.
' UpdateWithRTB folds each real-time bar into the MarketBars element for its minute, then sets
' LastPrice and HasChanges, and enables the main form's price timer when this is the displayed
' stock. RequestStockCon first asks for contract details and registers the stock in
' SCM.StockReqIDs under the request ID. Once StockConID is known, the same call goes straight to
' RequestOptListStrikes, which hands the symbol to OLM. OneHBar is the plain
' open-high-low-close-volume record those elements hold.
Namespace IB_Data_Feed
Public Class Stock

    Private mstrCode As String
    Public Property Code() As String
        Get
            Return mstrCode
        End Get
        Set(Value As String)
            ' Stored trimmed and upper-cased, so " aapl " is held as "AAPL" and matches
            ' CurrentStockCode.
            mstrCode = Trim(UCase(Value))
        End Set
    End Property
    Public HistSlot As Integer

    ''' <summary>
    ''' Only elements 1 to 390 are filled, because UpdateWithRTB rejects index 0.
    ''' </summary>
    Public MarketBars(390) As OneHBar
    Friend ReqID As Integer

    Friend HasChanges As Boolean

    Friend LastRequestTime As DateTime = Now.AddMinutes(-99)
    Friend NextRequestAllowed As DateTime = LastRequestTime

    Friend ReloadCounter As Integer
    Friend LastPrice As Single

    Friend Function UpdateWithRTB(ByRef b1 As OneRTB) As Integer
        ' Updates this stock's Market Bars with one RTB
        ' from the TWS, gets populated with last close price and 
        ' initial opening prev close price

        Dim MinuteIndex As Integer = (b1.TimeSinceMidnight - 34141) \ 60
        ' For example, a TimeSinceMidnight of 34141 + 125 gives 125 \ 60 = 2, so the bar goes to
        ' element 2. An index outside 1 to 390 returns 0 and changes nothing.
        If MinuteIndex < 1 Or MinuteIndex > 390 Then Return 0
        Dim mb As OneHBar = MarketBars(MinuteIndex)
        If IsNothing(mb) Then
            mb = New OneHBar With {.Open = 0}
            MarketBars(MinuteIndex) = mb
        End If
        With mb
            ' An Open under 0.1 marks an empty minute, so the first RTB sets every field. Later
            ' RTBs only widen High and Low and add Volume: volumes of 300 then 200 leave 500.
            If .Open < 0.1 Then
                ' first bar
                .Open = b1.Open
                If .Open < 0.01 Then
                    .Open = b1.Close
                End If
                .High = b1.High
                .Low = b1.Low
                If .Low < 0.01 Then
                    ' TWS seems to report low prices on some stocks - use the close to work around
                    .Low = b1.Close
                End If
                .Volume = b1.Volume
            Else
                If .High < b1.High Then .High = b1.High
                If b1.Low >= 0.01 AndAlso .Low > b1.Low Then .Low = b1.Low
                .Volume += b1.Volume
            End If
            ' These checks keep Low and High bracketing both the Open and the latest Close,
            ' whatever the RTB reported.
            If .Open < .Low Then .Low = .Open
            If .Open > .High Then .High = .Open
            .Close = b1.Close
            If .Close < .Low Then .Low = .Close
            If .Close > .High Then .High = .Close
            .TimeSinceMidnight = b1.TimeSinceMidnight
        End With
        LastPrice = mb.Close
        If Code = CurrentStockCode Then frmMain.tmrLastPrice.Enabled = True ' immediate load
        HasChanges = True
        Return MinuteIndex
    End Function

    Friend StockReqID As Integer = -1
    Friend StockConID As Integer

    Friend Sub RequestStockCon(ReqID As Integer)
        ' Asks TWS to provide the contract ID for this stock
        ' Follow your own rules to decide whether never-seen-before stocks should be loaded
        On Error Resume Next
        If StockConID = 0 Then
            Dim Contract As New IBApi.Contract With {
                .Symbol = Replace(mstrCode, ".", " "),
                .Exchange = "SMART",
                .Currency = "USD",
                .PrimaryExch = "ISLAND",
                .SecType = "STK"}
            OptionListTargetMaxDate = Today.AddDays(30)
            ' SPX is requested as a CBOE index, and its option horizon narrows from 30 days to 7.
            If mstrCode = "SPX" Then
                Contract.SecType = "IND"
                Contract.Exchange = "CBOE"
                Contract.PrimaryExch = "CBOE"
                OptionListTargetMaxDate = Today.AddDays(7)
            End If
            Me.StockReqID = ReqID
            SCM.StockReqIDs.Add(ReqID, Me)
            IBTWS.reqContractDetails(StockReqID, Contract)
        Else
            ' already have the contract ID, ask for option list instead
            RequestOptListStrikes()
        End If
    End Sub

    Friend OptListReqID As Integer = -2
    Private ReadOnly OptListArrived As Boolean

    Friend GotOptions As Boolean
    Friend OptionListTargetMaxDate As DateTime

    Friend Sub RequestOptListStrikes()
        On Error Resume Next
        ' Not binds before Or, so in SPX mode only SPX requests its option list; otherwise every
        ' stock does.
        If Not RM.SPXMode Or Code = "SPX" Then
            OLM.RequestOptionList(Me.Code, StockConID)
        End If

    End Sub

    Private ReadOnly MaxBlocks As Integer

End Class
Public Class OneHBar
    Public Open As Single
    Public High As Single
    Public Low As Single
    Public Close As Single
    Public MarketMinute As Integer
    Public Volume As Integer
    Public TimeSinceMidnight As Integer
    Public LastStored As Integer

    Public Sub New()

    End Sub
End Class
End Namespace
