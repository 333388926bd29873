Namespace IB_Data_Feed
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmHawk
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmHawk))
        Me.tmrPaint = New System.Windows.Forms.Timer(Me.components)
        Me.lblTime = New System.Windows.Forms.Label
        Me.TT = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblOCount = New System.Windows.Forms.Label
        Me.grd = New System.Windows.Forms.DataGridView
        Me.cStock = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.cDay = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.cRecent = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.clmLast = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.clmStrike = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.clmBelow = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.lblMarketClosed = New System.Windows.Forms.Label
        CType(Me.grd, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tmrPaint
        '
        Me.tmrPaint.Enabled = True
        Me.tmrPaint.Interval = 2000
        '
        'lblTime
        '
        Me.lblTime.AutoSize = True
        Me.lblTime.ForeColor = System.Drawing.Color.Gray
        Me.lblTime.Location = New System.Drawing.Point(12, 188)
        Me.lblTime.Name = "lblTime"
        Me.lblTime.Size = New System.Drawing.Size(65, 13)
        Me.lblTime.TabIndex = 6
        Me.lblTime.Text = "Last Update"
        Me.TT.SetToolTip(Me.lblTime, "Last time this list was updated.")
        Me.lblTime.UseMnemonic = False
        '
        'lblOCount
        '
        Me.lblOCount.AutoSize = True
        Me.lblOCount.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOCount.ForeColor = System.Drawing.Color.Gray
        Me.lblOCount.Location = New System.Drawing.Point(260, 186)
        Me.lblOCount.Name = "lblOCount"
        Me.lblOCount.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.lblOCount.Size = New System.Drawing.Size(13, 13)
        Me.lblOCount.TabIndex = 12
        Me.lblOCount.Text = "0"
        Me.TT.SetToolTip(Me.lblOCount, "Option Data Subscriptions")
        '
        'grd
        '
        Me.grd.AllowUserToAddRows = False
        Me.grd.AllowUserToDeleteRows = False
        Me.grd.AllowUserToOrderColumns = True
        Me.grd.AllowUserToResizeRows = False
        Me.grd.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grd.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.cStock, Me.cDay, Me.cRecent, Me.clmLast, Me.clmStrike, Me.clmBelow})
        Me.grd.Dock = System.Windows.Forms.DockStyle.Top
        Me.grd.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.grd.Location = New System.Drawing.Point(0, 0)
        Me.grd.MultiSelect = False
        Me.grd.Name = "grd"
        Me.grd.ReadOnly = True
        Me.grd.RowHeadersVisible = False
        Me.grd.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.grd.Size = New System.Drawing.Size(465, 172)
        Me.grd.TabIndex = 5
        '
        'cStock
        '
        Me.cStock.HeaderText = "Stock"
        Me.cStock.Name = "cStock"
        Me.cStock.ReadOnly = True
        Me.cStock.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.cStock.ToolTipText = "Stock Code"
        Me.cStock.Width = 70
        '
        'cDay
        '
        Me.cDay.HeaderText = "Day"
        Me.cDay.Name = "cDay"
        Me.cDay.ReadOnly = True
        Me.cDay.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.cDay.ToolTipText = "Leaning for the Day"
        Me.cDay.Width = 50
        '
        'cRecent
        '
        Me.cRecent.HeaderText = "Recent"
        Me.cRecent.Name = "cRecent"
        Me.cRecent.ReadOnly = True
        Me.cRecent.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.cRecent.ToolTipText = "Leaning Recently"
        Me.cRecent.Width = 50
        '
        'clmLast
        '
        Me.clmLast.HeaderText = "Last$"
        Me.clmLast.Name = "clmLast"
        Me.clmLast.ReadOnly = True
        Me.clmLast.Width = 60
        '
        'clmStrike
        '
        Me.clmStrike.HeaderText = "Strike"
        Me.clmStrike.Name = "clmStrike"
        Me.clmStrike.ReadOnly = True
        Me.clmStrike.Width = 60
        '
        'clmBelow
        '
        Me.clmBelow.HeaderText = "Below"
        Me.clmBelow.Name = "clmBelow"
        Me.clmBelow.ReadOnly = True
        Me.clmBelow.Width = 60
        '
        'lblMarketClosed
        '
        Me.lblMarketClosed.AutoSize = True
        Me.lblMarketClosed.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMarketClosed.Location = New System.Drawing.Point(14, 9)
        Me.lblMarketClosed.Name = "lblMarketClosed"
        Me.lblMarketClosed.Size = New System.Drawing.Size(124, 20)
        Me.lblMarketClosed.TabIndex = 8
        Me.lblMarketClosed.Text = "Market Closed"
        Me.lblMarketClosed.Visible = False
        '
        'frmHawk
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(465, 207)
        Me.Controls.Add(Me.lblOCount)
        Me.Controls.Add(Me.lblMarketClosed)
        Me.Controls.Add(Me.lblTime)
        Me.Controls.Add(Me.grd)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "frmHawk"
        Me.Text = "frmHawk"
        CType(Me.grd, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TT As System.Windows.Forms.ToolTip
    Friend WithEvents tmrPaint As System.Windows.Forms.Timer
    Friend WithEvents lblTime As System.Windows.Forms.Label
    Friend WithEvents grd As System.Windows.Forms.DataGridView
    Friend WithEvents lblMarketClosed As System.Windows.Forms.Label
    Friend WithEvents lblOCount As System.Windows.Forms.Label
    Friend WithEvents cStock As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cDay As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cRecent As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmLast As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmStrike As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmBelow As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
End Namespace
