' Shows a monitor window with the latest prices from two feeds, ticks and RTB, for the current
' stock code, and grades how fresh each feed is with a star image. RecordTick and RecordRTB add
' timestamped lines to two list boxes, each capped at MaxLBRows, but only while the shared
' AppCommon.StockDebugVisible flag is set. PaintStats runs from Display and from a timer; it reads
' the time back out of a recent line and compares it with AppCommon.MarketNow to choose an image.
' Display sets the flag and does the first-time layout; closing clears the flag and saves the
' window placement to the registry, where MoveIntoPlace reads it back. Almost every method uses On
' Error Resume Next, so runtime errors are skipped without notice.
Namespace IB_Data_Feed
Friend Class frmStockDebug
    Implements IAppEventsInterface

    ' Used for a diagnose process

    Private Const RegPath As String = "HKEY_CURRENT_USER\Software\ZalroRa\IBSelfMonitor"
    ''' <summary>
    ''' Caps the row count of both lists; Display also uses it as a pixel gap when placing
    ''' picShowData.
    ''' </summary>
    Private Const MaxLBRows As Integer = 20
    Private mstrCode As String

    ''' <summary>
    ''' The layout block runs only while the visibility flag is still False. Saved placement is
    ''' applied before Show and again after any restore from minimized.
    ''' </summary>
    Friend Overloads Sub Display(Optional ResetWindow As Boolean = False)
        On Error Resume Next
        Text = "Self Monitor"
        If Not AppCommon.StockDebugVisible Then
            ' only update on first painting
            MoveIntoPlace()
            Me.Show()
            If WindowState = FormWindowState.Minimized Then
                WindowState = FormWindowState.Normal
            End If
            MoveIntoPlace()
            picTick.Top = lblTick.Top - picTick.Height
            picTick.Left = lblTick.Left
            picRTB.Top = picTick.Top
            picRTB.Left = lblRTB.Left
            picShowData.Left = lbRTB.Left + lbRTB.Width + MaxLBRows
            picErrors.Left = picShowData.Left
            SetStatus("")
            SetStatus2("")
            SetStatusOptions("")
            ChangedStock()
        End If
        ' The flag is set only after the first-time setup, so the Record methods start adding rows
        ' from here on.
        AppCommon.StockDebugVisible = True
        If WindowState = FormWindowState.Minimized Then WindowState = FormWindowState.Normal
        BringToFront()
        If Not AppCommon.FirstMinute Then
            AppCommon.SetAppFocus(Me.Handle)
        End If

        ' Turning top-level off and on again, then calling Activate, brings the form forward.
        SetTopLevel(False)
        SetTopLevel(True)
        Me.Activate()
        PaintStats()
        ' Runs last so the fixed position replaces any placement loaded from the registry.
        If ResetWindow Then ResetFormPosition()
    End Sub

    Friend Sub ChangedStock()
        On Error Resume Next
        Dim mintconid As Integer
        mstrCode = AppCommon.CurrentStockCode
        ' An empty current code falls back to "SPY".
        If mstrCode = "" Then mstrCode = "SPY"
        Text = "Monitor - " & mstrCode
        Dim MStock As Stock = AppCommon.HM.Stocks.Item(mstrCode)
        If Not IsNothing(MStock) Then
            mintconid = MStock.StockConID
            Text = "Monitor - " & mstrCode & " " & mintconid
        End If
        ' Clearing both lists and resetting the images to image 0 keeps the previous stock's
        ' timestamps from being graded.
        lbTick.Items.Clear()
        lbRTB.Items.Clear()
        picTick.Image = imgStars.Images.Item(0)
        picRTB.Image = imgStars.Images.Item(0)
    End Sub

    Private Sub MoveIntoPlace()
        On Error Resume Next
        Const strKeyName As String = "Location"
        Dim strText As String
        strText = My.Computer.Registry.GetValue(RegPath, strKeyName, "")
        ' Len treats a missing value as zero length, so nothing is restored on first use.
        If Len(strText) > 0 Then libStrings.FormDimensionsFromString(Me, strText)
    End Sub

    Private Sub PaintStats()
        On Error Resume Next
        Dim mstrLine As String, mdatMinute As Date, mdatNow As Date, mintDPos As Integer
        If AppCommon.HawkEnabled Then
            lblStatus2.Text = AppCommon.RM.HawkCodes & "  v#" & AppCommon.RM.VersionHawkList
        Else
            lblStatus2.Text = ""
        End If
        ' The tick grade reads the fifth-from-last line, so it needs more than five rows.
        If lbTick.Items.Count > 5 Then
            mstrLine = lbTick.Items.Item(lbTick.Items.Count - 5)
            ' Lines are built as time, three spaces, then price. For "10:31:07 AM   412.50" the
            ' double space is found at 12, so "10:31:07 AM" is parsed and combined with today's
            ' market date.
            mintDPos = InStr(5, mstrLine, "  ")
            If mintDPos > 0 Then
                mdatMinute = CDate("#" & Mid$(mstrLine, 1, mintDPos - 1) & "#")
                mdatNow = AppCommon.MarketNow.Date + mdatMinute.TimeOfDay
                ' Lag in seconds picks the image: under 5 gives 4, 5 to 9 gives 3, 10 to 20 gives
                ' 2, over 20 gives 1. A stamp of 10:31:07 against 10:31:15 is 8, so image 3. A
                ' negative lag falls under 5.
                Select Case DateAndTime.DateDiff(DateInterval.Second, mdatNow, AppCommon.MarketNow)
                    Case Is < 5
                        picTick.Image = imgStars.Images.Item(4)
                    Case Is < 10
                        picTick.Image = imgStars.Images.Item(3)
                    Case Is > 20
                        picTick.Image = imgStars.Images.Item(1)
                    Case Else
                        picTick.Image = imgStars.Images.Item(2)
                End Select
            End If
        End If

        If lbRTB.Items.Count > 1 Then
            mstrLine = lbRTB.Items.Item(lbRTB.Items.Count - 1)
            mintDPos = InStr(5, mstrLine, "  ")
            If mintDPos > 0 Then
                mdatMinute = CDate("#" & Mid$(mstrLine, 1, mintDPos - 1) & "#")
                mdatNow = AppCommon.MarketNow.Date + mdatMinute.TimeOfDay
                ' The RTB grade uses the newest line: under 6 gives 4, over 15 gives 1, anything
                ' else gives 2.
                Select Case DateAndTime.DateDiff(DateInterval.Second, mdatNow, AppCommon.MarketNow)
                    Case Is < 6
                        picRTB.Image = imgStars.Images.Item(4)
                    Case Is > 15
                        picRTB.Image = imgStars.Images.Item(1)
                    Case Else
                        picRTB.Image = imgStars.Images.Item(2)
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stamped with MarketNow when the call is made, not with a feed time, and dropped while the
    ''' window is closed.
    ''' </summary>
    Friend Sub RecordRTB(Price As Single)
        On Error Resume Next
        Dim mstr As String
        If Not AppCommon.StockDebugVisible Then Exit Sub
        mstr = FormatDateTime(AppCommon.MarketNow, DateFormat.LongTime) & "   " & FormatNumber(Price, 2)
        lbRTB.BeginUpdate()
        lbRTB.Items.Add(mstr)
        ' Removing the oldest row keeps the list at MaxLBRows entries.
        If lbRTB.Items.Count > MaxLBRows Then
            lbRTB.Items.RemoveAt(0)
        End If
        lbRTB.EndUpdate()
        tsRTB.Text = AppCommon.MarketNow.ToShortTimeString
    End Sub

    ''' <summary>
    ''' Stamped with the caller's mTime, so the tick grade measures the feed's own time against the
    ''' market clock.
    ''' </summary>
    Friend Sub RecordTick(Price As Single, mTime As Date)
        On Error Resume Next
        Dim mstr As String
        If Not AppCommon.StockDebugVisible Then Exit Sub
        mstr = FormatDateTime(mTime, DateFormat.LongTime) & "   " & FormatNumber(Price, 2)
        lbTick.BeginUpdate()
        lbTick.Items.Add(mstr)
        If lbTick.Items.Count > MaxLBRows Then lbTick.Items.RemoveAt(0)
        lbTick.EndUpdate()
        tsTick.Text = mTime.ToShortTimeString
    End Sub

    Private Sub ResetFormPosition() 'handles the ALT-Z keyboard command
        On Error Resume Next
        Left = 0 : Top = 200
        Height = 400 : Width = 300
    End Sub
    Private Sub ResizeControls()
        On Error Resume Next
        ' Lists are sized to 21 rows, one more than the cap.
        lbTick.Height = lbTick.ItemHeight * 21
        lbRTB.Height = lbRTB.ItemHeight * 21
        ' picErrors sits just above the status strip, and picShowData sits above picErrors.
        picErrors.Top = Me.ClientSize.Height - picErrors.Height - StatusStrip1.Height
        picShowData.Top = picErrors.Top - picErrors.Height - 2
        lblStatusOptions.Top = lbTick.Top + lbTick.Height + 2
    End Sub
    ' Following routines used for status text
    Friend Sub SetStatus(vstrMessage As String)
        On Error Resume Next
        tsLabel.Text = vstrMessage
    End Sub

    Friend Sub SetStatus2(vstrMessage As String)
        On Error Resume Next
        lblStatus2.Text = vstrMessage
    End Sub

    Friend Sub SetStatusOptions(vstrMessage As String)
        On Error Resume Next
        lblStatusOptions.Text = vstrMessage
    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        On Error Resume Next
        ' WM_MenuChar is answered with TellWinProcIgnore instead of default handling; every other
        ' message goes to the base form.
        Select Case m.Msg
            Case WM_MenuChar
                m.Result = AppCommon.TellWinProcIgnore ' Can intercept messages here
            Case Else
                MyBase.WndProc(m)
        End Select
    End Sub

    Private Sub frm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        On Error Resume Next
        ' Clearing the flag first stops RecordTick and RecordRTB from writing to a closing form.
        AppCommon.StockDebugVisible = False
        ' set registry last to survive error
        My.Computer.Registry.CurrentUser.CreateSubKey(RegPath.Substring("HKEY_CURRENT_USER\".Length)).Close()
        Dim strText As String = libStrings.FormDimensionsToString(Me, False, False)
        My.Computer.Registry.SetValue(RegPath, "Location", strText)

    End Sub
    Private Sub frm_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        ' The shared keystroke handler gets first chance; the fixed-position shortcut is checked
        ' only when it declines the key.
        e.Handled = AppCommon.ProcessKeystroke(e.KeyCode, e.Shift, e.Control, e.Alt, Me)
        If Not e.Handled Then
            If AppCommon.LastKeyALTZ Then ResetFormPosition()
        End If
    End Sub
    Private Sub frm_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
        ResizeControls()
    End Sub
    Private Sub frm_MinMaxWindow(sender As Object, e As EventArgs) Handles Me.SizeChanged
        On Error Resume Next
        ' A minimized window is skipped so controls are not laid out against an empty client area.
        If WindowState <> FormWindowState.Minimized Then
            ResizeControls()
        End If
    End Sub
    Private Sub picErrors_Click(sender As Object, e As EventArgs) Handles picErrors.Click
        On Error Resume Next
        frmIBErrors.Display(False)
    End Sub

    Private Sub picShowData_Click(sender As Object, e As EventArgs) Handles picShowData.Click
        On Error Resume Next
        frmShowData.Display()
        frmDebugSnap.Display(False)
    End Sub

    Private Sub tmrPaint_Tick(sender As Object, e As EventArgs) Handles tmrPaint.Tick
        On Error Resume Next
        ' The timer regrades both feeds even when no new prices arrive, so the images drop as the
        ' lag grows.
        PaintStats()
    End Sub

    Private Sub ShowDataFeedViewToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ShowDataFeedViewToolStripMenuItem.Click
        On Error Resume Next
        frmShowData.Display()
        frmDebugSnap.Display(False)
    End Sub

    Private Sub ShowFeedErrorsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ShowFeedErrorsToolStripMenuItem.Click
        On Error Resume Next
        frmIBErrors.Display(False)
    End Sub

    Public Sub AppFormEvent(eType As FormEventTypes) Implements IAppEventsInterface.AppFormEvent
    End Sub
End Class
End Namespace
