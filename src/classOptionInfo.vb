' Holds one option contract's identity and latest greeks, plus a per-quote price record, and turns
' either into a fixed binary record. Pack merges the contract's ConId and Strike with an
' OptionPrice's delta, last price, seconds, implied volatility and volume. PackNoPrice builds the
' same layout from the contract's own fields when no price is available. Both records are seven
' four-byte little-endian values, 28 bytes in all.
Option Strict On
Option Explicit On
Imports System.IO

Namespace IB_Data_Feed
Public Class OptionInfo
    Public ConId As Integer
    Public ExpiryDate As Date
    Public Expiry, StrikeString As String
    Public IsCall As Boolean
    Public Strike As Single

    Friend OptCode As String
    Friend OInt, VolumeToday As Decimal
    Friend HighToday, LowToday, Delta, ImpVol As Single
    ''' <summary>
    ''' Field order is the record format: Int32 ConId, Int32 delta, Single strike, Single price,
    ''' Int32 seconds, Single implied volatility, Int32 volume. Convert.ToInt32 rounds the Decimal
    ''' volume to the nearest integer, with halves going to even.
    ''' </summary>
    Friend Function Pack(OPrice As OptionPrice) As Byte()
        On Error Resume Next
        Using ms As MemoryStream = New MemoryStream()
            Using bw As BinaryWriter = New BinaryWriter(ms)
                bw.Write(ConId)
                bw.Write(OPrice.DeltaSimple)
                bw.Write(Strike)
                bw.Write(OPrice.LastPrice)
                bw.Write(OPrice.Seconds)
                bw.Write(OPrice.ImpVol)
                bw.Write(Convert.ToInt32(OPrice.VolumeToday))
            End Using
            Pack = ms.ToArray()
        End Using
    End Function
    Friend Function PackNoPrice() As Byte()
        On Error Resume Next
        Using ms As MemoryStream = New MemoryStream()
            Using bw As BinaryWriter = New BinaryWriter(ms)
                bw.Write(ConId)
                ' Delta is stored as a whole percentage of its absolute value, so -0.456 becomes
                ' 46.
                bw.Write(CInt(Math.Abs(Delta) * 100))
                bw.Write(Strike)
                ' These literal zeros are Int32, so the price and seconds slots get four zero
                ' bytes each and the layout matches Pack.
                bw.Write(0)
                bw.Write(0)
                bw.Write(ImpVol)
                bw.Write(Convert.ToInt32(VolumeToday))
            End Using
            PackNoPrice = ms.ToArray()
        End Using
    End Function
End Class


Public Class OptionPrice
    Friend Enum enXType
        OptionTabs = TabsOFID
    End Enum
    Friend OptCode, StockCode As String
    Friend ConID, LastDataTick, LastGeneralData, LastGreekData, LastPainted, Seconds As Integer
    Friend LastTradeTime As Date
    Friend IsCall As Boolean
    Friend LastPrice As Single, LastSize As Decimal, Bid As Single, BidSize As Decimal, Ask As Single, AskSize As Decimal
    Friend PreviousPrice As Single, OInt, VolumeToday As Decimal
    Friend HighToday, LowToday, Delta, ImpVol As Single
    Friend DeltaSimple As Integer
    Friend StrikePrice As Single
    Friend ReqID As Integer
    Friend LastRequestTime As DateTime
    Friend RequestActive As Boolean = False, DataActive As Boolean = False
    Friend Function MidPoint() As Single
        On Error Resume Next
        MidPoint = (Ask + Bid) * 0.5!
    End Function
    Public Function Spread() As Single
        On Error Resume Next
        Spread = Ask - Bid
    End Function
End Class
End Namespace
