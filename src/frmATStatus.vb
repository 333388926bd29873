' Runs the auto-trade status window: showing it starts the auto-trade timer and an ATOptionThread,
' loads the per-strategy trade settings from the registry, and restores the saved window position.
' A one-second timer copies the thread's sums and counts onto labels and, during certain seconds
' of each minute, asks the thread to log them. A separate one-shot timer writes the subscribed put
' and call options of the visible trade window into shared memory. Closing the form stops the
' timers and the thread and saves the window position.
Imports System.IO

Namespace IB_Data_Feed
Public Class frmATStatus
    Implements IAppEventsInterface

    Friend rBM As StockBarManager

    Const RegPath As String = "HKEY_CURRENT_USER\Software\ZalroRa\IBAutoTrade"
    Const CByte1 As Byte = &H1
    Const CByte253 As Byte = &HFD
    ''' <summary>
    ''' Rolling sequence byte written ahead of each call block. It runs 1 through 253 and then wraps
    ''' to 1, so after the first write it is never 0 and never reaches 255, where Byte addition
    ''' would overflow.
    ''' </summary>
    Dim mbytIncrement As Byte

    Public ATOptThread As ATOptionThread

#Region "Properties / Shared Methods"

    Private FastExport As Boolean
    Friend SimMode As Boolean

    ''' <summary>
    ''' The first call starts everything up; later calls only bring the existing window forward.
    ''' MoveIntoPlace runs before Show so the restored bounds take effect before the window appears.
    ''' The thread is created before tmrSecond is enabled because every tick reads from ATOptThread.
    ''' </summary>
    Friend Sub Display()
        On Error Resume Next
        If Me.Visible = False Then
            SharedFunctions.StartAutoTradeTimer()
            AppCommon.ATStatusVisible = True
            MoveIntoPlace()
            Me.Show()
            ATOptThread = New ATOptionThread
            ATOptThread.Start()
            tmrSecond.Enabled = True
            rBM = AppCommon.BM
            ReadTradeSettings()

        Else 'it's already visible, let the user know the prog is running.
            Me.BringToFront()
            If AppCommon.FirstMinute = False Then
                AppCommon.SetAppFocus(Me.Handle)
            Else ' normally launching this can set trend, which raises focus to Options-side.
                ' however, during First-Minute, we don't wanna touch existing focus.
            End If
            ' further, for multitouch or gesture-oriented interfaces...
            ' This code causes Windows-7 to ignore the programmatically-raised window as "non-foreground".
            Me.SetTopLevel(False)
            Me.SetTopLevel(True)
            Me.Activate()
            LogCommand("Give Focus", 0)
        End If

        If Me.WindowState = FormWindowState.Minimized Then
            Me.WindowState = FormWindowState.Normal
        End If

    End Sub
    ''' <summary>
    ''' Formats with no decimals and no digit grouping, so 1500 shows as "Delta: 1500".
    ''' </summary>
    Friend Sub SetDelta(ByVal vintDelta As Integer)
        lblComment.Text = "Delta: " & FormatNumber(vintDelta, 0, TriState.False, TriState.False, TriState.False)
    End Sub

#End Region

#Region "Public Methods"

    Friend Sub LogAction(ByVal RefID As Integer, ByVal Code As String, ByVal msg As String)
        On Error Resume Next

        ' The old row count is the index of the row that the next line adds, so each entry is
        ' appended at the bottom of the grid.
        Dim index As Integer = grd.RowCount
        grd.RowCount = index + 1
        With grd.Rows(index)
            .Cells(0).Value = Now.ToLongTimeString
            .Cells(1).Value = RefID.ToString
            .Cells(2).Value = Code
            .Cells(3).Value = msg
        End With

    End Sub
    Friend Sub LogCommand(ByVal vstrAction As String, ByVal CommandID As Integer)
        On Error Resume Next

        ' Appends a row in the same way as LogAction, with "Cmd" in the code column.
        Dim index As Integer = grd.RowCount
        grd.RowCount = index + 1
        With grd.Rows(index)
            .Cells(0).Value = Now.ToLongTimeString
            .Cells(1).Value = CommandID.ToString
            .Cells(2).Value = "Cmd"
            .Cells(3).Value = vstrAction
        End With

    End Sub
    Friend Sub ActionRequest(ByRef bytAction() As Byte, ByRef bytActionType As Byte)
        On Error Resume Next

        Select Case bytActionType
            Case 1
        End Select

    End Sub
    ''' <summary>
    ''' Bit 3 of the "Boxes" value picks sim or live mode, and bits 0 to 2 switch the three
    ''' strategies on or off. For example, "9" (bits 0 and 3) gives sim mode with only ATLight
    ''' active. An empty or non-numeric value fails the conversion, so under Resume Next intValue
    ''' stays 0: live mode with all three strategies inactive.
    ''' </summary>
    Friend Sub ReadTradeSettings()
        On Error Resume Next

        Dim TradeSettPath As String = "HKEY_CURRENT_USER\Software\ZalroRa\DayTrade\ATControl"
        Dim strValue As String = My.Computer.Registry.GetValue(TradeSettPath, "Boxes", "")
        Dim intValue As Integer = strValue

        If (intValue And 1 << 3) = 1 << 3 Then
            ' The focus call runs only when the mode actually changes, so repeated reads do not
            ' keep shifting focus.
            If SimMode = False Then
                AppCommon.SetFocusFastSimTrade(False)
                SimMode = True
            End If
            lblSim.Text = "SIM MODE"
        Else
            If SimMode Then
                AppCommon.SetFocusFastTrade(False)
                SimMode = False
            End If
            lblSim.Text = "LIVE MODE"
        End If

        With AppCommon.ATLight
            .Active = (intValue And 1 << 0) > 0
            ' Each strategy reads its own numbered keys (0, 1, 2), with defaults of 20 for delta,
            ' 120 for seconds and 5 for take-profit when a key is missing.
            .Delta = CInt(CStr(My.Computer.Registry.GetValue(TradeSettPath, "Delta0", "20")))
            .SecondsMax = CInt(CStr(My.Computer.Registry.GetValue(TradeSettPath, "Sec0", "120")))
            .TakeProfit = CInt(CStr(My.Computer.Registry.GetValue(TradeSettPath, "TP0", "5")))
        End With
        With AppCommon.ATJefferson
            .Active = (intValue And 1 << 1) > 0
            .Delta = CInt(CStr(My.Computer.Registry.GetValue(TradeSettPath, "Delta1", "20")))
            .SecondsMax = CInt(CStr(My.Computer.Registry.GetValue(TradeSettPath, "Sec1", "120")))
            .TakeProfit = CInt(CStr(My.Computer.Registry.GetValue(TradeSettPath, "TP1", "5")))
        End With
        With AppCommon.ATMerge
            .Active = (intValue And 1 << 2) > 0
            .Delta = CInt(CStr(My.Computer.Registry.GetValue(TradeSettPath, "Delta2", "20")))
            .SecondsMax = CInt(CStr(My.Computer.Registry.GetValue(TradeSettPath, "Sec2", "120")))
            .TakeProfit = CInt(CStr(My.Computer.Registry.GetValue(TradeSettPath, "TP2", "5")))
        End With


    End Sub
    Friend Sub TrendLineChange(ByVal bytDirection As Byte)
        On Error Resume Next

        ' Codes 1 and 2 mean up, &H11 and &H12 mean down, and 0 means old. The direction byte is
        ' also logged as the command ID, so the log keeps the raw code.
        Select Case bytDirection
            Case 0
                lblComment.Text = "Trend old"
            Case 1, 2
                lblComment.Text = "Trend: Up"
            Case &H11, &H12
                lblComment.Text = "Trend: Down"
            Case Else
                lblComment.Text = "Trend: Unknown"
        End Select
        LogCommand(lblComment.Text, bytDirection)

    End Sub
    ''' <summary>
    ''' Writes two blocks to SMATOut. The put block holds a count byte followed by each packed put.
    ''' The call block holds the sequence byte, the last tick price as a Single, a count byte and
    ''' each packed call. FastTrade wins over FastSimTrade when both are visible, and nothing is
    ''' written when neither is.
    ''' </summary>
    Private Sub PackOptions()
        On Error Resume Next

        If AppCommon.FastTradeVisible Then
            With FastTrade
                Using stmx As New IO.MemoryStream
                    Using bin As New BinaryWriter(stmx)
                        bin.Write(CByte(.LastSubscribedPuts.Count))
                        For Each obj As OptionInfo In .LastSubscribedPuts
                            ' An option with a price entry in OSM is packed with that price;
                            ' otherwise it falls back to PackNoPrice.
                            If AppCommon.OSM.Items.ContainsKey(obj.ConId) Then
                                Dim opx As OptionPrice = AppCommon.OSM.Items(obj.ConId)
                                Dim bytOut As Byte() = obj.Pack(opx)
                                bin.Write(bytOut)
                            Else
                                Dim bytOut As Byte() = obj.PackNoPrice()
                                bin.Write(bytOut)
                            End If
                        Next
                        ' The put block goes to WriteBytes with 2048 as its second argument, not
                        ' the 7 used for the call block.
                        AppSharedMemory.SMATOut.WriteBytes(stmx.ToArray, 2048)
                    End Using
                End Using
                Using stmx As New IO.MemoryStream
                    Using bin As New BinaryWriter(stmx)
                        mbytIncrement += CByte1
                        ' Increments before testing, so 253 becomes 254, fails the test and is
                        ' reset to 1.
                        If mbytIncrement > CByte253 Then
                            mbytIncrement = 1
                        End If
                        bin.Write(mbytIncrement)
                        Dim fltLast As Single = AppCommon.TM.LastTickPrice("SPX")
                        bin.Write(fltLast)
                        bin.Write(CByte(.LastSubscribedCalls.Count))
                        For Each obj As OptionInfo In .LastSubscribedCalls
                            If AppCommon.OSM.Items.ContainsKey(obj.ConId) Then
                                Dim opx As OptionPrice = AppCommon.OSM.Items(obj.ConId)
                                Dim bytOut As Byte() = obj.Pack(opx)
                                bin.Write(bytOut)
                            Else
                                Dim bytOut As Byte() = obj.PackNoPrice()
                                bin.Write(bytOut)
                            End If
                        Next
                        AppSharedMemory.SMATOut.WriteBytes(stmx.ToArray, 7)
                    End Using
                End Using
            End With

        ElseIf AppCommon.FastSimTradeVisible Then
            With FastSimTrade
                ' The same two-block layout as the FastTrade branch, filled from FastSimTrade's
                ' lists.
                Using stmx As New IO.MemoryStream
                    Using bin As New BinaryWriter(stmx)
                        bin.Write(CByte(.LastSubscribedPuts.Count))
                        For Each obj As OptionInfo In .LastSubscribedPuts
                            If AppCommon.OSM.Items.ContainsKey(obj.ConId) Then
                                Dim opx As OptionPrice = AppCommon.OSM.Items(obj.ConId)
                                Dim bytOut As Byte() = obj.Pack(opx)
                                bin.Write(bytOut)
                            Else
                                Dim bytOut As Byte() = obj.PackNoPrice()
                                bin.Write(bytOut)
                            End If
                        Next
                        AppSharedMemory.SMATOut.WriteBytes(stmx.ToArray, 2048)
                    End Using
                End Using
                Using stmx As New IO.MemoryStream
                    Using bin As New BinaryWriter(stmx)
                        mbytIncrement += CByte1
                        If mbytIncrement > CByte253 Then
                            mbytIncrement = 1
                        End If
                        bin.Write(mbytIncrement)
                        Dim fltLast As Single = AppCommon.TM.LastTickPrice("SPX")
                        bin.Write(fltLast)
                        bin.Write(CByte(.LastSubscribedCalls.Count))
                        For Each obj As OptionInfo In .LastSubscribedCalls
                            If AppCommon.OSM.Items.ContainsKey(obj.ConId) Then
                                Dim opx As OptionPrice = AppCommon.OSM.Items(obj.ConId)
                                Dim bytOut As Byte() = obj.Pack(opx)
                                bin.Write(bytOut)
                            Else
                                Dim bytOut As Byte() = obj.PackNoPrice()
                                bin.Write(bytOut)
                            End If
                        Next
                        AppSharedMemory.SMATOut.WriteBytes(stmx.ToArray, 7)
                    End Using
                End Using
            End With
        End If

    End Sub

#End Region

#Region "Private Methods"

    Private Sub MoveIntoPlace()
        On Error Resume Next

        ' Reads the bounds string saved by frm_FormClosing. With no saved value, the form opens at
        ' the top-left corner.
        Dim LocationName As String = "Location"
        Dim strValue As String = My.Computer.Registry.GetValue(RegPath, LocationName, "")
        If Len(strValue) > 0 Then
            libStrings.FormDimensionsFromString(Me, strValue)
        Else
            Me.Left = 0
            Me.Top = 0
        End If

    End Sub
    ''' <summary>
    ''' Called from the Alt-Z key handling to bring back a window that has been lost off screen.
    ''' </summary>
    Private Sub ResetFormPosition()
        On Error Resume Next

        Me.Left = 0
        Me.Top = 0
        Me.WindowState = FormWindowState.Normal

    End Sub
    Private Sub ResizeControls()
        On Error Resume Next

        Dim hgt As Integer = Me.ClientSize.Height
        Dim wdt As Integer = Me.ClientSize.Width
        ' The grid fills the client area from its own top edge down to the bottom, and lblSim
        ' stays aligned to the right edge.
        grd.Height = hgt - grd.Top
        grd.Width = wdt
        lblSim.Left = wdt - lblSim.Width

    End Sub

    Private Sub frm_MinMaxWindow(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        On Error Resume Next

        ' A minimized form has no usable client area, so resizing is skipped until the window is
        ' restored.
        If Me.WindowState <> FormWindowState.Minimized Then
            ResizeControls()
        Else 'minimized, do nothing
        End If

    End Sub
    Private Sub frm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        On Error Resume Next

        AppCommon.ATStatusVisible = False
        tmrSecond.Enabled = False
        SharedFunctions.StopAutoTradeTimer()
        ' Asks the option thread to stop rather than ending it directly.
        ATOptThread.KeepRunning = False

        ' The hive prefix is stripped because CreateSubKey works relative to CurrentUser. The key
        ' is opened and closed at once, only so that it exists before SetValue writes the
        ' location.
        My.Computer.Registry.CurrentUser.CreateSubKey(RegPath.Substring("HKEY_CURRENT_USER\".Length)).Close()
        Const LocationName As String = "Location"
        Dim strValue As String = libStrings.FormDimensionsToString(Me, False, False)
        My.Computer.Registry.SetValue(RegPath, LocationName, strValue)

    End Sub
    Private Sub frm_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        On Error Resume Next

        ' Global shortcuts get the first chance at the key. The local reset runs only if no global
        ' shortcut handled it.
        e.Handled = AppCommon.ProcessKeystroke(e.KeyCode, e.Shift, e.Control, e.Alt, Me)
        If Not e.Handled Then
            ' Alt-z - reset location
            If AppCommon.LastKeyALTZ = True Then ResetFormPosition()

        End If

    End Sub

#End Region

    Public Sub AppFormEvent(eType As FormEventTypes) Implements IAppEventsInterface.AppFormEvent

    End Sub


    Private Sub tmrSendContracts_Tick(sender As Object, e As EventArgs) Handles tmrSendContracts.Tick
        On Error Resume Next

        ' Disables itself on each tick, so one enable produces one export. When the market is
        ' closed, that tick sends nothing.
        tmrSendContracts.Enabled = False
        If AppCommon.MarketOpen Then
            PackOptions()
        End If
    End Sub

    Private Sub tmrSecond_Tick(sender As Object, e As EventArgs) Handles tmrSecond.Tick
        On Error Resume Next

        With ATOptThread
            ' AddNumbers is called only while the Fast Export box is checked.
            If FastExport Then .AddNumbers()

            lblBidSumCall.Text = FormatNumber(.LastPriceSumCall, 2)
            lblBidSumPut.Text = FormatNumber(.LastPriceSumPut, 2)
            lblCallCount.Text = .PriceCallCount
            lblPutCount.Text = .PricePutCount

            ' Logging happens only during seconds 4 to 10 and 15 to 20 of each minute, and only
            ' once MarketMinutes is above 0.
            Select Case Second(Now)
                Case 4 To 10, 15 To 20
                    ' Ignore #s 0 through 3
                    ' should be reserved for S&P data 0 to 2
                    ' 16 is average packet time
                    If AppCommon.MarketMinutes > 0 Then
                        .LogNumbers()
                    End If

            End Select

        End With


    End Sub

    Private Sub chkFastExport_CheckedChanged(sender As Object, e As EventArgs) Handles chkFastExport.CheckedChanged
        On Error Resume Next

        FastExport = chkFastExport.Checked
    End Sub

    ''' <summary>
    ''' Also resizes at the end of a drag, alongside the SizeChanged handler.
    ''' </summary>
    Private Sub frmATStatus_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
        On Error Resume Next

        ResizeControls()
    End Sub
End Class
End Namespace
