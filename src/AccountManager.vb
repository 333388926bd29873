Namespace IB_Data_Feed
    ' SKELETON - to be implemented (issue 7)
    Friend Class AccountManager
        Friend AccountIDS As String = ""
        Friend AccountIdSplit As String() = {}
        Friend Sub StartSubscription()
        End Sub
        Friend Sub RequestCash()
        End Sub
    End Class
End Namespace
