Namespace IB_Data_Feed
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOptionQuad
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmOptionQuad))
        Me.lblStockPrice = New System.Windows.Forms.Label()
        Me.lblExpiry = New System.Windows.Forms.Label()
        Me.lblExpiryDate = New System.Windows.Forms.Label()
        Me.pnlPacing = New System.Windows.Forms.Panel()
        Me.lblPacing = New System.Windows.Forms.Label()
        Me.tmrPaint = New System.Windows.Forms.Timer(Me.components)
        Me.TT = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblOCount = New System.Windows.Forms.Label()
        Me.picSettingsBuySell = New System.Windows.Forms.PictureBox()
        Me.picOptionList = New System.Windows.Forms.PictureBox()
        Me.picTopMostOn = New System.Windows.Forms.PictureBox()
        Me.picTopMostOff = New System.Windows.Forms.PictureBox()
        Me.picLighthouse = New System.Windows.Forms.PictureBox()
        Me.tmrSecond = New System.Windows.Forms.Timer(Me.components)
        Me.picGrayBox = New System.Windows.Forms.PictureBox()
        Me.picRuby = New System.Windows.Forms.PictureBox()
        Me.picEmerald = New System.Windows.Forms.PictureBox()
        Me.picVert = New System.Windows.Forms.PictureBox()
        Me.picHor = New System.Windows.Forms.PictureBox()
        Me.picEmerald2 = New System.Windows.Forms.PictureBox()
        Me.picRuby2 = New System.Windows.Forms.PictureBox()
        Me.picRefresh = New System.Windows.Forms.PictureBox()
        Me.OptPutOTM = New IB_Data_Feed.OptionControl()
        Me.OptPutITM = New IB_Data_Feed.OptionControl()
        Me.optCallITM = New IB_Data_Feed.OptionControl()
        Me.optCallOTM = New IB_Data_Feed.OptionControl()
        Me.pnlPacing.SuspendLayout()
        CType(Me.picSettingsBuySell, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picOptionList, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picTopMostOn, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picTopMostOff, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picLighthouse, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picGrayBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picRuby, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picEmerald, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picVert, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picHor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picEmerald2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picRuby2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picRefresh, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblStockPrice
        '
        Me.lblStockPrice.AutoSize = True
        Me.lblStockPrice.BackColor = System.Drawing.Color.Transparent
        Me.lblStockPrice.Location = New System.Drawing.Point(0, 0)
        Me.lblStockPrice.Name = "lblStockPrice"
        Me.lblStockPrice.Size = New System.Drawing.Size(13, 13)
        Me.lblStockPrice.TabIndex = 0
        Me.lblStockPrice.Text = "$"
        Me.TT.SetToolTip(Me.lblStockPrice, "Current price of stock.")
        '
        'lblExpiry
        '
        Me.lblExpiry.AutoSize = True
        Me.lblExpiry.BackColor = System.Drawing.Color.Transparent
        Me.lblExpiry.Location = New System.Drawing.Point(0, 13)
        Me.lblExpiry.Name = "lblExpiry"
        Me.lblExpiry.Size = New System.Drawing.Size(35, 13)
        Me.lblExpiry.TabIndex = 7
        Me.lblExpiry.Text = "Expiry"
        Me.TT.SetToolTip(Me.lblExpiry, "Expiry date. Use Option Settings to change how this is picked for you (blue gear " &
        "icon).")
        '
        'lblExpiryDate
        '
        Me.lblExpiryDate.AutoSize = True
        Me.lblExpiryDate.BackColor = System.Drawing.Color.Transparent
        Me.lblExpiryDate.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExpiryDate.Location = New System.Drawing.Point(41, 13)
        Me.lblExpiryDate.Name = "lblExpiryDate"
        Me.lblExpiryDate.Size = New System.Drawing.Size(40, 13)
        Me.lblExpiryDate.TabIndex = 8
        Me.lblExpiryDate.Text = "-date-"
        Me.TT.SetToolTip(Me.lblExpiryDate, "Expiry Date.")
        '
        'pnlPacing
        '
        Me.pnlPacing.BackColor = System.Drawing.Color.Transparent
        Me.pnlPacing.Controls.Add(Me.lblPacing)
        Me.pnlPacing.Location = New System.Drawing.Point(262, 3)
        Me.pnlPacing.Name = "pnlPacing"
        Me.pnlPacing.Size = New System.Drawing.Size(138, 68)
        Me.pnlPacing.TabIndex = 9
        Me.pnlPacing.UseWaitCursor = True
        Me.pnlPacing.Visible = False
        '
        'lblPacing
        '
        Me.lblPacing.Location = New System.Drawing.Point(3, 6)
        Me.lblPacing.Name = "lblPacing"
        Me.lblPacing.Size = New System.Drawing.Size(94, 13)
        Me.lblPacing.TabIndex = 0
        Me.lblPacing.Text = "---Pacing message"
        Me.lblPacing.UseMnemonic = False
        Me.lblPacing.UseWaitCursor = True
        '
        'tmrPaint
        '
        Me.tmrPaint.Interval = 250
        '
        'lblOCount
        '
        Me.lblOCount.AutoSize = True
        Me.lblOCount.BackColor = System.Drawing.Color.Transparent
        Me.lblOCount.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOCount.ForeColor = System.Drawing.Color.Gray
        Me.lblOCount.Location = New System.Drawing.Point(232, 13)
        Me.lblOCount.Name = "lblOCount"
        Me.lblOCount.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.lblOCount.Size = New System.Drawing.Size(12, 15)
        Me.lblOCount.TabIndex = 11
        Me.lblOCount.Text = "0"
        Me.TT.SetToolTip(Me.lblOCount, "Option Data Subscriptions")
        '
        'picSettingsBuySell
        '
        Me.picSettingsBuySell.Image = My.Resources.Resources.Settings16Green
        Me.picSettingsBuySell.Location = New System.Drawing.Point(246, 0)
        Me.picSettingsBuySell.Name = "picSettingsBuySell"
        Me.picSettingsBuySell.Size = New System.Drawing.Size(15, 15)
        Me.picSettingsBuySell.TabIndex = 54
        Me.picSettingsBuySell.TabStop = False
        Me.TT.SetToolTip(Me.picSettingsBuySell, "Change Buy / Close settings. (Hotkey ""+"")")
        Me.picSettingsBuySell.Visible = False
        '
        'picOptionList
        '
        Me.picOptionList.Image = My.Resources.Resources.OptGridTab
        Me.picOptionList.Location = New System.Drawing.Point(223, 0)
        Me.picOptionList.Name = "picOptionList"
        Me.picOptionList.Size = New System.Drawing.Size(15, 15)
        Me.picOptionList.TabIndex = 17
        Me.picOptionList.TabStop = False
        Me.TT.SetToolTip(Me.picOptionList, "Show the full Option List.")
        '
        'picTopMostOn
        '
        Me.picTopMostOn.Image = My.Resources.Resources.PushpinYellow2
        Me.picTopMostOn.Location = New System.Drawing.Point(160, 0)
        Me.picTopMostOn.Name = "picTopMostOn"
        Me.picTopMostOn.Size = New System.Drawing.Size(15, 15)
        Me.picTopMostOn.TabIndex = 16
        Me.picTopMostOn.TabStop = False
        Me.TT.SetToolTip(Me.picTopMostOn, "Click here to stop this window being top-most.")
        Me.picTopMostOn.Visible = False
        '
        'picTopMostOff
        '
        Me.picTopMostOff.Image = My.Resources.Resources.PushpinGray
        Me.picTopMostOff.Location = New System.Drawing.Point(181, 0)
        Me.picTopMostOff.Name = "picTopMostOff"
        Me.picTopMostOff.Size = New System.Drawing.Size(15, 15)
        Me.picTopMostOff.TabIndex = 15
        Me.picTopMostOff.TabStop = False
        Me.TT.SetToolTip(Me.picTopMostOff, "Click here to make this window top-most.")
        Me.picTopMostOff.Visible = False
        '
        'picLighthouse
        '
        Me.picLighthouse.Image = My.Resources.Resources.lighthouse16
        Me.picLighthouse.Location = New System.Drawing.Point(202, 0)
        Me.picLighthouse.Name = "picLighthouse"
        Me.picLighthouse.Size = New System.Drawing.Size(15, 15)
        Me.picLighthouse.TabIndex = 12
        Me.picLighthouse.TabStop = False
        Me.TT.SetToolTip(Me.picLighthouse, "Bring the small Option windows to the front.")
        '
        'tmrSecond
        '
        Me.tmrSecond.Interval = 1000
        '
        'picGrayBox
        '
        Me.picGrayBox.Image = My.Resources.Resources.CTGrayBox32
        Me.picGrayBox.Location = New System.Drawing.Point(113, 0)
        Me.picGrayBox.Margin = New System.Windows.Forms.Padding(0)
        Me.picGrayBox.Name = "picGrayBox"
        Me.picGrayBox.Size = New System.Drawing.Size(32, 32)
        Me.picGrayBox.TabIndex = 57
        Me.picGrayBox.TabStop = False
        Me.picGrayBox.Visible = False
        '
        'picRuby
        '
        Me.picRuby.Image = My.Resources.Resources.Ruby_32
        Me.picRuby.Location = New System.Drawing.Point(117, 0)
        Me.picRuby.Margin = New System.Windows.Forms.Padding(0)
        Me.picRuby.Name = "picRuby"
        Me.picRuby.Size = New System.Drawing.Size(32, 32)
        Me.picRuby.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picRuby.TabIndex = 56
        Me.picRuby.TabStop = False
        Me.picRuby.Visible = False
        '
        'picEmerald
        '
        Me.picEmerald.Image = My.Resources.Resources.Emerald_32
        Me.picEmerald.Location = New System.Drawing.Point(113, 0)
        Me.picEmerald.Margin = New System.Windows.Forms.Padding(0)
        Me.picEmerald.Name = "picEmerald"
        Me.picEmerald.Size = New System.Drawing.Size(32, 32)
        Me.picEmerald.TabIndex = 55
        Me.picEmerald.TabStop = False
        Me.picEmerald.Visible = False
        '
        'picVert
        '
        Me.picVert.BackColor = System.Drawing.Color.Black
        Me.picVert.Location = New System.Drawing.Point(130, 30)
        Me.picVert.Margin = New System.Windows.Forms.Padding(0)
        Me.picVert.Name = "picVert"
        Me.picVert.Size = New System.Drawing.Size(2, 271)
        Me.picVert.TabIndex = 13
        Me.picVert.TabStop = False
        '
        'picHor
        '
        Me.picHor.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.picHor.Location = New System.Drawing.Point(66, 244)
        Me.picHor.Margin = New System.Windows.Forms.Padding(0)
        Me.picHor.Name = "picHor"
        Me.picHor.Size = New System.Drawing.Size(130, 2)
        Me.picHor.TabIndex = 14
        Me.picHor.TabStop = False
        '
        'picEmerald2
        '
        Me.picEmerald2.Image = My.Resources.Resources.Emerald_32
        Me.picEmerald2.Location = New System.Drawing.Point(145, 0)
        Me.picEmerald2.Margin = New System.Windows.Forms.Padding(0)
        Me.picEmerald2.Name = "picEmerald2"
        Me.picEmerald2.Size = New System.Drawing.Size(32, 32)
        Me.picEmerald2.TabIndex = 58
        Me.picEmerald2.TabStop = False
        Me.picEmerald2.Visible = False
        '
        'picRuby2
        '
        Me.picRuby2.Image = My.Resources.Resources.Ruby_32
        Me.picRuby2.Location = New System.Drawing.Point(139, 0)
        Me.picRuby2.Margin = New System.Windows.Forms.Padding(0)
        Me.picRuby2.Name = "picRuby2"
        Me.picRuby2.Size = New System.Drawing.Size(32, 32)
        Me.picRuby2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picRuby2.TabIndex = 59
        Me.picRuby2.TabStop = False
        Me.picRuby2.Visible = False
        '
        'picRefresh
        '
        Me.picRefresh.Image = CType(resources.GetObject("picRefresh.Image"), System.Drawing.Image)
        Me.picRefresh.Location = New System.Drawing.Point(83, 0)
        Me.picRefresh.Name = "picRefresh"
        Me.picRefresh.Size = New System.Drawing.Size(32, 32)
        Me.picRefresh.TabIndex = 60
        Me.picRefresh.TabStop = False
        Me.picRefresh.Visible = False
        '
        'OptPutOTM
        '
        Me.OptPutOTM.AskSize = New Decimal(New Integer() {0, 0, 0, 0})
        Me.OptPutOTM.BackColor = System.Drawing.Color.White
        Me.OptPutOTM.Location = New System.Drawing.Point(132, 248)
        Me.OptPutOTM.Name = "OptPutOTM"
        Me.OptPutOTM.Size = New System.Drawing.Size(119, 209)
        Me.OptPutOTM.TabIndex = 5
        '
        'OptPutITM
        '
        Me.OptPutITM.AskSize = New Decimal(New Integer() {0, 0, 0, 0})
        Me.OptPutITM.BackColor = System.Drawing.Color.White
        Me.OptPutITM.Location = New System.Drawing.Point(137, 33)
        Me.OptPutITM.Name = "OptPutITM"
        Me.OptPutITM.Size = New System.Drawing.Size(119, 209)
        Me.OptPutITM.TabIndex = 3
        '
        'optCallITM
        '
        Me.optCallITM.AskSize = New Decimal(New Integer() {0, 0, 0, 0})
        Me.optCallITM.BackColor = System.Drawing.Color.White
        Me.optCallITM.Location = New System.Drawing.Point(0, 248)
        Me.optCallITM.Name = "optCallITM"
        Me.optCallITM.Size = New System.Drawing.Size(126, 209)
        Me.optCallITM.TabIndex = 4
        '
        'optCallOTM
        '
        Me.optCallOTM.AskSize = New Decimal(New Integer() {0, 0, 0, 0})
        Me.optCallOTM.BackColor = System.Drawing.Color.White
        Me.optCallOTM.Location = New System.Drawing.Point(0, 33)
        Me.optCallOTM.Name = "optCallOTM"
        Me.optCallOTM.Size = New System.Drawing.Size(126, 209)
        Me.optCallOTM.TabIndex = 2
        '
        'frmOptionQuad
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoValidate = System.Windows.Forms.AutoValidate.Disable
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(260, 467)
        Me.Controls.Add(Me.lblStockPrice)
        Me.Controls.Add(Me.picRefresh)
        Me.Controls.Add(Me.picRuby2)
        Me.Controls.Add(Me.picEmerald2)
        Me.Controls.Add(Me.picGrayBox)
        Me.Controls.Add(Me.picRuby)
        Me.Controls.Add(Me.picEmerald)
        Me.Controls.Add(Me.picSettingsBuySell)
        Me.Controls.Add(Me.picOptionList)
        Me.Controls.Add(Me.picTopMostOn)
        Me.Controls.Add(Me.picTopMostOff)
        Me.Controls.Add(Me.picLighthouse)
        Me.Controls.Add(Me.lblOCount)
        Me.Controls.Add(Me.OptPutOTM)
        Me.Controls.Add(Me.OptPutITM)
        Me.Controls.Add(Me.optCallITM)
        Me.Controls.Add(Me.optCallOTM)
        Me.Controls.Add(Me.pnlPacing)
        Me.Controls.Add(Me.lblExpiryDate)
        Me.Controls.Add(Me.lblExpiry)
        Me.Controls.Add(Me.picVert)
        Me.Controls.Add(Me.picHor)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(100, 100)
        Me.Name = "frmOptionQuad"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Option Quad"
        Me.pnlPacing.ResumeLayout(False)
        CType(Me.picSettingsBuySell, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picOptionList, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picTopMostOn, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picTopMostOff, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picLighthouse, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picGrayBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picRuby, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picEmerald, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picVert, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picHor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picEmerald2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picRuby2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picRefresh, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblStockPrice As Label
    Friend WithEvents optCallOTM As OptionControl
    Friend WithEvents OptPutITM As OptionControl
    Friend WithEvents optCallITM As OptionControl
    Friend WithEvents OptPutOTM As OptionControl
    Friend WithEvents lblExpiry As Label
    Friend WithEvents lblExpiryDate As Label
    Friend WithEvents pnlPacing As Panel
    Friend WithEvents lblPacing As Label
    Friend WithEvents tmrPaint As Timer
    Friend WithEvents TT As ToolTip
    Friend WithEvents lblOCount As Label
    Friend WithEvents picLighthouse As PictureBox
    Friend WithEvents tmrSecond As Timer
    Friend WithEvents picVert As PictureBox
    Friend WithEvents picHor As PictureBox
    Friend WithEvents picTopMostOff As PictureBox
    Friend WithEvents picTopMostOn As PictureBox
    Friend WithEvents picOptionList As PictureBox
    Friend WithEvents picSettingsBuySell As PictureBox
    Friend WithEvents picEmerald As PictureBox
    Friend WithEvents picRuby As PictureBox
    Friend WithEvents picGrayBox As PictureBox
    Friend WithEvents picEmerald2 As PictureBox
    Friend WithEvents picRuby2 As PictureBox
    Friend WithEvents picRefresh As PictureBox
End Class
End Namespace
