Namespace IB_Data_Feed.Tests
    <Collection("2 Feed")>
    Public Class FeedDataTests
        Private ReadOnly F As Feed
        Public Sub New(f As Feed)
            Me.F = f
        End Sub

        ''' <summary>Job 2: the feed connects to TWS and says so in shared memory.</summary>
        <Fact>
        Public Sub ConnectsAndReportsActive()
            Assert.Equal(CByte(AppCommon.IBServerStatusCodes.IBActive), F.Ui(Function() AppSharedMemory.SMIBO.GetByte(1)))
            Assert.NotEqual(0, F.Ui(Function() AppSharedMemory.SMHP.GetByte(3)))
        End Sub

        ''' <summary>Jobs 10, 11, 13: a stock list from the chart brings the stock's history and ticks into SMHP.</summary>
        <Fact>
        Public Sub StockListBringsHistoryAndTicks()
            F.Stocks("SPY")
            Assert.True(F.WaitFor(Function() AppSharedMemory.SMHP.GetString(4401, 5).Trim = "SPY", 10))
            Assert.True(F.WaitFor(Function() AppSharedMemory.SMHP.GetInt32(HM.memBarsBase) > 0, 60), "no history bar")
            Assert.True(F.WaitFor(Function() AppSharedMemory.SMHP.GetInt32(AppCommon.HMLTickBase + 5) > 0, 30), "no tick")
        End Sub
    End Class
End Namespace
