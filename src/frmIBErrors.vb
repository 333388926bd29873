' Keeps a grid log of feed errors, stale real-time bar and tick notices, and debug messages, each
' appended as one row of ID, code, time of day and text. AddError drops some codes and also
' forwards most others to FastTrade while that window is visible. Display shows the form,
' restoring its last bounds from the registry on first show. FormClosing saves the bounds back and
' clears ErrorListVisible, so the next Display repeats that setup. Most members run under On Error
' Resume Next, so a failing step is skipped rather than raised.
Imports IBFeed
Imports AppCommon
Imports libWSForms
Imports libStrings

Namespace IB_Data_Feed
Friend Class frmIBErrors
    Implements IAppEventsInterface

    ''' <summary>
    ''' Full hive path for GetValue/SetValue; FormClosing cuts the first 18 characters
    ''' ("HKEY_CURRENT_USER\") to get the subkey relative to CurrentUser.
    ''' </summary>
    Const RegPath As String = "HKEY_CURRENT_USER\Software\ZalroRa\IBErrorList"

    Friend Sub AddError(ByRef E As IBError)

        On Error Resume Next

        Dim i As Integer
        Dim clm As Integer
        Dim row As DataGridViewRow

        ' Codes 200 and 2176 are neither logged nor forwarded.
        If E.ErrCode = 200 Then
            Exit Sub
        End If

        If E.ErrCode = 2176 Then
            Exit Sub
        End If

        ' Appends by growing RowCount: with 3 rows, RowCount becomes 4 and index 3 is the new row
        ' filled below.
        i = grd.RowCount
        grd.RowCount = i + 1

        row = grd.Rows.Item(i)

        clm = 0
        row.Cells(clm).Value = E.ID.ToString
        clm = clm + 1
        row.Cells(clm).Value = E.ErrCode
        clm = clm + 1
        row.Cells(clm).Value = Now.TimeOfDay
        clm = clm + 1
        row.Cells(clm).Value = E.Message

        ' Codes 202, 321 and 366 stay in the grid only and are not posted to FastTrade.
        If FastTradeVisible Then
            Select Case E.ErrCode
                Case 202, 321, 366
                Case Else
                    FastTrade.PostIBError(E.Message)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Same four-column layout as AddError, with a fixed message and the caller's code text.
    ''' </summary>
    Friend Sub AddRTBError(ReqID As Integer, Code As String)
        On Error Resume Next

        Dim i As Integer
        Dim clm As Integer
        Dim row As DataGridViewRow

        i = grd.RowCount
        grd.RowCount = i + 1

        row = grd.Rows.Item(i)

        clm = 0
        row.Cells(clm).Value = ReqID.ToString
        clm = clm + 1
        row.Cells(clm).Value = Code
        clm = clm + 1
        row.Cells(clm).Value = Now.TimeOfDay
        clm = clm + 1
        row.Cells(clm).Value = "RTB Stale/missing from IB"


    End Sub

    Friend Sub AddTickError(ReqID As Integer, Code As String)
        On Error Resume Next
        Dim i As Integer
        Dim clm As Integer
        Dim row As DataGridViewRow

        i = grd.RowCount
        grd.RowCount = i + 1

        row = grd.Rows.Item(i)

        clm = 0
        row.Cells(clm).Value = ReqID.ToString
        clm = clm + 1
        row.Cells(clm).Value = Code
        clm = clm + 1
        row.Cells(clm).Value = Now.TimeOfDay
        clm = clm + 1
        row.Cells(clm).Value = "Tick Stale/missing from IB"

    End Sub

    ''' <summary>
    ''' Unfiltered row with caller-supplied text, nothing forwarded.
    ''' </summary>
    Friend Sub AddDebug(RefID As Integer, Code As String, msg As String)
        On Error Resume Next


        Dim i As Integer
        Dim clm As Integer
        Dim row As DataGridViewRow

        i = grd.RowCount
        grd.RowCount = i + 1

        row = grd.Rows.Item(i)

        clm = 0
        row.Cells(clm).Value = RefID.ToString
        clm = clm + 1
        row.Cells(clm).Value = Code
        clm = clm + 1
        row.Cells(clm).Value = Now.TimeOfDay
        clm = clm + 1
        row.Cells(clm).Value = msg


    End Sub

    Friend Sub Display(ResetWindow As Boolean)


        On Error Resume Next

        If Not ErrorListVisible Then

            ' Bounds are applied before Show and again after restoring from minimized and setting
            ' up columns, so the saved bounds stand once the window is normal.
            MoveIntoPlace()
            Show()
            If WindowState = FormWindowState.Minimized Then
                WindowState = FormWindowState.Normal
            End If
            InitControls()
            MoveIntoPlace()
            ErrorListVisible = True
        End If

        If WindowState = FormWindowState.Minimized Then
            WindowState = FormWindowState.Normal
        End If


        BringToFront()

        ' Focus is not forced while FirstMinute is set.
        If FirstMinute = False Then
            SetAppFocus(Me.Handle)
        End If

        ' Dropping and restoring top-level status before Activate pushes the window forward.
        Me.SetTopLevel(False)
        Me.SetTopLevel(True)
        Me.Activate()
        ' Runs last, so defaults replace any bounds just restored.
        If ResetWindow Then ResetFormPosition()

    End Sub

    Private Sub InitControls()

        On Error Resume Next

        Dim clm As DataGridViewColumn


        For Each clm In grd.Columns
            clm.SortMode = DataGridViewColumnSortMode.NotSortable
            clm.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
        Next clm

        grd.MultiSelect = False

    End Sub

    Private Sub MoveIntoPlace()


        On Error Resume Next

        Dim Ret As String
        Dim KeyName As String

        KeyName = "Location"
        Ret = My.Computer.Registry.GetValue(RegPath, KeyName, "")

        ' A missing or empty registry value falls back to 300 by 600 at the screen origin.
        If Len(Ret) > 0 Then
            FormDimensionsFromString(Me, Ret)
        Else
            Left = 0
            Top = 0
            Width = 300
            Height = 600
        End If

    End Sub

    Private Sub ResetFormPosition()


        On Error Resume Next

        Left = 0
        Top = 0
        Width = 300
        Height = 600
    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)


        On Error Resume Next

        Select Case m.Msg
            ' Menu-character messages get TellWinProcIgnore instead of default processing.
            Case WM_MenuChar
                m.Result = TellWinProcIgnore
            Case Else
                MyBase.WndProc(m)
        End Select

    End Sub

    Private Sub frm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing


        On Error Resume Next

        ErrorListVisible = False
        Dim Ret As String
        Dim KeyName As String

        ' Creates the key if absent so SetValue has a place to write.
        My.Computer.Registry.CurrentUser.CreateSubKey(RegPath.Substring(18)).Close()
        KeyName = "Location"

        Ret = FormDimensionsToString(Me, False, False)
        My.Computer.Registry.SetValue(RegPath, KeyName, Ret)


    End Sub

    Private Sub frm_KeyUp(ByVal sender As Object, _
            ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp

        e.Handled = ProcessKeystroke(e.KeyCode, e.Shift, e.Control, e.Alt, Me)
        ' Alt+Z style reset happens only when ProcessKeystroke did not consume the key.
        If e.Handled = False AndAlso LastKeyALTZ Then ResetFormPosition()

    End Sub

    ''' <summary>
    ''' No per-event handling for this form.
    ''' </summary>
    Public Sub AppFormEvent(eType As FormEventTypes) Implements IAppEventsInterface.AppFormEvent
    End Sub

End Class
End Namespace
