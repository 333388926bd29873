' Defines plain property containers that carry the payload of each market data, account, depth,
' news and user info callback, plus an enum that names the tick ids. None of the classes has logic
' or validation, and every property is an auto-implemented read/write property. A producer fills
' the properties and a receiver reads them, and any property left unset keeps its type default (0,
' Nothing or False). Because Option Strict On is set, a raw integer tick id must be converted
' explicitly to TickType before it can be stored in the tick price, size or string classes.
Option Strict On

Namespace IB_Data_Feed
Friend Class TickNewsEventArgs
    Public Property tickerId As Integer
    Public Property timeStamp As Long
    Public Property providerCode As String
    Public Property articleId As String
    Public Property headline As String
    Public Property extraData As String
End Class

Friend Class TickOptionComputationEventArgs
    ' Potential option values
    Public Property tickType As Integer
    Public Property tickerId As Integer

    Public Property tickAttrib As Integer
    Public Property impliedVolatility As Double
    Public Property delta As Double
    Public Property optPrice As Double
    Public Property pvDividend As Double
    Public Property gamma As Double
    Public Property vega As Double
    Public Property theta As Double
    Public Property undPrice As Double
End Class

Friend Class TickPriceEventArgs
    Public Property id As Integer
    Public Property tickType As Utils.TickType
    Public Property price As Double
    Public Property attribs As IBApi.TickAttrib
End Class

Friend Class TickReqParamsEventArgs
    Public Property tickerId As Integer
    Public Property minTick As Double
    Public Property bboExchange As String
    Public Property snapshotPermissions As Integer
End Class

Friend Class TickSizeEventArgs
    Public Property id As Integer
    Public Property tickType As Utils.TickType
    ''' <summary>
    ''' Size is Decimal while price is Double, so under Option Strict the two cannot be mixed
    ''' without an explicit conversion.
    ''' </summary>
    Public Property size As Decimal
End Class

Friend Class TickSnapshotEndEventArgs
    Public Property tickerId As Integer
End Class

Friend Class TickStringEventArgs
    Public Property id As Integer
    Public Property tickType As Utils.TickType
    Public Property value As String
End Class

Friend Class UpdateAccountTimeEventArgs
    Public Property timestamp As String
End Class

Friend Class UpdateAccountValueEventArgs
    Public Property key As String
    Public Property value As String
    Public Property currency As String
    Public Property accountName As String
End Class

Friend Class UpdateMktDepthEventArgs
    Public Property tickerId As Integer
    Public Property position As Integer
    Public Property operation As Integer
    Public Property side As Integer
    Public Property price As Double
    Public Property size As Decimal
End Class

Friend Class UpdateMktDepthL2EventArgs
    Public Property tickerId As Integer
    Public Property position As Integer
    Public Property marketMaker As String
    Public Property operation As Integer
    Public Property side As Integer
    Public Property price As Double
    Public Property size As Decimal
    Public Property isSmartDepth As Boolean
End Class

Friend Class UpdateNewsBulletinEventArgs
    Public Property msgId As Integer
    Public Property msgType As Integer
    Public Property message As String
    Public Property origExchange As String
End Class

Friend Class UserInfoEventArgs
    Public Property reqId As Integer
    Public Property whiteBrandingId As String
End Class
Namespace Utils
    ''' <summary>
    ''' The IB tick ids the receivers use.
    ''' </summary>
    Friend Enum TickType
        ''' <summary>
        ''' Each member is pinned to its numeric id, so converting a received id of 4 yields Last.
        ''' An id with no member, such as 10, still converts but gives an unnamed value.
        ''' </summary>
        BidSize = 0
        Bid = 1
        Ask = 2
        AskSize = 3
        Last = 4
        LastSize = 5
        High = 6
        Low = 7
        Volume = 8
        Close = 9
        OptionImpliedVol = 24
        OptionCallOpenInterest = 27
        OptionPutOpenInterest = 28
        RtVolume = 48
        Halted = 49
    End Enum
End Namespace
End Namespace
