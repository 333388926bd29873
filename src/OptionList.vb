' Builds and tracks an option chain for one stock in up to two expiry blocks. GotExpiry and
' GotStrikes store the expiries and strikes that BuildLists reads. BuildLists then queues call and
' put contracts around StockBasePrice for each block in OptReq. RequestOptions sends one block per
' call through AppCommon.OLM. Each GotContractDetails reply adds an OptionInfo to Options and sets
' NeedsSummary, and once every block has been requested the summary sorts Options into per-block
' Calls and Puts. BuildSmallCollections fills a second instance with only the options of a full
' instance that lie near a given price.
Option Explicit On

Imports IBApi

Namespace IB_Data_Feed
Friend Class OptionList
    ''' <summary>
    ''' Arrays declared with this bound have indexes 0 to 2, but GotExpiry and ResetCollections only
    ''' fill indexes 0 and 1.
    ''' </summary>
    Friend Const MaxOptionBlocks As Integer = 2
    ''' <summary>
    ''' Per-block options received, keyed by two-decimal strike text and filled by
    ''' SummarizeIntoBlocks.
    ''' </summary>
    Friend Calls(MaxOptionBlocks) As Collection
    Friend Puts(MaxOptionBlocks) As Collection
    ''' <summary>
    ''' Contracts that BuildLists queues for each block; RequestOptions empties a block once it has
    ''' been sent.
    ''' </summary>
    Friend OptReq(MaxOptionBlocks) As Collection
    ''' <summary>
    ''' Strike-ordered views of Calls and Puts, rebuilt by BuildCollections whenever their count
    ''' differs from the source collection.
    ''' </summary>
    Friend SortedCalls(MaxOptionBlocks) As SortedList(Of Single, OptionInfo)
    Friend SortedPuts(MaxOptionBlocks) As SortedList(Of Single, OptionInfo)
    Friend ExpiryBlocks(MaxOptionBlocks) As Date
    ''' <summary>
    ''' Days from today to each block's expiry; -1 marks an unused block after ResetCollections.
    ''' </summary>
    Friend ExpiryBlockDays(MaxOptionBlocks) As Integer
    Friend HighestOptionBlock As Integer = 0
    Friend StrikeStrings As Generic.List(Of String)
    Friend NeedsBlocksBuilt As Boolean = False
    ''' <summary>
    ''' The constructor's ResetCollections sets this to 0, BuildLists sets it to 0 again, and
    ''' RequestOptions advances it by one per call.
    ''' </summary>
    Private NextBlockToRequest As Integer = 99
    Friend MaxBlocks As Integer
    Friend NeedsSummary As Boolean = False
    Friend Completed As Boolean = False
    ''' <summary>
    ''' Largest days-to-expiry among the requested blocks; SummarizeList compares it with
    ''' AppCommon.OptionRolloverDays to set Completed.
    ''' </summary>
    Friend HighestExpiryDays As Integer = -1
    Friend TargetMaxDate As Date
    Private SortedExpiryDates As Generic.SortedList(Of String, Date)
    ''' <summary>
    ''' Maps days-to-expiry, as text, to a block index, so that SummarizeIntoBlocks can place each
    ''' option.
    ''' </summary>
    Friend DaysForBlock As Collection
    Friend SortedStrikes As Generic.SortedList(Of Single, Single)
    ''' <summary>
    ''' Maps two-decimal strike text to that strike's position in SortedStrikes.
    ''' </summary>
    Friend StrikeIndex As Collection
    ''' <summary>
    ''' Full strike set from GotStrikes, kept because SummarizeIntoBlocks replaces SortedStrikes
    ''' with only the strikes of received options.
    ''' </summary>
    Private OriginalSortedStrikes As Generic.SortedList(Of Single, Single)
    Friend OriginalStrikeIndex As Collection
    Friend StockCode As String
    Friend Options As Collection
    Friend StockBasePrice As Single = 0
    Friend OptListReqID As Integer = 0
    ''' <summary>
    ''' Number of strikes that BuildLists requests on each side of the base strike.
    ''' </summary>
    Const UpDownReq As Integer = 10
    ''' <summary>
    ''' Fixed when the instance is created; serves as the expiry cutoff and as the reset value of
    ''' ExpiryBlocks.
    ''' </summary>
    Private ReadOnly Yesterday As Date = Today.AddDays(-1)

    ''' <summary>
    ''' Reads SortedExpiryDates, SortedStrikes and StockBasePrice, fills OptReq for each block, and
    ''' makes RequestOptions start again at block 0.
    ''' </summary>
    Friend Sub BuildLists()
        On Error Resume Next
        Dim n As Integer
        Dim intBlock As Integer
        Dim SortedList As Generic.SortedList(Of Single, Single)
        Dim ExpiryString As String
        Dim StrikeItem As Single
        Dim ExpiryDate As Date
        Dim LatestBlockDate As Date

        ' SPX, whether set by mode or by stock code, gets a single block.
        If AppCommon.RM.SPXMode Then
            MaxBlocks = 1
        Else
            If StockCode = "SPX" Then
                MaxBlocks = 1
            Else
                ' Otherwise MaxBlocks counts expiries up to 35 days ahead. For example, expiries
                ' 3, 10 and 40 days out stop the loop at N = 2 and give MaxBlocks = 2. If no
                ' expiry is past the target, all of them are used.
                TargetMaxDate = Today.AddDays(35)

                ' SortedExpiryDates holds at most MaxOptionBlocks entries, so MaxBlocks starts at
                ' that count; if the nearest expiry is already more than 35 days out, N is 0 and
                ' no block is built.
                MaxBlocks = SortedExpiryDates.Count
                For N = 0 To SortedExpiryDates.Count - 1
                    If SortedExpiryDates.Values(N) > TargetMaxDate Then
                        MaxBlocks = N
                        If MaxBlocks < 0 Then MaxBlocks = 0
                        If MaxBlocks > 3 Then
                            MaxBlocks = 3
                            Exit For
                        Else
                            Exit For
                        End If
                    End If
                Next
            End If
        End If

        For intBlock = 0 To MaxBlocks - 1
            Dim StrikeCode As String
            Dim n1 As Integer
            Dim intUpperStart As Integer
            Dim intStartOption As Integer
            Dim intEndOption As Integer
            Dim ContractCount As Integer
            Dim Options As Collection
            Dim Option1 As Contract
            Dim NewList As Collection

            ' Get base point for strikes from the strike list
            n1 = SortedStrikes.Count - 1
            ' n1 becomes the first strike above StockBasePrice, or the last strike when none is
            ' above. For strikes 90, 95, 100 and 105 and a base of 97, n1 is 2 (strike 100). The
            ' result doesn't depend on the block, so every block centres on the same strike.
            For N = 0 To SortedStrikes.Count - 1
                StrikeItem = SortedStrikes.Values(N)
                If StrikeItem > StockBasePrice Then
                    n1 = N
                    If n1 >= SortedStrikes.Count Then
                        n1 = SortedStrikes.Count - 1
                        Exit For
                    Else
                        Exit For
                    End If
                End If
            Next N
            SortedList = Nothing

            ' Block N takes the Nth-nearest expiry, which is passed to each contract in
            ' yyyyMMdd-HH:mm:ss form.
            ExpiryDate = SortedExpiryDates.Values(intBlock)
            LatestBlockDate = ExpiryDate
            ExpiryString = ExpiryDate.ToString("yyyyMMdd-HH:mm:ss")

            ContractCount = 0

            ' Build list of requested contracts
            intStartOption = n1 - UpDownReq
            If intStartOption < 0 Then intStartOption = 0
            intEndOption = n1
            NewList = New Collection
            Options = New Collection
            For N = intStartOption To intEndOption
                ' Two decimals with no grouping turn 100 into 100.00; with the right appended,
                ' this gives keys such as 100.00C and 100.00P, so each strike appears once per
                ' right.
                StrikeCode = FormatNumber(SortedStrikes.Values(N), 2, 0, 0, 0)
                Option1 = New Contract With {.Symbol = Replace(StockCode, ".", " "), .Strike = SortedStrikes.Values(N), .Right = "C", .Multiplier = "100", .Exchange = "SMART", .Currency = "USD", .IncludeExpired = False, .LastTradeDateOrContractMonth = ExpiryString, .SecType = "OPT"}
                ' SPX contracts are requested with trading class SPXW.
                If Option1.Symbol = "SPX" Then Option1.TradingClass = "SPXW"
                NewList.Add(Option1, StrikeCode + Option1.Right)
                Option1 = New Contract With {.Symbol = Replace(StockCode, ".", " "), .Strike = SortedStrikes.Values(N), .Right = "P", .Multiplier = "100", .Exchange = "SMART", .Currency = "USD", .IncludeExpired = False, .LastTradeDateOrContractMonth = ExpiryString, .SecType = "OPT"}
                If Option1.Symbol = "SPX" Then Option1.TradingClass = "SPXW"
                NewList.Add(Option1, StrikeCode + Option1.Right)
            Next N

            ' The upper pass adds up to UpDownReq strikes above the base, clamped at the last
            ' strike, so a block holds at most 21 strikes and 42 contracts.
            intUpperStart = n1 + 1
            If intUpperStart < SortedStrikes.Count Then
                intEndOption = n1 + UpDownReq
                If intEndOption >= SortedStrikes.Count Then
                    intEndOption = SortedStrikes.Count - 1
                End If
                For N = intUpperStart To intEndOption
                    StrikeCode = FormatNumber(SortedStrikes.Values(N), 2, 0, 0, 0)
                    Option1 = New Contract With {.Symbol = Replace(StockCode, ".", " "), .Strike = SortedStrikes.Values(N), .Right = "C", .Multiplier = "100", .Exchange = "SMART", .Currency = "USD", .IncludeExpired = False, .LastTradeDateOrContractMonth = ExpiryString, .SecType = "OPT"}
                    If Option1.Symbol = "SPX" Then Option1.TradingClass = "SPXW"
                    NewList.Add(Option1, StrikeCode + Option1.Right)
                    Option1 = New Contract With {.Symbol = Replace(StockCode, ".", " "), .Strike = SortedStrikes.Values(N), .Right = "P", .Multiplier = "100", .Exchange = "SMART", .Currency = "USD", .IncludeExpired = False, .LastTradeDateOrContractMonth = ExpiryString, .SecType = "OPT"}
                    If Option1.Symbol = "SPX" Then Option1.TradingClass = "SPXW"
                    NewList.Add(Option1, StrikeCode + Option1.Right)
                Next N
            End If
            OptReq(intBlock) = NewList
        Next intBlock

        NextBlockToRequest = 0
        NeedsBlocksBuilt = False
    End Sub

    ''' <summary>
    ''' Restores the full strike set from GotStrikes before rebuilding the requests, because an
    ''' earlier summary may have narrowed SortedStrikes to the strikes received.
    ''' </summary>
    Friend Sub RebuildLists()
        On Error Resume Next

        SortedStrikes = New Generic.SortedList(Of Single, Single)
        For Each strike As Single In OriginalSortedStrikes.Values
            SortedStrikes.Add(strike, strike)
        Next

        StrikeIndex = New Collection
        For N As Integer = 0 To SortedStrikes.Count - 1
            StrikeIndex.Add(N, FormatNumber(SortedStrikes.Values(N), 2, 0, 0, 0))
        Next

        BuildLists()
    End Sub

    ''' <summary>
    ''' Sends the queued contracts of the next block and returns how many were sent. A return of 0
    ''' can mean an empty block as well as the end. Once every block has been passed, it runs any
    ''' pending summary with notification instead.
    ''' </summary>
    Friend Function RequestOptions() As Integer
        On Error Resume Next

        'look in optreq(index) collection for requests for specific block

        Dim Req As Collection
        Dim intBlock As Integer = 0
        Dim intCount As Integer

        If NextBlockToRequest >= MaxBlocks Then
            If NeedsSummary Then SummarizeList(True)
            Return 0
        End If

        Req = New Collection
        intBlock = NextBlockToRequest
        NextBlockToRequest += 1

        ' The contracts are copied out and the block's queue is replaced, so a block is not sent a
        ' second time.
        If OptReq(intBlock).Count > 0 Then
            For Each ReqContract As Contract In OptReq(intBlock)
                Req.Add(ReqContract)
            Next

            OptReq(intBlock) = New Collection

            intCount = Req.Count
            If intCount > 0 Then
                AppCommon.OLM.RequestOptionContracts(Req)
                ' Keeps the furthest expiry days requested so far, which SummarizeList checks
                ' against the rollover day.
                If HighestExpiryDays < ExpiryBlockDays(intBlock) Then HighestExpiryDays = ExpiryBlockDays(intBlock)
            End If
        End If

        Return intCount
    End Function

    ''' <summary>
    ''' Rebuilds the block lists and marks Completed once the requested expiries reach the
    ''' rollover day. Open screens are told only when bNotify is set and this is the current
    ''' stock.
    ''' </summary>
    Friend Sub SummarizeList(bNotify As Boolean)

        On Error Resume Next
        ' Cleared first, so a later RequestOptions past the last block only summarizes again after
        ' GotContractDetails sets it once more.
        NeedsSummary = False

        SummarizeIntoBlocks()

        If HighestExpiryDays >= AppCommon.OptionRolloverDays Then Completed = True

        ' Screens are refreshed only for the stock currently shown, and each screen only when it
        ' is visible.
        If AppCommon.CurrentStockCode = StockCode Then
            If bNotify Then
                If AppCommon.FastTradeVisible Then FastTrade.ChangedOptionSummary(StockCode)
                If AppCommon.FastSimTradeVisible Then FastSimTrade.ChangedOptionSummary(StockCode)
                If AppCommon.OptionListVisible Then frmOptionList.ChangedOptionSummary(StockCode)
                If AppCommon.OptionTabsVisible Then frmOptionTabs.ChangedOptionSummary(StockCode)
                If AppCommon.OptionQuadVisible Then frmOptionQuad.ChangedOptionSummary(StockCode)
                If AppCommon.BidAskVisible Then frmAsk.ChangedOptionSummary(StockCode)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Only a zero vintDays is tested; any other value falls through to the block-0 test. With
    ''' vintDays 5, ExpiryBlockDays(0) of 0 and MaxBlocks 2, the result is 1, which skips a block
    ''' expiring today; otherwise the result is 0.
    ''' </summary>
    Friend Function DetermineBlockNumber(vintDays As Integer) As Integer
        On Error Resume Next

        If vintDays = 0 Then Return 0

        If ExpiryBlockDays(0) = 0 Then

            If MaxBlocks > 1 Then
                Return 1
            Else
                Return 0
            End If

        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Places every received option in its expiry's block, refreshes the sorted views, and replaces
    ''' SortedStrikes and StrikeIndex with the strikes actually received.
    ''' </summary>
    Private Sub SummarizeIntoBlocks()
        On Error Resume Next

        Dim DaysToExpire As Integer
        Dim NewArrayEnd As Integer = 8 * 30
        Dim NewExpiryDates(NewArrayEnd) As Date
        Dim intBlock As Integer
        Dim Opt As OptionInfo
        Dim n As Integer
        Dim Strike As Single
        Dim WorkStrike As String
        Dim LastTradeDate As Date = Today.AddDays(-1)

        StrikeStrings = New Generic.List(Of String)

        For n = 1 To Options.Count
            Opt = Options.Item(n)
            ' Days are counted from today's date; already expired options give a negative count
            ' and are skipped.
            DaysToExpire = CInt((Opt.ExpiryDate - Today.Date).TotalDays)
            If DaysToExpire >= 0 Then
                ' Set to -1 before the lookup because an unknown day count raises an error that On
                ' Error Resume Next skips. That leaves -1, so the option goes into no block.
                intBlock = -1
                intBlock = CInt(DaysForBlock.Item(DaysToExpire.ToString))
                If intBlock >= 0 Then
                    Opt.StrikeString = FormatNumber(Opt.Strike, 2, 0, 0, 0)
                    If Not StrikeStrings.Contains(Opt.StrikeString) Then StrikeStrings.Add(Opt.StrikeString)
                    If Opt.IsCall Then
                        ' Calls and Puts aren't cleared between summaries. Adding an option whose
                        ' strike key is already in the block raises an error that is skipped, so a
                        ' repeated summary doesn't duplicate entries.
                        Calls(intBlock).Add(Opt, Opt.StrikeString)
                    Else
                        Puts(intBlock).Add(Opt, Opt.StrikeString)
                    End If
                End If
            End If
        Next

        For n = 0 To MaxBlocks - 1
            BuildCollections(n)
        Next


        ' Rebuilt from the distinct strike strings collected above, so SortedStrikes now holds
        ' only the strikes of received options.
        SortedStrikes = New Generic.SortedList(Of Single, Single)

        For Each WorkStrike In StrikeStrings
            If Single.TryParse(WorkStrike, Strike) Then
                SortedStrikes.Add(Strike, Strike)
            End If
        Next

        StrikeIndex = New Collection
        For n = 0 To SortedStrikes.Count - 1
            StrikeIndex.Add(n, FormatNumber(SortedStrikes.Values(n), 2, 0, 0, 0))
        Next

    End Sub

    ''' <summary>
    ''' Turns one contract-details reply into an OptionInfo keyed by LocalSymbol; a later reply with
    ''' the same LocalSymbol fails to add and is skipped. Setting NeedsSummary lets RequestOptions
    ''' run the summary after the last block.
    ''' </summary>
    Friend Sub GotContractDetails(ReqID As Integer, c As IBApi.Contract)

        On Error Resume Next

        Dim Option1 As New OptionInfo
        With Option1
            .OptCode = c.LocalSymbol
            .ConId = c.ConId
            .Strike = c.Strike
            If c.Right = "C" Then .IsCall = True
            .Expiry = c.LastTradeDateOrContractMonth
            .ExpiryDate = AppCommon.ExpiryStringToDate(c.LastTradeDateOrContractMonth)
            .StrikeString = FormatNumber(c.Strike, 2, 0, 0, 0)
            .Strike = c.Strike
        End With
        Options.Add(Option1, Option1.OptCode)

        NeedsSummary = True

    End Sub

    ''' <summary>
    ''' Strikes of 0.01 or below are dropped, and each remaining strike is stored as a Single in
    ''' both the working list and the original list; values that collapse to the same Single fail to
    ''' add and are skipped.
    ''' </summary>
    Friend Sub GotStrikes(strikes As HashSet(Of Double))
        On Error Resume Next

        Dim Strike As Double

        SortedStrikes = New Generic.SortedList(Of Single, Single)
        OriginalSortedStrikes = New Generic.SortedList(Of Single, Single)
        For Each Strike In strikes
            If Strike > 0.01 Then
                FormatNumber(Strike, 2, 0, 0, 0)
                SortedStrikes.Add(CSng(Strike), CSng(Strike))
                OriginalSortedStrikes.Add(CSng(Strike), CSng(Strike))
            End If
        Next

        ' Both indexes map two-decimal strike text to a position; for strikes 90 and 95, 95.00
        ' maps to 1.
        StrikeIndex = New Collection
        OriginalStrikeIndex = New Collection
        For i As Integer = 0 To SortedStrikes.Count - 1
            StrikeIndex.Add(i, FormatNumber(SortedStrikes.Values(i), 2, 0, 0, 0))
            OriginalStrikeIndex.Add(i, FormatNumber(SortedStrikes.Values(i), 2, 0, 0, 0))
        Next

    End Sub

    ''' <summary>
    ''' Keeps the first MaxOptionBlocks expiries, in the order of their expiry strings, whose date
    ''' is after Yesterday, and records each block's date and days to expiry.
    ''' </summary>
    Friend Sub GotExpiry(expirations As HashSet(Of String))
        On Error Resume Next

        Dim ExpiryDate As Date
        Dim intBlock As Integer
        Dim ExpiryString As String
        Dim DaysToExpire As Integer

        intBlock = 0
        SortedExpiryDates = New Generic.SortedList(Of String, Date)
        DaysForBlock = New Collection

        Dim AllExpiryDates As New Generic.SortedList(Of String, Date)
        For Each ExpiryString In expirations
            ExpiryDate = AppCommon.ExpiryStringToDate(ExpiryString)
            ' Only dates after the creation day minus one pass, so any expiry dated today or later
            ' is kept.
            If ExpiryDate > Yesterday Then AllExpiryDates.Add(ExpiryString, ExpiryDate)
        Next

        For Each ExpiryString In AllExpiryDates.Keys
            ExpiryDate = AllExpiryDates(ExpiryString)
            SortedExpiryDates.Add(ExpiryString, ExpiryDate)
            ExpiryBlocks(intBlock) = ExpiryDate
            DaysToExpire = CInt((ExpiryDate.Date - Today.Date).TotalDays)
            ExpiryBlockDays(intBlock) = DaysToExpire
            ' If two expiries had the same day count, this key would clash; the error is skipped
            ' and the earlier block keeps the key.
            DaysForBlock.Add(intBlock, DaysToExpire.ToString)
            intBlock += 1
            If intBlock >= MaxOptionBlocks Then Exit For
        Next
        ' With two expiries, HighestOptionBlock is 1 and HighestExpiryDays takes the days of block
        ' 1.
        HighestOptionBlock = SortedExpiryDates.Count - 1
        HighestExpiryDays = ExpiryBlockDays(HighestOptionBlock)

    End Sub

    ''' <summary>
    ''' Rebuilds one block's strike-ordered calls and puts; two options with the same Single strike
    ''' fail to add, and the first one stays.
    ''' </summary>
    Private Sub BuildCollections(vBlock As Integer)
        On Error Resume Next

        Dim Opt As OptionInfo
        Dim StrikePrice As Single

        SortedCalls(vBlock) = New SortedList(Of Single, OptionInfo)

        For Each Opt In Calls(vBlock)
            StrikePrice = Opt.Strike
            SortedCalls(vBlock).Add(StrikePrice, Opt)
        Next

        SortedPuts(vBlock) = New SortedList(Of Single, OptionInfo)

        For Each Opt In Puts(vBlock)
            StrikePrice = Opt.Strike
            SortedPuts(vBlock).Add(StrikePrice, Opt)
        Next

    End Sub

    ''' <summary>
    ''' Copies the block metadata from OLFull, then keeps only those OLFull options whose strike
    ''' lies within vintUpDown strikes either side of vsngPrice in both blocks. It then summarizes
    ''' them without notifying any screen.
    ''' </summary>
    Friend Sub BuildSmallCollections(ByRef OLFull As OptionList, vsngPrice As Single, vintUpDown As Integer)
        On Error Resume Next

        Dim Opt As OptionInfo
        Dim List As SortedList(Of Single, OptionInfo)
        Dim Index As Integer
        Dim LastIndex As Integer
        Dim UpperIndex As Integer
        Dim LowerIndex As Integer
        Dim HighOpt As OptionInfo
        Dim LowOpt As OptionInfo
        Dim PriceHigh As Single
        Dim PriceLow As Single

        StockCode = OLFull.StockCode
        ' Arrays are reference types, so these assignments make this instance share the
        ' ExpiryBlocks and ExpiryBlockDays arrays with OLFull.
        ExpiryBlocks = OLFull.ExpiryBlocks
        ExpiryBlockDays = OLFull.ExpiryBlockDays
        HighestOptionBlock = OLFull.HighestOptionBlock
        StrikeStrings = OLFull.StrikeStrings
        MaxBlocks = OLFull.MaxBlocks
        DaysForBlock = OLFull.DaysForBlock

        ' Without a usable price, only the metadata is copied and Options is left unchanged.
        If vsngPrice < 0.01 Then Exit Sub

        ' With Index 20 and vintUpDown 5, this range covers indexes 15 to 25 of block 0.
        List = OLFull.GetSortedCalls(0)
        Opt = FindNearestOption(List, vsngPrice)
        If IsNothing(Opt) = False Then
            With List
                Index = .IndexOfKey(Opt.Strike)
                If Index + vintUpDown >= .Count Then
                    UpperIndex = .Count - 1
                Else
                    UpperIndex = Index + vintUpDown
                End If
                HighOpt = .Values(UpperIndex)
                PriceHigh = HighOpt.Strike
                ' The lower index is clamped to 0; with Index 2 and vintUpDown 5, it becomes 0.
                If Index - vintUpDown < 1 Then
                    LowerIndex = 0
                Else
                    LowerIndex = Index - vintUpDown
                End If
                LowOpt = .Values(LowerIndex)
                PriceLow = LowOpt.Strike
            End With
        End If

        ' Block 1 can only narrow the range: PriceHigh drops to block 1's upper strike if that is
        ' lower, and PriceLow rises to its lower strike if that is higher. A block-0 range of 80
        ' to 120 and a block-1 range of 85 to 125 give 85 to 120.
        List = OLFull.GetSortedCalls(1)
        If List IsNot Nothing Then
            Opt = FindNearestOption(List, vsngPrice)
            If IsNothing(Opt) = False Then
                With List
                    Index = .IndexOfKey(Opt.Strike)
                    If Index + vintUpDown >= .Count Then
                        UpperIndex = .Count - 1
                    Else
                        UpperIndex = Index + vintUpDown
                    End If
                    HighOpt = .Values(UpperIndex)
                    If PriceHigh > HighOpt.Strike Then PriceHigh = HighOpt.Strike
                    If Index - vintUpDown < 1 Then
                        LowerIndex = 0
                    Else
                        LowerIndex = Index - vintUpDown
                    End If
                    LowOpt = .Values(LowerIndex)
                    If PriceLow < LowOpt.Strike Then PriceLow = LowOpt.Strike
                End With
            End If
        End If

        With OLFull
            For Each Opt In .Options
                ' Strikes equal to either bound are kept.
                If Opt.Strike < PriceLow Then Continue For
                If Opt.Strike > PriceHigh Then Continue For
                Options.Add(Opt, Opt.OptCode)
            Next
            HighestExpiryDays = .HighestExpiryDays
            For Index = 0 To HighestOptionBlock - 1
                ExpiryBlocks(Index) = .ExpiryBlocks(Index)
                ExpiryBlockDays(Index) = .ExpiryBlockDays(Index)
            Next

            SortedStrikes = New Generic.SortedList(Of Single, Single)
            For Each StrikePair As KeyValuePair(Of Single, Single) In .SortedStrikes
                SortedStrikes.Add(StrikePair.Key, StrikePair.Value)
            Next

            StrikeIndex = New Collection
            For N As Integer = 0 To SortedStrikes.Count - 1
                StrikeIndex.Add(N, FormatNumber(SortedStrikes.Values(N), 2, 0, 0, 0))
            Next
        End With

        ' Sorts the filtered options into this instance's blocks using the DaysForBlock taken from
        ' OLFull.
        SummarizeList(False)

    End Sub

    ''' <summary>
    ''' Returns the option at vsngPrice, or else the next strike above it, or the highest strike
    ''' when the price is above them all; returns Nothing for an empty list.
    ''' </summary>
    Friend Function FindNearestOption(ByRef list As SortedList(Of Single, OptionInfo), vsngPrice As Single) As OptionInfo
        'function to find the location of the array where the value is passed

        On Error Resume Next

        If list.Count > 0 Then
            Dim keys = list.Keys.ToList()

            Dim localIndex As Integer

            ' A miss returns the bitwise complement of the insertion point. For keys 95, 100 and
            ' 105, a price of 102 gives -3, which becomes index 2 (105); a price of 110 gives -4,
            ' which becomes 3 and is clamped to 2.
            localIndex = keys.BinarySearch(vsngPrice)
            If localIndex < 0 Then
                'not in list, return the next one above, or the highest when none is above
                Return list.Values(Math.Min(-1 - localIndex, list.Count - 1))
            End If
            Return list.Values(localIndex)
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Rebuilds the sorted view only when its count differs from Calls, so options added since the
    ''' last build are picked up when asked for.
    ''' </summary>
    Friend Function GetSortedCalls(vBlock As Integer) As SortedList(Of Single, OptionInfo)
        On Error Resume Next

        If SortedCalls(vBlock).Count <> Calls(vBlock).Count Then
            BuildCollections(vBlock)
        End If
        Return SortedCalls(vBlock)

    End Function

    Friend Function GetSortedPuts(vBlock As Integer) As SortedList(Of Single, OptionInfo)
        On Error Resume Next

        If SortedPuts(vBlock).Count <> Puts(vBlock).Count Then
            BuildCollections(vBlock)
        End If
        Return SortedPuts(vBlock)

    End Function

    ''' <summary>
    ''' vblnNew forces new shared collections; otherwise only missing ones are created. The
    ''' per-block loop covers indexes 0 and 1, setting dates to Yesterday and days to -1 to mark the
    ''' blocks as unused.
    ''' </summary>
    Private Sub ResetCollections(vblnNew As Boolean)
        On Error Resume Next
        Dim J As Integer

        OptListReqID = 0

        If vblnNew OrElse SortedExpiryDates Is Nothing Then SortedExpiryDates = New Generic.SortedList(Of String, Date)
        If vblnNew OrElse StrikeIndex Is Nothing Then StrikeIndex = New Collection
        If vblnNew OrElse DaysForBlock Is Nothing Then DaysForBlock = New Collection
        If vblnNew OrElse Options Is Nothing Then Options = New Collection

        HighestOptionBlock = -1
        HighestExpiryDays = -1
        Completed = False
        NeedsSummary = False
        NeedsBlocksBuilt = False
        NextBlockToRequest = 0
        For J = 0 To MaxOptionBlocks - 1
            ExpiryBlocks(J) = Yesterday
            ExpiryBlockDays(J) = -1
            OptReq(J) = New Collection
            Calls(J) = New Collection
            SortedCalls(J) = New Generic.SortedList(Of Single, OptionInfo)
            Puts(J) = New Collection
            SortedPuts(J) = New Generic.SortedList(Of Single, OptionInfo)
        Next

    End Sub

    Friend Sub RestartRequest()
        On Error Resume Next

    End Sub

    ''' <summary>
    ''' Resets first, so that every per-block collection exists before any reply arrives.
    ''' </summary>
    Sub New()
        On Error Resume Next
        ResetCollections(True)
    End Sub

End Class
End Namespace
