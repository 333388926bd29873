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

        ''' <summary>Job 46: an order sent with ShowTimer on starts a 2-minute timer in Positions: balloons at 30/20/10 s,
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
    End Class
End Namespace
