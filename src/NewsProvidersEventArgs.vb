' Wraps an untyped System.Array of news providers, which stays Nothing until set.
Namespace IB_Data_Feed
Friend Class NewsProvidersEventArgs

    Public Property newsProviders As System.Array

End Class
End Namespace
