Namespace IB_Data_Feed
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CountDownTimer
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CountDownTimer))
        Me.lblCode = New System.Windows.Forms.Label()
        Me.tmr10Sec = New System.Windows.Forms.Timer(Me.components)
        Me.tmrSec = New System.Windows.Forms.Timer(Me.components)
        Me.TT = New System.Windows.Forms.ToolTip(Me.components)
        Me.picExit = New System.Windows.Forms.PictureBox()
        Me.picIcon = New System.Windows.Forms.PictureBox()
        Me.lblTime = New System.Windows.Forms.Label()
        Me.lblFontLarge = New System.Windows.Forms.Label()
        Me.TrayIcon = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.icons = New System.Windows.Forms.ImageList(Me.components)
        CType(Me.picExit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblCode
        '
        Me.lblCode.AutoSize = True
        Me.lblCode.BackColor = System.Drawing.Color.Transparent
        Me.lblCode.Font = New System.Drawing.Font("Arial Narrow", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCode.Location = New System.Drawing.Point(38, 0)
        Me.lblCode.Name = "lblCode"
        Me.lblCode.Size = New System.Drawing.Size(23, 16)
        Me.lblCode.TabIndex = 4
        Me.lblCode.Text = "???"
        Me.TT.SetToolTip(Me.lblCode, "Trade and timing.")
        Me.lblCode.UseMnemonic = False
        '
        'tmr10Sec
        '
        Me.tmr10Sec.Interval = 10000
        '
        'tmrSec
        '
        Me.tmrSec.Interval = 1000
        '
        'picExit
        '
        Me.picExit.Image = CType(resources.GetObject("picExit.Image"), System.Drawing.Image)
        Me.picExit.Location = New System.Drawing.Point(95, 0)
        Me.picExit.Name = "picExit"
        Me.picExit.Size = New System.Drawing.Size(17, 19)
        Me.picExit.TabIndex = 6
        Me.picExit.TabStop = False
        Me.TT.SetToolTip(Me.picExit, "Click to cancel timer.")
        '
        'picIcon
        '
        Me.picIcon.Image = CType(resources.GetObject("picIcon.Image"), System.Drawing.Image)
        Me.picIcon.Location = New System.Drawing.Point(0, 0)
        Me.picIcon.Name = "picIcon"
        Me.picIcon.Size = New System.Drawing.Size(32, 32)
        Me.picIcon.TabIndex = 7
        Me.picIcon.TabStop = False
        Me.TT.SetToolTip(Me.picIcon, "Trade timing.")
        '
        'lblTime
        '
        Me.lblTime.AutoSize = True
        Me.lblTime.BackColor = System.Drawing.Color.Transparent
        Me.lblTime.Font = New System.Drawing.Font("Arial Narrow", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTime.Location = New System.Drawing.Point(38, 16)
        Me.lblTime.Name = "lblTime"
        Me.lblTime.Size = New System.Drawing.Size(23, 16)
        Me.lblTime.TabIndex = 8
        Me.lblTime.Text = "???"
        Me.TT.SetToolTip(Me.lblTime, "Count down timer.")
        Me.lblTime.UseMnemonic = False
        '
        'lblFontLarge
        '
        Me.lblFontLarge.AutoSize = True
        Me.lblFontLarge.BackColor = System.Drawing.Color.Transparent
        Me.lblFontLarge.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFontLarge.Location = New System.Drawing.Point(65, 33)
        Me.lblFontLarge.Name = "lblFontLarge"
        Me.lblFontLarge.Size = New System.Drawing.Size(39, 19)
        Me.lblFontLarge.TabIndex = 5
        Me.lblFontLarge.Text = "???"
        Me.lblFontLarge.Visible = False
        '
        'TrayIcon
        '
        Me.TrayIcon.Text = "-time-"
        Me.TrayIcon.Visible = True
        '
        'icons
        '
        Me.icons.ImageStream = CType(resources.GetObject("icons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.icons.TransparentColor = System.Drawing.Color.Transparent
        Me.icons.Images.SetKeyName(0, "AlarmOKSeconds.ico")
        Me.icons.Images.SetKeyName(1, "Warning32.png")
        Me.icons.Images.SetKeyName(2, "GTFO32.png")
        '
        'CountDownTimer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Controls.Add(Me.lblTime)
        Me.Controls.Add(Me.picIcon)
        Me.Controls.Add(Me.lblCode)
        Me.Controls.Add(Me.lblFontLarge)
        Me.Controls.Add(Me.picExit)
        Me.Name = "CountDownTimer"
        Me.Size = New System.Drawing.Size(115, 32)
        CType(Me.picExit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblCode As Label
    Friend WithEvents TT As ToolTip
    Friend WithEvents tmr10Sec As Timer
    Friend WithEvents tmrSec As Timer
    Friend WithEvents picExit As PictureBox
    Friend WithEvents lblFontLarge As Label
    Friend WithEvents TrayIcon As NotifyIcon
    Friend WithEvents picIcon As PictureBox
    Friend WithEvents icons As ImageList
    Friend WithEvents lblTime As Label
End Class
End Namespace
