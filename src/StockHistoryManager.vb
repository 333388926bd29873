' Gives each stock a fixed slot and mirrors that slot's one-minute bars into shared memory. Add
' puts a stock in the first blank five-character slot of StockCodeBlock, maps a new request ID
' back to its code, and requests history. RequestHistory and ProcessQueue send at most one
' historical-data request per ten seconds, and a code must wait ten minutes after a send before it
' is eligible again. History bars and real-time bars go into the stock's MarketBars and are
' written by Write, which also steps per-bar and per-slot cycle bytes. Remove erases the slot's
' memory and frees the slot for reuse.
Option Strict On
Option Explicit On
Imports VB = Microsoft.VisualBasic

Namespace IB_Data_Feed
Class StockHistoryManager
    ' Memory
    Friend sm As SharedMem
    Friend memBackFillCount As Integer
    Friend memSCVersion As Integer
    Friend memSCodes As Integer
    Friend StockCodeBlock As String
    Friend StockCodeVersion As Byte
    Friend memSummaryCycles As Integer
    ''' <summary>
    ''' Per-slot cycle byte, mirrored at memSummaryCycles + slot - 1; index 0 is unused because
    ''' slots start at 1.
    ''' </summary>
    Private ReadOnly mbytStockDirty(AppCommon.MaxStockCodes) As Byte
    Friend memChangeBlockCycles As Integer
    ''' <summary>
    ''' Per-slot, per-bar cycle bytes, mirrored at memChangeBlockCycles + (slot - 1) * 390 + bar -
    ''' 1.
    ''' </summary>
    Private ReadOnly mbytBlock(100, 390) As Byte
    ''' <summary>
    ''' Each bar takes 24 bytes: six Int32 values for time, open, high, low, close and volume.
    ''' </summary>
    Private ReadOnly BarChunkSize As Integer = 24
    Friend memBarsBase As Integer
    Private ReadOnly PriceBarsChunkSize As Integer
    ' History
    Friend StockList As New VB.Collection
    Friend Stocks As New VB.Collection
    Friend ReqIDs As New VB.Collection
    ''' <summary>
    ''' History IDs are multiples of 7 (707, 714, ...), so Mod 7 gives 0 and they stay apart from
    ''' StockCodeManager's IDs, which leave 5.
    ''' </summary>
    Private _NextID As Integer = 700
    ''' <summary>
    ''' Starting five seconds ahead means the first request can go out only after about 15 seconds.
    ''' </summary>
    Private LastHRequest As DateTime = Now.AddSeconds(5)
    Friend HQueue As New VB.Collection
    Private Function GetNextID() As Integer
        _NextID += 7
        Return _NextID
    End Function
    ''' <summary>
    ''' Callbacks carry only the ID, so this map from the ID's string form to the code is how they
    ''' find the stock; a duplicate key is skipped by the error handler.
    ''' </summary>
    Private Sub AddReqID(ReqID As Integer, Code As String)
        On Error Resume Next
        If ReqID < 1 Then Exit Sub
        ReqIDs.Add(Code, ReqID.ToString)
    End Sub
    Default Friend Property StockCode(vintItem As Integer) As String
        Get
            ' Slot n holds characters (n-1)*5 through (n-1)*5+4, so slot 3 reads characters 10 to
            ' 14.
            StockCode = StockCodeBlock.Substring((vintItem - 1) * 5, 5)
        End Get
        Set(value As String)
            On Error Resume Next
            ' ' aapl' is stored as 'AAPL ': trimmed, uppercased, and padded or cut to five
            ' characters.
            value = Left(UCase(Trim(value)) & "     ", 5)
            Select Case vintItem
            ' The last slot is tested first because there is no tail to keep after it.
            Case AppCommon.MaxStockCodes
                StockCodeBlock = Left(StockCodeBlock, (vintItem - 1) * 5) & value
            Case Is > 1
                StockCodeBlock = Left(StockCodeBlock, (vintItem - 1) * 5) & value & StockCodeBlock.Substring(vintItem * 5)
            Case 1
                StockCodeBlock = value & StockCodeBlock.Substring(vintItem * 5)
            End Select
            If StockCodeVersion > 253 Then StockCodeVersion = 1 Else StockCodeVersion += CByte(1)
        End Set
    End Property
