Namespace IB_Data_Feed
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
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
        Me.cmdReqAccountSummary = New System.Windows.Forms.Button()
        Me.cmdReqAccts = New System.Windows.Forms.Button()
        Me.cmdReqAllOpenOrders = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'cmdReqAccountSummary
        '
        Me.cmdReqAccountSummary.Location = New System.Drawing.Point(12, 12)
        Me.cmdReqAccountSummary.Name = "cmdReqAccountSummary"
        Me.cmdReqAccountSummary.Size = New System.Drawing.Size(160, 23)
        Me.cmdReqAccountSummary.TabIndex = 0
        Me.cmdReqAccountSummary.Text = "Account Summary"
        Me.cmdReqAccountSummary.UseVisualStyleBackColor = True
        Me.cmdReqAccountSummary.Visible = False
        '
        'cmdReqAccts
        '
        Me.cmdReqAccts.Location = New System.Drawing.Point(12, 41)
        Me.cmdReqAccts.Name = "cmdReqAccts"
        Me.cmdReqAccts.Size = New System.Drawing.Size(160, 23)
        Me.cmdReqAccts.TabIndex = 1
        Me.cmdReqAccts.Text = "Managed Accounts"
        Me.cmdReqAccts.UseVisualStyleBackColor = True
        Me.cmdReqAccts.Visible = False
        '
        'cmdReqAllOpenOrders
        '
        Me.cmdReqAllOpenOrders.Location = New System.Drawing.Point(12, 70)
        Me.cmdReqAllOpenOrders.Name = "cmdReqAllOpenOrders"
        Me.cmdReqAllOpenOrders.Size = New System.Drawing.Size(160, 23)
        Me.cmdReqAllOpenOrders.TabIndex = 2
        Me.cmdReqAllOpenOrders.Text = "All Open Orders"
        Me.cmdReqAllOpenOrders.UseVisualStyleBackColor = True
        Me.cmdReqAllOpenOrders.Visible = False
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(184, 105)
        Me.Controls.Add(Me.cmdReqAccountSummary)
        Me.Controls.Add(Me.cmdReqAccts)
        Me.Controls.Add(Me.cmdReqAllOpenOrders)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MainForm"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "TWS"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents cmdReqAccountSummary As System.Windows.Forms.Button
    Friend WithEvents cmdReqAccts As System.Windows.Forms.Button
    Friend WithEvents cmdReqAllOpenOrders As System.Windows.Forms.Button
End Class
End Namespace
