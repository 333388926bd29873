Namespace IB_Data_Feed
''' <summary>
''' Keeps the account ids and the cash figure. Account updates are subscribed for the first managed
''' account; the cash comes from the AvailableFunds value, refreshed each minute through an account
''' summary on a request id below 700.
''' </summary>
Friend Class AccountManager
    Friend AccountIDS As String = ""
    Friend AccountIdSplit As String() = {}

    ''' <summary>
    ''' Free id range 1..699, so the Mod 7 routing of data requests never sees it.
    ''' </summary>
    Private Const CashReqID As Integer = 1
    Private Const CashTags As String = "AccountType,AvailableFunds"

    Friend Sub New()
        AppCommon.AccountAlias = ""
        AppCommon.LastCashCurrency = ""
    End Sub

    ''' <summary>
    ''' Without an account code yet, asks for the managed accounts and stays unsubscribed, so
    ''' MinuteEvent calls again.
    ''' </summary>
    Friend Sub StartSubscription()
        On Error Resume Next
        If AppCommon.TWSConnected = False Then Exit Sub
        If AccountIdSplit.Length = 0 Then
            AppCommon.IBTWS.reqManagedAccts()
            Exit Sub
        End If
        AppCommon.IBTWS.reqAccountUpdates(True, AccountIdSplit(0))
        AppCommon.AccountSubscribed = True
        RequestCash()
    End Sub

    Friend Sub RequestCash()
        On Error Resume Next
        If AppCommon.TWSConnected = False Then Exit Sub
        AppCommon.IBTWS.reqAccountSummary(CashReqID, "All", CashTags)
    End Sub

    ''' <summary>
    ''' The reply is a comma separated list of account codes.
    ''' </summary>
    Friend Sub ManagedAccounts(e As ManagedAccountsEventArgs)
        On Error Resume Next
        AccountIdSplit = Split(e.accountsList, ",").Select(Function(s) Trim(s)).Where(Function(s) s <> "").ToArray()
        AccountIDS = Join(AccountIdSplit, ",")
        Repaint()
    End Sub

    Friend Sub UpdateAccountValue(e As UpdateAccountValueEventArgs)
        On Error Resume Next
        SetValue(e.accountName, e.key, e.value, e.currency)
    End Sub

    Friend Sub UpdatePortfolio(contract As IBApi.Contract, position As Decimal, marketPrice As Double, marketValue As Double, averageCost As Double, unrealizedPNL As Double, realizedPNL As Double, accountName As String)
        On Error Resume Next
        AppCommon.IBPM.UpdatePortfolio(contract, position, marketPrice, marketValue, averageCost, unrealizedPNL, realizedPNL, accountName)
    End Sub

    Friend Sub AccountSummary(e As AccountSummaryEventArgs)
        On Error Resume Next
        If e.reqId = CashReqID Then SetValue(e.account, e.tag, e.value, e.currency)
    End Sub

    ''' <summary>
    ''' The summary is a subscription; it is ended after each answer so the next minute can ask again
    ''' on the same id.
    ''' </summary>
    Friend Sub AccountSummaryEnd(reqId As Integer)
        On Error Resume Next
        If reqId = CashReqID Then AppCommon.IBTWS.cancelAccountSummary(reqId)
    End Sub

    ''' <summary>
    ''' Only values of the subscribed account (the first managed one) are kept.
    ''' </summary>
    Private Sub SetValue(account As String, key As String, value As String, currency As String)
        On Error Resume Next
        If AccountIdSplit.Length > 0 AndAlso account <> AccountIdSplit(0) Then Exit Sub
        Select Case key
            Case "AvailableFunds"
                AppCommon.LastCashAvailable = Val(value)
                AppCommon.LastCashCurrency = currency
            Case "AccountType"
                AppCommon.AccountAlias = value
            Case Else
                Exit Sub
        End Select
        Repaint()
    End Sub

    Private Sub Repaint()
        On Error Resume Next
        If AppCommon.AccountsVisible Then frmAccount.PaintAccount()
    End Sub
End Class
End Namespace
