' Holds one integer Id, which stays zero until a caller sets it.
Namespace IB_Data_Feed
Friend Class NextValidIdEventArgs

    Public Property Id As Integer

End Class
End Namespace
