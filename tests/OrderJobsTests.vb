Imports Microsoft.Win32

Namespace IB_Data_Feed.Tests
    ''' <summary>Voice/keystroke trading commands, the order and position engines and their screens.</summary>
    <Collection("2 Feed")>
    Public Class OrderJobsTests
        ''' <summary>
        ''' The collection's Feed, given to the constructor.
        ''' </summary>
        Private ReadOnly F As Feed
        Public Sub New(f As Feed)
            Me.F = f
        End Sub

        ''' <summary>An SPY option near the money, once the option list and its contracts are in.</summary>
        Private Function SpyOption(IsCall As Boolean) As OptionInfo
            F.Stocks("SPY")
            F.CurrentStock("SPY")
            ' Spy returns Nothing until the list exists, so the wait below never reads a missing
            ' key.
            Dim Spy As Func(Of OptionList) = Function() If(OLM.OptionLists.Contains("SPY"), CType(OLM.OptionLists("SPY"), OptionList), Nothing)
            ' More than five sorted calls and puts in block 0 are required before the nearest
            ' option is picked.
            Assert.True(F.WaitFor(Function() Spy() IsNot Nothing AndAlso Spy().GetSortedCalls(0).Count > 5 AndAlso Spy().GetSortedPuts(0).Count > 5, 120), "no SPY option list")
            Return F.Ui(Function()
                            Dim l As OptionList = OLM.OptionLists("SPY")
                            ' Chooses from block 0's sorted calls or puts, whichever IsCall
                            ' selects, the option nearest StockBasePrice.
                            Return l.FindNearestOption(If(IsCall, l.GetSortedCalls(0), l.GetSortedPuts(0)), l.StockBasePrice)
                        End Function)
        End Function

        ''' <summary>Order defaults that let the stand-in fill: transmitted, one contract at the ask.</summary>
        Private Sub Transmitting()
            F.Ui(Sub()
                     OMS.Confirm = False
                     OMS.BuyAt = OrderBuySellPricing.BSAsk
                     OMS.BuyAmountType = OrderSettingBuyType.BuyNumContracts
                     OMS.BuyContract = 1
                 End Sub)
        End Sub
        ''' <summary>
        ''' Replaces OMS with a fresh OrderSettings. This undoes Transmitting and KeystrokeEnabled,
        ''' which is why every order test calls it in Finally.
        ''' </summary>
        Private Sub Defaults()
            F.Ui(Sub() OMS = New OrderSettings)
        End Sub

        ''' <summary>Sends a buy from the Buy confirm at its filled-in price and count, or at Price and Contracts when given.</summary>
        Private Function SendBuy(o As OptionInfo, Optional Price As String = "", Optional Contracts As String = Nothing) As frmBuyConfirm
            ' The confirm form is created here and handed back to the caller, which reads its
            ' title and warning.
            Dim b As frmBuyConfirm = F.Ui(Function() OSM.StartBuyConfirm(o.OptCode, "SPY", False, True, True, ""))
            ' Option quotes start about 45 s after the program; the form tries its prices for 2 s only.
            Assert.True(F.WaitFor(Function() b.OPrice.Ask > 0.01, 120), "no option quote")
            ' FillPrices is called again once the quote is in, because the form's own price
            ' attempts may already be over.
            F.Ui(Sub() b.FillPrices(True))
            Assert.True(F.WaitFor(Function() Val(b.txtPrice.Text) > 0, 10), "no price in the Buy confirm")
            F.Ui(Sub()
                     ' An empty Price keeps the filled-in price. Contracts is different: Nothing
                     ' keeps the filled count, while "" empties the box, which is how the
                     ' blank-contracts case is sent.
                     If Price <> "" Then b.txtPrice.Text = Price
                     If Contracts IsNot Nothing Then b.txtContracts.Text = Contracts
                     b.cmdSend.PerformClick()
                 End Sub)
            Return b
        End Function

        Private Function OrderOf(o As OptionInfo, Action As String) As OrderPlaced
            ' Returns the last matching entry in AllOrderDetails order, with Action compared in
            ' upper case, or Nothing when none matches; callers use ?. for that case.
            Return F.Ui(Function() IBOM.AllOrderDetails.Values.LastOrDefault(Function(p) p.OptCode = o.OptCode AndAlso UCase(p.IBOrder.Action) = Action))
        End Function

        ''' <summary>Holds at least one contract of the option, bought through the Buy confirm.</summary>
        Private Sub Holding(o As OptionInfo)
            ' Skips the purchase when a contract is already held, so tests that share the option
            ' do not buy twice.
            If F.Ui(Function() IBPM.ContractsHeld(o.ConId, "")) > 0 Then Exit Sub
            Transmitting()
            Try
                SendBuy(o)
                Assert.True(F.WaitFor(Function() IBPM.ContractsHeld(o.ConId, "") > 0, 60), "the bought option is not in the positions")
            Finally
                ' Defaults runs even when the buy fails, so the changed order settings never leak
                ' into later tests.
                Defaults()
            End Try
        End Sub

        ''' <summary>An order sent automatically while TWS is away, the option's quote held by Positions: its form, never
        ''' shown, closes when its wait runs out, its count drops back and it lets the option go.</summary>
        Private Sub HiddenConfirmClosesWhileTwsAway(o As OptionInfo, Start As Func(Of Form), Count As Func(Of Integer), Queue As Collection)
            ' Positions is shown so the option's quote has an owner before the hidden form
            ' appears.
            F.Ui(Sub() Feed.Form(Of frmPositions).Display())
            Assert.True(F.WaitFor(Function() OSM.ConIDList.ContainsKey(o.ConId) AndAlso OSM.Items(o.ConId).Bid > 0.01, 60), "no quote held by Positions")
            ' The form count and the owner list are recorded first, so they can be compared once
            ' the hidden form has gone.
            Dim n As Integer = F.Ui(Count)
            Dim Owners As String = F.Ui(Function() String.Join(",", OSM.ConIDList(o.ConId)))
            Dim w As Form = F.Ui(Function()
                                     ' TWS is marked away in the same lambda that starts the form,
                                     ' so the form sees TWS away from the start.
                                     TWSConnected = False
                                     Return Start()
                                 End Function)
            ' Queued gives w's 1-based position in Queue, matching Collection.Remove, and 0 when
            ' absent; for example, IndexOf returning -1 gives 0.
            Dim Queued = Function() Queue.Cast(Of Object).ToList.IndexOf(w) + 1
            Try
                Assert.True(F.WaitFor(Function() Queued() > 0, 10), "no automatic order")
                Assert.True(F.WaitFor(Function() w.IsDisposed, 15), "the hidden confirm stayed")
            Finally
                F.Ui(Sub()
                         TWSConnected = True
                         ' Clears TWSConnected back to True and removes w from the queue if it is
                         ' still there, even after a failed assertion.
                         If Queued() > 0 Then Queue.Remove(Queued())
                     End Sub)
            End Try
            ' The form count and the option's owners must be exactly as before.
            Assert.Equal(n, F.Ui(Count))
            Assert.Equal(Owners, F.Ui(Function() String.Join(",", OSM.ConIDList(o.ConId))))
        End Sub

        Private Function Spoken() As String
            ' The spoken text's length is read from the byte just before the text.
            Return F.Ui(Function() AppSharedMemory.SMHP.GetString(980005, AppSharedMemory.SMHP.GetByte(980004)))
        End Function

        ''' <summary>A blank contracts box blocks the send; an order sent from a Buy confirm comes back in Open Orders and, filled, in Positions.</summary>
        <Fact>
        Public Sub BuyConfirmOrderComesBackInOpenOrdersAndPositions()
            Dim o As OptionInfo = SpyOption(True)
            Transmitting()
            Try
                F.Ui(Sub() Feed.Form(Of frmOpenOrders).Display())
                Dim blank As frmBuyConfirm = SendBuy(o, Contracts:="")
                ' A blank contracts box must produce the warning and keep the form open instead of
                ' sending.
                Assert.Equal("Missing #contracts", F.Ui(Function() blank.lblWarning.Text))
                Assert.True(F.Ui(Function() blank.Visible), "a blank contracts box was sent")
                F.Ui(Sub() blank.Close())
                Dim b As frmBuyConfirm = SendBuy(o)
                Assert.Equal("Order SPY " & o.StrikeString & " CALL", F.Ui(Function() b.Text))
                Assert.True(F.WaitFor(Function() OrderOf(o, "BUY")?.status = "Filled", 60), "the buy did not fill")
                Dim id As Integer = OrderOf(o, "BUY").OrderID
                ' The filled order's ID must match the LastOrderNumber registry value.
                Assert.Equal(CStr(id), Registry.GetValue("HKEY_CURRENT_USER\Software\ZalroRa\IBBuySellStats", "LastOrderNumber", ""))
                ' Open Orders is searched by its column 12 for the formatted order ID and column 6
                ' for Filled.
                Assert.True(F.WaitFor(Function() Feed.Form(Of frmOpenOrders).grd.Rows.Cast(Of DataGridViewRow).Any(Function(r) CStr(r.Cells(12).Value) = FormatNumber(id, 0) AndAlso CStr(r.Cells(6).Value) = "Filled"), 20), "no filled row in Open Orders")
                F.Ui(Sub() Feed.Form(Of frmPositions).Display())
                Assert.True(F.WaitFor(Function() Feed.Form(Of frmPositions).grd.Rows.Cast(Of DataGridViewRow).Any(Function(r) CStr(r.Cells(3).Value) = o.OptCode), 30), "no row in Positions")
                ' Rechecks the hidden Buy confirm while the bought option is held by Positions.
                HiddenConfirmClosesWhileTwsAway(o, Function() OSM.StartBuyConfirm(o.OptCode, "SPY", False, True, False, ""), Function() BuyConfirmCount, IBOM.PendingAddForms)
            Finally
                Defaults()
                F.Ui(Sub() Feed.Form(Of frmOpenOrders).Close())
                F.Ui(Sub() Feed.Form(Of frmPositions).Close())
            End Try
        End Sub

        ''' <summary>A working order is spoken as pending; Cancel ALL cancels it; then none is pending.</summary>
        <Fact>
        Public Sub PendingOrderIsSpokenAndCancelAllCancelsIt()
            Dim o As OptionInfo = SpyOption(False)
            Transmitting()
            Try
                ' A buy limited to 0.05 is meant to stay Submitted, so there is a working order to
                ' speak and cancel.
                SendBuy(o, "0.05")
                Assert.True(F.WaitFor(Function() OrderOf(o, "BUY")?.status = "Submitted", 30), "the low buy is not working")
                F.Command(CommandCodes.KeyStrokeAudioPending)
                Assert.Contains("#SPY# Buy 1 PUT.", Spoken())
                ' Keystroke commands act only after KeystrokeEnabled is set.
                F.Ui(Sub() OMS.KeystrokeEnabled = True)
                F.Command(CommandCodes.KeyStrokeCancelAllPendingOrders)
                Assert.True(F.WaitFor(Function() OrderOf(o, "BUY").status = "Cancelled", 20), "not cancelled")
                F.Command(CommandCodes.KeyStrokeAudioPending)
                Assert.Equal("No Pending Orders.", Spoken())
            Finally
                Defaults()
            End Try
        End Sub

        ''' <summary>Keystroke buy needs the keystrokes enabled and the quad; then it opens the Buy confirm of a quad call; the quad speaks its stats.</summary>
        <Fact>
        Public Sub KeystrokeBuyCallNeedsKeystrokesAndQuadThenOpensBuyConfirm()
            SpyOption(True)
            Try
                ' Closes the quad first so the stats command has no running quad to report on.
                F.Ui(Sub() If OptionQuadVisible Then Feed.Form(Of frmOptionQuad).Close())
                F.Command(CommandCodes.KeyStrokeAudioQuadStats)
                Assert.Equal("Quad Is Not running. Press F 10 key.", Spoken())
                F.Command(CommandCodes.KeyStrokeBuyCall)
                ' With keystrokes still off, a keystroke buy opens the order defaults instead of a
                ' confirm.
                Assert.True(F.Ui(Function() Feed.Form(Of frmBuySellSettings).Visible), "the order defaults did not open")
                F.Ui(Sub() Feed.Form(Of frmBuySellSettings).Close())
                F.Ui(Sub() OMS.KeystrokeEnabled = True)
                F.Command(CommandCodes.KeyStrokeBuyCall)
                ' The quad must be visible, hold contracts and show volume today for slot 1.
                Assert.True(F.WaitFor(Function() OptionQuadVisible AndAlso QuadHasContracts AndAlso Feed.Form(Of frmOptionQuad).ShareOptionPrice(1)?.VolumeToday > 0, 120), "the quad did not open with quotes")
                F.Command(CommandCodes.KeyStrokeAudioQuadStats)
                Assert.Matches("good|poor|bad", Spoken())
                ' A third BuyCall, now with keystrokes and a quoted quad, should open a visible
                ' Buy confirm for an SPY call.
                F.Command(CommandCodes.KeyStrokeBuyCall)
                Dim b As frmBuyConfirm = F.Ui(Function() Application.OpenForms.OfType(Of frmBuyConfirm).FirstOrDefault(Function(x) x.Visible AndAlso x.OptInfo.IsCall AndAlso x.StockCode = "SPY"))
                Assert.NotNull(b)
                F.Ui(Sub() b.Close())
            Finally
                Defaults()
                F.Ui(Sub() Feed.Form(Of frmOptionQuad).Close())
            End Try
        End Sub

        ''' <summary>Held options are spoken; Exit All at Bid queues a sell at the bid that closes the position.</summary>
        <Fact>
        Public Sub HeldOptionIsSpokenAndExitAllAtBidSellsIt()
            Dim o As OptionInfo = SpyOption(True)
            Holding(o)
            F.Command(CommandCodes.KeyStrokeAudioPositions)
            Assert.Contains("#SPY# ", Spoken())
            Assert.Contains(" CALL.", Spoken())
            F.Command(CommandCodes.KeyStrokeAudioProfits)
            ' The profits report must start with "Potential: " and end with a dollar sign.
            Assert.Matches("^Potential: .*\$", Spoken())
            Transmitting()
            Try
                F.Ui(Sub() OMS.KeystrokeEnabled = True)
                F.Command(CommandCodes.KeyStrokeExitAllPositionsAtBid)
                Assert.True(F.WaitFor(Function() OrderOf(o, "SELL") IsNot Nothing, 20), "no exit order")
                ' The exit counts only when ContractsHeld drops to 0.
                Assert.True(F.WaitFor(Function() IBPM.ContractsHeld(o.ConId, "") = 0, 60), "the position was not closed")
            Finally
                Defaults()
            End Try
        End Sub

        ''' <summary>The Close confirm shows the contracts held, a blank count blocks Dump, and Dump sells them at the bid; nothing held warns.</summary>
        <Fact>
        Public Sub CloseConfirmDumpSellsTheHeldContracts()
            Dim o As OptionInfo = SpyOption(False)
            Holding(o)
            Transmitting()
            Try
                ' Runs the hidden-confirm check on a Close confirm before the visible one is used.
                HiddenConfirmClosesWhileTwsAway(o, Function() OSM.StartCloseConfirm(o.OptCode, "SPY", False, True, False, False, ""), Function() CloseConfirmCount, IBOM.PendingCloseForms)
                Dim c As frmCloseConfirm = F.Ui(Function() OSM.StartCloseConfirm(o.OptCode, "SPY", False, True, True, True, ""))
                Assert.True(F.WaitFor(Function() c.OPrice.Bid > 0.01, 60), "no option quote")
                F.Ui(Sub() c.FillPrices(True))
                ' The contracts box must be filled with the count held.
                Assert.Equal(F.Ui(Function() CStr(IBPM.ContractsHeld(o.ConId, ""))), F.Ui(Function() c.txtContracts.Text))
                Assert.True(F.WaitFor(Function() Val(c.txtPriceDump.Text) > 0, 10), "no dump price")
                Dim held As String = F.Ui(Function() c.txtContracts.Text)
                F.Ui(Sub()
                         ' Dump with a blank count must be refused with a warning; the held count
                         ' is then put back and Dump is clicked again.
                         c.txtContracts.Text = ""
                         c.cmdDump.PerformClick()
                     End Sub)
                Assert.Equal("Missing #contracts", F.Ui(Function() c.lblWarning.Text))
                F.Ui(Sub()
                         c.txtContracts.Text = held
                         c.cmdDump.PerformClick()
                     End Sub)
                Assert.True(F.WaitFor(Function() IBPM.ContractsHeld(o.ConId, "") = 0, 60), "the position was not closed")
                Dim z As frmCloseConfirm = F.Ui(Function() OSM.StartCloseConfirm(o.OptCode, "SPY", False, True, True, False, ""))
                ' With nothing held, a new Close confirm must warn about zero contracts.
                Assert.True(F.WaitFor(Function() z.lblWarning.Text = "Zero Contracts held.", 10), "no zero-contracts warning")
                F.Ui(Sub() z.Close())
            Finally
                Defaults()
                F.Ui(Sub() Feed.Form(Of frmPositions).Close())
            End Try
        End Sub
    End Class
End Namespace
