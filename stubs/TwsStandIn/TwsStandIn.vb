' Stands in for TWS (Interactive Brokers' trading platform) towards the IBApi stand-in client
' (stubs/IBApi). It listens on 127.0.0.1, speaks the line protocol of stubs/IBApi/LineProtocol.vb and
' answers each request from the market file and the orders it has received (Market.vb).
' Usage: mono TwsStandIn.exe [port] [market file]      defaults: 7496 and market.txt beside the program
Imports System.Globalization
Imports System.IO
Imports System.Linq
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports IBApi

''' <summary>
''' Answers a client in place of the trading platform: Main loads the market file, listens on the
''' loopback address, starts a background ticker and gives each accepted connection its own Session
''' thread. A session reads the HELLO handshake, replies with version, next order id and accounts,
''' then handles one request per line. Market state, the order book and the Sessions list are
''' touched only under Market.Lock, both by request handling and by the 200 ms ticker, which fills
''' orders and streams subscribed ticks and bars. Order events are broadcast to every session, and
''' each fill also triggers an account update.
''' </summary>
Module TwsStandIn
    ' Any positive number; chosen in the range of current TWS versions so version checks pass.
    Friend Const ServerVersion As Integer = 176
    Friend ReadOnly Sessions As New List(Of Session)
    Private ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

    Sub Main(args As String())
        Dim port = 7496, n As Integer
        Dim file = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "market.txt")
        For Each a In args
            If Integer.TryParse(a, n) Then port = n Else file = a
        Next
        Market.Load(file)
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Log("TWS stand-in on 127.0.0.1:" & port & ", market " & file & ", clock " & Market.TimeText(Market.Now()) &
            ", " & Market.Underlyings.Count & " underlyings, " & Market.Options.Count & " options")
        Dim ticker As New Thread(AddressOf Tick) With {.IsBackground = True}
        ticker.Start()
        Do
            Dim s As New Session(listener.AcceptTcpClient())
            SyncLock Market.Lock
                Sessions.Add(s)
            End SyncLock
            s.Start()
        Loop
    End Sub

    Friend Sub Log(text As String)
        Console.WriteLine(Date.Now.ToString("HH:mm:ss.fff", Inv) & " " & text)
    End Sub

    ''' <summary>Five times a second: fills orders that can trade and streams data to every client.</summary>
    Private Sub Tick()
        Do
            Thread.Sleep(200)
            SyncLock Market.Lock
                Dim t = Market.Now()
                For Each o In Market.Orders.Values.ToList()
                    If Market.TryFill(o, t) Then ReportFill(o, t)
                Next
                For Each s In Sessions.ToArray()
                    s.Stream(t)
                Next
            End SyncLock
        Loop
    End Sub

    ''' <summary>Order events go to every connected client, so a client that reconnects sees its fills.</summary>
    Friend Sub ReportOrder(o As PlacedOrder, withOpenOrder As Boolean)
        For Each s In Sessions.ToArray()
            If withOpenOrder Then s.Send("openOrder", o.Id, o.Inst.Contract, o.Order, o.Status)
            s.Send("orderStatus", o.Id, o.Status, o.Filled, o.Order.TotalQuantity - o.Filled, o.AvgFillPrice, o.Id + 100000, 0,
                   o.AvgFillPrice, 0, "", 0.0)
        Next
    End Sub

    Friend Sub ReportFill(o As PlacedOrder, t As Double)
        Log("filled order " & o.Id & ": " & o.Order.Action & " " & o.Order.TotalQuantity.ToString(Inv) & " " &
            o.Inst.Contract.LocalSymbol & " at " & o.AvgFillPrice.ToString(Inv))
        ReportOrder(o, True)
        For Each s In Sessions.ToArray()
            s.AccountChanged(o.Account, t)
        Next
    End Sub

End Module

''' <summary>One market data subscription (reqMktData) and the values last sent on it.</summary>
Friend Class TickStream
    Friend Id As Integer
    Friend Inst As Instrument
    Friend LastSecond As Double = -1
    Friend Started As Boolean
    Friend High As Double = Double.MinValue
    Friend Low As Double = Double.MaxValue
    Friend ReadOnly Sent As New Dictionary(Of String, Double)

    ''' <summary>True when the value differs from the one last sent under this key (and remembers it).</summary>
    Friend Function Changed(key As String, value As Double) As Boolean
        Dim old As Double
        If Sent.TryGetValue(key, old) AndAlso old = value Then Return False
        Sent(key) = value
        Return True
    End Function
End Class

''' <summary>One real-time bar subscription and the start of the bar last sent.</summary>
Friend Class BarStream
    Friend Und As Underlying
    Friend LastStart As Double
