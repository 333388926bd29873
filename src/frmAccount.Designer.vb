Namespace IB_Data_Feed
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAccount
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAccount))
        Me.tmrPaint = New System.Windows.Forms.Timer(Me.components)
        Me.lblTime = New System.Windows.Forms.Label()
        Me.lblAccountLabel = New System.Windows.Forms.Label()
        Me.lblAccount = New System.Windows.Forms.Label()
        Me.lblCashLabel = New System.Windows.Forms.Label()
        Me.lblCash = New System.Windows.Forms.Label()
        Me.TT = New System.Windows.Forms.ToolTip(Me.components)
        Me.chkAdvisor = New System.Windows.Forms.CheckBox()
        Me.txtOffScreen = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'tmrPaint
        '
        Me.tmrPaint.Interval = 150
        '
        'lblTime
        '
        Me.lblTime.AutoSize = True
        Me.lblTime.BackColor = System.Drawing.Color.Transparent
        Me.lblTime.ForeColor = System.Drawing.Color.Gray
        Me.lblTime.Location = New System.Drawing.Point(5, 69)
        Me.lblTime.Name = "lblTime"
        Me.lblTime.Size = New System.Drawing.Size(65, 13)
        Me.lblTime.TabIndex = 1
        Me.lblTime.Text = "Last Update"
        Me.TT.SetToolTip(Me.lblTime, "Time this information was last retrieved from IB")
        '
        'lblAccountLabel
        '
        Me.lblAccountLabel.AutoSize = True
        Me.lblAccountLabel.BackColor = System.Drawing.Color.Transparent
        Me.lblAccountLabel.Location = New System.Drawing.Point(5, 9)
        Me.lblAccountLabel.Name = "lblAccountLabel"
        Me.lblAccountLabel.Size = New System.Drawing.Size(54, 13)
        Me.lblAccountLabel.TabIndex = 2
        Me.lblAccountLabel.Text = "Account#"
        Me.TT.SetToolTip(Me.lblAccountLabel, "IB Account numbers")
        '
        'lblAccount
        '
        Me.lblAccount.AutoSize = True
        Me.lblAccount.BackColor = System.Drawing.Color.Transparent
        Me.lblAccount.Location = New System.Drawing.Point(62, 9)
        Me.lblAccount.Name = "lblAccount"
        Me.lblAccount.Size = New System.Drawing.Size(28, 13)
        Me.lblAccount.TabIndex = 3
        Me.lblAccount.Text = "       "
        Me.TT.SetToolTip(Me.lblAccount, "IB Account numbers and Alias")
        '
        'lblCashLabel
        '
        Me.lblCashLabel.AutoSize = True
        Me.lblCashLabel.BackColor = System.Drawing.Color.Transparent
        Me.lblCashLabel.Location = New System.Drawing.Point(5, 29)
        Me.lblCashLabel.Name = "lblCashLabel"
        Me.lblCashLabel.Size = New System.Drawing.Size(77, 13)
        Me.lblCashLabel.TabIndex = 4
        Me.lblCashLabel.Text = "Cash Available"
        Me.TT.SetToolTip(Me.lblCashLabel, "Cash available for trading in USD")
        '
        'lblCash
        '
        Me.lblCash.AutoSize = True
        Me.lblCash.BackColor = System.Drawing.Color.Transparent
        Me.lblCash.Location = New System.Drawing.Point(85, 33)
        Me.lblCash.Name = "lblCash"
        Me.lblCash.Size = New System.Drawing.Size(28, 13)
        Me.lblCash.TabIndex = 5
        Me.lblCash.Text = "       "
        Me.TT.SetToolTip(Me.lblCash, "Cash available for trading in USD")
        '
        'chkAdvisor
        '
        Me.chkAdvisor.AutoSize = True
        Me.chkAdvisor.BackColor = System.Drawing.Color.Transparent
        Me.chkAdvisor.Location = New System.Drawing.Point(5, 49)
        Me.chkAdvisor.Name = "chkAdvisor"
        Me.chkAdvisor.Size = New System.Drawing.Size(104, 17)
        Me.chkAdvisor.TabIndex = 8
        Me.chkAdvisor.Text = "Advisor Account"
        Me.TT.SetToolTip(Me.chkAdvisor, "Use this if you have an Advisor account")
        Me.chkAdvisor.UseVisualStyleBackColor = False
        '
        'txtOffScreen
        '
        Me.txtOffScreen.Location = New System.Drawing.Point(235, 46)
        Me.txtOffScreen.Name = "txtOffScreen"
        Me.txtOffScreen.Size = New System.Drawing.Size(83, 20)
        Me.txtOffScreen.TabIndex = 9
        Me.txtOffScreen.TabStop = False
        Me.TT.SetToolTip(Me.txtOffScreen, "Stop BING Noise on KeyPreview")
        '
        'frmAccount
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(178, 86)
        Me.Controls.Add(Me.txtOffScreen)
        Me.Controls.Add(Me.chkAdvisor)
        Me.Controls.Add(Me.lblCash)
        Me.Controls.Add(Me.lblCashLabel)
        Me.Controls.Add(Me.lblAccount)
        Me.Controls.Add(Me.lblAccountLabel)
        Me.Controls.Add(Me.lblTime)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.Name = "frmAccount"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Account"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tmrPaint As System.Windows.Forms.Timer
    Friend WithEvents lblTime As System.Windows.Forms.Label
    Friend WithEvents lblAccountLabel As System.Windows.Forms.Label
    Friend WithEvents lblAccount As System.Windows.Forms.Label
    Friend WithEvents lblCashLabel As System.Windows.Forms.Label
    Friend WithEvents lblCash As System.Windows.Forms.Label
    Friend WithEvents TT As System.Windows.Forms.ToolTip
    Friend WithEvents chkAdvisor As System.Windows.Forms.CheckBox
    Friend WithEvents txtOffScreen As System.Windows.Forms.TextBox
End Class
End Namespace
