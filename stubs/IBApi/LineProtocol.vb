' Stands in for the IBApi client library: the line format shared by the client and the TWS stand-in.
' Every message is one line: a verb (a request method name from client to server, an EWrapper callback
' name from server to client) and its arguments, separated by tabs. A Contract is written as 13 fields
' and an Order as 10, in the order of ContractFields/OrderFields; sets are comma lists.
Imports System.Globalization
Imports System.Text

Namespace IBApi

    Public Module LineProtocol

        Public Const ProtocolVersion As Integer = 1

        ' ConId, Symbol, SecType, LastTradeDateOrContractMonth, Strike, Right, Multiplier, Exchange,
        ' PrimaryExch, Currency, LocalSymbol, TradingClass, IncludeExpired
        Public Const ContractFields As Integer = 13
        ' OrderId, Action, TotalQuantity, OrderType, LmtPrice, Tif, Account, FaProfile, OutsideRth, Transmit
        Public Const OrderFields As Integer = 10

        Private ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

        ''' <summary>Builds one line from a verb and its arguments.</summary>
        Public Function MakeLine(verb As String, ParamArray args() As Object) As String
            Dim sb As New StringBuilder(verb)
            For Each a As Object In args
                sb.Append(vbTab).Append(Field(a))
            Next
            Return sb.ToString()
        End Function

        Private Function Field(a As Object) As String
            If a Is Nothing Then Return ""
            If TypeOf a Is Contract Then
                Dim c = DirectCast(a, Contract)
                Return String.Join(vbTab, Field(c.ConId), Field(c.Symbol), Field(c.SecType), Field(c.LastTradeDateOrContractMonth),
                                   Field(c.Strike), Field(c.Right), Field(c.Multiplier), Field(c.Exchange), Field(c.PrimaryExch),
                                   Field(c.Currency), Field(c.LocalSymbol), Field(c.TradingClass), Field(c.IncludeExpired))
            End If
            If TypeOf a Is Order Then
                Dim o = DirectCast(a, Order)
                Return String.Join(vbTab, Field(o.OrderId), Field(o.Action), Field(o.TotalQuantity), Field(o.OrderType),
                                   Field(o.LmtPrice), Field(o.Tif), Field(o.Account), Field(o.FaProfile), Field(o.OutsideRth),
                                   Field(o.Transmit))
            End If
            If TypeOf a Is Boolean Then Return If(DirectCast(a, Boolean), "1", "0")
            If TypeOf a Is Double Then Return DirectCast(a, Double).ToString("R", Inv)
            If TypeOf a Is HashSet(Of String) Then Return String.Join(",", DirectCast(a, HashSet(Of String)))
            If TypeOf a Is HashSet(Of Double) Then
                Dim parts As New List(Of String)
                For Each d In DirectCast(a, HashSet(Of Double))
                    parts.Add(d.ToString("R", Inv))
                Next
                Return String.Join(",", parts)
            End If
            If TypeOf a Is IFormattable Then Return DirectCast(a, IFormattable).ToString(Nothing, Inv)
            ' Tabs and line breaks would split the message, so they become spaces.
            Return a.ToString().Replace(vbTab, " ").Replace(vbCr, " ").Replace(vbLf, " ")
        End Function

    End Module

    ''' <summary>Reads the fields of one line in turn. Fields past the end read as empty.</summary>
    Public Class LineFields
        Private ReadOnly parts() As String
        Private pos As Integer = 1
        Private Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

        Public Sub New(line As String)
            parts = line.Split(CChar(vbTab))
        End Sub

        Public ReadOnly Property Verb As String
            Get
                Return parts(0)
            End Get
        End Property

        Public Function Str() As String
            pos += 1
            If pos - 1 < parts.Length Then Return parts(pos - 1)
            Return ""
        End Function
        Public Function Int() As Integer
            Dim v As Integer
            Integer.TryParse(Str(), NumberStyles.Integer, Inv, v)
            Return v
        End Function
        Public Function Lng() As Long
            Dim v As Long
            Long.TryParse(Str(), NumberStyles.Integer, Inv, v)
            Return v
        End Function
        Public Function Dbl() As Double
            Dim v As Double
            Double.TryParse(Str(), NumberStyles.Float, Inv, v)
            Return v
        End Function
        Public Function Dec() As Decimal
            Dim v As Decimal
            Decimal.TryParse(Str(), NumberStyles.Float, Inv, v)
            Return v
        End Function
        Public Function Bool() As Boolean
            Return Str() = "1"
        End Function
        Public Function StrSet() As HashSet(Of String)
            Dim s = Str()
            Dim r As New HashSet(Of String)
            If s <> "" Then r.UnionWith(s.Split(","c))
            Return r
        End Function
        Public Function DblSet() As HashSet(Of Double)
            Dim r As New HashSet(Of Double)
            For Each s In StrSet()
                r.Add(Double.Parse(s, Inv))
            Next
            Return r
        End Function
        Public Function Contract() As Contract
            Return New Contract With {.ConId = Int(), .Symbol = Str(), .SecType = Str(), .LastTradeDateOrContractMonth = Str(),
                .Strike = Dbl(), .Right = Str(), .Multiplier = Str(), .Exchange = Str(), .PrimaryExch = Str(),
                .Currency = Str(), .LocalSymbol = Str(), .TradingClass = Str(), .IncludeExpired = Bool()}
        End Function
        Public Function Order() As Order
            Return New Order With {.OrderId = Int(), .Action = Str(), .TotalQuantity = Dec(), .OrderType = Str(),
                .LmtPrice = Dbl(), .Tif = Str(), .Account = Str(), .FaProfile = Str(), .OutsideRth = Bool(), .Transmit = Bool()}
        End Function
    End Class

End Namespace
