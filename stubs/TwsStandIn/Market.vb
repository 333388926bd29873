' Stands in for TWS (Interactive Brokers' trading platform): the market it simulates. Everything here is
' computed from the market file (market.txt, format described there) and from the orders received:
' the exchange clock, underlying prices along their price paths, option prices (Black-Scholes),
' orders, fills, positions and cash.
Imports System.Globalization
Imports System.IO
Imports System.Linq
Imports IBApi

''' <summary>Something that can be quoted and traded: an underlying or one option.</summary>
Friend MustInherit Class Instrument
    Friend Contract As Contract
    Friend Multiplier As Double = 1
    ''' <summary>Bid, ask and last at t seconds after midnight, New York time, of the clock day.</summary>
    Friend MustOverride Function Quote(t As Double) As Double()
End Class

Friend Class Underlying
    Inherits Instrument
    Friend Code As String                       ' as the program writes it: dots, e.g. BRK.B
    Friend Spread As Double = 0.01
    Friend LotsPerMinute As Double = 100
    Friend ReadOnly Path As New SortedList(Of Double, Double)   ' seconds after midnight -> price
    ' option chain
    Friend ChainExchange As String = "SMART"
    Friend TradingClass As String
    Friend ReadOnly Expiries As New List(Of Date)
    Friend ReadOnly Strikes As New List(Of Double)
    Friend IV As Double = 0.2
    Friend OptionVolume As Double = 50          ' contracts per minute at the money

    ''' <summary>The price path, linearly interpolated, with a small wave on top so prices move every second.</summary>
    Friend Function PriceAt(t As Double) As Double
        Dim keys = Path.Keys, p As Double
        If t <= keys(0) Then
            p = Path.Values(0)
        ElseIf t >= keys(keys.Count - 1) Then
            p = Path.Values(keys.Count - 1)
        Else
            Dim i = 1
            Do While keys(i) < t : i += 1 : Loop
            p = Path.Values(i - 1) + (Path.Values(i) - Path.Values(i - 1)) * (t - keys(i - 1)) / (keys(i) - keys(i - 1))
        End If
        Return p * (1 + 0.0008 * Math.Sin(t / 97) + 0.0004 * Math.Sin(t / 23 + 1) + 0.0002 * Math.Sin(t / 7 + 2))
    End Function

    Friend Overrides Function Quote(t As Double) As Double()
        Dim p = PriceAt(t)
        Dim bid = Math.Round(p - Spread / 2, 2), ask = Math.Round(bid + Spread, 2)
        Return {bid, ask, Math.Min(Math.Max(Math.Round(p, 2), bid), ask)}
    End Function

    ''' <summary>Lots of 100 traded in the 5-second slice starting at t.</summary>
    Friend Function SliceLots(t As Double) As Integer
        If LotsPerMinute <= 0 Then Return 0      ' an index trades no volume of its own
        Dim k = Math.Floor(t / 5)
        Return CInt(Math.Max(1, Math.Round(LotsPerMinute / 12 * (1 + 0.6 * Math.Sin(k * 0.37) * Math.Sin(k * 0.051)))))
    End Function

    ''' <summary>Open, high, low, close (last prices sampled each second), lots and average price of [t0, t0+len).</summary>
    Friend Function MakeBar(t0 As Double, len As Integer) As Double()
        Dim o = Quote(t0)(2), h = o, l = o, c = o, sum = 0.0
        For s = 0 To len - 1
            c = Quote(t0 + s)(2)
            h = Math.Max(h, c) : l = Math.Min(l, c) : sum += c
        Next
        Dim lots = 0
        For s = 0 To len - 1 Step 5
            lots += SliceLots(t0 + s)
        Next
        Return {o, h, l, c, lots, Math.Round(sum / len, 4)}
    End Function

    ''' <summary>Lots traded from 09:30 up to t, and their volume-weighted price.</summary>
    Friend Function VolumeSinceOpen(t As Double) As Double()
        Dim lots = 0.0, pv = 0.0
        For s = Market.OpenTime To t Step 5
            Dim n = SliceLots(s)
            lots += n : pv += n * Quote(s)(2)
        Next
        If lots = 0 Then Return {0, Quote(t)(2)}
        Return {lots, Math.Round(pv / lots, 4)}
    End Function
