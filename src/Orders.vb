' Records order and cancel events as tab-separated lines in a local file for chart markers, and
' keeps a snapshot of option positions built from position callbacks. Process stages each reported
' position in All, keyed by contract ID plus account. ProcessingDone then copies option positions
' with a cost above 0.01 into dataList, clears All and refreshes the visible forms, so it must
' follow a batch of Process calls. The exit, speech and subscription methods read dataList.
' AverageCost and ContractsHeld fall back to All when dataList yields nothing.
Imports IBApi

Namespace IB_Data_Feed
''' <summary>
''' Text builds up in Buffer and is appended to FilePath. Buffer is emptied only when a write
''' succeeds, so text from a failed write is retried on the next Add or Flush.
''' </summary>
Public Class OrdersOnCharts
    Friend FilePath As String = ""
    ''' <summary>
    ''' The header line sits in Buffer from the start, so the first successful write puts it at the
    ''' top of the file.
    ''' </summary>
    Private Buffer As String = "This file will be removed when the programs stop and is for the local chart markers only." & ControlChars.Lf
    Private Sub Add(ByVal vString As String)
        On Error Resume Next
        Buffer &= vString
        ' The True argument appends, and the whole Buffer is written, including text kept from
        ' earlier failed writes.
        My.Computer.FileSystem.WriteAllText(FilePath, Buffer, True)
        ' Under On Error Resume Next, Err.Number stays 0 only if the write succeeded. Otherwise
        ' the text stays buffered.
        If Err.Number = 0 Then Buffer = ""
    End Sub
    ''' <summary>
    ''' Builds a 13-field record with type flag "1". Unset elements stay Nothing and Join turns them
    ''' into empty fields, so every field keeps its position. A stock order, for example, leaves
    ''' fields 4 and 5 empty between SecType and the last tick price.
    ''' </summary>
    Friend Sub AddOrder(ByRef IBContract As IBApi.Contract, ByVal OrderInfo As IBApi.Order, OptInfo As OptionInfo)
        On Error Resume Next
        Dim strarray(12) As String
        Dim strString As String

        With IBContract
            strarray(0) = "1" 'Flag that this is an order
            ' Spaces in the symbol become dots, so "BRK B" is written as "BRK.B".
            strarray(1) = Replace(.Symbol, " ", ".")
            strarray(2) = .LocalSymbol
            strarray(3) = .SecType
            strarray(6) = TM.LastTickPrice(.Symbol)
        End With
        With OrderInfo
            strarray(7) = .TotalQuantity.ToString
            strarray(8) = FormatNumber(.LmtPrice, 2)
            strarray(9) = .OrderId.ToString
            strarray(10) = .Action
        End With
        With OptInfo
            ' Expiry and strike are filled only for options. The call/put letter below is written
            ' for every order.
            If IBContract.SecType = "OPT" Then
                strarray(4) = .Expiry.ToString ' expiration date
                strarray(5) = FormatNumber(.Strike, 2)
            End If
            If .IsCall Then strarray(11) = "C" Else strarray(11) = "P"
        End With
        strarray(12) = MarketNow.ToLongTimeString

        strString = Join(strarray, ControlChars.Tab) & ControlChars.Lf
        Add(strString)
    End Sub
    ''' <summary>
    ''' A cancel record has three fields: flag "2", the order ID and the market time.
    ''' </summary>
    Friend Sub CancelOrder(OrderID As Integer)
        On Error Resume Next
        Add("2" & ControlChars.Tab & OrderID.ToString & ControlChars.Tab & MarketNow.ToLongTimeString & ControlChars.Lf)
    End Sub
    Friend Sub Delete()
        On Error Resume Next
        If Len(FilePath) = 0 Then Exit Sub
        My.Computer.FileSystem.DeleteFile(FilePath)
        ' Clearing the path makes a second Delete exit early. Buffer is left as it is.
        FilePath = ""
    End Sub
    Friend Sub Flush()
        On Error Resume Next
        If Len(Buffer) = 0 Then Exit Sub
        ' Adding an empty string makes Add retry writing the pending Buffer without adding new
        ' text.
        Add("")
    End Sub
