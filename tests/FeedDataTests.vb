Namespace IB_Data_Feed.Tests
    <Collection("2 Feed")>
    Public Class FeedDataTests
        Private ReadOnly F As Feed
        Public Sub New(f As Feed)
            Me.F = f
        End Sub

        ''' <summary>The feed connects to TWS and says so in shared memory.</summary>
        <Fact>
        Public Sub ConnectsAndReportsActive()
            Assert.Equal(CByte(AppCommon.IBServerStatusCodes.IBActive), F.Ui(Function() AppSharedMemory.SMIBO.GetByte(1)))
            Assert.NotEqual(0, F.Ui(Function() AppSharedMemory.SMHP.GetByte(3)))
        End Sub

        ''' <summary>A stock list from the chart brings the stock's history, 5-second bars and ticks into SMHP.</summary>
        <Fact>
        Public Sub StockListBringsHistoryBarsAndTicks()
            F.Stocks("SPY")
            Assert.True(F.WaitFor(Function() HM.SlotForCode("SPY") > 0 AndAlso AppSharedMemory.SMHP.GetString(HM.memSCodes + (HM.SlotForCode("SPY") - 1) * 5, 5).Trim = "SPY", 10))
            ' The 9:30 bar is stamped with its end minute, 9:31.
            Assert.True(F.WaitFor(Function() AppSharedMemory.SMHP.GetInt32(HM.memBarsBase + (HM.SlotForCode("SPY") - 1) * 9360) = 34260, 60), "no history bar")
            Dim Rtb As Func(Of Integer) = Function() AppCommon.HMLRTBBase + (BM.SlotForCode("SPY") - 1) * 29
            Assert.True(F.WaitFor(Function() BM.SlotForCode("SPY") > 0 AndAlso AppSharedMemory.SMHP.GetString(Rtb(), 5).Trim = "SPY" AndAlso AppSharedMemory.SMHP.GetInt32(Rtb() + 21) > 50000, 30), "no 5-second bar")
            Dim Tick As Func(Of Integer) = Function() AppCommon.HMLTickBase + (TM.SlotForCode("SPY") - 1) * 11
            Assert.True(F.WaitFor(Function() TM.SlotForCode("SPY") > 0 AndAlso AppSharedMemory.SMHP.GetString(Tick(), 5).Trim = "SPY" AndAlso AppSharedMemory.SMHP.GetInt32(Tick() + 5) > 50000, 30), "no tick")
        End Sub

        ''' <summary>A code left out of the next list is unsubscribed and its slots freed; the others stay.</summary>
        <Fact>
        Public Sub StockListDropsRemovedCode()
            F.Stocks("SPY", "AAPL")
            Assert.True(F.WaitFor(Function() HM.SlotForCode("AAPL") > 0 AndAlso BM.SlotForCode("AAPL") > 0 AndAlso TM.SlotForCode("AAPL") > 0, 10))
            Dim Slot As Integer = F.Ui(Function() HM.SlotForCode("AAPL"))
            F.Stocks("SPY")
            Assert.True(F.WaitFor(Function() HM.SlotForCode("AAPL") = 0 AndAlso BM.SlotForCode("AAPL") = 0 AndAlso TM.SlotForCode("AAPL") = 0, 10))
            Assert.Equal("", F.Ui(Function() AppSharedMemory.SMHP.GetString(HM.memSCodes + (Slot - 1) * 5, 5).Trim))
            Assert.True(F.Ui(Function() HM.SlotForCode("SPY") > 0 AndAlso TM.SlotForCode("SPY") > 0))
        End Sub
    End Class
End Namespace
