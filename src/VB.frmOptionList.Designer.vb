Namespace IB_Data_Feed
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmOptionList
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmOptionList))
        Me.grd = New System.Windows.Forms.DataGridView()
        Me.Strike = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col7 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col8 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col9 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col10 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col11 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col12 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col13 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col14 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.lblStockPrice = New System.Windows.Forms.Label()
        Me.tmrRepaint = New System.Windows.Forms.Timer(Me.components)
        Me.picLighthouse = New System.Windows.Forms.PictureBox()
        Me.picQuad = New System.Windows.Forms.PictureBox()
        Me.TT = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.grd, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picLighthouse, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picQuad, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'grd
        '
        Me.grd.AllowUserToAddRows = False
        Me.grd.AllowUserToDeleteRows = False
        Me.grd.AllowUserToResizeRows = False
        Me.grd.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.DisplayedCells
        Me.grd.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grd.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Strike, Me.Col1, Me.Col2, Me.Col3, Me.Col4, Me.Col5, Me.Col6, Me.Col7, Me.Col8, Me.Col9, Me.Col10, Me.Col11, Me.Col12, Me.Col13, Me.Col14})
        Me.grd.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.grd.Location = New System.Drawing.Point(0, 22)
        Me.grd.Name = "grd"
        Me.grd.RowHeadersVisible = False
        Me.grd.RowTemplate.ReadOnly = True
        Me.grd.RowTemplate.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.grd.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.grd.ShowCellErrors = False
        Me.grd.ShowCellToolTips = False
        Me.grd.ShowEditingIcon = False
        Me.grd.ShowRowErrors = False
        Me.grd.Size = New System.Drawing.Size(910, 360)
        Me.grd.TabIndex = 0
        '
        'Strike
        '
        Me.Strike.Frozen = True
        Me.Strike.HeaderText = "Strike"
        Me.Strike.MinimumWidth = 60
        Me.Strike.Name = "Strike"
        Me.Strike.ReadOnly = True
        Me.Strike.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Strike.Width = 60
        '
        'Col1
        '
        Me.Col1.HeaderText = "Call"
        Me.Col1.MinimumWidth = 60
        Me.Col1.Name = "Col1"
        Me.Col1.ReadOnly = True
        Me.Col1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Col1.Width = 60
        '
        'Col2
        '
        Me.Col2.HeaderText = "Put"
        Me.Col2.MinimumWidth = 60
        Me.Col2.Name = "Col2"
        Me.Col2.ReadOnly = True
        Me.Col2.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Col2.Width = 60
        '
        'Col3
        '
        Me.Col3.HeaderText = "Call"
        Me.Col3.MinimumWidth = 60
        Me.Col3.Name = "Col3"
        Me.Col3.ReadOnly = True
        Me.Col3.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Col3.Width = 60
        '
        'Col4
        '
        Me.Col4.HeaderText = "Put"
        Me.Col4.MinimumWidth = 60
        Me.Col4.Name = "Col4"
        Me.Col4.ReadOnly = True
        Me.Col4.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Col4.Width = 60
        '
        'Col5
        '
        Me.Col5.HeaderText = "Call"
        Me.Col5.MinimumWidth = 60
        Me.Col5.Name = "Col5"
        Me.Col5.ReadOnly = True
        Me.Col5.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Col5.Width = 60
        '
        'Col6
        '
        Me.Col6.HeaderText = "Put"
        Me.Col6.MinimumWidth = 60
        Me.Col6.Name = "Col6"
        Me.Col6.ReadOnly = True
        Me.Col6.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Col6.Width = 60
        '
        'Col7
        '
        Me.Col7.HeaderText = "Call"
        Me.Col7.MinimumWidth = 60
        Me.Col7.Name = "Col7"
        Me.Col7.ReadOnly = True
        Me.Col7.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Col7.Width = 60
        '
        'Col8
        '
        Me.Col8.HeaderText = "Put"
        Me.Col8.MinimumWidth = 60
        Me.Col8.Name = "Col8"
        Me.Col8.ReadOnly = True
        Me.Col8.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Col8.Width = 60
        '
        'Col9
        '
        Me.Col9.HeaderText = "Call"
        Me.Col9.MinimumWidth = 60
        Me.Col9.Name = "Col9"
        Me.Col9.ReadOnly = True
        Me.Col9.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Col9.Width = 60
        '
        'Col10
        '
        Me.Col10.HeaderText = "Put"
        Me.Col10.MinimumWidth = 60
        Me.Col10.Name = "Col10"
        Me.Col10.ReadOnly = True
        Me.Col10.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Col10.Width = 60
        '
        'Col11
        '
        Me.Col11.HeaderText = "Call"
        Me.Col11.MinimumWidth = 60
        Me.Col11.Name = "Col11"
        Me.Col11.ReadOnly = True
        Me.Col11.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Col11.Width = 60
        '
        'Col12
        '
        Me.Col12.HeaderText = "Put"
        Me.Col12.MinimumWidth = 60
        Me.Col12.Name = "Col12"
        Me.Col12.ReadOnly = True
        Me.Col12.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Col12.Width = 60
        '
        'Col13
        '
        Me.Col13.HeaderText = "Call"
        Me.Col13.MinimumWidth = 60
        Me.Col13.Name = "Col13"
        Me.Col13.ReadOnly = True
        Me.Col13.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Col13.Width = 60
        '
        'Col14
        '
        Me.Col14.HeaderText = "Put"
        Me.Col14.MinimumWidth = 60
        Me.Col14.Name = "Col14"
        Me.Col14.ReadOnly = True
        Me.Col14.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Col14.Width = 60
        '
        'lblStockPrice
        '
        Me.lblStockPrice.AutoSize = True
        Me.lblStockPrice.Location = New System.Drawing.Point(0, 0)
        Me.lblStockPrice.Name = "lblStockPrice"
        Me.lblStockPrice.Size = New System.Drawing.Size(15, 14)
        Me.lblStockPrice.TabIndex = 2
        Me.lblStockPrice.Text = "--"
        '
        'tmrRepaint
        '
        Me.tmrRepaint.Interval = 3000
        '
        'picLighthouse
        '
        Me.picLighthouse.Image = My.Resources.Resources.lighthouse16
        Me.picLighthouse.Location = New System.Drawing.Point(299, 0)
        Me.picLighthouse.MaximumSize = New System.Drawing.Size(15, 16)
        Me.picLighthouse.MinimumSize = New System.Drawing.Size(15, 16)
        Me.picLighthouse.Name = "picLighthouse"
        Me.picLighthouse.Size = New System.Drawing.Size(15, 16)
        Me.picLighthouse.TabIndex = 13
        Me.picLighthouse.TabStop = False
        Me.TT.SetToolTip(Me.picLighthouse, "Bring all small option windows to front.")
        Me.picLighthouse.Visible = False
        '
        'picQuad
        '
        Me.picQuad.Image = CType(resources.GetObject("picQuad.Image"), System.Drawing.Image)
        Me.picQuad.Location = New System.Drawing.Point(320, 0)
        Me.picQuad.MaximumSize = New System.Drawing.Size(16, 16)
        Me.picQuad.MinimumSize = New System.Drawing.Size(16, 16)
        Me.picQuad.Name = "picQuad"
        Me.picQuad.Size = New System.Drawing.Size(16, 16)
        Me.picQuad.TabIndex = 14
        Me.picQuad.TabStop = False
        Me.TT.SetToolTip(Me.picQuad, "Show the Option Quad window")
        '
        'frmOptionList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(911, 383)
        Me.Controls.Add(Me.picQuad)
        Me.Controls.Add(Me.picLighthouse)
        Me.Controls.Add(Me.lblStockPrice)
        Me.Controls.Add(Me.grd)
        Me.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "frmOptionList"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Option List"
        CType(Me.grd, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picLighthouse, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picQuad, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents grd As System.Windows.Forms.DataGridView
    Friend WithEvents lblStockPrice As System.Windows.Forms.Label
    Friend WithEvents tmrRepaint As System.Windows.Forms.Timer
    Friend WithEvents picLighthouse As PictureBox
    Friend WithEvents picQuad As PictureBox
    Friend WithEvents TT As ToolTip
    Friend WithEvents Strike As DataGridViewTextBoxColumn
    Friend WithEvents Col1 As DataGridViewTextBoxColumn
    Friend WithEvents Col2 As DataGridViewTextBoxColumn
    Friend WithEvents Col3 As DataGridViewTextBoxColumn
    Friend WithEvents Col4 As DataGridViewTextBoxColumn
    Friend WithEvents Col5 As DataGridViewTextBoxColumn
    Friend WithEvents Col6 As DataGridViewTextBoxColumn
    Friend WithEvents Col7 As DataGridViewTextBoxColumn
    Friend WithEvents Col8 As DataGridViewTextBoxColumn
    Friend WithEvents Col9 As DataGridViewTextBoxColumn
    Friend WithEvents Col10 As DataGridViewTextBoxColumn
    Friend WithEvents Col11 As DataGridViewTextBoxColumn
    Friend WithEvents Col12 As DataGridViewTextBoxColumn
    Friend WithEvents Col13 As DataGridViewTextBoxColumn
    Friend WithEvents Col14 As DataGridViewTextBoxColumn
End Class
End Namespace
