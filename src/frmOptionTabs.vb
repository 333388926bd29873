' Shows a window listing option contracts for the current stock symbol, with one tab per expiry
' block (at most seven) and a grid whose rows pair a call and a put at one strike. Display
' restores the saved window bounds and column widths from the registry. ChangedStock then takes
' the underlying price from the tick manager, or the bar manager as a fallback, and asks OLM for a
' short list around that price. It rebuilds the tabs and calls PaintList, which fills the grid and
' subscribes the chosen block's contracts through OSM. tmrSecond then calls UpdateOptions to copy
' prices, volume and delta from OSM's items into the grid, using sngLastCallPrices and
' sngLastPutPrices as per-row memory of the previous price. Bounds and widths are written back on
' close, while the tab picked for each symbol lives in LastStockTab for the session.
Option Explicit On
Imports System.Windows.Forms
Imports System.Drawing

Namespace IB_Data_Feed
Public Class frmOptionTabs
    Implements IAppEventsInterface
    ''' <summary>
    ''' Registry key under the current user that holds "Location" and the "Col&lt;n&gt;" widths;
    ''' frm_FormClosing strips its first 18 characters ("HKEY_CURRENT_USER\") to get the subkey path
    ''' to create.
    ''' </summary>
    Private Const RegPath As String = "HKEY_CURRENT_USER\Software\ZalroRa\IBOptionTabs"

    ''' <summary>
    ''' Count passed to OLM.GetSmallList when the symbol is SPX; every other symbol uses
    ''' UpDownToShow.
    ''' </summary>
    Private Const UpDownToShowSPX As Integer = 12
    ''' <summary>
    ''' Besides sizing the list, UpdateCallPutHeader uses this value as a column index base (columns
    ''' 2..5 and 9..12 when it is 8), so changing it also moves the header labels.
    ''' </summary>
    Private Const UpDownToShow As Integer = 8

    ''' <summary>
    ''' Symbol currently shown; ChangedStock and PaintList replace an empty value with "SPY".
    ''' </summary>
    Private mstrCode As String
    ''' <summary>
    ''' Bold copy of the grid font, built in Display and applied to volume cells above 500.
    ''' </summary>
    Private fBold As Font
    ''' <summary>
    ''' Short list for mstrCode from OLM; Nothing when there is no usable price or OLM has no list
    ''' for the symbol, which hides the tabs and empties the grid.
    ''' </summary>
    Private OLSmall As OptionList
    ''' <summary>
    ''' Taken from TM and BM on the first ChangedStock call and cleared in frmOptionTabs_Closing;
    ''' passed on to frmOptionQuad.
    ''' </summary>
    Friend rTM As StockTickManager
    Friend rBM As StockBarManager
    Friend MaxUpDown As Integer
    ''' <summary>
    ''' Index of the selected expiry block; PaintList clamps it into 0..MaxBlocks-1 before indexing
    ''' Calls and Puts.
    ''' </summary>
    Private mLastTab As Integer
    ''' <summary>
    ''' Price last written to lblStockPrice; ChangedStock zeroes it so the next LastPriceChanged
    ''' rewrites the label.
    ''' </summary>
    Private msngLastPrice As Single
    ''' <summary>
    ''' MarketOpen as seen on the previous tmrSecond tick, used to detect the change from open to
    ''' closed.
    ''' </summary>
    Private mblnMarket As Boolean
    ''' <summary>
    ''' Cycles 1, 2, 0 on tmrSecond ticks; UpdateOptions does its full refresh only when it is 1.
    ''' </summary>
    Private mintMoreCounter As Integer
    ''' <summary>
    ''' Expiry block chosen per symbol, kept for the life of the form so returning to a symbol
    ''' reopens the same tab.
    ''' </summary>
    Private ReadOnly LastStockTab As New Dictionary(Of String, Integer)

    ''' <summary>
    ''' Column indices of grd in designer order; grd_CellMouseDown uses the literals 3..5 and
    ''' 10..12, which equal LastC..VolumeC and LastP..VolumeP.
    ''' </summary>
    Private Enum grdColumns
        OptCallCode = 0
        CallConID = 1
        PositionC = 2
        LastC = 3
        DeltaC = 4
        VolumeC = 5
        Strike = 6
        OptPutCode = 7
        PutConID = 8
        PositionP = 9
        LastP = 10
        DeltaP = 11
        VolumeP = 12
    End Enum

    ''' <summary>
    ''' Setup (placement, controls, bold font, timers) runs only while OptionTabsVisible is False;
    ''' later calls just un-minimize, reload the current symbol and bring the window forward.
    ''' </summary>
    Friend Sub Display(ByVal ResetWindow As Boolean)
        On Error Resume Next
        If OptionTabsVisible = False Then
            ' Placement is applied both before and after Show and the un-minimize so the saved
            ' bounds are the ones left in effect.
            MoveIntoPlace()
            Me.Show()
            If Me.WindowState = FormWindowState.Minimized Then
                Me.WindowState = FormWindowState.Normal
            End If
            MoveIntoPlace()
            InitControls()
            ResizeControls()
            fBold = New Font(grd.DefaultCellStyle.Font, FontStyle.Bold)
            StampCountChanged()

            mstrCode = CurrentStockCode
            ' Long fallback interval; tmrRepaint_Tick switches itself off only after a repaint of
            ' a matching list, so while OLSmall is Nothing it keeps calling ChangedStock at this
            ' rate.
            tmrRepaint.Interval = 35000
            tmrRepaint.Enabled = True
            OptionTabsVisible = True
        End If

        If Me.WindowState = FormWindowState.Minimized Then
            Me.WindowState = FormWindowState.Normal
        End If
        ' Runs on every Display, so an already open window is reloaded for whatever
        ' CurrentStockCode is now.
        ChangedStock()
        Me.BringToFront()
        If FirstMinute = False Then SetAppFocus(Me.Handle)
        Me.SetTopLevel(False)
        Me.SetTopLevel(True)
        Me.Activate()
        ' Applied last, so the fixed 0,0 300x600 bounds override the saved location read earlier.
        If ResetWindow = True Then ResetFormPosition()
    End Sub
    ''' <summary>
    ''' The first call only takes the TM and BM references and paints nothing; the list appears on a
    ''' later call, such as the one tmrRepaint_Tick makes while OLSmall is Nothing.
    ''' </summary>
    Friend Sub ChangedStock()
        On Error Resume Next
        If rTM Is Nothing Then
            rTM = TM
            rBM = BM
        Else
            ' Stopped so UpdateOptions cannot run against a grid being rebuilt; it is enabled
            ' again at the end.
            tmrSecond.Enabled = False
            mstrCode = CurrentStockCode
            If mstrCode = "" Then mstrCode = "SPY"
            lblStockPrice.Text = mstrCode
            Dim intRow As Integer
            ' Zeroed previous prices make the first UpdateOptions pass after a repaint only record
            ' prices, since colouring needs a previous value of at least 0.01.
            For intRow = 0 To 15
                sngLastCallPrices(intRow) = 0
                sngLastPutPrices(intRow) = 0
            Next
            msngLastPrice = 0

            Dim sngPrice As Single = rTM.LastTickPrice(mstrCode)

            ' A tick price under 0.01 counts as missing. A price of exactly 0.01 passes this test
            ' but fails the next one, so it still leaves OLSmall as Nothing.
            If sngPrice < 0.01 Then sngPrice = rBM.LastRTBPrice(mstrCode)

            If sngPrice > 0.01 Then
                If OLM.OptionLists.Contains(mstrCode) Then
                    If mstrCode = "SPX" Then
                        OLSmall = OLM.GetSmallList(mstrCode, sngPrice, UpDownToShowSPX)
                    Else
                        OLSmall = OLM.GetSmallList(mstrCode, sngPrice, UpDownToShow)
                    End If
                Else
                    OLSmall = Nothing
                End If
            Else
                OLSmall = Nothing
            End If

            ' Tabs are rebuilt before the block is picked; MakeTabs already selects a remembered
            ' block if this symbol has one.
            MakeTabs()
            If LastStockTab.ContainsKey(mstrCode) Then
                mLastTab = CInt(LastStockTab.Item(mstrCode))
            Else
                ' On the first visit to a symbol, start on the block for OptionRolloverDays. An
                ' incomplete list is used only when that day count is below its highest expiry,
                ' and a negative block becomes 0. SPX always starts on the first tab. The block is
                ' remembered once a list exists.
                mLastTab = 0
                If OLSmall IsNot Nothing Then
                    If mstrCode <> "SPX" Then
                        With CType(OLM.OptionLists.Item(mstrCode), OptionList)
                            If .Completed Then
                                mLastTab = .DetermineBlockNumber(OptionRolloverDays)
                            Else
                                If OptionRolloverDays < .HighestExpiryDays Then mLastTab = .DetermineBlockNumber(OptionRolloverDays)
                            End If
                            If mLastTab < 0 Then mLastTab = 0
                        End With
                    End If
                    LastStockTab.Add(mstrCode, mLastTab)
                End If
            End If
            ' The grid is filled first, then scrolled so the rows around the current price are on
            ' screen.
            PaintList()
            MakeCurrentPriceRowViewable()
            tmrSecond.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Reloads only when the summary belongs to the symbol on display; other symbols are ignored.
    ''' </summary>
    Friend Sub ChangedOptionSummary(ByVal vstrStockCode As String)
        On Error Resume Next
        If vstrStockCode = mstrCode Then
            ChangedStock()
        End If
    End Sub
    ''' <summary>
    ''' tgTabs_MouseClick stores the new block in mLastTab and LastStockTab before calling this.
    ''' </summary>
    Private Sub ChangeTab()
        On Error Resume Next
        'This is when the user clicks on a "tab". So the list fundamentally stays the same, just some columns get blanked
        tmrSecond.Enabled = False
        Dim intRow As Integer
        For intRow = 0 To 15
            sngLastCallPrices(intRow) = 0
            sngLastPutPrices(intRow) = 0
        Next
        PaintList()
        tmrSecond.Enabled = True
    End Sub
    Private Sub InitControls()
        On Error Resume Next

        Dim colX As DataGridViewColumn
        ' Sorting is turned off so a header click cannot reorder rows, and auto-size is off so
        ' stored widths are kept as set.
        For Each colX In grd.Columns
            colX.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
            colX.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Next

        grd.RowCount = 0
        grd.MultiSelect = False
        ' The grid sits 42 pixels plus the calls label height below the top of the tabs, the same
        ' offset ResizeControls uses.
        grd.Top = tgTabs.Top + 42 + lblCalls.Height
        grd.Left = 0

        picQuad.Top = 0
        picLighthouse.Top = 0
        lblStockPrice.Font = New Font(lblStockPrice.Font, FontStyle.Bold)

        Dim sz As String
        Dim intCol As Integer
        Dim intWidth As Integer

        ' Stored widths are matched to columns by position; text that does not parse is ignored,
        ' and a width below MinColWidth is raised to MinColWidth.
        For intCol = 0 To grd.Columns.Count
            sz = CStr(My.Computer.Registry.GetValue(RegPath, "Col" & intCol.ToString, ""))
            If Len(sz) > 0 Then
                If Integer.TryParse(sz, intWidth) Then
                    If intWidth >= MinColWidth Then
                        grd.Columns(intCol).Width = intWidth
                    Else
                        grd.Columns(intCol).Width = MinColWidth
                    End If
                End If
            End If
        Next

    End Sub
    ''' <summary>
    ''' Returns the price it used (tick price, else bar price) even when that is below 0.01; the
    ''' label changes only for a price above 0.01 that differs from msngLastPrice.
    ''' </summary>
    Friend Function LastPriceChanged() As Single
        On Error Resume Next
        Dim sngPrice As Single = rTM.LastTickPrice(mstrCode)
        If sngPrice < 0.01 Then sngPrice = rBM.LastRTBPrice(mstrCode)
        If sngPrice > 0.01 Then
            If msngLastPrice <> sngPrice Then
                ' Two decimals, no leading zero, no parentheses and no digit grouping: 1234.5
                ' shows as "SPY $1234.50" and 0.5 as "SPY $.50".
                lblStockPrice.Text = mstrCode & " $" & FormatNumber(sngPrice, 2, Microsoft.VisualBasic.TriState.False, Microsoft.VisualBasic.TriState.False, Microsoft.VisualBasic.TriState.False)
                msngLastPrice = sngPrice
            End If
        End If
        Return sngPrice
    End Function
    ''' <summary>
    ''' Does nothing unless the grid has a displayed cell, more than five rows and a price above
    ''' 0.01.
    ''' </summary>
    Private Sub MakeCurrentPriceRowViewable()
        On Error Resume Next
        Dim c As DataGridViewCell = grd.FirstDisplayedCell
        If Not (c Is Nothing) Then
            Dim intFirstRow As Integer = c.RowIndex
            If grd.RowCount > 5 Then
                Dim sngPrice As Single = rTM.LastTickPrice(mstrCode)
                If sngPrice < 0.01 Then sngPrice = rBM.LastRTBPrice(mstrCode)

                If sngPrice > 0.01 Then
                    Dim sngStrike As Single

                    ' Scans from the bottom row up and stops at the first strike above the price.
                    ' With rows 420, 415, 410, 405, 400 from top to bottom and a price of 407.2,
                    ' it passes 400 and 405 and stops at 410. It makes the row above current, then
                    ' 410's row, so both come into view.
                    For intRow As Integer = grd.RowCount - 1 To 0 Step -1
                        sngStrike = CSng(grd.Rows(intRow).Cells(grdColumns.Strike).Value)
                        If sngStrike > sngPrice Then
                            If intRow > 0 Then grd.CurrentCell = grd.Rows(intRow - 1).Cells(grdColumns.Strike)
                            grd.CurrentCell = grd.Rows(intRow).Cells(grdColumns.Strike)
                            Exit For
                        End If
                    Next


                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Draws the background scaled to its own size, then the first text in 12-point bold centred,
    ''' then the second text in 6-point bold centred along the bottom edge; the caller owns the new
    ''' bitmap.
    ''' </summary>
    Private Function GenerateIcon(backgroundImage As Image, dateText As String, subText As String, cColor As Color) As Image
        On Error Resume Next
        Dim iWidth As Integer = backgroundImage.Width
        Dim iHeight As Integer = backgroundImage.Height
        Dim myBitmap As New Bitmap(iWidth, iHeight)
        Using g As Graphics = Graphics.FromImage(myBitmap)
            g.DrawImage(backgroundImage, 0, 0, iWidth, iHeight)
            Dim myFont As New Font("Arial", 12, FontStyle.Bold)
            Dim myBrush As New SolidBrush(cColor)
            Dim myFormat As New StringFormat With {
                .Alignment = StringAlignment.Center,
                .LineAlignment = StringAlignment.Center
            }
            Dim myRectangle As New RectangleF(0, 0, iWidth, iHeight)

            g.DrawString(dateText, myFont, myBrush, myRectangle, myFormat)
            myFont.Dispose()
            myBrush.Dispose()
            myFont = New Font("Arial", 6, FontStyle.Bold)
            myBrush = New SolidBrush(cColor)
            myFormat.Alignment = StringAlignment.Center
            myFormat.LineAlignment = StringAlignment.Far
            g.DrawString(subText, myFont, myBrush, myRectangle, myFormat)
            myFont.Dispose()
            myBrush.Dispose()
            myFormat.Dispose()

        End Using
        Return myBitmap
    End Function

    ''' <summary>
    ''' Clears tgTabs and ilGen and builds one tab per expiry block, skipping block indexes above 6.
    ''' Each tab gets a generated icon carrying the expiry day and month.
    ''' </summary>
    Private Sub MakeTabs()
        On Error Resume Next
        Dim ix As Image = ilLight.Images(0)
        Dim intTabCount As Integer

        tgTabs.SuspendLayout()
        tgTabs.TabPages.Clear()
        ilGen.Images.Clear()

        Dim ldtExpiry As Date
        Dim dtToday As Date
        Dim ldiff As Integer

        If OLSmall Is Nothing Then
            tgTabs.Visible = False
            lblThisTab.Text = ""
        Else
            dtToday = Now.Date
            Dim lstrMonth As String
            Dim lstrDay As String
            Dim intBlock As Integer
            Dim d As TabPage
            For intBlock = 0 To OLSmall.MaxBlocks - 1
                ' ilDark and ilLight are indexed by block, so each needs an image for every block
                ' index up to 6.
                If intBlock < 7 Then
                    ldtExpiry = OLSmall.ExpiryBlocks(intBlock)
                    lstrMonth = ldtExpiry.ToString("MMM")
                    lstrDay = ldtExpiry.ToString("dd")

                    ' The gap is made absolute, so an expiry three days ahead and one three days
                    ' past both read "3 Days".
                    ldiff = CInt(Math.Abs(DateDiff(DateInterval.Day, dtToday, ldtExpiry)))
                    If DarkMode Then
                        ix = ilDark.Images(intBlock)
                        Dim bit24image As Image = GenerateIcon(ix, lstrDay, lstrMonth, Color.White)
                        ilGen.Images.Add(bit24image)
                    Else
                        ix = ilLight.Images(intBlock)
                        Dim bit24image As Image = GenerateIcon(ix, lstrDay, lstrMonth, Color.Black)
                        ilGen.Images.Add(bit24image)
                    End If

                    Select Case ldiff
                        Case 0
                            d = New TabPage("Today")
                        Case 1
                            d = New TabPage("1 Day")
                        Case Else
                            d = New TabPage(ldiff & " Days")
                    End Select
                    tgTabs.TabPages.Add(d)
                    ' Tabs and ilGen images are added in the same order, so the tab count is also
                    ' the index of this tab's icon.
                    tgTabs.TabPages(intTabCount).ImageIndex = intTabCount

                    intTabCount += 1
                End If
            Next
            tgTabs.Visible = True
        End If
        tgTabs.Invalidate()
        tgTabs.ResumeLayout()
        ' Setting SelectedIndex raises tgTabs_SelectedIndexChanged, which starts tmrTabChange.
        If LastStockTab.ContainsKey(mstrCode) Then
            mLastTab = CInt(LastStockTab.Item(mstrCode))
            tgTabs.SelectedIndex = mLastTab
        End If

    End Sub
    ''' <summary>
    ''' Bounds come from the "Location" text via FormDimensionsFromString; without it the form uses
    ''' the same 0,0 300x600 that ResetFormPosition uses.
    ''' </summary>
    Private Sub MoveIntoPlace()
        On Error Resume Next

        Dim sz As String
        Dim szItem As String = "Location"
        sz = CStr(My.Computer.Registry.GetValue(RegPath, szItem, ""))

        If Len(sz) > 0 Then
            FormDimensionsFromString(Me, sz)
        Else
            Me.Left = 0
            Me.Top = 0
            Me.Width = 300
            Me.Height = 600
        End If
    End Sub

    Private Sub PaintList()
        On Error Resume Next

        Dim strStock As String = mstrCode
        If strStock = "" Then
            strStock = "SPY"
            mstrCode = strStock
        End If

        ' Clamps the remembered block to the blocks this list has: a stored 5 against a list with
        ' 3 blocks becomes 2.
        If OLSmall IsNot Nothing Then
            If mLastTab < 0 Then mLastTab = 0
            With OLSmall
                If mLastTab >= .MaxBlocks Then mLastTab = .MaxBlocks - 1
                Me.Text = "Option List for " & strStock

                grd.SuspendLayout()

                ' Dropping all rows first clears the old codes, values and cell styles before the
                ' new rows are created.
                grd.RowCount = 0

                'The below also are combined (call+strike+put) on all lines of the grid.

                'Goal is to find the first number of sortedstrikes.count that is more than the price

                'Start at the bottom, there could be rows blank at the top
                Dim intLastStrikeRow As Integer = .SortedStrikes.Count - 1

                If .SortedStrikes.Count > 0 Then
                    grd.RowCount = .SortedStrikes.Count
                    ' ReDim without Preserve sizes the price memory to one entry per row, all
                    ' zero, so UpdateOptions can index it by row.
                    ReDim sngLastCallPrices(grd.RowCount - 1)
                    ReDim sngLastPutPrices(grd.RowCount - 1)
                    Dim ix As Integer
                    If grd.RowCount > 0 Then
                        Dim intStrike As Integer

                        For intStrike = 0 To .SortedStrikes.Count - 1
                            ' Strike index intStrike goes to row Count-1-intStrike, so the grid lists strikes
                            ' in reverse of SortedStrikes order. With 5 strikes, index 0 lands on
                            ' row 4 and index 4 on row 0.
                            grd.Rows(intLastStrikeRow - intStrike).Cells(grdColumns.Strike).Value = .SortedStrikes.Values(intStrike)
                        Next


                        Dim intBlock As Integer = mLastTab

                        If .Calls(intBlock).Count > 0 Then
                            Dim o As OptionInfo
                            Dim ikey As String
                            Dim rcall As Integer
                            For Each o In .Calls(intBlock)
                                ikey = o.StrikeString
                                ' StrikeIndex gives the option's position in SortedStrikes, and
                                ' the same reversal as the strike column puts each call on its own
                                ' strike's row.
                                ix = CInt(.StrikeIndex(ikey))
                                rcall = intLastStrikeRow - ix
                                grd.Rows(rcall).Cells(grdColumns.OptCallCode).Value = o.OptCode
                                grd.Rows(rcall).Cells(grdColumns.CallConID).Value = o.ConId
                                ' Volume is shown only when positive, and bold when above 500 (501
                                ' is bold, 500 is not).
                                If o.VolumeToday > 0 Then
                                    grd.Rows(rcall).Cells(grdColumns.VolumeC).Value = o.VolumeToday
                                    If o.VolumeToday > 500 Then
                                        grd.Rows(rcall).Cells(grdColumns.VolumeC).Style.Font = fBold
                                    End If
                                End If
                                If o.Delta <> 0 Then
                                    ' Delta appears as a whole-number percentage without sign:
                                    ' -0.4567 becomes 45.67 and shows as "46".
                                    grd.Rows(rcall).Cells(grdColumns.DeltaC).Value = FormatNumber(Math.Abs(o.Delta * 100), 0, Microsoft.VisualBasic.TriState.False, Microsoft.VisualBasic.TriState.False, Microsoft.VisualBasic.TriState.False)
                                End If

                            Next
                        End If

                        If .Puts(intBlock).Count > 0 Then
                            Dim oPut As OptionInfo
                            Dim ikey As String
                            Dim rput As Integer
                            For Each oPut In .Puts(intBlock)
                                ikey = oPut.StrikeString
                                ix = CInt(.StrikeIndex(ikey))
                                rput = intLastStrikeRow - ix
                                grd.Rows(rput).Cells(grdColumns.OptPutCode).Value = oPut.OptCode
                                grd.Rows(rput).Cells(grdColumns.PutConID).Value = oPut.ConId
                                If oPut.VolumeToday > 0 Then
                                    grd.Rows(rput).Cells(grdColumns.VolumeP).Value = oPut.VolumeToday
                                    If oPut.VolumeToday > 500 Then
                                        grd.Rows(rput).Cells(grdColumns.VolumeP).Style.Font = fBold
                                    End If
                                End If
                                If oPut.Delta <> 0 Then
                                    grd.Rows(rput).Cells(grdColumns.DeltaP).Value = FormatNumber(Math.Abs(oPut.Delta * 100), 0, Microsoft.VisualBasic.TriState.False, Microsoft.VisualBasic.TriState.False, Microsoft.VisualBasic.TriState.False)
                                End If
                            Next
                        End If

                        ' Contracts are subscribed only while the market is open; tmrSecond_Tick
                        ' resubscribes the block when the market closes.
                        If MarketOpen Then
                            SubscribeThese(mstrCode, .Calls(intBlock), .Puts(intBlock), OLSmall)
                        End If
                    End If

                    Dim icount As Integer = grd.Rows.Count

                    Dim v As String
                    Dim p As String
                    For ix = 0 To grd.Rows.Count - 1
                        ' Under On Error Resume Next a blank cell whose Value is Nothing makes
                        ' ToString fail and skips the assignment, so v keeps the "" set here; p
                        ' works the same way.
                        v = ""
#Disable Warning BC42016 ' Implicit conversion from 'Object' to 'String'.
                        v = grd.Rows(ix).Cells(grdColumns.OptCallCode).Value.ToString.Trim
#Enable Warning BC42016 ' Implicit conversion from 'Object' to 'String'.
                        p = ""
#Disable Warning BC42016 ' Implicit conversion from 'Object' to 'String'.
                        p = grd.Rows(ix).Cells(grdColumns.OptPutCode).Value.ToString.Trim
#Enable Warning BC42016 ' Implicit conversion from 'Object' to 'String'.
                        ' Rows with neither a call nor a put are hidden and left out of the count:
                        ' 20 strikes with 3 empty rows reads "17 Calls and Puts".
                        If Len(v) + Len(p) = 0 Then
                            grd.Rows(ix).Visible = False
                            icount -= 1
                        End If
                    Next
                    lblThisTab.Text = icount.ToString & " Calls and Puts"
                Else
                    Me.Text = "Option List (empty)"
                    lblThisTab.Text = ""
                    grd.RowCount = 0
                End If
            End With
            grd.ResumeLayout()
            UpdatePositions()
            ' Reset so the next tmrSecond tick brings the counter to 1 and UpdateOptions does a
            ' full refresh of the new rows.
            mintMoreCounter = 0

        Else
            Me.Text = "Option List (empty)"
            lblThisTab.Text = ""
            grd.RowCount = 0
        End If

    End Sub

    ''' <summary>
    ''' Disabling first restarts the countdown; the 3-second interval then stays in place for later
    ''' ticks.
    ''' </summary>
    Private Sub RequestRepaintSoon()
        On Error Resume Next
        tmrRepaint.Enabled = False
        tmrRepaint.Interval = 3000
        tmrRepaint.Enabled = True
    End Sub
    ''' <summary>
    ''' Registers every call and put of the block with OSM and records in OptionTabsHasContracts
    ''' whether any were passed; vstrStock also replaces mstrCode.
    ''' </summary>
    Private Sub SubscribeThese(ByVal vstrStock As String, ByVal rCalls As Collection, ByVal rPuts As Collection, ByVal L As OptionList)
        On Error Resume Next
        Dim o As OptionInfo
        mstrCode = vstrStock
        Dim intLastStrikeRow As Integer = L.SortedStrikes.Count - 1

        Dim intCount As Integer
        If rCalls.Count > 0 Then
            For Each o In rCalls
                intCount += 1
                SubscribeOne(o)

            Next
        End If
        If rPuts.Count > 0 Then
            For Each o In rPuts
                intCount += 1
                SubscribeOne(o)
            Next
        End If
        OptionTabsHasContracts = intCount > 0
    End Sub
    Private Sub SubscribeOne(ByVal o As OptionInfo)
        On Error Resume Next

        ' SetConIDItem returns the OSM price item for this ConId under the OptionTabs type, and
        ' the item is seeded from the list's data.
        Dim _OP As OptionPrice = OSM.SetConIDItem(OptionPrice.enXType.OptionTabs, o.ConId)

        With _OP
            ' Masking with Integer.MaxValue clears the sign bit, so the value stays non-negative
            ' after TickCount wraps negative: -5 becomes 2147483643.
            .LastPainted = (Environment.TickCount And Integer.MaxValue)
            .StockCode = mstrCode
            .OptCode = o.OptCode
            .ImpVol = o.ImpVol
            .Delta = o.Delta
            .DeltaSimple = CInt(Math.Abs(.Delta * 100))
            ' A zero volume in the list leaves any volume the item already has untouched.
            If o.VolumeToday > 0 Then .VolumeToday = o.VolumeToday
            .LowToday = o.LowToday
            .HighToday = o.HighToday
            .OInt = o.OInt
            'we set this to "1" so that it won't show "Loading"
            If o.HighToday > 0.005 Then .LastGeneralData = 1
            If o.ImpVol > 0.001 Then .LastGreekData = 1
        End With
    End Sub

    ''' <summary>
    ''' For each row, looks up the call and then the put code in OLSmall.Options and then the OSM
    ''' item by ConId; a code missing from either is skipped. With blnMore True, volume and delta
    ''' are refreshed even when the price has not moved.
    ''' </summary>
    Friend Sub UpdateOptions(ByVal blnMore As Boolean)
        On Error Resume Next
        Dim s As String
        Dim Optinf As OptionInfo = Nothing

        grd.SuspendLayout()
        For rowIndex As Integer = 0 To grd.Rows.Count - 1
            Dim row As DataGridViewRow = grd.Rows(rowIndex)
            Dim noStrike As Single = CSng(row.Cells(grdColumns.Strike).Value)
            s = ""
            ' A blank code cell fails here under On Error Resume Next, leaving s as "" so the
            ' row's call side is skipped.
            s = row.Cells(grdColumns.OptCallCode).Value.ToString.Trim

            If Len(s) > 0 Then
                If OLSmall.Options.Contains(s) Then
                    Optinf = CType(OLSmall.Options.Item(s), OptionInfo)

                    If OSM.Items.ContainsKey(Optinf.ConId) Then
                        Dim blnChanged As Boolean = False

                        Dim ItemX As OptionPrice = OSM.Items(Optinf.ConId)

                        'Because of the tick loop this is now the lowest center, where we just detected a low or high.
                        'Note: being on the tick loop, this is AFTER we got the tick, but the next pass of timer2.
                        'This is fine for human display.

                        If sngLastCallPrices(rowIndex) >= 0.01 Then
                            ' Previous 1.25 and now 1.30 gives +0.05, so the cell turns green; a
                            ' move under a cent either way takes the volume cell's back colour,
                            ' which removes an earlier green or red.
                            Select Case ItemX.LastPrice - sngLastCallPrices(rowIndex)
                                Case Is >= 0.01
                                    row.Cells(grdColumns.LastC).Style.BackColor = GridBackGreen
                                    blnChanged = True
                                Case Is <= -0.01
                                    row.Cells(grdColumns.LastC).Style.BackColor = GridBackRed
                                    blnChanged = True
                                Case Else
                                    row.Cells(grdColumns.LastC).Style.BackColor = row.Cells(grdColumns.VolumeC).Style.BackColor
                            End Select
                        End If

                        If blnMore Or blnChanged Then
                            row.Cells(grdColumns.VolumeC).Value = ItemX.VolumeToday
                            If ItemX.VolumeToday > 500 Then
                                row.Cells(grdColumns.VolumeC).Style.Font = fBold
                            End If
                            ' LastPainted only moves forward to LastDataTick, never back.
                            If ItemX.LastPainted < ItemX.LastDataTick Then
                                ItemX.LastPainted = ItemX.LastDataTick
                            End If

                            If ItemX.DeltaSimple <> 0 Then
                                row.Cells(grdColumns.DeltaC).Value = FormatNumber(ItemX.DeltaSimple, 0, Microsoft.VisualBasic.TriState.False, Microsoft.VisualBasic.TriState.False, Microsoft.VisualBasic.TriState.False)
                            End If
                        End If

                        'this is the last filled number. It isn't going to get built again until we change our mind.
                        row.Cells(grdColumns.LastC).Value = FormatNumber(ItemX.LastPrice, 2, Microsoft.VisualBasic.TriState.False, Microsoft.VisualBasic.TriState.False, Microsoft.VisualBasic.TriState.False)
                        ' The price is always written and stored, so the next pass compares
                        ' against what is shown now.
                        sngLastCallPrices(rowIndex) = ItemX.LastPrice
                    End If
                End If
            End If

            s = ""
            s = row.Cells(grdColumns.OptPutCode).Value.ToString.Trim

            If Len(s) > 0 Then
                If OLSmall.Options.Contains(s) Then
                    Optinf = CType(OLSmall.Options.Item(s), OptionInfo)
                    If OSM.Items.ContainsKey(Optinf.ConId) Then
                        Dim blnChanged As Boolean = False

                        Dim ItemX As OptionPrice = OSM.Items(Optinf.ConId)
                        ' Same logic as the call side, using the put columns and sngLastPutPrices.
                        If sngLastPutPrices(rowIndex) >= 0.01 Then
                            Select Case ItemX.LastPrice - sngLastPutPrices(rowIndex)
                                Case Is >= 0.01
                                    row.Cells(grdColumns.LastP).Style.BackColor = GridBackGreen
                                    blnChanged = True
                                Case Is <= -0.01
                                    row.Cells(grdColumns.LastP).Style.BackColor = GridBackRed
                                    blnChanged = True
                                Case Else
                                    row.Cells(grdColumns.LastP).Style.BackColor = row.Cells(grdColumns.VolumeP).Style.BackColor
                            End Select
                        End If

                        If blnMore Or blnChanged Then
                            row.Cells(grdColumns.VolumeP).Value = ItemX.VolumeToday
                            If ItemX.VolumeToday > 500 Then
                                row.Cells(grdColumns.VolumeP).Style.Font = fBold
                            End If
                            If ItemX.LastPainted < ItemX.LastDataTick Then
                                ItemX.LastPainted = ItemX.LastDataTick
                            End If
                            If ItemX.DeltaSimple <> 0 Then
                                row.Cells(grdColumns.DeltaP).Value = FormatNumber(ItemX.DeltaSimple, 0, Microsoft.VisualBasic.TriState.False, Microsoft.VisualBasic.TriState.False, Microsoft.VisualBasic.TriState.False)
                            End If
                        End If

                        'this is the last filled number. It isn't going to get built again until we change our mind.
                        row.Cells(grdColumns.LastP).Value = FormatNumber(ItemX.LastPrice, 2, Microsoft.VisualBasic.TriState.False, Microsoft.VisualBasic.TriState.False, Microsoft.VisualBasic.TriState.False)
                        sngLastPutPrices(rowIndex) = ItemX.LastPrice
                    End If
                End If
            End If
        Next
        grd.ResumeLayout()
    End Sub


    Private mblnHadPositions As Boolean
    Private sngLastCallPrices(15) As Single
    Private sngLastPutPrices(15) As Single
    ''' <summary>
    ''' Writes each position for mstrCode into the Position column of the row whose ConID matches.
    ''' Right "C" goes to the call side and any other value to the put side, and only the first
    ''' matching row is used.
    ''' </summary>
    Friend Sub UpdatePositions()
        On Error Resume Next
        Dim ConID As Integer
        grd.SuspendLayout()
        ' Old positions are blanked only if some were written before; mblnHadPositions stays True
        ' once set.
        If mblnHadPositions Then
            For Each r As DataGridViewRow In grd.Rows
                r.Cells(grdColumns.PositionC).Value = String.Empty
                r.Cells(grdColumns.PositionP).Value = String.Empty
            Next
        End If

        If IBPM.dataList.Count = 0 Then
            grd.ResumeLayout()
            Exit Sub
        End If
        Dim onepos As OnePosition
        For Each onepos In IBPM.dataList
            If onepos.contract.Symbol = mstrCode Then
                ConID = onepos.ConID
                If onepos.contract.Right = "C" Then
                    For Each r As DataGridViewRow In grd.Rows
                        If r.Cells(grdColumns.CallConID).Value = ConID Then
                            r.Cells(grdColumns.PositionC).Value = onepos.pos
                            mblnHadPositions = True
                            Exit For
                        End If
                    Next
                Else
                    For Each r As DataGridViewRow In grd.Rows
                        If r.Cells(grdColumns.PutConID).Value = ConID Then
                            r.Cells(grdColumns.PositionP).Value = onepos.pos
                            mblnHadPositions = True
                            Exit For
                        End If
                    Next
                End If
            End If
        Next
        grd.ResumeLayout()
    End Sub
    ''' <summary>
    ''' Sets form, label and grid colours for the current mode, then rebuilds the tabs so the icons
    ''' are drawn again with white text on the dark images or black on the light ones.
    ''' </summary>
    Private Sub PaintControls()
        On Error Resume Next

        If DarkMode Then
            tgTabs.DisplayStyleProvider.TextColor = Color.AntiqueWhite
            tgTabs.DisplayStyleProvider.TextColorSelected = SystemColors.ControlText
        Else
            tgTabs.DisplayStyleProvider.TextColor = SystemColors.ControlText
            tgTabs.DisplayStyleProvider.TextColorSelected = SystemColors.ControlText
        End If

        Me.ForeColor = MyForeColor
        Me.BackColor = MyBackColor
        lblStockPrice.ForeColor = PriceColor
        lblCalls.ForeColor = MyForeColor
        lblPuts.ForeColor = MyForeColor

        With grd
            .ForeColor = Me.ForeColor
            .DefaultCellStyle.SelectionBackColor = Me.BackColor
            .DefaultCellStyle.SelectionForeColor = Me.ForeColor
            ' An empty selection colour for row headers keeps the header cell of the selected row
            ' from being filled.
            .RowHeadersDefaultCellStyle.SelectionBackColor = Color.Empty '(this prevents the black square)

            If DarkMode Then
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

        MakeTabs()

    End Sub
    Private Sub ResetFormPosition()
        On Error Resume Next
        Me.Left = 0
        Me.Top = 0
        Me.Width = 300
        Me.Height = 600
        ResizeControls()
    End Sub
    ''' <summary>
    ''' The grid fills the client area below the tabs; picQuad sits 4 pixels from the right edge and
    ''' picLighthouse 2 pixels left of it.
    ''' </summary>
    Private Sub ResizeControls()
        On Error Resume Next
        grd.Top = tgTabs.Top + 42 + lblCalls.Height
        grd.Height = Me.ClientSize.Height - grd.Top
        grd.Width = Me.ClientSize.Width
        tgTabs.Width = grd.Width
        picQuad.Left = grd.Width - picQuad.Width - 4
        picLighthouse.Left = picQuad.Left - (picLighthouse.Width) - 2

        UpdateCallPutHeader()

    End Sub
    Friend Sub StampCountChanged()
        On Error Resume Next
        ' Shown while any of the three counts is positive.
        picLighthouse.Visible = (OptionXCount + BuyConfirmCount + CloseConfirmCount) > 0
    End Sub
    ''' <summary>
    ''' The calls label spans the widths of columns UpDownToShow-6..UpDownToShow-3 and the puts
    ''' label those of UpDownToShow+1..UpDownToShow+4. The puts label starts after the calls width
    ''' plus the strike column.
    ''' </summary>
    Private Sub UpdateCallPutHeader()
        On Error Resume Next
        Dim y As Integer
        Dim I As Integer

        For I = UpDownToShow - 6 To UpDownToShow - 3
            y += grd.Columns(I).Width
        Next
        lblCalls.Width = y

        y = 0
        For I = UpDownToShow + 1 To UpDownToShow + 4
            y += grd.Columns(I).Width
        Next
        lblPuts.Width = y
        lblPuts.Left = lblCalls.Width + grd.Columns(grdColumns.Strike).Width
    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        On Error Resume Next
        Select Case m.Msg
            ' WM_MenuChar is answered with TellWinProcIgnore without reaching the base handler;
            ' all other messages go through MyBase.WndProc.
            Case WM_MenuChar
                m.Result = TellWinProcIgnore
            Case Else
                MyBase.WndProc(m)
        End Select
    End Sub
    Private Sub frmOptionTabs_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        On Error Resume Next
        rBM = Nothing
        rTM = Nothing
    End Sub
    Private Sub frm_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        On Error Resume Next
        OptionTabsVisible = False
        ' Creating the subkey first makes sure the key exists before SetValue writes to it.
        Dim sKey As String = RegPath.Substring(18)
        My.Computer.Registry.CurrentUser.CreateSubKey(sKey).Close()
        Dim sz As String = FormDimensionsToString(Me, False, False)
        My.Computer.Registry.SetValue(RegPath, "Location", sz)
        Dim intCol As Integer
        Dim intWidth As Integer
        intCol = 0
        ' Widths are saved by position, in the order InitControls reads them; a width below
        ' MinColWidth is not written, so the last stored value for that column stays.
        For Each c As DataGridViewColumn In grd.Columns
            intWidth = c.Width
            sz = intWidth.ToString
            If intWidth >= MinColWidth Then
                My.Computer.Registry.SetValue(RegPath, "Col" & intCol.ToString, sz)
            End If
            intCol += 1
        Next
    End Sub
    Private Sub frm_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        On Error Resume Next
        ' ProcessKeystroke gets the key first; ResetFormPosition runs only when it did not handle
        ' the key and LastKeyALTZ is set.
        e.Handled = ProcessKeystroke(CShort(e.KeyCode), e.Shift, e.Control, e.Alt, Me)
        If Not e.Handled Then
            If LastKeyALTZ Then
                ResetFormPosition()
            End If
        End If
    End Sub
    Private Sub frmOptionTabs_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next

        Me.Top = 0
        Me.Left = 0
        ' PaintControls also calls MakeTabs, which at this point finds OLSmall as Nothing and
        ' hides the tabs.
        PaintControls()
    End Sub
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        On Error Resume Next
        ResizeControls()
    End Sub
    Private Sub frm_MinMaxWindow(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        On Error Resume Next
        ' Skipped while minimized, because the grid height would be taken from an empty client
        ' area.
        If Not Me.WindowState = FormWindowState.Minimized Then
            ResizeControls()
        End If
    End Sub


    Private Sub grd_CellMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles grd.CellMouseDown
        On Error Resume Next
        Dim blnPut As Boolean = False

        Dim s As String = ""
        ' Columns 3..5 pick the call code and 10..12 the put code; other columns and header rows
        ' start nothing.
        If e.ColumnIndex > 0 Then
            If e.RowIndex >= 0 Then
                Select Case e.ColumnIndex
                    Case 3, 4, 5
#Disable Warning BC42016 ' Implicit conversion from 'Object' to 'String'.
                        s = grd.Rows(e.RowIndex).Cells(grdColumns.OptCallCode).Value.ToString
#Enable Warning BC42016 ' Implicit conversion from 'Object' to 'String'.
                    Case 10, 11, 12
#Disable Warning BC42016 ' Implicit conversion from 'Object' to 'String'.
                        s = grd.Rows(e.RowIndex).Cells(grdColumns.OptPutCode).Value.ToString
#Enable Warning BC42016 ' Implicit conversion from 'Object' to 'String'.
                End Select
                If Len(s) > 0 Then
                    ' blnPut comes only from the mouse button: a right click sets it in any
                    ' column.
                    If e.Button = Windows.Forms.MouseButtons.Right Then
                        blnPut = True
                    End If
                    ' Ctrl starts StartOptionX; otherwise StartBuyConfirm runs, passing whether
                    ' Shift is down.
                    If My.Computer.Keyboard.CtrlKeyDown = False Then
                        OSM.StartBuyConfirm(s, mstrCode, blnPut, My.Computer.Keyboard.ShiftKeyDown, True, "")
                    Else
                        OSM.StartOptionX(s, mstrCode, blnPut)
                    End If
                End If
            End If
        End If

    End Sub

    Private Sub picQuad_MouseUp(sender As Object, e As MouseEventArgs) Handles picQuad.MouseUp
        Dim blnShort As Boolean
        If e.Button = Windows.Forms.MouseButtons.Right Then
            blnShort = True
        End If
        Try
            ' A right button passes True to Display; the tick and bar managers are handed over
            ' after Display returns, and any error text is shown in the price label.
            With frmOptionQuad
                .Display(blnShort)
                .rTM = rTM
                .rBM = rBM
            End With
        Catch ex As Exception
            lblStockPrice.Text = ex.Message
            lblStockPrice.Visible = True
        End Try
    End Sub

    Private Sub tmrRepaint_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrRepaint.Tick
        On Error Resume Next
        ' Repaints only when the list still belongs to mstrCode and then stops the timer; a
        ' mismatched list leaves the timer running without work, and a missing list retries
        ' ChangedStock.
        If OLSmall IsNot Nothing Then
            If OLSmall.StockCode = mstrCode Then
                tmrRepaint.Enabled = False
                MakeTabs()
                PaintList()
            End If
        Else
            ChangedStock()
        End If
    End Sub
    Public Sub AppFormEvent(ByVal eType As FormEventTypes) Implements IAppEventsInterface.AppFormEvent
        On Error Resume Next
        Select Case eType
            ' Only the dark-mode event is handled; the form repaints its colours and tab icons.
            Case FormEventTypes.feDarkMode
                PaintControls()
        End Select
    End Sub
    Private Sub tmrSecond_Tick(sender As Object, e As EventArgs) Handles tmrSecond.Tick
        On Error Resume Next

        mintMoreCounter += 1
        mintMoreCounter = mintMoreCounter Mod 3
        ' The counter runs 1, 2, 0, so every third tick does a full refresh of volume and delta.
        UpdateOptions(mintMoreCounter = 1)

        If mblnMarket <> MarketOpen Then
            mblnMarket = MarketOpen
            ' Only the open-to-closed change resubscribes the current block; the closed-to-open
            ' change relies on the next PaintList.
            If mblnMarket = False Then
                If OLSmall IsNot Nothing Then
                    Dim r = mLastTab
                    SubscribeThese(mstrCode, OLSmall.Calls(r), OLSmall.Puts(r), OLSmall)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' One-shot check that pulls the tab control back to mLastTab when its active index differs and
    ''' there are at least two tabs. The timer defers the check so a click's tgTabs_MouseClick can
    ''' store the new index before the comparison.
    ''' </summary>
    Private Sub tmrTabChange_Tick(sender As Object, e As EventArgs) Handles tmrTabChange.Tick
        tmrTabChange.Enabled = False

        If mLastTab <> tgTabs.ActiveIndex Then  'and if they are two (or more) tabs...
            If tgTabs.TabCount >= 2 Then
                tgTabs.SelectedIndex = mLastTab
            End If
        End If
    End Sub

    ''' <summary>
    ''' Records the clicked block for this symbol, replacing any earlier choice, and repaints the
    ''' grid for it.
    ''' </summary>
    Private Sub tgTabs_MouseClick(sender As Object, e As MouseEventArgs) Handles tgTabs.MouseClick
        On Error Resume Next
        mLastTab = tgTabs.ActiveIndex
        If LastStockTab.ContainsKey(mstrCode) Then
            LastStockTab.Item(mstrCode) = mLastTab
        Else
            LastStockTab.Add(mstrCode, mLastTab)
        End If
        ChangeTab()
    End Sub

    Private Sub tgTabs_SelectedIndexChanged(sender As Object, e As EventArgs) Handles tgTabs.SelectedIndexChanged
        tmrTabChange.Enabled = True
    End Sub

    ''' <summary>
    ''' Keeps the call and put header labels aligned with the resized columns.
    ''' </summary>
    Private Sub grd_ColumnWidthChanged(sender As Object, e As DataGridViewColumnEventArgs) Handles grd.ColumnWidthChanged
        On Error Resume Next
        UpdateCallPutHeader()
    End Sub
End Class
End Namespace