#Region "History"
    Friend Sub Add(Code As String)
        On Error Resume Next
        Dim nStock As New Stock
        nStock.Code = Code
        AddStock(nStock, True)      ' Add to History
        nStock.ReqID = GetNextID()
        AddReqID(nStock.ReqID, Code)
        If AppCommon.IBBugLog.Ready Then AppCommon.IBBugLog.Add("Added stock " & Code)
        RequestHistory(Code, nStock.ReqID)
    End Sub
    Private Sub AddStock(ByRef rStock As Stock, Optional vblnWrite As Boolean = False)
        On Error Resume Next
        ' A code already in StockList reuses its slot; for a missing key the lookup error is
        ' skipped, leaving intHS at 0.
        If rStock.HistSlot = 0 Then
            Stocks.Add(rStock, rStock.Code)
            Dim intHS As Integer
            If StockList.Count > 0 Then intHS = CInt(StockList.Item(rStock.Code))
            If intHS > 0 Then rStock.HistSlot = intHS : GoTo Finished
            ' If no all-space slot is left, this returns -1 and the stock stays at slot 0, which
            ' Write ignores.
            intHS = FindStockSlot(Space(5))
            If intHS > 0 Then   ' Empty Slot Found
                rStock.HistSlot = intHS
                StockCode(intHS) = rStock.Code
                StockList.Add(rStock.HistSlot, rStock.Code)
                If vblnWrite Then WriteStockCodesToMemory()
            End If
        End If
