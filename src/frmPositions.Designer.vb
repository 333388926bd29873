Namespace IB_Data_Feed
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPositions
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPositions))
        Me.tmrPaint = New System.Windows.Forms.Timer(Me.components)
        Me.grd = New System.Windows.Forms.DataGridView
        Me.cAccount = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Base = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Strike = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Symbol = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Held = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.CP = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.AvgCost = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Total = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Gain = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.GridPercent = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Pending = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.cCancel = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.cClose = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.CloseAll = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.cDump = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DumpAll = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ConID = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.lblTime = New System.Windows.Forms.Label
        Me.imlOptTypes = New System.Windows.Forms.ImageList(Me.components)
        Me.picTopMostOn = New System.Windows.Forms.PictureBox
        Me.picTopMostOff = New System.Windows.Forms.PictureBox
        Me.TT = New System.Windows.Forms.ToolTip(Me.components)
        Me.picSettingsBuySell = New System.Windows.Forms.PictureBox
        Me.cmdExitAllBid = New System.Windows.Forms.Button
        Me.tmrDelay = New System.Windows.Forms.Timer(Me.components)
        Me.tmrUpdatePend = New System.Windows.Forms.Timer(Me.components)
        Me.TradeTimer1 = New IB_Data_Feed.CountDownTimer
        Me.TradeTimer2 = New IB_Data_Feed.CountDownTimer
        Me.TradeTimer3 = New IB_Data_Feed.CountDownTimer
        CType(Me.grd, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picTopMostOn, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picTopMostOff, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picSettingsBuySell, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tmrPaint
        '
        Me.tmrPaint.Interval = 150
        '
        'grd
        '
        Me.grd.AllowUserToAddRows = False
        Me.grd.AllowUserToOrderColumns = True
        Me.grd.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grd.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.cAccount, Me.Base, Me.Strike, Me.Symbol, Me.Held, Me.CP, Me.AvgCost, Me.Total, Me.Gain, Me.GridPercent, Me.Pending, Me.cCancel, Me.cClose, Me.CloseAll, Me.cDump, Me.DumpAll, Me.ConID})
        Me.grd.Dock = System.Windows.Forms.DockStyle.Top
        Me.grd.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.grd.Location = New System.Drawing.Point(0, 0)
        Me.grd.Name = "grd"
        Me.grd.RowHeadersVisible = False
        Me.grd.Size = New System.Drawing.Size(810, 120)
        Me.grd.TabIndex = 0
        '
        'cAccount
        '
        Me.cAccount.HeaderText = "Account"
        Me.cAccount.Name = "cAccount"
        Me.cAccount.ReadOnly = True
        Me.cAccount.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'Base
        '
        Me.Base.HeaderText = "Base"
        Me.Base.Name = "Base"
        Me.Base.ReadOnly = True
        Me.Base.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Base.ToolTipText = "Stock Ticker code"
        Me.Base.Width = 50
        '
        'Strike
        '
        Me.Strike.HeaderText = "Strike"
        Me.Strike.Name = "Strike"
        Me.Strike.ReadOnly = True
        Me.Strike.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Strike.ToolTipText = "Strike Price of the Option"
        Me.Strike.Width = 50
        '
        'Symbol
        '
        Me.Symbol.HeaderText = "Symbol"
        Me.Symbol.Name = "Symbol"
        Me.Symbol.ReadOnly = True
        Me.Symbol.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Symbol.ToolTipText = "Option Code"
        '
        'Held
        '
        Me.Held.HeaderText = "Held"
        Me.Held.Name = "Held"
        Me.Held.ReadOnly = True
        Me.Held.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Held.ToolTipText = "Quantity of Options"
        Me.Held.Width = 50
        '
        'CP
        '
        Me.CP.HeaderText = "Type"
        Me.CP.MaxInputLength = 3
        Me.CP.MinimumWidth = 15
        Me.CP.Name = "CP"
        Me.CP.ReadOnly = True
        Me.CP.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.CP.ToolTipText = "Call or Put"
        Me.CP.Width = 15
        '
        'AvgCost
        '
        Me.AvgCost.HeaderText = "AvgCost"
        Me.AvgCost.Name = "AvgCost"
        Me.AvgCost.ReadOnly = True
        Me.AvgCost.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.AvgCost.ToolTipText = "Average Cost (from IB records)"
        Me.AvgCost.Width = 60
        '
        'Total
        '
        Me.Total.HeaderText = "Total $"
        Me.Total.Name = "Total"
        Me.Total.ReadOnly = True
        Me.Total.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Total.ToolTipText = "Cost x Quantity Held"
        Me.Total.Width = 60
        '
        'Gain
        '
        Me.Gain.HeaderText = "Gain $"
        Me.Gain.Name = "Gain"
        Me.Gain.ReadOnly = True
        Me.Gain.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Gain.ToolTipText = "Track the current value"
        Me.Gain.Width = 60
        '
        'GridPercent
        '
        Me.GridPercent.DividerWidth = 3
        Me.GridPercent.HeaderText = "Gain %"
        Me.GridPercent.Name = "GridPercent"
        Me.GridPercent.ReadOnly = True
        Me.GridPercent.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.GridPercent.ToolTipText = "Track the current % change"
        Me.GridPercent.Width = 60
        '
        'Pending
        '
        Me.Pending.HeaderText = "Pending"
        Me.Pending.Name = "Pending"
        Me.Pending.ReadOnly = True
        Me.Pending.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Pending.Width = 60
        '
        'cCancel
        '
        Me.cCancel.HeaderText = "Cancel"
        Me.cCancel.Name = "cCancel"
        Me.cCancel.ReadOnly = True
        Me.cCancel.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.cCancel.Width = 60
        '
        'cClose
        '
        Me.cClose.HeaderText = "Close"
        Me.cClose.Name = "cClose"
        Me.cClose.ReadOnly = True
        Me.cClose.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.cClose.Width = 60
        '
        'CloseAll
        '
        Me.CloseAll.DividerWidth = 3
        Me.CloseAll.HeaderText = "All"
        Me.CloseAll.Name = "CloseAll"
        Me.CloseAll.ReadOnly = True
        Me.CloseAll.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.CloseAll.Width = 60
        '
        'cDump
        '
        Me.cDump.HeaderText = "Dump"
        Me.cDump.Name = "cDump"
        Me.cDump.ReadOnly = True
        Me.cDump.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.cDump.Width = 60
        '
        'DumpAll
        '
        Me.DumpAll.DividerWidth = 3
        Me.DumpAll.HeaderText = "All"
        Me.DumpAll.Name = "DumpAll"
        Me.DumpAll.ReadOnly = True
        Me.DumpAll.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DumpAll.Width = 60
        '
        'ConID
        '
        Me.ConID.HeaderText = "ConID"
        Me.ConID.Name = "ConID"
        Me.ConID.ReadOnly = True
        Me.ConID.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.ConID.ToolTipText = "Contract ID"
        Me.ConID.Visible = False
        '
        'lblTime
        '
        Me.lblTime.AutoSize = True
        Me.lblTime.BackColor = System.Drawing.Color.Transparent
        Me.lblTime.ForeColor = System.Drawing.Color.Gray
        Me.lblTime.Location = New System.Drawing.Point(174, 142)
        Me.lblTime.Name = "lblTime"
        Me.lblTime.Size = New System.Drawing.Size(65, 13)
        Me.lblTime.TabIndex = 2
        Me.lblTime.Text = "Last Update"
        '
        'imlOptTypes
        '
        Me.imlOptTypes.ImageStream = CType(resources.GetObject("imlOptTypes.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imlOptTypes.TransparentColor = System.Drawing.Color.Transparent
        Me.imlOptTypes.Images.SetKeyName(0, "OptionSignalCall.ico")
        Me.imlOptTypes.Images.SetKeyName(1, "OptionSignalPut.ico")
        '
        'picTopMostOn
        '
        Me.picTopMostOn.Image = My.Resources.Resources.PushpinYellow2
        Me.picTopMostOn.Location = New System.Drawing.Point(3, 141)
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
        Me.picTopMostOff.Location = New System.Drawing.Point(24, 142)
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
        Me.picSettingsBuySell.Location = New System.Drawing.Point(771, 142)
        Me.picSettingsBuySell.Name = "picSettingsBuySell"
        Me.picSettingsBuySell.Size = New System.Drawing.Size(15, 15)
        Me.picSettingsBuySell.TabIndex = 19
        Me.picSettingsBuySell.TabStop = False
        Me.TT.SetToolTip(Me.picSettingsBuySell, "Change Buy / Close settings. (Hotkey ""+"")")
        '
        'cmdExitAllBid
        '
        Me.cmdExitAllBid.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.cmdExitAllBid.ForeColor = System.Drawing.Color.Black
        Me.cmdExitAllBid.Location = New System.Drawing.Point(45, 136)
        Me.cmdExitAllBid.Name = "cmdExitAllBid"
        Me.cmdExitAllBid.Size = New System.Drawing.Size(123, 22)
        Me.cmdExitAllBid.TabIndex = 23
        Me.cmdExitAllBid.Text = "Exit All at Bid"
        Me.TT.SetToolTip(Me.cmdExitAllBid, "Exit All positions at the Bid price. (Alt+Ctrl+Shift+E)")
        Me.cmdExitAllBid.UseVisualStyleBackColor = False
        '
        'tmrDelay
        '
        Me.tmrDelay.Interval = 1000
        '
        'tmrUpdatePend
        '
        '
        'TradeTimer1
        '
        Me.TradeTimer1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TradeTimer1.Location = New System.Drawing.Point(271, 126)
        Me.TradeTimer1.Name = "TradeTimer1"
        Me.TradeTimer1.Size = New System.Drawing.Size(112, 32)
        Me.TradeTimer1.TabIndex = 24
        '
        'TradeTimer2
        '
        Me.TradeTimer2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TradeTimer2.Location = New System.Drawing.Point(411, 123)
        Me.TradeTimer2.Name = "TradeTimer2"
        Me.TradeTimer2.Size = New System.Drawing.Size(113, 32)
        Me.TradeTimer2.TabIndex = 25
        '
        'TradeTimer3
        '
        Me.TradeTimer3.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TradeTimer3.Location = New System.Drawing.Point(551, 123)
        Me.TradeTimer3.Name = "TradeTimer3"
        Me.TradeTimer3.Size = New System.Drawing.Size(113, 32)
        Me.TradeTimer3.TabIndex = 26
        '
        'frmPositions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(810, 162)
        Me.Controls.Add(Me.TradeTimer3)
        Me.Controls.Add(Me.TradeTimer2)
        Me.Controls.Add(Me.TradeTimer1)
        Me.Controls.Add(Me.cmdExitAllBid)
        Me.Controls.Add(Me.picSettingsBuySell)
        Me.Controls.Add(Me.picTopMostOn)
        Me.Controls.Add(Me.picTopMostOff)
        Me.Controls.Add(Me.lblTime)
        Me.Controls.Add(Me.grd)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "frmPositions"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Positions (Delayed Updates)"
        CType(Me.grd, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picTopMostOn, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picTopMostOff, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picSettingsBuySell, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tmrPaint As System.Windows.Forms.Timer
    Friend WithEvents grd As System.Windows.Forms.DataGridView
    Friend WithEvents lblTime As System.Windows.Forms.Label
    Friend WithEvents imlOptTypes As System.Windows.Forms.ImageList
    Friend WithEvents picTopMostOn As System.Windows.Forms.PictureBox
    Friend WithEvents picTopMostOff As System.Windows.Forms.PictureBox
    Friend WithEvents TT As System.Windows.Forms.ToolTip
    Friend WithEvents picSettingsBuySell As System.Windows.Forms.PictureBox
    Friend WithEvents tmrDelay As System.Windows.Forms.Timer
    Friend WithEvents tmrUpdatePend As System.Windows.Forms.Timer

    Friend WithEvents cmdExitAllBid As System.Windows.Forms.Button
    Friend WithEvents TradeTimer1 As IB_Data_Feed.CountDownTimer
    Friend WithEvents cAccount As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Base As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Strike As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Symbol As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Held As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents CP As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents AvgCost As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Total As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Gain As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents GridPercent As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Pending As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cCancel As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cClose As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents CloseAll As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cDump As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DumpAll As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ConID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TradeTimer2 As IB_Data_Feed.CountDownTimer
    Friend WithEvents TradeTimer3 As IB_Data_Feed.CountDownTimer
End Class
End Namespace
