Namespace IB_Data_Feed
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCloseConfirm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCloseConfirm))
        Me.tmrReCalc = New System.Windows.Forms.Timer(Me.components)
        Me.lblMarket = New System.Windows.Forms.Label
        Me.chkMarket = New System.Windows.Forms.CheckBox
        Me.lblWarning = New System.Windows.Forms.Label
        Me.lblStockPrice = New System.Windows.Forms.Label
        Me.tmrErrorMsg = New System.Windows.Forms.Timer(Me.components)
        Me.txtPrice = New System.Windows.Forms.TextBox
        Me.lblPrice = New System.Windows.Forms.Label
        Me.txtContracts = New System.Windows.Forms.TextBox
        Me.lblQty = New System.Windows.Forms.Label
        Me.lblExpiry = New System.Windows.Forms.Label
        Me.lblStock = New System.Windows.Forms.Label
        Me.imgList = New System.Windows.Forms.ImageList(Me.components)
        Me.tmrKillWait = New System.Windows.Forms.Timer(Me.components)
        Me.TT = New System.Windows.Forms.ToolTip(Me.components)
        Me.chkMarketDump = New System.Windows.Forms.CheckBox
        Me.lblAveCost = New System.Windows.Forms.Label
        Me.lblAveCostLabel = New System.Windows.Forms.Label
        Me.cmbAccount = New System.Windows.Forms.ComboBox
        Me.chkALL = New System.Windows.Forms.CheckBox
        Me.lblAll = New System.Windows.Forms.Label
        Me.lblExitPrice = New System.Windows.Forms.Label
        Me.lblExitDump = New System.Windows.Forms.Label
        Me.picTopMostOn = New System.Windows.Forms.PictureBox
        Me.picTopMostOff = New System.Windows.Forms.PictureBox
        Me.picRecalcPrice = New System.Windows.Forms.PictureBox
        Me.picSettings = New System.Windows.Forms.PictureBox
        Me.picRecalc = New System.Windows.Forms.PictureBox
        Me.picPut = New System.Windows.Forms.PictureBox
        Me.picCall = New System.Windows.Forms.PictureBox
        Me.tmrPaint = New System.Windows.Forms.Timer(Me.components)
        Me.cmdSend = New System.Windows.Forms.Button
        Me.lblMarketDump = New System.Windows.Forms.Label
        Me.txtPriceDump = New System.Windows.Forms.TextBox
        Me.cmdDump = New System.Windows.Forms.Button
        Me.tmrSlow = New System.Windows.Forms.Timer(Me.components)
        Me.OptControl = New IB_Data_Feed.OptionControl
        CType(Me.picTopMostOn, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picTopMostOff, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picRecalcPrice, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picSettings, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picRecalc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picPut, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picCall, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tmrReCalc
        '
        Me.tmrReCalc.Enabled = True
        Me.tmrReCalc.Interval = 250
        '
        'lblMarket
        '
        Me.lblMarket.AutoSize = True
        Me.lblMarket.BackColor = System.Drawing.Color.Transparent
        Me.lblMarket.Location = New System.Drawing.Point(162, 74)
        Me.lblMarket.Name = "lblMarket"
        Me.lblMarket.Size = New System.Drawing.Size(40, 13)
        Me.lblMarket.TabIndex = 73
        Me.lblMarket.Text = "Market"
        Me.lblMarket.UseMnemonic = False
        Me.lblMarket.Visible = False
        '
        'chkMarket
        '
        Me.chkMarket.AutoSize = True
        Me.chkMarket.Location = New System.Drawing.Point(216, 74)
        Me.chkMarket.Name = "chkMarket"
        Me.chkMarket.Size = New System.Drawing.Size(15, 14)
        Me.chkMarket.TabIndex = 68
        Me.TT.SetToolTip(Me.chkMarket, "Check mark for MARKET order for CLOSE (not recommended).")
        Me.chkMarket.UseVisualStyleBackColor = True
        '
        'lblWarning
        '
        Me.lblWarning.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblWarning.BackColor = System.Drawing.Color.LightPink
        Me.lblWarning.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblWarning.Location = New System.Drawing.Point(294, 7)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(110, 43)
        Me.lblWarning.TabIndex = 72
        Me.lblWarning.Text = "-"
        Me.TT.SetToolTip(Me.lblWarning, "Underlying Stock Code")
        Me.lblWarning.UseMnemonic = False
        Me.lblWarning.Visible = False
        '
        'lblStockPrice
        '
        Me.lblStockPrice.AutoSize = True
        Me.lblStockPrice.BackColor = System.Drawing.Color.Transparent
        Me.lblStockPrice.Location = New System.Drawing.Point(137, 0)
        Me.lblStockPrice.Name = "lblStockPrice"
        Me.lblStockPrice.Size = New System.Drawing.Size(13, 13)
        Me.lblStockPrice.TabIndex = 69
        Me.lblStockPrice.Text = "$"
        Me.TT.SetToolTip(Me.lblStockPrice, "Current price of stock.")
        Me.lblStockPrice.UseMnemonic = False
        '
        'tmrErrorMsg
        '
        Me.tmrErrorMsg.Interval = 500
        '
        'txtPrice
        '
        Me.txtPrice.Location = New System.Drawing.Point(158, 72)
        Me.txtPrice.Name = "txtPrice"
        Me.txtPrice.Size = New System.Drawing.Size(53, 20)
        Me.txtPrice.TabIndex = 67
        '
        'lblPrice
        '
        Me.lblPrice.AutoSize = True
        Me.lblPrice.BackColor = System.Drawing.Color.Transparent
        Me.lblPrice.Location = New System.Drawing.Point(121, 75)
        Me.lblPrice.Name = "lblPrice"
        Me.lblPrice.Size = New System.Drawing.Size(31, 13)
        Me.lblPrice.TabIndex = 66
        Me.lblPrice.Text = "Price"
        Me.lblPrice.UseMnemonic = False
        '
        'txtContracts
        '
        Me.txtContracts.Location = New System.Drawing.Point(183, 45)
        Me.txtContracts.Name = "txtContracts"
        Me.txtContracts.Size = New System.Drawing.Size(28, 20)
        Me.txtContracts.TabIndex = 65
        '
        'lblQty
        '
        Me.lblQty.AutoSize = True
        Me.lblQty.BackColor = System.Drawing.Color.Transparent
        Me.lblQty.Location = New System.Drawing.Point(121, 48)
        Me.lblQty.Name = "lblQty"
        Me.lblQty.Size = New System.Drawing.Size(62, 13)
        Me.lblQty.TabIndex = 64
        Me.lblQty.Text = "# Contracts"
        Me.lblQty.UseMnemonic = False
        '
        'lblExpiry
        '
        Me.lblExpiry.AutoSize = True
        Me.lblExpiry.BackColor = System.Drawing.Color.Transparent
        Me.lblExpiry.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblExpiry.Location = New System.Drawing.Point(162, 24)
        Me.lblExpiry.Name = "lblExpiry"
        Me.lblExpiry.Size = New System.Drawing.Size(13, 13)
        Me.lblExpiry.TabIndex = 63
        Me.lblExpiry.Text = "="
        Me.TT.SetToolTip(Me.lblExpiry, "The Expiry Date for this Option")
        Me.lblExpiry.UseMnemonic = False
        '
        'lblStock
        '
        Me.lblStock.AutoSize = True
        Me.lblStock.BackColor = System.Drawing.Color.Transparent
        Me.lblStock.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblStock.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblStock.Location = New System.Drawing.Point(223, 126)
        Me.lblStock.Name = "lblStock"
        Me.lblStock.Size = New System.Drawing.Size(12, 15)
        Me.lblStock.TabIndex = 62
        Me.lblStock.Text = "-"
        Me.TT.SetToolTip(Me.lblStock, "Underlying Stock Code")
        Me.lblStock.UseMnemonic = False
        '
        'imgList
        '
        Me.imgList.ImageStream = CType(resources.GetObject("imgList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgList.TransparentColor = System.Drawing.Color.Transparent
        Me.imgList.Images.SetKeyName(0, "OptionSignalPutYellow.ico")
        '
        'tmrKillWait
        '
        '
        'chkMarketDump
        '
        Me.chkMarketDump.AutoSize = True
        Me.chkMarketDump.Location = New System.Drawing.Point(320, 75)
        Me.chkMarketDump.Name = "chkMarketDump"
        Me.chkMarketDump.Size = New System.Drawing.Size(15, 14)
        Me.chkMarketDump.TabIndex = 76
        Me.TT.SetToolTip(Me.chkMarketDump, "Check mark for MARKET order for DUMP (not recommended).")
        Me.chkMarketDump.UseVisualStyleBackColor = True
        '
        'lblAveCost
        '
        Me.lblAveCost.AutoSize = True
        Me.lblAveCost.BackColor = System.Drawing.Color.Transparent
        Me.lblAveCost.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAveCost.Location = New System.Drawing.Point(270, 28)
        Me.lblAveCost.Name = "lblAveCost"
        Me.lblAveCost.Size = New System.Drawing.Size(23, 13)
        Me.lblAveCost.TabIndex = 80
        Me.lblAveCost.Text = "    "
        Me.TT.SetToolTip(Me.lblAveCost, "Average Cost")
        '
        'lblAveCostLabel
        '
        Me.lblAveCostLabel.AutoSize = True
        Me.lblAveCostLabel.BackColor = System.Drawing.Color.Transparent
        Me.lblAveCostLabel.Location = New System.Drawing.Point(264, 15)
        Me.lblAveCostLabel.Name = "lblAveCostLabel"
        Me.lblAveCostLabel.Size = New System.Drawing.Size(71, 13)
        Me.lblAveCostLabel.TabIndex = 79
        Me.lblAveCostLabel.Text = "Average Cost"
        Me.TT.SetToolTip(Me.lblAveCostLabel, "Click here to set Close Price to Average Cost")
        '
        'cmbAccount
        '
        Me.cmbAccount.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAccount.FormattingEnabled = True
        Me.cmbAccount.Location = New System.Drawing.Point(142, 97)
        Me.cmbAccount.Name = "cmbAccount"
        Me.cmbAccount.Size = New System.Drawing.Size(110, 21)
        Me.cmbAccount.TabIndex = 85
        Me.TT.SetToolTip(Me.cmbAccount, "Select the Account ")
        '
        'chkALL
        '
        Me.chkALL.AutoSize = True
        Me.chkALL.Location = New System.Drawing.Point(267, 101)
        Me.chkALL.Name = "chkALL"
        Me.chkALL.Size = New System.Drawing.Size(45, 17)
        Me.chkALL.TabIndex = 86
        Me.chkALL.Text = "ALL"
        Me.TT.SetToolTip(Me.chkALL, "Close every position per Account")
        Me.chkALL.UseVisualStyleBackColor = True
        Me.chkALL.Visible = False
        '
        'lblAll
        '
        Me.lblAll.AutoSize = True
        Me.lblAll.BackColor = System.Drawing.Color.Transparent
        Me.lblAll.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblAll.Location = New System.Drawing.Point(189, 48)
        Me.lblAll.Name = "lblAll"
        Me.lblAll.Size = New System.Drawing.Size(42, 13)
        Me.lblAll.TabIndex = 87
        Me.lblAll.Text = "# (ALL)"
        Me.TT.SetToolTip(Me.lblAll, "All positions (for all accounts) for this contract.")
        Me.lblAll.UseMnemonic = False
        Me.lblAll.Visible = False
        '
        'lblExitPrice
        '
        Me.lblExitPrice.AutoSize = True
        Me.lblExitPrice.BackColor = System.Drawing.Color.Transparent
        Me.lblExitPrice.ForeColor = System.Drawing.Color.Gray
        Me.lblExitPrice.Location = New System.Drawing.Point(156, 152)
        Me.lblExitPrice.Name = "lblExitPrice"
        Me.lblExitPrice.Size = New System.Drawing.Size(46, 13)
        Me.lblExitPrice.TabIndex = 88
        Me.lblExitPrice.Text = "             "
        Me.TT.SetToolTip(Me.lblExitPrice, "Estimated Price of Stock for an exit with your Option Close price at a Bid.")
        Me.lblExitPrice.UseMnemonic = False
        '
        'lblExitDump
        '
        Me.lblExitDump.AutoSize = True
        Me.lblExitDump.BackColor = System.Drawing.Color.Transparent
        Me.lblExitDump.ForeColor = System.Drawing.Color.Gray
        Me.lblExitDump.Location = New System.Drawing.Point(264, 152)
        Me.lblExitDump.Name = "lblExitDump"
        Me.lblExitDump.Size = New System.Drawing.Size(46, 13)
        Me.lblExitDump.TabIndex = 89
        Me.lblExitDump.Text = "             "
        Me.TT.SetToolTip(Me.lblExitDump, "Estimated Price of Stock for an exit with your Option Dump price as a BID.")
        Me.lblExitDump.UseMnemonic = False
        '
        'picTopMostOn
        '
        Me.picTopMostOn.Image = My.Resources.Resources.PushpinYellow2
        Me.picTopMostOn.Location = New System.Drawing.Point(287, -2)
        Me.picTopMostOn.Name = "picTopMostOn"
        Me.picTopMostOn.Size = New System.Drawing.Size(15, 15)
        Me.picTopMostOn.TabIndex = 82
        Me.picTopMostOn.TabStop = False
        Me.TT.SetToolTip(Me.picTopMostOn, "Click here to stop this window being top-most.")
        Me.picTopMostOn.Visible = False
        '
        'picTopMostOff
        '
        Me.picTopMostOff.Image = My.Resources.Resources.PushpinGray
        Me.picTopMostOff.Location = New System.Drawing.Point(308, -2)
        Me.picTopMostOff.Name = "picTopMostOff"
        Me.picTopMostOff.Size = New System.Drawing.Size(15, 15)
        Me.picTopMostOff.TabIndex = 81
        Me.picTopMostOff.TabStop = False
        Me.TT.SetToolTip(Me.picTopMostOff, "Click here to make this window top-most.")
        '
        'picRecalcPrice
        '
        Me.picRecalcPrice.Image = My.Resources.Resources.IB_BuySell_16b
        Me.picRecalcPrice.Location = New System.Drawing.Point(237, 74)
        Me.picRecalcPrice.Name = "picRecalcPrice"
        Me.picRecalcPrice.Size = New System.Drawing.Size(15, 15)
        Me.picRecalcPrice.TabIndex = 74
        Me.picRecalcPrice.TabStop = False
        Me.TT.SetToolTip(Me.picRecalcPrice, "Re-calculate Price using Buy/Close settings.")
        '
        'picSettings
        '
        Me.picSettings.Image = My.Resources.Resources.Settings16Green
        Me.picSettings.Location = New System.Drawing.Point(327, -2)
        Me.picSettings.Name = "picSettings"
        Me.picSettings.Size = New System.Drawing.Size(15, 15)
        Me.picSettings.TabIndex = 70
        Me.picSettings.TabStop = False
        Me.TT.SetToolTip(Me.picSettings, "Change Buy/Close settings. (Hotkey ""+"")")
        '
        'picRecalc
        '
        Me.picRecalc.Image = My.Resources.Resources.IB_BuySell_16b
        Me.picRecalc.Location = New System.Drawing.Point(237, 46)
        Me.picRecalc.Name = "picRecalc"
        Me.picRecalc.Size = New System.Drawing.Size(15, 15)
        Me.picRecalc.TabIndex = 71
        Me.picRecalc.TabStop = False
        Me.TT.SetToolTip(Me.picRecalc, "Re-calculate # Contracts using Buy/Close settings.")
        '
        'picPut
        '
        Me.picPut.Image = CType(resources.GetObject("picPut.Image"), System.Drawing.Image)
        Me.picPut.Location = New System.Drawing.Point(137, 21)
        Me.picPut.Name = "picPut"
        Me.picPut.Size = New System.Drawing.Size(16, 16)
        Me.picPut.TabIndex = 61
        Me.picPut.TabStop = False
        Me.TT.SetToolTip(Me.picPut, "This Option is a PUT")
        '
        'picCall
        '
        Me.picCall.Image = CType(resources.GetObject("picCall.Image"), System.Drawing.Image)
        Me.picCall.Location = New System.Drawing.Point(137, 24)
        Me.picCall.Name = "picCall"
        Me.picCall.Size = New System.Drawing.Size(16, 16)
        Me.picCall.TabIndex = 60
        Me.picCall.TabStop = False
        Me.TT.SetToolTip(Me.picCall, "This Option is a CALL")
        '
        'tmrPaint
        '
        Me.tmrPaint.Interval = 250
        '
        'cmdSend
        '
        Me.cmdSend.ForeColor = System.Drawing.Color.Black
        Me.cmdSend.Location = New System.Drawing.Point(153, 124)
        Me.cmdSend.Name = "cmdSend"
        Me.cmdSend.Size = New System.Drawing.Size(64, 22)
        Me.cmdSend.TabIndex = 59
        Me.cmdSend.Text = "Close"
        Me.cmdSend.UseVisualStyleBackColor = True
        '
        'lblMarketDump
        '
        Me.lblMarketDump.AutoSize = True
        Me.lblMarketDump.BackColor = System.Drawing.Color.Transparent
        Me.lblMarketDump.Location = New System.Drawing.Point(262, 75)
        Me.lblMarketDump.Name = "lblMarketDump"
        Me.lblMarketDump.Size = New System.Drawing.Size(40, 13)
        Me.lblMarketDump.TabIndex = 77
        Me.lblMarketDump.Text = "Market"
        Me.lblMarketDump.UseMnemonic = False
        Me.lblMarketDump.Visible = False
        '
        'txtPriceDump
        '
        Me.txtPriceDump.Location = New System.Drawing.Point(262, 73)
        Me.txtPriceDump.Name = "txtPriceDump"
        Me.txtPriceDump.Size = New System.Drawing.Size(53, 20)
        Me.txtPriceDump.TabIndex = 75
        '
        'cmdDump
        '
        Me.cmdDump.ForeColor = System.Drawing.Color.Black
        Me.cmdDump.Location = New System.Drawing.Point(259, 124)
        Me.cmdDump.Name = "cmdDump"
        Me.cmdDump.Size = New System.Drawing.Size(64, 22)
        Me.cmdDump.TabIndex = 78
        Me.cmdDump.Text = "Dump"
        Me.cmdDump.UseVisualStyleBackColor = True
        '
        'tmrSlow
        '
        Me.tmrSlow.Interval = 5000
        '
        'OptControl
        '
        Me.OptControl.AskSize = New Decimal(New Integer() {0, 0, 0, 0})
        Me.OptControl.BackColor = System.Drawing.Color.White
        Me.OptControl.Location = New System.Drawing.Point(0, -2)
        Me.OptControl.Name = "OptControl"
        Me.OptControl.Size = New System.Drawing.Size(121, 185)
        Me.OptControl.TabIndex = 58
        '
        'frmCloseConfirm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(344, 183)
        Me.Controls.Add(Me.lblExitDump)
        Me.Controls.Add(Me.lblExitPrice)
        Me.Controls.Add(Me.lblAll)
        Me.Controls.Add(Me.chkALL)
        Me.Controls.Add(Me.cmbAccount)
        Me.Controls.Add(Me.picTopMostOn)
        Me.Controls.Add(Me.picTopMostOff)
        Me.Controls.Add(Me.lblAveCost)
        Me.Controls.Add(Me.lblAveCostLabel)
        Me.Controls.Add(Me.cmdDump)
        Me.Controls.Add(Me.lblMarketDump)
        Me.Controls.Add(Me.chkMarketDump)
        Me.Controls.Add(Me.txtPriceDump)
        Me.Controls.Add(Me.picRecalcPrice)
        Me.Controls.Add(Me.lblMarket)
        Me.Controls.Add(Me.chkMarket)
        Me.Controls.Add(Me.lblWarning)
        Me.Controls.Add(Me.picSettings)
        Me.Controls.Add(Me.picRecalc)
        Me.Controls.Add(Me.lblStockPrice)
        Me.Controls.Add(Me.txtPrice)
        Me.Controls.Add(Me.lblPrice)
        Me.Controls.Add(Me.txtContracts)
        Me.Controls.Add(Me.lblQty)
        Me.Controls.Add(Me.lblExpiry)
        Me.Controls.Add(Me.lblStock)
        Me.Controls.Add(Me.picPut)
        Me.Controls.Add(Me.picCall)
        Me.Controls.Add(Me.cmdSend)
        Me.Controls.Add(Me.OptControl)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.Name = "frmCloseConfirm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "frmCloseConfirm"
        CType(Me.picTopMostOn, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picTopMostOff, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picRecalcPrice, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picSettings, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picRecalc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picPut, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picCall, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents picRecalcPrice As System.Windows.Forms.PictureBox
    Friend WithEvents TT As System.Windows.Forms.ToolTip
    Friend WithEvents tmrReCalc As System.Windows.Forms.Timer
    Friend WithEvents lblMarket As System.Windows.Forms.Label
    Friend WithEvents chkMarket As System.Windows.Forms.CheckBox
    Friend WithEvents lblWarning As System.Windows.Forms.Label
    Friend WithEvents picSettings As System.Windows.Forms.PictureBox
    Friend WithEvents picRecalc As System.Windows.Forms.PictureBox
    Friend WithEvents lblStockPrice As System.Windows.Forms.Label
    Friend WithEvents tmrErrorMsg As System.Windows.Forms.Timer
    Friend WithEvents txtPrice As System.Windows.Forms.TextBox
    Friend WithEvents lblPrice As System.Windows.Forms.Label
    Friend WithEvents txtContracts As System.Windows.Forms.TextBox
    Friend WithEvents lblQty As System.Windows.Forms.Label
    Friend WithEvents lblExpiry As System.Windows.Forms.Label
    Friend WithEvents lblStock As System.Windows.Forms.Label
    Friend WithEvents picPut As System.Windows.Forms.PictureBox
    Friend WithEvents imgList As System.Windows.Forms.ImageList
    Friend WithEvents OptControl As IB_Data_Feed.OptionControl
    Friend WithEvents tmrKillWait As System.Windows.Forms.Timer
    Friend WithEvents picCall As System.Windows.Forms.PictureBox
    Friend WithEvents tmrPaint As System.Windows.Forms.Timer
    Friend WithEvents cmdSend As System.Windows.Forms.Button
    Friend WithEvents lblMarketDump As System.Windows.Forms.Label
    Friend WithEvents chkMarketDump As System.Windows.Forms.CheckBox
    Friend WithEvents txtPriceDump As System.Windows.Forms.TextBox
    Friend WithEvents cmdDump As System.Windows.Forms.Button
    Friend WithEvents lblAveCostLabel As System.Windows.Forms.Label
    Friend WithEvents lblAveCost As System.Windows.Forms.Label
    Friend WithEvents tmrSlow As System.Windows.Forms.Timer
    Friend WithEvents picTopMostOn As System.Windows.Forms.PictureBox
    Friend WithEvents picTopMostOff As System.Windows.Forms.PictureBox
    Friend WithEvents cmbAccount As System.Windows.Forms.ComboBox
    Friend WithEvents chkALL As System.Windows.Forms.CheckBox
    Friend WithEvents lblAll As System.Windows.Forms.Label
    Friend WithEvents lblExitPrice As System.Windows.Forms.Label
    Friend WithEvents lblExitDump As System.Windows.Forms.Label
End Class
End Namespace
