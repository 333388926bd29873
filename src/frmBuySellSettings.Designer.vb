Namespace IB_Data_Feed
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBuySellSettings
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
        Me.TT = New System.Windows.Forms.ToolTip(Me.components)
        Me.tmrBlink = New System.Windows.Forms.Timer(Me.components)
        Me.chkConfirm = New System.Windows.Forms.CheckBox()
        Me.chkKeystrokes = New System.Windows.Forms.CheckBox()
        Me.chkPriceCheck = New System.Windows.Forms.CheckBox()
        Me.chkShowTimer = New System.Windows.Forms.CheckBox()
        Me.chkAdvisor = New System.Windows.Forms.CheckBox()
        Me.optBuyDollars = New System.Windows.Forms.RadioButton()
        Me.txtDollars = New System.Windows.Forms.TextBox()
        Me.optBuyPercent = New System.Windows.Forms.RadioButton()
        Me.txtPercent = New System.Windows.Forms.TextBox()
        Me.optBuyContracts = New System.Windows.Forms.RadioButton()
        Me.txtContracts = New System.Windows.Forms.TextBox()
        Me.optInTheMoney = New System.Windows.Forms.RadioButton()
        Me.optOutOfMoney = New System.Windows.Forms.RadioButton()
        Me.optBestOI = New System.Windows.Forms.RadioButton()
        Me.optLowestIV = New System.Windows.Forms.RadioButton()
        Me.optHighestVolume = New System.Windows.Forms.RadioButton()
        Me.optBuyAsk = New System.Windows.Forms.RadioButton()
        Me.optBuyMarket = New System.Windows.Forms.RadioButton()
        Me.optBuyMid = New System.Windows.Forms.RadioButton()
        Me.optBuyBid = New System.Windows.Forms.RadioButton()
        Me.lblBuyOffset = New System.Windows.Forms.Label()
        Me.txtBuyOffset = New System.Windows.Forms.TextBox()
        Me.lblBuyOffsetPrice = New System.Windows.Forms.Label()
        Me.txtBuyOffsetPrice = New System.Windows.Forms.TextBox()
        Me.chkBuyPreview = New System.Windows.Forms.CheckBox()
        Me.chkTopMostBuy = New System.Windows.Forms.CheckBox()
        Me.optSellAsk = New System.Windows.Forms.RadioButton()
        Me.optSellCost = New System.Windows.Forms.RadioButton()
        Me.optSellMid = New System.Windows.Forms.RadioButton()
        Me.optSellBid = New System.Windows.Forms.RadioButton()
        Me.lblSellOffset = New System.Windows.Forms.Label()
        Me.txtSellOffset = New System.Windows.Forms.TextBox()
        Me.lblSellOffsetPrice = New System.Windows.Forms.Label()
        Me.txtSellOffsetPrice = New System.Windows.Forms.TextBox()
        Me.chkSellPreview = New System.Windows.Forms.CheckBox()
        Me.chkTopMostClose = New System.Windows.Forms.CheckBox()
        Me.optDumpAsk = New System.Windows.Forms.RadioButton()
        Me.optDumpMarket = New System.Windows.Forms.RadioButton()
        Me.optDumpMid = New System.Windows.Forms.RadioButton()
        Me.optDumpCost = New System.Windows.Forms.RadioButton()
        Me.optDumpBid = New System.Windows.Forms.RadioButton()
        Me.lblDumpOffset = New System.Windows.Forms.Label()
        Me.txtDumpOffset = New System.Windows.Forms.TextBox()
        Me.lblDumpOffsetPrice = New System.Windows.Forms.Label()
        Me.txtDumpOffsetPrice = New System.Windows.Forms.TextBox()
        Me.chkDumpPreview = New System.Windows.Forms.CheckBox()
        Me.chkTopMostDump = New System.Windows.Forms.CheckBox()
        Me.picAccount = New System.Windows.Forms.PictureBox()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.butApply = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.grpGeneral = New System.Windows.Forms.GroupBox()
        Me.grpBuyRules = New System.Windows.Forms.GroupBox()
        Me.grpBuyPref = New System.Windows.Forms.GroupBox()
        Me.grpBuyPrice = New System.Windows.Forms.GroupBox()
        Me.grpSellPrice = New System.Windows.Forms.GroupBox()
        Me.grpDumpPrice = New System.Windows.Forms.GroupBox()
        CType(Me.picAccount, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpGeneral.SuspendLayout()
        Me.grpBuyRules.SuspendLayout()
        Me.grpBuyPref.SuspendLayout()
        Me.grpBuyPrice.SuspendLayout()
        Me.grpSellPrice.SuspendLayout()
        Me.grpDumpPrice.SuspendLayout()
        Me.SuspendLayout()
        '
        'chkConfirm
        '
        Me.chkConfirm.AutoSize = True
        Me.chkConfirm.Location = New System.Drawing.Point(6, 18)
        Me.chkConfirm.TabIndex = 2
        Me.chkConfirm.Text = "Confirm in TWS (no transmit)"
        Me.chkConfirm.UseVisualStyleBackColor = True
        Me.chkConfirm.Name = "chkConfirm"
        Me.TT.SetToolTip(Me.chkConfirm, "Orders reach TWS untransmitted; you transmit them in TWS.")
        '
        'chkKeystrokes
        '
        Me.chkKeystrokes.AutoSize = True
        Me.chkKeystrokes.Location = New System.Drawing.Point(6, 40)
        Me.chkKeystrokes.TabIndex = 3
        Me.chkKeystrokes.Text = "Enable keystroke trading"
        Me.chkKeystrokes.UseVisualStyleBackColor = True
        Me.chkKeystrokes.Name = "chkKeystrokes"
        Me.TT.SetToolTip(Me.chkKeystrokes, "Allows the keystroke commands to buy, close, dump and cancel.")
        '
        'chkPriceCheck
        '
        Me.chkPriceCheck.AutoSize = True
        Me.chkPriceCheck.Location = New System.Drawing.Point(6, 62)
        Me.chkPriceCheck.TabIndex = 4
        Me.chkPriceCheck.Text = "Price check"
        Me.chkPriceCheck.UseVisualStyleBackColor = True
        Me.chkPriceCheck.Name = "chkPriceCheck"
        Me.TT.SetToolTip(Me.chkPriceCheck, "Check prices before sending.")
        '
        'chkShowTimer
        '
        Me.chkShowTimer.AutoSize = True
        Me.chkShowTimer.Location = New System.Drawing.Point(6, 84)
        Me.chkShowTimer.TabIndex = 5
        Me.chkShowTimer.Text = "Show timer after an order"
        Me.chkShowTimer.UseVisualStyleBackColor = True
        Me.chkShowTimer.Name = "chkShowTimer"
        Me.TT.SetToolTip(Me.chkShowTimer, "Show the countdown timer after an order is filled.")
        '
        'chkAdvisor
        '
        Me.chkAdvisor.AutoSize = True
        Me.chkAdvisor.Location = New System.Drawing.Point(6, 106)
        Me.chkAdvisor.TabIndex = 6
        Me.chkAdvisor.Text = "Advisor account"
        Me.chkAdvisor.UseVisualStyleBackColor = True
        Me.chkAdvisor.Name = "chkAdvisor"
        Me.TT.SetToolTip(Me.chkAdvisor, "Accounts of an advisor: choose the account per order.")
        '
        'optBuyDollars
        '
        Me.optBuyDollars.AutoSize = True
        Me.optBuyDollars.Location = New System.Drawing.Point(6, 16)
        Me.optBuyDollars.TabIndex = 7
        Me.optBuyDollars.Text = "Specific $"
        Me.optBuyDollars.UseVisualStyleBackColor = True
        Me.optBuyDollars.Name = "optBuyDollars"
        Me.TT.SetToolTip(Me.optBuyDollars, "Even number of contracts nearest and below this amount")
        '
        'txtDollars
        '
        Me.txtDollars.Location = New System.Drawing.Point(110, 14)
        Me.txtDollars.Size = New System.Drawing.Size(67, 20)
        Me.txtDollars.TabIndex = 8
        Me.txtDollars.Name = "txtDollars"
        Me.TT.SetToolTip(Me.txtDollars, "Even number of contracts nearest and below this amount")
        '
        'optBuyPercent
        '
        Me.optBuyPercent.AutoSize = True
        Me.optBuyPercent.Location = New System.Drawing.Point(6, 39)
        Me.optBuyPercent.TabIndex = 9
        Me.optBuyPercent.Text = "% of Account"
        Me.optBuyPercent.UseVisualStyleBackColor = True
        Me.optBuyPercent.Name = "optBuyPercent"
        Me.TT.SetToolTip(Me.optBuyPercent, "Percentage of your account balance")
        '
        'txtPercent
        '
        Me.txtPercent.Location = New System.Drawing.Point(110, 37)
        Me.txtPercent.Size = New System.Drawing.Size(33, 20)
        Me.txtPercent.TabIndex = 10
        Me.txtPercent.Name = "txtPercent"
        Me.TT.SetToolTip(Me.txtPercent, "Percentage of your account balance")
        '
        'optBuyContracts
        '
        Me.optBuyContracts.AutoSize = True
        Me.optBuyContracts.Location = New System.Drawing.Point(6, 62)
        Me.optBuyContracts.TabIndex = 11
        Me.optBuyContracts.Text = "# of Contracts"
        Me.optBuyContracts.UseVisualStyleBackColor = True
        Me.optBuyContracts.Name = "optBuyContracts"
        Me.TT.SetToolTip(Me.optBuyContracts, "Specific number of contracts.")
        '
        'txtContracts
        '
        Me.txtContracts.Location = New System.Drawing.Point(110, 60)
        Me.txtContracts.Size = New System.Drawing.Size(33, 20)
        Me.txtContracts.TabIndex = 12
        Me.txtContracts.Name = "txtContracts"
        Me.TT.SetToolTip(Me.txtContracts, "Specific number of contracts.")
        '
        'optInTheMoney
        '
        Me.optInTheMoney.AutoSize = True
        Me.optInTheMoney.Location = New System.Drawing.Point(6, 18)
        Me.optInTheMoney.TabIndex = 13
        Me.optInTheMoney.Text = "In the money"
        Me.optInTheMoney.UseVisualStyleBackColor = True
        Me.optInTheMoney.Name = "optInTheMoney"
        Me.TT.SetToolTip(Me.optInTheMoney, "Pick the nearest option in the money.")
        '
        'optOutOfMoney
        '
        Me.optOutOfMoney.AutoSize = True
        Me.optOutOfMoney.Location = New System.Drawing.Point(6, 40)
        Me.optOutOfMoney.TabIndex = 14
        Me.optOutOfMoney.Text = "Out of the money"
        Me.optOutOfMoney.UseVisualStyleBackColor = True
        Me.optOutOfMoney.Name = "optOutOfMoney"
        Me.TT.SetToolTip(Me.optOutOfMoney, "Pick the nearest option out of the money.")
        '
        'optBestOI
        '
        Me.optBestOI.AutoSize = True
        Me.optBestOI.Location = New System.Drawing.Point(6, 62)
        Me.optBestOI.TabIndex = 15
        Me.optBestOI.Text = "Best open interest"
        Me.optBestOI.UseVisualStyleBackColor = True
        Me.optBestOI.Name = "optBestOI"
        Me.TT.SetToolTip(Me.optBestOI, "Pick the option with the best open interest.")
        '
        'optLowestIV
        '
        Me.optLowestIV.AutoSize = True
        Me.optLowestIV.Location = New System.Drawing.Point(6, 84)
        Me.optLowestIV.TabIndex = 16
        Me.optLowestIV.Text = "Lowest implied volatility"
        Me.optLowestIV.UseVisualStyleBackColor = True
        Me.optLowestIV.Name = "optLowestIV"
        Me.TT.SetToolTip(Me.optLowestIV, "Pick the option with the lowest implied volatility.")
        '
        'optHighestVolume
        '
        Me.optHighestVolume.AutoSize = True
        Me.optHighestVolume.Location = New System.Drawing.Point(6, 106)
        Me.optHighestVolume.TabIndex = 17
        Me.optHighestVolume.Text = "Highest volume today"
        Me.optHighestVolume.UseVisualStyleBackColor = True
        Me.optHighestVolume.Name = "optHighestVolume"
        Me.TT.SetToolTip(Me.optHighestVolume, "Pick the option with the highest volume today.")
        '
        'optBuyAsk
        '
        Me.optBuyAsk.AutoSize = True
        Me.optBuyAsk.Location = New System.Drawing.Point(6, 20)
        Me.optBuyAsk.TabIndex = 18
        Me.optBuyAsk.Text = "At the Ask"
        Me.optBuyAsk.UseVisualStyleBackColor = True
        Me.optBuyAsk.Name = "optBuyAsk"
        Me.TT.SetToolTip(Me.optBuyAsk, "Buy at the recent Ask.")
        '
        'optBuyMarket
        '
        Me.optBuyMarket.AutoSize = True
        Me.optBuyMarket.Location = New System.Drawing.Point(110, 20)
        Me.optBuyMarket.TabIndex = 19
        Me.optBuyMarket.Text = "Market"
        Me.optBuyMarket.UseVisualStyleBackColor = True
        Me.optBuyMarket.Name = "optBuyMarket"
        Me.TT.SetToolTip(Me.optBuyMarket, "Buy at Market price.")
        '
        'optBuyMid
        '
        Me.optBuyMid.AutoSize = True
        Me.optBuyMid.Location = New System.Drawing.Point(6, 41)
        Me.optBuyMid.TabIndex = 20
        Me.optBuyMid.Text = "Mid Bid-Ask"
        Me.optBuyMid.UseVisualStyleBackColor = True
        Me.optBuyMid.Name = "optBuyMid"
        Me.TT.SetToolTip(Me.optBuyMid, "Buy at recent mid-price.")
        '
        'optBuyBid
        '
        Me.optBuyBid.AutoSize = True
        Me.optBuyBid.Location = New System.Drawing.Point(6, 62)
        Me.optBuyBid.TabIndex = 21
        Me.optBuyBid.Text = "At the Bid"
        Me.optBuyBid.UseVisualStyleBackColor = True
        Me.optBuyBid.Name = "optBuyBid"
        Me.TT.SetToolTip(Me.optBuyBid, "Buy at the recent Bid.")
        '
        'lblBuyOffset
        '
        Me.lblBuyOffset.AutoSize = True
        Me.lblBuyOffset.BackColor = System.Drawing.Color.Transparent
        Me.lblBuyOffset.Location = New System.Drawing.Point(6, 88)
        Me.lblBuyOffset.TabIndex = 22
        Me.lblBuyOffset.Text = "Offset %"
        Me.lblBuyOffset.Name = "lblBuyOffset"
        '
        'txtBuyOffset
        '
        Me.txtBuyOffset.Location = New System.Drawing.Point(60, 85)
        Me.txtBuyOffset.Size = New System.Drawing.Size(35, 20)
        Me.txtBuyOffset.TabIndex = 23
        Me.txtBuyOffset.Name = "txtBuyOffset"
        Me.TT.SetToolTip(Me.txtBuyOffset, "Percent added to the price (may be negative).")
        '
        'lblBuyOffsetPrice
        '
        Me.lblBuyOffsetPrice.AutoSize = True
        Me.lblBuyOffsetPrice.BackColor = System.Drawing.Color.Transparent
        Me.lblBuyOffsetPrice.Location = New System.Drawing.Point(105, 88)
        Me.lblBuyOffsetPrice.TabIndex = 24
        Me.lblBuyOffsetPrice.Text = "+ $"
        Me.lblBuyOffsetPrice.Name = "lblBuyOffsetPrice"
        '
        'txtBuyOffsetPrice
        '
        Me.txtBuyOffsetPrice.Location = New System.Drawing.Point(130, 85)
        Me.txtBuyOffsetPrice.Size = New System.Drawing.Size(45, 20)
        Me.txtBuyOffsetPrice.TabIndex = 25
        Me.txtBuyOffsetPrice.Name = "txtBuyOffsetPrice"
        Me.TT.SetToolTip(Me.txtBuyOffsetPrice, "Amount added to the price (may be negative).")
        '
        'chkBuyPreview
        '
        Me.chkBuyPreview.AutoSize = True
        Me.chkBuyPreview.Location = New System.Drawing.Point(6, 110)
        Me.chkBuyPreview.TabIndex = 26
        Me.chkBuyPreview.Text = "Preview"
        Me.chkBuyPreview.UseVisualStyleBackColor = True
        Me.chkBuyPreview.Name = "chkBuyPreview"
        Me.TT.SetToolTip(Me.chkBuyPreview, "Show the buy window before sending.")
        '
        'chkTopMostBuy
        '
        Me.chkTopMostBuy.AutoSize = True
        Me.chkTopMostBuy.Location = New System.Drawing.Point(110, 110)
        Me.chkTopMostBuy.TabIndex = 27
        Me.chkTopMostBuy.Text = "On top"
        Me.chkTopMostBuy.UseVisualStyleBackColor = True
        Me.chkTopMostBuy.Name = "chkTopMostBuy"
        Me.TT.SetToolTip(Me.chkTopMostBuy, "The buy window stays on top.")
        '
        'optSellAsk
        '
        Me.optSellAsk.AutoSize = True
        Me.optSellAsk.Location = New System.Drawing.Point(6, 20)
        Me.optSellAsk.TabIndex = 28
        Me.optSellAsk.Text = "At the Ask"
        Me.optSellAsk.UseVisualStyleBackColor = True
        Me.optSellAsk.Name = "optSellAsk"
        Me.TT.SetToolTip(Me.optSellAsk, "Close at the recent Ask.")
        '
        'optSellCost
        '
        Me.optSellCost.AutoSize = True
        Me.optSellCost.Location = New System.Drawing.Point(110, 20)
        Me.optSellCost.TabIndex = 29
        Me.optSellCost.Text = "Average cost"
        Me.optSellCost.UseVisualStyleBackColor = True
        Me.optSellCost.Name = "optSellCost"
        Me.TT.SetToolTip(Me.optSellCost, "Close at the average cost of the position.")
        '
        'optSellMid
        '
        Me.optSellMid.AutoSize = True
        Me.optSellMid.Location = New System.Drawing.Point(6, 41)
        Me.optSellMid.TabIndex = 30
        Me.optSellMid.Text = "Mid Bid-Ask"
        Me.optSellMid.UseVisualStyleBackColor = True
        Me.optSellMid.Name = "optSellMid"
        Me.TT.SetToolTip(Me.optSellMid, "Close at recent mid-price.")
        '
        'optSellBid
        '
        Me.optSellBid.AutoSize = True
        Me.optSellBid.Location = New System.Drawing.Point(6, 62)
        Me.optSellBid.TabIndex = 31
        Me.optSellBid.Text = "At the Bid"
        Me.optSellBid.UseVisualStyleBackColor = True
        Me.optSellBid.Name = "optSellBid"
        Me.TT.SetToolTip(Me.optSellBid, "Close at the recent Bid.")
        '
        'lblSellOffset
        '
        Me.lblSellOffset.AutoSize = True
        Me.lblSellOffset.BackColor = System.Drawing.Color.Transparent
        Me.lblSellOffset.Location = New System.Drawing.Point(6, 88)
        Me.lblSellOffset.TabIndex = 32
        Me.lblSellOffset.Text = "Offset %"
        Me.lblSellOffset.Name = "lblSellOffset"
        '
        'txtSellOffset
        '
        Me.txtSellOffset.Location = New System.Drawing.Point(60, 85)
        Me.txtSellOffset.Size = New System.Drawing.Size(35, 20)
        Me.txtSellOffset.TabIndex = 33
        Me.txtSellOffset.Name = "txtSellOffset"
        Me.TT.SetToolTip(Me.txtSellOffset, "Percent added to the price (may be negative).")
        '
        'lblSellOffsetPrice
        '
        Me.lblSellOffsetPrice.AutoSize = True
        Me.lblSellOffsetPrice.BackColor = System.Drawing.Color.Transparent
        Me.lblSellOffsetPrice.Location = New System.Drawing.Point(105, 88)
        Me.lblSellOffsetPrice.TabIndex = 34
        Me.lblSellOffsetPrice.Text = "+ $"
        Me.lblSellOffsetPrice.Name = "lblSellOffsetPrice"
        '
        'txtSellOffsetPrice
        '
        Me.txtSellOffsetPrice.Location = New System.Drawing.Point(130, 85)
        Me.txtSellOffsetPrice.Size = New System.Drawing.Size(45, 20)
        Me.txtSellOffsetPrice.TabIndex = 35
        Me.txtSellOffsetPrice.Name = "txtSellOffsetPrice"
        Me.TT.SetToolTip(Me.txtSellOffsetPrice, "Amount added to the price (may be negative).")
        '
        'chkSellPreview
        '
        Me.chkSellPreview.AutoSize = True
        Me.chkSellPreview.Location = New System.Drawing.Point(6, 110)
        Me.chkSellPreview.TabIndex = 36
        Me.chkSellPreview.Text = "Preview"
        Me.chkSellPreview.UseVisualStyleBackColor = True
        Me.chkSellPreview.Name = "chkSellPreview"
        Me.TT.SetToolTip(Me.chkSellPreview, "Show the close window before sending.")
        '
        'chkTopMostClose
        '
        Me.chkTopMostClose.AutoSize = True
        Me.chkTopMostClose.Location = New System.Drawing.Point(110, 110)
        Me.chkTopMostClose.TabIndex = 37
        Me.chkTopMostClose.Text = "On top"
        Me.chkTopMostClose.UseVisualStyleBackColor = True
        Me.chkTopMostClose.Name = "chkTopMostClose"
        Me.TT.SetToolTip(Me.chkTopMostClose, "The close window stays on top.")
        '
        'optDumpAsk
        '
        Me.optDumpAsk.AutoSize = True
        Me.optDumpAsk.Location = New System.Drawing.Point(6, 20)
        Me.optDumpAsk.TabIndex = 38
        Me.optDumpAsk.Text = "At the Ask"
        Me.optDumpAsk.UseVisualStyleBackColor = True
        Me.optDumpAsk.Name = "optDumpAsk"
        Me.TT.SetToolTip(Me.optDumpAsk, "Dump at the recent Ask.")
        '
        'optDumpMarket
        '
        Me.optDumpMarket.AutoSize = True
        Me.optDumpMarket.Location = New System.Drawing.Point(110, 20)
        Me.optDumpMarket.TabIndex = 39
        Me.optDumpMarket.Text = "Market"
        Me.optDumpMarket.UseVisualStyleBackColor = True
        Me.optDumpMarket.Name = "optDumpMarket"
        Me.TT.SetToolTip(Me.optDumpMarket, "Dump at Market price.")
        '
        'optDumpMid
        '
        Me.optDumpMid.AutoSize = True
        Me.optDumpMid.Location = New System.Drawing.Point(6, 41)
        Me.optDumpMid.TabIndex = 40
        Me.optDumpMid.Text = "Mid Bid-Ask"
        Me.optDumpMid.UseVisualStyleBackColor = True
        Me.optDumpMid.Name = "optDumpMid"
        Me.TT.SetToolTip(Me.optDumpMid, "Dump at recent mid-price.")
        '
        'optDumpCost
        '
        Me.optDumpCost.AutoSize = True
        Me.optDumpCost.Location = New System.Drawing.Point(110, 41)
        Me.optDumpCost.TabIndex = 41
        Me.optDumpCost.Text = "Average cost"
        Me.optDumpCost.UseVisualStyleBackColor = True
        Me.optDumpCost.Name = "optDumpCost"
        Me.TT.SetToolTip(Me.optDumpCost, "Dump at the average cost of the position.")
        '
        'optDumpBid
        '
        Me.optDumpBid.AutoSize = True
        Me.optDumpBid.Location = New System.Drawing.Point(6, 62)
        Me.optDumpBid.TabIndex = 42
        Me.optDumpBid.Text = "At the Bid"
        Me.optDumpBid.UseVisualStyleBackColor = True
        Me.optDumpBid.Name = "optDumpBid"
        Me.TT.SetToolTip(Me.optDumpBid, "Dump at the recent Bid.")
        '
        'lblDumpOffset
        '
        Me.lblDumpOffset.AutoSize = True
        Me.lblDumpOffset.BackColor = System.Drawing.Color.Transparent
        Me.lblDumpOffset.Location = New System.Drawing.Point(6, 88)
        Me.lblDumpOffset.TabIndex = 43
        Me.lblDumpOffset.Text = "Offset %"
        Me.lblDumpOffset.Name = "lblDumpOffset"
        '
        'txtDumpOffset
        '
        Me.txtDumpOffset.Location = New System.Drawing.Point(60, 85)
        Me.txtDumpOffset.Size = New System.Drawing.Size(35, 20)
        Me.txtDumpOffset.TabIndex = 44
        Me.txtDumpOffset.Name = "txtDumpOffset"
        Me.TT.SetToolTip(Me.txtDumpOffset, "Percent added to the price (may be negative).")
        '
        'lblDumpOffsetPrice
        '
        Me.lblDumpOffsetPrice.AutoSize = True
        Me.lblDumpOffsetPrice.BackColor = System.Drawing.Color.Transparent
        Me.lblDumpOffsetPrice.Location = New System.Drawing.Point(105, 88)
        Me.lblDumpOffsetPrice.TabIndex = 45
        Me.lblDumpOffsetPrice.Text = "+ $"
        Me.lblDumpOffsetPrice.Name = "lblDumpOffsetPrice"
        '
        'txtDumpOffsetPrice
        '
        Me.txtDumpOffsetPrice.Location = New System.Drawing.Point(130, 85)
        Me.txtDumpOffsetPrice.Size = New System.Drawing.Size(45, 20)
        Me.txtDumpOffsetPrice.TabIndex = 46
        Me.txtDumpOffsetPrice.Name = "txtDumpOffsetPrice"
        Me.TT.SetToolTip(Me.txtDumpOffsetPrice, "Amount added to the price (may be negative).")
        '
        'chkDumpPreview
        '
        Me.chkDumpPreview.AutoSize = True
        Me.chkDumpPreview.Location = New System.Drawing.Point(6, 110)
        Me.chkDumpPreview.TabIndex = 47
        Me.chkDumpPreview.Text = "Preview"
        Me.chkDumpPreview.UseVisualStyleBackColor = True
        Me.chkDumpPreview.Name = "chkDumpPreview"
        Me.TT.SetToolTip(Me.chkDumpPreview, "Show the dump window before sending.")
        '
        'chkTopMostDump
        '
        Me.chkTopMostDump.AutoSize = True
        Me.chkTopMostDump.Location = New System.Drawing.Point(110, 110)
        Me.chkTopMostDump.TabIndex = 48
        Me.chkTopMostDump.Text = "On top"
        Me.chkTopMostDump.UseVisualStyleBackColor = True
        Me.chkTopMostDump.Name = "chkTopMostDump"
        Me.TT.SetToolTip(Me.chkTopMostDump, "The dump window stays on top.")
        '
        'picAccount
        '
        Me.picAccount.Image = My.Resources.Resources.Bank16
        Me.picAccount.Location = New System.Drawing.Point(467, -2)
        Me.picAccount.Size = New System.Drawing.Size(15, 15)
        Me.picAccount.TabIndex = 49
        Me.picAccount.TabStop = False
        Me.picAccount.Name = "picAccount"
        Me.TT.SetToolTip(Me.picAccount, "See Account information")
        '
        'cmdOk
        '
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Location = New System.Drawing.Point(9, 432)
        Me.cmdOk.Size = New System.Drawing.Size(62, 22)
        Me.cmdOk.TabIndex = 50
        Me.cmdOk.Text = "Ok"
        Me.cmdOk.UseVisualStyleBackColor = False
        Me.cmdOk.Name = "cmdOk"
        Me.TT.SetToolTip(Me.cmdOk, "Click OK to have the settings saved/applied.")
        '
        'butApply
        '
        Me.butApply.BackColor = System.Drawing.SystemColors.Control
        Me.butApply.Location = New System.Drawing.Point(90, 432)
        Me.butApply.Size = New System.Drawing.Size(62, 22)
        Me.butApply.TabIndex = 51
        Me.butApply.Text = "Apply"
        Me.butApply.UseVisualStyleBackColor = False
        Me.butApply.Name = "butApply"
        Me.TT.SetToolTip(Me.butApply, "Click Apply to have the settings saved/applied.")
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(172, 432)
        Me.cmdCancel.Size = New System.Drawing.Size(62, 22)
        Me.cmdCancel.TabIndex = 52
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        Me.cmdCancel.Name = "cmdCancel"
        Me.TT.SetToolTip(Me.cmdCancel, "Cancels any changes made now.")
        '
        'grpGeneral
        '
        Me.grpGeneral.BackColor = System.Drawing.Color.Transparent
        Me.grpGeneral.Controls.Add(Me.chkConfirm)
        Me.grpGeneral.Controls.Add(Me.chkKeystrokes)
        Me.grpGeneral.Controls.Add(Me.chkPriceCheck)
        Me.grpGeneral.Controls.Add(Me.chkShowTimer)
        Me.grpGeneral.Controls.Add(Me.chkAdvisor)
        Me.grpGeneral.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.grpGeneral.Location = New System.Drawing.Point(7, 6)
        Me.grpGeneral.Name = "grpGeneral"
        Me.grpGeneral.Size = New System.Drawing.Size(230, 130)
        Me.grpGeneral.TabIndex = 53
        Me.grpGeneral.TabStop = False
        Me.grpGeneral.Text = "General"
        '
        'grpBuyRules
        '
        Me.grpBuyRules.BackColor = System.Drawing.Color.Transparent
        Me.grpBuyRules.Controls.Add(Me.optBuyDollars)
        Me.grpBuyRules.Controls.Add(Me.txtDollars)
        Me.grpBuyRules.Controls.Add(Me.optBuyPercent)
        Me.grpBuyRules.Controls.Add(Me.txtPercent)
        Me.grpBuyRules.Controls.Add(Me.optBuyContracts)
        Me.grpBuyRules.Controls.Add(Me.txtContracts)
        Me.grpBuyRules.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.grpBuyRules.Location = New System.Drawing.Point(7, 142)
        Me.grpBuyRules.Name = "grpBuyRules"
        Me.grpBuyRules.Size = New System.Drawing.Size(230, 90)
        Me.grpBuyRules.TabIndex = 54
        Me.grpBuyRules.TabStop = False
        Me.grpBuyRules.Text = "Amount to expend for BUY"
        '
        'grpBuyPref
        '
        Me.grpBuyPref.BackColor = System.Drawing.Color.Transparent
        Me.grpBuyPref.Controls.Add(Me.optInTheMoney)
        Me.grpBuyPref.Controls.Add(Me.optOutOfMoney)
        Me.grpBuyPref.Controls.Add(Me.optBestOI)
        Me.grpBuyPref.Controls.Add(Me.optLowestIV)
        Me.grpBuyPref.Controls.Add(Me.optHighestVolume)
        Me.grpBuyPref.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.grpBuyPref.Location = New System.Drawing.Point(7, 238)
        Me.grpBuyPref.Name = "grpBuyPref"
        Me.grpBuyPref.Size = New System.Drawing.Size(230, 135)
        Me.grpBuyPref.TabIndex = 55
        Me.grpBuyPref.TabStop = False
        Me.grpBuyPref.Text = "Option to BUY"
        '
        'grpBuyPrice
        '
        Me.grpBuyPrice.BackColor = System.Drawing.Color.Transparent
        Me.grpBuyPrice.Controls.Add(Me.optBuyAsk)
        Me.grpBuyPrice.Controls.Add(Me.optBuyMarket)
        Me.grpBuyPrice.Controls.Add(Me.optBuyMid)
        Me.grpBuyPrice.Controls.Add(Me.optBuyBid)
        Me.grpBuyPrice.Controls.Add(Me.lblBuyOffset)
        Me.grpBuyPrice.Controls.Add(Me.txtBuyOffset)
        Me.grpBuyPrice.Controls.Add(Me.lblBuyOffsetPrice)
        Me.grpBuyPrice.Controls.Add(Me.txtBuyOffsetPrice)
        Me.grpBuyPrice.Controls.Add(Me.chkBuyPreview)
        Me.grpBuyPrice.Controls.Add(Me.chkTopMostBuy)
        Me.grpBuyPrice.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.grpBuyPrice.Location = New System.Drawing.Point(244, 6)
        Me.grpBuyPrice.Name = "grpBuyPrice"
        Me.grpBuyPrice.Size = New System.Drawing.Size(230, 135)
        Me.grpBuyPrice.TabIndex = 56
        Me.grpBuyPrice.TabStop = False
        Me.grpBuyPrice.Text = "Rules for BUY"
        '
        'grpSellPrice
        '
        Me.grpSellPrice.BackColor = System.Drawing.Color.Transparent
        Me.grpSellPrice.Controls.Add(Me.optSellAsk)
        Me.grpSellPrice.Controls.Add(Me.optSellCost)
        Me.grpSellPrice.Controls.Add(Me.optSellMid)
        Me.grpSellPrice.Controls.Add(Me.optSellBid)
        Me.grpSellPrice.Controls.Add(Me.lblSellOffset)
        Me.grpSellPrice.Controls.Add(Me.txtSellOffset)
        Me.grpSellPrice.Controls.Add(Me.lblSellOffsetPrice)
        Me.grpSellPrice.Controls.Add(Me.txtSellOffsetPrice)
        Me.grpSellPrice.Controls.Add(Me.chkSellPreview)
        Me.grpSellPrice.Controls.Add(Me.chkTopMostClose)
        Me.grpSellPrice.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.grpSellPrice.Location = New System.Drawing.Point(244, 147)
        Me.grpSellPrice.Name = "grpSellPrice"
        Me.grpSellPrice.Size = New System.Drawing.Size(230, 135)
        Me.grpSellPrice.TabIndex = 57
        Me.grpSellPrice.TabStop = False
        Me.grpSellPrice.Text = "Rules for CLOSE"
        '
        'grpDumpPrice
        '
        Me.grpDumpPrice.BackColor = System.Drawing.Color.Transparent
        Me.grpDumpPrice.Controls.Add(Me.optDumpAsk)
        Me.grpDumpPrice.Controls.Add(Me.optDumpMarket)
        Me.grpDumpPrice.Controls.Add(Me.optDumpMid)
        Me.grpDumpPrice.Controls.Add(Me.optDumpCost)
        Me.grpDumpPrice.Controls.Add(Me.optDumpBid)
        Me.grpDumpPrice.Controls.Add(Me.lblDumpOffset)
        Me.grpDumpPrice.Controls.Add(Me.txtDumpOffset)
        Me.grpDumpPrice.Controls.Add(Me.lblDumpOffsetPrice)
        Me.grpDumpPrice.Controls.Add(Me.txtDumpOffsetPrice)
        Me.grpDumpPrice.Controls.Add(Me.chkDumpPreview)
        Me.grpDumpPrice.Controls.Add(Me.chkTopMostDump)
        Me.grpDumpPrice.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.grpDumpPrice.Location = New System.Drawing.Point(244, 288)
        Me.grpDumpPrice.Name = "grpDumpPrice"
        Me.grpDumpPrice.Size = New System.Drawing.Size(230, 135)
        Me.grpDumpPrice.TabIndex = 58
        Me.grpDumpPrice.TabStop = False
        Me.grpDumpPrice.Text = "Rules for DUMP"
        '
        'tmrBlink
        '
        Me.tmrBlink.Interval = 400
        '
        'frmBuySellSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(482, 460)
        Me.Controls.Add(Me.butApply)
        Me.Controls.Add(Me.picAccount)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.grpGeneral)
        Me.Controls.Add(Me.grpBuyRules)
        Me.Controls.Add(Me.grpBuyPref)
        Me.Controls.Add(Me.grpBuyPrice)
        Me.Controls.Add(Me.grpSellPrice)
        Me.Controls.Add(Me.grpDumpPrice)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.Name = "frmBuySellSettings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Order Defaults - Buy / Close / Dump Settings"
        Me.TopMost = True
        CType(Me.picAccount, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpGeneral.ResumeLayout(False)
        Me.grpGeneral.PerformLayout()
        Me.grpBuyRules.ResumeLayout(False)
        Me.grpBuyRules.PerformLayout()
        Me.grpBuyPref.ResumeLayout(False)
        Me.grpBuyPref.PerformLayout()
        Me.grpBuyPrice.ResumeLayout(False)
        Me.grpBuyPrice.PerformLayout()
        Me.grpSellPrice.ResumeLayout(False)
        Me.grpSellPrice.PerformLayout()
        Me.grpDumpPrice.ResumeLayout(False)
        Me.grpDumpPrice.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TT As System.Windows.Forms.ToolTip
    Friend WithEvents tmrBlink As System.Windows.Forms.Timer
    Friend WithEvents grpGeneral As System.Windows.Forms.GroupBox
    Friend WithEvents grpBuyRules As System.Windows.Forms.GroupBox
    Friend WithEvents grpBuyPref As System.Windows.Forms.GroupBox
    Friend WithEvents grpBuyPrice As System.Windows.Forms.GroupBox
    Friend WithEvents grpSellPrice As System.Windows.Forms.GroupBox
    Friend WithEvents grpDumpPrice As System.Windows.Forms.GroupBox
    Friend WithEvents chkConfirm As System.Windows.Forms.CheckBox
    Friend WithEvents chkKeystrokes As System.Windows.Forms.CheckBox
    Friend WithEvents chkPriceCheck As System.Windows.Forms.CheckBox
    Friend WithEvents chkShowTimer As System.Windows.Forms.CheckBox
    Friend WithEvents chkAdvisor As System.Windows.Forms.CheckBox
    Friend WithEvents optBuyDollars As System.Windows.Forms.RadioButton
    Friend WithEvents txtDollars As System.Windows.Forms.TextBox
    Friend WithEvents optBuyPercent As System.Windows.Forms.RadioButton
    Friend WithEvents txtPercent As System.Windows.Forms.TextBox
    Friend WithEvents optBuyContracts As System.Windows.Forms.RadioButton
    Friend WithEvents txtContracts As System.Windows.Forms.TextBox
    Friend WithEvents optInTheMoney As System.Windows.Forms.RadioButton
    Friend WithEvents optOutOfMoney As System.Windows.Forms.RadioButton
    Friend WithEvents optBestOI As System.Windows.Forms.RadioButton
    Friend WithEvents optLowestIV As System.Windows.Forms.RadioButton
    Friend WithEvents optHighestVolume As System.Windows.Forms.RadioButton
    Friend WithEvents optBuyAsk As System.Windows.Forms.RadioButton
    Friend WithEvents optBuyMarket As System.Windows.Forms.RadioButton
    Friend WithEvents optBuyMid As System.Windows.Forms.RadioButton
    Friend WithEvents optBuyBid As System.Windows.Forms.RadioButton
    Friend WithEvents lblBuyOffset As System.Windows.Forms.Label
    Friend WithEvents txtBuyOffset As System.Windows.Forms.TextBox
    Friend WithEvents lblBuyOffsetPrice As System.Windows.Forms.Label
    Friend WithEvents txtBuyOffsetPrice As System.Windows.Forms.TextBox
    Friend WithEvents chkBuyPreview As System.Windows.Forms.CheckBox
    Friend WithEvents chkTopMostBuy As System.Windows.Forms.CheckBox
    Friend WithEvents optSellAsk As System.Windows.Forms.RadioButton
    Friend WithEvents optSellCost As System.Windows.Forms.RadioButton
    Friend WithEvents optSellMid As System.Windows.Forms.RadioButton
    Friend WithEvents optSellBid As System.Windows.Forms.RadioButton
    Friend WithEvents lblSellOffset As System.Windows.Forms.Label
    Friend WithEvents txtSellOffset As System.Windows.Forms.TextBox
    Friend WithEvents lblSellOffsetPrice As System.Windows.Forms.Label
    Friend WithEvents txtSellOffsetPrice As System.Windows.Forms.TextBox
    Friend WithEvents chkSellPreview As System.Windows.Forms.CheckBox
    Friend WithEvents chkTopMostClose As System.Windows.Forms.CheckBox
    Friend WithEvents optDumpAsk As System.Windows.Forms.RadioButton
    Friend WithEvents optDumpMarket As System.Windows.Forms.RadioButton
    Friend WithEvents optDumpMid As System.Windows.Forms.RadioButton
    Friend WithEvents optDumpCost As System.Windows.Forms.RadioButton
    Friend WithEvents optDumpBid As System.Windows.Forms.RadioButton
    Friend WithEvents lblDumpOffset As System.Windows.Forms.Label
    Friend WithEvents txtDumpOffset As System.Windows.Forms.TextBox
    Friend WithEvents lblDumpOffsetPrice As System.Windows.Forms.Label
    Friend WithEvents txtDumpOffsetPrice As System.Windows.Forms.TextBox
    Friend WithEvents chkDumpPreview As System.Windows.Forms.CheckBox
    Friend WithEvents chkTopMostDump As System.Windows.Forms.CheckBox
    Friend WithEvents picAccount As System.Windows.Forms.PictureBox
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents butApply As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
End Class
End Namespace