Finished:
        ' With 10 stocks listed, MaxOptions becomes MaxStockCodes minus 11.
        AppCommon.MaxOptions = AppCommon.MaxStockCodes - StockList.Count - 1
        AppCommon.SCM.RequestAllStockInfo()
    End Sub
    Private Function FindStockSlot(vstrCode As String) As Integer
        On Error Resume Next
        Dim intCount As Integer
        Dim strC As String
        strC = Left(Trim(UCase(vstrCode)) & Space(5), 5)
        For intCount = 1 To AppCommon.MaxStockCodes
            If StockCodeBlock.Substring((intCount - 1) * 5, 5) = strC Then Return intCount
        Next
        Return -1
    End Function
    Private Function FindEligible() As String
        On Error Resume Next
        ' First Check Current Code
        If Len(AppCommon.CurrentStockCode) > 0 Then
            If HQueue.Contains(AppCommon.CurrentStockCode) Then
                If IsEligibleNow(AppCommon.CurrentStockCode) Then Return AppCommon.CurrentStockCode
            End If
        End If
        ' Then iterate for first eligble
        For Each st As String In HQueue
            If IsEligibleNow(st) Then Return st
        Next
        Return ""
    End Function
    Private Function IsEligibleNow(Code As String) As Boolean
        On Error Resume Next
        If Stocks.Contains(Code) Then
            Dim mstk As Stock
            mstk = CType(Stocks.Item(Code), Stock)
            If IsNothing(mstk) Then Exit Function
            If Now.CompareTo(mstk.NextRequestAllowed) > 0 Then IsEligibleNow = True
        End If
    End Function
    Friend Function SlotForCode(Code As String) As Integer
        If Len(Code) > 0 Then
            On Error Resume Next
            Dim mstk As Stock
            mstk = CType(Stocks.Item(Code), Stock)
            ' An empty or unknown code returns 0, meaning no slot.
            SlotForCode = mstk.HistSlot
        End If
    End Function
    Friend Sub Remove(Code As String)   ' Time To remove the stock continuing with the History process
        On Error Resume Next
        If Len(Code) > 0 Then
            Dim mstk As Stock = CType(Stocks.Item(Code), Stock)
            If IsNothing(mstk) Then Exit Sub
            RemoveStock(mstk, True)
            ' The cancel uses the ID still held on the Stock object after it has been removed from
            ' the collections.
            CancelHistory(mstk.ReqID)
        End If
    End Sub
    Private Sub RemoveStock(ByRef rStock As Stock, Optional vblnWrite As Boolean = False)
        On Error Resume Next
        Dim Code As String = rStock.Code
        Dim intSlot As Integer = rStock.HistSlot
        If rStock.HistSlot > 0 Then EraseSlot(rStock.HistSlot)
        rStock.HistSlot = 0
        StockList.Remove(Code)
        Stocks.Remove(Code)
        If HQueue.Count > 0 Then
            If HQueue.Contains(Code) Then HQueue.Remove(Code)
        End If
        ReqIDs.Remove(rStock.ReqID.ToString)
        StockCode(intSlot) = Space(5)
        If vblnWrite Then WriteStockCodesToMemory()
        AppCommon.MaxOptions = AppCommon.MaxStockCodes - StockList.Count - 1
    End Sub
    Friend Sub ProcessQueue()
        On Error Resume Next
        ' Until this one-time test is done, nothing runs unless the market open time is set;
        ' before market the queue is emptied on each pass, and after 2 minutes since start the
        ' test is marked done.
        If AppCommon.PreMarketClearHistoryTest = False Then
            If AppCommon.MarketOpenSet Then
                If AppCommon.BeforeMarket Then HQueue = New VB.Collection
                If AppCommon.MinutesSinceStart > 2 Then AppCommon.PreMarketClearHistoryTest = True
            Else
                Exit Sub
            End If
        End If
        ' At most one code is handled per pass, and only during or after market hours.
        If HQueue.Count > 0 And (AppCommon.MarketOpen Or AppCommon.AfterMarket) Then
            Dim stCode As String = FindEligible()
            If Len(stCode) > 0 Then
                If (Now - LastHRequest).TotalSeconds > 10 And AppCommon.TWSConnected Then
                    Dim mstk As Stock = CType(Stocks.Item(stCode), Stock)
                    If IsNothing(mstk) Then Exit Sub
                    ' A stock without a request ID is dropped from the queue instead of being
                    ' requested.
                    If mstk.ReqID > 0 Then
                        If AppCommon.IBBugLog.Ready Then AppCommon.IBBugLog.Add("Process queue " & stCode)
                        RequestHistory(stCode, mstk.ReqID)
                        If HQueue.Contains(stCode) Then HQueue.Remove(stCode)
                    Else
                        If HQueue.Contains(stCode) Then HQueue.Remove(stCode)
                        UpdateBackFillcount()
                    End If
                End If
            End If
        End If
    End Sub
    Friend Sub RenewRequest(Code As String)
        On Error Resume Next
        Dim mstk As Stock = CType(Stocks.Item(Code), Stock)
        ' An unknown code is added as new; a known one has its old request cancelled and gets a
        ' new ID, so bars for the old ID no longer map to it.
        If IsNothing(mstk) Then Add(Code) : Exit Sub
        Dim H As Integer = mstk.ReqID
        If H > 0 Then CancelHistory(H)
        mstk.ReqID = GetNextID()
        AddReqID(mstk.ReqID, Code)
        If AppCommon.IBBugLog.Ready Then AppCommon.IBBugLog.Add("Renew stock history " & Code)
        RequestHistory(Code, mstk.ReqID)
    End Sub
    Friend Sub RequestHistory(Code As String, ReqID As Integer)
        On Error Resume Next
        ' First check if queued
        If AppCommon.ShuttingDown Then Exit Sub
        If AppCommon.TWSConnected = False Then Exit Sub
        If ReqID < 1 Then Exit Sub
        If IsNothing(HQueue.Item(Code)) Then HQueue.Add(Code, Code)
        Dim mstk As Stock = CType(Stocks.Item(Code), Stock)
        If IsNothing(mstk) Then
            If AppCommon.IBBugLog.Ready Then AppCommon.IBBugLog.Add("Removed history request " & Code)
            If HQueue.Contains(Code) Then HQueue.Remove(Code)
            Exit Sub
        End If
        ' Before market open the code stays queued for ProcessQueue to retry.
        If AppCommon.MarketTimeUTC < AppCommon.MarketOpenTime Then Exit Sub     ' Let Some time go by before requesting history
        Dim cont As IBApi.Contract
        If (Now - LastHRequest).TotalSeconds > 10 And AppCommon.TWSConnected Then
            ' Requests have to be at least 10 seconds apart or IB gets offended
            cont = New IBApi.Contract
            ' A dot becomes a space, so 'BRK.B' is sent as 'BRK B'.
            cont.LocalSymbol = Replace(Code, ".", " ")
            cont.SecType = "STK"
            cont.ConId = 0
            cont.Currency = "USD"
            cont.Exchange = "SMART"
            cont.PrimaryExch = "ISLAND"
            If Code = "SPX" Then
                cont.SecType = "IND"        ' Special Case
                cont.Exchange = "CBOE"
                cont.PrimaryExch = "CBOE"
            End If
            mstk.LastRequestTime = Now
            mstk.NextRequestAllowed = Now.AddMinutes(10)
            ' Asks for one day of one-minute TRADES bars ending at market close, regular hours
            ' only: 6.5 hours gives 390 bars. formatDate 2 returns bar times as epoch seconds,
            ' which UpdateStockWithHistoryBar reads with CLng.
            AppCommon.IBTWS.reqHistoricalData(
                ReqID, cont, AppCommon.MarketCloseTimeUTC.ToString("yyyyMMdd-HH:mm:ss"), "1 D", "1 min", "TRADES", 1, 2, False, Nothing)
            LastHRequest = Now
            If AppCommon.IBBugLog.Ready Then AppCommon.IBBugLog.AddTimed("RequestHistory " & Code & " " & ReqID.ToString)
        End If
        UpdateBackFillcount()
    End Sub
    Friend Sub CancelHistory(ReqID As Integer)
        On Error Resume Next
        If ReqID < 1 Then Exit Sub
        ' The mapping is dropped first, so bars that still arrive for this ID find no code and are
        ' not written.
        ReqIDs.Remove(ReqID.ToString)
        AppCommon.IBTWS.cancelHistoricalData(ReqID)
    End Sub
    Friend Sub HistoryCameIn(ReqID As Integer)
        On Error Resume Next
        If ReqID < 1 Then Exit Sub
        Dim Code As String = CStr(ReqIDs.Item(ReqID.ToString))
        If Len(Code) > 0 Then
            If HQueue.Contains(Code) Then HQueue.Remove(Code)
            UpdateBackFillcount()
        End If
    End Sub
    Private Sub EraseSlot(vintSlot As Integer)
        On Error Resume Next
        If vintSlot < 1 Then Exit Sub
        Dim intB As Integer = (vintSlot - 1) * PriceBarsChunkSize + memBarsBase
        Dim intMemLoc As Integer
        For intBar As Integer = 1 To 390
            intMemLoc = intB + BarChunkSize * (intBar - 1)
            sm.WriteInt32(0, intMemLoc)
            sm.WriteInt32(0, intMemLoc + 4)
            sm.WriteInt32(0, intMemLoc + 8)
            sm.WriteInt32(0, intMemLoc + 12)
            sm.WriteInt32(0, intMemLoc + 16)
            sm.WriteInt32(0, intMemLoc + 20)
        Next
        Dim ch As Byte = 0
        For h As Integer = 1 To 390
            mbytBlock(vintSlot, h) = ch
            ' Resetting to 0, a value Write never produces because it writes 1 to 254, makes an
            ' erased bar differ from any written one.
            sm.WriteByte(mbytBlock(vintSlot, h), (vintSlot - 1) * 390 + h - 1 + memChangeBlockCycles)
        Next
        intB = vintSlot + memSummaryCycles - 1
        mbytStockDirty(vintSlot) = ch
        sm.WriteByte(mbytStockDirty(vintSlot), intB)
    End Sub
    Private Sub UpdateBackFillcount()
        On Error Resume Next
        AppCommon.BackFillCount = HQueue.Count
        sm.WriteByte(CByte(AppCommon.BackFillCount), memBackFillCount)
    End Sub
    Friend Sub UpdateStockWithHistoryBar(ReqID As Integer, Seconds As String, Open As Single, High As Single, Low As Single, Close As Single, Volume As Integer)
        On Error Resume Next
        If ReqID < 1 Then Exit Sub
        Dim Code As String = CStr(ReqIDs.Item(ReqID.ToString))
        If Len(Code) > 0 Then
            Dim mstk As Stock = CType(Stocks.Item(Code), Stock)
            If IsNothing(mstk) Then Exit Sub
            ' Adding 60 seconds keys the bar by its end time, so 34260 (9:31) gives bar 1 and
            ' 57600 (16:00) gives bar 390.
            Dim delta As DateTime = AppCommon.TimeToMarketTime(CLng(Seconds) + 60)
            Dim Tsm As Integer = CInt((delta - AppCommon.MarketOpenTime.Date).TotalSeconds) ' 34200 is market open At 930AM
            ' Time since midnight is a unique measure that can be used for storage
            Dim intBar As Integer = CInt(Fix((Tsm - 34200) / 60))
            If intBar < 1 Or intBar > 390 Then
                If AppCommon.IBBugLog.Ready Then AppCommon.IBBugLog.AddTimed(Code & " history frame out of range " & intBar.ToString)
                Exit Sub
            End If
            Dim nB As OneHBar
            nB = mstk.MarketBars(intBar)
            If IsNothing(nB) Then
                nB = New OneHBar
                mstk.MarketBars(intBar) = nB
            End If
            With nB
                .Open = Open : .High = High : .Low = Low : .Volume = Volume * 100
                .Close = Close : .TimeSinceMidnight = Tsm
            End With
            Write(mstk, intBar, intBar)
        End If
    End Sub
    Friend Sub UpdateStockWithRTB(Code As String, ByRef B1 As OneRTB)
        On Error Resume Next
        If Len(Code) > 0 Then
            Dim mstk As Stock = CType(Stocks.Item(Code), Stock)
            If IsNothing(mstk) Then Exit Sub

            ' Stock.UpdateWithRTB returns the bar it changed; 0 or less means nothing to write.
            Dim iRTB As Integer = mstk.UpdateWithRTB(B1)
            If iRTB > 0 Then
                Write(mstk, iRTB, iRTB)
            End If
        End If
    End Sub
    Friend Sub Write(ByRef rStock As Stock, Optional BarNumber As Integer = 0, Optional BarEndNumber As Integer = 0)
        ' Overwrites old data no matter what
        On Error Resume Next
        Dim iSlot As Integer = rStock.HistSlot
        If iSlot < 1 Then Exit Sub
        ' For slot 3, bar 10 the address is memBarsBase + 2 * 9360 + 9 * 24, which is memBarsBase
        ' + 18936.
        Dim iMemBase As Integer = (iSlot - 1) * PriceBarsChunkSize + memBarsBase
        Dim iMem As Integer
        Dim B As OneHBar
        For iBar As Integer = BarNumber To BarEndNumber
            iMem = iMemBase + BarChunkSize * (iBar - 1)
            B = rStock.MarketBars(iBar)
            sm.WriteInt32(B.TimeSinceMidnight, iMem)
            ' Prices are stored as hundredths in Int32, so 12.34 becomes 1234.
            sm.WriteInt32(CInt(B.Open * 100), iMem + 4)
            sm.WriteInt32(CInt(B.High * 100), iMem + 8)
            sm.WriteInt32(CInt(B.Low * 100), iMem + 12)
            sm.WriteInt32(CInt(B.Close * 100), iMem + 16)
            sm.WriteInt32(B.Volume, iMem + 20)
        Next

        ' Only write out the blocks that have changed
        ' The block number is location - normally Minute Number 

        ' Update block Cycle Counts 
        Dim iCycleCount As Integer
        ' Each written bar's byte steps from 1 to 254 and wraps to 1, so it changes on every
        ' write; for slot 3, bar 10 it is at memChangeBlockCycles + 789.
        For iBar As Integer = BarNumber To BarEndNumber
            iCycleCount = mbytBlock(iSlot, iBar)
            If iCycleCount > 253 Then
                iCycleCount = 0
            End If
            mbytBlock(iSlot, iBar) = CByte(iCycleCount + 1)
            sm.WriteByte(mbytBlock(iSlot, iBar), CInt((iSlot - 1) * 390 + iBar - 1 + memChangeBlockCycles))
        Next

        iMemBase = iSlot + memSummaryCycles - 1
        iCycleCount = mbytStockDirty(iSlot)
        If iCycleCount > 253 Then iCycleCount = 0
        mbytStockDirty(iSlot) = CByte(iCycleCount + 1)
        sm.WriteByte(mbytStockDirty(iSlot), iMemBase) ' Update Cycle Count

        If AppCommon.ShowDataVisible Then frmShowData.SetHist(rStock.Code, iSlot)
    End Sub
    Friend Sub WriteStockCodesToMemory()
        On Error Resume Next
        ' The codes are written before the version byte, so the version changes only once the new
        ' block is in place.
        sm.WriteString(StockCodeBlock, memSCodes)
        sm.WriteByte(StockCodeVersion, memSCVersion)
    End Sub
#End Region
    Public Sub New()
        ' A block of all spaces makes every slot blank, which is what AddStock searches for with
        ' Space(5).
        StockCodeBlock = Space(AppCommon.StockMapSize)
        ' 390 bars of 24 bytes make 9360 bytes per slot.
        PriceBarsChunkSize = 390 * BarChunkSize
    End Sub
End Class
End Namespace
