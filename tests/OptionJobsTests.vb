Imports System.Drawing
Imports System.Reflection
Imports Microsoft.Win32

Namespace IB_Data_Feed.Tests
    ''' <summary>
    ''' Tests in the "2 Feed" collection share one Feed and run one after another, so whatever a
    ''' test leaves behind is seen by the next one: the current stock, open forms, registry values
    ''' and shared-memory bytes. The tests close the forms they open and put back the settings they
    ''' change.
    ''' </summary>
    <Collection("2 Feed")>
    Public Class OptionJobsTests
        ''' <summary>
        ''' The collection's Feed, given to the constructor; every test drives the running program
        ''' through it.
        ''' </summary>
        Private ReadOnly F As Feed
        ''' <summary>
        ''' Full registry path for the values these tests write. The cleanup code opens the same
        ''' subkey by its relative path under CurrentUser, so the two spellings must stay in step.
        ''' </summary>
        Private Const SnapKey As String = "HKEY_CURRENT_USER\Software\ZalroRa\IBSnapSlots"
        Public Sub New(f As Feed)
            Me.F = f
        End Sub

        ''' <summary>SPY as the chart's current stock, waiting for its option chain (job 28).</summary>
        Private Function SpyChain() As OptionList
            ' AAPL is registered as the stock to switch away to in the tabs test, and SPX as the
            ' stock Fast Trade may be locked to.
            F.Stocks("SPY", "AAPL", "SPX")
            F.CurrentStock("SPY")
            Assert.True(F.WaitFor(Function() AppCommon.CurrentStockCode = "SPY", 10))
            ' The chain counts as ready only once block 0 holds at least one call. Because AndAlso
            ' short-circuits, Contains is checked first and the indexer is never read before the
            ' SPY list exists.
            Assert.True(F.WaitFor(Function() AppCommon.OLM.OptionLists.Contains("SPY") AndAlso CType(AppCommon.OLM.OptionLists("SPY"), OptionList).Calls(0).Count > 0, 120), "no SPY option contracts")
            Return F.Ui(Function() CType(AppCommon.OLM.OptionLists("SPY"), OptionList))
        End Function

        ''' <summary>An owner's subscribed option of a stock that has a price (job 29).</summary>
        Private Function Quoted(Owner As Integer, Code As String) As Boolean
            ' Quoted walks every ConIDList entry. An entry counts only if its owner set holds
            ' Owner and the item under the same key is for Code, has ReqID above 0 and LastPrice
            ' above 0. For example, an item owned by QuadOFID whose LastPrice is still 0 does not
            ' count yet.
            With AppCommon.OSM
                Return .ConIDList.Any(Function(kv) kv.Value.Contains(Owner) AndAlso .Items(kv.Key).StockCode = Code AndAlso .Items(kv.Key).ReqID > 0 AndAlso .Items(kv.Key).LastPrice > 0)
            End With
        End Function

        ''' <summary>The option chain reaches Option List, Quad and Fast Trade with quotes.</summary>
        <Fact>
        Public Sub OptionChainReachesListQuadAndFastTrade()
            Dim L As OptionList = SpyChain()
            F.Command(CommandCodes.ShowFocusOptionList)
            F.Command(CommandCodes.ShowFocusOptionQuad)
            F.Command(CommandCodes.ShowFocusFastTrade)
            ' Passes once the title names SPY and any cell of any row equals the OptCode of a
            ' block-0 call. Equals(Object, Object) compares the cell value with the string without
            ' throwing on empty cells.
            Assert.True(F.WaitFor(Function() Feed.Form(Of frmOptionList)().Text = "Option List for SPY" AndAlso Feed.Form(Of frmOptionList)().grd.Rows.Cast(Of DataGridViewRow).Any(Function(r) r.Cells.Cast(Of DataGridViewCell).Any(Function(c) L.Calls(0).Cast(Of OptionInfo).Any(Function(o) Equals(c.Value, o.OptCode)))), 30), "no option code in Option List")
            ' The quad must carry its SPY title and also own a quoted SPY option through QuadOFID.
            Assert.True(F.WaitFor(Function() Feed.Form(Of frmOptionQuad)().Text = "Option Quad SPY" AndAlso Quoted(AppCommon.QuadOFID, "SPY"), 120), "no quad quote")
            ' The same stock again re-picks the same contracts: the cleared slots show their values on the next paint.
            Dim Slots = Function() New OptionControl() {Feed.Form(Of frmOptionQuad)().optCallOTM, Feed.Form(Of frmOptionQuad)().optCallITM, Feed.Form(Of frmOptionQuad)().OptPutITM, Feed.Form(Of frmOptionQuad)().OptPutOTM}
            ' All four slots must show a high price before the re-pick, so a blank slot afterwards
            ' can only come from ChangedStock.
            Assert.True(F.WaitFor(Function() Slots().All(Function(c) c.HighPrice.Text <> ""), 60), "no quad high")
            Assert.True(F.Ui(Function()
                                 Feed.Form(Of frmOptionQuad)().ChangedStock()
                                 ' PaintQuad is non-public, so it is called through reflection on
                                 ' the open form. If it is renamed or made Shared, GetMethod
                                 ' returns Nothing and Invoke throws.
                                 GetType(frmOptionQuad).GetMethod("PaintQuad", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Feed.Form(Of frmOptionQuad)(), Nothing)
                                 ' The slots are read right after the forced paint, inside the
                                 ' same lambda, so the check sees what that paint left.
                                 Return Slots().All(Function(c) c.HighPrice.Text <> "")
                             End Function), "the re-picked quad stayed blank")
            ' Fast Trade follows its SPX lock (on by default) or the current stock.
            Assert.True(F.WaitFor(Function() Quoted(AppCommon.FastOFID, "SPX") OrElse Quoted(AppCommon.FastOFID, "SPY"), 120), "no Fast Trade quote")
            ' Closes all three forms so later tests start without them.
            F.Ui(Sub()
                     Feed.Form(Of frmOptionList)().Close()
                     Feed.Form(Of frmOptionQuad)().Close()
                     Feed.Form(Of FastTrade)().Close()
                 End Sub)
        End Sub

        ''' <summary>One tab per expiry, opening on the rollover block; a clicked tab shows that expiry's strikes and is kept across a stock change; tab text follows dark mode.</summary>
        <Fact>
        Public Sub OptionTabsShowOneTabPerExpiry()
            Dim L As OptionList = SpyChain()
            ' The tab checks compare different expiries, so at least two blocks are needed, with
            ' calls in block 1.
            Assert.True(F.WaitFor(Function() L.MaxBlocks >= 2 AndAlso L.Calls(1).Count > 0, 60), "one expiry")
            ' The program picks up Rollover only when GetRolloverSettings runs, so the value is
            ' written first and then reloaded.
            Registry.SetValue(SnapKey, "Rollover", "1")
            F.Ui(Sub() AppCommon.OSM.GetRolloverSettings())
            ' Finally removes the Rollover value even when an assertion fails, so later tests do
            ' not inherit it.
            Try
                F.Command(CommandCodes.ShowFocusOptionTabs)
                ' One tab per expiry: TabCount has to equal MaxBlocks.
                Assert.True(F.WaitFor(Function() Feed.Form(Of frmOptionTabs)().tgTabs.TabCount = L.MaxBlocks, 60), "tabs")
                ' Codes(b) lists the OptCodes of block b's calls.
                Dim Codes = Function(b As Integer) L.Calls(b).Cast(Of OptionInfo).Select(Function(o) o.OptCode).ToList
                ' Shown collects the first-column text of the visible rows that have a value.
                Dim Shown = Function() Feed.Form(Of frmOptionTabs)().grd.Rows.Cast(Of DataGridViewRow).Where(Function(r) r.Visible AndAlso r.Cells(0).Value IsNot Nothing).Select(Function(r) CStr(r.Cells(0).Value)).ToList
                ' OnTab(b) holds when tab b is selected and the grid shows at least one row whose
                ' codes all belong to block b. An empty grid fails it.
                Dim OnTab = Function(b As Integer) F.WaitFor(Function() Feed.Form(Of frmOptionTabs)().tgTabs.SelectedIndex = b AndAlso Shown().Count > 0 AndAlso Shown().All(Function(c) Codes(b).Contains(c)), 10)
                ' Rolling over skips an expiry of today (none on a weekend).
                Dim Roll As Integer = If(F.Ui(Function() L.ExpiryBlocks(0).Date) = Today, 1, 0)
                Assert.True(OnTab(Roll), "not on the rollover tab")
                ' A summary repaint must leave the selection on the rollover tab.
                F.Ui(Sub() Feed.Form(Of frmOptionTabs)().ChangedOptionSummary("SPY"))
                Assert.True(OnTab(Roll), "a repaint left the rollover tab")
                Assert.True(F.WaitFor(Function() Quoted(AppCommon.TabsOFID, "SPY"), 120), "no tab quote")
                F.Ui(Sub()
                         ' Setting SelectedIndex alone is not a click, so a left click at point
                         ' 5,5 is also passed to the tab control's OnMouseClick to make the choice
                         ' of tab 0 count as the user's.
                         Feed.Form(Of frmOptionTabs)().tgTabs.SelectedIndex = 0
                         Feed.Raise(Feed.Form(Of frmOptionTabs)().tgTabs, "OnMouseClick", New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
                     End Sub)
                Assert.True(OnTab(0), "tab 0")
                F.CurrentStock("AAPL")
                ' Seeing AAPL in the price label confirms the form followed the stock change
                ' before the test switches back.
                Assert.True(F.WaitFor(Function() Feed.Form(Of frmOptionTabs)().lblStockPrice.Text = "AAPL", 10), "AAPL")
                F.CurrentStock("SPY")
                ' After returning to SPY, tab 0 must still be selected rather than the rollover
                ' tab.
                Assert.True(OnTab(0), "the clicked tab was not kept")
            Finally
                ' DeleteValue throws if the value is absent; here it always exists because it was
                ' set before the Try.
                Registry.CurrentUser.OpenSubKey("Software\ZalroRa\IBSnapSlots", True).DeleteValue("Rollover")
                ' Reloads the settings so later tests see rollover off.
                F.Ui(Sub() AppCommon.OSM.GetRolloverSettings())
            End Try
            ' The tabs form is still open here, so the theme change can be read from its tab text
            ' colour: AntiqueWhite in dark mode, SystemColors.ControlText in light mode.
            F.Command(CommandCodes.DarkMode)
            Assert.Equal(Color.AntiqueWhite, F.Ui(Function() Feed.Form(Of frmOptionTabs)().tgTabs.DisplayStyleProvider.TextColor))
            F.Command(CommandCodes.LightMode)
            Assert.Equal(SystemColors.ControlText, F.Ui(Function() Feed.Form(Of frmOptionTabs)().tgTabs.DisplayStyleProvider.TextColor))
            F.Ui(Sub() Feed.Form(Of frmOptionTabs)().Close())
        End Sub

        ''' <summary>An option's stamp window shows its quote; Show all stamps restores it.</summary>
        <Fact>
        Public Sub OptionStampShowsQuoteAndShowAllStampsRestoresIt()
            Dim L As OptionList = SpyChain()
            ' Takes the second call of block 0.
            Dim o As OptionInfo = F.Ui(Function() CType(L.Calls(0)(1), OptionInfo))
            F.Ui(Sub() AppCommon.OSM.StartOptionX(o.OptCode, "SPY", False))
            ' The window is found by its title prefix. For example, strike 450 gives "SPY 450.00
            ' CALL", with two decimals and no digit grouping.
            Dim X = Function() Application.OpenForms.OfType(Of frmOptionX).FirstOrDefault(Function(w) w.Text.StartsWith("SPY " & FormatNumber(o.Strike, 2, 0, 0, 0) & " CALL"))
            ' The quote is read from OSM.Items by the option's ConId.
            Assert.True(F.WaitFor(Function() X() IsNot Nothing AndAlso AppCommon.OSM.Items(o.ConId).LastPrice > 0, 120), "no stamp quote")
            ' The window is minimized so that ShowFocusOptionStamps has something to restore to
            ' Normal.
            F.Ui(Sub() X().WindowState = FormWindowState.Minimized)
            F.Command(CommandCodes.ShowFocusOptionStamps)
            Assert.Equal(FormWindowState.Normal, F.Ui(Function() X().WindowState))
            F.Ui(Sub() X().Close())
            ' X() returns Nothing once the window has left Application.OpenForms.
            Assert.True(F.WaitFor(Function() X() Is Nothing, 5))
        End Sub

        ''' <summary>The diagnostics window lists the option requests.</summary>
        <Fact>
        Public Sub DebugSnapListsOptionRequests()
            SpyChain()
            F.Command(CommandCodes.ShowFocusOptionQuad)
            F.Command(CommandCodes.DebugSnap)
            ' Passes once the window is visible, its grid has rows and the label text begins with
            ' "Requests:".
            Assert.True(F.WaitFor(Function() Feed.Form(Of frmDebugSnap)().Visible AndAlso Feed.Form(Of frmDebugSnap)().grd.RowCount > 0 AndAlso Feed.Form(Of frmDebugSnap)().lblSFIDs.Text.StartsWith("Requests:"), 120), "empty diagnostics")
            F.Ui(Sub()
                     Feed.Form(Of frmDebugSnap)().Close()
                     Feed.Form(Of frmOptionQuad)().Close()
                 End Sub)
        End Sub

        ''' <summary>A hawk list subscribes options of a stock no window shows, and the gem block lists the stocks.</summary>
        <Fact>
        Public Sub HawkListWatchesOptionsAndExportsGems()
            SpyChain()
            ' The list's version byte comes out as a letter ("d"), which is taken as it is.
            F.Ui(Sub() AppSharedMemory.SMIBI.WriteByte(99, 14))
            ' AAPL is not the current stock and no window shows it, so a HawkOFID quote for AAPL
            ' can only come from this list.
            F.WriteArea(Feed.HawkArea, Feed.StockAreaLength, "SPY,AAPL", 14)
            Assert.True(F.WaitFor(Function() AppCommon.HLM.Stocks.ContainsKey("AAPL") AndAlso Quoted(AppCommon.HawkOFID, "AAPL"), 150), "no hawk quote")
            Assert.True(F.WaitFor(Function()
                                      ' Reads the gem text at a fixed offset. The byte just before
                                      ' that offset must be above 0, and the text must contain
                                      ' both codes.
                                      Dim g As String = AppSharedMemory.SMHP.GetString(981877, 480)
                                      Return AppSharedMemory.SMHP.GetByte(981876) > 0 AndAlso g.Contains("AAPL") AndAlso g.Contains("SPY")
                                  End Function, 10), "no gem block")
            ' Puts the byte written before the list back to 0 so later tests do not inherit it.
            F.Ui(Sub() AppSharedMemory.SMIBI.WriteByte(0, 14))
        End Sub

        ''' <summary>Rollover, quad flash and bid/ask markers are read from the registry; with rollover on, a list
        ''' whose expiries are today and tomorrow is complete and rolls to tomorrow's block.</summary>
        <Fact>
        Public Sub OptionDisplaySettingsAreRead()
            Registry.SetValue(SnapKey, "Rollover", "5")
            Registry.SetValue(SnapKey, "QuadFlash", "N")
            Registry.SetValue(SnapKey, "BAMarkers", "Y")
            F.Ui(Sub() AppCommon.OSM.GetRolloverSettings())
            ' The written values read back as rollover days 1, quad flash False and bid/ask
            ' markers True; Rollover "5" still yields 1.
            Assert.Equal(Tuple.Create(1, False, True), F.Ui(Function() Tuple.Create(AppCommon.OptionRolloverDays, AppCommon.OptionQuadFlash, AppCommon.OptionBidAskMarkers)))
            Dim Rolled As String = F.Ui(Function()
                                            ' The list is built by hand with two expiries, today
                                            ' and tomorrow, written as yyyyMMdd.
                                            Dim L As New OptionList With {.StockCode = "ROLL", .MaxBlocks = 2}
                                            L.GotExpiry(New HashSet(Of String) From {Today.ToString("yyyyMMdd"), Today.AddDays(1).ToString("yyyyMMdd")})
                                            L.SummarizeList(False)
                                            ' "True 1" means SummarizeList marked the list
                                            ' complete and the one rollover day moved it past
                                            ' today's block 0 to block 1.
                                            Return L.Completed & " " & L.DetermineBlockNumber(AppCommon.OptionRolloverDays)
                                        End Function)
            Assert.Equal("True 1", Rolled)
            For Each v As String In {"Rollover", "QuadFlash", "BAMarkers"}
                Registry.CurrentUser.OpenSubKey("Software\ZalroRa\IBSnapSlots", True).DeleteValue(v)
            Next
            F.Ui(Sub() AppCommon.OSM.GetRolloverSettings())
            ' With the values removed, the defaults are 0 days, flash on and markers off.
            Assert.Equal(Tuple.Create(0, True, False), F.Ui(Function() Tuple.Create(AppCommon.OptionRolloverDays, AppCommon.OptionQuadFlash, AppCommon.OptionBidAskMarkers)))
        End Sub

        ''' <summary>Fast Sim Trade's four option panels rescale with the window.</summary>
        <Fact>
        Public Sub FastSimTradePanelsRescale()
            F.Command(CommandCodes.ShowFocusFastSimTrade)
            Assert.True(F.WaitFor(Function() Feed.Form(Of FastSimTrade)().Visible, 10))
            ' The font size of the first call panel's last-price label is the baseline.
            Dim Before As Single = F.Ui(Function() Feed.Form(Of FastSimTrade)().OpCall1.lblLast.Font.Size)
            Dim Was As Size = F.Ui(Function() Feed.Form(Of FastSimTrade)().Size)
            Try
                F.Ui(Sub() Feed.Form(Of FastSimTrade)().Size = New Size(Was.Width * 2, Was.Height * 2))
                ' Both the first call panel and the second put panel must grow past 1.5 times the
                ' baseline; a baseline of 8 needs more than 12.
                Assert.True(F.WaitFor(Function() Feed.Form(Of FastSimTrade)().OpCall1.lblLast.Font.Size > Before * 1.5 AndAlso Feed.Form(Of FastSimTrade)().OPPut2.lblLast.Font.Size > Before * 1.5, 5), "panels kept their size")
            Finally
                ' The window stores its size when it closes: the next run starts from the same one.
                F.Ui(Sub() Feed.Form(Of FastSimTrade)().Size = Was)
                ' Closing after the size is restored keeps the stored size unchanged for later
                ' runs.
                F.Ui(Sub() Feed.Form(Of FastSimTrade)().Close())
            End Try
        End Sub
    End Class
End Namespace
