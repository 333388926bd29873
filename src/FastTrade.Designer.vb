Namespace IB_Data_Feed
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FastTrade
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FastTrade))
        Me.imlResults = New System.Windows.Forms.ImageList(Me.components)
        Me.lblStockPrice = New System.Windows.Forms.Label()
        Me.tmrSecond = New System.Windows.Forms.Timer(Me.components)
        Me.TT = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblDeltaRange = New System.Windows.Forms.Label()
        Me.lblNoBuyYet = New System.Windows.Forms.Label()
        Me.lblRange1 = New System.Windows.Forms.Label()
        Me.imlBoxes = New System.Windows.Forms.ImageList(Me.components)
        Me.lblRange2 = New System.Windows.Forms.Label()
        Me.lblRange3 = New System.Windows.Forms.Label()
        Me.lblExpiryDate = New System.Windows.Forms.Label()
        Me.lblExpiry = New System.Windows.Forms.Label()
        Me.lblWarning = New System.Windows.Forms.Label()
        Me.picSettingsBuySell = New System.Windows.Forms.PictureBox()
        Me.picLighthouse = New System.Windows.Forms.PictureBox()
        Me.picTopMostOn = New System.Windows.Forms.PictureBox()
        Me.picTopMostOff = New System.Windows.Forms.PictureBox()
        Me.picResult = New System.Windows.Forms.PictureBox()
        Me.lblSellError = New System.Windows.Forms.Label()
        Me.imgLocked = New System.Windows.Forms.PictureBox()
        Me.imgUnlock = New System.Windows.Forms.PictureBox()
        Me.lblResult = New System.Windows.Forms.Label()
        Me.picBSBid = New System.Windows.Forms.PictureBox()
        Me.picBSMid = New System.Windows.Forms.PictureBox()
        Me.picBSAsk = New System.Windows.Forms.PictureBox()
        Me.picBSMarket = New System.Windows.Forms.PictureBox()
        Me.lblSell5 = New System.Windows.Forms.Label()
        Me.lblSell10 = New System.Windows.Forms.Label()
        Me.lblSell20 = New System.Windows.Forms.Label()
        Me.picReload = New System.Windows.Forms.PictureBox()
        Me.butCancelBuy = New IB_Data_Feed.RoundButton()
        Me.butCancelBuy2 = New IB_Data_Feed.RoundButton()
        Me.butCancelClose = New IB_Data_Feed.RoundButton()
        Me.picMoodBad = New System.Windows.Forms.PictureBox()
        Me.pnlResult = New System.Windows.Forms.Panel()
        Me.tmrResult = New System.Windows.Forms.Timer(Me.components)
        Me.pnlSellDump = New System.Windows.Forms.Panel()
        Me.pScale = New IB_Data_Feed.ProfitScale()
        Me.lblPosition = New System.Windows.Forms.Label()
        Me.butSell = New IB_Data_Feed.RoundButton()
        Me.butDump = New IB_Data_Feed.RoundButton()
        Me.pnlBuy = New System.Windows.Forms.Panel()
        Me.picEmerald2 = New System.Windows.Forms.PictureBox()
        Me.picRuby = New System.Windows.Forms.PictureBox()
        Me.picRuby2 = New System.Windows.Forms.PictureBox()
        Me.picEmerald = New System.Windows.Forms.PictureBox()
        Me.butBUY = New IB_Data_Feed.RoundButton()
        Me.OPPut1 = New IB_Data_Feed.OptionControlSlim()
        Me.OPPut2 = New IB_Data_Feed.OptionControlSlim()
        Me.OpCall1 = New IB_Data_Feed.OptionControlSlim()
        Me.OpCall2 = New IB_Data_Feed.OptionControlSlim()
        Me.tmrErrorMsg = New System.Windows.Forms.Timer(Me.components)
        Me.picPutBack = New System.Windows.Forms.PictureBox()
        Me.picCallBack = New System.Windows.Forms.PictureBox()
        Me.tmrMarker = New System.Windows.Forms.Timer(Me.components)
        CType(Me.picSettingsBuySell, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picLighthouse, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picTopMostOn, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picTopMostOff, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picResult, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imgLocked, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imgUnlock, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picBSBid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picBSMid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picBSAsk, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picBSMarket, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picReload, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picMoodBad, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlResult.SuspendLayout()
        Me.pnlSellDump.SuspendLayout()
        Me.pnlBuy.SuspendLayout()
        CType(Me.picEmerald2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picRuby, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picRuby2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picEmerald, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picPutBack, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picCallBack, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'imlResults
        '
        Me.imlResults.ImageStream = CType(resources.GetObject("imlResults.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imlResults.TransparentColor = System.Drawing.Color.Black
        Me.imlResults.Images.SetKeyName(0, "CloseProfit.png")
        Me.imlResults.Images.SetKeyName(1, "CloseNeutral.png")
        Me.imlResults.Images.SetKeyName(2, "CloseLoss.png")
        '
        'lblStockPrice
        '
        Me.lblStockPrice.AutoSize = True
        Me.lblStockPrice.BackColor = System.Drawing.Color.Transparent
        Me.lblStockPrice.ForeColor = System.Drawing.Color.White
        Me.lblStockPrice.Location = New System.Drawing.Point(218, 45)
        Me.lblStockPrice.Name = "lblStockPrice"
        Me.lblStockPrice.Size = New System.Drawing.Size(13, 14)
        Me.lblStockPrice.TabIndex = 67
        Me.lblStockPrice.Text = "$"
        Me.TT.SetToolTip(Me.lblStockPrice, "Current price of the stock.")
        '
        'tmrSecond
        '
        Me.tmrSecond.Interval = 1000
        '
        'lblDeltaRange
        '
        Me.lblDeltaRange.AutoSize = True
        Me.lblDeltaRange.Font = New System.Drawing.Font("Calibri", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDeltaRange.ForeColor = System.Drawing.Color.White
        Me.lblDeltaRange.Location = New System.Drawing.Point(279, 303)
        Me.lblDeltaRange.Name = "lblDeltaRange"
        Me.lblDeltaRange.Size = New System.Drawing.Size(150, 33)
        Me.lblDeltaRange.TabIndex = 90
        Me.lblDeltaRange.Text = "Delta Range"
        Me.lblDeltaRange.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TT.SetToolTip(Me.lblDeltaRange, "Select the Range you want below")
        Me.lblDeltaRange.UseMnemonic = False
        '
        'lblNoBuyYet
        '
        Me.lblNoBuyYet.BackColor = System.Drawing.Color.Transparent
        Me.lblNoBuyYet.Font = New System.Drawing.Font("Calibri", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNoBuyYet.ForeColor = System.Drawing.Color.White
        Me.lblNoBuyYet.Location = New System.Drawing.Point(277, 147)
        Me.lblNoBuyYet.Name = "lblNoBuyYet"
        Me.lblNoBuyYet.Size = New System.Drawing.Size(135, 79)
        Me.lblNoBuyYet.TabIndex = 92
        Me.lblNoBuyYet.Text = "Select Call or Put"
        Me.TT.SetToolTip(Me.lblNoBuyYet, "Select the Range you want below")
        Me.lblNoBuyYet.UseMnemonic = False
        Me.lblNoBuyYet.Visible = False
        '
        'lblRange1
        '
        Me.lblRange1.AutoSize = True
        Me.lblRange1.Font = New System.Drawing.Font("Calibri", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRange1.ForeColor = System.Drawing.Color.White
        Me.lblRange1.ImageList = Me.imlBoxes
        Me.lblRange1.Location = New System.Drawing.Point(312, 339)
        Me.lblRange1.Name = "lblRange1"
        Me.lblRange1.Size = New System.Drawing.Size(72, 26)
        Me.lblRange1.TabIndex = 96
        Me.lblRange1.Text = "20 - 40"
        Me.lblRange1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TT.SetToolTip(Me.lblRange1, "Select the Range you want")
        Me.lblRange1.UseMnemonic = False
        '
        'imlBoxes
        '
        Me.imlBoxes.ImageStream = CType(resources.GetObject("imlBoxes.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imlBoxes.TransparentColor = System.Drawing.Color.Transparent
        Me.imlBoxes.Images.SetKeyName(0, "BlueBox.png")
        Me.imlBoxes.Images.SetKeyName(1, "DeltaButtonBack.png")
        Me.imlBoxes.Images.SetKeyName(2, "BoxPurpleBack.png")
        '
        'lblRange2
        '
        Me.lblRange2.AutoSize = True
        Me.lblRange2.Font = New System.Drawing.Font("Calibri", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRange2.ForeColor = System.Drawing.Color.White
        Me.lblRange2.ImageList = Me.imlBoxes
        Me.lblRange2.Location = New System.Drawing.Point(313, 365)
        Me.lblRange2.Name = "lblRange2"
        Me.lblRange2.Size = New System.Drawing.Size(72, 26)
        Me.lblRange2.TabIndex = 97
        Me.lblRange2.Text = "40 - 60"
        Me.lblRange2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TT.SetToolTip(Me.lblRange2, "Select the Range you want")
        Me.lblRange2.UseMnemonic = False
        '
        'lblRange3
        '
        Me.lblRange3.AutoSize = True
        Me.lblRange3.Font = New System.Drawing.Font("Calibri", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRange3.ForeColor = System.Drawing.Color.White
        Me.lblRange3.ImageList = Me.imlBoxes
        Me.lblRange3.Location = New System.Drawing.Point(312, 391)
        Me.lblRange3.Name = "lblRange3"
        Me.lblRange3.Size = New System.Drawing.Size(72, 26)
        Me.lblRange3.TabIndex = 98
        Me.lblRange3.Text = "60 - 80"
        Me.lblRange3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TT.SetToolTip(Me.lblRange3, "Select the Range you want")
        Me.lblRange3.UseMnemonic = False
        '
        'lblExpiryDate
        '
        Me.lblExpiryDate.AutoSize = True
        Me.lblExpiryDate.BackColor = System.Drawing.Color.Transparent
        Me.lblExpiryDate.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExpiryDate.ForeColor = System.Drawing.Color.Gray
        Me.lblExpiryDate.Location = New System.Drawing.Point(251, 19)
        Me.lblExpiryDate.Name = "lblExpiryDate"
        Me.lblExpiryDate.Size = New System.Drawing.Size(40, 13)
        Me.lblExpiryDate.TabIndex = 102
        Me.lblExpiryDate.Text = "-date-"
        Me.TT.SetToolTip(Me.lblExpiryDate, "Expiry Date.")
        '
        'lblExpiry
        '
        Me.lblExpiry.AutoSize = True
        Me.lblExpiry.BackColor = System.Drawing.Color.Transparent
        Me.lblExpiry.ForeColor = System.Drawing.Color.Gray
        Me.lblExpiry.Location = New System.Drawing.Point(210, 19)
        Me.lblExpiry.Name = "lblExpiry"
        Me.lblExpiry.Size = New System.Drawing.Size(38, 14)
        Me.lblExpiry.TabIndex = 101
        Me.lblExpiry.Text = "Expiry"
        Me.TT.SetToolTip(Me.lblExpiry, "Expiry date. Use Option Settings to change how this is picked for you (blue gear " & _
        "icon).")
        '
        'lblWarning
        '
        Me.lblWarning.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblWarning.BackColor = System.Drawing.Color.LightPink
        Me.lblWarning.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblWarning.Location = New System.Drawing.Point(314, 0)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(110, 43)
        Me.lblWarning.TabIndex = 103
        Me.lblWarning.Text = "-"
        Me.TT.SetToolTip(Me.lblWarning, "Underlying Stock Code")
        Me.lblWarning.UseMnemonic = False
        Me.lblWarning.Visible = False
        '
        'picSettingsBuySell
        '
        Me.picSettingsBuySell.Image = My.Resources.Resources.Settings16Green
        Me.picSettingsBuySell.Location = New System.Drawing.Point(466, 0)
        Me.picSettingsBuySell.Name = "picSettingsBuySell"
        Me.picSettingsBuySell.Size = New System.Drawing.Size(15, 15)
        Me.picSettingsBuySell.TabIndex = 100
        Me.picSettingsBuySell.TabStop = False
        Me.TT.SetToolTip(Me.picSettingsBuySell, "Change Buy / Close settings. (Hotkey ""+"")")
        Me.picSettingsBuySell.Visible = False
        '
        'picLighthouse
        '
        Me.picLighthouse.Image = CType(resources.GetObject("picLighthouse.Image"), System.Drawing.Image)
        Me.picLighthouse.Location = New System.Drawing.Point(236, 0)
        Me.picLighthouse.Name = "picLighthouse"
        Me.picLighthouse.Size = New System.Drawing.Size(15, 15)
        Me.picLighthouse.TabIndex = 89
        Me.picLighthouse.TabStop = False
        Me.TT.SetToolTip(Me.picLighthouse, "Bring the small Option windows to the front.")
        '
        'picTopMostOn
        '
        Me.picTopMostOn.Image = CType(resources.GetObject("picTopMostOn.Image"), System.Drawing.Image)
        Me.picTopMostOn.Location = New System.Drawing.Point(257, 0)
        Me.picTopMostOn.Name = "picTopMostOn"
        Me.picTopMostOn.Size = New System.Drawing.Size(15, 15)
        Me.picTopMostOn.TabIndex = 88
        Me.picTopMostOn.TabStop = False
        Me.TT.SetToolTip(Me.picTopMostOn, "Click here to stop this window being top-most.")
        Me.picTopMostOn.Visible = False
        '
        'picTopMostOff
        '
        Me.picTopMostOff.Image = CType(resources.GetObject("picTopMostOff.Image"), System.Drawing.Image)
        Me.picTopMostOff.Location = New System.Drawing.Point(278, 0)
        Me.picTopMostOff.Name = "picTopMostOff"
        Me.picTopMostOff.Size = New System.Drawing.Size(15, 15)
        Me.picTopMostOff.TabIndex = 87
        Me.picTopMostOff.TabStop = False
        Me.TT.SetToolTip(Me.picTopMostOff, "Click here to make this window top-most.")
        Me.picTopMostOff.Visible = False
        '
        'picResult
        '
        Me.picResult.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.picResult.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picResult.Location = New System.Drawing.Point(140, 80)
        Me.picResult.Name = "picResult"
        Me.picResult.Padding = New System.Windows.Forms.Padding(2)
        Me.picResult.Size = New System.Drawing.Size(256, 256)
        Me.picResult.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.picResult.TabIndex = 5
        Me.picResult.TabStop = False
        Me.TT.SetToolTip(Me.picResult, "Results of last Trade.")
        '
        'lblSellError
        '
        Me.lblSellError.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSellError.BackColor = System.Drawing.Color.LightPink
        Me.lblSellError.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblSellError.Location = New System.Drawing.Point(3, 19)
        Me.lblSellError.Name = "lblSellError"
        Me.lblSellError.Size = New System.Drawing.Size(110, 43)
        Me.lblSellError.TabIndex = 104
        Me.lblSellError.Text = "-"
        Me.TT.SetToolTip(Me.lblSellError, "Underlying Stock Code")
        Me.lblSellError.UseMnemonic = False
        Me.lblSellError.Visible = False
        '
        'imgLocked
        '
        Me.imgLocked.BackColor = System.Drawing.Color.Transparent
        Me.imgLocked.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.imgLocked.Image = CType(resources.GetObject("imgLocked.Image"), System.Drawing.Image)
        Me.imgLocked.Location = New System.Drawing.Point(465, 19)
        Me.imgLocked.Name = "imgLocked"
        Me.imgLocked.Size = New System.Drawing.Size(32, 32)
        Me.imgLocked.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.imgLocked.TabIndex = 104
        Me.imgLocked.TabStop = False
        Me.TT.SetToolTip(Me.imgLocked, "Click to unlock from SPX only")
        Me.imgLocked.Visible = False
        '
        'imgUnlock
        '
        Me.imgUnlock.BackColor = System.Drawing.Color.Transparent
        Me.imgUnlock.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.imgUnlock.Image = CType(resources.GetObject("imgUnlock.Image"), System.Drawing.Image)
        Me.imgUnlock.Location = New System.Drawing.Point(439, 19)
        Me.imgUnlock.Name = "imgUnlock"
        Me.imgUnlock.Size = New System.Drawing.Size(32, 32)
        Me.imgUnlock.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.imgUnlock.TabIndex = 105
        Me.imgUnlock.TabStop = False
        Me.TT.SetToolTip(Me.imgUnlock, "Click to Lock solely SPX.")
        Me.imgUnlock.Visible = False
        '
        'lblResult
        '
        Me.lblResult.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblResult.BackColor = System.Drawing.Color.Transparent
        Me.lblResult.Font = New System.Drawing.Font("Calibri", 36.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblResult.ForeColor = System.Drawing.Color.White
        Me.lblResult.Location = New System.Drawing.Point(3, 339)
        Me.lblResult.Name = "lblResult"
        Me.lblResult.Size = New System.Drawing.Size(489, 66)
        Me.lblResult.TabIndex = 69
        Me.lblResult.Text = "    +/- n%   "
        Me.lblResult.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TT.SetToolTip(Me.lblResult, "Results of last Trade.")
        Me.lblResult.UseMnemonic = False
        '
        'picBSBid
        '
        Me.picBSBid.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.picBSBid.Image = CType(resources.GetObject("picBSBid.Image"), System.Drawing.Image)
        Me.picBSBid.Location = New System.Drawing.Point(205, 408)
        Me.picBSBid.Margin = New System.Windows.Forms.Padding(0)
        Me.picBSBid.Name = "picBSBid"
        Me.picBSBid.Size = New System.Drawing.Size(32, 34)
        Me.picBSBid.TabIndex = 109
        Me.picBSBid.TabStop = False
        Me.TT.SetToolTip(Me.picBSBid, "Buy next orders at recent Bid price.")
        '
        'picBSMid
        '
        Me.picBSMid.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.picBSMid.Image = CType(resources.GetObject("picBSMid.Image"), System.Drawing.Image)
        Me.picBSMid.Location = New System.Drawing.Point(205, 374)
        Me.picBSMid.Margin = New System.Windows.Forms.Padding(0)
        Me.picBSMid.Name = "picBSMid"
        Me.picBSMid.Size = New System.Drawing.Size(32, 34)
        Me.picBSMid.TabIndex = 108
        Me.picBSMid.TabStop = False
        Me.TT.SetToolTip(Me.picBSMid, "Buy next orders at recent mid-price.")
        '
        'picBSAsk
        '
        Me.picBSAsk.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.picBSAsk.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picBSAsk.Image = CType(resources.GetObject("picBSAsk.Image"), System.Drawing.Image)
        Me.picBSAsk.Location = New System.Drawing.Point(205, 337)
        Me.picBSAsk.Margin = New System.Windows.Forms.Padding(0)
        Me.picBSAsk.Name = "picBSAsk"
        Me.picBSAsk.Size = New System.Drawing.Size(32, 34)
        Me.picBSAsk.TabIndex = 107
        Me.picBSAsk.TabStop = False
        Me.TT.SetToolTip(Me.picBSAsk, "Buy next orders at recent Ask price.")
        '
        'picBSMarket
        '
        Me.picBSMarket.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.picBSMarket.Image = CType(resources.GetObject("picBSMarket.Image"), System.Drawing.Image)
        Me.picBSMarket.Location = New System.Drawing.Point(204, 301)
        Me.picBSMarket.Margin = New System.Windows.Forms.Padding(0)
        Me.picBSMarket.Name = "picBSMarket"
        Me.picBSMarket.Size = New System.Drawing.Size(32, 34)
        Me.picBSMarket.TabIndex = 106
        Me.picBSMarket.TabStop = False
        Me.TT.SetToolTip(Me.picBSMarket, "Buy next orders at Market price.")
        '
        'lblSell5
        '
        Me.lblSell5.AutoSize = True
        Me.lblSell5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblSell5.Font = New System.Drawing.Font("Calibri", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSell5.ForeColor = System.Drawing.Color.LightGreen
        Me.lblSell5.Location = New System.Drawing.Point(165, 421)
        Me.lblSell5.Name = "lblSell5"
        Me.lblSell5.Size = New System.Drawing.Size(60, 28)
        Me.lblSell5.TabIndex = 105
        Me.lblSell5.Text = " +5% "
        Me.lblSell5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TT.SetToolTip(Me.lblSell5, "Sell at 5% profit")
        Me.lblSell5.UseMnemonic = False
        '
        'lblSell10
        '
        Me.lblSell10.AutoSize = True
        Me.lblSell10.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblSell10.Font = New System.Drawing.Font("Calibri", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSell10.ForeColor = System.Drawing.Color.LimeGreen
        Me.lblSell10.Location = New System.Drawing.Point(228, 421)
        Me.lblSell10.Name = "lblSell10"
        Me.lblSell10.Size = New System.Drawing.Size(71, 28)
        Me.lblSell10.TabIndex = 106
        Me.lblSell10.Text = " +10% "
        Me.lblSell10.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TT.SetToolTip(Me.lblSell10, "Sell at 10% profit")
        Me.lblSell10.UseMnemonic = False
        '
        'lblSell20
        '
        Me.lblSell20.AutoSize = True
        Me.lblSell20.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblSell20.Font = New System.Drawing.Font("Calibri", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSell20.ForeColor = System.Drawing.Color.MediumSeaGreen
        Me.lblSell20.Location = New System.Drawing.Point(302, 421)
        Me.lblSell20.Name = "lblSell20"
        Me.lblSell20.Size = New System.Drawing.Size(71, 28)
        Me.lblSell20.TabIndex = 107
        Me.lblSell20.Text = " +20% "
        Me.lblSell20.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TT.SetToolTip(Me.lblSell20, "Sell at 20% profit")
        Me.lblSell20.UseMnemonic = False
        '
        'picReload
        '
        Me.picReload.Image = CType(resources.GetObject("picReload.Image"), System.Drawing.Image)
        Me.picReload.Location = New System.Drawing.Point(215, 0)
        Me.picReload.Name = "picReload"
        Me.picReload.Size = New System.Drawing.Size(15, 15)
        Me.picReload.TabIndex = 110
        Me.picReload.TabStop = False
        Me.TT.SetToolTip(Me.picReload, "Refresh Option Subcriptions")
        Me.picReload.Visible = False
        '
        'butCancelBuy
        '
        Me.butCancelBuy.AutoSize = True
        Me.butCancelBuy.AutoValidate = System.Windows.Forms.AutoValidate.EnablePreventFocusChange
        Me.butCancelBuy.BackColor = System.Drawing.Color.Transparent
        Me.butCancelBuy.BackgroundImage = My.Resources.Resources.Button_Cancel
        Me.butCancelBuy.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.butCancelBuy.BorderColor = System.Drawing.Color.Black
        Me.butCancelBuy.BorderWidth = 1
        Me.butCancelBuy.ButtonImage = Nothing
        Me.butCancelBuy.CausesValidation = False
        Me.butCancelBuy.ClickColor = System.Drawing.Color.Red
        Me.butCancelBuy.ClickWidth = 3
        Me.butCancelBuy.Cursor = System.Windows.Forms.Cursors.Hand
        Me.butCancelBuy.ImageToRotate = My.Resources.Resources.Fire_Ring4
        Me.butCancelBuy.Location = New System.Drawing.Point(318, 219)
        Me.butCancelBuy.Name = "butCancelBuy"
        Me.butCancelBuy.Size = New System.Drawing.Size(135, 135)
        Me.butCancelBuy.TabIndex = 99
        Me.butCancelBuy.TabStop = False
        Me.butCancelBuy.Tag = "CancelBuy"
        Me.TT.SetToolTip(Me.butCancelBuy, "Cancel the remainder of the Buy order..")
        Me.butCancelBuy.Visible = False
        '
        'butCancelBuy2
        '
        Me.butCancelBuy2.AutoSize = True
        Me.butCancelBuy2.AutoValidate = System.Windows.Forms.AutoValidate.EnablePreventFocusChange
        Me.butCancelBuy2.BackColor = System.Drawing.Color.Transparent
        Me.butCancelBuy2.BackgroundImage = My.Resources.Resources.Button_Cancel
        Me.butCancelBuy2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.butCancelBuy2.BorderColor = System.Drawing.Color.Black
        Me.butCancelBuy2.BorderWidth = 1
        Me.butCancelBuy2.ButtonImage = Nothing
        Me.butCancelBuy2.CausesValidation = False
        Me.butCancelBuy2.ClickColor = System.Drawing.Color.Red
        Me.butCancelBuy2.ClickWidth = 3
        Me.butCancelBuy2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.butCancelBuy2.ImageToRotate = My.Resources.Resources.Fire_Ring4
        Me.butCancelBuy2.Location = New System.Drawing.Point(74, 45)
        Me.butCancelBuy2.Name = "butCancelBuy2"
        Me.butCancelBuy2.Size = New System.Drawing.Size(135, 135)
        Me.butCancelBuy2.TabIndex = 103
        Me.butCancelBuy2.Tag = "CancelBuy"
        Me.TT.SetToolTip(Me.butCancelBuy2, "Cancel the remainder of the BUY order..")
        Me.butCancelBuy2.Visible = False
        '
        'butCancelClose
        '
        Me.butCancelClose.AutoSize = True
        Me.butCancelClose.AutoValidate = System.Windows.Forms.AutoValidate.EnablePreventFocusChange
        Me.butCancelClose.BackColor = System.Drawing.Color.Transparent
        Me.butCancelClose.BackgroundImage = My.Resources.Resources.Button_Cancel
        Me.butCancelClose.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.butCancelClose.BorderColor = System.Drawing.Color.Black
        Me.butCancelClose.BorderWidth = 1
        Me.butCancelClose.ButtonImage = Nothing
        Me.butCancelClose.CausesValidation = False
        Me.butCancelClose.ClickColor = System.Drawing.Color.Red
        Me.butCancelClose.ClickWidth = 3
        Me.butCancelClose.Cursor = System.Windows.Forms.Cursors.Hand
        Me.butCancelClose.ImageToRotate = My.Resources.Resources.Fire_Ring4
        Me.butCancelClose.Location = New System.Drawing.Point(140, 241)
        Me.butCancelClose.Name = "butCancelClose"
        Me.butCancelClose.Size = New System.Drawing.Size(101, 95)
        Me.butCancelClose.TabIndex = 102
        Me.butCancelClose.TabStop = False
        Me.butCancelClose.Tag = "CancelSell"
        Me.TT.SetToolTip(Me.butCancelClose, "Cancel the remainder of the Sell order")
        Me.butCancelClose.Visible = False
        '
        'picMoodBad
        '
        Me.picMoodBad.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.picMoodBad.Image = CType(resources.GetObject("picMoodBad.Image"), System.Drawing.Image)
        Me.picMoodBad.Location = New System.Drawing.Point(89, 0)
        Me.picMoodBad.Margin = New System.Windows.Forms.Padding(0)
        Me.picMoodBad.Name = "picMoodBad"
        Me.picMoodBad.Size = New System.Drawing.Size(32, 34)
        Me.picMoodBad.TabIndex = 111
        Me.picMoodBad.TabStop = False
        Me.TT.SetToolTip(Me.picMoodBad, "Market Conditions are not good for consistent payout.")
        Me.picMoodBad.Visible = False
        '
        'pnlResult
        '
        Me.pnlResult.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.pnlResult.BackColor = System.Drawing.Color.FromArgb(CType(CType(44, Byte), Integer), CType(CType(44, Byte), Integer), CType(CType(44, Byte), Integer))
        Me.pnlResult.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.pnlResult.Controls.Add(Me.lblResult)
        Me.pnlResult.Controls.Add(Me.picResult)
        Me.pnlResult.Location = New System.Drawing.Point(1020, 0)
        Me.pnlResult.Name = "pnlResult"
        Me.pnlResult.Size = New System.Drawing.Size(495, 500)
        Me.pnlResult.TabIndex = 68
        Me.pnlResult.Visible = False
        '
        'tmrResult
        '
        '
        'pnlSellDump
        '
        Me.pnlSellDump.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.pnlSellDump.BackColor = System.Drawing.Color.FromArgb(CType(CType(44, Byte), Integer), CType(CType(44, Byte), Integer), CType(CType(44, Byte), Integer))
        Me.pnlSellDump.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.pnlSellDump.Controls.Add(Me.lblSellError)
        Me.pnlSellDump.Controls.Add(Me.lblSell20)
        Me.pnlSellDump.Controls.Add(Me.lblSell10)
        Me.pnlSellDump.Controls.Add(Me.lblSell5)
        Me.pnlSellDump.Controls.Add(Me.butCancelBuy2)
        Me.pnlSellDump.Controls.Add(Me.butCancelClose)
        Me.pnlSellDump.Controls.Add(Me.pScale)
        Me.pnlSellDump.Controls.Add(Me.lblPosition)
        Me.pnlSellDump.Controls.Add(Me.butSell)
        Me.pnlSellDump.Controls.Add(Me.butDump)
        Me.pnlSellDump.Location = New System.Drawing.Point(510, 0)
        Me.pnlSellDump.Name = "pnlSellDump"
        Me.pnlSellDump.Size = New System.Drawing.Size(500, 500)
        Me.pnlSellDump.TabIndex = 71
        Me.pnlSellDump.Visible = False
        '
        'pScale
        '
        Me.pScale.BackgroundImage = CType(resources.GetObject("pScale.BackgroundImage"), System.Drawing.Image)
        Me.pScale.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.pScale.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pScale.ForeColor = System.Drawing.Color.White
        Me.pScale.Location = New System.Drawing.Point(0, 0)
        Me.pScale.Name = "pScale"
        Me.pScale.Size = New System.Drawing.Size(155, 449)
        Me.pScale.TabIndex = 101
        '
        'lblPosition
        '
        Me.lblPosition.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPosition.ForeColor = System.Drawing.Color.Yellow
        Me.lblPosition.Image = CType(resources.GetObject("lblPosition.Image"), System.Drawing.Image)
        Me.lblPosition.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.lblPosition.Location = New System.Drawing.Point(175, 0)
        Me.lblPosition.Margin = New System.Windows.Forms.Padding(0)
        Me.lblPosition.Name = "lblPosition"
        Me.lblPosition.Size = New System.Drawing.Size(214, 79)
        Me.lblPosition.TabIndex = 99
        Me.lblPosition.UseMnemonic = False
        '
        'butSell
        '
        Me.butSell.AutoSize = True
        Me.butSell.BackColor = System.Drawing.Color.Transparent
        Me.butSell.BackgroundImage = My.Resources.Resources.SellDark2
        Me.butSell.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.butSell.BorderColor = System.Drawing.Color.Black
        Me.butSell.BorderWidth = 1
        Me.butSell.ButtonImage = Nothing
        Me.butSell.CausesValidation = False
        Me.butSell.ClickColor = System.Drawing.Color.Red
        Me.butSell.ClickWidth = 3
        Me.butSell.Cursor = System.Windows.Forms.Cursors.Hand
        Me.butSell.ImageToRotate = My.Resources.Resources.Fire_Ring4
        Me.butSell.Location = New System.Drawing.Point(285, 17)
        Me.butSell.Name = "butSell"
        Me.butSell.Size = New System.Drawing.Size(196, 196)
        Me.butSell.TabIndex = 69
        Me.butSell.TabStop = False
        '
        'butDump
        '
        Me.butDump.AutoSize = True
        Me.butDump.BackColor = System.Drawing.Color.Transparent
        Me.butDump.BackgroundImage = My.Resources.Resources.DumpDark2
        Me.butDump.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.butDump.BorderColor = System.Drawing.Color.Black
        Me.butDump.BorderWidth = 1
        Me.butDump.ButtonImage = Nothing
        Me.butDump.CausesValidation = False
        Me.butDump.ClickColor = System.Drawing.Color.Red
        Me.butDump.ClickWidth = 3
        Me.butDump.Cursor = System.Windows.Forms.Cursors.Hand
        Me.butDump.ImageToRotate = My.Resources.Resources.Fire_Ring4
        Me.butDump.Location = New System.Drawing.Point(285, 219)
        Me.butDump.Name = "butDump"
        Me.butDump.Size = New System.Drawing.Size(196, 196)
        Me.butDump.TabIndex = 70
        Me.butDump.TabStop = False
        '
        'pnlBuy
        '
        Me.pnlBuy.AutoSize = True
        Me.pnlBuy.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.pnlBuy.Controls.Add(Me.picMoodBad)
        Me.pnlBuy.Controls.Add(Me.lblWarning)
        Me.pnlBuy.Controls.Add(Me.picBSBid)
        Me.pnlBuy.Controls.Add(Me.picBSMid)
        Me.pnlBuy.Controls.Add(Me.picBSAsk)
        Me.pnlBuy.Controls.Add(Me.picBSMarket)
        Me.pnlBuy.Controls.Add(Me.lblExpiryDate)
        Me.pnlBuy.Controls.Add(Me.lblExpiry)
        Me.pnlBuy.Controls.Add(Me.butCancelBuy)
        Me.pnlBuy.Controls.Add(Me.lblRange3)
        Me.pnlBuy.Controls.Add(Me.lblRange2)
        Me.pnlBuy.Controls.Add(Me.lblRange1)
        Me.pnlBuy.Controls.Add(Me.lblNoBuyYet)
        Me.pnlBuy.Controls.Add(Me.lblDeltaRange)
        Me.pnlBuy.Controls.Add(Me.picLighthouse)
        Me.pnlBuy.Controls.Add(Me.picTopMostOn)
        Me.pnlBuy.Controls.Add(Me.picTopMostOff)
        Me.pnlBuy.Controls.Add(Me.picEmerald2)
        Me.pnlBuy.Controls.Add(Me.picRuby)
        Me.pnlBuy.Controls.Add(Me.picRuby2)
        Me.pnlBuy.Controls.Add(Me.lblStockPrice)
        Me.pnlBuy.Controls.Add(Me.picEmerald)
        Me.pnlBuy.Controls.Add(Me.butBUY)
        Me.pnlBuy.Controls.Add(Me.OPPut1)
        Me.pnlBuy.Controls.Add(Me.OPPut2)
        Me.pnlBuy.Controls.Add(Me.OpCall1)
        Me.pnlBuy.Controls.Add(Me.OpCall2)
        Me.pnlBuy.Controls.Add(Me.picReload)
        Me.pnlBuy.Controls.Add(Me.imgUnlock)
        Me.pnlBuy.Controls.Add(Me.imgLocked)
        Me.pnlBuy.Controls.Add(Me.picSettingsBuySell)
        Me.pnlBuy.Location = New System.Drawing.Point(0, 0)
        Me.pnlBuy.Name = "pnlBuy"
        Me.pnlBuy.Size = New System.Drawing.Size(500, 498)
        Me.pnlBuy.TabIndex = 72
        Me.pnlBuy.Visible = False
        '
        'picEmerald2
        '
        Me.picEmerald2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.picEmerald2.Image = CType(resources.GetObject("picEmerald2.Image"), System.Drawing.Image)
        Me.picEmerald2.Location = New System.Drawing.Point(34, 0)
        Me.picEmerald2.Margin = New System.Windows.Forms.Padding(0)
        Me.picEmerald2.Name = "picEmerald2"
        Me.picEmerald2.Size = New System.Drawing.Size(32, 34)
        Me.picEmerald2.TabIndex = 72
        Me.picEmerald2.TabStop = False
        Me.picEmerald2.Visible = False
        '
        'picRuby
        '
        Me.picRuby.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.picRuby.Image = CType(resources.GetObject("picRuby.Image"), System.Drawing.Image)
        Me.picRuby.Location = New System.Drawing.Point(3, 0)
        Me.picRuby.Margin = New System.Windows.Forms.Padding(0)
        Me.picRuby.Name = "picRuby"
        Me.picRuby.Size = New System.Drawing.Size(32, 32)
        Me.picRuby.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picRuby.TabIndex = 71
        Me.picRuby.TabStop = False
        Me.picRuby.Visible = False
        '
        'picRuby2
        '
        Me.picRuby2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.picRuby2.Image = CType(resources.GetObject("picRuby2.Image"), System.Drawing.Image)
        Me.picRuby2.Location = New System.Drawing.Point(33, 0)
        Me.picRuby2.Margin = New System.Windows.Forms.Padding(0)
        Me.picRuby2.Name = "picRuby2"
        Me.picRuby2.Size = New System.Drawing.Size(32, 32)
        Me.picRuby2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picRuby2.TabIndex = 70
        Me.picRuby2.TabStop = False
        Me.picRuby2.Visible = False
        '
        'picEmerald
        '
        Me.picEmerald.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.picEmerald.Image = CType(resources.GetObject("picEmerald.Image"), System.Drawing.Image)
        Me.picEmerald.Location = New System.Drawing.Point(2, 0)
        Me.picEmerald.Margin = New System.Windows.Forms.Padding(0)
        Me.picEmerald.Name = "picEmerald"
        Me.picEmerald.Size = New System.Drawing.Size(32, 34)
        Me.picEmerald.TabIndex = 69
        Me.picEmerald.TabStop = False
        Me.picEmerald.Visible = False
        '
        'butBUY
        '
        Me.butBUY.AutoSize = True
        Me.butBUY.AutoValidate = System.Windows.Forms.AutoValidate.EnablePreventFocusChange
        Me.butBUY.BackColor = System.Drawing.Color.Transparent
        Me.butBUY.BackgroundImage = My.Resources.Resources.BuyDark2
        Me.butBUY.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.butBUY.BorderColor = System.Drawing.Color.Black
        Me.butBUY.BorderWidth = 1
        Me.butBUY.ButtonImage = Nothing
        Me.butBUY.CausesValidation = False
        Me.butBUY.ClickColor = System.Drawing.Color.Red
        Me.butBUY.ClickWidth = 3
        Me.butBUY.Cursor = System.Windows.Forms.Cursors.Hand
        Me.butBUY.ImageToRotate = My.Resources.Resources.Fire_Ring4
        Me.butBUY.Location = New System.Drawing.Point(285, 68)
        Me.butBUY.Name = "butBUY"
        Me.butBUY.Size = New System.Drawing.Size(196, 196)
        Me.butBUY.TabIndex = 4
        Me.butBUY.TabStop = False
        Me.butBUY.Tag = "BuyDark2"
        '
        'OPPut1
        '
        Me.OPPut1.BackColor = System.Drawing.Color.FromArgb(CType(CType(44, Byte), Integer), CType(CType(44, Byte), Integer), CType(CType(44, Byte), Integer))
        Me.OPPut1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.OPPut1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.OPPut1.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OPPut1.Location = New System.Drawing.Point(100, 34)
        Me.OPPut1.Name = "OPPut1"
        Me.OPPut1.Size = New System.Drawing.Size(100, 230)
        Me.OPPut1.TabIndex = 94
        '
        'OPPut2
        '
        Me.OPPut2.BackColor = System.Drawing.Color.FromArgb(CType(CType(44, Byte), Integer), CType(CType(44, Byte), Integer), CType(CType(44, Byte), Integer))
        Me.OPPut2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.OPPut2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.OPPut2.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OPPut2.Location = New System.Drawing.Point(100, 260)
        Me.OPPut2.Name = "OPPut2"
        Me.OPPut2.Size = New System.Drawing.Size(100, 235)
        Me.OPPut2.TabIndex = 95
        '
        'OpCall1
        '
        Me.OpCall1.BackColor = System.Drawing.Color.FromArgb(CType(CType(44, Byte), Integer), CType(CType(44, Byte), Integer), CType(CType(44, Byte), Integer))
        Me.OpCall1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.OpCall1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.OpCall1.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OpCall1.Location = New System.Drawing.Point(1, 34)
        Me.OpCall1.Name = "OpCall1"
        Me.OpCall1.Size = New System.Drawing.Size(100, 230)
        Me.OpCall1.TabIndex = 91
        '
        'OpCall2
        '
        Me.OpCall2.BackColor = System.Drawing.Color.FromArgb(CType(CType(44, Byte), Integer), CType(CType(44, Byte), Integer), CType(CType(44, Byte), Integer))
        Me.OpCall2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.OpCall2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.OpCall2.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OpCall2.Location = New System.Drawing.Point(0, 260)
        Me.OpCall2.Name = "OpCall2"
        Me.OpCall2.Size = New System.Drawing.Size(101, 235)
        Me.OpCall2.TabIndex = 93
        '
        'tmrErrorMsg
        '
        Me.tmrErrorMsg.Interval = 500
        '
        'picPutBack
        '
        Me.picPutBack.Image = CType(resources.GetObject("picPutBack.Image"), System.Drawing.Image)
        Me.picPutBack.Location = New System.Drawing.Point(150, 507)
        Me.picPutBack.Name = "picPutBack"
        Me.picPutBack.Size = New System.Drawing.Size(115, 232)
        Me.picPutBack.TabIndex = 74
        Me.picPutBack.TabStop = False
        Me.picPutBack.Visible = False
        '
        'picCallBack
        '
        Me.picCallBack.Image = CType(resources.GetObject("picCallBack.Image"), System.Drawing.Image)
        Me.picCallBack.Location = New System.Drawing.Point(27, 507)
        Me.picCallBack.Name = "picCallBack"
        Me.picCallBack.Size = New System.Drawing.Size(115, 232)
        Me.picCallBack.TabIndex = 73
        Me.picCallBack.TabStop = False
        Me.picCallBack.Visible = False
        '
        'tmrMarker
        '
        Me.tmrMarker.Interval = 500
        '
        'FastTrade
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(44, Byte), Integer), CType(CType(44, Byte), Integer), CType(CType(44, Byte), Integer))
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ClientSize = New System.Drawing.Size(1659, 583)
        Me.Controls.Add(Me.picPutBack)
        Me.Controls.Add(Me.pnlBuy)
        Me.Controls.Add(Me.pnlSellDump)
        Me.Controls.Add(Me.pnlResult)
        Me.Controls.Add(Me.picCallBack)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximumSize = New System.Drawing.Size(2000, 2000)
        Me.MinimumSize = New System.Drawing.Size(200, 200)
        Me.Name = "FastTrade"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Fast Trade"
        Me.TransparencyKey = System.Drawing.Color.Purple
        CType(Me.picSettingsBuySell, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picLighthouse, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picTopMostOn, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picTopMostOff, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picResult, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imgLocked, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imgUnlock, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picBSBid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picBSMid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picBSAsk, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picBSMarket, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picReload, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picMoodBad, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlResult.ResumeLayout(False)
        Me.pnlSellDump.ResumeLayout(False)
        Me.pnlSellDump.PerformLayout()
        Me.pnlBuy.ResumeLayout(False)
        Me.pnlBuy.PerformLayout()
        CType(Me.picEmerald2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picRuby, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picRuby2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picEmerald, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picPutBack, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picCallBack, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents butBUY As IB_Data_Feed.RoundButton
    Friend WithEvents imlResults As System.Windows.Forms.ImageList
    Friend WithEvents picResult As System.Windows.Forms.PictureBox
    Friend WithEvents lblStockPrice As System.Windows.Forms.Label
    Friend WithEvents tmrSecond As System.Windows.Forms.Timer
    Friend WithEvents TT As System.Windows.Forms.ToolTip
    Friend WithEvents pnlResult As System.Windows.Forms.Panel
    Friend WithEvents tmrResult As System.Windows.Forms.Timer
    Friend WithEvents butSell As RoundButton
    Friend WithEvents butDump As RoundButton
    Friend WithEvents pnlSellDump As System.Windows.Forms.Panel
    Friend WithEvents pnlBuy As System.Windows.Forms.Panel
    Friend WithEvents picEmerald2 As System.Windows.Forms.PictureBox
    Friend WithEvents picRuby As System.Windows.Forms.PictureBox
    Friend WithEvents picRuby2 As System.Windows.Forms.PictureBox
    Friend WithEvents picEmerald As System.Windows.Forms.PictureBox
    Friend WithEvents picCallBack As System.Windows.Forms.PictureBox
    Friend WithEvents picPutBack As System.Windows.Forms.PictureBox
    Friend WithEvents picTopMostOff As System.Windows.Forms.PictureBox
    Friend WithEvents picTopMostOn As System.Windows.Forms.PictureBox
    Friend WithEvents picLighthouse As System.Windows.Forms.PictureBox
    Friend WithEvents lblDeltaRange As System.Windows.Forms.Label
    Friend WithEvents OpCall1 As IB_Data_Feed.OptionControlSlim
    Friend WithEvents lblNoBuyYet As System.Windows.Forms.Label
    Friend WithEvents OpCall2 As IB_Data_Feed.OptionControlSlim
    Friend WithEvents OPPut1 As IB_Data_Feed.OptionControlSlim
    Friend WithEvents OPPut2 As IB_Data_Feed.OptionControlSlim
    Friend WithEvents lblRange1 As System.Windows.Forms.Label
    Friend WithEvents lblRange3 As System.Windows.Forms.Label
    Friend WithEvents lblRange2 As System.Windows.Forms.Label
    Friend WithEvents lblPosition As System.Windows.Forms.Label
    Friend WithEvents imlBoxes As System.Windows.Forms.ImageList
    Friend WithEvents pScale As IB_Data_Feed.ProfitScale
    Friend WithEvents butCancelBuy As RoundButton
    Friend WithEvents picSettingsBuySell As System.Windows.Forms.PictureBox
    Friend WithEvents lblExpiryDate As System.Windows.Forms.Label
    Friend WithEvents lblExpiry As System.Windows.Forms.Label
    Friend WithEvents butCancelClose As RoundButton
    Friend WithEvents lblWarning As System.Windows.Forms.Label
    Friend WithEvents tmrErrorMsg As System.Windows.Forms.Timer
    Friend WithEvents butCancelBuy2 As RoundButton
    Friend WithEvents lblSellError As System.Windows.Forms.Label
    Friend WithEvents imgLocked As System.Windows.Forms.PictureBox
    Friend WithEvents imgUnlock As System.Windows.Forms.PictureBox
    Friend WithEvents lblResult As System.Windows.Forms.Label
    Friend WithEvents picBSMarket As System.Windows.Forms.PictureBox
    Friend WithEvents picBSBid As System.Windows.Forms.PictureBox
    Friend WithEvents picBSMid As System.Windows.Forms.PictureBox
    Friend WithEvents picBSAsk As System.Windows.Forms.PictureBox
    Friend WithEvents lblSell10 As System.Windows.Forms.Label
    Friend WithEvents lblSell5 As System.Windows.Forms.Label
    Friend WithEvents lblSell20 As System.Windows.Forms.Label
    Friend WithEvents picReload As System.Windows.Forms.PictureBox
    Friend WithEvents tmrMarker As System.Windows.Forms.Timer
    Friend WithEvents picMoodBad As System.Windows.Forms.PictureBox
End Class
End Namespace
