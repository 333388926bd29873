' Two shared-memory bridges live here: one reads requests that another process writes into a
' shared block, and one writes Interactive Brokers real-time bars back into shared memory. On its
' first successful poll, CheckRequestStatus loads the layout through GetInitialRequestValues.
' After that it compares six version bytes with cached copies and raises HasNew flags. The caller
' then reads the matching area with GetCodes, GetCodesHawk, GetCurrentStock or GetHistBarRequests,
' each of which accepts data only when the area's trailing version byte matches. StockBarManager
' subscribes codes through IBTWS under rising request IDs, writes each incoming bar into a fixed
' 29-byte slot, and has MonitorRTBsubscriptions hand stale codes to R2 and resubscribe them.
' OneRTB is one bar and RTB is the per-code subscription state.
Option Explicit On
Imports System.Runtime.InteropServices
Imports System.Text
Imports Microsoft.VisualBasic

Namespace IB_Data_Feed
''' <summary>
''' Keeps the last value seen for each header byte, so a poll acts only on bytes that changed since
''' the previous poll.
''' </summary>
Friend Class Requests
    ''' <summary>
    ''' Header offsets in sm are 1 for the alive counter, 2 for the maximum stock count, 3 for the
    ''' code width, 4 for the mode flags, 9 to 14 for six version and command bytes, &amp;H10 for
    ''' the member level, &amp;H11 and &amp;H15 for Int32 pointers, &amp;H19 for a five-character
    ''' current code and &amp;H1E for the code list.
    ''' </summary>
    Private Const RMLAlive As Integer = &H1
    Private mbytAliveCount As Byte
    ''' <summary>
    ''' Masked to stay non-negative, and set in New so an elapsed-time check has a base before the
    ''' first ping arrives.
    ''' </summary>
    Friend LastLiveTick As Integer
    Private Const RMLMaxStocks As Integer = &H2
    Friend MaxRequestStocks As Integer
    Private Const RMLStockSize As Integer = &H3
    Friend StockCodeSize As Integer
    Private Const RMLModeFlags As Integer = &H4
    Friend SPXMode As Boolean
    Friend RendaNia As Boolean
    Friend LuxuryEdition As Boolean
    Private Const RMLVersionStocks = &H9
    Friend VersionStocks As Byte
    Friend MarketMoodBits As Byte
    Friend VersionCurrentStockCode As Byte
    Friend VersionRTBars As Byte
    Friend VersionHawkList As Byte
    Private Const RMLMemberLevel As Integer = &H10
    Private UserType As Byte
    Private Const RMLBarPointer As Integer = &H11
    Friend HasNewRequestStocks As Boolean
    Friend HasNewRequestRTBars As Boolean
    Friend HasNewCurrentStock As Boolean
    Friend HasNewHawkList As Boolean
    Friend CommandRequest As Byte
    Friend HasNewCommand As Boolean
    Friend StockCodes As String
    Friend StockCodesList() As String
    Private Const RMLHawkPointer As Integer = &H15
    Private RMLHawkStart As Integer
    Friend HawkCodes As String
    Friend HawkCodesList() As String
    Private Const RMLStockCodes As Integer = &H1E
    Private RMLBars As Integer
    Private Const RMLCurrentStockCode As Integer = &H19
    ''' <summary>
    ''' In smFast, byte 0 is the command index and byte 1 the action index. The command code and its
    ''' parameter sit at 5 and 6, and the action blocks, each ATActionSize bytes, start from
    ''' ATActionBase.
    ''' </summary>
    Private Const ATCommand As Integer = &H5
    Private Const ATCommandParameter As Integer = &H6
    Private Const ATActionBase As Integer = &H7
    Private Const ATActionSize As Integer = &H80
    Private mbytATCommandIndex As Byte
    Private mbyATActionIndex As Byte
    Private StockAreaLength As Integer
    Private BarAreaLength As Integer
    ''' <summary>
    ''' Stays False until the header reports a nonzero code width, and every size-dependent area
    ''' length depends on it.
    ''' </summary>
    Private HaveSizes As Boolean
    Friend rTM As StockTickManager
    Friend rBM As StockBarManager
    Friend rHM As StockHistoryManager
    ''' <summary>
    ''' Set during initialisation to 10800 bytes taken from the end of the shared region.
    ''' </summary>
    Private EmailAreaSize As UInteger
    Private RMLEmailStart As UInteger
    Private Const EmailSubjectLength As Integer = &H3C
    Private Const EmailBodyLength As Integer = &H12C
    Friend sm As SharedMem
    Friend smFast As SharedMem
    ''' <summary>
    ''' The HasNew flags are only set here, never cleared, so the result stays True while any flag
    ''' from this or an earlier poll is still set. Until the header has been read, the only thing
    ''' this method does is try to read it.
    ''' </summary>
    Friend Function CheckRequestStatus() As Boolean
        Dim vbytMiniBlock As Byte()

        On Error Resume Next

        If Not HaveSizes Then
            Return GetInitialRequestValues()
        End If

        ' One read fetches six consecutive bytes: stock version, market mood, current-stock
        ' version, bar version, command and hawk-list version, in that order.
        vbytMiniBlock = sm.GetBytes(RMLVersionStocks, 6)
        If VersionStocks <> vbytMiniBlock(0) Then
            VersionStocks = vbytMiniBlock(0)
            HasNewRequestStocks = True
        End If

        If MarketMoodBits <> vbytMiniBlock(1) Then
            MarketMoodBits = vbytMiniBlock(1)
            MarketMoodChanged()
        End If

        If VersionCurrentStockCode <> vbytMiniBlock(2) Then
            VersionCurrentStockCode = vbytMiniBlock(2)
            HasNewCurrentStock = True
        End If

        If VersionRTBars <> vbytMiniBlock(3) Then
            VersionRTBars = vbytMiniBlock(3)
            HasNewRequestRTBars = True
        End If

        If CommandRequest <> vbytMiniBlock(4) Then
            CommandRequest = vbytMiniBlock(4)
            HasNewCommand = True
        End If

        If VersionHawkList <> vbytMiniBlock(5) Then
            VersionHawkList = vbytMiniBlock(5)
            ' A hawk-list version of zero doubles as the switch that turns the hawk list off.
            If VersionHawkList = 0 Then
                HawkEnabled = False
            Else
                HawkEnabled = True
            End If
            HasNewHawkList = True
        End If

        Return (HasNewRequestStocks Or HasNewRequestRTBars Or HasNewCommand Or HasNewCurrentStock Or HasNewHawkList)

    End Function
    ''' <summary>
    ''' Each index byte acts as a change counter: a new value triggers one dispatch, and the cached
    ''' copy is updated even when the new value is zero, so a reset to zero dispatches nothing.
    ''' </summary>
    Friend Sub CheckATActions()
        Dim vbytFirstBlock As Byte()
        Dim vbytActionBlock As Byte()
        Dim vI As Integer

        On Error Resume Next

        vbytFirstBlock = smFast.GetBytes(0, 2)
        If vbytFirstBlock(0) <> mbytATCommandIndex Then
            If vbytFirstBlock(0) > 0 Then
                ' Byte 0 selects the command (1 sets the delta, 2 changes the trend line, 3
                ' rereads trade settings) and byte 1 carries its parameter.
                vbytActionBlock = smFast.GetBytes(ATCommand, 2)
                Select Case vbytActionBlock(0)
                    Case 1
                        If FastTradeVisible Then FastTrade.SetDeltaRange(vbytActionBlock(1))
                        If FastSimTradeVisible Then FastSimTrade.SetDeltaRange(vbytActionBlock(1))
                        frmATStatus.SetDelta(vbytActionBlock(1))
                        frmATStatus.LogCommand("Set Delta " & vbytActionBlock(1).ToString, vbytActionBlock(0))

                    Case 2
                        frmATStatus.TrendLineChange(vbytActionBlock(1))

                    Case 3
                        frmATStatus.ReadTradeSettings()
                        frmATStatus.LogCommand("Read Trade Settings", (3))

                    Case Else
                        frmATStatus.LogCommand("Unknown AT Command: " & vbytActionBlock(0).ToString, vbytActionBlock(0))
                End Select
            End If
            mbytATCommandIndex = vbytFirstBlock(0)
        End If
        If vbytFirstBlock(1) <> mbyATActionIndex Then
            If vbytFirstBlock(1) > 0 Then
                ' The action index picks a 128-byte block. Index 1 gives 7 + (1*128 - 1) = 134 and
                ' index 2 gives 262, and the block's first byte is passed on separately.
                vI = ATActionBase + ((vbytFirstBlock(1) * ATActionSize) - 1)
                vbytActionBlock = smFast.GetBytes(vI, ATActionSize)
                frmATStatus.ActionRequest(vbytActionBlock, vbytActionBlock(0))
            End If
            mbyATActionIndex = vbytFirstBlock(1)
        End If

    End Sub
    ''' <summary>
    ''' Returns the code list when its trailing version byte equals VersionStocks, "-" when the
    ''' writer's version does not match yet, and "" before the sizes are known.
    ''' </summary>
    Friend Function GetCodes() As String
        Dim vstrCodes As String
        Dim vbytVersion As Byte


        On Error Resume Next

        If StockAreaLength > 0 Then
            vstrCodes = sm.GetString(RMLStockCodes, StockAreaLength)
            ' With a code width of 5 and 100 stocks, the area is (5+1)*100+1 = 601 characters, and
            ' character 601 (Mid is 1-based) is the version byte.
            vbytVersion = CByte(Asc(Mid(vstrCodes, StockAreaLength, 1)))
            If vbytVersion = VersionStocks Then
                ' Only the characters before the version byte are kept, trimmed and upper-cased,
                ' and then split on commas into StockCodesList.
                StockCodes = Trim(Mid(vstrCodes, 1, StockAreaLength - 1))
                StockCodes = UCase(StockCodes)
                StockCodesList = StockCodes.Split(",")

                Return StockCodes
            Else


                Return "-"

            End If
        Else


            Return ""

        End If

    End Function
    ''' <summary>
    ''' Works like GetCodes, but reads from the pointer taken at initialisation and checks against
    ''' VersionHawkList. It reuses StockAreaLength, so both lists share one layout.
    ''' </summary>
    Friend Function GetCodesHawk() As String
        Dim vstrCodes As String
        Dim vbytVersion As Byte


        On Error Resume Next

        If StockAreaLength > 0 Then
            vstrCodes = sm.GetString(RMLHawkStart, StockAreaLength)
            vbytVersion = CByte(Asc(Mid(vstrCodes, StockAreaLength, 1)))
            If VersionHawkList = vbytVersion Then
                HawkCodes = UCase(Trim(Left(vstrCodes, StockAreaLength - 1)))
                HawkCodesList = HawkCodes.Split(",")

                Return HawkCodes
            Else


                Return "-"

            End If
        Else


            Return ""

        End If

    End Function
    Private Sub MarketMoodChanged()

        On Error Resume Next

        If FastTradeVisible Then FastTrade.MarketMoodChanged(MarketMoodBits)
        If FastSimTradeVisible Then FastSimTrade.MarketMoodChanged(MarketMoodBits)

    End Sub
    ''' <summary>
    ''' Blank text leaves CurrentStockCode unchanged, but every visible form is still told that the
    ''' stock changed.
    ''' </summary>
    Friend Sub GetCurrentStock()
        Dim vstrStock As String


        On Error Resume Next

        vstrStock = Trim(sm.GetString(RMLCurrentStockCode, 5))
        ' A string comparison that is True only when the trimmed text is non-empty.
        If vstrStock > " " Then
            CurrentStockCode = vstrStock
        End If
        If IBBugLog.Ready Then IBBugLog.AddTimed("Changed stock to " & vstrStock)

        If FastTradeVisible Then FastTrade.ChangedStock()
        If FastSimTradeVisible Then FastSimTrade.ChangedStock()
        If OptionListVisible Then frmOptionList.ChangedStock()
        If OptionTabsVisible Then frmOptionTabs.ChangedStock()
        If OptionQuadVisible Then frmOptionQuad.ChangedStock()
        If BidAskVisible Then frmAsk.ChangedStock()
        If StockDebugVisible Then frmStockDebug.ChangedStock()

    End Sub
    ''' <summary>
    ''' Each request slot is StockCodeSize characters of code followed by a two-byte reload counter.
    ''' A code is acted on only when its counter rises above the Stock's stored value.
    ''' </summary>
    Friend Sub GetHistBarRequests()

        Dim vstrCodes As String
        Dim vstrCode As String
        Dim vbytVersion As Byte
        Dim vintReloadCounter As Integer
        Dim vintSlot As Integer

        On Error Resume Next
        If BarAreaLength > 0 Then
            vstrCodes = sm.GetString(RMLBars, BarAreaLength)
            vbytVersion = CByte(Asc(Mid(vstrCodes, BarAreaLength, 1)))
            ' A version mismatch means the area is not yet consistent with the last poll, so
            ' nothing in it is used.
            If vbytVersion <> VersionRTBars Then Exit Sub
            If rHM.Stocks.Count = 0 Then Exit Sub

            For J As Integer = 1 To MaxRequestStocks
                ' With a code width of 5, slot J=3 starts at (2*7)+1 = 15: the code is characters
                ' 15 to 19 and the counter is characters 20 and 21.
                vintSlot = ((J - 1) * (StockCodeSize + 2)) + 1
                vstrCode = UCase(Trim(Mid(vstrCodes, vintSlot, StockCodeSize)))
                If Len(vstrCode) > 0 Then
                    With rHM.Stocks
                        If Not IsNothing(.Item(vstrCode)) Then
                            ' The counter is big-endian: a high byte of 1 and a low byte of 4 give
                            ' 256+4 = 260.
                            vintReloadCounter = Asc(Mid(vstrCodes, vintSlot + StockCodeSize, 1)) * 256
                            vintReloadCounter = vintReloadCounter + Asc(Mid(vstrCodes, vintSlot + StockCodeSize + 1, 1))
                            If CType(.Item(vstrCode), Stock).ReloadCounter < vintReloadCounter Then
                                CType(.Item(vstrCode), Stock).ReloadCounter = vintReloadCounter
                                On Error Resume Next
                                ' A counter of 1 only queues the code for history, while any
                                ' higher value renews the history, bar and tick requests and
                                ' refreshes the data display.
                                If vintReloadCounter > 1 Then
                                    rHM.RenewRequest(vstrCode)
                                    rBM.RenewRequest(vstrCode)
                                    rTM.RenewRequest(vstrCode)
                                    If ShowDataVisible Then
                                        ' vintSlot is reused here for the managers' slot numbers;
                                        ' it is recomputed from J at the top of each pass.
                                        vintSlot = rHM.SlotForCode(vstrCode)
                                        If vintSlot > 0 Then frmShowData.SetHist(LCase(vstrCode), vintSlot)
                                        vintSlot = rBM.SlotForCode(vstrCode)
                                        If vintSlot > 0 Then frmShowData.SetRTB(LCase(vstrCode), vintSlot, 0)
                                        vintSlot = rTM.SlotForCode(vstrCode)
                                        If vintSlot > 0 Then frmShowData.SetTick(LCase(vstrCode), vintSlot, 0.0#)
                                    End If
                                Else
                                    rHM.HQueue.Add(vstrCode, vstrCode)
                                End If
                            End If
                        End If
                    End With
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Returns False without marking sizes as known while the code width is still zero, so
    ''' CheckRequestStatus retries on its next poll.
    ''' </summary>
    Private Function GetInitialRequestValues() As Boolean
        Dim vbytFlags As Byte



        MaxRequestStocks = sm.GetByte(RMLMaxStocks)
        StockCodeSize = sm.GetByte(RMLStockSize)
        vbytFlags = sm.GetByte(RMLModeFlags)
        ' The flag byte's bits 0, 1 and 2 become the three mode switches; for example, &H6 gives
        ' False, True, True.
        SPXMode = (vbytFlags And &H1)
        RendaNia = (vbytFlags And &H2)
        LuxuryEdition = (vbytFlags And &H4)
        RMLBars = sm.GetInt32(RMLBarPointer)
        If IBBugLog.Ready Then IBBugLog.AddTimed("Get Initial Request Values")

        If StockCodeSize > 0 Then
            ' Each code takes its width plus a comma or a pair of counter bytes, plus one trailing
            ' version byte.
            StockAreaLength = ((StockCodeSize + 1) * MaxRequestStocks) + 1
            BarAreaLength = ((StockCodeSize + 2) * MaxRequestStocks) + 1
            RMLHawkStart = sm.GetInt32(RMLHawkPointer)

            EmailAreaSize = 10800
            RMLEmailStart = IBReadShareMemorySize - EmailAreaSize


            HaveSizes = True
            UserType = sm.GetByte(RMLMemberLevel)
            ' Runs only once sizes are known, because HaveSizes stops later polls from coming back
            ' here.
            StartupHasSizes()
        End If

        Return HaveSizes
    End Function
    ''' <summary>
    ''' The writer changes the alive byte to show it is running; any change, up or down, counts as a
    ''' ping and stamps LastLiveTick.
    ''' </summary>
    Friend Function GetListenerPing() As Boolean

        Dim vbytBuffer As Byte

        vbytBuffer = sm.GetByte(RMLAlive)
        If vbytBuffer <> mbytAliveCount Then
            mbytAliveCount = vbytBuffer
            LastLiveTick = Environment.TickCount And &H7FFFFFFF
            GetListenerPing = True
        Else
            GetListenerPing = False
        End If

    End Function
    ''' <summary>
    ''' Returns 0 until initialisation has read the member level.
    ''' </summary>
    Friend Function GetUT() As Integer
        Return UserType
    End Function
    Public Sub New()
        LastLiveTick = Environment.TickCount And &H7FFFFFFF
    End Sub
