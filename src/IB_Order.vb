' Holds order records and price and size logic for option trades placed through the IB API.
' OrderPlaced keeps a submitted order's contract and order objects alongside status fields that
' change as the order progresses. OrderInfo works from an OptionPrice quote and the settings in
' OMS to derive a limit price and, for buys, a contract count, with separate rules for buying,
' selling and dumping. OrderSettings holds those settings: the constructor applies defaults, then
' overlays any values saved under the current user's registry key, and SaveSettings writes them
' back.
Option Strict Off
Option Explicit On

Imports IBApi

Namespace IB_Data_Feed
''' <summary>
''' Record of one placed order: the API contract and order, the option details, and public status
''' properties refreshed from order updates.
''' </summary>
Public Class OrderPlaced
    Friend IBContract As Contract
    Friend IBOrder As Order
    Friend OptInfo As OptionInfo
    Friend ConID As Integer
    Friend OrderID As Integer
    Friend StockCode As String
    Friend OptCode As String
    Friend Strike As Single
    Friend ExpiryDate As Date
    Friend Expiry As String
    Friend IsCall As Boolean
    Friend Contracts As Integer
    Friend Price As Single
    Friend IsAdvisorOrder As Boolean
    Friend Account As String
    Friend FaProfile As String
    Public Property status As String
    Public Property filled As Decimal
    Public Property remaining As Decimal
    Public Property avgFillPrice As Double
    Public Property lastFillPrice As Double
    Public Property permId As Integer

    Public Property whyHeld As String

    Public Property lastUpdate As Date

    Public Property Completed As Boolean

    Public Property CanCancel As Boolean

    Public Property HighlightCountdown As Integer

    Public Property Painted As Boolean


    ''' <summary>
    ''' Copies account and profile from IBOrder. An order is treated as an advisor order only when
    ''' FaProfile compares greater than an empty string; Nothing compares equal to it, so Nothing
    ''' yields False.
    ''' </summary>
    Friend Sub FixAccountStatus()
        On Error Resume Next
        Account = IBOrder.Account
        FaProfile = IBOrder.FaProfile
        IsAdvisorOrder = FaProfile > ""
    End Sub
End Class

''' <summary>
''' Working values for building an order from the quote in OPrice. CopyFromOPrice syncs identifiers
''' after OPrice is set, and the Set methods then fill Price and Contracts.
''' </summary>
Public Class OrderInfo
    Friend OrderID As Integer
    Friend StockCode As String
    Friend OptCode As String
    Friend ConID As Integer
    Friend Key As String
    Friend OptInfo As OptionInfo = Nothing
    Friend OPrice As OptionPrice = Nothing
    Friend Contracts As Integer
    Friend Price As Single

    Friend Sub CopyFromOPrice()
        On Error Resume Next
        ' With no quote attached, the existing identifiers stay as they are.
        If OPrice Is Nothing Then Exit Sub
        StockCode = OPrice.StockCode
        OptCode = OPrice.OptCode
        ConID = OPrice.ConID
    End Sub

    ''' <summary>
    ''' Returns True once price and/or size are set as requested. Returns False when the price is
    ''' below 0.02, or when both flags are False, because the function result is never assigned in
    ''' that case.
    ''' </summary>
    Friend Function SetBuyValues(ByVal blnContracts As Boolean, ByVal blnPrice As Boolean) As Boolean
        On Error Resume Next

        If blnPrice Then
            ' A percentage offset becomes a multiplier, so BuyOffset 5 gives 1.05. The flat
            ' OffsetPrice is added after scaling.
            Dim Exp As Single = 1! + OMS.BuyOffset / 100
            Dim ExpP As Single = OMS.BuyOffsetPrice
            Select Case OMS.BuyAt
                ' Market buys are priced from the ask, the same as ask buys.
                Case OrderBuySellPricing.BSAsk, OrderBuySellPricing.BSDMarket
                    Price = OPrice.Ask * Exp + ExpP
                Case OrderBuySellPricing.BSBid
                    Price = OPrice.Bid * Exp + ExpP
                Case OrderBuySellPricing.BSMid
                    ' Example with default settings (offset 0, add 0.01): Ask 1.10 and Bid 1.00
                    ' give 1.05 * 1 + 0.01 = 1.06. The next two lines clamp the result to the
                    ' bid-ask range.
                    Price = ((OPrice.Ask + OPrice.Bid) / 2) * Exp + ExpP
                    If Price > OPrice.Ask Then Price = OPrice.Ask
                    If Price < OPrice.Bid Then Price = OPrice.Bid
            End Select
            ' SPX prices go through the manager's SPX rounding. All other symbols are rounded to
            ' two decimals via FormatNumber.
            If OPrice.StockCode = "SPX" Then
                IBOM.RoundPriceForSPX(Price)
            Else
                Price = CSng(FormatNumber(Price, 2))
            End If
            ' A price-only request ends here with success.
            If blnContracts = False Then Return True
        End If

        If blnContracts Then

            ' Sizing stops here for prices under 0.02, including a zero price from a missing
            ' quote. A fixed contract count is still filled in, but False is returned.
            If Price < 0.02 Then
                If OMS.BuyAmountType = OrderSettingBuyType.BuyNumContracts Then
                    Contracts = OMS.BuyContract
                End If
                Return False
            End If

            Select Case OMS.BuyAmountType
                Case OrderSettingBuyType.BuyAmount
                    ' CInt rounds to nearest, so 500 / (1.06 * 100) = 4.72 becomes 5 contracts.
                    Contracts = CInt(OMS.BuyDollars / (Price * 100!))
                Case OrderSettingBuyType.BuyNumContracts
                    Contracts = OMS.BuyContract
                Case OrderSettingBuyType.BuyPercent
                    ' Takes BuyPercent of LastCashAvailable and divides by the cost per contract.
                    ' With 10% of 20000 at 1.06, that is 2000 / 106 = 18.87, which becomes 19.
                    Contracts = CInt((OMS.BuyPercent * LastCashAvailable / 100) / (Price * 100))
            End Select
            SetBuyValues = True
        End If
    End Function

    ''' <summary>
    ''' Sets a sell limit price from OMS.SellAt. Unlike buys, non-SPX prices are not rounded here.
    ''' </summary>
    Friend Sub SetSellValues()
        On Error Resume Next
        Dim Exp As Single = 1! + OMS.SellOffset / 100
        Dim ExpP As Single = OMS.SellOffsetPrice

        Select Case OMS.SellAt
            Case OrderBuySellPricing.BSAsk
                Price = OPrice.Ask * Exp + ExpP
            Case OrderBuySellPricing.BSBid
                Price = OPrice.Bid * Exp + ExpP
            Case OrderBuySellPricing.BSCost
                ' Cost-based pricing divides the position's average cost by 100 before applying
                ' offsets. With the default 10% offset, an average cost of 250 gives 2.5 * 1.1 =
                ' 2.75.
                Price = ((IBPM.AverageCost(ConID, "") / 100) * Exp) + ExpP
            Case OrderBuySellPricing.BSMid
                Price = ((OPrice.Ask + OPrice.Bid) / 2) * Exp + ExpP
                If Price > OPrice.Ask Then Price = OPrice.Ask
                If Price < OPrice.Bid Then Price = OPrice.Bid
        End Select
        If OPrice.StockCode = "SPX" Then
            IBOM.RoundPriceForSPX(Price)
        End If
    End Sub

    ''' <summary>
    ''' Sets the dump price the same way as a sell. Returns True only for BSDMarket, which exits
    ''' before touching Price, so Price keeps its previous value. Every other case returns False.
    ''' </summary>
    Friend Function SetDumpValues() As Boolean
        On Error Resume Next
        Dim Exp As Single = 1! + OMS.DumpOffset / 100
        Dim ExpP As Single = OMS.DumpOffsetPrice

        Select Case OMS.DumpAt
            Case OrderBuySellPricing.BSAsk
                Price = OPrice.Ask * Exp + ExpP
            Case OrderBuySellPricing.BSBid
                ' With default settings (bid, -0.02), a bid of 1.00 gives 0.98.
                Price = OPrice.Bid * Exp + ExpP
            Case OrderBuySellPricing.BSMid
                Price = ((OPrice.Ask + OPrice.Bid) / 2) * Exp + ExpP
                If Price > OPrice.Ask Then Price = OPrice.Ask
                If Price < OPrice.Bid Then Price = OPrice.Bid
            Case OrderBuySellPricing.BSCost
                Price = ((IBPM.AverageCost(ConID, "") / 100) * Exp) + ExpP
            Case OrderBuySellPricing.BSDMarket
                Return True
        End Select
        If OPrice.StockCode = "SPX" Then
            IBOM.RoundPriceForSPX(Price)
        End If
    End Function
End Class

''' <summary>
''' Order behaviour settings, persisted as strings under RegPath. The path includes the hive name
''' because the Registry GetValue and SetValue helpers expect a full key name.
''' </summary>
Public Class OrderSettings
    Private Const RegPath As String = "HKEY_CURRENT_USER\Software\ZalroRa\IBBuySellSettings"

    Friend Confirm As Boolean
    Friend KeystrokeEnabled As Boolean

    'Buy Tab Settings
    Friend BuyPreference As OrderOptionBuyPreference
    Friend BuyAmountType As OrderSettingBuyType
    Friend BuyDollars As Integer
    Friend BuyPercent As Integer
    Friend BuyContract As Integer
    Friend BuyAt As OrderBuySellPricing
    Friend BuyOffset As Integer
    Friend BuyOffsetPrice As Double
    Friend BuyPreview As Boolean
    Friend TopMostBuy As Boolean

    'Sell Tab Settings
    Friend SellAt As OrderBuySellPricing
    Friend SellOffset As Integer
    Friend SellOffsetPrice As Double
    Friend SellPreview As Boolean
    Friend TopMostClose As Boolean

    'Dump Tab Settings
    Friend DumpAt As OrderBuySellPricing
    Friend DumpOffset As Integer
    Friend DumpOffsetPrice As Double
    Friend DumpPreview As Boolean
    Friend TopMostDump As Boolean

    Friend AdvisorAccount As Boolean
    Friend PriceCheck As Boolean


    Friend UserChanged As Boolean
    Friend ShowTimer As Boolean

    ''' <summary>
    ''' The presence of a Confirm value signals that settings were saved before. Under On Error
    ''' Resume Next, any value that is missing or fails conversion (CInt of an empty string, for
    ''' example) is skipped, so that field keeps the default set earlier.
    ''' </summary>
    Private Sub LoadSettings()
        On Error Resume Next
        Dim A As String = My.Computer.Registry.GetValue(RegPath, "Confirm", "")
        If Len(A) > 0 Then
            Confirm = A
            PriceCheck = My.Computer.Registry.GetValue(RegPath, "PriceCheck", "")
            ShowTimer = My.Computer.Registry.GetValue(RegPath, "ShowTimer", "")
            ' Previews and TopState are bit masks: 1 for buy, 2 for sell/close, 4 for dump. The
            ' fallback of 7 turns all three on.
            Dim TmpInt As Integer = CInt(My.Computer.Registry.GetValue(RegPath, "Previews", "7"))
            BuyPreview = (TmpInt And 1) > 0
            SellPreview = (TmpInt And 2) > 0
            DumpPreview = (TmpInt And 4) > 0

            TmpInt = CInt(My.Computer.Registry.GetValue(RegPath, "TopState", "7"))
            TopMostBuy = (TmpInt And 1) > 0
            TopMostClose = (TmpInt And 2) > 0
            TopMostDump = (TmpInt And 4) > 0

            KeystrokeEnabled = CBool(My.Computer.Registry.GetValue(RegPath, "Keystrokes", ""))

            BuyPreference = CInt(My.Computer.Registry.GetValue(RegPath, "BuyPref", ""))

            BuyAmountType = CInt(My.Computer.Registry.GetValue(RegPath, "BuyAmountType", ""))
            BuyPercent = CInt(My.Computer.Registry.GetValue(RegPath, "BuyPercent", ""))
            BuyDollars = CInt(My.Computer.Registry.GetValue(RegPath, "BuyDollars", ""))
            BuyContract = CInt(My.Computer.Registry.GetValue(RegPath, "BuyContract", ""))


            BuyAt = CInt(My.Computer.Registry.GetValue(RegPath, "BuyAt", ""))

            BuyOffset = CInt(My.Computer.Registry.GetValue(RegPath, "BuyOffset", ""))
            BuyOffsetPrice = CDbl(My.Computer.Registry.GetValue(RegPath, "BuyOffsetPrice", ""))

            SellAt = CInt(My.Computer.Registry.GetValue(RegPath, "SellAt", ""))
            SellOffset = CInt(My.Computer.Registry.GetValue(RegPath, "SellOffset", ""))
            SellOffsetPrice = CDbl(My.Computer.Registry.GetValue(RegPath, "SellOffsetPrice", ""))

            DumpAt = CInt(My.Computer.Registry.GetValue(RegPath, "DumpAt", ""))
            DumpOffset = CInt(My.Computer.Registry.GetValue(RegPath, "DumpOffset", ""))
            DumpOffsetPrice = CDbl(My.Computer.Registry.GetValue(RegPath, "DumpOffsetPrice", ""))

            AdvisorAccount = CBool(My.Computer.Registry.GetValue(RegPath, "Advisor", ""))

            UserChanged = CBool(My.Computer.Registry.GetValue(RegPath, "Changed", ""))
        Else
            ' With no saved settings, the key is created relative to CurrentUser by stripping the
            ' hive prefix, and the defaults stay in force.
            My.Computer.Registry.CurrentUser.CreateSubKey(RegPath.Substring(Len("HKEY_CURRENT_USER\"))).Close()
            UserChanged = False
        End If

    End Sub

    ''' <summary>
    ''' Writes every persisted setting as text, with offset prices formatted to two decimals, and
    ''' marks the settings as user-changed.
    ''' </summary>
    Friend Sub SaveSettings()
        On Error Resume Next
        My.Computer.Registry.SetValue(RegPath, "Confirm", CStr(Confirm))
        My.Computer.Registry.SetValue(RegPath, "PriceCheck", CStr(PriceCheck))
        My.Computer.Registry.SetValue(RegPath, "ShowTimer", CStr(ShowTimer))

        My.Computer.Registry.SetValue(RegPath, "Keystrokes", CStr(KeystrokeEnabled))

        My.Computer.Registry.SetValue(RegPath, "BuyPref", CStr(BuyPreference))

        My.Computer.Registry.SetValue(RegPath, "BuyAmountType", CStr(BuyAmountType))
        My.Computer.Registry.SetValue(RegPath, "BuyDollars", CStr(BuyDollars))
        My.Computer.Registry.SetValue(RegPath, "BuyPercent", CStr(BuyPercent))
        My.Computer.Registry.SetValue(RegPath, "BuyContract", CStr(BuyContract))

        My.Computer.Registry.SetValue(RegPath, "BuyAt", CStr(BuyAt))
        My.Computer.Registry.SetValue(RegPath, "BuyOffset", CStr(BuyOffset))
        My.Computer.Registry.SetValue(RegPath, "BuyOffsetPrice", FormatNumber(BuyOffsetPrice, 2))

        My.Computer.Registry.SetValue(RegPath, "SellAt", CStr(SellAt))
        My.Computer.Registry.SetValue(RegPath, "SellOffset", CStr(SellOffset))
        My.Computer.Registry.SetValue(RegPath, "SellOffsetPrice", FormatNumber(SellOffsetPrice, 2))

        My.Computer.Registry.SetValue(RegPath, "DumpAt", CStr(DumpAt))
        My.Computer.Registry.SetValue(RegPath, "DumpOffset", CStr(DumpOffset))
        My.Computer.Registry.SetValue(RegPath, "DumpOffsetPrice", FormatNumber(DumpOffsetPrice, 2))

        My.Computer.Registry.SetValue(RegPath, "Advisor", CStr(AdvisorAccount))

        ' A VB True converts to -1, so multiplying by -1 gives 1 per flag. With buy and dump
        ' previews on, the mask is 1 + 0 + 4 = 5.
        Dim TmpInt As Int16 = (BuyPreview * -1) + (SellPreview * -1) * 2 + (DumpPreview * -1) * 4
        My.Computer.Registry.SetValue(RegPath, "Previews", CStr(TmpInt))

        TmpInt = (TopMostBuy * -1) + (TopMostClose * -1) * 2 + (TopMostDump * -1) * 4
        My.Computer.Registry.SetValue(RegPath, "TopState", CStr(TmpInt))

        UserChanged = True
        My.Computer.Registry.SetValue(RegPath, "Changed", CStr(UserChanged))
    End Sub

    ''' <summary>
    ''' PriceCheck, ShowTimer and UserChanged are not set here and stay at their False initial
    ''' values unless loaded.
    ''' </summary>
    Friend Sub SetDefaults()
        Confirm = True
        KeystrokeEnabled = False

        BuyPreference = OrderOptionBuyPreference.HighestVolumeToday
        BuyAmountType = OrderSettingBuyType.BuyPercent
        BuyDollars = 500
        BuyPercent = 10
        BuyContract = 1
        BuyAt = OrderBuySellPricing.BSMid
        BuyOffset = 0
        BuyOffsetPrice = 0.01
        BuyPreview = True
        TopMostBuy = True

        SellAt = OrderBuySellPricing.BSCost
        SellOffset = 10
        SellOffsetPrice = 0
        SellPreview = True
        TopMostClose = True

        DumpAt = OrderBuySellPricing.BSBid
        DumpOffset = 0
        DumpOffsetPrice = -0.02
        DumpPreview = True
        TopMostDump = True
        AdvisorAccount = False
    End Sub

    ''' <summary>
    ''' Defaults must come first so LoadSettings can overwrite only the values it reads
    ''' successfully.
    ''' </summary>
    Public Sub New()
        On Error Resume Next
        SetDefaults()
        LoadSettings()
    End Sub

End Class

End Namespace