End Class

''' <summary>One connected client: reads its requests and answers them.</summary>
Friend Class Session
    Private ReadOnly tcp As TcpClient
    Private writer As StreamWriter
    Private alive As Boolean = True
    Private ReadOnly Ticks As New Dictionary(Of Integer, TickStream)
    Private ReadOnly Bars As New Dictionary(Of Integer, BarStream)
    Private accountSubscribed As String
    Private ReadOnly Summaries As New Dictionary(Of Integer, String)
    Private Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

    Friend Sub New(tcp As TcpClient)
        Me.tcp = tcp
    End Sub

    Friend Sub Start()
        Dim t As New Thread(AddressOf Run) With {.IsBackground = True}
        t.Start()
    End Sub

    Private Sub Run()
        Try
            Dim stream = tcp.GetStream()
            Dim reader As New StreamReader(stream, New UTF8Encoding(False))
            writer = New StreamWriter(stream, New UTF8Encoding(False)) With {.NewLine = vbLf}
            Dim hello As New LineFields(reader.ReadLine())
            If hello.Verb <> "HELLO" Then Throw New IOException("no handshake")
            Dim protocol = hello.Int(), clientId = hello.Int()
            TwsStandIn.Log("client " & clientId & " connected (protocol " & protocol & ")")
            SyncLock Market.Lock
                Send("VERSION", TwsStandIn.ServerVersion, Market.TimeText(Market.Now()))
                Send("nextValidId", Market.MaxIdSeen + 1)
                Send("managedAccounts", String.Join(",", Market.Accounts))
            End SyncLock
            Do
                Dim line = reader.ReadLine()
                If line Is Nothing Then Exit Do
                TwsStandIn.Log("<- " & line.Replace(vbTab, " | "))
                SyncLock Market.Lock
                    Try
                        Handle(New LineFields(line), Market.Now())
                    Catch ex As Exception
                        TwsStandIn.Log("request failed: " & ex.Message)
                    End Try
                End SyncLock
            Loop
        Catch ex As Exception
            TwsStandIn.Log("connection error: " & ex.Message)
        End Try
        TwsStandIn.Log("client disconnected")
        SyncLock Market.Lock
            alive = False
            TwsStandIn.Sessions.Remove(Me)
        End SyncLock
        tcp.Close()
    End Sub

    ''' <summary>Sends one line (callers hold Market.Lock). A failed write ends the session.</summary>
    Friend Sub Send(verb As String, ParamArray args() As Object)
        If Not alive Then Exit Sub
        Try
            writer.WriteLine(MakeLine(verb, args))
            writer.Flush()
        Catch
            alive = False
            tcp.Close()
        End Try
    End Sub

    Private Sub NotFound(id As Integer)
        Send("error", id, 200, "No security definition has been found for the request", "")
    End Sub

    Private Sub Handle(f As LineFields, t As Double)
        Select Case f.Verb
            Case "reqCurrentTime"
                Send("currentTime", Market.UnixTime(t))
            Case "reqManagedAccts"
                Send("managedAccounts", String.Join(",", Market.Accounts))
            Case "reqIds"
                Send("nextValidId", Market.MaxIdSeen + 1)
            Case "reqPositions"
                For Each p In Market.Positions
                    Send("position", p.Account, p.Inst.Contract, p.Qty, p.AvgCost)
                Next
                Send("positionEnd")
            Case "reqAllOpenOrders", "reqAutoOpenOrders"
                For Each o In Market.Orders.Values
                    If o.Status = "Submitted" OrElse o.Status = "PreSubmitted" Then
                        Send("openOrder", o.Id, o.Inst.Contract, o.Order, o.Status)
                        Send("orderStatus", o.Id, o.Status, o.Filled, o.Order.TotalQuantity - o.Filled, o.AvgFillPrice, o.Id + 100000, 0,
                             o.AvgFillPrice, 0, "", 0.0)
                    End If
                Next
                Send("openOrderEnd")
            Case "reqAccountUpdates"
                Dim subscribe = f.Bool(), acct = f.Str()
                If Not Market.Accounts.Contains(acct) Then acct = Market.Accounts(0)
                accountSubscribed = If(subscribe, acct, Nothing)
                If subscribe Then SendAccount(acct, t, True)
            Case "reqAccountSummary"
                Dim id = f.Int(), group = f.Str()
                Summaries(id) = f.Str()
                SendSummary(id, t)
            Case "cancelAccountSummary"
                Summaries.Remove(f.Int())
            Case "placeOrder"
                PlaceOrder(f.Int(), f.Contract(), f.Order(), t)
            Case "cancelOrder"
                Dim id = f.Int()
                Dim o As PlacedOrder = Nothing
                If Not Market.Orders.TryGetValue(id, o) Then
                    Send("error", id, 135, "Can't find order with id =" & id, "")
                ElseIf o.Status = "Submitted" OrElse o.Status = "PreSubmitted" Then
                    o.Status = "Cancelled"
                    TwsStandIn.ReportOrder(o, False)
                Else
                    Send("error", id, 10148, "OrderId " & id & " that needs to be cancelled cannot be cancelled, state: " & o.Status & ".", "")
                End If
            Case "reqMktData"
                Dim id = f.Int()
                Dim inst = Market.Find(f.Contract())
                If inst Is Nothing Then
                    NotFound(id)
                Else
                    Dim ts As New TickStream With {.Id = id, .Inst = inst}
                    Ticks(id) = ts
                    SendTicks(ts, t)
                End If
            Case "cancelMktData"
                Ticks.Remove(f.Int())
            Case "reqRealTimeBars"
                Dim id = f.Int()
                Dim u = TryCast(Market.Find(f.Contract()), Underlying)
                If u Is Nothing Then
                    NotFound(id)
                Else
                    ' The first bar sent is the one in progress, once it is complete.
                    Bars(id) = New BarStream With {.Und = u, .LastStart = Math.Floor(t / 5) * 5 - 5}
                End If
            Case "cancelRealTimeBars"
                Bars.Remove(f.Int())
            Case "reqHistoricalData"
                ' Only the request id, contract and end time are read from this request, and the
                ' reply is always 1-minute bars from the open. TWS instead builds the bars from
                ' the duration and bar size given in the request.
                SendHistory(f.Int(), TryCast(Market.Find(f.Contract()), Underlying), f.Str(), t)
            Case "cancelHistoricalData"
                ' History is answered at once, so there is nothing left to stop.
            Case "reqContractDetails"
                Dim id = f.Int()
                Dim c = f.Contract()
                Dim found As Instrument
                If c.SecType = "OPT" Then
                    found = Market.FindOption(c)
                Else
                    found = Market.FindUnderlying(If(String.IsNullOrEmpty(c.Symbol), c.LocalSymbol, c.Symbol))
                End If
                If found Is Nothing Then
                    NotFound(id)
                Else
                    Send("contractDetails", id, found.Contract)
                    Send("contractDetailsEnd", id)
                End If
            Case "reqSecDefOptParams"
                Dim id = f.Int()
                Dim u = Market.FindUnderlying(f.Str())
                If u Is Nothing OrElse u.Expiries.Count = 0 Then
                    NotFound(id)
                Else
                    Dim expirations As New HashSet(Of String)(u.Expiries.Select(Function(d) d.ToString("yyyyMMdd", Inv)))
                    Send("securityDefinitionOptionParameter", id, u.ChainExchange, u.Contract.ConId, u.TradingClass, "100",
                         expirations, New HashSet(Of Double)(u.Strikes))
                    Send("securityDefinitionOptionParameterEnd", id)
                End If
            Case Else
                Send("error", -1, 0, "Unknown request: " & f.Verb, "")
        End Select
    End Sub

    Private Sub PlaceOrder(id As Integer, c As Contract, ord As Order, t As Double)
        Market.MaxIdSeen = Math.Max(Market.MaxIdSeen, id)
        Dim inst = Market.Find(c)
        If inst Is Nothing Then
            NotFound(id)
            Exit Sub
        End If
        Dim o As PlacedOrder = Nothing
        If Market.Orders.TryGetValue(id, o) AndAlso o.Status <> "Submitted" AndAlso o.Status <> "PreSubmitted" Then
            Send("error", id, 103, "Duplicate order id", "")
            Exit Sub
        End If
        ' A known id changes the order; Transmit=False keeps it in TWS, untransmitted.
        If o Is Nothing Then
            o = New PlacedOrder With {.Id = id}
            Market.Orders(id) = o
        End If
        ord.OrderId = id
        o.Account = If(Market.Accounts.Contains(ord.Account), ord.Account, Market.Accounts(0))
        If String.IsNullOrEmpty(ord.FaProfile) Then ord.Account = o.Account
        o.Inst = inst
        o.Order = ord
        o.Status = If(ord.Transmit, "Submitted", "PreSubmitted")
        TwsStandIn.ReportOrder(o, True)
        If Market.TryFill(o, t) Then TwsStandIn.ReportFill(o, t)
    End Sub

    Private Shared Function Money(v As Double) As String
        Return v.ToString("0.00", Inv)
    End Function

    Private Sub SendAccount(acct As String, t As Double, download As Boolean)
        For Each kv In Market.AccountValues(acct, t)
            Send("updateAccountValue", kv.Key, Money(kv.Value), "USD", acct)
        Next
        Send("updateAccountValue", "AccountCode", acct, "", acct)
        For Each p In Market.Positions
            If p.Account <> acct Then Continue For
            Dim price = p.Inst.Quote(t)(2)
            Dim mv = CDbl(p.Qty) * price * p.Inst.Multiplier
            Send("updatePortfolio", p.Inst.Contract, p.Qty, price, mv, p.AvgCost, Math.Round(mv - CDbl(p.Qty) * p.AvgCost, 2), 0.0, acct)
        Next
        Send("updateAccountTime", Market.Day.AddSeconds(t).ToString("HH:mm", Inv))
        If download Then Send("accountDownloadEnd", acct)
    End Sub

    Private Sub SendSummary(id As Integer, t As Double)
        For Each acct In Market.Accounts
            Dim values = Market.AccountValues(acct, t)
            For Each tag In Summaries(id).Split(","c)
                If values.ContainsKey(tag.Trim()) Then Send("accountSummary", id, acct, tag.Trim(), Money(values(tag.Trim())), "USD")
            Next
        Next
        Send("accountSummaryEnd", id)
    End Sub

    ''' <summary>After a fill: account updates and summaries this client subscribed to are sent again.</summary>
    Friend Sub AccountChanged(acct As String, t As Double)
        If accountSubscribed = acct Then SendAccount(acct, t, False)
        For Each id In Summaries.Keys.ToArray()
            SendSummary(id, t)
        Next
    End Sub

    ''' <summary>1-minute bars from 09:30 up to the last complete minute before now (or the end time asked).</summary>
    Private Sub SendHistory(id As Integer, u As Underlying, endText As String, t As Double)
        If u Is Nothing Then
            NotFound(id)
            Exit Sub
        End If
        Dim endT = t, endUtc As DateTime
        If DateTime.TryParseExact(endText, "yyyyMMdd-HH:mm:ss", Inv, DateTimeStyles.AssumeUniversal Or DateTimeStyles.AdjustToUniversal, endUtc) Then
            endT = Math.Min(t, Market.FromUtc(endUtc))
        End If
        Dim m = Market.OpenTime
        Do While m + 60 <= endT AndAlso m < Market.CloseTime
            Dim b = u.MakeBar(m, 60)
            Send("historicalData", id, Market.UnixTime(m).ToString(Inv), b(0), b(1), b(2), b(3), CDec(b(4)))
            m += 60
        Loop
        Send("historicalDataEnd", id, Market.TimeText(Market.OpenTime), Market.TimeText(m))
    End Sub

    ''' <summary>Called by the ticker: new ticks once a second, each complete 5-second bar once.</summary>
    Friend Sub Stream(t As Double)
        For Each ts In Ticks.Values.ToArray()
            SendTicks(ts, t)
        Next
        Dim due = Math.Floor(t / 5) * 5 - 5
        For Each kv In Bars.ToArray()
            Dim b = kv.Value
            Do While b.LastStart < due
                b.LastStart += 5
                If b.LastStart < Market.OpenTime OrElse b.LastStart >= Market.CloseTime Then Continue Do
                Dim bar = b.Und.MakeBar(b.LastStart, 5)
                Send("realtimeBar", kv.Key, Market.UnixTime(b.LastStart), bar(0), bar(1), bar(2), bar(3), CDec(bar(4)), CDec(bar(5)),
                     CInt(bar(4)) \ 2 + 1)
            Loop
        Next
    End Sub

    Private Sub SendTicks(ts As TickStream, t As Double)
        Dim sec = Math.Floor(t)
        If sec = ts.LastSecond Then Exit Sub
        ts.LastSecond = sec
        Dim q = ts.Inst.Quote(sec)
        Dim timeMs = Market.UnixTime(sec) * 1000
        For i = 0 To 2
            Dim field = {1, 2, 4}(i)
            If ts.Changed("p" & field, q(i)) Then Send("tickPrice", ts.Id, field, q(i))
        Next
        Dim u = TryCast(ts.Inst, Underlying)
        If u IsNot Nothing Then
            Dim v = u.VolumeSinceOpen(sec)
            Send("tickString", ts.Id, 48, String.Format(Inv, "{0};{1};{2};{3};{4};true", q(2), Math.Max(1, u.SliceLots(sec) \ 5), timeMs, v(0), v(1)))
            Exit Sub
        End If

        Dim o = DirectCast(ts.Inst, OptionContract)
        If Not ts.Started Then
            ts.Started = True
            ' First ticks: the day's range so far and the previous close.
            For m = Market.OpenTime To sec Step 60
                Dim p = o.Quote(m)(2)
                ts.High = Math.Max(ts.High, p) : ts.Low = Math.Min(ts.Low, p)
            Next
            Send("tickPrice", ts.Id, 9, Math.Round(o.Model(o.Und.PriceAt(Market.OpenTime), Market.CloseTime - 86400)(0), 2))
        End If
        ts.High = Math.Max(ts.High, q(2)) : ts.Low = Math.Min(ts.Low, q(2))
        If ts.Changed("p6", ts.High) Then Send("tickPrice", ts.Id, 6, ts.High)
        If ts.Changed("p7", ts.Low) Then Send("tickPrice", ts.Id, 7, ts.Low)
        Dim bidSize = 1 + Math.Floor(40 * Market.Noise(o.Contract.ConId, sec)), askSize = 1 + Math.Floor(40 * Market.Noise(o.Contract.ConId + 0.5, sec))
        If ts.Changed("s0", bidSize) Then Send("tickSize", ts.Id, 0, CDec(bidSize))
        If ts.Changed("s3", askSize) Then Send("tickSize", ts.Id, 3, CDec(askSize))
        Dim vol = o.VolumeSinceOpen(sec), before As Double
        If Not ts.Sent.TryGetValue("s8", before) Then before = o.VolumeSinceOpen(sec - 1)
        If ts.Changed("s8", vol) Then
            Dim size = Math.Max(1, vol - before)
            Send("tickSize", ts.Id, 5, CDec(size))
            If vol > 0 Then Send("tickSize", ts.Id, 8, CDec(vol))
            Send("tickString", ts.Id, 48, String.Format(Inv, "{0};{1};{2};{3};{4};true", q(2), size, timeMs, vol,
                                                        Math.Round((ts.High + ts.Low + q(2)) / 3, 4)))
        End If
        Dim und = o.Und.PriceAt(sec)
        Dim g = o.Model(und, sec)
        If ts.Changed("delta", Math.Round(g(1), 4)) Then
            Send("tickOptionComputation", ts.Id, 13, 0, o.Und.IV, g(1), g(0), 0.0, g(2), g(3), g(4), und)
        End If
        If ts.Changed("g24", o.Und.IV) Then Send("tickGeneric", ts.Id, 24, o.Und.IV)
    End Sub

End Class
