' Tracks streaming tick subscriptions for a set of symbols and mirrors each symbol's last price
' into a shared-memory block. Add gives each new code a request ID and records it in both Items
' and ReqIDs. It then subscribes through RequestMarketData and claims a slot with GetSlot. The
' update methods map an incoming ReqID back to its OneTick; when the price moves they write it
' with WritePrice and bump the cycle byte. Slot n owns BlockSize bytes starting at memBase + (n -
' 1) * BlockSize, and slot 0 means nothing is written. MonitorTickSubscription and RenewRequest
' replace subscriptions that have gone quiet.
Namespace IB_Data_Feed
Class StockTickManager
    Friend sm As SharedMem
    Friend memBase As Integer
    Friend MaxStocks As Integer = 100
    Private NextSlot As Integer = 1
    Private ReadOnly mstrPad As String

    ''' <summary>
    ''' Items is keyed by code and ReqIDs by the request ID's decimal string, so an incoming ReqID
    ''' resolves to a code and then to its OneTick.
    ''' </summary>
    Friend Items As New Collection
    Friend ReqIDs As New Collection
    Private ReadOnly BlockSize As Integer = 11

    Private _NextID As Integer = 701
    Private Function GetNextID() As Integer
        ' IDs step by 7 from 701, so the first is 708 and the next is 715.
        _NextID += 7
        Return _NextID
    End Function
    Private Sub AddReqID(ReqID As Integer, Code As String)
        On Error Resume Next
        If ReqID < 1 Then Exit Sub
        ' If the ReqID is already a key, Add fails, the error is skipped, and the first mapping
        ' stays in place.
        ReqIDs.Add(Code, ReqID.ToString)
    End Sub

    Friend Sub Add(Code As String)
        On Error Resume Next
        Dim T As New OneTick
        Dim LastCount As Integer = Items.Count
        T.Code = Code
        ' Adding a code that is already a key throws and the error is skipped, so an unchanged
        ' count is what detects a duplicate and prevents a second subscription.
        Items.Add(T, Code)
        If Items.Count > LastCount Then ' only add if not already present
            T.ReqID = GetNextID()
            AddReqID(T.ReqID, Code)
            RequestMarketData(Code, T.ReqID)
            T.TickSubscribedAt = Now
            ' A new OneTick always has Slot 0. If GetSlot returns 0 because every slot is held,
            ' nothing is written, and the update methods retry the claim on later ticks.
            If T.Slot = 0 Then
                T.Slot = GetSlot()
                WriteFullTick(T)
                WriteCount()
            End If
        End If
    End Sub
    Friend Sub Remove(Code As String)
        On Error Resume Next
        If Len(Code) > 0 Then
            Dim T As OneTick = Items(Code)
            Items.Remove(Code)
            ReqIDs.Remove(T.ReqID.ToString)
            CancelMarketData(T.ReqID)
            ' The block is blanked before Slot is cleared because WriteFullTick ignores slot 0.
            ' The code becomes five spaces and the price 0, and the slot is free again because the
            ' tick has left Items.
            T.Code = ""
            T.LastPrice = 0
            T.TickTime = 0
            WriteFullTick(T)
            T.ReqID = 0
            T.Slot = 0
        End If

    End Sub
    ''' <summary>
    ''' Slot 0 means unassigned. Slots run 1 to MaxStocks and wrap back to 1. If NextSlot is taken,
    ''' it advances and the whole scan repeats. The returned slot is claimed only when the caller
    ''' stores it. When every slot is held, 0 is returned.
    ''' </summary>
    Friend Function GetSlot() As Integer
        ' すべて確認して未使用のスロットを見つける
        On Error Resume Next
        Dim T As OneTick
        Dim SlotIsUsed As Boolean
        Dim UsedCount As Integer = 0
        For Each T In Items
            If T.Slot >= 1 AndAlso T.Slot <= MaxStocks Then UsedCount += 1
        Next T
        If UsedCount >= MaxStocks Then
            GetSlot = 0
            Exit Function
        End If
        For Each T In Items
            ' For example, with slots 1 and 2 held and NextSlot at 1, successive passes move
            ' NextSlot to 2 and then to 3, and the third pass returns 3. NextSlot is not advanced
            ' past a slot it returns.
            If T.Slot = NextSlot Then
                NextSlot += 1
                If NextSlot > MaxStocks Then NextSlot = 1
                SlotIsUsed = True
                Exit For
            End If
        Next T
        If SlotIsUsed Then
            GetSlot = GetSlot()
        Else
            GetSlot = NextSlot
        End If
    End Function

    Friend Function LastTickPrice(Code As String) As Single
        On Error Resume Next
        LastTickPrice = 0
        If Len(Code) > 0 Then
            On Error Resume Next
            Dim T As OneTick = Items(Code)
            If Not IsNothing(T) Then LastTickPrice = T.LastPrice
        End If

    End Function

    Friend Sub MonitorTickSubscription() ' every 12 seconds
        On Error Resume Next
        LastTickCheck += 1
        ' Because the counter resets to 1, the scan runs on the sixth call and then on every fifth
        ' call after that.
        If LastTickCheck <= 5 Then Exit Sub
        LastTickCheck = 1
        If FirstMinute Then Exit Sub
        Dim OT As OneTick
        For Each OT In Items
            ' A tick is stale once MarketSeconds is more than 90 past its last stored change. SPX
            ' is never renewed, and a subscription younger than 120 seconds is only logged.
            If MarketSeconds - OT.TickTime > 90 Then
                If OT.ReqID > 0 Then
                    Select Case OT.Code
                        Case "SPX" ' skip
                        Case Else
                            If (Now - OT.TickSubscribedAt).TotalSeconds > 120 Then
                                If IBBugLog.Ready Then IBBugLog.AddTimed("Renew Tick " & OT.Code & ". ReqID# " & OT.ReqID.ToString)
                                RenewRequest(OT.Code)
                                ' RenewRequest has already replaced OT.ReqID, so AddTickError
                                ' receives the new ID.
                                frmIBErrors.AddTickError(OT.ReqID, OT.Code)
                            Else
                                If IBBugLog.Ready Then IBBugLog.AddTimed("Stale Tick " & OT.Code & ". ReqID# " & OT.ReqID.ToString)
                            End If
                    End Select
                End If
            End If
        Next OT
    End Sub
    Private LastTickCheck As Integer = 0

    Friend Sub SetTick2RTB(Code As String, vState As Boolean, ByRef FakeRTB As RTBF)
        On Error Resume Next
        If Len(Code) > 0 Then
            Dim T As OneTick = Items(Code)
            T.Tick2RTB = vState
            ' UpdateTickComplete uses this to feed each trade's price and volume into FakeRTB
            ' while Tick2RTB is set.
            T.FakeRTB = FakeRTB
        End If
    End Sub
    Friend Sub StoreLastRTBReference(Code As String, vsngRTB As Single)
        On Error Resume Next
        If Len(Code) > 0 Then
            Dim T As OneTick = Items(Code)
            ' A value above 0.01 turns on the bid/ask filter in both price-update methods while
            ' the market is open.
            T.LastRTBPrice = vsngRTB
        End If
    End Sub
    Friend Function SlotForCode(Code As String) As Integer
        On Error Resume Next
        If Len(Code) > 0 Then
            Dim T As OneTick = Items(Code)
            ' For an unknown code, T.Slot raises an error and the skipped assignment leaves the
            ' result at 0.
            SlotForCode = T.Slot
        Else
            SlotForCode = 0
        End If
    End Function

    Friend Sub RenewRequest(Code As String)
        On Error Resume Next
        Dim T As OneTick = Items(Code)
        If Not IsNothing(T) Then
            Dim OldReqID As Integer = T.ReqID
            If OldReqID > 0 Then
                ' The old ID is unmapped and cancelled first, so later updates still carrying it
                ' find no code and are ignored.
                ReqIDs.Remove(OldReqID.ToString)
                CancelMarketData(OldReqID)
            End If
            T.ReqID = GetNextID()
            AddReqID(T.ReqID, Code)
            RequestMarketData(Code, T.ReqID)
            T.TickSubscribedAt = Now
        Else
            Add(Code)
        End If
    End Sub

    Friend Sub RequestMarketData(Code As String, ReqID As Integer)
        On Error Resume Next
        Dim Stock As New IBApi.Contract
        If ReqID < 1 Then Exit Sub
        ' Dots become spaces, so "BRK.B" is sent as "BRK B". SPX is requested as a CBOE index with
        ' its own generic tick list.
        Stock.LocalSymbol = Replace(Code, ".", " ")
        Stock.ConId = 0
        Stock.Currency = "USD"
        If Code <> "SPX" Then
            Stock.SecType = "STK"
            Stock.Exchange = "SMART"
            Stock.PrimaryExch = "ISLAND"
            IBTWS.reqMktData(ReqID, Stock, GenericTicksStocks, False, False, Nothing)
        Else
            Stock.SecType = "IND"
            Stock.Exchange = "CBOE"
            Stock.PrimaryExch = "CBOE"
            IBTWS.reqMktData(ReqID, Stock, "318", False, False, Nothing)
        End If
        If IBBugLog.Ready Then IBBugLog.AddTimed("Tick RequestMarketData " & Code & " " & ReqID.ToString)
    End Sub
    Friend Sub CancelMarketData(ReqID As Integer)
        ' Cancels a previous market data request.
        On Error Resume Next
        If ReqID < 1 Then Exit Sub
        IBTWS.cancelMktData(ReqID)
    End Sub

    Friend Sub UpdateAsk(ReqID As Integer, Price As Double)
        On Error Resume Next
        If ReqID < 1 Then Exit Sub
        Dim T As OneTick
        ' An unmapped ReqID leaves Code as Nothing, the Items lookup fails, and T stays Nothing,
        ' so the update is dropped.
        Dim Code As String = ReqIDs(ReqID.ToString)
        T = Items(Code)
        If IsNothing(T) Then Exit Sub
        T.Ask = Price
        If BidAskVisible Then
            If Code = CurrentStockCode Then frmAsk.FixAsk()
        End If
    End Sub
    Friend Sub UpdateBid(ReqID As Integer, Price As Double)
        On Error Resume Next
        If ReqID < 1 Then Exit Sub
        Dim T As OneTick
        Dim Code As String = ReqIDs(ReqID.ToString)
        T = Items(Code)
        If IsNothing(T) Then Exit Sub
        T.Bid = Price
        If BidAskVisible Then
            If Code = CurrentStockCode Then frmAsk.FixBid()
        End If
    End Sub

    Friend Sub UpdateTickPrice(ReqID As Integer, LastPrice As Double)
        '
        On Error Resume Next
        If ReqID < 1 Then Exit Sub
        Dim myPrice As Single = LastPrice
        Dim myTickNow As DateTime = MarketNow
        Dim myTimeArrived As Integer = (myTickNow - MarketOpenTime).TotalSeconds
        Dim T As OneTick
        Dim Code As String = ReqIDs(ReqID.ToString)
        ' An unmapped ReqID leaves Code empty and the update is ignored. A mapped code that is
        ' missing from Items has its subscription cancelled.
        If Len(Code) = 0 Then Exit Sub
        T = Items(Code)

        If IsNothing(T) Then
            CancelMarketData(ReqID)
            Exit Sub
        End If
        If T.Slot = 0 Then
            T.Slot = GetSlot()
            WriteFullTick(T)
            WriteCount()
        End If
        If MarketOpen Then
            ' Once a real-time-bar price exists, prices more than a cent outside the quote are
            ' discarded: with Bid 10.00 and Ask 10.02, a print at 10.04 is dropped.
            If T.LastRTBPrice > 0.01 Then
                If StockDebugVisible Then
                    If T.Code = CurrentStockCode Then frmStockDebug.RecordTick(myPrice, myTickNow)
                End If
                If myPrice > (T.Ask + 0.01) Then Exit Sub
                If myPrice < (T.Bid - 0.01) Then Exit Sub
            End If
        End If

        ' Changes under 0.00585 are ignored: starting from 10.000, a price of 10.005 is not stored
        ' but 10.01 is. Only stored changes reach shared memory.
        If Math.Abs(T.LastPrice - myPrice) >= 0.00585 Then
            T.LastPrice = myPrice
            T.TickTime = MarketSeconds

            Dim SecondsSinceOpen As UInt16 = MarketSeconds * 2 ' double resolution on ticks, which arrive twice a second
            ' TimeSinceOpen counts half-seconds. Repeated changes within one second step it up by
            ' one, but never more than 7 past twice MarketSeconds: at MarketSeconds 100,
            ' successive changes give 200, 201 and so on up to 207.
            If T.TimeSinceOpen >= SecondsSinceOpen Then
                ' already been set this second
                If T.TimeSinceOpen < SecondsSinceOpen + 7 Then ' but make sure we have not missed a Tick if the TWS process has temporarily not arrived
                    T.TimeSinceOpen += 1
                End If
            Else
                T.TimeSinceOpen = SecondsSinceOpen
            End If
            WritePrice(T)
            WriteCycles()
        End If
        If ShowDataVisible Then frmShowData.SetTick(Code, T.Slot, T.LastPrice)
        If BidAskVisible Then
            If Code = CurrentStockCode Then frmAsk.FixLast()
        End If
    End Sub
    Friend Sub UpdateTickComplete(ReqID As Integer, RTVolume As String)
        ' RTVolume fields: price;size;time;volume;vwap;singleMM
        On Error Resume Next
        If ReqID < 1 Then Exit Sub
        Dim Arr() As String = RTVolume.Split(";")
        Dim myPrice As Single
        ' A missing or non-numeric price or time field stops processing; volume and VWAP fields
        ' that fail to parse are simply skipped.
        If Not Single.TryParse(Arr(0), myPrice) Then Exit Sub
        Dim myTime As DateTime
        Dim SecondsSinceMidnight As Integer
        Dim TimeMilliseconds As Long
        If Not Long.TryParse(Arr(2), TimeMilliseconds) Then Exit Sub
        SecondsSinceMidnight = TimeMilliseconds \ 1000
        myTime = TimeToMarketTime(SecondsSinceMidnight)
        Dim myTimeArrived As Integer = (myTime - MarketOpenTime).TotalSeconds
        Dim T As OneTick
        Dim Code As String = ReqIDs(ReqID.ToString)
        If Len(Code) = 0 Then Exit Sub
        T = Items(Code)

        If IsNothing(T) Then
            CancelMarketData(ReqID)
            Exit Sub
        End If
        If T.Slot = 0 Then
            T.Slot = GetSlot()
            WriteFullTick(T)
            WriteCount()
        End If
        If MarketOpen Then
            If T.LastRTBPrice > 0.01 Then
                If StockDebugVisible Then
                    If T.Code = CurrentStockCode Then frmStockDebug.RecordTick(myPrice, myTime)
                End If
                If myPrice > (T.Ask + 0.01) Then Exit Sub
                If myPrice < (T.Bid - 0.01) Then Exit Sub
            End If
        End If

        Dim vsng As Single
        If T.Tick2RTB Then
            If Not IsNothing(T.FakeRTB) Then
                Dim VWAP_Volume As Long
                ' FakeRTB receives the fourth field, not the size field, and only while Tick2RTB
                ' is on and FakeRTB is set.
                If Long.TryParse(Arr(3), VWAP_Volume) Then
                    T.FakeRTB.UpdateFromTick(myPrice, VWAP_Volume)
                End If

            End If
        End If
        If Single.TryParse(Arr(4), vsng) Then
            T.VWAP = vsng
        End If

        If Math.Abs(T.LastPrice - myPrice) >= 0.00585 Then
            T.LastPrice = myPrice
            T.TickTime = MarketSeconds

            Dim SecondsSinceOpen As UInt16 = MarketSeconds * 2 ' double resolution on ticks, which arrive twice a second
            If T.TimeSinceOpen >= SecondsSinceOpen Then
                ' already been set this second
                If T.TimeSinceOpen < SecondsSinceOpen + 7 Then ' but make sure we have not missed a Tick if the TWS process has temporarily not arrived
                    T.TimeSinceOpen += 1
                End If
            Else
                T.TimeSinceOpen = SecondsSinceOpen
            End If
            WritePrice(T)
            WriteCycles()
        End If
        If BidAskVisible Then
            If Code = CurrentStockCode Then frmAsk.FixLast()
        End If
        If ShowDataVisible Then frmShowData.SetTick(Code, T.Slot, T.LastPrice)
    End Sub
    Private Sub WriteCount()
        ' look for highest used slot
        On Error Resume Next
        Dim T As OneTick
        Dim HighestUsed As Integer = 0
        For Each T In Items
            If T.Slot > HighestUsed Then HighestUsed = T.Slot
        Next T
        ' This writes the highest slot in use, not the number of ticks: with slots 1, 2 and 7
        ' held, 7 goes to byte 19.
        sm.WriteByte(HighestUsed, 19)
    End Sub

    Private mbytCycle As Byte
    Friend Sub WriteCycles()
        On Error Resume Next
        ' The counter runs from 1 to 254 and then wraps back to 1, so consecutive writes always
        ' differ.
        If mbytCycle > 253 Then mbytCycle = 0
        mbytCycle += 1
        sm.WriteByte(mbytCycle, 18)
    End Sub
    Friend Sub WriteFullTick(ByRef t As OneTick)
        On Error Resume Next
        If t.Slot > 0 Then
            Dim offset As Integer = memBase + (t.Slot - 1) * BlockSize
            ' For example, with memBase 100, slot 3 starts at 122, and "SPX" is padded and stored
            ' as "SPX  ".
            sm.WriteString(Left(t.Code & mstrPad, 5), offset) ' put up to 5 characters in the 's.Code' variable, truncated as 5 chars
            WritePrice(t)
        End If
    End Sub
    Friend Sub WritePrice(ByRef t As OneTick)
        On Error Resume Next
        If t.Slot > 0 Then
            Dim offset As Integer = memBase + (t.Slot - 1) * BlockSize + 5
            ' After the five code bytes comes the price times 100 as an Int32 (10.25 becomes
            ' 1025), then TimeSinceOpen capped at 64000 as two bytes, high byte first. For slot 3
            ' with memBase 100, these start at 127 and 131.
            sm.WriteInt32(t.LastPrice * 100, offset)
            If t.TimeSinceOpen > 64000 Then t.TimeSinceOpen = 64000 ' 65535 max - but give it a few seconds overrun
            If t.TimeSinceOpen < 0 Then t.TimeSinceOpen = 0
            sm.WriteByte(t.TimeSinceOpen \ 256, offset + 4)
            sm.WriteByte(t.TimeSinceOpen Mod 256, offset + 5)
        End If
    End Sub

    Public Sub New()
        On Error Resume Next
        ' The pad is set here because a ReadOnly field can only be assigned in the constructor.
        mstrPad = Space(5)
    End Sub


End Class

''' <summary>
''' Holds one subscription's state. Slot 0 means no shared-memory block, and ReqID 0 after Remove
''' means no live request.
''' </summary>
Class OneTick

    Friend Offset As Integer
    Friend Slot As Integer
    Friend Code As String
    Friend LastPrice As Single
    Friend LastRTBPrice As Single
    Friend Tick2RTB As Boolean
    Friend FakeRTB As RTBF
    Friend VWAP As Single
    Friend Bid As Single
    Friend Ask As Single
    Friend TickTime As Integer
    Friend TimeSinceOpen As UInt32
    Friend ReqID As Integer
    Friend TickSubscribedAt As DateTime
End Class
End Namespace
