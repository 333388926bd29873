Namespace IB_Data_Feed
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProfitScale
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ProfitScale))
        Me.picCheckbox = New System.Windows.Forms.PictureBox()
        CType(Me.picCheckbox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'picCheckbox
        '
        Me.picCheckbox.BackColor = System.Drawing.Color.Transparent
        Me.picCheckbox.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.picCheckbox.Image = My.Resources.Resources.Purple_Checkbox
        Me.picCheckbox.Location = New System.Drawing.Point(88, 241)
        Me.picCheckbox.Name = "picCheckbox"
        Me.picCheckbox.Size = New System.Drawing.Size(53, 54)
        Me.picCheckbox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picCheckbox.TabIndex = 101
        Me.picCheckbox.TabStop = False
        Me.picCheckbox.Visible = False
        '
        'ProfitScale
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Controls.Add(Me.picCheckbox)
        Me.DoubleBuffered = True
        Me.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.White
        Me.Name = "ProfitScale"
        Me.Size = New System.Drawing.Size(155, 500)
        CType(Me.picCheckbox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents picCheckbox As PictureBox
End Class
End Namespace
