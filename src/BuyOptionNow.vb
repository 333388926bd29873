Namespace IB_Data_Feed
    ' SKELETON - to be implemented (issue 11)
    Friend Class BuyOptionNow
        Friend OptInfo As OptionInfo
        Friend OrderError As String = ""
        Friend Sub StartBuyNow(OptCode As String, StockCode As String, Account As String, ConID As Integer)
        End Sub
    End Class
End Namespace
