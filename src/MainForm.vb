Imports IBApi
Namespace IB_Data_Feed
    ' SKELETON - to be implemented (issue 6)
    Friend Class MainForm
        Inherits Form
        Implements IAppEventsInterface
        Friend m_api As EClientSocket
        Friend rTM As StockTickManager
        Friend rBM As StockBarManager
        Friend rHM As StockHistoryManager
        Friend cmdReqAccountSummary, cmdReqAccts, cmdReqAllOpenOrders As New Button
        Friend Sub ConnectTWS(host As String, port As Integer, clientId As Integer)
        End Sub
        Public Sub AppFormEvent(eType As FormEventTypes) Implements IAppEventsInterface.AppFormEvent
        End Sub
    End Class
End Namespace
