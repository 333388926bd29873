' Plain data holders carried by events: completion classes pair a success flag with error text,
' message classes carry API data strings, and the two request-keyed classes pair an integer
' request ID with JSON text.
Namespace IB_Data_Feed


    Friend Class VerifyAndAuthCompletedEventArgs
        Public Property isSuccessful As Boolean
        Public Property errorText As String
    End Class

    Friend Class VerifyAndAuthMessageAPIEventArgs
        Public Property apiData As String
        Public Property xyzChallenge As String

    End Class

    Friend Class VerifyCompletedEventArgs
        Public Property isSuccessful As Boolean
        Public Property errorText As String
    End Class

    Friend Class VerifyMessageAPIEventArgs
        Public Property apiData As String
    End Class

    Friend Class WshEventDataEventArgs
        Public Property reqId As Integer
        Public Property dataJson As String
    End Class

    Friend Class WshMetaDataEventArgs
        Public Property reqId As Integer
        Public Property dataJson As String
    End Class
End Namespace
