' Provides a log window that lists timestamped messages in a two-column grid and remembers its
' screen location and column widths under one current-user registry key. Display shows it,
' restoring saved geometry, initialising the grid and applying colours only when AudioLogVisible
' is False, then brings it to the front on every call. AddMessage appends rows, and closing the
' form clears AudioLogVisible and writes the geometry back so the next first Display restores it.
Namespace IB_Data_Feed
Friend Class frmAudioLog
    Implements IAppEventsInterface

    Const RegPath As String = "HKEY_CURRENT_USER\Software\ZalroRa\IBAudioLog"

    ''' <summary>
    ''' Geometry is applied before Show and again after un-minimising, because window-state changes
    ''' can move the window away from the stored location.
    ''' </summary>
    Friend Sub Display(ByVal ResetWindow As Boolean)
        On Error Resume Next

        If Not AudioLogVisible Then
            MoveIntoPlace()
            Me.Show()
            If Me.WindowState = FormWindowState.Minimized Then Me.WindowState = FormWindowState.Normal
            MoveIntoPlace()
            InitControls()
            ResizeControls()
            AudioLogVisible = True
        End If

        If Me.WindowState = FormWindowState.Minimized Then Me.WindowState = FormWindowState.Normal
        Me.BringToFront()
        If FirstMinute = False Then SetAppFocus(Me.Handle)
        ' The form's top-level status is switched off and back on before Activate to push it in
        ' front of other windows.
        Me.SetTopLevel(False)
        Me.SetTopLevel(True)
        Me.Activate()
        If ResetWindow Then ResetFormPosition()
    End Sub
    ''' <summary>
    ''' Writes into index I, the row count before growth. After InitControls leaves one blank row,
    ''' the first message goes to row 1: RowCount 1 becomes 2, and row 1 gets the time and text. The
    ''' grid then scrolls to and selects the newest row.
    ''' </summary>
    Friend Sub AddMessage(ByVal vstrMessage As String)
        On Error Resume Next
        Dim I As Integer = grd.RowCount
        grd.RowCount += 1
        grd.Rows(I).Cells(0).Value = Now.ToShortTimeString
        grd.Rows(I).Cells(1).Value = vstrMessage
        grd.FirstDisplayedScrollingRowIndex = grd.RowCount - 1
        grd.Rows(grd.RowCount - 1).Cells(0).Selected = True
        grd.Show()
    End Sub
    Private Sub FixDarkMode()
        On Error Resume Next
        ' Colours come from the shared MyForeColor and MyBackColor, and the grid follows them, so
        ' this also runs again when the application reports a dark-mode change.
        Me.ForeColor = MyForeColor
        Me.BackColor = MyBackColor
        With grd
            .ForeColor = Me.ForeColor
            .DefaultCellStyle.SelectionBackColor = Me.BackColor
            .DefaultCellStyle.SelectionForeColor = Me.ForeColor
            .RowHeadersDefaultCellStyle.SelectionBackColor = Color.Empty
            If DarkMode = True Then
                .RowsDefaultCellStyle.BackColor = Color.Black
                .AlternatingRowsDefaultCellStyle.BackColor = Color.FromArgb(20, 20, 20)
                ' Header styles are only honoured once visual styles are turned off; light mode
                ' turns them back on.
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
    Private Sub InitControls()
        On Error Resume Next

        Dim s As String
        Dim I As Integer, j As Integer
        For Each clm As DataGridViewColumn In grd.Columns
            clm.SortMode = DataGridViewColumnSortMode.NotSortable
            clm.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
        Next
        grd.Rows.Clear()
        grd.RowCount = 1
        grd.MultiSelect = False
        grd.Top = 0
        grd.Left = 0
        FixDarkMode()

        ' Widths saved under Col0, Col1 and so on are restored. A stored width below MinColWidth
        ' is raised to MinColWidth, and empty or non-numeric values leave the designer width.
        For I = 0 To grd.Columns.Count Step 1
            s = My.Computer.Registry.GetValue(RegPath, "Col" & I.ToString, "")
            If Len(s) > 0 Then
                If Integer.TryParse(s, j) Then
                    If j >= MinColWidth Then
                        grd.Columns(I).Width = j
                    Else
                        grd.Columns(I).Width = MinColWidth
                    End If
                End If
            End If
        Next
    End Sub

    Private Sub MoveIntoPlace()
        On Error Resume Next
        Dim s As String, k As String
        k = "Location"
        s = My.Computer.Registry.GetValue(RegPath, k, "")
        ' The saved string is parsed by FormDimensionsFromString; with no saved value the form
        ' falls back to the same 300 by 600 at the origin that ResetFormPosition uses.
        If Len(s) > 0 Then
            FormDimensionsFromString(Me, s)
        Else
            Me.Left = 0
            Me.Top = 0
            Me.Width = 300
            Me.Height = 600
        End If
    End Sub

    Private Sub ResetFormPosition()
        On Error Resume Next
        Me.Left = 0
        Me.Top = 0
        Me.Width = 300
        Me.Height = 600
        ResizeControls()
    End Sub

    Private Sub ResizeControls()
        On Error Resume Next
        grd.Height = Me.ClientSize.Height
        grd.Width = Me.ClientSize.Width
        ' Column 1 takes the remaining width: a 300-pixel grid with column 0 at 80 gives 300 − 80
        ' − 4 = 216.
        grd.Columns(1).Width = grd.Width - grd.Columns(0).Width - 4
    End Sub

    Protected Overrides Sub WndProc(ByRef m As Message)
        On Error Resume Next
        Select Case m.Msg
            Case WM_MenuChar
                ' A menu-mnemonic message is answered with TellWinProcIgnore instead of going to
                ' default handling.
                m.Result = TellWinProcIgnore
            Case Else
                MyBase.WndProc(m)
        End Select
    End Sub

    Private Sub frm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        On Error Resume Next
        AudioLogVisible = False
        ' The prefix is stripped because CreateSubKey is called on CurrentUser and needs a path
        ' relative to it.
        My.Computer.Registry.CurrentUser.CreateSubKey(RegPath.Substring("HKEY_CURRENT_USER\".Length)).Close()
        Dim s As String, I As Integer, j As Integer
        s = FormDimensionsToString(Me, False, False)
        My.Computer.Registry.SetValue(RegPath, "Location", s)
        I = 0
        For Each clm As DataGridViewColumn In grd.Columns
            j = clm.Width : s = j.ToString
            ' Widths below MinColWidth are not written, so the previously stored value survives.
            If j >= MinColWidth Then My.Computer.Registry.SetValue(RegPath, "Col" & I.ToString, s)
            I += 1
        Next
    End Sub
    Private Sub frm_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        e.Handled = ProcessKeystroke(e.KeyCode, e.Shift, e.Control, e.Alt, Me)
        ' ALT+Z resets the layout only when ProcessKeystroke left the key unhandled.
        If e.Handled = False AndAlso LastKeyALTZ Then ResetFormPosition()
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        ResizeControls()
    End Sub

    Private Sub frm_MinMaxWindow(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        On Error Resume Next
        ' Resizing is skipped while minimised, when the client area has no usable size.
        If Me.WindowState <> FormWindowState.Minimized Then ResizeControls()
    End Sub

    Public Sub AppFormEvent(eType As FormEventTypes) Implements IAppEventsInterface.AppFormEvent
        If eType = FormEventTypes.feDarkMode Then FixDarkMode()
    End Sub
End Class
End Namespace
