Namespace IB_Data_Feed
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmDebugSnap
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDebugSnap))
        Me.grd = New System.Windows.Forms.DataGridView()
        Me.ConID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CVol = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.lblSFIDs = New System.Windows.Forms.Label()
        Me.tmrUpdate = New System.Windows.Forms.Timer(Me.components)
        Me.lblTime = New System.Windows.Forms.Label()
        CType(Me.grd, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'grd
        '
        Me.grd.AllowUserToAddRows = False
        Me.grd.AllowUserToDeleteRows = False
        Me.grd.AllowUserToResizeRows = False
        Me.grd.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.DisplayedCells
        Me.grd.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grd.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ConID, Me.Col1, Me.Col2, Me.Col3, Me.CVol, Me.Col4})
        Me.grd.Location = New System.Drawing.Point(0, 16)
        Me.grd.Name = "grd"
        Me.grd.RowHeadersVisible = False
        Me.grd.Size = New System.Drawing.Size(237, 378)
        Me.grd.TabIndex = 1
        '
        'ConID
        '
        Me.ConID.Frozen = True
        Me.ConID.HeaderText = "ConID"
        Me.ConID.MinimumWidth = 40
        Me.ConID.Name = "ConID"
        Me.ConID.ReadOnly = True
        Me.ConID.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.ConID.Width = 43
        '
        'Col1
        '
        Me.Col1.HeaderText = "Stock"
        Me.Col1.MinimumWidth = 40
        Me.Col1.Name = "Col1"
        Me.Col1.ReadOnly = True
        Me.Col1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Col1.Width = 41
        '
        'Col2
        '
        Me.Col2.HeaderText = "OptCode"
        Me.Col2.MinimumWidth = 40
        Me.Col2.Name = "Col2"
        Me.Col2.ReadOnly = True
        Me.Col2.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Col2.Width = 55
        '
        'Col3
        '
        Me.Col3.HeaderText = "ReqID"
        Me.Col3.MinimumWidth = 50
        Me.Col3.Name = "Col3"
        Me.Col3.ReadOnly = True
        Me.Col3.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Col3.Width = 50
        '
        'CVol
        '
        Me.CVol.HeaderText = "Vol"
        Me.CVol.Name = "CVol"
        Me.CVol.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.CVol.Width = 47
        '
        'Col4
        '
        Me.Col4.HeaderText = "#"
        Me.Col4.MinimumWidth = 30
        Me.Col4.Name = "Col4"
        Me.Col4.ReadOnly = True
        Me.Col4.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Col4.Visible = False
        Me.Col4.Width = 30
        '
        'lblSFIDs
        '
        Me.lblSFIDs.AutoSize = True
        Me.lblSFIDs.Location = New System.Drawing.Point(0, 0)
        Me.lblSFIDs.Name = "lblSFIDs"
        Me.lblSFIDs.Size = New System.Drawing.Size(58, 13)
        Me.lblSFIDs.TabIndex = 4
        Me.lblSFIDs.Text = "<form IDs>"
        '
        'tmrUpdate
        '
        Me.tmrUpdate.Interval = 3000
        '
        'lblTime
        '
        Me.lblTime.AutoSize = True
        Me.lblTime.ForeColor = System.Drawing.Color.Gray
        Me.lblTime.Location = New System.Drawing.Point(0, 397)
        Me.lblTime.Name = "lblTime"
        Me.lblTime.Size = New System.Drawing.Size(65, 13)
        Me.lblTime.TabIndex = 11
        Me.lblTime.Text = "Last Update"
        '
        'frmDebugSnap
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(249, 414)
        Me.Controls.Add(Me.lblTime)
        Me.Controls.Add(Me.lblSFIDs)
        Me.Controls.Add(Me.grd)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "frmDebugSnap"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Option Data Diagnostics"
        CType(Me.grd, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents grd As System.Windows.Forms.DataGridView
    Friend WithEvents lblSFIDs As System.Windows.Forms.Label
    Friend WithEvents tmrUpdate As System.Windows.Forms.Timer
    Friend WithEvents ConID As DataGridViewTextBoxColumn
    Friend WithEvents Col1 As DataGridViewTextBoxColumn
    Friend WithEvents Col2 As DataGridViewTextBoxColumn
    Friend WithEvents Col3 As DataGridViewTextBoxColumn
    Friend WithEvents CVol As DataGridViewTextBoxColumn
    Friend WithEvents Col4 As DataGridViewTextBoxColumn
    Friend WithEvents lblTime As Label
End Class
End Namespace
