' Stands in for the IBApi client library: the request side. It talks to the TWS stand-in
' (stubs/TwsStandIn) over TCP, one text line per request, in the format of LineProtocol.vb.
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Namespace IBApi

    Public Class EClient
        Protected wrapper As EWrapper

        Private ReadOnly sync As New Object
        Private tcp As TcpClient
        Private writer As StreamWriter
        Private reader As EReader
        Private _ServerVersion As Integer

        Public Sub New(wrapper As EWrapper)
            Me.wrapper = wrapper
        End Sub

        ''' <summary>0 until the server answered the handshake, and again after the connection ends.</summary>
        Public ReadOnly Property ServerVersion As Integer
            Get
                Return _ServerVersion
            End Get
        End Property

        Public Function IsConnected() As Boolean
            Return _ServerVersion > 0
        End Function

        ''' <summary>
        ''' Connects and waits for the server's handshake, then starts the reader thread. A failure is
        ''' reported as error 502 and never thrown. An empty host means this machine.
        ''' </summary>
        Public Sub eConnect(host As String, port As Integer, clientId As Integer)
            If IsConnected() Then Exit Sub
            If String.IsNullOrEmpty(host) Then host = "127.0.0.1"
            Try
                Dim t As New TcpClient With {.NoDelay = True}
                SyncLock sync
                    tcp = t
                End SyncLock
                t.Connect(host, port)
                Dim stream = t.GetStream()
                Dim w As New StreamWriter(stream, New UTF8Encoding(False)) With {.NewLine = vbLf}
                Dim r As New StreamReader(stream, New UTF8Encoding(False))
                w.WriteLine(MakeLine("HELLO", ProtocolVersion, clientId))
                w.Flush()
                ' The answer is "VERSION <serverVersion> <connection time>".
                stream.ReadTimeout = 10000
                Dim answer = r.ReadLine()
                stream.ReadTimeout = Timeout.Infinite
                If answer Is Nothing Then Throw New IOException("the server closed the connection during the handshake")
                Dim f As New LineFields(answer)
                Dim version = f.Int()
                If f.Verb <> "VERSION" OrElse version < 1 Then Throw New IOException("unexpected handshake answer: " & answer)
                Dim rd As New EReader(Me, r, wrapper)
                SyncLock sync
                    writer = w
                    reader = rd
                    _ServerVersion = version
                End SyncLock
                wrapper.connectAck()
                ' The client creates and starts its own reader thread here, while with the library
                ' the program creates an EReader with an EReaderSignal, starts it and pumps the
                ' messages itself.
                rd.Start()
            Catch ex As Exception
                CloseSocket()
                wrapper.error(-1, 502, "Couldn't connect to TWS at " & host & ":" & port & ": " & ex.Message, "")
            End Try
        End Sub

        ''' <summary>Closes the connection without calling connectionClosed.</summary>
        Public Sub eDisconnect()
            CloseSocket()
        End Sub

        Private Sub CloseSocket()
            SyncLock sync
                _ServerVersion = 0
                reader = Nothing
                writer = Nothing
                Try
                    If tcp IsNot Nothing Then tcp.Close()
                Catch
                End Try
                tcp = Nothing
            End SyncLock
        End Sub

        ''' <summary>The reader thread ended: if it still belongs to the open connection, the server is gone.</summary>
        Friend Sub ReaderEnded(r As EReader)
            SyncLock sync
                If r IsNot reader Then Exit Sub
                CloseSocket()
            End SyncLock
            wrapper.connectionClosed()
        End Sub

        ''' <summary>Sends one request line; does nothing while not connected.</summary>
        Private Sub Send(verb As String, ParamArray args() As Object)
            SyncLock sync
                ' While not connected, a request is dropped without any notice in this stub,
                ' whereas the library reports error 504 (not connected) to the wrapper.
                If writer Is Nothing Then Exit Sub
                Try
                    writer.WriteLine(MakeLine(verb, args))
                    writer.Flush()
                Catch
                    ' A broken connection is noticed and reported by the reader thread.
                End Try
            End SyncLock
        End Sub

        Public Sub reqCurrentTime()
            Send("reqCurrentTime")
        End Sub
        Public Sub reqManagedAccts()
            Send("reqManagedAccts")
        End Sub
        Public Sub reqPositions()
            Send("reqPositions")
        End Sub
        Public Sub reqIds(numIds As Integer)
            Send("reqIds", numIds)
        End Sub
        Public Sub reqAutoOpenOrders(autoBind As Boolean)
            Send("reqAutoOpenOrders", autoBind)
        End Sub
        Public Sub reqAllOpenOrders()
            Send("reqAllOpenOrders")
        End Sub
        Public Sub reqAccountUpdates(subscribe As Boolean, acctCode As String)
            Send("reqAccountUpdates", subscribe, acctCode)
        End Sub
        Public Sub reqAccountSummary(reqId As Integer, group As String, tags As String)
            Send("reqAccountSummary", reqId, group, tags)
        End Sub
        Public Sub cancelAccountSummary(reqId As Integer)
            Send("cancelAccountSummary", reqId)
        End Sub
        Public Sub placeOrder(id As Integer, contract As Contract, order As Order)
            Send("placeOrder", id, contract, order)
        End Sub
        Public Sub cancelOrder(orderId As Integer, manualOrderCancelTime As String)
            Send("cancelOrder", orderId, manualOrderCancelTime)
        End Sub
        Public Sub reqMktData(tickerId As Integer, contract As Contract, genericTickList As String, snapshot As Boolean, regulatorySnapshot As Boolean, mktDataOptions As List(Of TagValue))
            ' The options list is never sent in this stub, and neither are the tag-value lists of
            ' reqRealTimeBars and reqHistoricalData, while the library sends such lists with the
            ' request.
            Send("reqMktData", tickerId, contract, genericTickList, snapshot, regulatorySnapshot)
        End Sub
        Public Sub cancelMktData(tickerId As Integer)
            Send("cancelMktData", tickerId)
        End Sub
        Public Sub reqRealTimeBars(tickerId As Integer, contract As Contract, barSize As Integer, whatToShow As String, useRTH As Boolean, realTimeBarsOptions As List(Of TagValue))
            Send("reqRealTimeBars", tickerId, contract, barSize, whatToShow, useRTH)
        End Sub
        Public Sub cancelRealTimeBars(tickerId As Integer)
            Send("cancelRealTimeBars", tickerId)
        End Sub
        Public Sub reqHistoricalData(tickerId As Integer, contract As Contract, endDateTime As String, durationStr As String, barSizeSetting As String, whatToShow As String, useRTH As Integer, formatDate As Integer, keepUpToDate As Boolean, chartOptions As List(Of TagValue))
            Send("reqHistoricalData", tickerId, contract, endDateTime, durationStr, barSizeSetting, whatToShow, useRTH, formatDate, keepUpToDate)
        End Sub
        Public Sub cancelHistoricalData(reqId As Integer)
            Send("cancelHistoricalData", reqId)
        End Sub
        Public Sub reqContractDetails(reqId As Integer, contract As Contract)
            Send("reqContractDetails", reqId, contract)
        End Sub
        Public Sub reqSecDefOptParams(reqId As Integer, underlyingSymbol As String, futFopExchange As String, underlyingSecType As String, underlyingConId As Integer)
            Send("reqSecDefOptParams", reqId, underlyingSymbol, futFopExchange, underlyingSecType, underlyingConId)
        End Sub
    End Class

    Public Class EClientSocket
        Inherits EClient
        Public Sub New(wrapper As EWrapper)
            MyBase.New(wrapper)
        End Sub
    End Class

End Namespace
