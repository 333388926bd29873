Namespace IB_Data_Feed
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBuyConfirm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBuyConfirm))
        Me.cmdSend = New System.Windows.Forms.Button()
        Me.TT = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblExpiry = New System.Windows.Forms.Label()
        Me.lblStock = New System.Windows.Forms.Label()
        Me.lblStockPrice = New System.Windows.Forms.Label()
        Me.lblWarning = New System.Windows.Forms.Label()
        Me.chkMarket = New System.Windows.Forms.CheckBox()
        Me.cmbAccount = New System.Windows.Forms.ComboBox()
        Me.picTopMostOn = New System.Windows.Forms.PictureBox()
        Me.picTopMostOff = New System.Windows.Forms.PictureBox()
        Me.picRecalcPrice = New System.Windows.Forms.PictureBox()
        Me.picSettings = New System.Windows.Forms.PictureBox()
        Me.picRecalc = New System.Windows.Forms.PictureBox()
        Me.picPut = New System.Windows.Forms.PictureBox()
        Me.picCall = New System.Windows.Forms.PictureBox()
        Me.tmrPaint = New System.Windows.Forms.Timer(Me.components)
        Me.imgList = New System.Windows.Forms.ImageList(Me.components)
        Me.lblQty = New System.Windows.Forms.Label()
        Me.txtContracts = New System.Windows.Forms.TextBox()
        Me.lblPrice = New System.Windows.Forms.Label()
        Me.txtPrice = New System.Windows.Forms.TextBox()
        Me.tmrReCalc = New System.Windows.Forms.Timer(Me.components)
        Me.tmrErrorMsg = New System.Windows.Forms.Timer(Me.components)
        Me.lblMarket = New System.Windows.Forms.Label()
        Me.OptControl = New IB_Data_Feed.OptionControl()
        Me.tmrKillWait = New System.Windows.Forms.Timer(Me.components)
        CType(Me.picTopMostOn, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picTopMostOff, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picRecalcPrice, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picSettings, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picRecalc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picPut, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picCall, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdSend
        '
        Me.cmdSend.ForeColor = System.Drawing.Color.Black
        Me.cmdSend.Location = New System.Drawing.Point(163, 142)
        Me.cmdSend.Name = "cmdSend"
        Me.cmdSend.Size = New System.Drawing.Size(64, 22)
        Me.cmdSend.TabIndex = 42
        Me.cmdSend.Text = "Send"
        Me.cmdSend.UseVisualStyleBackColor = True
        '
        'lblExpiry
        '
        Me.lblExpiry.AutoSize = True
        Me.lblExpiry.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblExpiry.Location = New System.Drawing.Point(162, 25)
        Me.lblExpiry.Name = "lblExpiry"
        Me.lblExpiry.Size = New System.Drawing.Size(13, 13)
        Me.lblExpiry.TabIndex = 47
        Me.lblExpiry.Text = "="
        Me.TT.SetToolTip(Me.lblExpiry, "The Expiry Date for this Option")
        Me.lblExpiry.UseMnemonic = False
        '
        'lblStock
        '
        Me.lblStock.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblStock.AutoSize = True
        Me.lblStock.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblStock.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblStock.Location = New System.Drawing.Point(116, 146)
        Me.lblStock.Name = "lblStock"
        Me.lblStock.Size = New System.Drawing.Size(12, 15)
        Me.lblStock.TabIndex = 46
        Me.lblStock.Text = "-"
        Me.TT.SetToolTip(Me.lblStock, "Underlying Stock Code")
        Me.lblStock.UseMnemonic = False
        '
        'lblStockPrice
        '
        Me.lblStockPrice.AutoSize = True
        Me.lblStockPrice.Location = New System.Drawing.Point(137, 4)
        Me.lblStockPrice.Name = "lblStockPrice"
        Me.lblStockPrice.Size = New System.Drawing.Size(13, 13)
        Me.lblStockPrice.TabIndex = 52
        Me.lblStockPrice.Text = "$"
        Me.TT.SetToolTip(Me.lblStockPrice, "Current price of stock.")
        Me.lblStockPrice.UseMnemonic = False
        '
        'lblWarning
        '
        Me.lblWarning.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblWarning.BackColor = System.Drawing.Color.LightPink
        Me.lblWarning.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblWarning.Location = New System.Drawing.Point(234, 9)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(110, 43)
        Me.lblWarning.TabIndex = 55
        Me.lblWarning.Text = "-"
        Me.TT.SetToolTip(Me.lblWarning, "Underlying Stock Code")
        Me.lblWarning.UseMnemonic = False
        Me.lblWarning.Visible = False
        '
        'chkMarket
        '
        Me.chkMarket.AutoSize = True
        Me.chkMarket.Location = New System.Drawing.Point(235, 76)
        Me.chkMarket.Name = "chkMarket"
        Me.chkMarket.Size = New System.Drawing.Size(15, 14)
        Me.chkMarket.TabIndex = 52
        Me.TT.SetToolTip(Me.chkMarket, "Check mark for MARKET order (not recommended).")
        Me.chkMarket.UseVisualStyleBackColor = True
        '
        'cmbAccount
        '
        Me.cmbAccount.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAccount.FormattingEnabled = True
        Me.cmbAccount.Location = New System.Drawing.Point(140, 102)
        Me.cmbAccount.Name = "cmbAccount"
        Me.cmbAccount.Size = New System.Drawing.Size(110, 21)
        Me.cmbAccount.TabIndex = 60
        Me.TT.SetToolTip(Me.cmbAccount, "Select the Account ")
        '
        'picTopMostOn
        '
        Me.picTopMostOn.Image = My.Resources.Resources.PushpinYellow2
        Me.picTopMostOn.Location = New System.Drawing.Point(199, 0)
        Me.picTopMostOn.Name = "picTopMostOn"
        Me.picTopMostOn.Size = New System.Drawing.Size(15, 15)
        Me.picTopMostOn.TabIndex = 59
        Me.picTopMostOn.TabStop = False
        Me.TT.SetToolTip(Me.picTopMostOn, "Click here to stop this window being top-most.")
        Me.picTopMostOn.Visible = False
        '
        'picTopMostOff
        '
        Me.picTopMostOff.Image = My.Resources.Resources.PushpinGray
        Me.picTopMostOff.Location = New System.Drawing.Point(220, 0)
        Me.picTopMostOff.Name = "picTopMostOff"
        Me.picTopMostOff.Size = New System.Drawing.Size(15, 15)
        Me.picTopMostOff.TabIndex = 58
        Me.picTopMostOff.TabStop = False
        Me.TT.SetToolTip(Me.picTopMostOff, "Click here to make this window top-most.")
        '
        'picRecalcPrice
        '
        Me.picRecalcPrice.Image = My.Resources.Resources.IB_BuySell_16b
        Me.picRecalcPrice.Location = New System.Drawing.Point(116, 75)
        Me.picRecalcPrice.Name = "picRecalcPrice"
        Me.picRecalcPrice.Size = New System.Drawing.Size(15, 15)
        Me.picRecalcPrice.TabIndex = 57
        Me.picRecalcPrice.TabStop = False
        Me.TT.SetToolTip(Me.picRecalcPrice, "Re-calculate Price using Buy/Close settings.")
        '
        'picSettings
        '
        Me.picSettings.Image = My.Resources.Resources.Settings16Green
        Me.picSettings.Location = New System.Drawing.Point(237, 0)
        Me.picSettings.Name = "picSettings"
        Me.picSettings.Size = New System.Drawing.Size(15, 15)
        Me.picSettings.TabIndex = 53
        Me.picSettings.TabStop = False
        Me.TT.SetToolTip(Me.picSettings, "Change Buy/Close settings. (Hotkey ""+"")")
        '
        'picRecalc
        '
        Me.picRecalc.Image = CType(resources.GetObject("picRecalc.Image"), System.Drawing.Image)
        Me.picRecalc.Location = New System.Drawing.Point(116, 51)
        Me.picRecalc.Name = "picRecalc"
        Me.picRecalc.Size = New System.Drawing.Size(15, 15)
        Me.picRecalc.TabIndex = 54
        Me.picRecalc.TabStop = False
        Me.TT.SetToolTip(Me.picRecalc, "Re-calculate # Contracts using Buy/Close settings.")
        '
        'picPut
        '
        Me.picPut.Image = My.Resources.Resources.OptionSignalPut_b
        Me.picPut.Location = New System.Drawing.Point(137, 24)
        Me.picPut.Name = "picPut"
        Me.picPut.Size = New System.Drawing.Size(16, 16)
        Me.picPut.TabIndex = 45
        Me.picPut.TabStop = False
        Me.TT.SetToolTip(Me.picPut, "This Option is a PUT")
        '
        'picCall
        '
        Me.picCall.Image = My.Resources.Resources.OptionSignalCall_b
        Me.picCall.Location = New System.Drawing.Point(137, 24)
        Me.picCall.Name = "picCall"
        Me.picCall.Size = New System.Drawing.Size(16, 16)
        Me.picCall.TabIndex = 44
        Me.picCall.TabStop = False
        Me.TT.SetToolTip(Me.picCall, "This Option is a CALL")
        '
        'tmrPaint
        '
        Me.tmrPaint.Interval = 250
        '
        'imgList
        '
        Me.imgList.ImageStream = CType(resources.GetObject("imgList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgList.TransparentColor = System.Drawing.Color.Transparent
        Me.imgList.Images.SetKeyName(0, "OptionSignalPut.ico")
        '
        'lblQty
        '
        Me.lblQty.AutoSize = True
        Me.lblQty.BackColor = System.Drawing.Color.Transparent
        Me.lblQty.Location = New System.Drawing.Point(137, 51)
        Me.lblQty.Name = "lblQty"
        Me.lblQty.Size = New System.Drawing.Size(62, 13)
        Me.lblQty.TabIndex = 48
        Me.lblQty.Text = "# Contracts"
        Me.lblQty.UseMnemonic = False
        '
        'txtContracts
        '
        Me.txtContracts.Location = New System.Drawing.Point(199, 48)
        Me.txtContracts.Name = "txtContracts"
        Me.txtContracts.Size = New System.Drawing.Size(28, 20)
        Me.txtContracts.TabIndex = 49
        '
        'lblPrice
        '
        Me.lblPrice.AutoSize = True
        Me.lblPrice.Location = New System.Drawing.Point(137, 76)
        Me.lblPrice.Name = "lblPrice"
        Me.lblPrice.Size = New System.Drawing.Size(31, 13)
        Me.lblPrice.TabIndex = 50
        Me.lblPrice.Text = "Price"
        Me.lblPrice.UseMnemonic = False
        '
        'txtPrice
        '
        Me.txtPrice.Location = New System.Drawing.Point(174, 73)
        Me.txtPrice.Name = "txtPrice"
        Me.txtPrice.Size = New System.Drawing.Size(53, 20)
        Me.txtPrice.TabIndex = 51
        '
        'tmrReCalc
        '
        Me.tmrReCalc.Enabled = True
        Me.tmrReCalc.Interval = 250
        '
        'tmrErrorMsg
        '
        Me.tmrErrorMsg.Interval = 500
        '
        'lblMarket
        '
        Me.lblMarket.AutoSize = True
        Me.lblMarket.BackColor = System.Drawing.Color.Transparent
        Me.lblMarket.Location = New System.Drawing.Point(174, 76)
        Me.lblMarket.Name = "lblMarket"
        Me.lblMarket.Size = New System.Drawing.Size(40, 13)
        Me.lblMarket.TabIndex = 56
        Me.lblMarket.Text = "Market"
        Me.lblMarket.UseMnemonic = False
        Me.lblMarket.Visible = False
        '
        'OptControl
        '
        Me.OptControl.AskSize = New Decimal(New Integer() {0, 0, 0, 0})
        Me.OptControl.BackColor = System.Drawing.Color.White
        Me.OptControl.Location = New System.Drawing.Point(0, -2)
        Me.OptControl.Name = "OptControl"
        Me.OptControl.Size = New System.Drawing.Size(121, 174)
        Me.OptControl.TabIndex = 0
        '
        'tmrKillWait
        '
        '
        'frmBuyConfirm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(253, 170)
        Me.Controls.Add(Me.cmbAccount)
        Me.Controls.Add(Me.picTopMostOn)
        Me.Controls.Add(Me.picTopMostOff)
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
        Me.Name = "frmBuyConfirm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "frmBuyConfirm"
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
    Friend WithEvents OptControl As OptionControl
    Friend WithEvents cmdSend As System.Windows.Forms.Button
    Friend WithEvents TT As System.Windows.Forms.ToolTip
    Friend WithEvents lblExpiry As System.Windows.Forms.Label
    Friend WithEvents lblStock As System.Windows.Forms.Label
    Friend WithEvents picPut As System.Windows.Forms.PictureBox
    Friend WithEvents picCall As System.Windows.Forms.PictureBox
    Friend WithEvents tmrPaint As System.Windows.Forms.Timer
    Friend WithEvents imgList As System.Windows.Forms.ImageList
    Friend WithEvents lblQty As System.Windows.Forms.Label
    Friend WithEvents txtContracts As System.Windows.Forms.TextBox
    Friend WithEvents lblPrice As System.Windows.Forms.Label
    Friend WithEvents txtPrice As System.Windows.Forms.TextBox
    Friend WithEvents lblStockPrice As System.Windows.Forms.Label
    Friend WithEvents tmrReCalc As System.Windows.Forms.Timer
    Friend WithEvents picSettings As System.Windows.Forms.PictureBox
    Friend WithEvents picRecalc As System.Windows.Forms.PictureBox
    Friend WithEvents tmrErrorMsg As System.Windows.Forms.Timer
    Friend WithEvents lblWarning As System.Windows.Forms.Label
    Friend WithEvents chkMarket As System.Windows.Forms.CheckBox
    Friend WithEvents lblMarket As System.Windows.Forms.Label
    Friend WithEvents picRecalcPrice As System.Windows.Forms.PictureBox
    Friend WithEvents tmrKillWait As Timer
    Friend WithEvents picTopMostOn As PictureBox
    Friend WithEvents picTopMostOff As PictureBox
    Friend WithEvents cmbAccount As ComboBox
End Class
End Namespace
