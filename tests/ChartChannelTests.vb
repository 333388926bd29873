Imports System.Drawing
Imports System.Threading

Namespace IB_Data_Feed.Tests
    ''' <summary>
    ''' The charting program's channel (request sizes, bar reloads, current stock, mood, command byte,
    ''' speech, keystrokes, errors) and the feed's own screens, through the running program.
    ''' </summary>
    <Collection("2 Feed")>
    Public Class ChartChannelTests
        Private ReadOnly F As Feed
        Public Sub New(f As Feed)
            Me.F = f
        End Sub

        Private Function RequestIDs(Code As String) As String
            Return F.Ui(Function() CType(HM.Stocks(Code), Stock).ReqID & " " & CType(BM.Items(Code), RTB).ReqID & " " & CType(TM.Items(Code), OneTick).ReqID)
        End Function
        Private Sub StocksReady(ParamArray Codes As String())
            F.Stocks(Codes)
            Assert.True(F.WaitFor(Function() Codes.All(Function(c) HM.SlotForCode(c) > 0 AndAlso BM.SlotForCode(c) > 0 AndAlso TM.SlotForCode(c) > 0), 10))
        End Sub

        ''' <summary>The chart's sizes are taken; its mode flags (none here) stay off.</summary>
        <Fact>
        Public Sub ChartSizesAndModeFlagsAreRead()
            Assert.True(F.Ui(Function() RM.MaxRequestStocks = Feed.MaxStocks AndAlso RM.StockCodeSize = 5))
            Assert.False(F.Ui(Function() RM.SPXMode Or RM.RendaNia Or RM.LuxuryEdition))
        End Sub

        ''' <summary>A bar reload with a higher counter renews history, bars and ticks; the same counter again does nothing.</summary>
        <Fact>
        Public Sub BarReloadRenewsOnHigherCounterOnly()
            StocksReady("SPY")
            Dim Before As String = RequestIDs("SPY")
            Dim Counter As Integer = F.Ui(Function() CType(HM.Stocks("SPY"), Stock).ReloadCounter) + 2
            Dim Entry As String = "SPY  " & ChrW(Counter \ 256) & ChrW(Counter Mod 256)
            ' The area's version bytes come out as letters ("d", "e"), which are taken as they are.
            F.Ui(Sub() AppSharedMemory.SMIBI.WriteByte(99, 12))
            F.WriteArea(Feed.BarArea, Feed.BarAreaLength, Entry, 12)
            Assert.True(WaitUntil(Function() RequestIDs("SPY").Split(" "c).Zip(Before.Split(" "c), Function(a, b) a <> b).All(Function(x) x), 10), "not renewed")
            Dim After As String = RequestIDs("SPY")
            F.WriteArea(Feed.BarArea, Feed.BarAreaLength, Entry, 12)
            Thread.Sleep(2500)
            Assert.Equal(After, RequestIDs("SPY"))
        End Sub

        ''' <summary>The chart's IBRestart command renews every stock's requests and says so on the main window.</summary>
        <Fact>
        Public Sub RestartRenewsAllStocks()
            StocksReady("SPY", "AAPL")
            Dim Before As String = RequestIDs("SPY") & RequestIDs("AAPL")
            F.Command(CommandCodes.IBRestart)
            Assert.True(F.WaitFor(Function() F.Main.lblStatus2.Text.StartsWith("Restarted") AndAlso F.Main.lblStatus2.Text.Contains("AAPL"), 5))
            Assert.NotEqual(Before, RequestIDs("SPY") & RequestIDs("AAPL"))
        End Sub

        ''' <summary>The chart's current stock reaches the open Bid/Ask window, which shows that stock's prices.</summary>
        <Fact>
        Public Sub CurrentStockReachesBidAsk()
            StocksReady("SPY", "AAPL")
            F.Command(CommandCodes.ShowFocusBidAsk)
            For Each c As String In {"AAPL", "SPY"}
                F.CurrentStock(c)
                Assert.True(F.WaitFor(Function() CurrentStockCode = c AndAlso Feed.Form(Of frmAsk)().Text = "Bid Ask " & c, 5))
                Dim Low As Integer = If(c = "SPY", 500, 200)
                Assert.True(F.WaitFor(Function() Val(Feed.Form(Of frmAsk)().lBidPrice.Text) > Low AndAlso Val(Feed.Form(Of frmAsk)().lAskPrice.Text) >= Val(Feed.Form(Of frmAsk)().lBidPrice.Text) AndAlso Val(Feed.Form(Of frmAsk)().lLastPrice.Text) > Low, 30), c & " prices")
            Next
            F.Ui(Sub() Feed.Form(Of frmAsk)().Close())
        End Sub

        ''' <summary>Clicks on a code in the feed summary send it back to the chart (left: change, right: mini chart),
        ''' but a left click waits while a change from the chart is unread.</summary>
        <Fact>
        Public Sub StockChoiceGoesBackToChart()
            StocksReady("SPY", "AAPL")
            F.CurrentStock("SPY")
            F.Command(CommandCodes.ShowData)
            Dim Row As Integer = F.Ui(Function() HM.SlotForCode("AAPL")) - 1
            Assert.True(F.WaitFor(Function() CStr(Feed.Form(Of frmShowData)().grd.Rows(Row).Cells(0).Value) = "AAPL", 15))
            Dim Click = Sub(b As MouseButtons) Feed.Raise(Feed.Form(Of frmShowData)().grd, "OnCellMouseDown", New DataGridViewCellMouseEventArgs(0, Row, 1, 1, New MouseEventArgs(b, 1, 1, 1, 0)))
            Dim Counter As Byte = F.Ui(Function() AppSharedMemory.SMHP.GetByte(AppCommon.HMLStockCode + 5))
            F.Ui(Sub()
                     RM.HasNewCurrentStock = True
                     Click(MouseButtons.Left)
                     RM.HasNewCurrentStock = False
                 End Sub)
            Assert.Equal(Counter, F.Ui(Function() AppSharedMemory.SMHP.GetByte(AppCommon.HMLStockCode + 5)))
            F.Ui(Sub() Click(MouseButtons.Left))
            Assert.Equal("AAPL", F.Ui(Function() AppSharedMemory.SMHP.GetString(AppCommon.HMLStockCode, 5)).Trim)
            Assert.NotEqual(Counter, F.Ui(Function() AppSharedMemory.SMHP.GetByte(AppCommon.HMLStockCode + 5)))
            Dim Mini As Byte = F.Ui(Function() AppSharedMemory.SMHP.GetByte(AppCommon.HMLMiniCode + 5))
            F.Ui(Sub() Click(MouseButtons.Right))
            Assert.Equal("AAPL", F.Ui(Function() AppSharedMemory.SMHP.GetString(AppCommon.HMLMiniCode, 5)).Trim)
            Assert.NotEqual(Mini, F.Ui(Function() AppSharedMemory.SMHP.GetByte(AppCommon.HMLMiniCode + 5)))
            F.Ui(Sub() Feed.Form(Of frmShowData)().Close())
        End Sub

        ''' <summary>The feed summary lists each slot's history, 5-second bar and tick, in visible text.</summary>
        <Fact>
        Public Sub FeedSummaryShowsEachSlot()
            StocksReady("SPY")
            F.Command(CommandCodes.ShowData)
            Assert.True(F.WaitFor(Function() ShowDataVisible AndAlso Val(Feed.Form(Of frmShowData)().grd.Rows(BM.SlotForCode("SPY") - 1).Cells(1).Value) > 500 AndAlso
                                      Val(Feed.Form(Of frmShowData)().grd.Rows(TM.SlotForCode("SPY") - 1).Cells(2).Value) > 500 AndAlso
                                      Feed.Form(Of frmShowData)().grd.Rows(TM.SlotForCode("SPY") - 1).Cells(2).Style.ForeColor.A = 255, 30))
            F.Ui(Sub() Feed.Form(Of frmShowData)().Close())
        End Sub

        ''' <summary>The stock monitor follows the current stock's ticks and 5-second bars.</summary>
        <Fact>
        Public Sub MonitorFollowsCurrentStock()
            StocksReady("SPY")
            F.CurrentStock("SPY")
            F.Command(CommandCodes.ShowFocusMonitor)
            Assert.True(F.WaitFor(Function() StockDebugVisible AndAlso Feed.Form(Of frmStockDebug)().Text.StartsWith("Monitor - SPY") AndAlso
                                      Feed.Form(Of frmStockDebug)().lbTick.Items.Count > 2 AndAlso Feed.Form(Of frmStockDebug)().lbRTB.Items.Count > 0, 30))
            F.Ui(Sub() Feed.Form(Of frmStockDebug)().Close())
        End Sub

        ''' <summary>The chart's mood byte is taken, but the bad-mood picture is for the Luxury edition only.</summary>
        <Fact>
        Public Sub MarketMoodNeedsLuxuryEdition()
            F.Command(CommandCodes.ShowFocusFastTrade)
            F.Ui(Sub() AppSharedMemory.SMIBI.WriteByte(1, 10))
            Assert.True(F.WaitFor(Function() RM.MarketMoodBits = 1, 5))
            Assert.False(F.Ui(Function() Feed.Form(Of FastTrade)().picMoodBad.Visible))
            F.Ui(Sub()
                     AppSharedMemory.SMIBI.WriteByte(0, 10)
                     Feed.Form(Of FastTrade)().Close()
                 End Sub)
        End Sub

        ''' <summary>A command opens its window; the same byte again does nothing until it changes. (Under Xvfb
        ''' without a window manager no window takes the focus, so that part is not checked.)</summary>
        <Fact>
        Public Sub CommandByteActsOnChange()
            F.Ui(Sub() If ErrorListVisible Then Feed.Form(Of frmIBErrors)().Close())
            F.Command(CommandCodes.ShowFocusIBErrors)
            Assert.True(F.Ui(Function() ErrorListVisible AndAlso Feed.Form(Of frmIBErrors)().Visible))
            F.Ui(Sub()
                     Feed.Form(Of frmIBErrors)().Close()
                     AppSharedMemory.SMIBI.WriteByte(CommandCodes.ShowFocusIBErrors, 13)
                 End Sub)
            Thread.Sleep(2500)
            Assert.False(F.Ui(Function() ErrorListVisible))
            F.Command(CommandCodes.ShowFocusIBErrors)
            Assert.True(F.Ui(Function() ErrorListVisible AndAlso Feed.Form(Of frmIBErrors)().Visible))
            F.Ui(Sub() Feed.Form(Of frmIBErrors)().Close())
        End Sub

        ''' <summary>A spoken notice goes to the chart's speech block and the audio log only while the log
        ''' is open; its fading box shows either way and closes itself.</summary>
        <Fact>
        Public Sub NoticeSpeaksOnlyWithAudioLogOpen()
            Const Said As String = "Need to enable those Keystrokes"
            F.Ui(Sub() OMS.KeystrokeEnabled = False)
            F.Command(CommandCodes.ShowFocusAudioLog)
            Dim Index As Byte = F.Ui(Function() AppSharedMemory.SMHP.GetByte(980003))
            F.Command(CommandCodes.KeyStrokeCancelAllPendingOrders)
            Assert.NotEqual(Index, F.Ui(Function() AppSharedMemory.SMHP.GetByte(980003)))
            Assert.Equal(Said, F.Ui(Function() AppSharedMemory.SMHP.GetString(980005, AppSharedMemory.SMHP.GetByte(980004))))
            Assert.Equal(Said, F.Ui(Function() Feed.Form(Of frmAudioLog)().grd.Rows(Feed.Form(Of frmAudioLog)().grd.RowCount - 1).Cells(1).Value))
            Assert.True(F.Ui(Function() Feed.Form(Of frmMBox)().Visible AndAlso Feed.Form(Of frmMBox)().Text = "Cancel Orders" AndAlso Feed.Form(Of frmMBox)().lblMessage.Text = Said))
            Assert.True(F.WaitFor(Function() Not Application.OpenForms.OfType(Of frmMBox).Any, 10), "the notice did not fade out")
            Index = F.Ui(Function() AppSharedMemory.SMHP.GetByte(980003))
            F.Ui(Sub() Feed.Form(Of frmAudioLog)().Close())
            F.Command(CommandCodes.KeyStrokeCancelAllPendingOrders)
            Assert.Equal(Index, F.Ui(Function() AppSharedMemory.SMHP.GetByte(980003)))
            Assert.True(F.Ui(Function() Application.OpenForms.OfType(Of frmMBox).Any))
            F.Ui(Sub() Feed.Form(Of frmBuySellSettings)().Close())
        End Sub

        ''' <summary>An unknown symbol's IB error (200) reaches the chart's error block; the error list leaves
        ''' code 200 out but shows the symbol's missing 5-second bars once they are renewed.</summary>
        <Fact>
        Public Sub UnknownSymbolReportsErrors()
            StocksReady("SPY", "ZZZQ")
            Assert.True(F.WaitFor(Function() AppSharedMemory.SMIBO.GetInt32(11) = 200 AndAlso AppSharedMemory.SMIBO.GetString(15, 100).StartsWith("No security definition"), 10))
            Assert.True(F.WaitFor(Function() IBErrors.Count = 0, 5))
            Dim Rows = Function() Feed.Form(Of frmIBErrors)().grd.Rows.Cast(Of DataGridViewRow)
            Assert.DoesNotContain(F.Ui(Function() Rows().Select(Function(r) CStr(r.Cells(1).Value)).ToList), Function(c) c = "200")
            Assert.True(F.WaitFor(Function() Rows().Any(Function(r) CStr(r.Cells(1).Value) = "ZZZQ" AndAlso CStr(r.Cells(3).Value) = "RTB Stale/missing from IB"), 150))
            F.Stocks("SPY")
        End Sub

        ''' <summary>Keys with a modifier, F keys and arrows go to the chart with the form's name; others stay; Alt+Z moves the form home.</summary>
        <Fact>
        Public Sub KeystrokesGoToChart()
            Dim Index = Function() AppSharedMemory.SMHP.GetByte(AppCommon.HMLKeyboardIndex)
            F.Ui(Sub() Feed.Raise(F.Main, "OnKeyUp", New KeyEventArgs(Keys.F5 Or Keys.Control)))
            Dim Slot As Short = CShort(AppCommon.HMLKeyboardIndex + 1 + F.Ui(Index) * 3)
            Assert.Equal(CShort(Keys.F5), F.Ui(Function() AppSharedMemory.SMHP.GetInt16(Slot)))
            Assert.Equal(2, F.Ui(Function() AppSharedMemory.SMHP.GetByte(Slot + 2)))
            Assert.Equal("frmMain", F.Ui(Function() AppSharedMemory.SMHP.GetString(981856, 20)).Trim)
            Dim Last As Byte = F.Ui(Index)
            F.Ui(Sub()
                     Feed.Raise(F.Main, "OnKeyUp", New KeyEventArgs(Keys.A))
                     F.Main.Location = New Point(40, 30)
                     Feed.Raise(F.Main, "OnKeyUp", New KeyEventArgs(Keys.Z Or Keys.Alt))
                 End Sub)
            Assert.Equal(Last, F.Ui(Index))
            Assert.Equal(Point.Empty, F.Ui(Function() F.Main.Location))
        End Sub

        ''' <summary>AlignWindows snaps near edges together; RestoreWindows brings every window to 0,0.</summary>
        <Fact>
        Public Sub AlignAndResetWindows()
            F.Command(CommandCodes.ShowFocusIBErrors)
            F.Command(CommandCodes.ShowFocusMonitor)
            F.Ui(Sub()
                     AppSharedMemory.SMHP.WriteByte(0, 980255)
                     Feed.Form(Of frmIBErrors)().Location = New Point(300, 200)
                     Feed.Form(Of frmStockDebug)().Location = New Point(305, 196)
                 End Sub)
            F.Command(CommandCodes.AlignWindows)
            Assert.Equal(F.Ui(Function() Feed.Form(Of frmIBErrors)().Location), F.Ui(Function() Feed.Form(Of frmStockDebug)().Location))
            F.Ui(Sub() Feed.Form(Of frmStockDebug)().WindowState = FormWindowState.Minimized)
            F.Command(CommandCodes.RestoreWindows)
            Assert.True(F.Ui(Function() Feed.Form(Of frmIBErrors)().Location = Point.Empty AndAlso Feed.Form(Of frmStockDebug)().Location = Point.Empty AndAlso Feed.Form(Of frmStockDebug)().WindowState = FormWindowState.Normal))
            F.Ui(Sub()
                     Feed.Form(Of frmIBErrors)().Close()
                     Feed.Form(Of frmStockDebug)().Close()
                 End Sub)
        End Sub

        ''' <summary>DarkMode and LightMode from the chart repaint the open windows (Fast Trade is always dark).</summary>
        <Fact>
        Public Sub DarkAndLightModeRepaintOpenWindows()
            StocksReady("SPY")
            F.CurrentStock("SPY")
            For Each c As CommandCodes In {CommandCodes.ShowFocusFastTrade, CommandCodes.ShowFocusPositions, CommandCodes.ShowFocusOptionQuad, CommandCodes.DarkMode}
                F.Command(c)
            Next
            Dim Backs = Function() {Feed.Form(Of frmPositions)().BackColor, Feed.Form(Of frmOptionQuad)().BackColor, Feed.Form(Of FastTrade)().BackColor}
            Assert.Equal({DarkBackColor, DarkBackColor, Color.FromArgb(44, 44, 44)}, F.Ui(Backs))
            F.Command(CommandCodes.LightMode)
            Assert.Equal({SystemColors.Control, SystemColors.Control, Color.FromArgb(44, 44, 44)}, F.Ui(Backs))
            F.Ui(Sub()
                     Feed.Form(Of frmPositions)().Close()
                     Feed.Form(Of frmOptionQuad)().Close()
                     Feed.Form(Of FastTrade)().Close()
                 End Sub)
        End Sub
    End Class
End Namespace