End Class

Friend Class OptionContract
    Inherits Instrument
    Friend Und As Underlying
    Friend Expiry As Date
    Friend IsCall As Boolean

    ''' <summary>Years from t to 16:00 New York time on the expiry day, at least one minute.</summary>
    Friend Function YearsLeft(t As Double) As Double
        Dim secs = (Expiry.AddHours(16) - Market.Day.AddSeconds(t)).TotalSeconds
        Return Math.Max(secs, 60) / (365.0 * 86400)
    End Function

    ''' <summary>Price, delta, gamma, vega, theta at underlying price s.</summary>
    Friend Function Model(s As Double, t As Double) As Double()
        Return Market.BlackScholes(IsCall, s, Contract.Strike, YearsLeft(t), Market.Rate, Und.IV)
    End Function

    Friend Overrides Function Quote(t As Double) As Double()
        Dim theo = Model(Und.PriceAt(t), t)(0)
        Dim half = Math.Max(0.025, 0.03 * theo)
        Return {Math.Max(0, Math.Floor((theo - half) * 100) / 100), Math.Ceiling((theo + half) * 100) / 100, Math.Round(theo, 2)}
    End Function

    ''' <summary>Contracts traded from 09:30 to t: fewer the further the strike is from the money.</summary>
    Friend Function VolumeSinceOpen(t As Double) As Integer
        Dim away = Math.Abs(Math.Log(Contract.Strike / Und.PriceAt(Market.OpenTime)))
        Return CInt(Math.Floor(Math.Max(0, t - Market.OpenTime) / 60 * Und.OptionVolume * Math.Exp(-25 * away)))
    End Function
End Class

Friend Class PlacedOrder
    Friend Id As Integer
    Friend Inst As Instrument
    Friend Order As Order
    Friend Account As String
    Friend Status As String
    Friend Filled As Decimal
    Friend AvgFillPrice As Double
End Class

Friend Class Position
    Friend Account As String
    Friend Inst As Instrument
    Friend Qty As Decimal
    Friend AvgCost As Double                    ' per unit including the multiplier
End Class

Friend Module Market
    Friend Const OpenTime As Double = 34200    ' 09:30
    Friend Const CloseTime As Double = 57600   ' 16:00
    Friend ReadOnly Lock As New Object
    Private ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

    Friend Day As Date                         ' the clock day, New York time
    Private StartSeconds As Double             ' clock time at start, seconds after midnight
    Private ReadOnly StartTicks As Long = Stopwatch.GetTimestamp()
    Private NY As TimeZoneInfo
    Friend Rate As Double = 0.05

    Friend ReadOnly Accounts As New List(Of String)
    Friend ReadOnly Cash As New Dictionary(Of String, Double)
    Friend ReadOnly Underlyings As New Dictionary(Of String, Underlying)
    Friend ReadOnly Options As New Dictionary(Of String, OptionContract)   ' by LocalSymbol
    Friend ReadOnly Orders As New SortedDictionary(Of Integer, PlacedOrder)
    Friend ReadOnly Positions As New List(Of Position)
    Friend MaxIdSeen As Integer

    ''' <summary>The exchange clock: seconds after midnight, New York time, of Day.</summary>
    Friend Function Now() As Double
        Return StartSeconds + (Stopwatch.GetTimestamp() - StartTicks) / CDbl(Stopwatch.Frequency)
    End Function

    ''' <summary>Unix seconds (UTC) of t seconds after midnight of Day, New York time.</summary>
    Friend Function UnixTime(t As Double) As Long
        Dim utc = TimeZoneInfo.ConvertTimeToUtc(DateTime.SpecifyKind(Day.AddSeconds(Math.Floor(t)), DateTimeKind.Unspecified), NY)
        Return CLng((utc - New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)).TotalSeconds)
    End Function

    ''' <summary>Seconds after midnight of Day for a UTC time.</summary>
    Friend Function FromUtc(utc As DateTime) As Double
        Return (TimeZoneInfo.ConvertTimeFromUtc(utc, NY) - Day).TotalSeconds
    End Function

    Friend Function TimeText(t As Double) As String
        Return Day.AddSeconds(t).ToString("yyyyMMdd HH:mm:ss", Inv) & " US/Eastern"
    End Function

    ''' <summary>Reads the market file; see market.txt for its format.</summary>
    Friend Sub Load(file As String)
        Try
            NY = TimeZoneInfo.FindSystemTimeZoneById("America/New_York")
        Catch
            NY = TimeZoneInfo.FindSystemTimeZoneById("Eastern Standard Time")
        End Try
        Dim nextConId = 0
        For Each raw In IO.File.ReadAllLines(file)
            Dim line = raw.Split("#"c)(0).Trim()
            If line = "" Then Continue For
            Dim w = line.Split({" "c, vbTab(0)}, StringSplitOptions.RemoveEmptyEntries)
            Select Case w(0).ToLowerInvariant()
                Case "clock"
                    If w(1).ToLowerInvariant() = "today" Then
                        ' Today in New York; on a weekend, the Friday before.
                        Day = TimeZoneInfo.ConvertTimeFromUtc(DateTime.UtcNow, NY).Date
                        Do While Day.DayOfWeek = DayOfWeek.Saturday OrElse Day.DayOfWeek = DayOfWeek.Sunday
                            Day = Day.AddDays(-1)
                        Loop
                    Else
                        Day = Date.ParseExact(w(1), "yyyy-MM-dd", Inv)
                    End If
                    StartSeconds = TimeSpan.Parse(w(2), Inv).TotalSeconds
                Case "rate"
                    Rate = Num(w(1))
                Case "account"
                    Accounts.Add(w(1))
                    Cash(w(1)) = Num(Arg(w, "cash"))
                Case "symbol"
                    Dim u As New Underlying With {.Code = w(1)}
                    u.Contract = New Contract With {.ConId = CInt(Arg(w, "conid")), .Symbol = w(1).Replace(".", " "),
                        .LocalSymbol = w(1).Replace(".", " "), .TradingClass = w(1).Replace(".", " "), .SecType = Arg(w, "type"),
                        .Exchange = If(Arg(w, "type") = "IND", "CBOE", "SMART"), .PrimaryExch = Arg(w, "exchange"), .Currency = "USD"}
                    u.Spread = Num(Arg(w, "spread"))
                    u.LotsPerMinute = Num(Arg(w, "lots"))
                    Underlyings(u.Code) = u
                    nextConId = Math.Max(nextConId, u.Contract.ConId)
                Case "path"
                    For Each p In w.Skip(2)
                        Dim kv = p.Split("="c)
                        Underlyings(w(1)).Path(TimeSpan.Parse(kv(0), Inv).TotalSeconds) = Num(kv(1))
                    Next
                Case "options"
                    Dim u = Underlyings(w(1))
                    u.ChainExchange = Arg(w, "exchange")
                    u.TradingClass = Arg(w, "class")
                    u.IV = Num(Arg(w, "iv"))
                    u.OptionVolume = Num(Arg(w, "volume"))
                    Dim st = Arg(w, "strikes").Split("-"c, "/"c)   ' from-to/step
                    For k = Num(st(0)) To Num(st(1)) + 0.0001 Step Num(st(2))
                        u.Strikes.Add(Math.Round(k, 2))
                    Next
                    u.Expiries.AddRange(ExpiryDates(Arg(w, "expiries")))
            End Select
        Next
        ' Option contracts get consecutive ids after the highest underlying id, in file order.
        For Each u In Underlyings.Values
            For Each ex In u.Expiries
                For Each k In u.Strikes
                    For Each r In {"C", "P"}
                        nextConId += 1
                        Dim o As New OptionContract With {.Und = u, .Expiry = ex, .IsCall = (r = "C"), .Multiplier = 100}
                        o.Contract = New Contract With {.ConId = nextConId, .Symbol = u.Contract.Symbol, .SecType = "OPT",
                            .LastTradeDateOrContractMonth = ex.ToString("yyyyMMdd", Inv), .Strike = k, .Right = r, .Multiplier = "100",
                            .Exchange = "SMART", .Currency = "USD", .TradingClass = u.TradingClass,
                            .LocalSymbol = OptionSymbol(u.TradingClass, ex, r, k)}
                        Options(o.Contract.LocalSymbol) = o
                    Next
                Next
            Next
        Next
    End Sub

    Private Function Num(s As String) As Double
        Return Double.Parse(s, Inv)
    End Function

    ''' <summary>The value of key=value among the words of a line.</summary>
    Private Function Arg(w() As String, key As String) As String
        For Each p In w
            If p.StartsWith(key & "=", StringComparison.OrdinalIgnoreCase) Then Return p.Substring(key.Length + 1)
        Next
        Throw New InvalidDataException("market file: '" & key & "=' missing in: " & String.Join(" ", w))
    End Function

    ''' <summary>"day:N" = N weekdays from the clock day on, "fri:N" = N Fridays from the clock day on, else yyyyMMdd,...</summary>
    Private Function ExpiryDates(spec As String) As List(Of Date)
        Dim r As New List(Of Date)
        Dim kv = spec.Split(":"c)
        If kv.Length = 2 Then
            Dim d = Day
            Do While r.Count < CInt(kv(1))
                If d.DayOfWeek <> DayOfWeek.Saturday AndAlso d.DayOfWeek <> DayOfWeek.Sunday AndAlso
                   (kv(0) = "day" OrElse d.DayOfWeek = DayOfWeek.Friday) Then r.Add(d)
                d = d.AddDays(1)
            Loop
        Else
            For Each s In spec.Split(","c)
                r.Add(Date.ParseExact(s, "yyyyMMdd", Inv))
            Next
        End If
        Return r
    End Function

    ''' <summary>OCC-style local symbol: class padded to 6, yyMMdd, C/P, strike x 1000 in 8 digits.</summary>
    Friend Function OptionSymbol(tradingClass As String, expiry As Date, right As String, strike As Double) As String
        Return tradingClass.PadRight(6) & expiry.ToString("yyMMdd", Inv) & right & CLng(Math.Round(strike * 1000)).ToString("00000000", Inv)
    End Function

    ''' <summary>An underlying by the program's code, with spaces or dots.</summary>
    Friend Function FindUnderlying(code As String) As Underlying
        Dim u As Underlying = Nothing
        If code IsNot Nothing Then Underlyings.TryGetValue(code.Replace(" ", "."), u)
        Return u
    End Function

    ''' <summary>The instrument a request contract names: options by ConId or LocalSymbol, others by LocalSymbol or Symbol.</summary>
    Friend Function Find(c As Contract) As Instrument
        If c.SecType = "OPT" Then
            For Each o In Options.Values
                If c.ConId > 0 AndAlso o.Contract.ConId = c.ConId Then Return o
            Next
            Dim found As OptionContract = Nothing
            If c.LocalSymbol IsNot Nothing Then Options.TryGetValue(c.LocalSymbol, found)
            Return found
        End If
        Return FindUnderlying(If(String.IsNullOrEmpty(c.LocalSymbol), c.Symbol, c.LocalSymbol))
    End Function

    ''' <summary>An option by Symbol, Strike, Right and the first 8 characters (yyyyMMdd) of the expiry.</summary>
    Friend Function FindOption(c As Contract) As OptionContract
        Dim u = FindUnderlying(c.Symbol)
        Dim ex As Date
        If u Is Nothing OrElse c.Right Is Nothing OrElse c.Right = "" OrElse c.LastTradeDateOrContractMonth Is Nothing OrElse
           c.LastTradeDateOrContractMonth.Length < 8 OrElse
           Not Date.TryParseExact(c.LastTradeDateOrContractMonth.Substring(0, 8), "yyyyMMdd", Inv, DateTimeStyles.None, ex) Then Return Nothing
        Dim found As OptionContract = Nothing
        Options.TryGetValue(OptionSymbol(u.TradingClass, ex, c.Right.Substring(0, 1).ToUpperInvariant(), c.Strike), found)
        Return found
    End Function

    ''' <summary>Black-Scholes without dividends: price, delta, gamma, vega (per 1 vol point), theta (per day).</summary>
    Friend Function BlackScholes(isCall As Boolean, s As Double, k As Double, years As Double, r As Double, vol As Double) As Double()
        Dim sq = vol * Math.Sqrt(years)
        Dim d1 = (Math.Log(s / k) + (r + vol * vol / 2) * years) / sq, d2 = d1 - sq
        Dim disc = Math.Exp(-r * years), pdf = Math.Exp(-d1 * d1 / 2) / Math.Sqrt(2 * Math.PI)
        Dim gamma = pdf / (s * sq), vega = s * pdf * Math.Sqrt(years) / 100
        If isCall Then
            Return {s * Cnd(d1) - k * disc * Cnd(d2), Cnd(d1), gamma, vega,
                    (-s * pdf * vol / (2 * Math.Sqrt(years)) - r * k * disc * Cnd(d2)) / 365}
        End If
        Return {k * disc * Cnd(-d2) - s * Cnd(-d1), Cnd(d1) - 1, gamma, vega,
                (-s * pdf * vol / (2 * Math.Sqrt(years)) + r * k * disc * Cnd(-d2)) / 365}
    End Function

    ''' <summary>A repeatable number in [0, 1) for a seed and a time, for quote sizes.</summary>
    Friend Function Noise(seed As Double, t As Double) As Double
        Dim x = Math.Sin(seed * 12.9898 + t * 78.233) * 43758.5453
        Return x - Math.Floor(x)
    End Function

    ''' <summary>Standard normal distribution (Abramowitz-Stegun 26.2.17).</summary>
    Private Function Cnd(x As Double) As Double
        Dim t = 1 / (1 + 0.2316419 * Math.Abs(x))
        Dim y = 1 - Math.Exp(-x * x / 2) / Math.Sqrt(2 * Math.PI) *
                t * (0.31938153 + t * (-0.356563782 + t * (1.781477937 + t * (-1.821255978 + t * 1.330274429))))
        Return If(x >= 0, y, 1 - y)
    End Function

    ''' <summary>Fills the order if it can trade now: MKT at once, LMT when the limit reaches the ask (buy) or bid (sell).</summary>
    Friend Function TryFill(o As PlacedOrder, t As Double) As Boolean
        If o.Status <> "Submitted" Then Return False
        Dim q = o.Inst.Quote(t)
        Dim buy = o.Order.Action.ToUpperInvariant() = "BUY"
        Dim price = If(buy, q(1), q(0))
        If o.Order.OrderType.ToUpperInvariant() <> "MKT" Then
            If buy AndAlso o.Order.LmtPrice < price Then Return False
            If Not buy AndAlso o.Order.LmtPrice > price Then Return False
        End If
        Dim qty = o.Order.TotalQuantity - o.Filled
        o.Filled = o.Order.TotalQuantity
        o.AvgFillPrice = price
        o.Status = "Filled"
        Dim signed = If(buy, qty, -qty)
        Cash(o.Account) -= CDbl(signed) * price * o.Inst.Multiplier
        Dim p = Positions.Find(Function(x) x.Account = o.Account AndAlso x.Inst Is o.Inst)
        If p Is Nothing Then
            p = New Position With {.Account = o.Account, .Inst = o.Inst}
            Positions.Add(p)
        End If
        If p.Qty = 0 OrElse Math.Sign(p.Qty) = Math.Sign(signed) Then
            ' Adding to the position: the average cost is weighted by quantity.
            p.AvgCost = (CDbl(Math.Abs(p.Qty)) * p.AvgCost + CDbl(qty) * price * o.Inst.Multiplier) / CDbl(Math.Abs(p.Qty) + qty)
        ElseIf Math.Abs(signed) > Math.Abs(p.Qty) Then
            p.AvgCost = price * o.Inst.Multiplier                   ' the position turned around
        End If
        p.Qty += signed
        If p.Qty = 0 Then Positions.Remove(p)
        Return True
    End Function

    ''' <summary>Account values computed from cash and positions at their last price.</summary>
    Friend Function AccountValues(account As String, t As Double) As Dictionary(Of String, Double)
        Dim gross = 0.0, net = 0.0
        For Each p In Positions
            If p.Account <> account Then Continue For
            Dim mv = CDbl(p.Qty) * p.Inst.Quote(t)(2) * p.Inst.Multiplier
            gross += Math.Abs(mv) : net += mv
        Next
        Dim c = Cash(account)
        Return New Dictionary(Of String, Double) From {
            {"TotalCashValue", c}, {"AvailableFunds", c}, {"BuyingPower", c},
            {"GrossPositionValue", gross}, {"NetLiquidation", c + net}}
    End Function
End Module
