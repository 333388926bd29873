Namespace IB_Data_Feed
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.cmdStart = New System.Windows.Forms.Button()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.lblStatus2 = New System.Windows.Forms.Label()
        Me.tt = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblTime = New System.Windows.Forms.Label()
        Me.picShowData = New System.Windows.Forms.PictureBox()
        Me.lblTip = New System.Windows.Forms.Label()
        Me.cmdKill = New System.Windows.Forms.Button()
        Me.cmdRestart = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lblStatusOptions = New System.Windows.Forms.Label()
        Me.tmrLastPrice = New System.Windows.Forms.Timer(Me.components)
        Me.tmrAction = New System.Windows.Forms.Timer(Me.components)
        Me.tmrMinuteCallBack = New System.Windows.Forms.Timer(Me.components)
        CType(Me.picShowData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdStart
        '
        Me.cmdStart.Location = New System.Drawing.Point(428, 52)
        Me.cmdStart.Name = "cmdStart"
        Me.cmdStart.Size = New System.Drawing.Size(45, 27)
        Me.cmdStart.TabIndex = 0
        Me.cmdStart.Text = "Test"
        Me.cmdStart.UseVisualStyleBackColor = True
        Me.cmdStart.Visible = False
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Location = New System.Drawing.Point(3, 66)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(37, 13)
        Me.lblStatus.TabIndex = 1
        Me.lblStatus.Text = "Status"
        Me.lblStatus.UseMnemonic = False
        '
        'lblStatus2
        '
        Me.lblStatus2.AutoSize = True
        Me.lblStatus2.Location = New System.Drawing.Point(248, 32)
        Me.lblStatus2.Name = "lblStatus2"
        Me.lblStatus2.Size = New System.Drawing.Size(37, 13)
        Me.lblStatus2.TabIndex = 3
        Me.lblStatus2.Text = "Status"
        Me.lblStatus2.UseMnemonic = False
        Me.lblStatus2.Visible = False
        '
        'lblTime
        '
        Me.lblTime.AutoSize = True
        Me.lblTime.ForeColor = System.Drawing.Color.Gray
        Me.lblTime.Location = New System.Drawing.Point(3, 82)
        Me.lblTime.Name = "lblTime"
        Me.lblTime.Size = New System.Drawing.Size(65, 13)
        Me.lblTime.TabIndex = 10
        Me.lblTime.Text = "Last Update"
        Me.tt.SetToolTip(Me.lblTime, "Local and Market time." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))
        '
        'picShowData
        '
        Me.picShowData.Image = My.Resources.Resources.Search_16
        Me.picShowData.Location = New System.Drawing.Point(6, 19)
        Me.picShowData.Name = "picShowData"
        Me.picShowData.Size = New System.Drawing.Size(32, 32)
        Me.picShowData.TabIndex = 2
        Me.picShowData.TabStop = False
        '
        'lblTip
        '
        Me.lblTip.AutoSize = True
        Me.lblTip.Location = New System.Drawing.Point(287, 83)
        Me.lblTip.Name = "lblTip"
        Me.lblTip.Size = New System.Drawing.Size(116, 13)
        Me.lblTip.TabIndex = 5
        Me.lblTip.Text = "Dont close this window"
        Me.lblTip.Visible = False
        '
        'cmdKill
        '
        Me.cmdKill.Location = New System.Drawing.Point(115, 23)
        Me.cmdKill.Name = "cmdKill"
        Me.cmdKill.Size = New System.Drawing.Size(67, 25)
        Me.cmdKill.TabIndex = 6
        Me.cmdKill.Text = "Shutdown"
        Me.cmdKill.UseVisualStyleBackColor = True
        '
        'cmdRestart
        '
        Me.cmdRestart.Location = New System.Drawing.Point(44, 23)
        Me.cmdRestart.Name = "cmdRestart"
        Me.cmdRestart.Size = New System.Drawing.Size(65, 25)
        Me.cmdRestart.TabIndex = 7
        Me.cmdRestart.Text = "Restart"
        Me.cmdRestart.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cmdKill)
        Me.GroupBox1.Controls.Add(Me.cmdRestart)
        Me.GroupBox1.Controls.Add(Me.picShowData)
        Me.GroupBox1.Location = New System.Drawing.Point(2, 2)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(187, 60)
        Me.GroupBox1.TabIndex = 8
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Feed Controls:"
        '
        'lblStatusOptions
        '
        Me.lblStatusOptions.AutoSize = True
        Me.lblStatusOptions.Location = New System.Drawing.Point(248, 9)
        Me.lblStatusOptions.Name = "lblStatusOptions"
        Me.lblStatusOptions.Size = New System.Drawing.Size(37, 13)
        Me.lblStatusOptions.TabIndex = 9
        Me.lblStatusOptions.Text = "Status"
        Me.lblStatusOptions.UseMnemonic = False
        '
        'tmrAction
        '
        Me.tmrAction.Interval = 250
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(192, 98)
        Me.Controls.Add(Me.lblTime)
        Me.Controls.Add(Me.lblStatusOptions)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.lblTip)
        Me.Controls.Add(Me.lblStatus2)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.cmdStart)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "IB Data Feed for TG"
        CType(Me.picShowData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdStart As System.Windows.Forms.Button
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents picShowData As System.Windows.Forms.PictureBox
    Friend WithEvents lblStatus2 As System.Windows.Forms.Label
    Friend WithEvents tt As System.Windows.Forms.ToolTip
    Friend WithEvents lblTip As System.Windows.Forms.Label
    Friend WithEvents cmdKill As System.Windows.Forms.Button
    Friend WithEvents cmdRestart As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblStatusOptions As System.Windows.Forms.Label
    Friend WithEvents tmrLastPrice As System.Windows.Forms.Timer
    Friend WithEvents tmrAction As System.Windows.Forms.Timer
    Friend WithEvents lblTime As System.Windows.Forms.Label
    Friend WithEvents tmrMinuteCallBack As System.Windows.Forms.Timer

End Class
End Namespace
