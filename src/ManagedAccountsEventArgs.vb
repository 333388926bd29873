' Plain mutable holder for a single accounts string, with no validation or parsing.
Namespace IB_Data_Feed
Friend Class ManagedAccountsEventArgs

    Public Property accountsList As String

End Class
End Namespace
