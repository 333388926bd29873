Namespace IB_Data_Feed
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OptionControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(OptionControl))
        Me.lblCode = New System.Windows.Forms.Label()
        Me.lLastTime = New System.Windows.Forms.Label()
        Me.lblLast = New System.Windows.Forms.Label()
        Me.lLastPrice = New System.Windows.Forms.Label()
        Me.lblAsk = New System.Windows.Forms.Label()
        Me.lAskPrice = New System.Windows.Forms.Label()
        Me.lAskSize = New System.Windows.Forms.Label()
        Me.lblBid = New System.Windows.Forms.Label()
        Me.lBidPrice = New System.Windows.Forms.Label()
        Me.lBidSize = New System.Windows.Forms.Label()
        Me.lblVolume = New System.Windows.Forms.Label()
        Me.Volume = New System.Windows.Forms.Label()
        Me.lblOInt = New System.Windows.Forms.Label()
        Me.OpenInterest = New System.Windows.Forms.Label()
        Me.lblHigh = New System.Windows.Forms.Label()
        Me.HighPrice = New System.Windows.Forms.Label()
        Me.lblLow = New System.Windows.Forms.Label()
        Me.LowPrice = New System.Windows.Forms.Label()
        Me.TTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblSpread = New System.Windows.Forms.Label()
        Me.PriceSpread = New System.Windows.Forms.Label()
        Me.lblDelta = New System.Windows.Forms.Label()
        Me.lDelta = New System.Windows.Forms.Label()
        Me.lblImpVol = New System.Windows.Forms.Label()
        Me.lImpVol = New System.Windows.Forms.Label()
        Me.imgImpVolWarning = New System.Windows.Forms.PictureBox()
        Me.picRising = New System.Windows.Forms.PictureBox()
        Me.picFalling = New System.Windows.Forms.PictureBox()
        Me.picPin = New System.Windows.Forms.PictureBox()
        Me.picSell = New System.Windows.Forms.PictureBox()
        Me.picBuy = New System.Windows.Forms.PictureBox()
        Me.imgList = New System.Windows.Forms.ImageList(Me.components)
        Me.tmrVisible = New System.Windows.Forms.Timer(Me.components)
        Me.picDump = New System.Windows.Forms.PictureBox()
        Me.picSkull = New System.Windows.Forms.PictureBox()
        CType(Me.imgImpVolWarning, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picRising, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picFalling, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picPin, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picSell, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picBuy, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picDump, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picSkull, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblCode
        '
        Me.lblCode.AutoSize = True
        Me.lblCode.Location = New System.Drawing.Point(0, 0)
        Me.lblCode.Name = "lblCode"
        Me.lblCode.Size = New System.Drawing.Size(13, 13)
        Me.lblCode.TabIndex = 0
        Me.lblCode.Text = "--"
        Me.TTip.SetToolTip(Me.lblCode, "Strike Price")
        Me.lblCode.UseMnemonic = False
        '
        'lLastTime
        '
        Me.lLastTime.AutoSize = True
        Me.lLastTime.BackColor = System.Drawing.Color.Transparent
        Me.lLastTime.ForeColor = System.Drawing.Color.Gray
        Me.lLastTime.Location = New System.Drawing.Point(90, 16)
        Me.lLastTime.Name = "lLastTime"
        Me.lLastTime.Size = New System.Drawing.Size(13, 13)
        Me.lLastTime.TabIndex = 1
        Me.lLastTime.Text = "  "
        Me.TTip.SetToolTip(Me.lLastTime, "Last Market Time contracts bought.")
        Me.lLastTime.UseMnemonic = False
        '
        'lblLast
        '
        Me.lblLast.AutoSize = True
        Me.lblLast.BackColor = System.Drawing.Color.Transparent
        Me.lblLast.Location = New System.Drawing.Point(0, 15)
        Me.lblLast.Name = "lblLast"
        Me.lblLast.Size = New System.Drawing.Size(33, 13)
        Me.lblLast.TabIndex = 2
        Me.lblLast.Text = "Last  "
        Me.TTip.SetToolTip(Me.lblLast, "The Last Price and Size.")
        Me.lblLast.UseMnemonic = False
        '
        'lLastPrice
        '
        Me.lLastPrice.AutoSize = True
        Me.lLastPrice.BackColor = System.Drawing.Color.Transparent
        Me.lLastPrice.Location = New System.Drawing.Point(50, 15)
        Me.lLastPrice.Name = "lLastPrice"
        Me.lLastPrice.Size = New System.Drawing.Size(13, 13)
        Me.lLastPrice.TabIndex = 3
        Me.lLastPrice.Text = "$"
        Me.TTip.SetToolTip(Me.lLastPrice, "The last Sale price.")
        Me.lLastPrice.UseMnemonic = False
        '
        'lblAsk
        '
        Me.lblAsk.AutoSize = True
        Me.lblAsk.BackColor = System.Drawing.Color.Transparent
        Me.lblAsk.Location = New System.Drawing.Point(0, 29)
        Me.lblAsk.Name = "lblAsk"
        Me.lblAsk.Size = New System.Drawing.Size(31, 13)
        Me.lblAsk.TabIndex = 4
        Me.lblAsk.Text = "Ask  "
        Me.TTip.SetToolTip(Me.lblAsk, "The Ask Price and Size.")
        Me.lblAsk.UseMnemonic = False
        '
        'lAskPrice
        '
        Me.lAskPrice.AutoSize = True
        Me.lAskPrice.BackColor = System.Drawing.Color.Transparent
        Me.lAskPrice.Location = New System.Drawing.Point(50, 29)
        Me.lAskPrice.Name = "lAskPrice"
        Me.lAskPrice.Size = New System.Drawing.Size(13, 13)
        Me.lAskPrice.TabIndex = 5
        Me.lAskPrice.Text = "$"
        Me.TTip.SetToolTip(Me.lAskPrice, "Ask price. The seller will sell at this price.")
        Me.lAskPrice.UseMnemonic = False
        '
        'lAskSize
        '
        Me.lAskSize.AutoSize = True
        Me.lAskSize.BackColor = System.Drawing.Color.Transparent
        Me.lAskSize.Location = New System.Drawing.Point(90, 29)
        Me.lAskSize.Name = "lAskSize"
        Me.lAskSize.Size = New System.Drawing.Size(13, 13)
        Me.lAskSize.TabIndex = 6
        Me.lAskSize.Text = "  "
        Me.TTip.SetToolTip(Me.lAskSize, "Ask Size. Number of contracts for sale at this price.")
        Me.lAskSize.UseMnemonic = False
        '
        'lblBid
        '
        Me.lblBid.AutoSize = True
        Me.lblBid.BackColor = System.Drawing.Color.Transparent
        Me.lblBid.Location = New System.Drawing.Point(0, 44)
        Me.lblBid.Name = "lblBid"
        Me.lblBid.Size = New System.Drawing.Size(28, 13)
        Me.lblBid.TabIndex = 7
        Me.lblBid.Text = "Bid  "
        Me.TTip.SetToolTip(Me.lblBid, "The Bid Price and Size.")
        Me.lblBid.UseMnemonic = False
        '
        'lBidPrice
        '
        Me.lBidPrice.AutoSize = True
        Me.lBidPrice.BackColor = System.Drawing.Color.Transparent
        Me.lBidPrice.Location = New System.Drawing.Point(50, 44)
        Me.lBidPrice.Name = "lBidPrice"
        Me.lBidPrice.Size = New System.Drawing.Size(13, 13)
        Me.lBidPrice.TabIndex = 8
        Me.lBidPrice.Text = "$"
        Me.TTip.SetToolTip(Me.lBidPrice, "Bid Price. Buyers are willing to pay this price for the contract.")
        Me.lBidPrice.UseMnemonic = False
        '
        'lBidSize
        '
        Me.lBidSize.AutoSize = True
        Me.lBidSize.BackColor = System.Drawing.Color.Transparent
        Me.lBidSize.Location = New System.Drawing.Point(90, 44)
        Me.lBidSize.Name = "lBidSize"
        Me.lBidSize.Size = New System.Drawing.Size(13, 13)
        Me.lBidSize.TabIndex = 9
        Me.lBidSize.Text = "  "
        Me.TTip.SetToolTip(Me.lBidSize, "Bid Size. The number of contracts buyers want at this price.")
        Me.lBidSize.UseMnemonic = False
        '
        'lblVolume
        '
        Me.lblVolume.AutoSize = True
        Me.lblVolume.BackColor = System.Drawing.Color.Transparent
        Me.lblVolume.Location = New System.Drawing.Point(0, 71)
        Me.lblVolume.Name = "lblVolume"
        Me.lblVolume.Size = New System.Drawing.Size(42, 13)
        Me.lblVolume.TabIndex = 10
        Me.lblVolume.Text = "Volume"
        Me.TTip.SetToolTip(Me.lblVolume, "Option volume for this contract today.")
        Me.lblVolume.UseMnemonic = False
        '
        'Volume
        '
        Me.Volume.AutoSize = True
        Me.Volume.BackColor = System.Drawing.Color.Transparent
        Me.Volume.Location = New System.Drawing.Point(50, 71)
        Me.Volume.Name = "Volume"
        Me.Volume.Size = New System.Drawing.Size(13, 13)
        Me.Volume.TabIndex = 11
        Me.Volume.Text = "  "
        Me.TTip.SetToolTip(Me.Volume, "Number of contracts sold today.")
        Me.Volume.UseMnemonic = False
        '
        'lblOInt
        '
        Me.lblOInt.AutoSize = True
        Me.lblOInt.BackColor = System.Drawing.Color.Transparent
        Me.lblOInt.Location = New System.Drawing.Point(0, 85)
        Me.lblOInt.Name = "lblOInt"
        Me.lblOInt.Size = New System.Drawing.Size(30, 13)
        Me.lblOInt.TabIndex = 12
        Me.lblOInt.Text = "O Int"
        Me.TTip.SetToolTip(Me.lblOInt, "Open Interest for this contract.")
        Me.lblOInt.UseMnemonic = False
        '
        'OpenInterest
        '
        Me.OpenInterest.AutoSize = True
        Me.OpenInterest.BackColor = System.Drawing.Color.Transparent
        Me.OpenInterest.Location = New System.Drawing.Point(50, 85)
        Me.OpenInterest.Name = "OpenInterest"
        Me.OpenInterest.Size = New System.Drawing.Size(13, 13)
        Me.OpenInterest.TabIndex = 13
        Me.OpenInterest.Text = "  "
        Me.TTip.SetToolTip(Me.OpenInterest, "Open Interest for this contract.")
        Me.OpenInterest.UseMnemonic = False
        '
        'lblHigh
        '
        Me.lblHigh.AutoSize = True
        Me.lblHigh.BackColor = System.Drawing.Color.Transparent
        Me.lblHigh.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblHigh.Location = New System.Drawing.Point(0, 99)
        Me.lblHigh.Name = "lblHigh"
        Me.lblHigh.Size = New System.Drawing.Size(29, 13)
        Me.lblHigh.TabIndex = 14
        Me.lblHigh.Text = "High"
        Me.TTip.SetToolTip(Me.lblHigh, "Highest price paid today.")
        Me.lblHigh.UseMnemonic = False
        '
        'HighPrice
        '
        Me.HighPrice.AutoSize = True
        Me.HighPrice.BackColor = System.Drawing.Color.Transparent
        Me.HighPrice.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.HighPrice.Location = New System.Drawing.Point(50, 99)
        Me.HighPrice.Name = "HighPrice"
        Me.HighPrice.Size = New System.Drawing.Size(13, 13)
        Me.HighPrice.TabIndex = 15
        Me.HighPrice.Text = "$"
        Me.TTip.SetToolTip(Me.HighPrice, "Highest price paid today.")
        Me.HighPrice.UseMnemonic = False
        '
        'lblLow
        '
        Me.lblLow.AutoSize = True
        Me.lblLow.BackColor = System.Drawing.Color.Transparent
        Me.lblLow.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblLow.Location = New System.Drawing.Point(0, 113)
        Me.lblLow.Name = "lblLow"
        Me.lblLow.Size = New System.Drawing.Size(27, 13)
        Me.lblLow.TabIndex = 16
        Me.lblLow.Text = "Low"
        Me.TTip.SetToolTip(Me.lblLow, "Lowest price paid today.")
        Me.lblLow.UseMnemonic = False
        '
        'LowPrice
        '
        Me.LowPrice.AutoSize = True
        Me.LowPrice.BackColor = System.Drawing.Color.Transparent
        Me.LowPrice.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.LowPrice.Location = New System.Drawing.Point(50, 113)
        Me.LowPrice.Name = "LowPrice"
        Me.LowPrice.Size = New System.Drawing.Size(13, 13)
        Me.LowPrice.TabIndex = 17
        Me.LowPrice.Text = "$"
        Me.TTip.SetToolTip(Me.LowPrice, "Lowest price paid today.")
        Me.LowPrice.UseMnemonic = False
        '
        'lblSpread
        '
        Me.lblSpread.AutoSize = True
        Me.lblSpread.BackColor = System.Drawing.Color.Transparent
        Me.lblSpread.Location = New System.Drawing.Point(0, 57)
        Me.lblSpread.Name = "lblSpread"
        Me.lblSpread.Size = New System.Drawing.Size(41, 13)
        Me.lblSpread.TabIndex = 20
        Me.lblSpread.Text = "Spread"
        Me.TTip.SetToolTip(Me.lblSpread, "Price difference between Bid and Ask.")
        Me.lblSpread.UseMnemonic = False
        '
        'PriceSpread
        '
        Me.PriceSpread.AutoSize = True
        Me.PriceSpread.BackColor = System.Drawing.Color.Transparent
        Me.PriceSpread.ForeColor = System.Drawing.Color.Navy
        Me.PriceSpread.Location = New System.Drawing.Point(50, 57)
        Me.PriceSpread.Name = "PriceSpread"
        Me.PriceSpread.Size = New System.Drawing.Size(13, 13)
        Me.PriceSpread.TabIndex = 21
        Me.PriceSpread.Text = "$"
        Me.TTip.SetToolTip(Me.PriceSpread, "Difference between Bid and Ask prices.")
        Me.PriceSpread.UseMnemonic = False
        '
        'lblDelta
        '
        Me.lblDelta.AutoSize = True
        Me.lblDelta.BackColor = System.Drawing.Color.Transparent
        Me.lblDelta.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblDelta.Location = New System.Drawing.Point(0, 127)
        Me.lblDelta.Name = "lblComment"
        Me.lblDelta.Size = New System.Drawing.Size(32, 13)
        Me.lblDelta.TabIndex = 28
        Me.lblDelta.Text = "Delta"
        Me.TTip.SetToolTip(Me.lblDelta, "Delta value is between 0 and 100 when market is open.")
        Me.lblDelta.UseMnemonic = False
        '
        'lDelta
        '
        Me.lDelta.AutoSize = True
        Me.lDelta.BackColor = System.Drawing.Color.Transparent
        Me.lDelta.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lDelta.Location = New System.Drawing.Point(50, 127)
        Me.lDelta.Name = "lDelta"
        Me.lDelta.Size = New System.Drawing.Size(10, 13)
        Me.lDelta.TabIndex = 29
        Me.lDelta.Text = "."
        Me.TTip.SetToolTip(Me.lDelta, "Delta is probabilty of being ""in the money"" at expiry. 50 means current price is n" & _
        "ear the strike price.")
        Me.lDelta.UseMnemonic = False
        '
        'lblImpVol
        '
        Me.lblImpVol.AutoSize = True
        Me.lblImpVol.BackColor = System.Drawing.Color.Transparent
        Me.lblImpVol.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblImpVol.Location = New System.Drawing.Point(0, 140)
        Me.lblImpVol.Name = "lblImpVol"
        Me.lblImpVol.Size = New System.Drawing.Size(48, 13)
        Me.lblImpVol.TabIndex = 30
        Me.lblImpVol.Text = "Imp. Volt"
        Me.TTip.SetToolTip(Me.lblImpVol, "Implied Volatility.")
        Me.lblImpVol.UseMnemonic = False
        '
        'lImpVol
        '
        Me.lImpVol.AutoSize = True
        Me.lImpVol.BackColor = System.Drawing.Color.Transparent
        Me.lImpVol.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lImpVol.Location = New System.Drawing.Point(50, 140)
        Me.lImpVol.Name = "lImpVol"
        Me.lImpVol.Size = New System.Drawing.Size(10, 13)
        Me.lImpVol.TabIndex = 31
        Me.lImpVol.Text = "."
        Me.TTip.SetToolTip(Me.lImpVol, "Implied Volatility. High number means it's expensive because it's believed that i" & _
        "t can move significantly.")
        Me.lImpVol.UseMnemonic = False
        '
        'imgImpVolWarning
        '
        Me.imgImpVolWarning.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.imgImpVolWarning.Image = My.Resources.Resources.warning16alpha
        Me.imgImpVolWarning.Location = New System.Drawing.Point(85, 140)
        Me.imgImpVolWarning.Name = "imgImpVolWarning"
        Me.imgImpVolWarning.Size = New System.Drawing.Size(16, 16)
        Me.imgImpVolWarning.TabIndex = 35
        Me.imgImpVolWarning.TabStop = False
        Me.TTip.SetToolTip(Me.imgImpVolWarning, "Implied Volatility is a bit high.")
        Me.imgImpVolWarning.Visible = False
        '
        'picRising
        '
        Me.picRising.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.picRising.Location = New System.Drawing.Point(82, 49)
        Me.picRising.Name = "picRising"
        Me.picRising.Size = New System.Drawing.Size(16, 9)
        Me.picRising.TabIndex = 34
        Me.picRising.TabStop = False
        Me.TTip.SetToolTip(Me.picRising, "Bid and Ask are above recent last sale.")
        Me.picRising.Visible = False
        '
        'picFalling
        '
        Me.picFalling.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.picFalling.Location = New System.Drawing.Point(82, 29)
        Me.picFalling.Name = "picFalling"
        Me.picFalling.Size = New System.Drawing.Size(16, 9)
        Me.picFalling.TabIndex = 33
        Me.picFalling.TabStop = False
        Me.TTip.SetToolTip(Me.picFalling, "Bid and Ask are below recent last sale.")
        Me.picFalling.Visible = False
        '
        'picPin
        '
        Me.picPin.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.picPin.Location = New System.Drawing.Point(42, 52)
        Me.picPin.Name = "picPin"
        Me.picPin.Size = New System.Drawing.Size(12, 5)
        Me.picPin.TabIndex = 32
        Me.picPin.TabStop = False
        Me.TTip.SetToolTip(Me.picPin, "Last recent sale price relative to the current Bid and Ask.")
        Me.picPin.Visible = False
        '
        'picSell
        '
        Me.picSell.Location = New System.Drawing.Point(50, 156)
        Me.picSell.Name = "picSell"
        Me.picSell.Size = New System.Drawing.Size(48, 48)
        Me.picSell.TabIndex = 24
        Me.picSell.TabStop = False
        Me.TTip.SetToolTip(Me.picSell, "Close the options using your setting.")
        Me.picSell.Visible = False
        '
        'picBuy
        '
        Me.picBuy.Location = New System.Drawing.Point(0, 156)
        Me.picBuy.Name = "picBuy"
        Me.picBuy.Size = New System.Drawing.Size(48, 48)
        Me.picBuy.TabIndex = 23
        Me.picBuy.TabStop = False
        Me.TTip.SetToolTip(Me.picBuy, "Buy the option using your setting.")
        Me.picBuy.Visible = False
        '
        'imgList
        '
        Me.imgList.ImageStream = CType(resources.GetObject("imgList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgList.TransparentColor = System.Drawing.Color.Transparent
        Me.imgList.Images.SetKeyName(0, "Call-buy1-48 Stroke 1.png")
        Me.imgList.Images.SetKeyName(1, "Put-Buy1-48 stroke 1.png")
        Me.imgList.Images.SetKeyName(2, "yellow close.png")
        Me.imgList.Images.SetKeyName(3, "orange_dump_sign.png")
        '
        'tmrVisible
        '
        Me.tmrVisible.Interval = 2500
        '
        'picDump
        '
        Me.picDump.Location = New System.Drawing.Point(101, 156)
        Me.picDump.Name = "picDump"
        Me.picDump.Size = New System.Drawing.Size(48, 48)
        Me.picDump.TabIndex = 25
        Me.picDump.TabStop = False
        Me.picDump.Visible = False
        '
        'picSkull
        '
        Me.picSkull.Image = CType(resources.GetObject("picSkull.Image"), System.Drawing.Image)
        Me.picSkull.Location = New System.Drawing.Point(81, 0)
        Me.picSkull.Name = "picSkull"
        Me.picSkull.Size = New System.Drawing.Size(22, 15)
        Me.picSkull.TabIndex = 22
        Me.picSkull.TabStop = False
        Me.picSkull.Visible = False
        '
        'OptionControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.lblCode)
        Me.Controls.Add(Me.imgImpVolWarning)
        Me.Controls.Add(Me.picRising)
        Me.Controls.Add(Me.picFalling)
        Me.Controls.Add(Me.picPin)
        Me.Controls.Add(Me.lImpVol)
        Me.Controls.Add(Me.lblImpVol)
        Me.Controls.Add(Me.lDelta)
        Me.Controls.Add(Me.lblDelta)
        Me.Controls.Add(Me.picDump)
        Me.Controls.Add(Me.picSell)
        Me.Controls.Add(Me.picBuy)
        Me.Controls.Add(Me.PriceSpread)
        Me.Controls.Add(Me.lblSpread)
        Me.Controls.Add(Me.LowPrice)
        Me.Controls.Add(Me.lblLow)
        Me.Controls.Add(Me.HighPrice)
        Me.Controls.Add(Me.lblHigh)
        Me.Controls.Add(Me.OpenInterest)
        Me.Controls.Add(Me.lblOInt)
        Me.Controls.Add(Me.Volume)
        Me.Controls.Add(Me.lblVolume)
        Me.Controls.Add(Me.lBidSize)
        Me.Controls.Add(Me.lBidPrice)
        Me.Controls.Add(Me.lblBid)
        Me.Controls.Add(Me.lAskSize)
        Me.Controls.Add(Me.lAskPrice)
        Me.Controls.Add(Me.lblAsk)
        Me.Controls.Add(Me.lLastPrice)
        Me.Controls.Add(Me.lblLast)
        Me.Controls.Add(Me.lLastTime)
        Me.Controls.Add(Me.picSkull)
        Me.DoubleBuffered = True
        Me.Name = "OptionControl"
        Me.Size = New System.Drawing.Size(136, 209)
        CType(Me.imgImpVolWarning, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picRising, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picFalling, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picPin, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picSell, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picBuy, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picDump, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picSkull, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

End Sub
    Friend WithEvents lblCode As System.Windows.Forms.Label
    Friend WithEvents lLastTime As System.Windows.Forms.Label
    Friend WithEvents lblLast As System.Windows.Forms.Label
    Friend WithEvents lLastPrice As System.Windows.Forms.Label
    Friend WithEvents lblAsk As System.Windows.Forms.Label
    Friend WithEvents lAskPrice As System.Windows.Forms.Label
    Friend WithEvents lAskSize As System.Windows.Forms.Label
    Friend WithEvents lblBid As System.Windows.Forms.Label
    Friend WithEvents lBidPrice As System.Windows.Forms.Label
    Friend WithEvents lBidSize As System.Windows.Forms.Label
    Friend WithEvents lblVolume As System.Windows.Forms.Label
    Friend WithEvents Volume As System.Windows.Forms.Label
    Friend WithEvents lblOInt As System.Windows.Forms.Label
    Friend WithEvents OpenInterest As System.Windows.Forms.Label
    Friend WithEvents lblHigh As System.Windows.Forms.Label
    Friend WithEvents HighPrice As System.Windows.Forms.Label
    Friend WithEvents lblLow As System.Windows.Forms.Label
    Friend WithEvents LowPrice As System.Windows.Forms.Label
    Friend WithEvents TTip As System.Windows.Forms.ToolTip
    Friend WithEvents lblSpread As System.Windows.Forms.Label
    Friend WithEvents PriceSpread As System.Windows.Forms.Label
    Friend WithEvents picSkull As System.Windows.Forms.PictureBox
    Friend WithEvents picBuy As System.Windows.Forms.PictureBox
    Friend WithEvents picSell As System.Windows.Forms.PictureBox
    Friend WithEvents picDump As System.Windows.Forms.PictureBox
    Friend WithEvents lblDelta As System.Windows.Forms.Label
    Friend WithEvents lDelta As System.Windows.Forms.Label
    Friend WithEvents lblImpVol As System.Windows.Forms.Label
    Friend WithEvents lImpVol As System.Windows.Forms.Label
    Friend WithEvents imgList As System.Windows.Forms.ImageList
    Friend WithEvents tmrVisible As System.Windows.Forms.Timer
    Friend WithEvents picRising As System.Windows.Forms.PictureBox
    Friend WithEvents picFalling As System.Windows.Forms.PictureBox
    Friend WithEvents picPin As System.Windows.Forms.PictureBox
    Friend WithEvents imgImpVolWarning As System.Windows.Forms.PictureBox
End Class
End Namespace
