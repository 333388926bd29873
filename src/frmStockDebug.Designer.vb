Namespace IB_Data_Feed
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmStockDebug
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmStockDebug))
        Me.tmrPaint = New System.Windows.Forms.Timer(Me.components)
        Me.TT = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblStatus2 = New System.Windows.Forms.Label()
        Me.lblStatusOptions = New System.Windows.Forms.Label()
        Me.lblTick = New System.Windows.Forms.Label()
        Me.lblRTB = New System.Windows.Forms.Label()
        Me.picRTB = New System.Windows.Forms.PictureBox()
        Me.picTick = New System.Windows.Forms.PictureBox()
        Me.picErrors = New System.Windows.Forms.PictureBox()
        Me.picShowData = New System.Windows.Forms.PictureBox()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.tsButton1 = New System.Windows.Forms.ToolStripDropDownButton()
        Me.ShowFeedErrorsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowDataFeedViewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsTick = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tsRTB = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tsLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.lbTick = New System.Windows.Forms.ListBox()
        Me.lbRTB = New System.Windows.Forms.ListBox()
        Me.imgStars = New System.Windows.Forms.ImageList(Me.components)
        CType(Me.picRTB, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picTick, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picErrors, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picShowData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'tmrPaint
        '
        Me.tmrPaint.Enabled = True
        Me.tmrPaint.Interval = 2500
        '
        'lblStatus2
        '
        Me.lblStatus2.AutoSize = True
        Me.lblStatus2.Location = New System.Drawing.Point(292, 9)
        Me.lblStatus2.Name = "lblStatus2"
        Me.lblStatus2.Size = New System.Drawing.Size(16, 13)
        Me.lblStatus2.TabIndex = 28
        Me.lblStatus2.Text = "..."
        Me.TT.SetToolTip(Me.lblStatus2, "Other status")
        '
        'lblStatusOptions
        '
        Me.lblStatusOptions.AutoSize = True
        Me.lblStatusOptions.Location = New System.Drawing.Point(12, 315)
        Me.lblStatusOptions.Name = "lblStatusOptions"
        Me.lblStatusOptions.Size = New System.Drawing.Size(16, 13)
        Me.lblStatusOptions.TabIndex = 29
        Me.lblStatusOptions.Text = "..."
        Me.TT.SetToolTip(Me.lblStatusOptions, "Option Codes needed")
        Me.lblStatusOptions.UseMnemonic = False
        '
        'lblTick
        '
        Me.lblTick.AutoSize = True
        Me.lblTick.Location = New System.Drawing.Point(6, 31)
        Me.lblTick.Name = "lblTick"
        Me.lblTick.Size = New System.Drawing.Size(60, 13)
        Me.lblTick.TabIndex = 30
        Me.lblTick.Text = "Tick Prices"
        Me.TT.SetToolTip(Me.lblTick, "Recent Tick prices")
        '
        'lblRTB
        '
        Me.lblRTB.AutoSize = True
        Me.lblRTB.Location = New System.Drawing.Point(147, 31)
        Me.lblRTB.Name = "lblRTB"
        Me.lblRTB.Size = New System.Drawing.Size(116, 13)
        Me.lblRTB.TabIndex = 31
        Me.lblRTB.Text = "Real Prices (confirmed)"
        Me.TT.SetToolTip(Me.lblRTB, "Recent RTB prices")
        '
        'picRTB
        '
        Me.picRTB.Image = CType(resources.GetObject("picRTB.Image"), System.Drawing.Image)
        Me.picRTB.Location = New System.Drawing.Point(151, 9)
        Me.picRTB.Name = "picRTB"
        Me.picRTB.Size = New System.Drawing.Size(32, 32)
        Me.picRTB.TabIndex = 27
        Me.picRTB.TabStop = False
        Me.TT.SetToolTip(Me.picRTB, "Rating on Real Time Bar speed")
        '
        'picTick
        '
        Me.picTick.Image = CType(resources.GetObject("picTick.Image"), System.Drawing.Image)
        Me.picTick.Location = New System.Drawing.Point(10, 9)
        Me.picTick.Name = "picTick"
        Me.picTick.Size = New System.Drawing.Size(32, 32)
        Me.picTick.TabIndex = 26
        Me.picTick.TabStop = False
        Me.TT.SetToolTip(Me.picTick, "Rating on Tick speed (needs at least 6)")
        '
        'picErrors
        '
        Me.picErrors.Image = My.Resources.Resources.warning_16
        Me.picErrors.Location = New System.Drawing.Point(331, 132)
        Me.picErrors.Name = "picErrors"
        Me.picErrors.Size = New System.Drawing.Size(32, 32)
        Me.picErrors.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picErrors.TabIndex = 32
        Me.picErrors.TabStop = False
        Me.TT.SetToolTip(Me.picErrors, "Show data feed error messages")
        '
        'picShowData
        '
        Me.picShowData.Image = My.Resources.Resources.Search_16
        Me.picShowData.Location = New System.Drawing.Point(295, 132)
        Me.picShowData.Name = "picShowData"
        Me.picShowData.Size = New System.Drawing.Size(32, 32)
        Me.picShowData.TabIndex = 33
        Me.picShowData.TabStop = False
        Me.TT.SetToolTip(Me.picShowData, "Show more data feed statistics")
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsButton1, Me.tsTick, Me.tsRTB, Me.tsLabel})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 340)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(284, 22)
        Me.StatusStrip1.TabIndex = 21
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'tsButton1
        '
        Me.tsButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsButton1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ShowFeedErrorsToolStripMenuItem, Me.ShowDataFeedViewToolStripMenuItem})
        Me.tsButton1.Image = CType(resources.GetObject("tsButton1.Image"), System.Drawing.Image)
        Me.tsButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsButton1.Name = "tsButton1"
        Me.tsButton1.Size = New System.Drawing.Size(29, 20)
        Me.tsButton1.Text = "ToolStripDropDownButton1"
        '
        'ShowFeedErrorsToolStripMenuItem
        '
        Me.ShowFeedErrorsToolStripMenuItem.Name = "ShowFeedErrorsToolStripMenuItem"
        Me.ShowFeedErrorsToolStripMenuItem.Size = New System.Drawing.Size(185, 22)
        Me.ShowFeedErrorsToolStripMenuItem.Text = "Show Feed Errors"
        '
        'ShowDataFeedViewToolStripMenuItem
        '
        Me.ShowDataFeedViewToolStripMenuItem.Name = "ShowDataFeedViewToolStripMenuItem"
        Me.ShowDataFeedViewToolStripMenuItem.Size = New System.Drawing.Size(185, 22)
        Me.ShowDataFeedViewToolStripMenuItem.Text = "Show Feed Summary"
        '
        'tsTick
        '
        Me.tsTick.AutoSize = False
        Me.tsTick.BackColor = System.Drawing.Color.White
        Me.tsTick.Name = "tsTick"
        Me.tsTick.Size = New System.Drawing.Size(60, 17)
        Me.tsTick.ToolTipText = "Last Tick minute"
        '
        'tsRTB
        '
        Me.tsRTB.AutoSize = False
        Me.tsRTB.Name = "tsRTB"
        Me.tsRTB.Size = New System.Drawing.Size(60, 17)
        Me.tsRTB.ToolTipText = "Last RTB minute"
        '
        'tsLabel
        '
        Me.tsLabel.Name = "tsLabel"
        Me.tsLabel.Size = New System.Drawing.Size(120, 17)
        Me.tsLabel.Spring = True
        Me.tsLabel.Text = "-history-"
        Me.tsLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.tsLabel.ToolTipText = "History bars needed."
        '
        'lbTick
        '
        Me.lbTick.FormattingEnabled = True
        Me.lbTick.Location = New System.Drawing.Point(9, 47)
        Me.lbTick.Name = "lbTick"
        Me.lbTick.Size = New System.Drawing.Size(127, 147)
        Me.lbTick.TabIndex = 24
        '
        'lbRTB
        '
        Me.lbRTB.FormattingEnabled = True
        Me.lbRTB.Location = New System.Drawing.Point(150, 47)
        Me.lbRTB.Name = "lbRTB"
        Me.lbRTB.Size = New System.Drawing.Size(125, 147)
        Me.lbRTB.TabIndex = 25
        '
        'imgStars
        '
        Me.imgStars.ImageStream = CType(resources.GetObject("imgStars.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgStars.TransparentColor = System.Drawing.Color.Transparent
        Me.imgStars.Images.SetKeyName(0, "star 0.ico")
        Me.imgStars.Images.SetKeyName(1, "Star 1red.ico")
        Me.imgStars.Images.SetKeyName(2, "Star 2orange.ico")
        Me.imgStars.Images.SetKeyName(3, "Star 3.ico")
        Me.imgStars.Images.SetKeyName(4, "Star 4Green.ico")
        '
        'frmStockDebug
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(284, 362)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.picShowData)
        Me.Controls.Add(Me.picErrors)
        Me.Controls.Add(Me.lblRTB)
        Me.Controls.Add(Me.lblTick)
        Me.Controls.Add(Me.lblStatusOptions)
        Me.Controls.Add(Me.lblStatus2)
        Me.Controls.Add(Me.picRTB)
        Me.Controls.Add(Me.picTick)
        Me.Controls.Add(Me.lbRTB)
        Me.Controls.Add(Me.lbTick)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "frmStockDebug"
        Me.Text = "Stock Monitor"
        CType(Me.picRTB, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picTick, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picErrors, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picShowData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tmrPaint As System.Windows.Forms.Timer
    Friend WithEvents TT As System.Windows.Forms.ToolTip
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents tsTick As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tsRTB As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lbTick As System.Windows.Forms.ListBox
    Friend WithEvents lbRTB As System.Windows.Forms.ListBox
    Friend WithEvents picTick As System.Windows.Forms.PictureBox
    Friend WithEvents imgStars As System.Windows.Forms.ImageList
    Friend WithEvents picRTB As System.Windows.Forms.PictureBox
    Friend WithEvents lblStatus2 As System.Windows.Forms.Label
    Friend WithEvents lblStatusOptions As System.Windows.Forms.Label
    Friend WithEvents lblTick As System.Windows.Forms.Label
    Friend WithEvents lblRTB As System.Windows.Forms.Label
    Friend WithEvents picErrors As System.Windows.Forms.PictureBox
    Friend WithEvents picShowData As System.Windows.Forms.PictureBox
    Friend WithEvents tsButton1 As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents ShowFeedErrorsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShowDataFeedViewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsLabel As System.Windows.Forms.ToolStripStatusLabel
End Class
End Namespace
