Namespace IB_Data_Feed
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmATStatus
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmATStatus))
        Me.lblComment = New System.Windows.Forms.Label()
        Me.lblWarning = New System.Windows.Forms.Label()
        Me.grd = New System.Windows.Forms.DataGridView()
        Me.clmTIme = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmCode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmMessage = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblBidSumCall = New System.Windows.Forms.Label()
        Me.lblBidSumPut = New System.Windows.Forms.Label()
        Me.lblCallCount = New System.Windows.Forms.Label()
        Me.lblPutCount = New System.Windows.Forms.Label()
        Me.chkFastExport = New System.Windows.Forms.CheckBox()
        Me.tmrSendContracts = New System.Windows.Forms.Timer(Me.components)
        Me.tmrSecond = New System.Windows.Forms.Timer(Me.components)
        Me.lblSim = New System.Windows.Forms.Label()
        CType(Me.grd, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblComment
        '
        Me.lblComment.AutoSize = True
        Me.lblComment.Font = New System.Drawing.Font("Calibri", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblComment.ForeColor = System.Drawing.Color.White
        Me.lblComment.Location = New System.Drawing.Point(12, 9)
        Me.lblComment.Name = "lblComment"
        Me.lblComment.Size = New System.Drawing.Size(83, 26)
        Me.lblComment.TabIndex = 99
        Me.lblComment.Text = "-starting"
        Me.lblComment.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TTip.SetToolTip(Me.lblComment, "Delta last set by A/T.")
        Me.lblComment.UseMnemonic = False
        '
        'lblWarning
        '
        Me.lblWarning.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblWarning.BackColor = System.Drawing.Color.LightPink
        Me.lblWarning.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblWarning.Location = New System.Drawing.Point(326, 24)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(110, 43)
        Me.lblWarning.TabIndex = 104
        Me.lblWarning.Text = "-"
        Me.lblWarning.UseMnemonic = False
        Me.lblWarning.Visible = False
        '
        'grd
        '
        Me.grd.AllowUserToAddRows = False
        Me.grd.AllowUserToDeleteRows = False
        Me.grd.AllowUserToResizeRows = False
        Me.grd.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.grd.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.DisplayedCells
        Me.grd.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grd.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.clmTIme, Me.clmID, Me.clmCode, Me.clmMessage})
        Me.grd.Location = New System.Drawing.Point(1, 203)
        Me.grd.Name = "grd"
        Me.grd.RowHeadersVisible = False
        Me.grd.Size = New System.Drawing.Size(646, 280)
        Me.grd.TabIndex = 105
        Me.grd.TabStop = False
        '
        'clmTIme
        '
        Me.clmTIme.HeaderText = "Time"
        Me.clmTIme.MinimumWidth = 60
        Me.clmTIme.Name = "clmTIme"
        Me.clmTIme.ReadOnly = True
        Me.clmTIme.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.clmTIme.Width = 60
        '
        'clmID
        '
        Me.clmID.HeaderText = "ID"
        Me.clmID.MinimumWidth = 40
        Me.clmID.Name = "clmID"
        Me.clmID.ReadOnly = True
        Me.clmID.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.clmID.Width = 40
        '
        'clmCode
        '
        Me.clmCode.HeaderText = "Code"
        Me.clmCode.MinimumWidth = 50
        Me.clmCode.Name = "clmCode"
        Me.clmCode.ReadOnly = True
        Me.clmCode.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.clmCode.Width = 50
        '
        'clmMessage
        '
        Me.clmMessage.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.clmMessage.HeaderText = "Message"
        Me.clmMessage.MinimumWidth = 100
        Me.clmMessage.Name = "clmMessage"
        Me.clmMessage.ReadOnly = True
        Me.clmMessage.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'lblBidSumCall
        '
        Me.lblBidSumCall.AutoSize = True
        Me.lblBidSumCall.Font = New System.Drawing.Font("Calibri", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBidSumCall.ForeColor = System.Drawing.Color.White
        Me.lblBidSumCall.Location = New System.Drawing.Point(44, 72)
        Me.lblBidSumCall.Name = "lblBidSumCall"
        Me.lblBidSumCall.Size = New System.Drawing.Size(18, 26)
        Me.lblBidSumCall.TabIndex = 106
        Me.lblBidSumCall.Text = "-"
        Me.lblBidSumCall.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TTip.SetToolTip(Me.lblBidSumCall, "Delta last set by A/T.")
        Me.lblBidSumCall.UseMnemonic = False
        '
        'lblBidSumPut
        '
        Me.lblBidSumPut.AutoSize = True
        Me.lblBidSumPut.Font = New System.Drawing.Font("Calibri", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBidSumPut.ForeColor = System.Drawing.Color.White
        Me.lblBidSumPut.Location = New System.Drawing.Point(44, 98)
        Me.lblBidSumPut.Name = "lblBidSumPut"
        Me.lblBidSumPut.Size = New System.Drawing.Size(18, 26)
        Me.lblBidSumPut.TabIndex = 107
        Me.lblBidSumPut.Text = "-"
        Me.lblBidSumPut.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TTip.SetToolTip(Me.lblBidSumPut, "Delta last set by A/T.")
        Me.lblBidSumPut.UseMnemonic = False
        '
        'lblCallCount
        '
        Me.lblCallCount.AutoSize = True
        Me.lblCallCount.Font = New System.Drawing.Font("Calibri", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCallCount.ForeColor = System.Drawing.Color.White
        Me.lblCallCount.Location = New System.Drawing.Point(106, 72)
        Me.lblCallCount.Name = "lblCallCount"
        Me.lblCallCount.Size = New System.Drawing.Size(18, 26)
        Me.lblCallCount.TabIndex = 108
        Me.lblCallCount.Text = "-"
        Me.lblCallCount.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TTip.SetToolTip(Me.lblCallCount, "Delta last set by A/T.")
        Me.lblCallCount.UseMnemonic = False
        '
        'lblPutCount
        '
        Me.lblPutCount.AutoSize = True
        Me.lblPutCount.Font = New System.Drawing.Font("Calibri", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPutCount.ForeColor = System.Drawing.Color.White
        Me.lblPutCount.Location = New System.Drawing.Point(106, 98)
        Me.lblPutCount.Name = "lblPutCount"
        Me.lblPutCount.Size = New System.Drawing.Size(18, 26)
        Me.lblPutCount.TabIndex = 109
        Me.lblPutCount.Text = "-"
        Me.lblPutCount.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TTip.SetToolTip(Me.lblPutCount, "Delta last set by A/T.")
        Me.lblPutCount.UseMnemonic = False
        '
        'chkFastExport
        '
        Me.chkFastExport.AutoSize = True
        Me.chkFastExport.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkFastExport.Location = New System.Drawing.Point(562, 49)
        Me.chkFastExport.Name = "chkFastExport"
        Me.chkFastExport.Size = New System.Drawing.Size(85, 18)
        Me.chkFastExport.TabIndex = 110
        Me.chkFastExport.Text = "Fast Export"
        Me.TTip.SetToolTip(Me.chkFastExport, "Export Option Summary every second to Charting side.")
        Me.chkFastExport.UseVisualStyleBackColor = True
        '
        'tmrSendContracts
        '
        Me.tmrSendContracts.Interval = 50
        '
        'tmrSecond
        '
        Me.tmrSecond.Interval = 1000
        '
        'lblSim
        '
        Me.lblSim.AutoSize = True
        Me.lblSim.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblSim.Location = New System.Drawing.Point(559, 9)
        Me.lblSim.Name = "lblSim"
        Me.lblSim.Size = New System.Drawing.Size(66, 14)
        Me.lblSim.TabIndex = 111
        Me.lblSim.Text = "SIM or LIVE"
        Me.lblSim.UseMnemonic = False
        '
        'frmATStatus
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.AutoValidate = System.Windows.Forms.AutoValidate.Disable
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(44, Byte), Integer), CType(CType(44, Byte), Integer), CType(CType(44, Byte), Integer))
        Me.CausesValidation = False
        Me.ClientSize = New System.Drawing.Size(648, 485)
        Me.Controls.Add(Me.lblSim)
        Me.Controls.Add(Me.chkFastExport)
        Me.Controls.Add(Me.lblPutCount)
        Me.Controls.Add(Me.lblCallCount)
        Me.Controls.Add(Me.lblBidSumPut)
        Me.Controls.Add(Me.lblBidSumCall)
        Me.Controls.Add(Me.grd)
        Me.Controls.Add(Me.lblWarning)
        Me.Controls.Add(Me.lblComment)
        Me.Font = New System.Drawing.Font("Calibri", 9.0!)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(200, 200)
        Me.Name = "frmATStatus"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Auto Trade Status"
        CType(Me.grd, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblComment As System.Windows.Forms.Label
    Friend WithEvents lblWarning As System.Windows.Forms.Label
    Friend WithEvents grd As System.Windows.Forms.DataGridView
    Friend WithEvents clmTIme As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmCode As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmMessage As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TTip As System.Windows.Forms.ToolTip
    Friend WithEvents tmrSendContracts As System.Windows.Forms.Timer
    Friend WithEvents lblBidSumCall As System.Windows.Forms.Label
    Friend WithEvents lblBidSumPut As System.Windows.Forms.Label
    Friend WithEvents tmrSecond As System.Windows.Forms.Timer
    Friend WithEvents lblCallCount As System.Windows.Forms.Label
    Friend WithEvents lblPutCount As System.Windows.Forms.Label
    Friend WithEvents chkFastExport As System.Windows.Forms.CheckBox
    Friend WithEvents lblSim As System.Windows.Forms.Label


End Class
End Namespace
