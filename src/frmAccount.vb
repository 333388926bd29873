' Shows a small window with the account IDs, alias and available cash, plus a checkbox that
' switches advisor-account mode. Display restores the saved position from the registry, applies
' the current colours, raises the form and paints it. Closing clears AppCommon.AccountsVisible and
' writes the position back under RegPath. PaintAccount either paints at once or arms tmrPaint,
' whose tick paints once and stops.
Namespace IB_Data_Feed
Friend Class frmAccount : Implements IAppEventsInterface
	Const RegPath As String = "HKEY_CURRENT_USER\Software\ZalroRa\IBAccount"
	''' <summary>
	''' Does nothing unless AppCommon.AccessAccount is set. Positioning, colouring and showing run
	''' only while AccountsVisible is False; later calls just refresh the checkbox, raise the window
	''' and repaint. MoveIntoPlace runs again after Show and un-minimizing, so the saved location is
	''' applied to the visible, normal window.
	''' </summary>
	Friend Sub Display(Optional ResetWindow As Boolean = False)
		On Error Resume Next	
		If AppCommon.AccessAccount = False Then Return
		If AppCommon.AccountsVisible = False Then
			MoveIntoPlace() 
			FixDarkMode() 
			Me.Show()
			If Me.WindowState = FormWindowState.Minimized Then Me.WindowState = FormWindowState.Normal
			MoveIntoPlace() 
			lblAccount.Left = lblAccountLabel.Left + lblAccountLabel.Width + 3
			lblCash.Left = lblCashLabel.Left + lblCashLabel.Width + 3
			lblCash.Top = lblCashLabel.Top
		End If
		AppCommon.AccountsVisible = True
		chkAdvisor.Checked = AppCommon.OMS.AdvisorAccount		 
		If Me.WindowState = FormWindowState.Minimized Then Me.WindowState = FormWindowState.Normal
		Me.BringToFront() 
		If AppCommon.FirstMinute = False Then AppCommon.SetAppFocus(Me.Handle) 
		Me.SetTopLevel(False)
		Me.SetTopLevel(True)
		Me.Activate()
		Call PaintAccount(True)
		' This runs after painting, so a reset puts the window at 0,0 regardless of the saved
		' location.
		If ResetWindow Then Call ResetFormPosition()
    End Sub
	Private Sub FixDarkMode()
		On Error Resume Next
		Me.ForeColor = AppCommon.MyForeColor
		Me.BackColor = AppCommon.MyBackColor
		chkAdvisor.ForeColor = AppCommon.MyForeColor
		lblAccount.ForeColor = AppCommon.MyForeColor
		lblAccountLabel.ForeColor = AppCommon.MyForeColor
		lblCash.ForeColor = AppCommon.MyForeColor
		lblCashLabel.ForeColor = AppCommon.MyForeColor
    End Sub

	Private Sub MoveIntoPlace()
		On Error Resume Next
		Dim Key As String
		Dim v As String
		Key = "Location" 
		v = CStr(My.Computer.Registry.GetValue(RegPath, Key, ""))
		' When no location has been saved, the form keeps its current placement.
		If Len(v) > 0 Then 
			FormDimensionsFromString(Me, v) 
		End If
    End Sub	
	''' <summary>
	''' Without ForcePaint the paint is deferred to tmrPaint, so several calls before its next tick
	''' collapse into one repaint.
	''' </summary>
	Friend Sub PaintAccount(Optional ByVal ForcePaint As Boolean = False)
		On Error Resume Next	 
		If ForcePaint = False Then 
			tmrPaint.Enabled = True
		Else
			lblAccount.Text = AppCommon.IBAM.AccountIDS & " " & AppCommon.AccountAlias 
			lblCash.Text = FormatNumber(AppCommon.LastCashAvailable, 2) & " " & AppCommon.LastCashCurrency		 
			' During the first three minutes a zero cash figure gets a placeholder in lblTime
			' instead of a timestamp.
			If AppCommon.MinutesSinceStart < 3 And AppCommon.LastCashAvailable = 0 Then
				lblTime.Text = "Information will be here later."
			Else
				lblTime.Text = "Last Update " & FormatDateTime(Now(), DateFormat.LongTime)
			End If
		End If
	End Sub 
    Private Sub ResetFormPosition()
		On Error Resume Next
		Me.Left = 0
		Me.Top = 0
	End Sub
    Private Sub chkAdvisor_Click(sender As Object, e As EventArgs) Handles chkAdvisor.Click
        On Error Resume Next

        ' The setting is saved immediately. The positions and open-orders windows are told only
        ' when they are open.
        AppCommon.OMS.AdvisorAccount = chkAdvisor.Checked
        AppCommon.OMS.SaveSettings()
        If AppCommon.PositionsVisible = True Then
            frmPositions.AdvisorChanged()
        End If
        If AppCommon.OpenOrdersVisible = True Then
            frmOpenOrders.AdvisorChanged()
        End If
    End Sub
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        On Error Resume Next

        Select Case m.Msg
            ' WM_MENUCHAR is what Windows sends when Alt plus a key matches no menu.
            ' Answering it here skips the default handling, which beeps.
            Case WM_MenuChar
                m.Result = AppCommon.TellWinProcIgnore
            Case Else
                MyBase.WndProc(m)
        End Select
    End Sub
    Private Sub frm_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        On Error Resume Next

        AppCommon.AccountsVisible = False
        ' Creates the key if it is absent, or opens it otherwise, and closes the handle before
        ' SetValue writes to it.
        My.Computer.Registry.CurrentUser.CreateSubKey(RegPath.Substring("HKEY_CURRENT_USER\".Length)).Close()
        ' Saves only Left and Top for a normal window. A minimized or maximized window is saved as
        ' "0 0 0 0 state", since non-normal windows are not restored first.
        Dim v As String = FormDimensionsToString(Me, False, True)
        My.Computer.Registry.SetValue(RegPath, "Location", v)
    End Sub
    Private Sub frm_KeyUp(Sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        On Error Resume Next
        e.Handled = AppCommon.ProcessKeystroke(e.KeyCode, e.Shift, e.Control, e.Alt, Me)
        If e.Handled = False Then
            If AppCommon.LastKeyALTZ Then
                ResetFormPosition()
            End If
        End If
    End Sub
    Private Sub tmrPaint_Tick(sender As Object, e As EventArgs) Handles tmrPaint.Tick
        On Error Resume Next

        ' The timer is disabled first so that each arming produces exactly one repaint.
        tmrPaint.Enabled = False
        Call PaintAccount(True)
    End Sub
    Public Sub AppFormEvent(eType As FormEventTypes) Implements IAppEventsInterface.AppFormEvent
        Select Case eType
            Case FormEventTypes.feDarkMode
                FixDarkMode()
        End Select
    End Sub

End Class
End Namespace
