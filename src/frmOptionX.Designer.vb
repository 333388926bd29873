Namespace IB_Data_Feed
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOptionX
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmOptionX))
        Me.lblStock = New System.Windows.Forms.Label()
        Me.lblExpiry = New System.Windows.Forms.Label()
        Me.TT = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblHeldLabel = New System.Windows.Forms.Label()
        Me.lblHeld = New System.Windows.Forms.Label()
        Me.lblCostLabel = New System.Windows.Forms.Label()
        Me.lblCost = New System.Windows.Forms.Label()
        Me.tmrPaint = New System.Windows.Forms.Timer(Me.components)
        Me.imgList = New System.Windows.Forms.ImageList(Me.components)
        Me.OptControl = New IB_Data_Feed.OptionControl()
        Me.picTopMostOn = New System.Windows.Forms.PictureBox()
        Me.picTopMostOff = New System.Windows.Forms.PictureBox()
        Me.picPut = New System.Windows.Forms.PictureBox()
        Me.picCall = New System.Windows.Forms.PictureBox()
        CType(Me.picTopMostOn, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picTopMostOff, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picPut, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picCall, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblStock
        '
        Me.lblStock.AutoSize = True
        Me.lblStock.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblStock.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblStock.Location = New System.Drawing.Point(0, 1)
        Me.lblStock.Name = "lblStock"
        Me.lblStock.Size = New System.Drawing.Size(49, 15)
        Me.lblStock.TabIndex = 3
        Me.lblStock.Text = "<Stock>"
        Me.TT.SetToolTip(Me.lblStock, "Underlying Stock Code")
        '
        'lblExpiry
        '
        Me.lblExpiry.AutoSize = True
        Me.lblExpiry.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblExpiry.Location = New System.Drawing.Point(79, 1)
        Me.lblExpiry.Name = "lblExpiry"
        Me.lblExpiry.Size = New System.Drawing.Size(13, 13)
        Me.lblExpiry.TabIndex = 4
        Me.lblExpiry.Text = "="
        Me.TT.SetToolTip(Me.lblExpiry, "The Expiry Date for this Option")
        '
        'lblHeldLabel
        '
        Me.lblHeldLabel.AutoSize = True
        Me.lblHeldLabel.BackColor = System.Drawing.Color.Transparent
        Me.lblHeldLabel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblHeldLabel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblHeldLabel.Location = New System.Drawing.Point(82, 97)
        Me.lblHeldLabel.MinimumSize = New System.Drawing.Size(2, 32)
        Me.lblHeldLabel.Name = "lblHeldLabel"
        Me.lblHeldLabel.Size = New System.Drawing.Size(34, 32)
        Me.lblHeldLabel.TabIndex = 19
        Me.lblHeldLabel.Text = "Held:" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & " "
        Me.TT.SetToolTip(Me.lblHeldLabel, "Contracts Held")
        Me.lblHeldLabel.UseMnemonic = False
        Me.lblHeldLabel.Visible = False
        '
        'lblHeld
        '
        Me.lblHeld.AutoSize = True
        Me.lblHeld.BackColor = System.Drawing.Color.Transparent
        Me.lblHeld.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHeld.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblHeld.Location = New System.Drawing.Point(93, 112)
        Me.lblHeld.Name = "lblHeld"
        Me.lblHeld.Size = New System.Drawing.Size(11, 13)
        Me.lblHeld.TabIndex = 20
        Me.lblHeld.Text = "-"
        Me.TT.SetToolTip(Me.lblHeld, "Contracts Held")
        Me.lblHeld.UseMnemonic = False
        Me.lblHeld.Visible = False
        '
        'lblCostLabel
        '
        Me.lblCostLabel.AutoSize = True
        Me.lblCostLabel.BackColor = System.Drawing.Color.Transparent
        Me.lblCostLabel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblCostLabel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblCostLabel.Location = New System.Drawing.Point(82, 141)
        Me.lblCostLabel.MinimumSize = New System.Drawing.Size(2, 32)
        Me.lblCostLabel.Name = "lblCostLabel"
        Me.lblCostLabel.Size = New System.Drawing.Size(36, 32)
        Me.lblCostLabel.TabIndex = 21
        Me.lblCostLabel.Text = "Cost$"
        Me.TT.SetToolTip(Me.lblCostLabel, "Average Cost")
        Me.lblCostLabel.UseMnemonic = False
        Me.lblCostLabel.Visible = False
        '
        'lblCost
        '
        Me.lblCost.AutoSize = True
        Me.lblCost.BackColor = System.Drawing.Color.Transparent
        Me.lblCost.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCost.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblCost.Location = New System.Drawing.Point(93, 156)
        Me.lblCost.Name = "lblCost"
        Me.lblCost.Size = New System.Drawing.Size(11, 13)
        Me.lblCost.TabIndex = 22
        Me.lblCost.Text = "-"
        Me.TT.SetToolTip(Me.lblCost, "Average Cost")
        Me.lblCost.UseMnemonic = False
        Me.lblCost.Visible = False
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
        'OptControl
        '
        Me.OptControl.AskSize = New Decimal(New Integer() {0, 0, 0, 0})
        Me.OptControl.BackColor = System.Drawing.Color.White
        Me.OptControl.Location = New System.Drawing.Point(0, 22)
        Me.OptControl.Name = "OptControl"
        Me.OptControl.Size = New System.Drawing.Size(132, 173)
        Me.OptControl.TabIndex = 2
        '
        'picTopMostOn
        '
        Me.picTopMostOn.Image = My.Resources.Resources.PushpinYellow2
        Me.picTopMostOn.Location = New System.Drawing.Point(89, 1)
        Me.picTopMostOn.Name = "picTopMostOn"
        Me.picTopMostOn.Size = New System.Drawing.Size(15, 15)
        Me.picTopMostOn.TabIndex = 18
        Me.picTopMostOn.TabStop = False
        Me.TT.SetToolTip(Me.picTopMostOn, "Click here to stop this window being top-most.")
        Me.picTopMostOn.Visible = False
        '
        'picTopMostOff
        '
        Me.picTopMostOff.Image = My.Resources.Resources.PushpinGray
        Me.picTopMostOff.Location = New System.Drawing.Point(110, 1)
        Me.picTopMostOff.Name = "picTopMostOff"
        Me.picTopMostOff.Size = New System.Drawing.Size(15, 15)
        Me.picTopMostOff.TabIndex = 17
        Me.picTopMostOff.TabStop = False
        Me.TT.SetToolTip(Me.picTopMostOff, "Click here to make this window top-most.")
        '
        'picPut
        '
        Me.picPut.Image = My.Resources.Resources.OptionSignalPut_b
        Me.picPut.Location = New System.Drawing.Point(67, 0)
        Me.picPut.Name = "picPut"
        Me.picPut.Size = New System.Drawing.Size(16, 16)
        Me.picPut.TabIndex = 1
        Me.picPut.TabStop = False
        Me.TT.SetToolTip(Me.picPut, "This Option is a PUT")
        '
        'picCall
        '
        Me.picCall.Image = My.Resources.Resources.OptionSignalCall_b
        Me.picCall.Location = New System.Drawing.Point(45, 0)
        Me.picCall.Name = "picCall"
        Me.picCall.Size = New System.Drawing.Size(16, 16)
        Me.picCall.TabIndex = 0
        Me.picCall.TabStop = False
        Me.TT.SetToolTip(Me.picCall, "This Option is a CALL")
        '
        'frmOptionX
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.CausesValidation = False
        Me.ClientSize = New System.Drawing.Size(134, 191)
        Me.Controls.Add(Me.lblCost)
        Me.Controls.Add(Me.lblCostLabel)
        Me.Controls.Add(Me.lblHeld)
        Me.Controls.Add(Me.lblHeldLabel)
        Me.Controls.Add(Me.picTopMostOn)
        Me.Controls.Add(Me.picTopMostOff)
        Me.Controls.Add(Me.lblExpiry)
        Me.Controls.Add(Me.lblStock)
        Me.Controls.Add(Me.picPut)
        Me.Controls.Add(Me.picCall)
        Me.Controls.Add(Me.OptControl)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(30, 39)
        Me.Name = "frmOptionX"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Option"
        CType(Me.picTopMostOn, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picTopMostOff, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picPut, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picCall, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents picCall As System.Windows.Forms.PictureBox
    Friend WithEvents picPut As System.Windows.Forms.PictureBox
    Friend WithEvents OptControl As OptionControl
    Friend WithEvents lblStock As System.Windows.Forms.Label
    Friend WithEvents lblExpiry As System.Windows.Forms.Label
    Friend WithEvents TT As System.Windows.Forms.ToolTip
    Friend WithEvents tmrPaint As System.Windows.Forms.Timer
    Friend WithEvents imgList As System.Windows.Forms.ImageList
    Friend WithEvents picTopMostOn As System.Windows.Forms.PictureBox
    Friend WithEvents picTopMostOff As System.Windows.Forms.PictureBox
    Friend WithEvents lblHeldLabel As System.Windows.Forms.Label
    Friend WithEvents lblHeld As System.Windows.Forms.Label
    Friend WithEvents lblCostLabel As System.Windows.Forms.Label
    Friend WithEvents lblCost As System.Windows.Forms.Label
End Class
End Namespace
