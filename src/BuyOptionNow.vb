Option Strict On
Option Explicit On

Namespace IB_Data_Feed
''' <summary>
''' Sends one immediate limit buy for an option identified by contract ID, priced and sized by the
''' buy settings (OMS).
''' </summary>
Public Class BuyOptionNow

  Friend StockCode As String 'Stock Underlying
  Friend OptCode As String
  Friend OptInfo As OptionInfo
  Friend ConID As Integer
  Friend MyOrder As OrderInfo

  'IB API
  Friend IBOrder As IBApi.Order
  Friend IBContract As IBApi.Contract

  Friend OrderError As String = ""

  Friend Sub StartBuyNow(ByVal vOptCode As String,
                         ByVal vStockCode As String,
                         ByVal vAccount As String,
                         ByVal vConID As Integer)

    'Called when the Buy Now button of a specific contract is clicked

    'ConID = contract ID

    On Error Resume Next

    OptCode = vOptCode
    StockCode = vStockCode
    ConID = vConID

    OptInfo = New OptionInfo
    MyOrder = New OrderInfo

    'New IB API
    IBOrder = New IBApi.Order
    IBContract = New IBApi.Contract
    IBOrder.Action = "Buy"
    IBOrder.OrderType = "LMT"
    IBOrder.Account = vAccount

    OrderError = ""

    Dim OptList As OptionList
    ' If the option is not listed, OptInfo stays a new empty OptionInfo.
    If OLM.OptionLists.Contains(StockCode) Then
      OptList = DirectCast(OLM.OptionLists.Item(StockCode), OptionList)
      If OptList.Options.Contains(OptCode) Then
        OptInfo = DirectCast(OptList.Options.Item(OptCode), OptionInfo)
      End If
    End If

    ' The quote of the contract comes from OSM.Items. Without it there is nothing to price from.
    If OSM.Items.ContainsKey(vConID) Then
      MyOrder.OPrice = OSM.Items(vConID)
      MyOrder.ConID = ConID
      MyOrder.OptInfo = OptInfo

      ' Price and contracts from the buy settings. False means no usable price (below 0.02).
      If MyOrder.SetBuyValues(True, True) = False Or MyOrder.OPrice.Bid <= 0.01 Then
        OrderError = "No Option Prices at this time."
        Exit Sub
      End If
      If StockCode = "SPX" Then AppCommon.IBOM.RoundPriceForSPX(MyOrder.Price)
      ' Example: 1.234 becomes 1.23.
      MyOrder.Price = CSng(Math.Round(MyOrder.Price, 2))
      If OMS.BuyAt = OrderBuySellPricing.BSDMarket Then IBOrder.OrderType = "MKT"

      frmIBErrors.AddDebug(ConID, "Buy!", FormatNumber(MyOrder.Price, 2) & " #" & _
                           MyOrder.Contracts.ToString)
      IBOrder.TotalQuantity = MyOrder.Contracts

      If MyOrder.Contracts = 0 Then
        If LastCashAvailable = 0 And OMS.BuyAmountType = OrderSettingBuyType.BuyPercent Then
          OrderError = "Account Balance not available here."
        Else
          OrderError = "No Contracts"
        End If
      Else
        SendOrder()
      End If
    Else
      OrderError = "No Option Prices at this time."
    End If

  End Sub

  Private Sub SendOrder()

    On Error GoTo SendFailed

    ' Checks report through OrderError, and any text there stops the order.
    OrderIsValid()
    If Len(OrderError) > 0 Then
      Exit Sub
    End If

    ' A day order, regular hours only, sent at once.
    IBOrder.Tif = "Day"
    IBOrder.OutsideRth = False
    IBOrder.Transmit = True
    ' Going through a string gives the Double 1.23 from Single 1.23.
    IBOrder.LmtPrice = CDbl(CStr(MyOrder.Price))

    'contract details
    With IBContract
      .ConId = ConID
      ' Dots in the stock code become spaces in the IB symbol.
      .Symbol = Replace(StockCode, ".", " ")
      .LocalSymbol = OptCode
      .SecType = "OPT"
      .Currency = "USD"
      .Exchange = "SMART"
      .PrimaryExch = "ISLAND"
      .Strike = OptInfo.Strike
    End With

    AppCommon.IBOM.ProcessOrderNowFast(IBContract, IBOrder, OptInfo)
    Exit Sub

SendFailed:
    OrderError = "Order not sent: " & Err.Description

  End Sub

  Private Function OrderIsValid() As Boolean

    On Error Resume Next

    If MyOrder.Price < 0.01 Then OrderError = "Not price set"
    If MyOrder.Contracts < 1 Then OrderError = "Missing #contracts"

  End Function

End Class
End Namespace
