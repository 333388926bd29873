' Edits the buy-order settings: whether a buy is sized by dollars, percent of account or contract
' count, and whether it is priced at market, ask, mid or bid. Display copies the shared OMS values
' into the radio buttons and text boxes. Any edit sets Dirty, which turns the OK button red. OK
' and Apply run TestSettings first, then SaveSettings copies the controls back into OMS and
' OMS.SaveSettings stores them, while Cancel reloads from OMS. The window location is read from
' the registry before showing and written back on closing.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms

Namespace IB_Data_Feed
Friend Class frmBuySellSPX
    Inherits System.Windows.Forms.Form
    Implements IAppEventsInterface

    ''' <summary>
    ''' Registry key for the saved window location; FormClosing strips the HKEY_CURRENT_USER prefix
    ''' from it to get the subkey name it creates.
    ''' </summary>
    Const RegPath As String = "HKEY_CURRENT_USER\Software\ZalroRa\IBBuySellSettings"

    Dim BlinkCount As Integer

    Public WithEvents tpbArrow As New TransparentPictureBox

    Private _Dirty As Boolean
    ''' <summary>
    ''' The setter acts only when the value changes: true paints OK red as an unsaved-changes cue,
    ''' and false restores the form's background colour.
    ''' </summary>
    Private Property Dirty() As Boolean
        Get
            Dirty = _Dirty
        End Get
        Set(ByVal Value As Boolean)
            If _Dirty <> Value Then
                If Value = True Then cmdOk.BackColor = System.Drawing.Color.Red Else cmdOk.BackColor = BackColor
                _Dirty = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The full setup and load runs only when the visibility flag is false; an already open form is
    ''' just restored and brought forward. Nothing happens when AccessAccount is false.
    ''' </summary>
    Friend Sub Display(Optional ByVal ResetWindow As Boolean = False)
        On Error Resume Next
        If AccessAccount = False Then Exit Sub
        If BuySellSettingsSPXVisible = False Then
            MoveIntoPlace()
            Me.Show()
            If WindowState = System.Windows.Forms.FormWindowState.Minimized Then WindowState = System.Windows.Forms.FormWindowState.Normal
            MoveIntoPlace()
            FixDarkMode()
            ' FixDarkMode has just repainted OK with the normal colour, so clearing the backing
            ' field directly puts the flag in line with that colour without going through the
            ' setter.
            _Dirty = False
            ResizeControls()
            ' Closes the other buy/sell settings form, so only one of the two settings forms is
            ' open at a time.
            If BuySellSettingsVisible Then frmBuySellSettings.Close()

            LoadSettings()
            Dirty = False

            lblNotice.Text = "Notice:" & vbNewLine & "When you press buy or close or dump buttons, only a message is sent to IB using the current available prices." & vbNewLine & vbNewLine & "The buttons are merely a convenience for you to send simple order messages to IB." & vbNewLine & vbNewLine & "There is NO follow-up for the message by this software. You must track if your order was filled and/or partially unfilled."

        End If
        BuySellSettingsSPXVisible = True
        If WindowState = System.Windows.Forms.FormWindowState.Minimized Then WindowState = System.Windows.Forms.FormWindowState.Normal
        Me.BringToFront()
        If Not FirstMinute Then SetAppFocus(Me.Handle)
        ' Dropping and then restoring top-level status, followed by Activate, pushes the window in
        ' front of other windows.
        Me.SetTopLevel(False)
        Me.SetTopLevel(True)
        Me.Activate()

        ' ResetWindow moves the form to the screen corner after all the showing steps are done.
        If ResetWindow Then ResetFormPosition()

    End Sub

    ''' <summary>
    ''' Copies the theme colours MyForeColor/MyBackColor onto the form and its controls;
    ''' AppFormEvent calls it again when dark mode changes. This also resets OK's back colour, so it
    ''' removes the red dirty cue.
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

        grpBuyRules.ForeColor = ForeColor
        lblNotice.ForeColor = ForeColor
        optBuyContracts.ForeColor = ForeColor
        optBuyDollars.ForeColor = ForeColor
        optBuyPercent.ForeColor = ForeColor

        txtContracts.ForeColor = ForeColor
        txtContracts.BackColor = BackColor

        txtDollars.ForeColor = ForeColor
        txtDollars.BackColor = BackColor

        txtPercent.ForeColor = ForeColor
        txtPercent.BackColor = BackColor

        grpBuyPrice.ForeColor = ForeColor
        optBuyMarket.ForeColor = ForeColor
        optBuyAsk.ForeColor = ForeColor
        optBuyBid.ForeColor = ForeColor
        optBuyMid.ForeColor = ForeColor
    End Sub

    ''' <summary>
    ''' An unrecognised amount type falls back to contracts, and an unrecognised price falls back to
    ''' ask.
    ''' </summary>
    Friend Sub LoadSettings()
        On Error Resume Next
        Select Case OMS.BuyAmountType
            Case OrderSettingBuyType.BuyAmount : optBuyDollars.Checked = True
            Case OrderSettingBuyType.BuyPercent : optBuyPercent.Checked = True
            Case Else : optBuyContracts.Checked = True
        End Select

        txtDollars.Text = CStr(OMS.BuyDollars)
        txtContracts.Text = CStr(OMS.BuyContract)
        txtPercent.Text = CStr(OMS.BuyPercent)

        Select Case OMS.BuyAt
            Case OrderBuySellPricing.BSDMarket : optBuyMarket.Checked = True
            Case OrderBuySellPricing.BSMid : optBuyMid.Checked = True
            Case OrderBuySellPricing.BSBid : optBuyBid.Checked = True
            Case Else : optBuyAsk.Checked = True
        End Select
        ' Checking the radio buttons above raises CheckedChanged, which sets Dirty, so the flag is
        ' cleared again here.
        Dirty = False
    End Sub

    ''' <summary>
    ''' The options in each group exclude each other, so at most one If per group assigns. Under
    ''' Resume Next, a text box that CInt cannot convert skips its assignment and keeps the old OMS
    ''' value.
    ''' </summary>
    Private Sub SaveSettings()
        On Error Resume Next
        If optBuyDollars.Checked Then OMS.BuyAmountType = OrderSettingBuyType.BuyAmount
        If optBuyPercent.Checked Then OMS.BuyAmountType = OrderSettingBuyType.BuyPercent
        If optBuyContracts.Checked Then OMS.BuyAmountType = OrderSettingBuyType.BuyNumContracts

        OMS.BuyDollars = CInt(txtDollars.Text)
        OMS.BuyPercent = CInt(txtPercent.Text)
        OMS.BuyContract = CInt(txtContracts.Text)

        If optBuyMarket.Checked Then OMS.BuyAt = OrderBuySellPricing.BSDMarket
        If optBuyAsk.Checked Then OMS.BuyAt = OrderBuySellPricing.BSAsk
        If optBuyMid.Checked Then OMS.BuyAt = OrderBuySellPricing.BSMid
        If optBuyBid.Checked Then OMS.BuyAt = OrderBuySellPricing.BSBid

        ' An open FastTrade window is told about the saved pricing.
        If FastTradeVisible Then FastTrade.BuyAtUpdated()
    End Sub

    ''' <summary>
    ''' Only the box for the selected amount option is checked; the other boxes just have their
    ''' error colour cleared. It stops at the first failure. Example: an empty dollars box makes
    ''' CInt fail, so temp stays 0, the box is rewritten as "0" and 0 &lt; 10 fails.
    ''' </summary>
    Private Function TestSettings() As Boolean
        On Error Resume Next
        Dim temp As Integer

        If optBuyDollars.Checked Then
            temp = CInt(txtDollars.Text)
            ' Writing the converted number back normalises the text, e.g. "007" becomes "7".
            txtDollars.Text = CStr(temp)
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
        Return True
    End Function

    Private Sub MoveIntoPlace()
        On Error Resume Next
        Const Key As String = "Location"
        Dim TempDim As String = CType(My.Computer.Registry.GetValue(RegPath, Key, ""), String)
        ' The saved location is used only when one exists and OMS.UserChanged is true; otherwise
        ' the form goes to 40,40.
        If Len(TempDim) > 0 And OMS.UserChanged = True Then
            FormDimensionsFromString(Me, TempDim)
        Else
            Me.Left = 40
            Me.Top = 40
        End If
    End Sub

    Private Sub ResetFormPosition()
        On Error Resume Next
        Me.Left = 0
        Me.Top = 0
    End Sub

    Private Sub ResizeControls()
        On Error Resume Next
        picAccount.Left = ClientSize.Width - picAccount.Width
    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        On Error Resume Next
        Select Case m.Msg
            ' WM_MenuChar is answered as ignored instead of being passed on, so the default
            ' handling of unmatched Alt key combinations does not run.
            Case WM_MenuChar
                m.Result = CType(TellWinProcIgnore, IntPtr) 'let windows know we're ignoring this event
            Case Else
                MyBase.WndProc(m)
        End Select
    End Sub

    Private Sub frm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        On Error Resume Next
        ' Clearing the flag makes the next Display do the full reload.
        BuySellSettingsSPXVisible = False
        ' The subkey is created, and its handle closed, before the location string is written.
        My.Computer.Registry.CurrentUser.CreateSubKey(RegPath.Substring("HKEY_CURRENT_USER\".Length)).Close()
        Dim TempDim As String = FormDimensionsToString(Me, False, True)
        My.Computer.Registry.SetValue(RegPath, "Location", TempDim)
    End Sub

    Private Sub frm_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        On Error Resume Next
        Select Case e.KeyChar
            ' Escape closes without saving; FormClosing still stores the position.
            Case ChrW(Keys.Escape)
                e.Handled = True
                Me.Close()
        End Select
    End Sub

    Private Sub frm_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        ' The shared ProcessKeystroke handler gets the key first. If it does not consume the key
        ' and the last key was Alt+Z, the form moves to 0,0.
        e.Handled = ProcessKeystroke(CShort(e.KeyCode), e.Shift, e.Control, e.Alt, Me)
        If e.Handled = False Then
            If LastKeyALTZ Then
                ResetFormPosition()
            End If
        End If
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd
        ResizeControls()
    End Sub

    Private Sub frm_MinMaxWindow(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
        On Error Resume Next
        If Me.WindowState <> FormWindowState.Minimized Then
            ResizeControls()
        End If
    End Sub

    ''' <summary>
    ''' Shared by the three number boxes. Backspace (8) and the digits '0'–'9' (48–57) pass through,
    ''' and any other character is swallowed. Every path sets Dirty, so typing "a" marks the form
    ''' dirty without changing the text.
    ''' </summary>
    Private Sub txtDollars_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDollars.KeyPress, txtPercent.KeyPress, txtContracts.KeyPress
        On Error Resume Next
        If Asc(e.KeyChar) <> 8 Then
            Dirty = True
            If Asc(e.KeyChar) < 48 Or Asc(e.KeyChar) > 57 Then
                e.Handled = True
            End If
        Else
            Dirty = True
        End If
    End Sub

    ''' <summary>
    ''' Invalid input leaves the form open with the failing box highlighted.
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

    Private Sub butApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butApply.Click
        On Error Resume Next
        If TestSettings() Then
            Dirty = False
            SaveSettings()
            OMS.SaveSettings()
        End If
    End Sub

    ''' <summary>
    ''' Reloading from OMS throws away the unsaved edits before the form closes.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        On Error Resume Next
        LoadSettings()
        Dirty = False
        Me.Close()
    End Sub

    Private Sub chkBuyPreview_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        On Error Resume Next
        Dirty = True
    End Sub

    ''' <summary>
    ''' One handler for all seven radio buttons. It fires both for the button that becomes checked
    ''' and for the one that is cleared.
    ''' </summary>
    Private Sub optBestOI_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optBuyContracts.CheckedChanged, optBuyPercent.CheckedChanged, optBuyDollars.CheckedChanged, optBuyMarket.CheckedChanged, optBuyMid.CheckedChanged, optBuyBid.CheckedChanged, optBuyAsk.CheckedChanged
        On Error Resume Next
        Dirty = True
    End Sub

    Private Sub picAccount_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picAccount.Click
        On Error Resume Next
        frmAccount.Display(False)
    End Sub

    ''' <summary>
    ''' Only the dark-mode event is acted on; other event types are ignored.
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
