' Shows a debug window listing the option price entries held in AppCommon.OSM in a grid, and
' refreshes it every three seconds with a timer. Display restores the saved window location from
' the registry only when AppCommon.OptionDebugVisible is false, then brings the form forward,
' paints the list and starts the timer. PaintList rebuilds every row from OSM.Items on each call.
' Closing clears the visibility flag, stops the timer and writes the window dimensions back to the
' same registry value. Clicking a stock code cell passes that code on through SendStockCode calls.
Option Strict Off
Option Explicit On

Namespace IB_Data_Feed
Friend Class frmDebugSnap
    Implements IAppEventsInterface

    ''' <summary>
    ''' MoveIntoPlace reads the "Location" value from this key and the closing handler writes it;
    ''' CreateSubKey gets the same path with the hive prefix removed.
    ''' </summary>
    Private Const RegPath As String = "HKEY_CURRENT_USER\Software\ZalroRa\IBOptionDebug"
    Friend Sub Display(Optional ByVal ResetWindow As Boolean = False)
        On Error Resume Next

        ' Only a Display made while the flag is false resets the grid and restores the position;
        ' later calls go straight to bringing the form forward and repainting.
        If Not AppCommon.OptionDebugVisible = True Then
            lblSFIDs.Text = ""
            InitControls()
            MoveIntoPlace()
            Me.Show()
            If Me.WindowState = System.Windows.Forms.FormWindowState.Minimized Then
                Me.WindowState = System.Windows.Forms.FormWindowState.Normal
            End If
            ' The saved bounds are applied again after Show and after restoring from minimized, so
            ' they land on the visible window in its normal state.
            MoveIntoPlace()
            AppCommon.OptionDebugVisible = True
            ResizeControls()
        End If

        grd.Top = lblSFIDs.Height + 2
        If Me.WindowState = System.Windows.Forms.FormWindowState.Minimized Then
            Me.WindowState = System.Windows.Forms.FormWindowState.Normal
        End If

        Me.Visible = True
        Me.BringToFront()
        ' SetAppFocus is skipped while AppCommon.FirstMinute is set; the other focus steps still
        ' run.
        If Not AppCommon.FirstMinute Then SetAppFocus(Me.Handle)
        Me.SetTopLevel(False)
        Me.SetTopLevel(True)
        Me.Activate()
        AppCommon.OptionDebugVisible = True

        PaintList()

        ' Each Display restarts the 3000 ms timer, and its Tick repaints while the visibility flag
        ' stays set.
        tmrUpdate.Interval = 3000
        tmrUpdate.Enabled = True

        If ResetWindow Then ResetFormPosition()

    End Sub

    Private Sub InitControls()
        On Error Resume Next

        ' set defaults
        Dim otherobj As System.Windows.Forms.DataGridViewColumn
        For Each otherobj In grd.Columns
            otherobj.SortMode = DataGridViewColumnSortMode.NotSortable
            otherobj.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
        Next

        ' Column 5 stays hidden; PaintList fills it with the ConIDList count for each row.
        grd.Columns(5).Visible = False
        grd.Rows.Clear()
        ' RowCount 1 leaves a single blank row, and PaintList does the same when OSM.Items is
        ' empty.
        grd.RowCount = 1
    End Sub

    Private Sub MoveIntoPlace()
        On Error Resume Next

        Dim inivalue As String
        Dim inikey As String = "Location"

        ' An empty default means no location has been stored yet, so the Len check leaves the
        ' designer position in place.
        inivalue = My.Computer.Registry.GetValue(RegPath, inikey, "")
        If Len(inivalue) > 0 Then
            FormDimensionsFromString(Me, inivalue)
        End If

    End Sub


    Private Sub PaintList()
        On Error Resume Next

        Dim ost As OptionPrice
        Dim CIDlist As List(Of Integer)
        Dim i As Integer
        Dim cid As Integer

        ' The label compares OptionDataActive with the number of ReqIDs, for example "Requests: 12
        ' of 40".
        lblSFIDs.Text = "Requests: " & AppCommon.OptionDataActive.ToString & " of " & AppCommon.OSM.ReqIDs.Count.ToString


        grd.SuspendLayout()

        grd.Rows.Clear()
        grd.RowCount = 1
        ' Rows are recreated from scratch on every call, so grid row i always shows
        ' Items.Values(i), and the dark-blue colour needs no reset.
        If AppCommon.OSM.Items.Count > 0 Then
            grd.RowCount = AppCommon.OSM.Items.Count
            For i = 0 To AppCommon.OSM.Items.Count - 1
                ost = AppCommon.OSM.Items.Values(i)
                'Col0
                grd.Rows(i).Cells(0).Value = ost.ConID.ToString
                grd.Rows(i).Cells(1).Value = ost.StockCode
                ' The stock code is coloured dark blue only when OInt is above 500.
                If ost.OInt > 500 Then grd.Rows(i).Cells(1).Style.ForeColor = Color.DarkBlue
                grd.Rows(i).Cells(2).Value = ost.OptCode
                grd.Rows(i).Cells(3).Value = ost.ReqID.ToString
                grd.Rows(i).Cells(4).Value = ost.VolumeToday.ToString
                cid = ost.ConID
                CIDlist = AppCommon.OSM.ConIDList(cid)
                grd.Rows(i).Cells(5).Value = CIDlist.Count.ToString

            Next
        End If

        grd.ResumeLayout()

    End Sub

    Private Sub ResetFormPosition()
        On Error Resume Next
        Me.Left = 0
        Me.Top = 0

    End Sub

    Private Sub ResizeControls()
        On Error Resume Next

        ' The grid fills the space between its top and lblTime with equal side margins; for
        ' example, a client height of 400, top 20 and label height 15 give a grid height of 364.
        grd.Height = Me.ClientSize.Height - grd.Top - lblTime.Height - 1
        grd.Width = Me.ClientSize.Width - 2 * grd.Left


        lblTime.Top = Me.ClientSize.Height - lblTime.Height

    End Sub

    Protected Overrides Sub WndProc(ByRef m As Message)
        On Error Resume Next
        Select Case m.Msg
            ' WM_MENUCHAR gets TellWinProcIgnore and never reaches the base handler; every other
            ' message does.
            Case WM_MenuChar
                m.Result = TellWinProcIgnore
            Case Else
                MyBase.WndProc(m)
        End Select

    End Sub


    Private Sub frm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        On Error Resume Next
        AppCommon.OptionDebugVisible = False
        tmrUpdate.Enabled = False

        'save position
        Dim inivalue As String
        Dim inikey As String
        Dim regok As Microsoft.Win32.RegistryKey
        Dim regpathmod As String

        inikey = "Location"
        ' The prefix is 18 characters long, and under Option Strict Off the number is stored as
        ' text and converted back for Substring. The key is created and then closed so that it
        ' exists before SetValue.
        regpathmod = "HKEY_CURRENT_USER\".Length
        regok = My.Computer.Registry.CurrentUser.CreateSubKey(RegPath.Substring(regpathmod))
        If regok IsNot Nothing Then regok.Close()

        inivalue = FormDimensionsToString(Me, False, False)
        My.Computer.Registry.SetValue(RegPath, inikey, inivalue)


    End Sub


    Private Sub frm_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        ' App-wide keys are handled first. Only unhandled keys reach the LastKeyALTZ check, which
        ' moves the form to the top-left corner.
        e.Handled = AppCommon.ProcessKeystroke(e.KeyCode, e.Shift, e.Control, e.Alt, CType(Me, System.Windows.Forms.Form))    ' process quit, save, etc.
        If Not e.Handled Then
            If LastKeyALTZ Then ResetFormPosition()
        End If
    End Sub


    Private Sub frm_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
        ResizeControls()
    End Sub


    Private Sub frm_MinMaxWindow(sender As Object, e As EventArgs) Handles Me.SizeChanged
        On Error Resume Next
        ' The layout is recalculated only when the window is in the normal or maximized state.
        If Not Me.WindowState = System.Windows.Forms.FormWindowState.Minimized Then
            ResizeControls()
        End If
    End Sub


    Private Sub grd_CellMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles grd.CellMouseDown
        On Error Resume Next

        Dim SCode As String
        Select Case e.ColumnIndex
            Case 1
                ' stock code
                If e.RowIndex < grd.RowCount - 1 Then
                    SCode = grd.Rows(e.RowIndex).Cells(e.ColumnIndex).Value
                    ' A right click sends the code through SendStockCodeMini, and a left click
                    ' sends it through SendStockCodeChange unless it already equals
                    ' CurrentStockCode.
                    If e.Button = MouseButtons.Right Then SendStockCodeMini(SCode)
                    If e.Button = MouseButtons.Left Then
                        ' if we're letting the clicked stock be pushed onto the side frm, don't bother if it's already there
                        If SCode = AppCommon.CurrentStockCode Then Exit Sub
                        SendStockCodeChange(SCode)
                    End If
                End If
        End Select

    End Sub


    Private Sub tmrUpdate_Tick(sender As Object, e As System.EventArgs) Handles tmrUpdate.Tick
        On Error Resume Next

        ' Ticks do nothing while the form is flagged as not visible; closing also disables the
        ' timer.
        If AppCommon.OptionDebugVisible Then
            lblTime.Text = "Times " & FormatDateTime(Now, DateFormat.ShortTime) & " " & FormatDateTime(MarketNow, DateFormat.ShortTime)
            PaintList()
        End If
    End Sub

    ''' <summary>
    ''' The interface member has an empty body, so form events are ignored here.
    ''' </summary>
    Public Sub AppFormEvent(ByVal eType As FormEventTypes) Implements IAppEventsInterface.AppFormEvent

    End Sub
End Class
End Namespace
