Namespace IB_Data_Feed
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAsk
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAsk))
        Me.lBidPrice = New System.Windows.Forms.Label()
        Me.lblBid = New System.Windows.Forms.Label()
        Me.lAskPrice = New System.Windows.Forms.Label()
        Me.lblAsk = New System.Windows.Forms.Label()
        Me.lLastPrice = New System.Windows.Forms.Label()
        Me.lblLast = New System.Windows.Forms.Label()
        Me.lMidPrice = New System.Windows.Forms.Label()
        Me.lblMid = New System.Windows.Forms.Label()
        Me.TT = New System.Windows.Forms.ToolTip(Me.components)
        Me.picRising = New System.Windows.Forms.PictureBox()
        Me.picFalling = New System.Windows.Forms.PictureBox()
        Me.picPin = New System.Windows.Forms.PictureBox()
        Me.lblVWAP = New System.Windows.Forms.Label()
        Me.lVWAP = New System.Windows.Forms.Label()
        Me.tmrFastUpdate = New System.Windows.Forms.Timer(Me.components)
        CType(Me.picRising, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picFalling, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picPin, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lBidPrice
        '
        Me.lBidPrice.AutoSize = True
        Me.lBidPrice.BackColor = System.Drawing.Color.Transparent
        Me.lBidPrice.Location = New System.Drawing.Point(36, 31)
        Me.lBidPrice.Name = "lBidPrice"
        Me.lBidPrice.Size = New System.Drawing.Size(13, 13)
        Me.lBidPrice.TabIndex = 14
        Me.lBidPrice.Text = "$"
        Me.TT.SetToolTip(Me.lBidPrice, "Highest price buyers will pay at this time.")
        Me.lBidPrice.UseMnemonic = False
        '
        'lblBid
        '
        Me.lblBid.AutoSize = True
        Me.lblBid.BackColor = System.Drawing.Color.Transparent
        Me.lblBid.Location = New System.Drawing.Point(1, 31)
        Me.lblBid.Name = "lblBid"
        Me.lblBid.Size = New System.Drawing.Size(22, 13)
        Me.lblBid.TabIndex = 13
        Me.lblBid.Text = "Bid"
        Me.TT.SetToolTip(Me.lblBid, "Highest price buyers will pay at this time.")
        Me.lblBid.UseMnemonic = False
        '
        'lAskPrice
        '
        Me.lAskPrice.AutoSize = True
        Me.lAskPrice.BackColor = System.Drawing.Color.Transparent
        Me.lAskPrice.Location = New System.Drawing.Point(36, 3)
        Me.lAskPrice.Name = "lAskPrice"
        Me.lAskPrice.Size = New System.Drawing.Size(13, 13)
        Me.lAskPrice.TabIndex = 12
        Me.lAskPrice.Text = "$"
        Me.TT.SetToolTip(Me.lAskPrice, "Lowest price sellers will take at this time.")
        Me.lAskPrice.UseMnemonic = False
        '
        'lblAsk
        '
        Me.lblAsk.AutoSize = True
        Me.lblAsk.BackColor = System.Drawing.Color.Transparent
        Me.lblAsk.Location = New System.Drawing.Point(1, 3)
        Me.lblAsk.Name = "lblAsk"
        Me.lblAsk.Size = New System.Drawing.Size(25, 13)
        Me.lblAsk.TabIndex = 11
        Me.lblAsk.Text = "Ask"
        Me.TT.SetToolTip(Me.lblAsk, "Lowest price sellers will take at this time.")
        Me.lblAsk.UseMnemonic = False
        '
        'lLastPrice
        '
        Me.lLastPrice.AutoSize = True
        Me.lLastPrice.BackColor = System.Drawing.Color.Transparent
        Me.lLastPrice.Location = New System.Drawing.Point(36, 51)
        Me.lLastPrice.Name = "lLastPrice"
        Me.lLastPrice.Size = New System.Drawing.Size(13, 13)
        Me.lLastPrice.TabIndex = 10
        Me.lLastPrice.Text = "$"
        Me.TT.SetToolTip(Me.lLastPrice, "Most current sale price.")
        Me.lLastPrice.UseMnemonic = False
        '
        'lblLast
        '
        Me.lblLast.AutoSize = True
        Me.lblLast.BackColor = System.Drawing.Color.Transparent
        Me.lblLast.Location = New System.Drawing.Point(1, 51)
        Me.lblLast.Name = "lblLast"
        Me.lblLast.Size = New System.Drawing.Size(27, 13)
        Me.lblLast.TabIndex = 9
        Me.lblLast.Text = "Last"
        Me.TT.SetToolTip(Me.lblLast, "Most current sale price.")
        Me.lblLast.UseMnemonic = False
        '
        'lMidPrice
        '
        Me.lMidPrice.AutoSize = True
        Me.lMidPrice.BackColor = System.Drawing.Color.Transparent
        Me.lMidPrice.Location = New System.Drawing.Point(36, 17)
        Me.lMidPrice.Name = "lMidPrice"
        Me.lMidPrice.Size = New System.Drawing.Size(13, 13)
        Me.lMidPrice.TabIndex = 16
        Me.lMidPrice.Text = "$"
        Me.TT.SetToolTip(Me.lMidPrice, "Middle price between Bid and Ask.")
        Me.lMidPrice.UseMnemonic = False
        '
        'lblMid
        '
        Me.lblMid.AutoSize = True
        Me.lblMid.BackColor = System.Drawing.Color.Transparent
        Me.lblMid.Location = New System.Drawing.Point(1, 17)
        Me.lblMid.Name = "lblMid"
        Me.lblMid.Size = New System.Drawing.Size(24, 13)
        Me.lblMid.TabIndex = 15
        Me.lblMid.Text = "Mid"
        Me.TT.SetToolTip(Me.lblMid, "Middle price between Bid and Ask.")
        Me.lblMid.UseMnemonic = False
        '
        'picRising
        '
        Me.picRising.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.picRising.Image = My.Resources.Resources.TrendUp16x9
        Me.picRising.Location = New System.Drawing.Point(48, 43)
        Me.picRising.Name = "picRising"
        Me.picRising.Size = New System.Drawing.Size(16, 9)
        Me.picRising.TabIndex = 19
        Me.picRising.TabStop = False
        Me.TT.SetToolTip(Me.picRising, "Bid and Ask are above the Last price.")
        Me.picRising.Visible = False
        '
        'picFalling
        '
        Me.picFalling.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.picFalling.Image = My.Resources.Resources.TrendDown16x9
        Me.picFalling.Location = New System.Drawing.Point(48, 0)
        Me.picFalling.Name = "picFalling"
        Me.picFalling.Size = New System.Drawing.Size(16, 9)
        Me.picFalling.TabIndex = 18
        Me.picFalling.TabStop = False
        Me.TT.SetToolTip(Me.picFalling, "Bid and Ask are below the Last price.")
        Me.picFalling.Visible = False
        '
        'picPin
        '
        Me.picPin.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.picPin.Image = My.Resources.Resources.Price_Pin5x12
        Me.picPin.Location = New System.Drawing.Point(27, 46)
        Me.picPin.Name = "picPin"
        Me.picPin.Size = New System.Drawing.Size(12, 5)
        Me.picPin.TabIndex = 17
        Me.picPin.TabStop = False
        Me.TT.SetToolTip(Me.picPin, "Last Price relative to latest Bid, Mid and Ask.")
        '
        'lblVWAP
        '
        Me.lblVWAP.AutoSize = True
        Me.lblVWAP.BackColor = System.Drawing.Color.Transparent
        Me.lblVWAP.Location = New System.Drawing.Point(1, 65)
        Me.lblVWAP.Name = "lblVWAP"
        Me.lblVWAP.Size = New System.Drawing.Size(34, 13)
        Me.lblVWAP.TabIndex = 20
        Me.lblVWAP.Text = "Vwap"
        Me.TT.SetToolTip(Me.lblVWAP, "Volume Weight Adjusted Price.")
        Me.lblVWAP.UseMnemonic = False
        '
        'lVWAP
        '
        Me.lVWAP.AutoSize = True
        Me.lVWAP.BackColor = System.Drawing.Color.Transparent
        Me.lVWAP.Location = New System.Drawing.Point(36, 65)
        Me.lVWAP.Name = "lVWAP"
        Me.lVWAP.Size = New System.Drawing.Size(13, 13)
        Me.lVWAP.TabIndex = 21
        Me.lVWAP.Text = "$"
        Me.TT.SetToolTip(Me.lVWAP, "Most current VWAP.")
        Me.lVWAP.UseMnemonic = False
        '
        'frmAsk
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(90, 84)
        Me.Controls.Add(Me.lVWAP)
        Me.Controls.Add(Me.lblVWAP)
        Me.Controls.Add(Me.picRising)
        Me.Controls.Add(Me.picFalling)
        Me.Controls.Add(Me.lAskPrice)
        Me.Controls.Add(Me.lMidPrice)
        Me.Controls.Add(Me.lBidPrice)
        Me.Controls.Add(Me.lLastPrice)
        Me.Controls.Add(Me.picPin)
        Me.Controls.Add(Me.lblMid)
        Me.Controls.Add(Me.lblBid)
        Me.Controls.Add(Me.lblAsk)
        Me.Controls.Add(Me.lblLast)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAsk"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Bid Ask"
        CType(Me.picRising, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picFalling, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picPin, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lBidPrice As System.Windows.Forms.Label
    Friend WithEvents lblBid As System.Windows.Forms.Label
    Friend WithEvents lAskPrice As System.Windows.Forms.Label
    Friend WithEvents lblAsk As System.Windows.Forms.Label
    Friend WithEvents lLastPrice As System.Windows.Forms.Label
    Friend WithEvents lblLast As System.Windows.Forms.Label
    Friend WithEvents lMidPrice As System.Windows.Forms.Label
    Friend WithEvents lblMid As System.Windows.Forms.Label
    Friend WithEvents TT As System.Windows.Forms.ToolTip
    Friend WithEvents tmrFastUpdate As System.Windows.Forms.Timer
    Friend WithEvents picPin As System.Windows.Forms.PictureBox
    Friend WithEvents picFalling As System.Windows.Forms.PictureBox
    Friend WithEvents picRising As System.Windows.Forms.PictureBox
    Friend WithEvents lblVWAP As System.Windows.Forms.Label
    Friend WithEvents lVWAP As System.Windows.Forms.Label
End Class
End Namespace
