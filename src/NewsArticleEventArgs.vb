' Carries a request identifier, an integer article type code and the article text.
Namespace IB_Data_Feed
Friend Class NewsArticleEventArgs

    Public Property requestId As Integer

    Public Property articleType As Integer

    Public Property articleText As String

End Class
End Namespace
