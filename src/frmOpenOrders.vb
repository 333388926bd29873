' Shows the application's placed orders in a grid and keeps that grid current. FillGrid rebuilds
' one row for each entry in AppCommon.IBOM.AllOrderDetails. PaintList runs on each tmrPaint tick
' and refreshes existing rows in place, matching the hidden order-ID column against that
' dictionary. OrderStatusUpdate starts a 20-tick highlight countdown on an order and switches the
' timer to its fast interval; UpdateRows asks the next tick for a full rebuild. Cell clicks send
' stock codes on, open buy or close confirmations, or cancel orders, and window bounds, column
' widths and the on-top choice persist under a per-user registry key.
Imports Microsoft.Win32

Namespace IB_Data_Feed
Public Class frmOpenOrders
    Implements IAppEventsInterface

    ''' <summary>
    ''' The Location, OnTop and ColN values under this current-user key are read by Display,
    ''' MoveIntoPlace and InitControls and written by MakeTopMost and frm_FormClosing.
    ''' </summary>
    Private Const RegPath As String = "HKEY_CURRENT_USER\Software\ZalroRa\IBOpenOrders"

    ''' <summary>
    ''' Grid column indexes, which must match grd's column order. clmOrderID is hidden in
    ''' InitControls, and it is how PaintList and the cancel click find the order behind a row.
    ''' </summary>
    Private Const clmAccount As Integer = 0
    Private Const clmStock As Integer = 1
    Private Const clmStrike As Integer = 2
    Private Const clmOptCode As Integer = 3
    Private Const clmAction As Integer = 4
    Private Const clmType As Integer = 5
    Private Const clmStatus As Integer = 6
    Private Const clmAveCost As Integer = 7
    Private Const clmQty As Integer = 8
    Private Const clmFilled As Integer = 9
    Private Const clmTime As Integer = 10
    Private Const clmCancel As Integer = 11
    Private Const clmOrderID As Integer = 12

    ''' <summary>
    ''' Set by OrderStatusUpdate for an order not yet painted. The next tmrPaint tick clears it and
    ''' calls FillGrid, because PaintList only refreshes rows that already exist.
    ''' </summary>
    Friend UpdateRows As Boolean
    Friend HighlightsNeeded As Boolean

    ''' <summary>
    ''' Timer intervals in milliseconds: 150 while any row is still counting down its highlight,
    ''' 3000 otherwise.
    ''' </summary>
    Private Const FastUpdate As Integer = 150
    Private Const SlowUpdate As Integer = 3000

    ''' <summary>
    ''' Last open-order count shown in lblStatus; FillGrid and PaintList only call UpdateStatus when
    ''' their recount differs from this.
    ''' </summary>
    Private mOpenCount As Integer

    Public Sub New()
        InitializeComponent()
    End Sub

    Friend Sub AdvisorChanged()
        ' Column 0 is clmAccount, so the account column is only shown for advisor accounts.
        grd.Columns.Item(0).Visible = AppCommon.OMS.AdvisorAccount
    End Sub

    Friend Sub Display(Optional ResetWindow As Boolean = False)
        On Error Resume Next
        ' Nothing is shown without account access.
        If Not AppCommon.AccessAccount Then Exit Sub

        ' First-time setup runs only while the form is not marked visible. Saved bounds are
        ' applied both before and after Show, then the stored on-top choice is applied without
        ' being written back.
        If Not AppCommon.OpenOrdersVisible Then
            MoveIntoPlace()
            Me.Show()
            If Me.WindowState = FormWindowState.Minimized Then Me.WindowState = FormWindowState.Normal
            MoveIntoPlace()

            InitControls()

            Dim RegKey As String = "OnTop"
            ' Any non-empty OnTop value means topmost; MakeTopMost stores either "1" or an empty
            ' string.
            Dim sTemp As String = CStr(My.Computer.Registry.GetValue(RegPath, RegKey, ""))
            If Len(sTemp) > 0 Then
                MakeTopMost(True, False)
            Else
                MakeTopMost(False, False)
            End If

        End If
        AdvisorChanged()
        picSettingsBuySell.Visible = AppCommon.AccessAccount

        ' Set before the grid fills; frm_FormClosing clears it so the next Display repeats the
        ' first-time setup.
        AppCommon.OpenOrdersVisible = True
        If Me.WindowState = FormWindowState.Minimized Then Me.WindowState = FormWindowState.Normal
        FillGrid()
        Me.BringToFront()
        If Not AppCommon.FirstMinute Then AppCommon.SetAppFocus(Me.Handle)
        Me.SetTopLevel(False)
        Me.SetTopLevel(True)
        Me.Activate()
        ResizeControls()

        ' Runs after FillGrid so highlight colours and the timer interval are settled before
        ' tmrPaint is enabled.
        PaintList()
        If ResetWindow Then
            ResetFormPosition()
        End If

        tmrPaint.Enabled = True
    End Sub

    ''' <summary>
    ''' Rebuilds every row from scratch, so row order follows the dictionary's enumeration. With no
    ''' orders the grid keeps one blank row, which PaintList skips because its empty ID cell
    ''' converts to order ID 0. Under On Error Resume Next, a failing cell assignment is skipped and
    ''' the loop carries on.
    ''' </summary>
    Friend Sub FillGrid()
        Dim iOpen As Integer
        On Error Resume Next

        Dim iRow As Integer = 0
        With grd
            .Rows.Clear()
            ' The grid is given one row before the count check, so it is never left without rows.
            .RowCount = 1

            If AppCommon.IBOM.AllOrderDetails.Count > 0 Then
                .RowCount = AppCommon.IBOM.AllOrderDetails.Count
                Dim ovEnum As IEnumerator(Of OrderPlaced) = AppCommon.IBOM.AllOrderDetails.Values.GetEnumerator
                Dim o As OrderPlaced
                While ovEnum.MoveNext
                    o = ovEnum.Current

                    .Rows(iRow).Cells(clmStock).Value = o.StockCode
                    ' A strike is only shown when above 0.01; anything smaller leaves the cell
                    ' blank.
                    If o.Strike > 0.01F Then
                        .Rows(iRow).Cells(clmStrike).Value = FormatNumber(o.Strike, 2)
                    Else
                        .Rows(iRow).Cells(clmStrike).Value = ""
                    End If
                    .Rows(iRow).Cells(clmOptCode).Value = o.OptCode
                    .Rows(iRow).Cells(clmAction).Value = o.IBOrder.Action

                    ' Advisor orders show their profile wrapped in plus signs, e.g. profile ABC
                    ' shows "+ABC+". That text is what the action click later passes as the
                    ' account.
                    If o.IsAdvisorOrder Then
                        .Rows(iRow).Cells(clmAccount).Value = "+" + o.FaProfile + "+"
                    Else
                        .Rows(iRow).Cells(clmAccount).Value = o.Account
                    End If

                    Select Case UCase(CStr(.Rows(iRow).Cells(clmAction).Value))
                        Case "SELL" : .Rows(iRow).Cells(clmAction).Style.ForeColor = AppCommon.GridTextRed
                        Case "BUY" : .Rows(iRow).Cells(clmAction).Style.ForeColor = AppCommon.GridTextGreen
                    End Select

                    ' Calls are labelled CALL. Otherwise PUT is shown only for a strike above 0.5,
                    ' and lower strikes leave the type blank.
                    If o.IsCall Then
                        .Rows(iRow).Cells(clmType).Value = "CALL"
                        .Rows(iRow).Cells(clmType).Style.ForeColor = AppCommon.GridTextGreen
                    Else
                        If o.Strike > 0.5F Then
                            .Rows(iRow).Cells(clmType).Value = "PUT"
                            .Rows(iRow).Cells(clmType).Style.ForeColor = AppCommon.GridTextRed
                        Else
                            .Rows(iRow).Cells(clmType).Value = ""
                        End If
                    End If

                    .Rows(iRow).Cells(clmStatus).Value = o.status
                    ' The hidden ID is formatted with no decimals and read back with CInt by
                    ' PaintList and the cancel click.
                    .Rows(iRow).Cells(clmOrderID).Value = FormatNumber(o.OrderID, 0)

                    ' Quantities for any action other than BUY are negated, so a SELL with 5
                    ' filled and 3 remaining shows -5 and -3. Once anything is filled, the cost
                    ' column shows the bold average fill price and the time column is set. Before
                    ' that, the cost column shows the limit price prefixed by "* ".
                    If o.filled > 0 Then
                        .Rows(iRow).Cells(clmAveCost).Value = FormatNumber(o.avgFillPrice, 2)
                        Select Case UCase(.Rows(iRow).Cells(clmAction).Value)
                            Case "BUY"
                                .Rows(iRow).Cells(clmFilled).Value = FormatNumber(o.filled, 0)
                                .Rows(iRow).Cells(clmQty).Value = FormatNumber(o.remaining, 0)
                            Case Else
                                .Rows(iRow).Cells(clmFilled).Value = FormatNumber(-o.filled, 0)
                                .Rows(iRow).Cells(clmQty).Value = FormatNumber(-o.remaining, 0)
                        End Select
                        .Rows(iRow).Cells(clmAveCost).Style.Font = lblBoldFont.Font
                        .Rows(iRow).Cells(clmFilled).Style.Font = lblBoldFont.Font
                        .Rows(iRow).Cells(clmTime).Value = FormatDateTime(o.lastUpdate, DateFormat.ShortTime)
                    Else
                        Select Case UCase(.Rows(iRow).Cells(clmAction).Value)
                            Case "BUY"
                                .Rows(iRow).Cells(clmQty).Value = FormatNumber(o.remaining, 0)
                            Case Else
                                .Rows(iRow).Cells(clmQty).Value = FormatNumber(-o.remaining, 0)
                        End Select

                        .Rows(iRow).Cells(clmAveCost).Value = "* " + FormatNumber(o.IBOrder.LmtPrice, 2)
                    End If
                    ' Orders with remaining quantity that can still be cancelled get a yellow
                    ' quantity cell. Only those with a positive order ID get the "Cancel" label
                    ' the click handler acts on and count as open; others get a different label
                    ' that the click ignores.
                    If o.remaining > 0 And o.CanCancel Then
                        .Rows(iRow).Cells(clmQty).Style.BackColor = Color.Yellow
                        If (o.OrderID > 0) Then
                            .Rows(iRow).Cells(clmCancel).Value = "Cancel"
                            iOpen += 1
                        Else
                            .Rows(iRow).Cells(clmCancel).Value = "TWS"
                        End If
                    Else
                        .Rows(iRow).Cells(clmQty).Style.BackColor = .BackgroundColor
                        .Rows(iRow).Cells(clmCancel).Value = ""
                    End If

                    iRow += 1
                End While
                If ovEnum IsNot Nothing Then ovEnum.Dispose()
                ' Scrolls to the last row and selects its stock cell.
                .FirstDisplayedScrollingRowIndex = .RowCount - 1
                .Rows(.RowCount - 1).Cells(clmStock).Selected = True
            End If
            .Show()

            If iOpen <> mOpenCount Then UpdateStatus(iOpen)
        End With
    End Sub

    ''' <summary>
    ''' Applies AppCommon's colours to the form, labels and grid. It runs from InitControls and on
    ''' the dark mode event. Rows alternate between two background shades in either mode, and the
    ''' header font is rebuilt bold in both branches.
    ''' </summary>
    Private Sub FixDarkMode()
        On Error Resume Next
        ForeColor = AppCommon.MyForeColor
        BackColor = AppCommon.MyBackColor

        lblTime.ForeColor = ForeColor
        lblStatus.ForeColor = ForeColor
        lblBoldFont.ForeColor = ForeColor
        With grd
            .ForeColor = ForeColor
            .DefaultCellStyle.SelectionBackColor = BackColor
            .DefaultCellStyle.SelectionForeColor = ForeColor

            .RowHeadersDefaultCellStyle.SelectionBackColor = System.Drawing.Color.Empty
            If AppCommon.DarkMode Then
                .RowsDefaultCellStyle.BackColor = Color.Black
                .AlternatingRowsDefaultCellStyle.BackColor = Color.FromArgb(20, 20, 20)
                .EnableHeadersVisualStyles = False
                .ColumnHeadersDefaultCellStyle.ForeColor = Color.White
                .ColumnHeadersDefaultCellStyle.BackColor = Color.Black
                .ColumnHeadersDefaultCellStyle.Font = New Font(grd.Font, FontStyle.Bold)
            Else
                .RowsDefaultCellStyle.BackColor = Color.LightGray
                .AlternatingRowsDefaultCellStyle.BackColor = Color.FromKnownColor(KnownColor.Control)
                .EnableHeadersVisualStyles = True
                .ColumnHeadersDefaultCellStyle.ForeColor = ForeColor
                .ColumnHeadersDefaultCellStyle.BackColor = BackColor
                .ColumnHeadersDefaultCellStyle.Font = New Font(grd.Font, FontStyle.Bold)
            End If

            .BackgroundColor = BackColor
        End With

    End Sub

    ''' <summary>
    ''' Columns are made non-sortable and given manual widths, so the saved widths restored below
    ''' stay as set.
    ''' </summary>
    Private Sub InitControls()
        On Error Resume Next
        With grd
            Dim c As IEnumerator = .Columns.GetEnumerator
            While c.MoveNext
                With CType(c.Current, DataGridViewColumn)
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                End With
            End While
            If TypeOf c Is IDisposable Then CType(c, IDisposable).Dispose()
        End With
        picTopMostOff.Left = 0
        picTopMostOn.Left = 0
        FixDarkMode()

        grd.Columns.Item(clmOrderID).Visible = False

        Dim sTemp As String
        Dim i As Integer
        Dim iWidth As Integer
        ' Widths come from the Col0, Col1, ... values. A number below MinColWidth is raised to it,
        ' e.g. a stored 5 becomes MinColWidth if that is larger; non-numeric text is ignored.
        For i = 0 To grd.Columns.Count
            sTemp = CStr(My.Computer.Registry.GetValue(RegPath, "Col" + i.ToString, ""))
            If Len(sTemp) > 0 Then
                If Integer.TryParse(sTemp, iWidth) Then
                    If iWidth >= MinColWidth Then
                        grd.Columns.Item(i).Width = iWidth
                    Else
                        grd.Columns.Item(i).Width = MinColWidth
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' The two picture boxes share Left 0 and act as one toggle, with only one visible at a time.
    ''' vblnStore decides whether the choice is saved; Display passes False so restoring the setting
    ''' does not rewrite it.
    ''' </summary>
    Private Sub MakeTopMost(vState As Boolean, vblnStore As Boolean)
        On Error Resume Next
        picTopMostOff.Visible = Not vState
        picTopMostOn.Visible = vState
        TopMost = vState

        If vblnStore Then
            Dim sTemp As String = ""
            If vState Then sTemp = "1"
            My.Computer.Registry.SetValue(RegPath, "OnTop", sTemp)
        End If
    End Sub

    ''' <summary>
    ''' Applies the saved window bounds through libStrings; with no saved value, the designer
    ''' position stays.
    ''' </summary>
    Private Sub MoveIntoPlace()
        On Error Resume Next
        Dim RegKey As String = "Location"
        Dim sLoc As String = CStr(My.Computer.Registry.GetValue(RegPath, RegKey, ""))
        If Len(sLoc) > 0 Then
            libStrings.FormDimensionsFromString(Me, sLoc)
        End If

    End Sub

    ''' <summary>
    ''' Refreshes rows in place on each timer tick without rebuilding the grid. Status is refreshed
    ''' for every matched row, but the other cells are only rewritten while that order's
    ''' HighlightCountdown is above 0. Rows whose ID is not in the dictionary are left untouched.
    ''' </summary>
    Friend Sub PaintList()
        On Error Resume Next

        Dim iRow As Integer = 0
        Dim iOrderID As Integer
        Dim teOrder As OrderPlaced
        Dim bNeedFaster As Boolean
        Dim iOpen As Integer
        With grd
            For iRow = 0 To .RowCount - 1
                iOrderID = CInt(.Rows(iRow).Cells(clmOrderID).Value)
                If AppCommon.IBOM.AllOrderDetails.ContainsKey(iOrderID) Then
                    teOrder = AppCommon.IBOM.AllOrderDetails(iOrderID)

                    .Rows(iRow).Cells(clmStatus).Value = teOrder.status

                    ' The countdown is decremented before the Select. Starting from 20, the 5th
                    ' tick reaches 15 and paints YellowGreen, the 10th reaches 10 and paints
                    ' Bisque, and the 19th reaches 1 and restores the background. The 20th tick
                    ' reaches 0, so at 150 ms the highlight lasts about 3 seconds; ticks in
                    ' between keep the previous colour.
                    If teOrder.HighlightCountdown > 0 Then
                        bNeedFaster = True
                        teOrder.HighlightCountdown -= 1

                        Select Case teOrder.HighlightCountdown
                            Case 1
                                .Rows(iRow).Cells(clmAveCost).Style.BackColor = AppCommon.MyBackColor
                            Case 10
                                .Rows(iRow).Cells(clmAveCost).Style.BackColor = Color.Bisque
                            Case 15
                                .Rows(iRow).Cells(clmAveCost).Style.BackColor = Color.YellowGreen

                        End Select
                        ' Filled and quantity copy the cost cell's colour, but the quantity cell
                        ' is set back to yellow below if the order is still cancellable.
                        .Rows(iRow).Cells(clmFilled).Style.BackColor = .Rows(iRow).Cells(clmAveCost).Style.BackColor
                        .Rows(iRow).Cells(clmQty).Style.BackColor = .Rows(iRow).Cells(clmAveCost).Style.BackColor

                        If teOrder.IsCall Then
                            .Rows(iRow).Cells(clmType).Value = "CALL"
                            .Rows(iRow).Cells(clmType).Style.ForeColor = AppCommon.GridTextGreen
                        Else
                            If teOrder.Strike > 0.5F Then
                                .Rows(iRow).Cells(clmType).Value = "PUT"
                                .Rows(iRow).Cells(clmType).Style.ForeColor = AppCommon.GridTextRed
                            End If
                        End If

                        If teOrder.filled > 0 Then
                            .Rows(iRow).Cells(clmAveCost).Value = FormatNumber(teOrder.avgFillPrice, 2)
                            Select Case UCase(.Rows(iRow).Cells(clmAction).Value)
                                Case "BUY"
                                    .Rows(iRow).Cells(clmFilled).Value = FormatNumber(teOrder.filled, 0)
                                    .Rows(iRow).Cells(clmQty).Value = FormatNumber(teOrder.remaining, 0)
                                Case Else
                                    .Rows(iRow).Cells(clmFilled).Value = FormatNumber(-teOrder.filled, 0)
                                    .Rows(iRow).Cells(clmQty).Value = FormatNumber(-teOrder.remaining, 0)
                            End Select

                            .Rows(iRow).Cells(clmAveCost).Style.Font = lblBoldFont.Font
                            .Rows(iRow).Cells(clmFilled).Style.Font = lblBoldFont.Font

                            .Rows(iRow).Cells(clmTime).Value = FormatDateTime(teOrder.lastUpdate, DateFormat.ShortTime)
                        Else
                            Select Case UCase(.Rows(iRow).Cells(clmAction).Value)
                                Case "BUY"
                                    .Rows(iRow).Cells(clmQty).Value = FormatNumber(teOrder.remaining, 0)
                                Case Else
                                    .Rows(iRow).Cells(clmQty).Value = FormatNumber(-teOrder.remaining, 0)
                            End Select
                            .Rows(iRow).Cells(clmAveCost).Value = "* " + FormatNumber(teOrder.IBOrder.LmtPrice, 2)
                        End If
                        If teOrder.remaining > 0 And teOrder.CanCancel Then
                            .Rows(iRow).Cells(clmQty).Style.BackColor = Color.Yellow
                            If teOrder.OrderID > 0 Then
                                .Rows(iRow).Cells(clmCancel).Value = "Cancel"
                                iOpen += 1
                            Else
                                .Rows(iRow).Cells(clmCancel).Value = "TWS"
                            End If
                        Else
                            .Rows(iRow).Cells(clmQty).Style.BackColor = .BackgroundColor
                            .Rows(iRow).Cells(clmCancel).Value = ""
                        End If

                    Else
                        'update the outstanding qty. (needed to NOT use the cancel button instead of shift+Del)
                        If teOrder.remaining > 0 And teOrder.CanCancel Then
                            ' This branch keeps the open count complete even for rows with no
                            ' active highlight.
                            If teOrder.OrderID > 0 Then
                                iOpen += 1
                            End If
                        End If
                    End If

                End If
            Next
            .Show()
            If iOpen <> mOpenCount Then UpdateStatus(iOpen)

            ' A single row still counting down keeps the timer fast; once every countdown reaches
            ' 0, the next interval is 3000 ms.
            If bNeedFaster Then
                tmrPaint.Interval = FastUpdate
            Else
                tmrPaint.Interval = SlowUpdate
            End If
        End With
    End Sub

    ''' <summary>
    ''' Moves the window to the top-left corner; used by Display(True) and by the Alt+Z check in
    ''' frm_KeyUp.
    ''' </summary>
    Private Sub ResetFormPosition()
        On Error Resume Next
        Me.Left = 0
        Me.Top = 0
    End Sub

    ''' <summary>
    ''' The grid fills everything except a 20 pixel strip at the bottom, which holds the time and
    ''' status labels, the on-top toggle, the settings icon and the cancel-all button.
    ''' </summary>
    Private Sub ResizeControls()
        On Error Resume Next
        grd.Height = ClientSize.Height - 20
        grd.Width = ClientSize.Width - 2 * grd.Left

        lblTime.Top = ClientSize.Height - 20 + 3
        lblStatus.Top = lblTime.Top

        picTopMostOff.Top = lblTime.Top - 1
        picTopMostOn.Top = lblTime.Top - 1


        ' The status label starts at 74% of the grid width and stretches to the settings icon
        ' pinned at the right edge.
        lblStatus.Left = CInt(grd.Width * 0.74)
        lblStatus.Width = ClientSize.Width - lblStatus.Left - picSettingsBuySell.Width
        picSettingsBuySell.Left = ClientSize.Width - picSettingsBuySell.Width
        picSettingsBuySell.Top = lblTime.Top - 1

        cmdCancelEverything.Top = lblTime.Top - 3
        ' The button is placed 40% of the way across the free width; e.g. a client width of 800
        ' and button width of 100 give Left 280.
        cmdCancelEverything.Left = CInt((ClientSize.Width - cmdCancelEverything.Width) * 0.4)
    End Sub

    ''' <summary>
    ''' Called per order update. It restarts the 20-tick highlight, and disabling then re-enabling
    ''' the timer makes the next tick come one fast interval from now instead of waiting out up to
    ''' 3000 ms.
    ''' </summary>
    Friend Sub OrderStatusUpdate(o As OrderPlaced)
        On Error Resume Next
        HighlightsNeeded = True
        o.HighlightCountdown = 20
        If Not o.Painted Then UpdateRows = True
        tmrPaint.Enabled = False
        tmrPaint.Interval = FastUpdate
        tmrPaint.Enabled = True
    End Sub

    ''' <summary>
    ''' 0 clears the label, 1 uses the singular, and e.g. 3 shows "3 Open Orders".
    ''' </summary>
    Private Sub UpdateStatus(iNewCount As Integer)
        On Error Resume Next
        mOpenCount = iNewCount
        Select Case mOpenCount
            Case 0 : lblStatus.Text = ""
            Case 1 : lblStatus.Text = "1 Open Order"
            Case Else : lblStatus.Text = mOpenCount.ToString + " Open Orders"
        End Select
    End Sub


    Private Sub grd_CellMouseDown(sender As Object, e As DataGridViewCellMouseEventArgs) Handles grd.CellMouseDown
        On Error Resume Next
        Dim iRow As Integer = e.RowIndex

        ' Stock-column clicks with the right button send the code through SendStockCodeMini. Left
        ' clicks change the current stock only when the code differs.
        If e.ColumnIndex >= 0 And iRow >= 0 Then 'must do, else header row cause errors.
            Select Case e.ColumnIndex
                Case clmStock
                    'must check each cell as can be blank, not match column
                    Dim sStock As String = CStr(grd.Rows(iRow).Cells(clmStock).Value)
                    If Len(sStock) > 0 Then
                        If e.Button = MouseButtons.Right Then
                            AppCommon.SendStockCodeMini(sStock)
                        ElseIf e.Button = MouseButtons.Left Then
                            If sStock <> AppCommon.CurrentStockCode Then AppCommon.SendStockCodeChange(sStock)
                        End If
                    End If

                ' Action-column clicks need a stock, option code and account. SELL rows start a
                ' close confirmation; any other action starts a buy confirmation, passing whether
                ' the right button was used.
                Case clmAction
                    Dim sStock As String = CStr(grd.Rows(iRow).Cells(clmStock).Value)
                    If Len(sStock) > 0 Then
                        Dim bRight As Boolean = False
                        If e.Button = MouseButtons.Right Then bRight = True

                        Dim sOptCode As String = grd.Rows(iRow).Cells(clmOptCode).Value.ToString
                        If Len(sOptCode) > 0 Then
                            Dim sAccount As String = CStr(grd.Rows(iRow).Cells(clmAccount).Value)
                            If Len(sAccount) > 0 Then
                                Select Case UCase(grd.Rows(iRow).Cells(clmAction).Value)
                                    Case "SELL"
                                        AppCommon.OSM.StartCloseConfirm(sOptCode, sStock, False, True, True, False, sAccount)
                                    Case Else
                                        AppCommon.OSM.StartBuyConfirm(sOptCode, sStock, bRight, True, True, sAccount)
                                End Select
                            End If
                        End If
                    End If

                ' A zero order ID or zero quantity only shows a message. Because quantities for
                ' non-BUY rows are negative, "not zero" rather than "positive" is what lets them
                ' through. Only rows labelled "Cancel" send a cancel request.
                Case clmCancel
                    Dim iOrderID As Integer = CInt(grd.Rows(iRow).Cells(clmOrderID).Value)
                    If iOrderID = 0 Then
                        AppCommon.AudioMessageAndBox("Open Orders", "Order ID is unknown.", 4)
                    Else
                        Dim iRemaining As Integer = CInt(grd.Rows(iRow).Cells(clmQty).Value)
                        If iRemaining <> 0 Then
                            If grd.Rows(iRow).Cells(clmCancel).Value = "Cancel" Then
                                AppCommon.IBOM.CancelOrder(iOrderID)
                                Dim teOrder As OrderPlaced = AppCommon.IBOM.AllOrderDetails.Item(iOrderID)
                                teOrder.HighlightCountdown = 20 'ensure the repaint loop catches the change.
                            End If
                        Else
                            AppCommon.AudioMessageAndBox("Open Orders", "Nothing left to cancel.", 4)
                        End If
                    End If

                ' Clicks on any other column open StartOptionX for the row's option code, passing
                ' the right-button flag.
                Case Else
                    'must check each cell as can be blank, not match column
                    Dim sStock As String = CStr(grd.Rows(iRow).Cells(clmStock).Value)
                    If Len(sStock) > 0 Then
                        Dim bRight As Boolean = False
                        If e.Button = MouseButtons.Right Then bRight = True

                        Dim sOptCode As String = grd.Rows(iRow).Cells(clmOptCode).Value.ToString
                        If Len(sOptCode) > 0 Then
                            AppCommon.OSM.StartOptionX(sOptCode, sStock, bRight)
                        End If

                    End If
            End Select

        End If
    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        On Error Resume Next

        ' Messages matching WM_MenuChar get AppCommon.TellWinProcIgnore as their result and skip
        ' the base procedure; all others are handled normally.
        Select Case m.Msg
            Case WM_MenuChar
                m.Result = AppCommon.TellWinProcIgnore

            Case Else
                MyBase.WndProc(m) ' pass on to base form procedure 
        End Select
    End Sub

    ''' <summary>
    ''' Clears the visible flag so the next Display redoes the first-time setup. The subkey below
    ''' HKEY_CURRENT_USER is created before any values are written.
    ''' </summary>
    Private Sub frm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        On Error Resume Next
        AppCommon.OpenOrdersVisible = False

        Dim RegKey As String = ""
        Dim RegData As String

        My.Computer.Registry.CurrentUser.CreateSubKey(RegPath.Substring("HKEY_CURRENT_USER\".Length)).Close()
        RegKey = "Location"
        RegData = libStrings.FormDimensionsToString(Me, False, False)
        My.Computer.Registry.SetValue(RegPath, RegKey, RegData)
        Dim iWidth As Integer
        Dim iCol As Integer = 0
        For Each gCol As DataGridViewColumn In grd.Columns
            iWidth = gCol.Width
            RegData = iWidth.ToString
            ' Widths below MinColWidth are not written, so the previously stored value for that
            ' column stays.
            If iWidth >= MinColWidth Then ' have a min reg size.
                My.Computer.Registry.SetValue(RegPath, "Col" + iCol.ToString, RegData)
            End If
            iCol += 1
        Next
    End Sub

    Private Sub frm_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        ' AppCommon.ProcessKeystroke gets the first chance at every key. Only unhandled keys reach
        ' the Alt+Z position reset.
        e.Handled = AppCommon.ProcessKeystroke(e.KeyCode, e.Shift, e.Control, e.Alt, Me)
        If Not e.Handled Then
            If AppCommon.LastKeyALTZ Then
                ResetFormPosition()
            End If
        End If
    End Sub

    Private Sub frm_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
        ResizeControls()
    End Sub

    Private Sub frm_MinMaxWindow(sender As Object, e As EventArgs) Handles Me.SizeChanged
        On Error Resume Next
        ' Layout is skipped while minimized, since the client area then has no usable size for the
        ' height and width arithmetic.
        If Me.WindowState = FormWindowState.Minimized Then Exit Sub
        ResizeControls()
    End Sub


    Private Sub picSettingsBuySell_Click(sender As Object, e As EventArgs) Handles picSettingsBuySell.Click
        On Error Resume Next
        ' Which settings form opens depends on AppCommon.RM.SPXMode.
        If AppCommon.RM.SPXMode Then
            frmBuySellSPX.Display(False)
        Else
            frmBuySellSettings.Display(False)
        End If
    End Sub

    Private Sub picTopMostOff_Click(sender As Object, e As EventArgs) Handles picTopMostOff.Click
        On Error Resume Next
        ' Clicking the visible off icon turns topmost on and stores it; the on icon below does the
        ' reverse.
        MakeTopMost(True, True)
    End Sub

    Private Sub picTopMostOn_Click(sender As Object, e As EventArgs) Handles picTopMostOn.Click
        On Error Resume Next
        MakeTopMost(False, True)
    End Sub

    Private Sub tmrPaint_Tick(sender As Object, e As EventArgs) Handles tmrPaint.Tick
        On Error Resume Next
        ' A pending rebuild runs before PaintList, so rows for newly seen orders exist before the
        ' in-place refresh.
        If UpdateRows Then
            UpdateRows = False
            FillGrid()
        End If

        PaintList()
        ' The label records the time of the last tick, including slow 3000 ms ticks with no
        ' changes.
        lblTime.Text = "Last Update " + FormatDateTime(Now(), DateFormat.LongTime)
    End Sub

    Private Sub cmdCancelEverything_Click(sender As Object, e As EventArgs) Handles cmdCancelEverything.Click
        On Error Resume Next
        ' Cancels through AppCommon.IBOM in one call; the grid picks up the new states on later
        ' timer ticks.
        AppCommon.IBOM.CancelAllPending()
    End Sub

    Private Sub tmrCleanup_Tick(sender As Object, e As EventArgs) Handles tmrCleanup.Tick
        On Error Resume Next
        ' Always does a full rebuild and repaint, so any pending UpdateRows request is cleared as
        ' already covered.
        UpdateRows = False
        FillGrid()
        PaintList()
    End Sub

    Public Sub AppFormEvent(eType As FormEventTypes) Implements IAppEventsInterface.AppFormEvent
        ' Only the dark mode event is handled; other event types are ignored.
        Select Case eType
            Case FormEventTypes.feDarkMode
                FixDarkMode()
        End Select
    End Sub
End Class
End Namespace
