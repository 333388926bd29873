Namespace IB_Data_Feed
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmShowData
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmShowData))
        Me.grd = New System.Windows.Forms.DataGridView()
        Me.Hist = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.RTB = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Tick = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.lblIPTips = New System.Windows.Forms.Label()
        Me.txtAddress = New System.Windows.Forms.TextBox()
        Me.lblIpAddress = New System.Windows.Forms.Label()
        Me.txtSocket = New System.Windows.Forms.TextBox()
        Me.lblSocket = New System.Windows.Forms.Label()
        Me.picIB = New System.Windows.Forms.PictureBox()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.tt = New System.Windows.Forms.ToolTip(Me.components)
        Me.tmrMinute = New System.Windows.Forms.Timer(Me.components)
        Me.tmrSecond = New System.Windows.Forms.Timer(Me.components)
        CType(Me.grd, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picIB, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'grd
        '
        Me.grd.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.grd.AllowUserToAddRows = False
        Me.grd.AllowUserToDeleteRows = False
        Me.grd.AllowUserToResizeColumns = False
        Me.grd.AllowUserToResizeRows = False
        Me.grd.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.grd.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.grd.CausesValidation = False
        Me.grd.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grd.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Hist, Me.RTB, Me.Tick})
        Me.grd.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.grd.Location = New System.Drawing.Point(6, 70)
        Me.grd.MultiSelect = False
        Me.grd.Name = "grd"
        Me.grd.ReadOnly = True
        Me.grd.RowHeadersVisible = False
        Me.grd.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders
        Me.grd.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.grd.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.grd.ShowCellErrors = False
        Me.grd.ShowCellToolTips = False
        Me.grd.ShowEditingIcon = False
        Me.grd.ShowRowErrors = False
        Me.grd.Size = New System.Drawing.Size(185, 458)
        Me.grd.TabIndex = 10
        '
        'Hist
        '
        Me.Hist.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.Hist.HeaderText = "Hist"
        Me.Hist.MinimumWidth = 50
        Me.Hist.Name = "Hist"
        Me.Hist.ReadOnly = True
        Me.Hist.Width = 60
        '
        'RTB
        '
        Me.RTB.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.RTB.HeaderText = "RTB"
        Me.RTB.MinimumWidth = 50
        Me.RTB.Name = "RTB"
        Me.RTB.ReadOnly = True
        Me.RTB.Width = 60
        '
        'Tick
        '
        Me.Tick.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.Tick.HeaderText = "Tick"
        Me.Tick.MinimumWidth = 50
        Me.Tick.Name = "Tick"
        Me.Tick.ReadOnly = True
        Me.Tick.Width = 60
        '
        'lblIPTips
        '
        Me.lblIPTips.AutoSize = True
        Me.lblIPTips.CausesValidation = False
        Me.lblIPTips.Location = New System.Drawing.Point(3, 3)
        Me.lblIPTips.Name = "lblIPTips"
        Me.lblIPTips.Size = New System.Drawing.Size(133, 13)
        Me.lblIPTips.TabIndex = 5
        Me.lblIPTips.Text = "Source location for IB data"
        '
        'txtAddress
        '
        Me.txtAddress.Enabled = False
        Me.txtAddress.Location = New System.Drawing.Point(69, 21)
        Me.txtAddress.MaxLength = 30
        Me.txtAddress.Name = "txtAddress"
        Me.txtAddress.Size = New System.Drawing.Size(79, 20)
        Me.txtAddress.TabIndex = 4
        Me.txtAddress.Text = "127.0.0.1"
        '
        'lblIpAddress
        '
        Me.lblIpAddress.AutoSize = True
        Me.lblIpAddress.Location = New System.Drawing.Point(5, 24)
        Me.lblIpAddress.Name = "lblIpAddress"
        Me.lblIpAddress.Size = New System.Drawing.Size(58, 13)
        Me.lblIpAddress.TabIndex = 3
        Me.lblIpAddress.Text = "IP Address"
        '
        'txtSocket
        '
        Me.txtSocket.Enabled = False
        Me.txtSocket.Location = New System.Drawing.Point(69, 45)
        Me.txtSocket.MaxLength = 5
        Me.txtSocket.Name = "txtSocket"
        Me.txtSocket.Size = New System.Drawing.Size(56, 20)
        Me.txtSocket.TabIndex = 8
        Me.txtSocket.Text = "7496"
        '
        'lblSocket
        '
        Me.lblSocket.AutoSize = True
        Me.lblSocket.Location = New System.Drawing.Point(5, 48)
        Me.lblSocket.Name = "lblSocket"
        Me.lblSocket.Size = New System.Drawing.Size(41, 13)
        Me.lblSocket.TabIndex = 7
        Me.lblSocket.Text = "Socket"
        '
        'picIB
        '
        Me.picIB.Image = Global.My.Resources.Resources.IBLogo481
        Me.picIB.Location = New System.Drawing.Point(154, 21)
        Me.picIB.Name = "picIB"
        Me.picIB.Size = New System.Drawing.Size(42, 43)
        Me.picIB.TabIndex = 6
        Me.picIB.TabStop = False
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Location = New System.Drawing.Point(155, 3)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(0, 13)
        Me.lblStatus.TabIndex = 11
        '
        'tmrMinute
        '
        Me.tmrMinute.Interval = 60000
        '
        'tmrSecond
        '
        Me.tmrSecond.Interval = 1000
        '
        'frmShowData
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.CausesValidation = False
        Me.ClientSize = New System.Drawing.Size(198, 540)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.grd)
        Me.Controls.Add(Me.txtSocket)
        Me.Controls.Add(Me.lblSocket)
        Me.Controls.Add(Me.lblIPTips)
        Me.Controls.Add(Me.txtAddress)
        Me.Controls.Add(Me.lblIpAddress)
        Me.Controls.Add(Me.picIB)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximumSize = New System.Drawing.Size(400, 6000)
        Me.MinimumSize = New System.Drawing.Size(200, 202)
        Me.Name = "frmShowData"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Feed Summary"
        CType(Me.grd, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picIB, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblIPTips As System.Windows.Forms.Label
    Friend WithEvents txtAddress As System.Windows.Forms.TextBox
    Friend WithEvents lblIpAddress As System.Windows.Forms.Label
    Friend WithEvents picIB As System.Windows.Forms.PictureBox
    Friend WithEvents txtSocket As System.Windows.Forms.TextBox
    Friend WithEvents lblSocket As System.Windows.Forms.Label
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents grd As System.Windows.Forms.DataGridView
    Friend WithEvents tt As System.Windows.Forms.ToolTip
    Friend WithEvents Hist As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents RTB As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Tick As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents tmrMinute As System.Windows.Forms.Timer
    Friend WithEvents tmrSecond As System.Windows.Forms.Timer
End Class
End Namespace
