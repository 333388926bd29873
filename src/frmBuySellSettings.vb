Option Strict Off
Option Explicit On

Imports System.Windows.Forms

Namespace IB_Data_Feed
''' <summary>
''' The order defaults (OrderSettings, OMS) outside SPX mode: buy amount and option choice, and the
''' pricing rules of buy, close and dump. frmBuySellSPX is the SPX sibling on the same settings.
''' </summary>
Friend Class frmBuySellSettings
    Inherits System.Windows.Forms.Form
    Implements IAppEventsInterface

    ''' <summary>
    ''' Registry key in the full-path form that My.Computer.Registry.GetValue and SetValue take. It
    ''' holds only the window position under the value name "Location". FormClosing strips the
    ''' "HKEY_CURRENT_USER\" prefix so it can create the same key under CurrentUser.
    ''' </summary>
    Const RegPath As String = "HKEY_CURRENT_USER\Software\ZalroRa\IBBuySellSettings"

    ''' <summary>
    ''' Ticks left in the current blink. HighlightConfirm sets it to 8 and tmrBlink_Tick counts it
    ''' down to 0, when the timer stops.
    ''' </summary>
    Dim BlinkCount As Integer

    ''' <summary>
    ''' Backing field for Dirty. Display writes it directly so that the setter's change check sees
    ''' the load that follows as a real change.
    ''' </summary>
    Private _Dirty As Boolean
    ''' <summary>
    ''' A red OK button signals unsaved edits. The setter acts only on a real change and otherwise
    ''' restores the form's back colour.
    ''' </summary>
    Private Property Dirty() As Boolean
        Get
            Dirty = _Dirty
        End Get
        Set(ByVal Value As Boolean)
            If _Dirty <> Value Then
                ' The cleared state gives cmdOk the form's BackColor, the same colour FixDarkMode
                ' gives the other buttons.
                If Value = True Then cmdOk.BackColor = System.Drawing.Color.Red Else cmdOk.BackColor = BackColor
                _Dirty = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Exits at once when AccessAccount is False. Because of On Error Resume Next, a step that
    ''' raises is skipped and the rest still run. ResetWindow is applied last, so it overrides both
    ''' a saved position and the 40,40 default.
    ''' </summary>
    Friend Sub Display(Optional ByVal ResetWindow As Boolean = False)
        On Error Resume Next
        If AccessAccount = False Then Exit Sub
        ' Position, colours and settings are reloaded only when the window was not already
        ' showing. A repeat call just brings it forward.
        If BuySellSettingsVisible = False Then
            ' MoveIntoPlace runs again after Show and after leaving the minimized state, so the
            ' stored or default position lands on the normal-state window.
            MoveIntoPlace()
            Me.Show()
            If WindowState = System.Windows.Forms.FormWindowState.Minimized Then WindowState = System.Windows.Forms.FormWindowState.Normal
            MoveIntoPlace()
            FixDarkMode()
            ' Setting the field rather than the property leaves the OK button colour as
            ' FixDarkMode set it. LoadSettings can then raise CheckedChanged handlers that turn
            ' Dirty True, and its closing Dirty = False repaints the button.
            _Dirty = False
            ResizeControls()
            ' Only one of the two order-settings windows stays open: opening this one closes the
            ' SPX window.
            If BuySellSettingsSPXVisible Then frmBuySellSPX.Close()

            LoadSettings()
            Dirty = False
        End If
        ' Set after loading, so the reload above runs once per opening. FormClosing clears it
        ' again.
        BuySellSettingsVisible = True
        ' These steps run on every call, including repeat calls that skipped the reload, so an
        ' open window is restored and brought forward each time.
        If WindowState = System.Windows.Forms.FormWindowState.Minimized Then WindowState = System.Windows.Forms.FormWindowState.Normal
        Me.BringToFront()
        ' The focus call is skipped while FirstMinute is set; the remaining steps still run.
        If Not FirstMinute Then SetAppFocus(Me.Handle)
        Me.SetTopLevel(False)
        Me.SetTopLevel(True)
        Me.Activate()

        ' Moves the window to 0,0, the same as an Alt+Z press that ProcessKeystroke declines.
        If ResetWindow Then ResetFormPosition()

    End Sub

    ''' <summary>
    ''' Draws the eye to the keystroke and confirm settings: they blink for a few seconds and the
    ''' keystroke box gets the focus. Used when a keystroke command ran with keystrokes disabled.
    ''' </summary>
    Friend Sub HighlightConfirm()
        On Error Resume Next
        BlinkCount = 8
        chkKeystrokes.BackColor = ErrorColor
        chkConfirm.BackColor = ErrorColor
        tmrBlink.Enabled = True
        chkKeystrokes.Focus()
    End Sub

    ''' <summary>
    ''' Each tick shows the colour on even counts above zero and clears it otherwise. Starting from
    ''' 8, after the red set in HighlightConfirm: 7 clears, 6 red, 5 clears, 4 red, 3 clears, 2 red,
    ''' 1 clears, and 0 clears and disables the timer, eight ticks in all.
    ''' </summary>
    Private Sub tmrBlink_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrBlink.Tick
        On Error Resume Next
        BlinkCount -= 1
        If BlinkCount > 0 And BlinkCount Mod 2 = 0 Then
            chkKeystrokes.BackColor = ErrorColor
            chkConfirm.BackColor = ErrorColor
        Else
            chkKeystrokes.ResetBackColor()
            chkConfirm.ResetBackColor()
        End If
        If BlinkCount <= 0 Then tmrBlink.Enabled = False
    End Sub

    ''' <summary>
    ''' Runs on every opening and on the feDarkMode app event. Besides the three buttons, only
    ''' direct children of the six groups are visited, so a control nested inside another container
    ''' within a group keeps its colours.
    ''' </summary>
    Private Sub FixDarkMode()
        On Error Resume Next
        ForeColor = MyForeColor
        BackColor = MyBackColor

        cmdCancel.ForeColor = ForeColor
        cmdOk.ForeColor = ForeColor
        butApply.ForeColor = ForeColor

        cmdCancel.BackColor = BackColor
        cmdOk.BackColor = BackColor
        butApply.BackColor = BackColor

        ' Every group and what it holds; text boxes take the back colour too.
        For Each grp As Control In New Control() {grpGeneral, grpBuyRules, grpBuyPref, grpBuyPrice, grpSellPrice, grpDumpPrice}
            grp.ForeColor = ForeColor
            For Each c As Control In grp.Controls
                c.ForeColor = ForeColor
                If TypeOf c Is TextBox Then c.BackColor = BackColor
            Next
        Next
    End Sub

    ''' <summary>
    ''' Copies OMS into the controls. Each Select Case has a Case Else, so exactly one option in
    ''' every group ends up checked even for an unexpected stored value. Setting Checked raises the
    ''' CheckedChanged handlers, which mark the form dirty, and the final line clears that again.
    ''' </summary>
    Friend Sub LoadSettings()
        On Error Resume Next
        chkConfirm.Checked = OMS.Confirm
        chkKeystrokes.Checked = OMS.KeystrokeEnabled
        chkPriceCheck.Checked = OMS.PriceCheck
        chkShowTimer.Checked = OMS.ShowTimer
        chkAdvisor.Checked = OMS.AdvisorAccount

        ' Any unrecognised amount type falls back to contracts.
        Select Case OMS.BuyAmountType
            Case OrderSettingBuyType.BuyAmount : optBuyDollars.Checked = True
            Case OrderSettingBuyType.BuyPercent : optBuyPercent.Checked = True
            Case Else : optBuyContracts.Checked = True
        End Select

        txtDollars.Text = CStr(OMS.BuyDollars)
        txtContracts.Text = CStr(OMS.BuyContract)
        txtPercent.Text = CStr(OMS.BuyPercent)

        ' An unrecognised preference falls back to highest volume.
        Select Case OMS.BuyPreference
            Case OrderOptionBuyPreference.InTheMoney : optInTheMoney.Checked = True
            Case OrderOptionBuyPreference.OutOfMoney : optOutOfMoney.Checked = True
            Case OrderOptionBuyPreference.BestOpenInterest : optBestOI.Checked = True
            Case OrderOptionBuyPreference.LowestImpliedVolatility : optLowestIV.Checked = True
            Case Else : optHighestVolume.Checked = True
        End Select

        Select Case OMS.BuyAt
            Case OrderBuySellPricing.BSDMarket : optBuyMarket.Checked = True
            Case OrderBuySellPricing.BSMid : optBuyMid.Checked = True
            Case OrderBuySellPricing.BSBid : optBuyBid.Checked = True
            ' Any unrecognised pricing falls back to the Ask.
            Case Else : optBuyAsk.Checked = True
        End Select
        txtBuyOffset.Text = CStr(OMS.BuyOffset)
        txtBuyOffsetPrice.Text = CStr(OMS.BuyOffsetPrice)
        chkBuyPreview.Checked = OMS.BuyPreview
        chkTopMostBuy.Checked = OMS.TopMostBuy

        ' Selling offers no Market choice and buying no Cost choice, so each of those groups has
        ' four options. An unrecognised value falls back to Cost.
        Select Case OMS.SellAt
            Case OrderBuySellPricing.BSAsk : optSellAsk.Checked = True
            Case OrderBuySellPricing.BSMid : optSellMid.Checked = True
            Case OrderBuySellPricing.BSBid : optSellBid.Checked = True
            Case Else : optSellCost.Checked = True
        End Select
        txtSellOffset.Text = CStr(OMS.SellOffset)
        txtSellOffsetPrice.Text = CStr(OMS.SellOffsetPrice)
        chkSellPreview.Checked = OMS.SellPreview
        chkTopMostClose.Checked = OMS.TopMostClose

        ' The dump group alone offers all five pricings. An unrecognised value falls back to Bid.
        Select Case OMS.DumpAt
            Case OrderBuySellPricing.BSAsk : optDumpAsk.Checked = True
            Case OrderBuySellPricing.BSMid : optDumpMid.Checked = True
            Case OrderBuySellPricing.BSCost : optDumpCost.Checked = True
            Case OrderBuySellPricing.BSDMarket : optDumpMarket.Checked = True
            Case Else : optDumpBid.Checked = True
        End Select
        txtDumpOffset.Text = CStr(OMS.DumpOffset)
        txtDumpOffsetPrice.Text = CStr(OMS.DumpOffsetPrice)
        chkDumpPreview.Checked = OMS.DumpPreview
        chkTopMostDump.Checked = OMS.TopMostDump
        Dirty = False
    End Sub

    ''' <summary>
    ''' The inverse of LoadSettings, writing to OMS in memory only. Callers follow it with
    ''' OMS.SaveSettings to persist, and they call it only after TestSettings passes. In each option
    ''' group at most one If fires; if none is checked, the OMS value stays as it was.
    ''' </summary>
    Private Sub SaveSettings()
        On Error Resume Next
        OMS.Confirm = chkConfirm.Checked
        OMS.KeystrokeEnabled = chkKeystrokes.Checked
        OMS.PriceCheck = chkPriceCheck.Checked
        OMS.ShowTimer = chkShowTimer.Checked
        OMS.AdvisorAccount = chkAdvisor.Checked

        If optBuyDollars.Checked Then OMS.BuyAmountType = OrderSettingBuyType.BuyAmount
        If optBuyPercent.Checked Then OMS.BuyAmountType = OrderSettingBuyType.BuyPercent
        If optBuyContracts.Checked Then OMS.BuyAmountType = OrderSettingBuyType.BuyNumContracts

        ' If a text does not parse, the conversion raises and the error handler skips the
        ' assignment, so the previous OMS value is kept.
        OMS.BuyDollars = CInt(txtDollars.Text)
        OMS.BuyPercent = CInt(txtPercent.Text)
        OMS.BuyContract = CInt(txtContracts.Text)

        If optInTheMoney.Checked Then OMS.BuyPreference = OrderOptionBuyPreference.InTheMoney
        If optOutOfMoney.Checked Then OMS.BuyPreference = OrderOptionBuyPreference.OutOfMoney
        If optBestOI.Checked Then OMS.BuyPreference = OrderOptionBuyPreference.BestOpenInterest
        If optLowestIV.Checked Then OMS.BuyPreference = OrderOptionBuyPreference.LowestImpliedVolatility
        If optHighestVolume.Checked Then OMS.BuyPreference = OrderOptionBuyPreference.HighestVolumeToday

        If optBuyMarket.Checked Then OMS.BuyAt = OrderBuySellPricing.BSDMarket
        If optBuyAsk.Checked Then OMS.BuyAt = OrderBuySellPricing.BSAsk
        If optBuyMid.Checked Then OMS.BuyAt = OrderBuySellPricing.BSMid
        If optBuyBid.Checked Then OMS.BuyAt = OrderBuySellPricing.BSBid
        ' Share counts go through CInt, while the $ offsets go through CDbl and keep their
        ' decimals.
        OMS.BuyOffset = CInt(txtBuyOffset.Text)
        OMS.BuyOffsetPrice = CDbl(txtBuyOffsetPrice.Text)
        OMS.BuyPreview = chkBuyPreview.Checked
        OMS.TopMostBuy = chkTopMostBuy.Checked

        If optSellAsk.Checked Then OMS.SellAt = OrderBuySellPricing.BSAsk
        If optSellMid.Checked Then OMS.SellAt = OrderBuySellPricing.BSMid
        If optSellBid.Checked Then OMS.SellAt = OrderBuySellPricing.BSBid
        If optSellCost.Checked Then OMS.SellAt = OrderBuySellPricing.BSCost
        OMS.SellOffset = CInt(txtSellOffset.Text)
        OMS.SellOffsetPrice = CDbl(txtSellOffsetPrice.Text)
        OMS.SellPreview = chkSellPreview.Checked
        OMS.TopMostClose = chkTopMostClose.Checked

        If optDumpAsk.Checked Then OMS.DumpAt = OrderBuySellPricing.BSAsk
        If optDumpMid.Checked Then OMS.DumpAt = OrderBuySellPricing.BSMid
        If optDumpBid.Checked Then OMS.DumpAt = OrderBuySellPricing.BSBid
        If optDumpCost.Checked Then OMS.DumpAt = OrderBuySellPricing.BSCost
        If optDumpMarket.Checked Then OMS.DumpAt = OrderBuySellPricing.BSDMarket
        OMS.DumpOffset = CInt(txtDumpOffset.Text)
        OMS.DumpOffsetPrice = CDbl(txtDumpOffsetPrice.Text)
        OMS.DumpPreview = chkDumpPreview.Checked
        OMS.TopMostDump = chkTopMostDump.Checked

        ' FastTrade is told to pick up the new pricing only while it is open.
        If FastTradeVisible Then FastTrade.BuyAtUpdated()
    End Sub

    ''' <summary>
    ''' Only the selected amount is checked, as in frmBuySellSPX: empty text makes CInt fail, temp
    ''' stays 0, the box shows "0" and the range check rejects it. Every offset must be a number.
    ''' </summary>
    Private Function TestSettings() As Boolean
        On Error Resume Next
        Dim temp As Integer

        If optBuyDollars.Checked Then
            temp = CInt(txtDollars.Text)
            ' Writing the parsed value back normalises the box; for example, "007" becomes "7"
            ' before the range check.
            txtDollars.Text = CStr(temp)
            ' Valid ranges: Specific $ at least 10, % of Account 1 to 99, contracts 1 to 1000.
            If temp < 10 Then
                frmMBox.Display("Buy Close Settings", "Specific $ must be at least 10", 5)
                txtDollars.BackColor = ErrorColor
                Return False
            End If
        End If
        txtDollars.BackColor = MyBackColor

        If optBuyPercent.Checked Then
            temp = CInt(txtPercent.Text)
            txtPercent.Text = CStr(temp)
            If temp < 1 Or temp > 99 Then
                frmMBox.Display("Buy Close Settings", "% of Account must be between 1 and 99", 5)
                txtPercent.BackColor = ErrorColor
                Return False
            End If
        End If
        txtPercent.BackColor = MyBackColor

        If optBuyContracts.Checked Then
            temp = CInt(txtContracts.Text)
            txtContracts.Text = CStr(temp)
            If temp < 1 Or temp > 1000 Then
                frmMBox.Display("Buy Close Settings", "# of Contracts must be within 1 to 1000", 5)
                txtContracts.BackColor = ErrorColor
                Return False
            End If
        End If
        txtContracts.BackColor = MyBackColor

        ' IsNumeric is the only check on the offsets. The KeyPress filter lets a minus sign and,
        ' in the $ boxes, a dot be typed anywhere, so malformed text such as a lone "-" is caught
        ' here.
        For Each txt As TextBox In New TextBox() {txtBuyOffset, txtBuyOffsetPrice, txtSellOffset, txtSellOffsetPrice, txtDumpOffset, txtDumpOffsetPrice}
            If IsNumeric(txt.Text) = False Then
                frmMBox.Display("Buy Close Settings", "Offsets must be numbers", 5)
                txt.BackColor = ErrorColor
                Return False
            End If
            txt.BackColor = MyBackColor
        Next
        Return True
    End Function

    Private Sub MoveIntoPlace()
        On Error Resume Next
        Const Key As String = "Location"
        ' GetValue returns the "" default when the value is missing and Nothing when the key is
        ' missing. Len gives 0 for both, so either case takes the 40,40 branch.
        Dim TempDim As String = CType(My.Computer.Registry.GetValue(RegPath, Key, ""), String)
        ' A saved location is used only when OMS.UserChanged is set. Otherwise the window opens at
        ' 40,40.
        If Len(TempDim) > 0 And OMS.UserChanged = True Then
            FormDimensionsFromString(Me, TempDim)
        Else
            Me.Left = 40
            Me.Top = 40
        End If
    End Sub

    ''' <summary>
    ''' Reached through the ResetWindow argument of Display and through Alt+Z.
    ''' </summary>
    Private Sub ResetFormPosition()
        On Error Resume Next
        Me.Left = 0
        Me.Top = 0
    End Sub

    ''' <summary>
    ''' Runs once per opening from Display.
    ''' </summary>
    Private Sub ResizeControls()
        On Error Resume Next
        ' Keeps the account icon pinned to the right edge.
        picAccount.Left = ClientSize.Width - picAccount.Width
    End Sub

    ''' <summary>
    ''' WM_MenuChar messages get TellWinProcIgnore as their result and skip the base handler. Every
    ''' other message goes through to the base.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        On Error Resume Next
        Select Case m.Msg
            Case WM_MenuChar
                m.Result = CType(TellWinProcIgnore, IntPtr) 'let windows know we're ignoring this event
            Case Else
                MyBase.WndProc(m)
        End Select
    End Sub

    ''' <summary>
    ''' Runs for OK, Cancel, Escape and the window's own close button. Clearing
    ''' BuySellSettingsVisible makes the next Display reload from OMS, so edits left unsaved by a
    ''' plain close are dropped then. The position is saved on every close, although MoveIntoPlace
    ''' uses it only when OMS.UserChanged is set.
    ''' </summary>
    Private Sub frm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        On Error Resume Next
        BuySellSettingsVisible = False
        tmrBlink.Enabled = False
        ' Creates or opens the key and closes its handle right away, so the key exists before
        ' SetValue writes Location.
        My.Computer.Registry.CurrentUser.CreateSubKey(RegPath.Substring("HKEY_CURRENT_USER\".Length)).Close()
        Dim TempDim As String = FormDimensionsToString(Me, False, True)
        My.Computer.Registry.SetValue(RegPath, "Location", TempDim)
    End Sub

    ''' <summary>
    ''' Escape closes without copying anything to OMS. The reload on the next opening discards any
    ''' edits.
    ''' </summary>
    Private Sub frm_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        On Error Resume Next
        Select Case e.KeyChar
            Case ChrW(Keys.Escape)
                e.Handled = True
                Me.Close()
        End Select
    End Sub

    Private Sub frm_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        ' The shared keystroke handler gets first say. Only if it declines does an Alt+Z press
        ' reset the position.
        e.Handled = ProcessKeystroke(CShort(e.KeyCode), e.Shift, e.Control, e.Alt, Me)
        ' LastKeyALTZ is read only after ProcessKeystroke has run for this key.
        If e.Handled = False Then
            If LastKeyALTZ Then
                ResetFormPosition()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shared by the three amount boxes. For example, "a" (97) is above 57 and is swallowed, while
    ''' "5" (53) and Backspace pass through.
    ''' </summary>
    Private Sub txtDollars_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDollars.KeyPress, txtPercent.KeyPress, txtContracts.KeyPress
        On Error Resume Next
        ' Backspace (8) and the digits 0-9 (48-57) get through. Every other key is swallowed, but
        ' still marks the form dirty.
        Dirty = True
        If Asc(e.KeyChar) <> 8 Then
            If Asc(e.KeyChar) < 48 Or Asc(e.KeyChar) > 57 Then
                e.Handled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' For example, "." typed in txtBuyOffset is swallowed, but in txtBuyOffsetPrice it passes. How
    ''' many minus signs or dots appear, and where, is left to TestSettings.
    ''' </summary>
    Private Sub txtOffset_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtBuyOffset.KeyPress, txtSellOffset.KeyPress, txtDumpOffset.KeyPress, txtBuyOffsetPrice.KeyPress, txtSellOffsetPrice.KeyPress, txtDumpOffsetPrice.KeyPress
        On Error Resume Next
        ' Offsets may be negative, and the $ offsets may have decimals.
        Dirty = True
        If Asc(e.KeyChar) <> 8 And e.KeyChar <> "-"c Then
            If e.KeyChar = "."c Then
                If sender Is txtBuyOffset Or sender Is txtSellOffset Or sender Is txtDumpOffset Then e.Handled = True
            ElseIf Asc(e.KeyChar) < 48 Or Asc(e.KeyChar) > 57 Then
                e.Handled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Order: validate, clear the marker, copy to OMS, persist, then close. On a failed test the
    ''' window stays open with the offending box in ErrorColor and nothing is saved.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        On Error Resume Next
        If TestSettings() Then
            Dirty = False
            SaveSettings()
            OMS.SaveSettings()
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' The same steps as OK, but the window stays open.
    ''' </summary>
    Private Sub butApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butApply.Click
        On Error Resume Next
        If TestSettings() Then
            Dirty = False
            SaveSettings()
            OMS.SaveSettings()
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        On Error Resume Next
        ' Reloading from OMS throws away the unsaved edits before the window closes.
        LoadSettings()
        Dirty = False
        Me.Close()
    End Sub

    ''' <summary>
    ''' Any checkbox toggle marks the form dirty, including toggles made by LoadSettings, which
    ''' clears the marker itself afterwards.
    ''' </summary>
    Private Sub chk_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkConfirm.CheckedChanged, chkKeystrokes.CheckedChanged, chkPriceCheck.CheckedChanged, chkShowTimer.CheckedChanged, chkAdvisor.CheckedChanged, chkBuyPreview.CheckedChanged, chkTopMostBuy.CheckedChanged, chkSellPreview.CheckedChanged, chkTopMostClose.CheckedChanged, chkDumpPreview.CheckedChanged, chkTopMostDump.CheckedChanged
        On Error Resume Next
        Dirty = True
    End Sub

    ''' <summary>
    ''' Handles all 21 option buttons that LoadSettings sets. A switch within a group raises it
    ''' twice, once for the button unchecked and once for the one checked.
    ''' </summary>
    Private Sub optBestOI_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optBuyContracts.CheckedChanged, optBuyPercent.CheckedChanged, optBuyDollars.CheckedChanged, optInTheMoney.CheckedChanged, optOutOfMoney.CheckedChanged, optBestOI.CheckedChanged, optLowestIV.CheckedChanged, optHighestVolume.CheckedChanged, optBuyMarket.CheckedChanged, optBuyMid.CheckedChanged, optBuyBid.CheckedChanged, optBuyAsk.CheckedChanged, optSellAsk.CheckedChanged, optSellMid.CheckedChanged, optSellBid.CheckedChanged, optSellCost.CheckedChanged, optDumpAsk.CheckedChanged, optDumpMid.CheckedChanged, optDumpBid.CheckedChanged, optDumpCost.CheckedChanged, optDumpMarket.CheckedChanged
        On Error Resume Next
        Dirty = True
    End Sub

    ''' <summary>
    ''' Opens the account window.
    ''' </summary>
    Private Sub picAccount_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picAccount.Click
        On Error Resume Next
        frmAccount.Display(False)
    End Sub

    ''' <summary>
    ''' Only feDarkMode is acted on; every other event type is ignored.
    ''' </summary>
    Public Sub AppFormEvent(ByVal eType As FormEventTypes) Implements IAppEventsInterface.AppFormEvent
        On Error Resume Next
        Select Case eType
            Case FormEventTypes.feDarkMode
                FixDarkMode()
        End Select
    End Sub

End Class
End Namespace
