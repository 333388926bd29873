Namespace IB_Data_Feed
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBuySellSPX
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBuySellSPX))
        Me.TT = New System.Windows.Forms.ToolTip(Me.components)
        Me.optBuyContracts = New System.Windows.Forms.RadioButton()
        Me.optBuyPercent = New System.Windows.Forms.RadioButton()
        Me.optBuyDollars = New System.Windows.Forms.RadioButton()
        Me.txtContracts = New System.Windows.Forms.TextBox()
        Me.txtPercent = New System.Windows.Forms.TextBox()
        Me.txtDollars = New System.Windows.Forms.TextBox()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.picAccount = New System.Windows.Forms.PictureBox()
        Me.optBuyMid = New System.Windows.Forms.RadioButton()
        Me.optBuyBid = New System.Windows.Forms.RadioButton()
        Me.optBuyAsk = New System.Windows.Forms.RadioButton()
        Me.optBuyMarket = New System.Windows.Forms.RadioButton()
        Me.butApply = New System.Windows.Forms.Button()
        Me.grpBuyRules = New System.Windows.Forms.GroupBox()
        Me.lblNotice = New System.Windows.Forms.Label()
        Me.ep = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.grpBuyPrice = New System.Windows.Forms.GroupBox()
        CType(Me.picAccount, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpBuyRules.SuspendLayout()
        CType(Me.ep, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpBuyPrice.SuspendLayout()
        Me.SuspendLayout()
        '
        'optBuyContracts
        '
        Me.optBuyContracts.AutoSize = True
        Me.optBuyContracts.Location = New System.Drawing.Point(6, 62)
        Me.optBuyContracts.Name = "optBuyContracts"
        Me.optBuyContracts.Size = New System.Drawing.Size(92, 17)
        Me.optBuyContracts.TabIndex = 8
        Me.optBuyContracts.Text = "# of Contracts"
        Me.TT.SetToolTip(Me.optBuyContracts, "Specific number of contracts.")
        Me.optBuyContracts.UseVisualStyleBackColor = True
        '
        'optBuyPercent
        '
        Me.optBuyPercent.AutoSize = True
        Me.optBuyPercent.Checked = True
        Me.optBuyPercent.Location = New System.Drawing.Point(6, 39)
        Me.optBuyPercent.Name = "optBuyPercent"
        Me.optBuyPercent.Size = New System.Drawing.Size(88, 17)
        Me.optBuyPercent.TabIndex = 6
        Me.optBuyPercent.TabStop = True
        Me.optBuyPercent.Text = "% of Account"
        Me.TT.SetToolTip(Me.optBuyPercent, "Percentage of your account balance")
        Me.optBuyPercent.UseVisualStyleBackColor = True
        '
        'optBuyDollars
        '
        Me.optBuyDollars.AutoSize = True
        Me.optBuyDollars.Location = New System.Drawing.Point(6, 16)
        Me.optBuyDollars.Name = "optBuyDollars"
        Me.optBuyDollars.Size = New System.Drawing.Size(72, 17)
        Me.optBuyDollars.TabIndex = 4
        Me.optBuyDollars.Text = "Specific $"
        Me.TT.SetToolTip(Me.optBuyDollars, "Even number of contracts nearest and below this amount")
        Me.optBuyDollars.UseVisualStyleBackColor = True
        '
        'txtContracts
        '
        Me.txtContracts.Location = New System.Drawing.Point(110, 60)
        Me.txtContracts.Name = "txtContracts"
        Me.txtContracts.Size = New System.Drawing.Size(33, 20)
        Me.txtContracts.TabIndex = 9
        Me.txtContracts.Text = "1"
        Me.TT.SetToolTip(Me.txtContracts, "Specific number of contracts.")
        '
        'txtPercent
        '
        Me.txtPercent.Location = New System.Drawing.Point(110, 37)
        Me.txtPercent.Name = "txtPercent"
        Me.txtPercent.Size = New System.Drawing.Size(33, 20)
        Me.txtPercent.TabIndex = 7
        Me.txtPercent.Text = "10"
        Me.TT.SetToolTip(Me.txtPercent, "Percentage of your account balance")
        '
        'txtDollars
        '
        Me.txtDollars.Location = New System.Drawing.Point(110, 14)
        Me.txtDollars.Name = "txtDollars"
        Me.txtDollars.Size = New System.Drawing.Size(67, 20)
        Me.txtDollars.TabIndex = 5
        Me.TT.SetToolTip(Me.txtDollars, "Even number of contracts nearest and below this amount")
        '
        'cmdOk
        '
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Location = New System.Drawing.Point(9, 373)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(62, 22)
        Me.cmdOk.TabIndex = 53
        Me.cmdOk.Text = "Ok"
        Me.TT.SetToolTip(Me.cmdOk, "Click OK to have the settings saved/applied.")
        Me.cmdOk.UseVisualStyleBackColor = False
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(172, 373)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(62, 22)
        Me.cmdCancel.TabIndex = 54
        Me.cmdCancel.Text = "Cancel"
        Me.TT.SetToolTip(Me.cmdCancel, "Cancels any changes made now.")
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'picAccount
        '
        Me.picAccount.Image = My.Resources.Resources.Bank16
        Me.picAccount.Location = New System.Drawing.Point(219, -2)
        Me.picAccount.Name = "picAccount"
        Me.picAccount.Size = New System.Drawing.Size(15, 15)
        Me.picAccount.TabIndex = 44
        Me.picAccount.TabStop = False
        Me.TT.SetToolTip(Me.picAccount, "See Account information")
        '
        'optBuyMid
        '
        Me.optBuyMid.AutoSize = True
        Me.optBuyMid.Location = New System.Drawing.Point(6, 41)
        Me.optBuyMid.Name = "optBuyMid"
        Me.optBuyMid.Size = New System.Drawing.Size(81, 17)
        Me.optBuyMid.TabIndex = 12
        Me.optBuyMid.Text = "Mid Bid-Ask"
        Me.TT.SetToolTip(Me.optBuyMid, "Buy at recent mid-price.")
        Me.optBuyMid.UseVisualStyleBackColor = True
        '
        'optBuyBid
        '
        Me.optBuyBid.AutoSize = True
        Me.optBuyBid.Location = New System.Drawing.Point(6, 62)
        Me.optBuyBid.Name = "optBuyBid"
        Me.optBuyBid.Size = New System.Drawing.Size(71, 17)
        Me.optBuyBid.TabIndex = 13
        Me.optBuyBid.Text = "At the Bid"
        Me.TT.SetToolTip(Me.optBuyBid, "Buy at the recent Bid.")
        Me.optBuyBid.UseVisualStyleBackColor = True
        '
        'optBuyAsk
        '
        Me.optBuyAsk.AutoSize = True
        Me.optBuyAsk.Checked = True
        Me.optBuyAsk.Location = New System.Drawing.Point(6, 20)
        Me.optBuyAsk.Name = "optBuyAsk"
        Me.optBuyAsk.Size = New System.Drawing.Size(74, 17)
        Me.optBuyAsk.TabIndex = 11
        Me.optBuyAsk.TabStop = True
        Me.optBuyAsk.Text = "At the Ask"
        Me.TT.SetToolTip(Me.optBuyAsk, "Buy at the recent Ask.")
        Me.optBuyAsk.UseVisualStyleBackColor = True
        '
        'optBuyMarket
        '
        Me.optBuyMarket.AutoSize = True
        Me.optBuyMarket.Location = New System.Drawing.Point(110, 20)
        Me.optBuyMarket.Name = "optBuyMarket"
        Me.optBuyMarket.Size = New System.Drawing.Size(58, 17)
        Me.optBuyMarket.TabIndex = 14
        Me.optBuyMarket.Text = "Market"
        Me.TT.SetToolTip(Me.optBuyMarket, "Buy at Market price.")
        Me.optBuyMarket.UseVisualStyleBackColor = True
        '
        'butApply
        '
        Me.butApply.BackColor = System.Drawing.SystemColors.Control
        Me.butApply.Location = New System.Drawing.Point(90, 373)
        Me.butApply.Name = "butApply"
        Me.butApply.Size = New System.Drawing.Size(62, 22)
        Me.butApply.TabIndex = 56
        Me.butApply.Text = "Apply"
        Me.TT.SetToolTip(Me.butApply, "Click Apply to have the settings saved/applied.")
        Me.butApply.UseVisualStyleBackColor = False
        '
        'grpBuyRules
        '
        Me.grpBuyRules.BackColor = System.Drawing.Color.Transparent
        Me.grpBuyRules.Controls.Add(Me.txtContracts)
        Me.grpBuyRules.Controls.Add(Me.txtPercent)
        Me.grpBuyRules.Controls.Add(Me.optBuyContracts)
        Me.grpBuyRules.Controls.Add(Me.optBuyPercent)
        Me.grpBuyRules.Controls.Add(Me.optBuyDollars)
        Me.grpBuyRules.Controls.Add(Me.txtDollars)
        Me.grpBuyRules.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.grpBuyRules.Location = New System.Drawing.Point(7, 6)
        Me.grpBuyRules.Name = "grpBuyRules"
        Me.grpBuyRules.Size = New System.Drawing.Size(197, 90)
        Me.grpBuyRules.TabIndex = 3
        Me.grpBuyRules.TabStop = False
        Me.grpBuyRules.Text = "Amount to expend for BUY"
        '
        'lblNotice
        '
        Me.lblNotice.BackColor = System.Drawing.Color.Transparent
        Me.lblNotice.ForeColor = System.Drawing.Color.Navy
        Me.lblNotice.Location = New System.Drawing.Point(6, 205)
        Me.lblNotice.Name = "lblNotice"
        Me.lblNotice.Size = New System.Drawing.Size(228, 158)
        Me.lblNotice.TabIndex = 50
        Me.lblNotice.Text = resources.GetString("lblNotice.Text")
        '
        'ep
        '
        Me.ep.ContainerControl = Me
        '
        'grpBuyPrice
        '
        Me.grpBuyPrice.BackColor = System.Drawing.Color.Transparent
        Me.grpBuyPrice.Controls.Add(Me.optBuyMarket)
        Me.grpBuyPrice.Controls.Add(Me.optBuyMid)
        Me.grpBuyPrice.Controls.Add(Me.optBuyBid)
        Me.grpBuyPrice.Controls.Add(Me.optBuyAsk)
        Me.grpBuyPrice.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.grpBuyPrice.Location = New System.Drawing.Point(7, 103)
        Me.grpBuyPrice.Name = "grpBuyPrice"
        Me.grpBuyPrice.Size = New System.Drawing.Size(197, 91)
        Me.grpBuyPrice.TabIndex = 55
        Me.grpBuyPrice.TabStop = False
        Me.grpBuyPrice.Text = "Rules for BUY"
        '
        'frmBuySellSPX
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(244, 400)
        Me.Controls.Add(Me.butApply)
        Me.Controls.Add(Me.grpBuyPrice)
        Me.Controls.Add(Me.picAccount)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.lblNotice)
        Me.Controls.Add(Me.grpBuyRules)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(260, 430)
        Me.Name = "frmBuySellSPX"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Buy / Close Settings"
        Me.TopMost = True
        CType(Me.picAccount, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpBuyRules.ResumeLayout(False)
        Me.grpBuyRules.PerformLayout()
        CType(Me.ep, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpBuyPrice.ResumeLayout(False)
        Me.grpBuyPrice.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TT As System.Windows.Forms.ToolTip
    Friend WithEvents grpBuyRules As System.Windows.Forms.GroupBox
    Friend WithEvents txtContracts As System.Windows.Forms.TextBox
    Friend WithEvents txtPercent As System.Windows.Forms.TextBox
    Friend WithEvents optBuyContracts As System.Windows.Forms.RadioButton
    Friend WithEvents optBuyPercent As System.Windows.Forms.RadioButton
    Friend WithEvents optBuyDollars As System.Windows.Forms.RadioButton
    Friend WithEvents txtDollars As System.Windows.Forms.TextBox
    Friend WithEvents lblNotice As System.Windows.Forms.Label
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents picAccount As System.Windows.Forms.PictureBox
    Friend WithEvents ep As System.Windows.Forms.ErrorProvider
    Friend WithEvents grpBuyPrice As System.Windows.Forms.GroupBox
    Friend WithEvents optBuyMid As System.Windows.Forms.RadioButton
    Friend WithEvents optBuyBid As System.Windows.Forms.RadioButton
    Friend WithEvents optBuyAsk As System.Windows.Forms.RadioButton
    Friend WithEvents optBuyMarket As System.Windows.Forms.RadioButton
    Friend WithEvents butApply As System.Windows.Forms.Button
End Class
End Namespace