End Class

''' <summary>
''' Items holds one RTB per code, keyed by the code. ReqIDs maps the decimal text of each live
''' request ID back to its code. memBase and sm must be set before any slot is written.
''' </summary>
Public Class StockBarManager
    Friend sm As SharedMem
    Friend memBase As Integer
    Friend MaxStocks As Integer = 100
    Private NextSlot As Integer = 1
    ''' <summary>
    ''' Pads codes to the fixed five-character field at the start of each slot.
    ''' </summary>
    Private ReadOnly mstrPad As String = Space(5)
    Public Items As New Collection
    Public ReqIDs As New Collection
    ''' <summary>
    ''' 29 bytes per slot: five code characters followed by six 4-byte integers.
    ''' </summary>
    Private ReadOnly BlockSize As Integer = 29
    Friend rTM As StockTickManager
    Friend rHM As StockHistoryManager


    ''' <summary>
    ''' IDs run 709, 716, 723 and so on, so a later subscription always carries a larger ID than the
    ''' one it replaces.
    ''' </summary>
    Private _NextID As Integer = 702

    Private Function GetNextID() As Integer

        _NextID += 7
        Return _NextID

    End Function
    Private Sub AddReqID(ByVal ReqID As Integer, ByVal Code As String)

        If ReqID < 1 Then Exit Sub

        ReqIDs.Add(Code, ReqID.ToString)

    End Sub
    Friend Sub Add(ByVal Code As String)
        Dim vrTC As New RTB
        Dim vintCurrentCount As Integer



        ' Collection.Add throws on a duplicate key, and the error is skipped, so a count that did
        ' not grow means the code was already present and nothing is subscribed twice.
        vintCurrentCount = Items.Count
        On Error Resume Next
        vrTC.Code = Code
        Items.Add(vrTC, Code)
        If Items.Count > vintCurrentCount Then
            vrTC.ReqID = GetNextID()
            AddReqID(vrTC.ReqID, Code)
            RequestRealTimeBars(Code, vrTC.ReqID)
            vrTC.RTBSubscribedAt = Now
        End If
        If vrTC.Slot = 0 AndAlso Items.Count > vintCurrentCount Then
            vrTC.Slot = GetSlot()
            WriteBarCode(vrTC)
        End If

    End Sub
    ''' <summary>
    ''' Returns Nothing when either lookup fails, because the missing-key error is suppressed.
    ''' </summary>
    Friend Function FindByReqID(ByRef ReqID As Integer) As RTB


        Dim vstrCode As String
        Dim vrTC As RTB


        On Error Resume Next
        vstrCode = ReqIDs.Item(ReqID.ToString)
        If Len(vstrCode) > 0 Then
            vrTC = Items.Item(vstrCode)
            Return vrTC
        End If

        Return Nothing

    End Function
    ''' <summary>
    ''' Returns the first slot at or after NextSlot that no item holds, wrapping past MaxStocks back
    ''' to 1. NextSlot is not advanced on return, so repeated calls give the same slot until an item
    ''' takes it. With slots 1 and 2 used and NextSlot 1, the result is 3. When every slot is held, 0
    ''' is returned.
    ''' </summary>
    Friend Function GetSlot() As Integer
        Dim vbp As Boolean
        Dim vintUsed As Integer

        ' Counts only slots in 1 to MaxStocks, so an item with slot 0 does not use up capacity.
        For Each vrTC As RTB In Items
            If vrTC.Slot >= 1 AndAlso vrTC.Slot <= MaxStocks Then vintUsed += 1
        Next
        If vintUsed >= MaxStocks Then Return 0
        For Each vrTC As RTB In Items
            If vrTC.Slot = NextSlot Then
                NextSlot += 1
                If NextSlot > MaxStocks Then NextSlot = 1
                vbp = True : Exit For
            End If
        Next
        If vbp Then
            ' Each recursive call moves NextSlot on by one. Because the count above proves at
            ' least one slot is free, the recursion ends within MaxStocks steps.
            GetSlot = GetSlot()
        Else
            GetSlot = NextSlot
        End If
    End Function
    Friend Function SlotForCode(ByVal Code As String) As Integer
        If Len(Code) > 0 Then
            On Error Resume Next
            ' A missing code raises an error that is skipped, which leaves the default result of
            ' 0.
            SlotForCode = CType(Items.Item(Code), RTB).Slot
        Else
            Return (0)
        End If
    End Function
    ''' <summary>
    ''' Blanking the code writes five spaces into the slot. Once the RTB is removed from Items,
    ''' GetSlot treats its slot as free again.
    ''' </summary>
    Friend Sub Remove(ByVal Code As String)
        If Len(Code) > 0 Then
            On Error Resume Next
            Dim rTB As RTB = Items.Item(Code)
            Items.Remove(Code)
            CancelRealTimeBars(rTB.ReqID)
            rTB.Code = "" : WriteBarCode(rTB) 'The VB will follow in its own good time
            rTB.ReqID = 0
            If RTBQueue.Count > 0 Then RTBQueue.Remove(Code)
        End If
    End Sub
    ''' <summary>
    ''' Returns 0 when the code is unknown or no bar has arrived yet.
    ''' </summary>
    Friend Function LastRTBPrice(ByVal Code As String) As Single

        On Error Resume Next
        Dim vrTC As RTB


        If Len(Code) > 0 Then
            On Error Resume Next
            If (Not Items Is Nothing) Then
                vrTC = Items.Item(Code)
                If (Not IsNothing(vrTC)) Then
                    If (Not IsNothing(vrTC.LastRTB)) Then Return vrTC.LastRTB.Close
                End If
            End If
        End If

    End Function
    Private LastRTBCheck As Integer = 0
    Friend Sub MonitorRTBsubscriptions()
        Dim vstrCode As String
        On Error Resume Next


        ' Starting from 0, the sixth call runs the check, and after that every fifth call does,
        ' because the counter resets to 1.
        LastRTBCheck += 1
        If LastRTBCheck > 5 Then
            LastRTBCheck = 1
            'We don't have any RTBs on hours away from market open
            For Each vrTC As RTB In Items
                ' A code counts as stale when its last bar was stamped more than 10 market seconds
                ' ago.
                If MarketSeconds - vrTC.RTBTime > 10 Then
                    'The RTB is stale. But only deal with this if it is due to be stale.
                    If vrTC.ReqID > 0 Then
                        vstrCode = vrTC.Code
                        If Not vrTC.Tick2RTB Then
                            vrTC.Tick2RTB = True          'This should stop the errors because it will send 
                            R2.Add(vstrCode)              '  many streams of nulls to the VB if left to stand
                        End If
                        ' RenewRequest resets RTBSubscribedAt, so a code that stays stale is
                        ' resubscribed at most once every 120 seconds.
                        If (Now - vrTC.RTBSubscribedAt).TotalSeconds > 120 Then
                            'We have never picked up a proper tick on this R2. Let's kick it again.
                            If IBBugLog.Ready Then IBBugLog.AddTimed("Renew RTB " & vstrCode & ". ReqID# " & vrTC.ReqID.ToString)

                            RenewRequest(vstrCode)
                            If IBBugLog.Ready Then frmIBErrors.AddRTBError(vrTC.ReqID, vstrCode)

                        Else
                            If IBBugLog.Ready Then IBBugLog.AddTimed("Stale RTB " & vstrCode & ". ReqID# " & vrTC.ReqID.ToString)

                        End If
                        ' The last bar is rebuilt from the latest tick price, widening Low and
                        ' High to include it and filling any empty Open or Low.
                        Dim rTK As OneTick = rTM.Items.Item(vrTC.Code)
                        If Not rTK Is Nothing Then
                            Dim vOB = vrTC.LastRTB
                            If Not IsNothing(vOB) Then
                                With vOB
                                    .LastFrame = MarketSeconds
                                    .TimeSinceMidnight = (.StartDate - MarketOpenTime.Date).TotalSeconds
                                    .Close = rTK.LastPrice
                                    If .Low < 0.01 Then .Low = .Close
                                    If .Open < 0.01 Then .Open = .Close
                                    If .Close < .Low Then .Low = .Close
                                    If .Close > .High Then .High = .Close
                                    .Volume = 1
                                End With
                                If Not vrTC.Tick2RTB Then
                                    WriteBarOnly(vOB)
                                    rHM.UpdateStockWithRTB(vrTC.Code, vOB)
                                End If
                            End If
                        End If
                    End If
                Else
                    ' A fresh bar takes the code out of the R2 fallback.
                    If vrTC.Tick2RTB Then
                        R2.Remove(vrTC.Code)
                        vrTC.Tick2RTB = False
                    End If
                End If
            Next
            If R2.HasRTBs Then R2.WriteTicksToRTB()
        End If
    End Sub
    Friend Sub RenewRequest(ByVal Code As String)
        Dim vintReqID As Integer

        On Error Resume Next
        Dim vrTC As RTB = Nothing
        ' A missing key leaves vrTC as Nothing, so an unknown code falls through to Add.
        vrTC = Items(Code)
        If Not IsNothing(vrTC) Then
            vintReqID = vrTC.ReqID
            If vintReqID > 0 Then CancelRealTimeBars(vintReqID)
            vrTC.ReqID = GetNextID()
            AddReqID(vrTC.ReqID, Code)
            RequestRealTimeBars(Code, vrTC.ReqID)
            vrTC.RTBSubscribedAt = Now
        Else
            Add(Code)
        End If
    End Sub

    Friend RTBQueue As New Collection
    Private LastRTBRequest As Date

    ''' <summary>
    ''' Requests 5-second TRADES bars within regular trading hours. SPX is requested as a CBOE index
    ''' and every other code as a SMART-routed stock. Request IDs below 1 are ignored.
    ''' </summary>
    Friend Sub RequestRealTimeBars(ByVal Code As String, ByVal ReqID As Integer)

        Dim wContract As New IBApi.Contract

        On Error Resume Next

        If ReqID < 1 Then Exit Sub

        If IsNothing(RTBQueue.Item(Code)) Then RTBQueue.Add(Code, Code)

        'Productions requests without a space will be more efficient
        wContract.LocalSymbol = Replace(Code, ".", " ")
        If Code <> "SPX" Then
            wContract.SecType = "STK"
            wContract.Exchange = "SMART"
            wContract.PrimaryExch = "ISLAND"
        Else
            wContract.SecType = "IND"
            wContract.Exchange = "CBOE"
            wContract.PrimaryExch = "CBOE"
        End If
        wContract.ConId = 0
        wContract.Currency = "USD"

        IBTWS.reqRealTimeBars(ReqID, wContract, 5, "TRADES", True, Nothing)
        LastRTBRequest = Now

        RTBQueue.Remove(Code)

        If IBBugLog.Ready Then IBBugLog.AddTimed("RequestRealTimeBars " & Code & " " & ReqID.ToString)
    End Sub
    ''' <summary>
    ''' Cancels at IBTWS and drops the ID-to-code entry, so later bars under that ID are no longer
    ''' recognised.
    ''' </summary>
    Friend Sub CancelRealTimeBars(ByVal ReqID As Integer)
        On Error Resume Next
        If ReqID < 1 Then Exit Sub

        IBTWS.cancelRealTimeBars(ReqID)
        ReqIDs.Remove(ReqID.ToString)
    End Sub
    ''' <summary>
    ''' Bars for an unrecognised ID have their subscription cancelled, which stops orphaned streams.
    ''' Open and Low below 0.01 are replaced by Close, and Volume is stored multiplied by 100.
    ''' </summary>
    Friend Sub UpdateRealTimeBars(ByVal ReqID As Integer, ByVal Seconds As Long, ByVal Open As Single, ByVal High As Single, ByVal Low As Single, ByVal Close As Single, ByVal Volume As Integer)
        On Error Resume Next
        Dim vrTC As RTB
        Dim vstrCode As String
        Dim rTK As OneTick


        If ReqID < 1 Then Exit Sub
        vrTC = FindByReqID(ReqID)
        If vrTC Is Nothing Then
            CancelRealTimeBars(ReqID)
            Exit Sub
        End If
        vstrCode = ReqIDs.Item(ReqID.ToString)
        If Len(vstrCode) = 0 Then Exit Sub

        If StockDebugVisible Then If vstrCode = CurrentStockCode Then frmStockDebug.RecordRTB(Close)

        Dim vOB As New OneRTB
        With vOB
            .ReqID = ReqID
            .Code = vstrCode
            ' Five seconds are added to the reported bar time before it is converted to market
            ' time.
            .StartDate = TimeToMarketTime(Seconds + 5)
            .LastFrame = MarketSeconds
            .TimeSinceMidnight = (.StartDate - MarketOpenTime.Date).TotalSeconds
            .Open = Open
            If .Open < 0.01 Then .Open = Close
            .High = High
            .Low = Low
            If .Low < 0.01 Then .Low = Close
            .Close = Close
            .Volume = Volume * 100
            vrTC.LastRTB = vOB
            ' Stamps the freshness that MonitorRTBsubscriptions compares against.
            vrTC.RTBTime = .LastFrame
            rTK = rTM.Items.Item(vrTC.Code)
            If Not rTK Is Nothing Then
                ' The tick price is overwritten only when the tick is older than this bar.
                If rTK.TickTime < .LastFrame Then
                    rTK.LastPrice = Close
                    rTM.WriteFullTick(rTK)
                    If BidAskVisible Then If vstrCode = CurrentStockCode Then frmAsk.FixLast()
                    rTM.WriteCycles()
                End If
            End If
            ' A bar older than the newest one already accepted updates the tick but is not written
            ' to a slot.
            If vrTC.LastBarStart <= .StartDate Then
                vrTC.LastBarStart = .StartDate
                If vrTC.Slot = 0 Then
                    vrTC.Slot = GetSlot()
                    WriteBarCode(vrTC)
                End If
                .Slot1 = vrTC.Slot
                ' IDs only increase, so a bar arriving under an ID lower than the RTB's current
                ' one belongs to a replaced subscription.
                If vrTC.ReqID > .ReqID Then CancelRealTimeBars(.ReqID)

                If Not vrTC.Tick2RTB Then
                    WriteBarOnly(vOB)
                    rHM.UpdateStockWithRTB(vrTC.Code, vOB)
                End If
                rTK.LastRTBPrice = Close
            End If
            If vstrCode = "SPX" Then
                If ATStatusVisible Then frmATStatus.tmrSendContracts.Enabled = True
            End If
            If ShowDataVisible Then frmShowData.SetRTB(vstrCode, vrTC.Slot, rTK.LastRTBPrice)
        End With

    End Sub
    ''' <summary>
    ''' Takes a bar built elsewhere, stamps it 5 seconds after LastMarketTime, gives the code a slot
    ''' if it has none, and writes it as the last bar for that code.
    ''' </summary>
    Friend Sub UpdateRealTimeBars(ByVal Code As String, ByVal b1 As OneRTB)

        Dim vrTC As RTB


        On Error Resume Next

        If Len(Code) = 0 Then Exit Sub

        vrTC = Items.Item(Code)
        With b1
            .StartDate = LastMarketTime.AddSeconds(5)
            .LastFrame = MarketSeconds
            .TimeSinceMidnight = (.StartDate - MarketOpenTime.Date).TotalSeconds
            If .Slot1 = 0 Then
                If vrTC.Slot = 0 Then
                    vrTC.Slot = GetSlot()
                    WriteBarCode(vrTC)
                End If
                b1.Slot1 = vrTC.Slot
            End If
        End With
        If Not IsNothing(b1) Then
            vrTC.LastRTB = b1
            rTM.StoreLastRTBReference(Code, b1.Close)
            WriteBarOnly(b1)
            rHM.UpdateStockWithRTB(Code, b1)
        End If
    End Sub
    ''' <summary>
    ''' Byte 1201 holds the highest slot number in use, which tells the reader how many slots to
    ''' scan.
    ''' </summary>
    Private Sub WriteCount()
        Dim vintHighest As Integer

        vintHighest = 0
        For Each vrTC As RTB In Items
            If vrTC.Slot > vintHighest Then vintHighest = vrTC.Slot
        Next

        sm.WriteByte(CByte(vintHighest), 1201)
    End Sub
    Private mbytCycle As Byte
    ''' <summary>
    ''' Byte 1200 cycles through 1 to 254: 253 becomes 254, and 254 wraps to 0 and then 1, so it is
    ''' never 0 or 255 after the first write.
    ''' </summary>
    Private Sub WriteCycles()

        If mbytCycle > (255 - 2) Then mbytCycle = 0
        mbytCycle += 1
        sm.WriteByte(mbytCycle, 1200)
    End Sub
    ''' <summary>
    ''' Codes longer than five characters are cut, shorter ones are space-padded, and an empty code
    ''' clears the field. The highest-slot byte is rewritten even when no slot is assigned.
    ''' </summary>
    Friend Sub WriteBarCode(ByRef b As RTB)
        Dim vintMemPointer As Integer

        On Error Resume Next

        If b.Slot > 0 Then
            vintMemPointer = memBase + ((b.Slot - 1) * BlockSize)
            sm.WriteString(Left(b.Code & mstrPad, 5), vintMemPointer)
        End If
        WriteCount()
    End Sub
    ''' <summary>
    ''' Writes six integers after the code field: time since midnight, then Open, High, Low and
    ''' Close in hundredths, then Volume. For example, 45.67 is stored as 4567. The cycle byte is
    ''' bumped afterwards so the reader sees the new bar.
    ''' </summary>
    Friend Sub WriteBarOnly(ByRef b1 As OneRTB)
        Dim vintMemPointer As Integer

        On Error Resume Next

        vintMemPointer = memBase + ((b1.Slot1 - 1) * BlockSize) + 5
        sm.WriteInt32(b1.TimeSinceMidnight, vintMemPointer)
        sm.WriteInt32(CInt(b1.Open * 100), vintMemPointer + 4)
        sm.WriteInt32(CInt(b1.High * 100), vintMemPointer + 8)
        sm.WriteInt32(CInt(b1.Low * 100), vintMemPointer + 12)
        sm.WriteInt32(CInt(b1.Close * 100), vintMemPointer + 16)
        sm.WriteInt32(b1.Volume, vintMemPointer + 20)
        WriteCycles()
    End Sub
End Class
''' <summary>
''' One bar's values, including Slot1, the slot it is written to.
''' </summary>
Public Class OneRTB
    Friend Code As String
    Friend Slot1 As Integer
    Friend ReqID As Integer
    Friend Open As Single
    Friend High As Single
    Friend Low As Single
    Friend Close As Single
    Friend Volume As Integer
    Friend StartDate As Date
    Friend TimeSinceMidnight As Integer
    Friend LastFrame As Integer
End Class
''' <summary>
''' LastBarStart starts at 1970 so the first real bar always passes the ordering check.
''' RTBSubscribedAt is reset on every renewal, not only the first request.
''' </summary>
Public Class RTB
    Friend Code As String
    Friend Slot As Integer
    Friend ReqID As Integer
    Friend LastBarStart As Date = "Jan 1 1970"
    Friend LastRTB As OneRTB
    Friend Tick2RTB As Boolean             'The stock is currently being passed to the VB as part of my fake RTB
    Friend RTBTime As Integer               'Keep resetting this to MarketSeconds until the RT is stale
    Friend RTBSubscribedAt As Date          'First time we asked for this one.
End Class
End Namespace
