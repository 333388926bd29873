Imports System.IO
Imports System.Reflection

Namespace IB_Data_Feed.Tests
    ''' <summary>
    ''' Exercises the running program's account, order-defaults, buy-confirm, Fast Trade, Fast Sim
    ''' Trade and auto-trade status windows by driving its forms and shared-memory blocks from the
    ''' test thread. Each step either runs on the UI thread through F.Ui or is polled with
    ''' F.WaitFor, while F.Command sends a command code to the program. Tests in one xUnit
    ''' collection do not run in parallel, but they share program state: OMS order settings, the
    ''' registry key and open forms. So each test closes what it opens, so that the next read of a
    ''' form property yields a fresh instance.
    ''' </summary>
    <Collection("2 Feed")>
    Public Class AccountTradeJobsTests
        ''' <summary>
        ''' Fixture handed in by the constructor; every UI read, wait and command in these tests
        ''' goes through it.
        ''' </summary>
        Private ReadOnly F As Feed
        ''' <summary>
        ''' Order defaults are read back here after Apply. GetValue returns the given default ""
        ''' only when the value name is absent under an existing key.
        ''' </summary>
        Private Const SettingsPath As String = "HKEY_CURRENT_USER\Software\ZalroRa\IBBuySellSettings"
        Public Sub New(f As Feed)
            Me.F = f
        End Sub

        ' The program's default form instances, read on the UI thread each time (a closed form is made anew).
        Private Shared ReadOnly Property frmAccount As frmAccount
            Get
                Return Feed.Form(Of frmAccount)()
            End Get
        End Property
        Private Shared ReadOnly Property frmBuySellSettings As frmBuySellSettings
            Get
                Return Feed.Form(Of frmBuySellSettings)()
            End Get
        End Property
        Private Shared ReadOnly Property frmPositions As frmPositions
            Get
                Return Feed.Form(Of frmPositions)()
            End Get
        End Property
        Private Shared ReadOnly Property FastTrade As FastTrade
            Get
                Return Feed.Form(Of FastTrade)()
            End Get
        End Property
        Private Shared ReadOnly Property frmATStatus As frmATStatus
            Get
                Return Feed.Form(Of frmATStatus)()
            End Get
        End Property
        Private Shared ReadOnly Property FastSimTrade As FastSimTrade
            Get
                Return Feed.Form(Of FastSimTrade)()
            End Get
        End Property
        Private Shared ReadOnly Property frmMBox As frmMBox
            Get
                Return Feed.Form(Of frmMBox)()
            End Get
        End Property
        ''' <summary>The accounts and their cash in the TWS stand-in's market file.</summary>
        Private Shared Function MarketAccounts() As Dictionary(Of String, Double)
            Dim accts As New Dictionary(Of String, Double)
            ' Only lines of market.txt in the stage directory that start with "account " count;
            ' other lines are ignored.
            For Each l In File.ReadAllLines(Path.Combine(Stage.Dir, "market.txt")).Where(Function(x) x.StartsWith("account "))
                Dim w = l.Split(" "c)
                ' Words are split on single spaces, so w(1) is the id and w(2) the cash word after
                ' a five-character prefix; Val reads the leading number, e.g. a word whose first
                ' five characters are followed by 25000.5 gives 25000.5. Fewer than three words or
                ' a shorter third word throws, and a repeated id keeps its last cash.
                accts(w(1)) = Val(w(2).Substring(5))
            Next
            Return accts
        End Function

        ''' <summary>ShowFocusAccount opens Account with the account ids and the cash of the market file.</summary>
        <Fact>
        Public Sub AccountWindowShowsAccountsAndCash()
            Dim accts = MarketAccounts()
            F.Command(CommandCodes.ShowFocusAccount)
            ' The label must begin with the ids joined by commas in the file's order, e.g. A1 and
            ' A2 give "A1,A2"; on failure the message is the label's current text.
            Assert.True(F.WaitFor(Function() AccountsVisible AndAlso frmAccount.lblAccount.Text.StartsWith(String.Join(",", accts.Keys)), 30), F.Ui(Function() frmAccount.lblAccount.Text))
            ' The first account is the subscribed one; a test's buy may have spent some of it.
            Assert.True(F.WaitFor(Function() LastCashAvailable > 0 AndAlso LastCashAvailable <= accts.Values.First AndAlso
                                      frmAccount.lblCash.Text = FormatNumber(LastCashAvailable, 2) & " USD", 70), F.Ui(Function() frmAccount.lblCash.Text))
            ' Closing lets the next test get a fresh Account form instance.
            F.Ui(Sub() frmAccount.Close())
        End Sub

        ''' <summary>Shift+= on an open window, the Positions settings icon and a buy keystroke
        ''' with keystrokes disabled open the order defaults; the last highlights the setting.</summary>
        <Fact>
        Public Sub OrderDefaultsOpenFromKeyIconAndKeystrokeGate()
            F.Ui(Sub()
                     ' Settings are closed first so the Shift+= check cannot pass on a window that
                     ' was already open.
                     If BuySellSettingsVisible Then frmBuySellSettings.Close()
                     frmAccount.Display()
                     ProcessKeystroke(Keys.Oemplus, True, False, False, frmAccount)
                 End Sub)
            ' No wait here: the keystroke handling must have opened the settings within the UI
            ' call above.
            Assert.True(F.Ui(Function() BuySellSettingsVisible AndAlso frmBuySellSettings.Visible), "Shift+=")
            F.Ui(Sub()
                     frmBuySellSettings.Close()
                     frmAccount.Close()
                     frmPositions.Display()
                     ' Feed.Raise calls the picture box's OnClick, standing in for a user click.
                     Feed.Raise(frmPositions.picSettingsBuySell, "OnClick", EventArgs.Empty)
                 End Sub)
            Assert.True(F.Ui(Function() BuySellSettingsVisible), "Positions settings icon")
            F.Ui(Sub()
                     frmBuySellSettings.Close()
                     frmPositions.Close()
                     ' Turning keystrokes off sends the buy keystroke down the refusal path; the
                     ' flag is left off for later tests.
                     OMS.KeystrokeEnabled = False
                     KeyStrokeBuyCall()
                 End Sub)
            ' The refusal marks the keystrokes checkbox in ErrorColor.
            Assert.True(F.Ui(Function() BuySellSettingsVisible AndAlso frmBuySellSettings.chkKeystrokes.BackColor = ErrorColor))
            Assert.Equal("Need to enable those Keystrokes", F.Ui(Function() frmMBox.lblMessage.Text))
            F.Ui(Sub() frmBuySellSettings.Close())
        End Sub

        ''' <summary>ShowOrderDefaults, a change applied lands in the registry and sizes
        ''' the next Buy confirm (percent of the account's cash, at the ask); an empty amount is refused.</summary>
        <Fact>
        Public Sub OrderDefaultsAppliedSizeTheNextBuyConfirm()
            F.Stocks("SPY")
            F.CurrentStock("SPY")
            F.Command(CommandCodes.ShowOrderDefaults)
            Assert.True(F.WaitFor(Function() BuySellSettingsVisible, 10))
            F.Ui(Sub()
                     With frmBuySellSettings
                         ' Percent sizing at 20 with the ask and zero offsets makes the buy
                         ' confirm's price equal the ask, which the check further down relies on.
                         .optBuyPercent.Checked = True
                         .txtPercent.Text = "20"
                         .optBuyAsk.Checked = True
                         .txtBuyOffset.Text = "0"
                         .txtBuyOffsetPrice.Text = "0"
                         Feed.Raise(.butApply, "OnClick", EventArgs.Empty)
                     End With
                 End Sub)
            Assert.Equal("20", My.Computer.Registry.GetValue(SettingsPath, "BuyPercent", ""))
            ' Enum settings are stored as their integer written as text.
            Assert.Equal(CInt(OrderSettingBuyType.BuyPercent).ToString, My.Computer.Registry.GetValue(SettingsPath, "BuyAmountType", ""))
            Assert.Equal(CInt(OrderBuySellPricing.BSAsk).ToString, My.Computer.Registry.GetValue(SettingsPath, "BuyAt", ""))
            ' An empty amount: the box shows 0 in the error colour and the setting stays.
            F.Ui(Sub()
                     frmBuySellSettings.txtPercent.Text = ""
                     Feed.Raise(frmBuySellSettings.butApply, "OnClick", EventArgs.Empty)
                 End Sub)
            ' The empty amount was refused, so the in-memory percent keeps the 20 applied before.
            Assert.Equal(20, F.Ui(Function() OMS.BuyPercent))
            Assert.Equal("0", F.Ui(Function() frmBuySellSettings.txtPercent.Text))
            Assert.Equal(ErrorColor, F.Ui(Function() frmBuySellSettings.txtPercent.BackColor))
            F.Ui(Sub() frmBuySellSettings.Close())

            ' Re-evaluated on each call; only options with a ConId above 0 count. It throws if SPY
            ' has no list, so the next line tests Contains first and AndAlso skips options() until
            ' then.
            Dim options = Function() CType(OLM.OptionLists("SPY"), OptionList).Options.Cast(Of OptionInfo).Where(Function(o) o.ConId > 0)
            Assert.True(F.WaitFor(Function() OLM.OptionLists.Contains("SPY") AndAlso options().Any, 120), "no SPY options")
            Dim code As String = F.Ui(Function() options().First.OptCode)
            Dim bc As frmBuyConfirm = F.Ui(Function() OSM.StartBuyConfirm(code, "SPY", False, True, True, ""))
            ' Contracts are only computed once a bid has arrived, so both are awaited.
            Assert.True(F.WaitFor(Function() bc.MyOrder.OPrice.Bid > 0.01 AndAlso Val(bc.txtContracts.Text) > 0, 120), "no buy confirm figures")
            F.Ui(Sub()
                     bc.FillPrices(True)
                     Dim price = CSng(FormatNumber(bc.MyOrder.OPrice.Ask, 2))
                     Assert.Equal(price, CSng(bc.txtPrice.Text))
                     ' Contracts are 20% of cash divided by the price times 100. E.g. cash 50,000
                     ' at ask 3.33 gives 10,000 / 333 = 30.03, which CInt rounds to 30.
                     Assert.Equal(CInt((20 * LastCashAvailable / 100) / (price * 100)), CInt(bc.txtContracts.Text))
                     bc.Close()
                 End Sub)
        End Sub

        ''' <summary>Fast Trade BUY on a chosen panel is filled by the TWS stand-in,
        ''' Fast Trade turns to selling, Positions shows the holding and the cash follows; without a
        ''' bid the reason shows instead.</summary>
        <Fact>
        Public Sub FastTradeBuyIsFilledAndHeld()
            F.Stocks("SPY", "SPX")
            F.Ui(Sub()
                     ' Settings are set on OMS directly: one contract at the ask.
                     OMS.BuyAmountType = OrderSettingBuyType.BuyNumContracts
                     OMS.BuyContract = 1
                     OMS.BuyAt = OrderBuySellPricing.BSAsk
                     OMS.BuyOffset = 0
                     OMS.BuyOffsetPrice = 0.05
                 End Sub)
            F.Command(CommandCodes.ShowFocusFastTrade)
            ' Polled twice: Fast Trade's first call panel must have a ConId with a quote in OSM
            ' and a bid above 0.01.
            Dim priced = Function() FastTradeVisible AndAlso FastTrade.OpCall1.CONID > 0 AndAlso OSM.Items.ContainsKey(FastTrade.OpCall1.CONID) AndAlso
                                    OSM.Items(FastTrade.OpCall1.CONID).Bid > 0.01
            Assert.True(F.WaitFor(priced, 150), "no Fast Trade option panels")
            ' No bid yet: the reason shows.
            F.Ui(Sub()
                     Feed.Raise(FastTrade.OpCall1, "OnClick", EventArgs.Empty)
                     ' The bid is cleared after the panel is chosen and before BUY, so BUY finds
                     ' no price.
                     OSM.Items(FastTrade.OpCall1.CONID).Bid = 0
                     Feed.Raise(FastTrade.butBUY, "OnClick", EventArgs.Empty)
                 End Sub)
            Assert.Equal("Buy:No Option Prices at this time.", F.Ui(Function() FastTrade.lblWarning.Text))
            F.Ui(Sub()
                     ' Reopening the window makes it show the feed's prices again for the next
                     ' wait.
                     FastTrade.Close()
                     FastTrade.Display(False)
                 End Sub)
            Assert.True(F.WaitFor(priced, 30))
            F.Ui(Sub() frmAccount.Display())
            Dim cash As Double = F.Ui(Function() LastCashAvailable)
            ' Contracts already held in this ConId, summed over all position rows, so the check
            ' below expects one more.
            Dim held As Integer = F.Ui(Function() IBPM.dataList.Where(Function(p) p.ConID = FastTrade.OpCall1.CONID).Sum(Function(p) p.pos))
            Dim conId As Integer = F.Ui(Function()
                                            Feed.Raise(FastTrade.OpCall1, "OnClick", EventArgs.Empty)
                                            Feed.Raise(FastTrade.butBUY, "OnClick", EventArgs.Empty)
                                            Return FastTradeConID
                                        End Function)
            ' E.g. held 2 expects "Contracts: 3 Call"; the sell panel shows once a holding exists.
            Assert.True(F.WaitFor(Function() FastTrade.pnlSellDump.Visible AndAlso FastTrade.lblPosition.Text.Contains($"Contracts: {held + 1} Call"), 90), F.Ui(Function() FastTrade.lblWarning.Text))
            F.Ui(Sub() frmPositions.Display())
            ' Positions grid column 16 holds the ConId and column 4 the quantity.
            Assert.True(F.WaitFor(Function() Enumerable.Range(0, frmPositions.grd.RowCount).Any(
                                      Function(r) CStr(frmPositions.grd.Rows(r).Cells(16).Value) = conId.ToString AndAlso CInt(frmPositions.grd.Rows(r).Cells(4).Value) = held + 1), 30), "Positions")
            ' The buy must lower cash, and the Account label must follow it.
            Assert.True(F.WaitFor(Function() LastCashAvailable < cash AndAlso frmAccount.lblCash.Text = FormatNumber(LastCashAvailable, 2) & " USD", 70), "cash")
            F.Ui(Sub()
                     frmPositions.Close()
                     frmAccount.Close()
                     FastTrade.Close()
                 End Sub)
        End Sub

        ''' <summary>A Fast Sim Trade BUY holds one contract at the ask and sends no order.</summary>
        <Fact>
        Public Sub FastSimTradeBuyHoldsOneWithoutOrder()
            F.Stocks("SPY", "SPX")
            F.Command(CommandCodes.ShowFocusFastSimTrade)
            Assert.True(F.WaitFor(Function() FastSimTradeVisible AndAlso FastSimTrade.OpCall1.CONID > 0 AndAlso OSM.Items.ContainsKey(FastSimTrade.OpCall1.CONID) AndAlso
                                      OSM.Items(FastSimTrade.OpCall1.CONID).Ask > 0.01, 150), "no SIM Trade option panels")
            ' The order count is taken before the simulated buy; an equal count afterwards shows
            ' no order was sent.
            Dim orders As Integer = F.Ui(Function() IBOM.AllOrderDetails.Count)
            F.Ui(Sub()
                     Feed.Raise(FastSimTrade.OpCall1, "OnClick", EventArgs.Empty)
                     Feed.Raise(FastSimTrade.butBUY, "OnClick", EventArgs.Empty)
                 End Sub)
            Assert.True(F.WaitFor(Function() FastSimTrade.lblPosition.Text.Contains("Contracts: 1 Call"), 10), F.Ui(Function() FastSimTrade.lblPosition.Text))
            Assert.Equal(orders, F.Ui(Function() IBOM.AllOrderDetails.Count))
            F.Ui(Sub() FastSimTrade.Close())
        End Sub

        ''' <summary>ATShowStatus opens the auto-trade status, which logs the auto-trader's
        ''' commands from SMAT and exports the open trade window's options to SMATOut.</summary>
        <Fact>
        Public Sub AutoTradeStatusTakesCommandsAndExports()
            F.Stocks("SPY", "SPX")
            F.Command(CommandCodes.ShowFocusFastSimTrade)
            F.Command(CommandCodes.ATShowStatus)
            Assert.True(F.WaitFor(Function() frmATStatus.Visible, 10))
            ' SMATOut byte 7 changes on each export; its value now is the baseline.
            Dim counter As Byte = F.Ui(Function() AppSharedMemory.SMATOut.GetByte(7))
            F.Ui(Sub()
                     With AppSharedMemory.SMAT
                         ' WriteByte takes the value and then the offset: command 5 at offset 1
                         ' and 45 at offset 6, which the test expects to be logged as "Set Delta
                         ' 45".
                         .WriteByte(1, 5)
                         .WriteByte(45, 6)
                         ' Byte 0 is bumped last, wrapping within 1 to 255: 254 becomes 255, 255
                         ' becomes 1, and 0 becomes 1.
                         .WriteByte(CByte(.GetByte(0) Mod 255 + 1), 0)
                     End With
                 End Sub)
            Assert.True(F.WaitFor(Function() frmATStatus.grd.Rows.Cast(Of DataGridViewRow).Any(Function(r) CStr(r.Cells(3).Value) = "Set Delta 45"), 10))
            Assert.True(F.WaitFor(Function() AppSharedMemory.SMATOut.GetByte(7) <> counter, 150), "no SMATOut export")
            ' The status window is closed by its own command rather than by closing the form.
            F.Command(CommandCodes.ATCloseStatus)
            F.Ui(Sub() FastSimTrade.Close())
        End Sub
    End Class
End Namespace
