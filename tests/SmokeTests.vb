Namespace IB_Data_Feed.Tests
    Public Class SmokeTests
        <Fact>
        Public Sub CommandCodesStartAtOne()
            Assert.Equal(1, CInt(IB_Data_Feed.CommandCodes.EndApp))
        End Sub
    End Class
End Namespace
