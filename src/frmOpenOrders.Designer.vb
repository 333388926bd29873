Namespace IB_Data_Feed
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOpenOrders
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmOpenOrders))
        Me.lblTime = New System.Windows.Forms.Label()
        Me.grd = New System.Windows.Forms.DataGridView()
        Me.cAccount = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Base = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Strike = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Symbol = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cAction = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CallPut = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Status = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.AvgCost = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Want = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Filled = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cTime = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Cancel = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.OrderID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.tmrPaint = New System.Windows.Forms.Timer(Me.components)
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.picTopMostOn = New System.Windows.Forms.PictureBox()
        Me.picTopMostOff = New System.Windows.Forms.PictureBox()
        Me.TT = New System.Windows.Forms.ToolTip(Me.components)
        Me.picSettingsBuySell = New System.Windows.Forms.PictureBox()
        Me.cmdCancelEverything = New System.Windows.Forms.Button()
        Me.lblBoldFont = New System.Windows.Forms.Label()
        Me.tmrCleanup = New System.Windows.Forms.Timer(Me.components)
        CType(Me.grd, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picTopMostOn, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picTopMostOff, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picSettingsBuySell, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblTime
        '
        Me.lblTime.AutoSize = True
        Me.lblTime.BackColor = System.Drawing.Color.Transparent
        Me.lblTime.ForeColor = System.Drawing.Color.Gray
        Me.lblTime.Location = New System.Drawing.Point(24, 161)
        Me.lblTime.Name = "lblTime"
        Me.lblTime.Size = New System.Drawing.Size(65, 13)
        Me.lblTime.TabIndex = 4
        Me.lblTime.Text = "Last Update"
        '
        'grd
        '
        Me.grd.AllowUserToAddRows = False
        Me.grd.AllowUserToOrderColumns = True
        Me.grd.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grd.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.cAccount, Me.Base, Me.Strike, Me.Symbol, Me.cAction, Me.CallPut, Me.Status, Me.AvgCost, Me.Want, Me.Filled, Me.cTime, Me.Cancel, Me.OrderID})
        Me.grd.Dock = System.Windows.Forms.DockStyle.Top
        Me.grd.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.grd.Location = New System.Drawing.Point(0, 0)
        Me.grd.Name = "grd"
        Me.grd.RowHeadersVisible = False
        Me.grd.Size = New System.Drawing.Size(756, 139)
        Me.grd.TabIndex = 3
        '
        'cAccount
        '
        Me.cAccount.HeaderText = "Account"
        Me.cAccount.Name = "cAccount"
        Me.cAccount.ReadOnly = True
        Me.cAccount.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.cAccount.Visible = False
        '
        'Base
        '
        Me.Base.HeaderText = "Base"
        Me.Base.Name = "Base"
        Me.Base.ReadOnly = True
        Me.Base.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Base.Width = 50
        '
        'Strike
        '
        Me.Strike.HeaderText = "Strike"
        Me.Strike.Name = "Strike"
        Me.Strike.ReadOnly = True
        Me.Strike.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Strike.Width = 60
        '
        'Symbol
        '
        Me.Symbol.HeaderText = "Symbol"
        Me.Symbol.Name = "Symbol"
        Me.Symbol.ReadOnly = True
        Me.Symbol.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Symbol.Width = 120
        '
        'cAction
        '
        Me.cAction.HeaderText = "Action"
        Me.cAction.Name = "cAction"
        Me.cAction.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.cAction.Width = 50
        '
        'CallPut
        '
        Me.CallPut.HeaderText = "Type"
        Me.CallPut.Name = "CallPut"
        Me.CallPut.ReadOnly = True
        Me.CallPut.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.CallPut.Width = 50
        '
        'Status
        '
        Me.Status.HeaderText = "Status"
        Me.Status.Name = "Status"
        Me.Status.ReadOnly = True
        '
        'AvgCost
        '
        Me.AvgCost.HeaderText = "AvgCost"
        Me.AvgCost.Name = "AvgCost"
        Me.AvgCost.ReadOnly = True
        Me.AvgCost.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.AvgCost.Width = 60
        '
        'Want
        '
        Me.Want.HeaderText = "Want"
        Me.Want.Name = "Want"
        Me.Want.ReadOnly = True
        Me.Want.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Want.Width = 40
        '
        'Filled
        '
        Me.Filled.HeaderText = "Filled"
        Me.Filled.Name = "Filled"
        Me.Filled.ReadOnly = True
        Me.Filled.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Filled.Width = 40
        '
        'cTime
        '
        Me.cTime.DividerWidth = 2
        Me.cTime.HeaderText = "Time"
        Me.cTime.Name = "cTime"
        Me.cTime.ReadOnly = True
        Me.cTime.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.cTime.Width = 40
        '
        'Cancel
        '
        Me.Cancel.DividerWidth = 2
        Me.Cancel.HeaderText = "Cancel"
        Me.Cancel.MinimumWidth = 40
        Me.Cancel.Name = "Cancel"
        Me.Cancel.ReadOnly = True
        Me.Cancel.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Cancel.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Cancel.Width = 60
        '
        'OrderID
        '
        Me.OrderID.HeaderText = "Order#"
        Me.OrderID.Name = "OrderID"
        Me.OrderID.ReadOnly = True
        '
        'tmrPaint
        '
        Me.tmrPaint.Interval = 150
        '
        'lblStatus
        '
        Me.lblStatus.BackColor = System.Drawing.Color.Transparent
        Me.lblStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStatus.Location = New System.Drawing.Point(272, 156)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(484, 18)
        Me.lblStatus.TabIndex = 5
        Me.lblStatus.Text = "         "
        '
        'picTopMostOn
        '
        Me.picTopMostOn.Image = My.Resources.Resources.PushpinYellow2
        Me.picTopMostOn.Location = New System.Drawing.Point(3, 156)
        Me.picTopMostOn.Name = "picTopMostOn"
        Me.picTopMostOn.Size = New System.Drawing.Size(15, 15)
        Me.picTopMostOn.TabIndex = 18
        Me.picTopMostOn.TabStop = False
        Me.TT.SetToolTip(Me.picTopMostOn, "Click here to stop this window being top-most.")
        Me.picTopMostOn.Visible = False
        '
        'picTopMostOff
        '
        Me.picTopMostOff.Image = My.Resources.Resources.PushpinGray
        Me.picTopMostOff.Location = New System.Drawing.Point(24, 156)
        Me.picTopMostOff.Name = "picTopMostOff"
        Me.picTopMostOff.Size = New System.Drawing.Size(15, 15)
        Me.picTopMostOff.TabIndex = 17
        Me.picTopMostOff.TabStop = False
        Me.TT.SetToolTip(Me.picTopMostOff, "Click here to make this window top-most.")
        Me.picTopMostOff.Visible = False
        '
        'picSettingsBuySell
        '
        Me.picSettingsBuySell.Image = CType(resources.GetObject("picSettingsBuySell.Image"), System.Drawing.Image)
        Me.picSettingsBuySell.Location = New System.Drawing.Point(729, 156)
        Me.picSettingsBuySell.Name = "picSettingsBuySell"
        Me.picSettingsBuySell.Size = New System.Drawing.Size(15, 15)
        Me.picSettingsBuySell.TabIndex = 20
        Me.picSettingsBuySell.TabStop = False
        Me.TT.SetToolTip(Me.picSettingsBuySell, "Change Buy / Close settings. (Hotkey ""+"")")
        '
        'cmdCancelEverything
        '
        Me.cmdCancelEverything.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.cmdCancelEverything.ForeColor = System.Drawing.Color.Black
        Me.cmdCancelEverything.Location = New System.Drawing.Point(314, 161)
        Me.cmdCancelEverything.Name = "cmdCancelEverything"
        Me.cmdCancelEverything.Size = New System.Drawing.Size(123, 22)
        Me.cmdCancelEverything.TabIndex = 22
        Me.cmdCancelEverything.Text = "Cancel ALL Pending"
        Me.TT.SetToolTip(Me.cmdCancelEverything, "Cancel ALL open orders that can be cancelled. (Alt+Ctrl+Shift+C)")
        Me.cmdCancelEverything.UseVisualStyleBackColor = False
        '
        'lblBoldFont
        '
        Me.lblBoldFont.AutoSize = True
        Me.lblBoldFont.BackColor = System.Drawing.Color.Transparent
        Me.lblBoldFont.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBoldFont.Location = New System.Drawing.Point(670, 161)
        Me.lblBoldFont.Name = "lblBoldFont"
        Me.lblBoldFont.Size = New System.Drawing.Size(32, 13)
        Me.lblBoldFont.TabIndex = 21
        Me.lblBoldFont.Text = "Bold"
        Me.lblBoldFont.Visible = False
        '
        'tmrCleanup
        '
        Me.tmrCleanup.Interval = 15000
        '
        'frmOpenOrders
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(756, 181)
        Me.Controls.Add(Me.cmdCancelEverything)
        Me.Controls.Add(Me.lblBoldFont)
        Me.Controls.Add(Me.picSettingsBuySell)
        Me.Controls.Add(Me.picTopMostOn)
        Me.Controls.Add(Me.picTopMostOff)
        Me.Controls.Add(Me.lblTime)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.grd)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "frmOpenOrders"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Orders"
        CType(Me.grd, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picTopMostOn, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picTopMostOff, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picSettingsBuySell, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblTime As Label
    Friend WithEvents grd As DataGridView
    Friend WithEvents tmrPaint As Timer
    Friend WithEvents Sell As DataGridViewTextBoxColumn
    Friend WithEvents lblStatus As Label
    Friend WithEvents picTopMostOn As PictureBox
    Friend WithEvents picTopMostOff As PictureBox
    Friend WithEvents TT As ToolTip
    Friend WithEvents picSettingsBuySell As PictureBox
    Friend WithEvents lblBoldFont As Label
    Friend WithEvents cAccount As DataGridViewTextBoxColumn
    Friend WithEvents Base As DataGridViewTextBoxColumn
    Friend WithEvents Strike As DataGridViewTextBoxColumn
    Friend WithEvents Symbol As DataGridViewTextBoxColumn
    Friend WithEvents cAction As DataGridViewTextBoxColumn
    Friend WithEvents CallPut As DataGridViewTextBoxColumn
    Friend WithEvents Status As DataGridViewTextBoxColumn
    Friend WithEvents AvgCost As DataGridViewTextBoxColumn
    Friend WithEvents Want As DataGridViewTextBoxColumn
    Friend WithEvents Filled As DataGridViewTextBoxColumn
    Friend WithEvents cTime As DataGridViewTextBoxColumn
    Friend WithEvents Cancel As DataGridViewTextBoxColumn
    Friend WithEvents OrderID As DataGridViewTextBoxColumn
    Friend WithEvents cmdCancelEverything As Button
    Friend WithEvents tmrCleanup As Timer
End Class
End Namespace
