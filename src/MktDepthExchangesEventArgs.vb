' Wraps one untyped System.Array of depth descriptions; nothing here checks its element type.
Namespace IB_Data_Feed
Friend Class MktDepthExchangesEventArgs

    Public Property depthMktDataDescriptions As System.Array

End Class
End Namespace
