Imports System.Reflection

Namespace IB_Data_Feed.Tests
    ''' <summary>The trade timer and the rules the jobs rest on: request-id routing, market time, stale ticks.</summary>
    <Collection("2 Feed")>
    Public Class RuleTests
        Private ReadOnly F As Feed
        Public Sub New(f As Feed)
            Me.F = f
        End Sub

        ''' <summary>Fires a timer's Tick as its interval would.</summary>
        Private Shared Sub Tick(t As Timer)
            GetType(Timer).GetMethod("OnTick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(t, {EventArgs.Empty})
        End Sub

        ''' <summary>An order sent with ShowTimer on starts a 2-minute timer in Positions: balloons at 30/20/10 s,
        ''' "#SPY# timer" spoken at 0; the close icon hides it.</summary>
        <Fact>
        Public Sub OrderWithShowTimerRunsTheTradeTimer()
            F.Stocks("SPY")
            Dim Spy = Function() If(OLM.OptionLists.Contains("SPY"), CType(OLM.OptionLists("SPY"), OptionList), Nothing)
            Assert.True(F.WaitFor(Function() Spy() IsNot Nothing AndAlso Spy().GetSortedCalls(0).Count > 5, 120), "no SPY option list")
            Dim b As frmBuyConfirm = F.Ui(Function()
                                              Feed.Form(Of frmPositions).Display()
                                              OMS.Confirm = False
                                              OMS.ShowTimer = True
                                              Dim o As OptionInfo = Spy().FindNearestOption(Spy().GetSortedCalls(0), Spy().StockBasePrice)
                                              Return OSM.StartBuyConfirm(o.OptCode, "SPY", False, True, True, "")
                                          End Function)
            Assert.True(F.WaitFor(Function() b.OPrice.Ask > 0.01, 120), "no option quote")
            Dim t As CountDownTimer = F.Ui(Function()
                                               b.FillPrices(True)
                                               b.txtPrice.Text = "0.05"
                                               b.txtContracts.Text = "1"
                                               b.cmdSend.PerformClick()
                                               Return Feed.Form(Of frmPositions).TradeTimer1
                                           End Function)
            Try
                Assert.True(F.Ui(Function() t.Visible AndAlso t.lblCode.Text = "SPY" AndAlso t.lblTime.Text = "2:00"), "no timer")
                Dim Balloons As List(Of String) = F.Ui(Function()
                                                           Dim l As New List(Of String)
                                                           Do While t.TimeLeft > 0
                                                               Tick(If(t.tmr10Sec.Enabled, t.tmr10Sec, t.tmrSec))
                                                               If Not l.Contains(t.TrayIcon.BalloonTipText) Then l.Add(t.TrayIcon.BalloonTipText)
                                                           Loop
                                                           Return l
                                                       End Function)
                Assert.Equal({"", "SPY at 30 seconds left", "SPY at 20 seconds left", "SPY at 10 seconds left"}, Balloons)
                Assert.Equal("#SPY# timer", F.Ui(Function() AppSharedMemory.SMHP.GetString(980005, AppSharedMemory.SMHP.GetByte(980004))))
                F.Ui(Sub() Feed.Raise(t.picExit, "OnClick", EventArgs.Empty))
                Assert.False(F.Ui(Function() t.Visible OrElse t.tmrSec.Enabled))
            Finally
                ' The low buy stays working until cancelled.
                F.WaitFor(Function() IBOM.AllOrderDetails.Values.Any(Function(p) p.ConID = b.MyOrder.ConID AndAlso p.status = "Submitted"), 30)
                F.Ui(Sub()
                         OMS = New OrderSettings
                         IBOM.CancelPendingContracts(b.MyOrder.ConID, "")
                         Feed.Form(Of frmPositions).Close()
                     End Sub)
            End Try
        End Sub

        ''' <summary>Request ids (MainForm): a tick with another series' id (history) does not reach the tick manager even
        ''' where it would be known there; errors of series 5 and of a pending series-6 request go to SCM (which drops the
        ''' latter), others are written back; the handshake's nextValidId is dropped while IBOM is not Ready.</summary>
        <Fact>
        Public Sub CallbacksAreRoutedByRequestIdSeries()
            Const TickId As Integer = 700701, HistoryId As Integer = 700700
            Dim M As MainForm = F.Ui(Function() Feed.Form(Of MainForm)())
            Dim T As New OneTick With {.Code = "RULEZ", .TickSubscribedAt = Now}
            Dim Version As Byte = F.Ui(Function()
                                           TM.Items.Add(T, T.Code)
                                           TM.ReqIDs.Add(T.Code, CStr(TickId))
                                           TM.ReqIDs.Add(T.Code, CStr(HistoryId))
                                           OLM.OptionReqIDs.Add(700706, New IBApi.Contract)
                                           Return AppSharedMemory.SMIBO.GetByte(6)
                                       End Function)
            Try
                M.tickPrice(HistoryId, 1, 1.5, Nothing)
                M.tickPrice(TickId, 2, 2.5, Nothing)
                Assert.True(F.WaitFor(Function() T.Ask = 2.5F, 5), "the tick id did not reach TM")
                Assert.Equal(0F, F.Ui(Function() T.Bid))
                For Each id As Integer In {700706, 700713, TickId, 700705}
                    M.error(id, 321, "routing test", "")
                Next
                Assert.True(F.WaitFor(Function() AppSharedMemory.SMIBO.GetInt32(7) = 700705, 5), "no error written back")
                Assert.Equal((Version + 2) Mod 254 + 1, CInt(F.Ui(Function() AppSharedMemory.SMIBO.GetByte(6))))
                Assert.False(F.Ui(Function() OLM.OptionReqIDs.ContainsKey(700706)))
                ' The handshake: IBOM.FirstThings has made it Ready by now.
                Assert.True(F.WaitFor(Function() IBOM.Ready, 150))
                Dim Last As Integer = F.Ui(Function()
                                               IBOM.Ready = False
                                               Return IBOM.LastOrderNumber
                                           End Function)
                M.nextValidId(Last + 5)
                Assert.Equal(Last, F.Ui(Function() IBOM.LastOrderNumber))
                F.Ui(Sub() IBOM.Ready = True)
                M.nextValidId(Last + 5)
                Assert.True(F.WaitFor(Function() IBOM.LastOrderNumber = Last + 5, 5))
            Finally
                F.Ui(Sub()
                         IBOM.Ready = True
                         TM.Items.Remove(T.Code)
                         TM.ReqIDs.Remove(CStr(TickId))
                         TM.ReqIDs.Remove(CStr(HistoryId))
                         OLM.OptionReqIDs.Remove(700706)
                     End Sub)
            End Try
        End Sub

        ''' <summary>Market time (TimeUpdateMarket): shut with 0 s before the open and after the close; a Saturday inside
        ''' session hours counts its seconds but stays shut. The stand-in's current time puts the feed back.</summary>
        <Fact>
        Public Sub MarketIsShutBeforeOpenAfterCloseAndOnWeekends()
            Dim States As List(Of String) = F.Ui(Function()
                                                     Dim Seconds As Integer = MarketSeconds
                                                     ' The stand-in's time now: the last resync plus the seconds counted since.
                                                     Dim Current As Long = CLng((MarketTimeUTC - epoch).TotalSeconds + (MarketNow - MarketTime).TotalSeconds)
                                                     Dim Market As Date = MarketNow, Start As Date = Date.Now, D As Date = Market.Date
                                                     Dim l As New List(Of String)
                                                     For Each At As Date In {D.AddHours(8), D.AddHours(17), D.AddDays((13 - D.DayOfWeek) Mod 7).AddHours(10)}
                                                         ' Second 45 of a minute leaves the minute events alone.
                                                         MarketOpenSet = False
                                                         TimeUpdateMarket(Current + CLng((At.AddSeconds(45) - Market).TotalSeconds))
                                                         l.Add($"{MarketOpen} {MarketSeconds} {BeforeMarket} {AfterMarket}")
                                                     Next
                                                     MarketOpenSet = False
                                                     TimeUpdateMarket(Current + CLng((Date.Now - Start).TotalSeconds))
                                                     l.Add($"{MarketOpen} {Math.Abs(MarketSeconds - Seconds) <= 2}")
                                                     Return l
                                                 End Function)
            Assert.Equal({"False 0 True False", "False 0 False True", "False 1845 False False", "True True"}, States)
        End Sub

        ''' <summary>Stale ticks (TM.MonitorTickSubscription): no price change for over 90 market s on a subscription over
        ''' 120 s old renews it under a new tick id and lists it in the IB errors.</summary>
        <Fact>
        Public Sub StaleTicksAreRenewed()
            F.Stocks("SPY")
            Assert.True(F.WaitFor(Function() TM.SlotForCode("SPY") > 0, 10))
            Dim Ids As Integer() = F.Ui(Function()
                                            Dim T As OneTick = TM.Items("SPY")
                                            Dim Old As Integer = T.ReqID, First As Boolean = FirstMinute
                                            T.TickTime = MarketSeconds - 91
                                            T.TickSubscribedAt = Now.AddSeconds(-121)
                                            FirstMinute = False
                                            ' Its body runs once in five calls.
                                            For i As Integer = 1 To 5
                                                TM.MonitorTickSubscription()
                                            Next
                                            FirstMinute = First
                                            Return {Old, T.ReqID}
                                        End Function)
            Assert.True(Ids(1) > Ids(0) AndAlso Ids(1) Mod 7 = ActiveTypes.AMTick, String.Join(" ", Ids))
            Assert.True(F.Ui(Function() CStr(TM.ReqIDs(CStr(Ids(1)))) = "SPY" AndAlso Not TM.ReqIDs.Contains(CStr(Ids(0)))))
            Assert.True(F.Ui(Function() Feed.Form(Of frmIBErrors).grd.Rows.Cast(Of DataGridViewRow).Any(
                                 Function(r) CStr(r.Cells(0).Value) = CStr(Ids(1)) AndAlso CStr(r.Cells(3).Value) = "Tick Stale/missing from IB")))
        End Sub

        ''' <summary>Slots (GetSlot of ticks and bars): with every slot held, 0 comes back instead of an endless search.</summary>
        <Fact>
        Public Sub FullSlotTablesGiveNoSlot()
            Dim T As New StockTickManager With {.MaxStocks = 2}
            Dim B As New StockBarManager With {.MaxStocks = 2}
            For Slot As Integer = 1 To 2
                T.Items.Add(New OneTick With {.Code = "S" & Slot, .Slot = Slot}, "S" & Slot)
                B.Items.Add(New RTB With {.Code = "S" & Slot, .Slot = Slot}, "S" & Slot)
            Next
            Assert.Equal({0, 0}, {T.GetSlot(), B.GetSlot()})
        End Sub

        ''' <summary>Option chain (GotExpiry, BuildLists): expiries arriving latest first are kept nearest first, and a
        ''' single expiry within five weeks gives one block to request.</summary>
        <Fact>
        Public Sub OptionListKeepsNearestExpiryFirst()
            Dim L As OptionList = F.Ui(Function()
                                           Dim O As New OptionList With {.StockCode = "NEAR"}
                                           O.GotExpiry(New HashSet(Of String) From {Today.AddDays(40).ToString("yyyyMMdd"), Today.AddDays(3).ToString("yyyyMMdd")})
                                           O.BuildLists()
                                           Return O
                                       End Function)
            Assert.Equal(Tuple.Create(1, Today.AddDays(3)), Tuple.Create(L.MaxBlocks, L.ExpiryBlocks(0).Date))
        End Sub
    End Class
End Namespace