End Class
Public Class PositionManager
    ''' <summary>
    ''' Staging map filled by Process during one batch of position reports and emptied by
    ''' ProcessingDone.
    ''' </summary>
    Public All As New Dictionary(Of String, OnePosition)
    ''' <summary>
    ''' Option positions kept from the last completed batch. The query, exit and speech methods read
    ''' from it.
    ''' </summary>
    Public dataList As New List(Of OnePosition)
    Public PMKeyNow As String ' passed in PositionEventArgs
    Public LastPMKey As String
    ''' <summary>
    ''' Returns the size-weighted average cost, or 0 when nothing is held. For example, 2 at 1.50
    ''' and 3 at 2.00 give (3.0 + 6.0) / 5 = 1.80. An empty Account matches every account.
    ''' </summary>
    Friend Function AverageCost(ByVal MyConID As Integer, Optional Account As String = "") As Double
        On Error Resume Next
        Dim AvgCost, TotalCost As Double
        Dim TotalSize As Integer
        For Each pos As OnePosition In dataList
            With pos
                If .ConID = MyConID Then
                    ' And binds tighter than Or, so this reads (Account given and equal) Or
                    ' Account empty.
                    If Len(Account) > 0 And Account = .account Or Account = "" Then
                        TotalSize += .pos
                        TotalCost += .avgCost * .pos
                    End If
                End If
            End With
        Next

        ' A nonzero net size from dataList returns here. Otherwise the staged All entries are
        ' tried, as they are between Process and ProcessingDone.
        If TotalSize <> 0 Then Return TotalCost / TotalSize

        For Each pos As OnePosition In All.Values
            With pos
                If .ConID = MyConID Then
                    If Len(Account) > 0 And Account = .account Or Account = "" Then
                        TotalSize += .pos
                        TotalCost += .avgCost * .pos
                    End If
                End If
            End With
        Next

        If TotalSize <> 0 Then AvgCost = TotalCost / TotalSize
        Return AvgCost
    End Function
    ''' <summary>
    ''' Sums the signed position sizes, so a long 3 and a short 1 in two accounts give 2. It uses
    ''' the same dataList-then-All fallback as AverageCost.
    ''' </summary>
    Friend Function ContractsHeld(ByVal MyConId As Integer, Optional Account As String = "") As Integer
        On Error Resume Next
        Dim TotalSize As Integer
        For Each pos As OnePosition In dataList
            With pos
                If .ConID = MyConId Then
                    If Len(Account) > 0 And Account = .account Or Account = "" Then TotalSize += .pos
                End If
            End With
        Next

        If TotalSize <> 0 Then Return TotalSize

        For Each pos As OnePosition In All.Values
            With pos
                If .ConID = MyConId Then
                    If Len(Account) > 0 And Account = .account Or Account = "" Then TotalSize += .pos
                End If
            End With
        Next

        Return TotalSize
    End Function
    ''' <summary>
    ''' Same as the ConID overload, but matches positions by the contract's LocalSymbol.
    ''' </summary>
    Friend Function ContractsHeld(ByVal OptCode As String, Optional Account As String = "") As Integer
        On Error Resume Next
        Dim TotalSize As Integer
        For Each pos As OnePosition In dataList
            With pos
                If .contract.LocalSymbol = OptCode Then
                    If Len(Account) > 0 And Account = .account Or Account = "" Then TotalSize += .pos
                End If
            End With
        Next

        If TotalSize <> 0 Then Return TotalSize

        For Each pos As OnePosition In All.Values
            With pos
                If .contract.LocalSymbol = OptCode Then
                    If Len(Account) > 0 And Account = .account Or Account = "" Then TotalSize += .pos
                End If
            End With
        Next

        Return TotalSize
    End Function
    ''' <summary>
    ''' For each option position with a known bid above 0.01, places an exit at that bid. Otherwise
    ''' it starts option tracking with StartOptionX and marks that a retry is needed. Non-option
    ''' positions are skipped.
    ''' </summary>
    Friend Sub ExitAllAtBid()
        On Error Resume Next
        Dim NewPrice As Double
        Dim ExitPlaced, GetPricePlaced As Boolean

        For Each pos As OnePosition In dataList
            With pos
                If .contract.SecType = "OPT" Then
                    If OSM.Tracking(.ConID) Then
                        NewPrice = OSM.GetBid(.ConID)
                        If NewPrice > 0.01 Then
                            ' FormatNumber returns text, and assigning it back to a Double rounds
                            ' the price to two decimals, so 1.236 becomes 1.24.
                            NewPrice = FormatNumber(NewPrice, 2)
                            IBOM.ExitAtPrice(pos, NewPrice)
                            ExitPlaced = True
                        Else
                            If AudioLogVisible Then
                                AudioMessage("Bid is unknown. Try again.")
                            End If
                            GetPricePlaced = True
                            OSM.StartOptionX(.contract.LocalSymbol, .contract.Symbol, False)
                        End If
                    Else
                        If AudioLogVisible Then
                            AudioMessage("Need to track the options. Try again.")
                        End If
                        GetPricePlaced = True
                        OSM.StartOptionX(.contract.LocalSymbol, .contract.Symbol, False)
                    End If
                End If
            End With
        Next
        ' "No positions to exit." is spoken only when no exit was placed and no retry is
        ' needed.
        If Not ExitPlaced Then
            If Not GetPricePlaced Then
                AudioMessage("No positions to exit.")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Works like ExitAllAtBid, but the exit price comes from OrderInfo.SetSellValues applied to
    ''' the tracked OptionPrice. Here GetPricePlaced is set only when the audio log is visible.
    ''' </summary>
    Friend Sub ExitAllAtRule()
        On Error Resume Next
        Dim NewPrice As Double
        Dim ExitPlaced, GetPricePlaced As Boolean

        For Each pos As OnePosition In dataList
            With pos
                If .contract.SecType = "OPT" Then
                    If OSM.Tracking(.ConID) Then
                        Dim friendlyPrice As OptionPrice = Nothing
                        friendlyPrice = OSM.Items(.ConID)
                        Dim oo As New OrderInfo With {.ConID = pos.ConID, .OPrice = friendlyPrice}
                        oo.SetSellValues()
                        NewPrice = oo.Price
                        If NewPrice > 0.01 Then
                            NewPrice = FormatNumber(NewPrice, 2)
                            IBOM.ExitAtPrice(pos, NewPrice)
                            ExitPlaced = True
                        Else
                            If AudioLogVisible Then
                                AudioMessage("Price is unknown. Try again.")
                                GetPricePlaced = True
                            End If
                            OSM.StartOptionX(.contract.LocalSymbol, .contract.Symbol, False)
                        End If
                    Else
                        If AudioLogVisible Then
                            AudioMessage("Need to track the options. Try again.")
                            GetPricePlaced = True
                        End If
                        OSM.StartOptionX(.contract.LocalSymbol, .contract.Symbol, False)
                    End If
                End If
            End With
        Next
        If Not ExitPlaced Then
            If Not GetPricePlaced Then
                AudioMessage("No positions to exit.")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Joins ConID and account with no separator, so 12345 and "U1" give "12345U1".
    ''' </summary>
    Friend Function ToKey(ByVal ConID As Integer, ByVal Account As String) As String
        Return ConID.ToString & Account
    End Function
    Friend Sub Process(ByRef e As PositionEventArgs)
        On Error Resume Next
        ' e.pos is converted to Int32 because OnePosition stores whole contract counts.
        Dim p As New OnePosition With {.ConID = e.contract.ConId,
                                       .contract = e.contract, .avgCost = e.avgCost, .account = e.account, .pos = Convert.ToInt32(e.pos)}
        PMKeyNow = ToKey(p.ConID, p.account)

        Dim OP As New OnePosition
        ' A repeated key updates the staged entry's cost and size in place. A new key stores p
        ' itself.
        If All.TryGetValue(PMKeyNow, OP) Then
            OP.avgCost = p.avgCost
            OP.pos = p.pos
        Else
            All.Add(PMKeyNow, p)
        End If
        ' This stamp reaches All only when p was newly added. When the key already existed, p is
        ' discarded and the stored entry keeps its old LastLiveTick.
        p.LastLiveTick = TickNow
    End Sub
    Friend Sub ProcessingDone()
        On Error Resume Next
        ' dataList is rebuilt from scratch each batch, so positions missing from this batch
        ' disappear.
        dataList.Clear()

        For Each p As OnePosition In All.Values
            If p.contract.SecType = "OPT" Then
                ' Only option positions with a cost above 0.01 are kept. Stocks and zero-cost
                ' entries are dropped.
                If p.avgCost > 0.01 Then
                    dataList.Add(p)
                End If
            End If
        Next ' It is our storage space for now

        ' All is emptied so the next batch of Process calls starts fresh. Until the next
        ' ProcessingDone, dataList alone holds the positions.
        All.Clear() ' Ready for the next time
        LastPMKey = ""
        PMKeyNow = ""

        If PositionsVisible Then frmPositions.ProcessingDone()
        If OptionTabsVisible Then frmOptionTabs.UpdatePositions()
        If FastTradeVisible Then FastTrade.UpdatePositions()
        PositionsRequested = False
        LastPositionFilled = MarketSeconds
    End Sub
    ''' <summary>
    ''' Builds a phrase such as "Positions: #SPY# 2 CALL. ". Any Right other than "C" is spoken as
    ''' PUT.
    ''' </summary>
    Friend Sub SpeakPositions()
        On Error Resume Next
        Dim m, SummaryText As String
        SummaryText = "Positions: "
        With dataList
            If .Count > 0 Then
                For Each pos As OnePosition In dataList
                    With pos
                        m = "#" & .contract.Symbol & "# " & .pos & " "
                        Select Case .contract.Right
                            Case "C" : SummaryText &= m & "CALL. "
                            Case Else : SummaryText &= m & "PUT. "
                        End Select
                    End With
                Next

            Else : SummaryText = "No positions."
            End If

            SendSpeech(SummaryText)
        End With
    End Sub
    Friend Sub SpeakProfits()
        On Error Resume Next
        Dim m, SummaryText As String
        SummaryText = "Potential: "
        With dataList
            If .Count > 0 Then
                If MarketOpen Then
                    For Each pos As OnePosition In dataList
                        With pos

                            m = "#" & .contract.Symbol & "# " & .pos & " "
                            Select Case .contract.Right
                                Case "C" : m &= "CALL "
                                Case Else : m &= "PUT "
                            End Select

                            If OSM.Tracking(.ConID) Then
                                ' The midpoint is scaled by 100 so it can be compared with
                                ' avgCost. For example, mid 1.50 gives 150, and with avgCost 120
                                ' and pos 2 the result is (150 − 120) × 2 = 60, spoken as "$60".
                                Dim DollarsNowSingle As Single = OSM.GetMidPoint(.ConID) * 100
                                Dim DollarsWhenFilled As Double = ((DollarsNowSingle - .avgCost) * .pos)
                                ' Both branches append the same text, so gains and losses read
                                ' alike apart from the sign.
                                If DollarsWhenFilled > 0 Then
                                    m &= ("$" & FormatNumber(DollarsWhenFilled, 0))
                                Else
                                    m &= ("$" & FormatNumber(DollarsWhenFilled, 0))
                                End If
                            Else
                                m &= "Needs tracking"
                            End If
                        End With
                        SummaryText &= m & ". "
                    Next
                Else : SummaryText = "Market Closed."
                End If
            Else : SummaryText = "No positions."
            End If

            SendSpeech(SummaryText)
        End With
    End Sub
    Friend Sub UpdatePortfolio(ByVal contract As IBApi.Contract, ByRef position As Decimal, ByRef marketPrice As Double, ByRef marketValue As Double, ByRef averageCost As Double, ByRef unrealizedPNL As Double, ByRef realizedPNL As Double, ByRef accountName As String)
    End Sub
    ''' <summary>
    ''' For each position not yet tracked, finds its OptionInfo by stock symbol and then by local
    ''' symbol in the option lists, and subscribes it. Positions whose stock or option is absent
    ''' from the lists are skipped.
    ''' </summary>
    Friend Sub UpdateSubscriptions()
        On Error Resume Next
        Dim strStock, strOptCode As String
        Dim OneOption As OptionInfo = Nothing
        For Each pos As OnePosition In dataList
            With pos
                If Not OSM.Tracking(.ConID) Then
                    strStock = pos.contract.Symbol
                    If Len(strStock) > 0 Then
                        If OLM.OptionLists.Contains(strStock) Then
                            Dim OneList As OptionList = OLM.OptionLists(strStock)
                            strOptCode = pos.contract.LocalSymbol
                            If OneList.Options.Contains(strOptCode) Then
                                OneOption = OneList.Options(strOptCode)
                                SubscribeOne(OneOption, strStock)
                            End If
                        End If
                    End If
                End If
            End With
        Next

        ' When PositionsHasContracts is set, OSM drops price items that are no longer needed.
        If PositionsHasContracts Then ' Remove the not-needed OptionPrices
            OSM.RemoveDormantPositions()
        End If
    End Sub
    ''' <summary>
    ''' Gets or creates the OptionPrice for this ConID under PositionsOFID and seeds it with the
    ''' cached option data, so it has values before live ticks arrive.
    ''' </summary>
    Private Sub SubscribeOne(ByVal o As OptionInfo, ByVal strStock As String)
        On Error Resume Next
        Dim MyPrice As OptionPrice = OSM.SetConIDItem(PositionsOFID, o.ConID)
        With MyPrice
            .LastPainted = TickNow
            .StockCode = strStock
            .OptCode = o.OptCode
            .ImpVol = o.ImpVol
            .Delta = o.Delta
            ' A delta of −0.45 gives a DeltaSimple of 45.
            .DeltaSimple = Math.Abs(.Delta * 100)
            ' A zero volume is not copied, so it cannot overwrite a volume already held.
            If o.VolumeToday > 0 Then .VolumeToday = o.VolumeToday
            .LowToday = o.LowToday
            .HighToday = o.HighToday
            .OInt = o.OInt
            .IsCall = o.IsCall
            ' LastGeneralData and LastGreekData are set to 1 only when the cached high or implied
            ' volatility is present.
            If o.HighToday > 0.005 Then
                .LastGeneralData = 1
            End If
            If o.ImpVol > 0.001 Then
                .LastGreekData = 1
            End If
        End With
    End Sub
    Friend Sub ClosingForm()
        On Error Resume Next
        OSM.RemovePositionAllItems()
    End Sub
End Class
''' <summary>
''' One position row. pos is a signed contract count and avgCost is the cost reported by the
''' position callback.
''' </summary>
Public Class OnePosition
    Public Property ConID() As Integer
    Public Property account As String
    Public Property contract As IBApi.Contract
    Public Property pos As Integer
    Public Property avgCost As Double
    Public Property LastLiveTick As Integer
End Class
''' <summary>
''' Groups an order with its contract and option details.
''' </summary>
Public Class AutomaticOrder
    Public Property IBOrder() As Order
    Public Property IBContract() As Contract
    Public Property OptInfo() As OptionInfo
End Class
End Namespace
