Namespace IB_Data_Feed
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OptionControlSlim
  Inherits System.Windows.Forms.UserControl

#Region " Component Designer generated code "

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  Friend WithEvents lDelta As System.Windows.Forms.Label
  Friend WithEvents lblDelta As System.Windows.Forms.Label
  Friend WithEvents lLastPrice As System.Windows.Forms.Label
  Friend WithEvents lblLast As System.Windows.Forms.Label
  Friend WithEvents lblTitle As System.Windows.Forms.Label

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    Try
      If disposing Then
        If Not (components Is Nothing) Then
          components.Dispose()
        End If
      End If
    Finally
      MyBase.Dispose(disposing)
    End Try
  End Sub

  'Required by the Windows Form Designer
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.lDelta = New System.Windows.Forms.Label()
    Me.lblDelta = New System.Windows.Forms.Label()
    Me.lLastPrice = New System.Windows.Forms.Label()
    Me.lblLast = New System.Windows.Forms.Label()
    Me.lblTitle = New System.Windows.Forms.Label()
    Me.SuspendLayout()
    '
    'lDelta
    '
    Me.lDelta.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.lDelta.BackColor = System.Drawing.Color.Transparent
    Me.lDelta.Font = New System.Drawing.Font("Calibri", 20.0!)
    Me.lDelta.ForeColor = System.Drawing.Color.White
    Me.lDelta.Location = New System.Drawing.Point(4, 99)
    Me.lDelta.Name = "lDelta"
    Me.lDelta.Size = New System.Drawing.Size(110, 39)
    Me.lDelta.TabIndex = 39
    Me.lDelta.Text = "--"
    Me.lDelta.TextAlign = System.Drawing.ContentAlignment.MiddleRight
    Me.lDelta.UseMnemonic = False
    '
    'lblDelta
    '
    Me.lblDelta.AutoSize = True
    Me.lblDelta.BackColor = System.Drawing.Color.Transparent
    Me.lblDelta.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblDelta.ForeColor = System.Drawing.Color.Gray
    Me.lblDelta.Location = New System.Drawing.Point(0, 82)
    Me.lblDelta.Name = "lblDelta"
    Me.lblDelta.Size = New System.Drawing.Size(36, 15)
    Me.lblDelta.TabIndex = 38
    Me.lblDelta.Text = "Delta"
    Me.lblDelta.UseMnemonic = False
    '
    'lLastPrice
    '
    Me.lLastPrice.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.lLastPrice.BackColor = System.Drawing.Color.Transparent
    Me.lLastPrice.Font = New System.Drawing.Font("Calibri", 20.0!)
    Me.lLastPrice.ForeColor = System.Drawing.Color.White
    Me.lLastPrice.Location = New System.Drawing.Point(0, 36)
    Me.lLastPrice.Name = "lLastPrice"
    Me.lLastPrice.Size = New System.Drawing.Size(114, 39)
    Me.lLastPrice.TabIndex = 37
    Me.lLastPrice.Text = "--"
    Me.lLastPrice.TextAlign = System.Drawing.ContentAlignment.MiddleRight
    Me.lLastPrice.UseMnemonic = False
    '
    'lblLast
    '
    Me.lblLast.AutoSize = True
    Me.lblLast.BackColor = System.Drawing.Color.Transparent
    Me.lblLast.Font = New System.Drawing.Font("Calibri", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblLast.ForeColor = System.Drawing.Color.Gray
    Me.lblLast.Location = New System.Drawing.Point(0, 0)
    Me.lblLast.Name = "lblLast"
    Me.lblLast.Size = New System.Drawing.Size(55, 23)
    Me.lblLast.TabIndex = 36
    Me.lblLast.Text = "Last $"
    Me.lblLast.UseMnemonic = False
    '
    'lblTitle
    '
    Me.lblTitle.AutoSize = True
    Me.lblTitle.BackColor = System.Drawing.Color.Transparent
    Me.lblTitle.Font = New System.Drawing.Font("Calibri", 16.0!, System.Drawing.FontStyle.Bold)
    Me.lblTitle.ForeColor = System.Drawing.Color.White
    Me.lblTitle.Location = New System.Drawing.Point(17, 150)
    Me.lblTitle.Name = "lblTitle"
    Me.lblTitle.Size = New System.Drawing.Size(33, 27)
    Me.lblTitle.TabIndex = 82
    Me.lblTitle.Text = "---"
    '
    'OptionControlSlim
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.BackColor = System.Drawing.Color.Transparent
    Me.Controls.Add(Me.lDelta)
    Me.Controls.Add(Me.lLastPrice)
    Me.Controls.Add(Me.lblTitle)
    Me.Controls.Add(Me.lblDelta)
    Me.Controls.Add(Me.lblLast)
    Me.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Name = "OptionControlSlim"
    Me.Size = New System.Drawing.Size(114, 197)
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub

#End Region

End Class
End Namespace
