' Places an immediate limit sell order for an option contract through the IB API. StartSellNow
' gathers the option's details from OLM. Only for a contract ID known to OSM does it round the
' price and call SendOrder, which checks the order, fills in the IBApi order and contract, and
' hands them to AppCommon.IBOM.ProcessOrderNowFast. Problems are reported in OrderError rather
' than thrown.
Option Strict On
Option Explicit On

Imports System.Threading.Thread

Namespace IB_Data_Feed
Public Class SellOptionNow

  Friend StockCode As String 'Stock Underlying
  Friend OptCode As String
  Friend OptInfo As OptionInfo
  Friend ConID As Integer
  Friend MyOrder As OrderInfo

  'IB API
  Friend IBOrder As IBApi.Order
  Friend IBContract As IBApi.Contract

  Friend OrderError As String

  Friend Sub StartSellNow(ByVal vOptCode As String,
                          ByVal vStockCode As String,
                          ByVal vAccount As String,
                          ByVal vConID As Integer,
                          ByVal vsngPrice As Single,
                          ByVal intContracts As Integer)

    'Called when the Sell Now button of a specific contract is clicked

    'ConID = contract ID

    On Error Resume Next

    vAccount = vAccount.Replace("+", "")

    OptCode = vOptCode
    StockCode = vStockCode
    ConID = vConID

    ' Stays a new, empty OptionInfo when OLM has no entry for the stock or option code.
    OptInfo = New OptionInfo
    MyOrder = New OrderInfo

    'New IB API
    IBOrder = New IBApi.Order
    IBContract = New IBApi.Contract
    IBOrder.Action = "Sell"
    IBOrder.OrderType = "LMT"
    IBOrder.Account = vAccount
    MyOrder.Contracts = intContracts

    OrderError = ""

    Dim OptList As OptionList
    If OLM.OptionLists.Contains(StockCode) Then
      OptList = DirectCast(OLM.OptionLists.Item(StockCode), OptionList)
      If OptList.Options.Contains(OptCode) Then
        OptInfo = DirectCast(OptList.Options.Item(OptCode), OptionInfo)
      End If
    End If

    If OSM.Items.ContainsKey(vConID) Then

      MyOrder.Price = CSng(Math.Round(vsngPrice, 2))
      frmIBErrors.AddDebug(ConID, "Sell!", FormatNumber(vsngPrice, 2) & " #" & _
                           intContracts.ToString)
      IBOrder.TotalQuantity = intContracts

      If intContracts = 0 Then
        OrderError = "No Contracts"
      Else
        SendOrder()
      End If
    Else
      ' Not member of options
    End If

  End Sub

  Private Sub SendOrder()

    On Error GoTo SendFailed

    OrderIsValid()
    ' The return value of OrderIsValid is not used; a failure shows up as a non-empty OrderError.
    If Len(OrderError) > 0 Then
      Exit Sub
    End If

    IBOrder.Tif = "Day"
    IBOrder.OutsideRth = False
    IBOrder.Transmit = True
    ' Converting through a string keeps the decimal value, so 1.15F becomes 1.15 and not
    ' 1.1499999761581421.
    IBOrder.LmtPrice = CDbl(CStr(MyOrder.Price))

    'contract details
    With IBContract
      .ConId = ConID
      ' Dots in the stock code become spaces, so "AB.C" becomes "AB C".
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

    ' Both checks always run, so a missing contract count overwrites a missing-price message.
    If MyOrder.Price < 0.01 Then OrderError = "Not price set"
    If MyOrder.Contracts < 1 Then OrderError = "Missing #contracts"

  End Function

End Class
End Namespace
