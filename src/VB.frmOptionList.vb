' Shows the option codes for the current stock in a grid. Strikes are the rows, highest at the
' top, and each expiry block has a call column and a put column, filled from a small list that
' AppCommon.OLM builds around the last price. Display sets the form up once and then calls
' ChangedStock, which finds a price, fetches the list and calls PaintList. The repaint timer calls
' either PaintList or ChangedStock, depending on whether the list it holds still matches the
' current code. Clicking a cell passes its code to AppCommon.OSM, and closing the form writes its
' place and column widths back to the registry.
Option Explicit On
Imports System.ComponentModel

Namespace IB_Data_Feed
Friend Class frmOptionList
    Implements IAppEventsInterface

    ''' <summary>
    ''' Stock code on show. ChangedStock and PaintList replace an empty value with "SPY", but
    ''' Display can set it to an empty AppCommon.CurrentStockCode first.
    ''' </summary>
    Dim mstrCode As String
    ''' <summary>
    ''' Bold copy of the grid cell font, made in Display before anything is painted, and set on
    ''' option cells whose VolumeToday is over 500.
    ''' </summary>
    Private fBold As Font
    ''' <summary>
    ''' Narrowed option list for mstrCode. It is Nothing when there is no usable price or OLM has no
    ''' list for the code, and then PaintList clears the grid and shows the empty title.
    ''' </summary>
    Private OLSmall As OptionList

    ''' <summary>
    ''' Taken from AppCommon on the first ChangedStock call, copied to frmOptionQuad, and released
    ''' in frmOptionList_Closing.
    ''' </summary>
    Friend rTM As StockTickManager
    Friend rBM As StockBarManager

    Friend MaxUpDown As Integer

    ''' <summary>
    ''' Price last written to the label; ChangedStock zeroes it so that the next LastPriceChanged
    ''' call writes the label again.
    ''' </summary>
    Private msngLastPrice As Single

    Private Const RegPath As String = "HKEY_CURRENT_USER\Software\ZalroRa\IBOptionList"
    ''' <summary>
    ''' Passed to GetSmallList, and also caps painted expiry blocks at indices 0 to 6, because
    ''' PaintList stops when the block index reaches UpDownToShow - 1.
    ''' </summary>
    Private Const UpDownToShow As Integer = 8

    ''' <summary>
    ''' The setup block runs only while AppCommon.OptionListVisible is False, so later calls just
    ''' refresh the stock and bring the window forward; ResetWindow moves it to the default place as
    ''' the last step.
    ''' </summary>
    Friend Sub Display(ResetWindow As Boolean)

        On Error Resume Next

        If AppCommon.OptionListVisible = False Then

            ' MoveIntoPlace runs here and again after the window is shown and restored from
            ' minimized, so the stored place lands on the visible, normal-state window.
            MoveIntoPlace()
            Me.Show()
            If Me.WindowState = FormWindowState.Minimized Then Me.WindowState = FormWindowState.Normal
            MoveIntoPlace()

            InitControls()
            ResizeControls()

            fBold = New Font(grd.DefaultCellStyle.Font, FontStyle.Bold)

            StampCountChanged()
            ' The first display finds rTM empty, so ChangedStock below only captures the managers
            ' and does not paint; the tick of this timer calls ChangedStock again, and that call
            ' paints.
            RequestRepaintSoon()

            mstrCode = AppCommon.CurrentStockCode
            ' Set only after setup completes; frm_FormClosing sets it back to False so the next
            ' Display rebuilds the form.
            AppCommon.OptionListVisible = True

        End If

        If WindowState = FormWindowState.Minimized Then WindowState = FormWindowState.Normal
        ChangedStock()
        BringToFront()
        ' Focus is taken only when AppCommon.FirstMinute is False.
        If AppCommon.FirstMinute = False Then AppCommon.SetAppFocus(Handle)
        SetTopLevel(False)
        SetTopLevel(True)

        Me.Activate()

        If ResetWindow Then ResetFormPosition()

    End Sub

    ''' <summary>
    ''' Uses the tick price, or falls back to the bar price when the tick price is under 0.01. A
    ''' price of exactly 0.01 triggers neither the fallback nor the list fetch. For example, a tick
    ''' price of 0 with a bar price of 412.5 calls GetSmallList(code, 412.5, 8).
    ''' </summary>
    Friend Sub ChangedStock()

        On Error Resume Next

        ' The first call after the managers are empty only stores them, so nothing is painted
        ' until the next call.
        If rTM Is Nothing Then
            rTM = AppCommon.TM
            rBM = AppCommon.BM
            Exit Sub
        End If

        mstrCode = AppCommon.CurrentStockCode
        If mstrCode = "" Then mstrCode = "SPY"
        msngLastPrice = 0
        ' The label shows only the code until LastPriceChanged appends the price.
        lblStockPrice.Text = mstrCode

        Dim sngPrice As Single = rTM.LastTickPrice(mstrCode)

        If sngPrice < CDec(0.01) Then sngPrice = rBM.LastRTBPrice(mstrCode)

        If sngPrice > CDec(0.01) Then
            If AppCommon.OLM.OptionLists.Contains(mstrCode) Then
                OLSmall = AppCommon.OLM.GetSmallList(mstrCode, sngPrice, UpDownToShow)
            Else
                OLSmall = Nothing
            End If
        Else
            OLSmall = Nothing
        End If

        PaintList()
        MakeCurrentPriceRowViewable()

    End Sub

    ''' <summary>
    ''' Option summary notices for codes other than the one on show are ignored.
    ''' </summary>
    Friend Sub ChangedOptionSummary(vstrStockCode As String)

        On Error Resume Next

        If vstrStockCode <> mstrCode Then Exit Sub

        ChangedStock()

    End Sub

    ''' <summary>
    ''' Applies AppCommon's colours; it is called from InitControls and again whenever a feDarkMode
    ''' event arrives. Both themes set alternating row colours and a bold header font.
    ''' </summary>
    Private Sub FixDarkMode()
        On Error Resume Next
        lblStockPrice.ForeColor = AppCommon.PriceColor
        Me.ForeColor = AppCommon.MyForeColor
        Me.BackColor = AppCommon.MyBackColor

        With grd
            .ForeColor = Me.ForeColor
            .DefaultCellStyle.SelectionBackColor = Me.BackColor
            .DefaultCellStyle.SelectionForeColor = Me.ForeColor
            .RowHeadersDefaultCellStyle.SelectionBackColor = Color.Empty

            If AppCommon.DarkMode Then
                .RowsDefaultCellStyle.BackColor = Color.Black
                .AlternatingRowsDefaultCellStyle.BackColor = Color.FromArgb(20, 20, 20)
                .EnableHeadersVisualStyles = False
                .ColumnHeadersDefaultCellStyle.ForeColor = Color.White
                .ColumnHeadersDefaultCellStyle.BackColor = Color.Black
                .ColumnHeadersDefaultCellStyle.Font = New Font(grd.Font, FontStyle.Bold)
            Else
                .RowsDefaultCellStyle.BackColor = Color.LightGray
                .AlternatingRowsDefaultCellStyle.BackColor = SystemColors.Control
                .EnableHeadersVisualStyles = True
                .ColumnHeadersDefaultCellStyle.ForeColor = Me.ForeColor
                .ColumnHeadersDefaultCellStyle.BackColor = Me.BackColor
                .ColumnHeadersDefaultCellStyle.Font = New Font(grd.Font, FontStyle.Bold)
            End If

            .BackgroundColor = Me.BackColor
        End With

    End Sub

    ''' <summary>
    ''' Columns are made unsortable and fixed-width, so row order stays the strike order that
    ''' PaintList writes and that MakeCurrentPriceRowViewable scans. It then restores widths from
    ''' the values Col0, Col1 and so on that frm_FormClosing saved.
    ''' </summary>
    Private Sub InitControls()

        On Error Resume Next

        With grd

            For Each ocCol As DataGridViewColumn In .Columns
                ocCol.SortMode = DataGridViewColumnSortMode.NotSortable
                ocCol.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            Next

        End With

        grd.Rows.Clear()
        grd.RowCount = 0
        grd.MultiSelect = False

        grd.Top = 18
        grd.Left = 0

        picQuad.Top = 0
        picLighthouse.Top = 0

        FixDarkMode()

        lblStockPrice.Font = New Font(lblStockPrice.Font, FontStyle.Bold)

        Dim sRval As Object
        Dim iColLen, iCol As Integer
        Dim str As String

        For iCol = 0 To grd.Columns.Count
            sRval = My.Computer.Registry.GetValue(RegPath, "Col" & iCol.ToString, "")
            str = sRval
            If Len(str) > 0 Then
                ' Values that are not integers are ignored; a stored width below MinColWidth is
                ' raised to MinColWidth.
                If Integer.TryParse(str, iColLen) Then
                    If iColLen >= MinColWidth Then
                        grd.Columns(iCol).Width = iColLen
                    Else
                        grd.Columns(iCol).Width = MinColWidth
                    End If
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Returns the current price, using the same tick-then-bar fallback, and rewrites the label
    ''' only when the price is over 0.01 and differs from msngLastPrice. Two decimals with no
    ''' grouping turn 1234.5 into "SPY $1234.50".
    ''' </summary>
    Friend Function LastPriceChanged() As Single
        On Error Resume Next

        LastPriceChanged = rTM.LastTickPrice(mstrCode)

        If LastPriceChanged < CDec(0.01) Then LastPriceChanged = rBM.LastRTBPrice(mstrCode)

        If LastPriceChanged > CDec(0.01) Then
            If msngLastPrice <> LastPriceChanged Then
                lblStockPrice.Text = mstrCode & " $" & FormatNumber(LastPriceChanged, 2, TriState.False, TriState.False, TriState.False)
                msngLastPrice = LastPriceChanged
            End If
        End If

    End Function

    ''' <summary>
    ''' Rows run from the highest strike down, so scanning from the bottom row up finds the lowest
    ''' strike above the price. With strikes 420, 415, 410 and 405 in rows 0 to 3 and a price of
    ''' 412, the loop stops at row 1, making row 0 current and then row 1. This runs only when the
    ''' grid has more than five rows.
    ''' </summary>
    Private Sub MakeCurrentPriceRowViewable()
        On Error Resume Next

        Dim fdc As DataGridViewCell = grd.FirstDisplayedCell
        If fdc Is Nothing Then Exit Sub

        Dim iFirstDisplayedRow As Integer = fdc.RowIndex

        If grd.RowCount > 5 Then

            Dim sngPrice As Single = rTM.LastTickPrice(mstrCode)

            If sngPrice < CDec(0.01) Then sngPrice = rBM.LastRTBPrice(mstrCode)

            If sngPrice > CDec(0.01) Then

                For n = grd.RowCount - 1 To 0 Step -1
                    Dim sngRowPrice As Single = grd.Rows(n).Cells(0).Value
                    If sngRowPrice > sngPrice Then
                        If n > 0 Then
                            grd.CurrentCell = grd.Rows(n - 1).Cells(0)
                        End If
                        grd.CurrentCell = grd.Rows(n).Cells(0)
                        Exit For
                    End If
                Next

            End If

        End If

    End Sub

    ''' <summary>
    ''' Applies the stored "Location" string through FormDimensionsFromString; with none stored it
    ''' uses the same 0, 0, 300 by 600 default as ResetFormPosition.
    ''' </summary>
    Private Sub MoveIntoPlace()
        On Error Resume Next
        Dim str As String
        Dim sRval As Object
        Dim sKey As String

        sKey = "Location"
        sRval = My.Computer.Registry.GetValue(RegPath, sKey, "")
        str = sRval
        If Len(str) > 0 Then
            FormDimensionsFromString(Me, str)
        Else
            Me.Left = 0
            Me.Top = 0
            Me.Width = 300
            Me.Height = 600
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds every row from OLSmall. Sorted strike index i goes to row Count-1-i, so with 5
    ''' strikes index 0 lands in row 4. Block k uses column 2k+1 for calls and 2k+2 for puts, so
    ''' block 2 fills columns 5 and 6. When bRepaint is True, the first displayed row is saved
    ''' before clearing and restored afterwards, so a timed repaint keeps the scroll position.
    ''' </summary>
    Private Sub PaintList(
            Optional ByVal bRepaint As Boolean = False)

        On Error Resume Next

        Dim str As String = mstrCode
        Dim iRow, iRowCount, iOLCount As Integer
        Dim fdc As DataGridViewCell
        Dim iFirstDisplayedRow As Integer

        If str = "" Then
            str = "SPY"
            mstrCode = str
        End If

        Dim iCurrentBlock As Integer
        Dim iLastBlock As Integer
        Dim iColInd As Integer
        Dim oc As OptionInfo

        If Not OLSmall Is Nothing Then
            Me.Text = "Option List for " & str

            If bRepaint Then
                fdc = grd.FirstDisplayedCell
                If Not fdc Is Nothing Then iFirstDisplayedRow = fdc.RowIndex
            End If

            grd.SuspendLayout()
            grd.Rows.Clear()
            grd.RowCount = 0
            ' This is the reversal base: row = iRowCount - sorted index. Options are placed with
            ' the same formula through StrikeIndex of their StrikeString.
            iRowCount = OLSmall.SortedStrikes.Count - 1

            With OLSmall
                If .SortedStrikes.Count > 0 Then

                    grd.RowCount = .SortedStrikes.Count

                    If grd.RowCount > 0 Then

                        For iRow = 0 To .SortedStrikes.Count - 1
                            grd.Rows(iRowCount - iRow).Cells(0).Value = .SortedStrikes.Values(iRow)
                        Next
                        grd.Columns(0).Visible = True

                        iLastBlock = 0
                        For iCurrentBlock = 0 To .MaxBlocks - 1

                            ' With UpDownToShow at 8, blocks 0 to 6 are painted at most.
                            If iCurrentBlock >= UpDownToShow - 1 Then Exit For

                            iColInd = iCurrentBlock * 2 + 1

                            grd.Columns(iColInd).HeaderText = "Call " & .ExpiryBlocks(iCurrentBlock).ToShortDateString
                            If .Calls(iCurrentBlock).Count > 0 Then
                                For Each oc In .Calls(iCurrentBlock)
                                    str = oc.StrikeString
                                    iRow = .StrikeIndex(str)
                                    iOLCount = iRowCount - iRow
                                    grd.Rows(iOLCount).Cells(iColInd).Value = oc.OptCode
                                    If oc.VolumeToday > 500 Then grd.Rows(iOLCount).Cells(iColInd).Style.Font = fBold
                                Next
                                grd.Columns(iColInd).Visible = True
                            Else
                                ' A side with no options in a block hides its column instead of
                                ' leaving it blank.
                                grd.Columns(iColInd).Visible = False
                            End If

                            iColInd = iCurrentBlock * 2 + 2
                            grd.Columns(iColInd).HeaderText = "Put " & .ExpiryBlocks(iCurrentBlock).ToShortDateString
                            If .Puts(iCurrentBlock).Count > 0 Then
                                For Each oc In .Puts(iCurrentBlock)
                                    str = oc.StrikeString
                                    iRow = .StrikeIndex(str)
                                    iOLCount = iRowCount - iRow
                                    grd.Rows(iOLCount).Cells(iColInd).Value = oc.OptCode
                                    If oc.VolumeToday > 500 Then grd.Rows(iOLCount).Cells(iColInd).Style.Font = fBold
                                Next
                                grd.Columns(iColInd).Visible = True
                            Else
                                grd.Columns(iColInd).Visible = False
                            End If

                            iLastBlock = iCurrentBlock
                        Next iCurrentBlock

                        ' Hides the pairs of any blocks after the last one painted, up to block 7,
                        ' which is columns 15 and 16.
                        For iCurrentBlock = iLastBlock + 1 To 7
                            iColInd = iCurrentBlock * 2 + 1
                            grd.Columns(iColInd).Visible = False
                            iColInd = iCurrentBlock * 2 + 2
                            grd.Columns(iColInd).Visible = False
                        Next iCurrentBlock

                    End If

                    If bRepaint Then
                        fdc = grd.FirstDisplayedCell
                        ' Restores the row saved before Rows.Clear, so the view does not jump to
                        ' the top on each repaint.
                        If Not fdc Is Nothing Then grd.FirstDisplayedCell = grd.Rows(iFirstDisplayedRow).Cells(0)
                    End If

                Else
                    Me.Text = "Option List (empty)"
                End If
                grd.ResumeLayout()
            End With
        Else
            Me.Text = "Option List (empty)"
            grd.RowCount = 0
            grd.Rows.Clear()
        End If

    End Sub

    ''' <summary>
    ''' Turning the timer off and on restarts its interval, so requests made in quick succession
    ''' lead to a single tick.
    ''' </summary>
    Friend Sub RequestRepaintSoon()
        tmrRepaint.Enabled = False
        tmrRepaint.Enabled = True
    End Sub

    Private Sub ResetFormPosition()

        On Error Resume Next

        Me.WindowState = FormWindowState.Normal

        Me.Left = 0
        Me.Top = 0
        Me.Width = 300
        Me.Height = 600

        ResizeControls()

    End Sub

    ''' <summary>
    ''' The grid fills the client area below a 20-pixel strip, which overrides the 18 set in
    ''' InitControls because Display calls this method afterwards. picQuad sits 4 pixels from the
    ''' right edge and picLighthouse 2 pixels to its left.
    ''' </summary>
    Private Sub ResizeControls()

        On Error Resume Next

        grd.Top = 20
        grd.Height = Me.ClientSize.Height - grd.Top
        grd.Width = Me.ClientSize.Width

        picQuad.Left = grd.Width - picQuad.Width - 4
        picLighthouse.Left = picQuad.Left - picLighthouse.Width - 2

    End Sub

    Friend Sub StampCountChanged()
        On Error Resume Next
        ' Shown when any of the three counts is above zero.
        picLighthouse.Visible = (AppCommon.OptionXCount + AppCommon.BuyConfirmCount + AppCommon.CloseConfirmCount) > 0
    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        On Error Resume Next
        Select Case m.Msg
            ' WM_MENUCHAR is answered with AppCommon.TellWinProcIgnore instead of
            ' default processing.
            Case WM_MenuChar
                m.Result = AppCommon.TellWinProcIgnore

            Case Else
                MyBase.WndProc(m)
        End Select
    End Sub

    ''' <summary>
    ''' CreateSubKey takes the path after the "HKEY_CURRENT_USER\" prefix and creates the key before
    ''' the SetValue calls. Widths below MinColWidth are not written, so the value saved earlier
    ''' stays. The column counter covers every column, matching the ColN names that InitControls
    ''' reads.
    ''' </summary>
    Private Sub frm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        On Error Resume Next

        Dim str As String
        Dim sKey, sCol, sVal As String

        AppCommon.OptionListVisible = False

        My.Computer.Registry.CurrentUser.CreateSubKey(RegPath.Substring("HKEY_CURRENT_USER\".Length)).Close()

        str = FormDimensionsToString(Me, False, False)
        sKey = "Location"
        My.Computer.Registry.SetValue(RegPath, sKey, str)

        Dim iCurrentCol As Integer = 0
        Dim iColLen As Integer

        For Each colGrid As DataGridViewColumn In Me.grd.Columns
            iColLen = colGrid.Width
            sVal = iColLen.ToString

            If iColLen >= MinColWidth Then
                sCol = "Col" & iCurrentCol.ToString
                My.Computer.Registry.SetValue(RegPath, sCol, sVal)
            End If

            iCurrentCol += 1
        Next

    End Sub

    Private Sub frm_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        e.Handled = AppCommon.ProcessKeystroke(e.KeyCode, e.Shift, e.Control, e.Alt, Me)
        ' ALT+Z resets the window only when ProcessKeystroke left the key unhandled.
        If e.Handled = False AndAlso AppCommon.LastKeyALTZ Then
            ResetFormPosition()
        End If
    End Sub

    Private Sub frm_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
        ResizeControls()
    End Sub

    Private Sub frm_MinMaxWindow(sender As Object, e As EventArgs) Handles Me.SizeChanged
        ' Skipped while minimized, so the grid is not sized against the minimized window's client
        ' area.
        If Me.WindowState <> FormWindowState.Minimized Then
            ResizeControls()
        End If
    End Sub

    Private Sub grd_CellMouseDown(sender As Object, e As DataGridViewCellMouseEventArgs) Handles grd.CellMouseDown

        On Error Resume Next

        Dim blnResetWindow As Boolean = False
        Dim str As String

        ' Column 0 holds strikes and row -1 is the header, so only option cells start an action.
        ' The cell text is the option code passed to OSM, and Shift is forwarded to
        ' StartBuyConfirm.
        If e.ColumnIndex > 0 Then
            If e.RowIndex >= 0 Then
                str = grd.Rows(e.RowIndex).Cells(e.ColumnIndex).Value.ToString
                If Len(str) > 0 Then
                    If Len(str) > 0 Then

                        ' Right-click resets the window's place and Ctrl opens the analysis window
                        ' instead of the buy confirmation.
                        If e.Button = MouseButtons.Right Then
                            blnResetWindow = True
                        End If

                        If Not My.Computer.Keyboard.CtrlKeyDown Then
                            AppCommon.OSM.StartBuyConfirm(str, mstrCode, blnResetWindow, My.Computer.Keyboard.ShiftKeyDown, True, "")
                        Else
                            AppCommon.OSM.StartOptionX(str, mstrCode, blnResetWindow)
                        End If

                    End If
                End If
            End If
        End If


    End Sub

    Private Sub picLighthouse_Click(sender As Object, e As EventArgs) Handles picLighthouse.Click
        On Error Resume Next

        ' Each of the open orders and positions windows that is visible gets its SetFocus call
        ' with False before OSM shows all stamps.
        If AppCommon.OpenOrdersVisible Then
            AppCommon.SetFocusOpenOrders(False)
        End If

        If AppCommon.PositionsVisible Then
            AppCommon.SetFocusPositions(False)
        End If

        AppCommon.OSM.ShowAllStamps()

    End Sub

    ''' <summary>
    ''' The timer is turned off only after a list matching mstrCode is painted. Otherwise each tick
    ''' calls ChangedStock again, which retries until a price and a list are available.
    ''' </summary>
    Private Sub tmrRepaint_Tick(sender As Object, e As EventArgs) Handles tmrRepaint.Tick
        On Error Resume Next
        If Not OLSmall Is Nothing Then
            If OLSmall.StockCode = mstrCode Then
                tmrRepaint.Enabled = False
                PaintList(True)
            Else
                ChangedStock()
            End If
        Else
            ChangedStock()
        End If
    End Sub

    ''' <summary>
    ''' A right button opens frmOptionQuad at its default place. It gets the managers after Display,
    ''' and any error is swallowed.
    ''' </summary>
    Private Sub picQuad_MouseUp(sender As Object, e As MouseEventArgs) Handles picQuad.MouseUp

        Dim blnResetWindow As Boolean
        If e.Button = MouseButtons.Right Then blnResetWindow = True

        Try
            With frmOptionQuad
                .Display(blnResetWindow)
                .rTM = Me.rTM
                .rBM = Me.rBM
            End With

        Catch ex As Exception
        End Try

    End Sub

    Private Sub frmOptionList_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        On Error Resume Next
        ' Once these are released, the next ChangedStock call captures them again and returns
        ' without painting.
        rBM = Nothing
        rTM = Nothing
    End Sub

    Public Sub AppFormEvent(eType As FormEventTypes) Implements IAppEventsInterface.AppFormEvent
        ' Only the dark-mode event is handled; other event types are ignored.
        If eType = FormEventTypes.feDarkMode Then
            FixDarkMode()
        End If
    End Sub

End Class
End Namespace
