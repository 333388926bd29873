Namespace IB_Data_Feed
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmOptionTabs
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmOptionTabs))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.picQuad = New System.Windows.Forms.PictureBox()
        Me.picLighthouse = New System.Windows.Forms.PictureBox()
        Me.lblStockPrice = New System.Windows.Forms.Label()
        Me.grd = New System.Windows.Forms.DataGridView()
        Me.ilGen = New System.Windows.Forms.ImageList(Me.components)
        Me.ilLight = New System.Windows.Forms.ImageList(Me.components)
        Me.ilDark = New System.Windows.Forms.ImageList(Me.components)
        Me.tmrRepaint = New System.Windows.Forms.Timer(Me.components)
        Me.TT = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblThisTab = New System.Windows.Forms.Label()
        Me.tgTabs = New System.Windows.Forms.CustomTabControl()
        Me.tab0 = New System.Windows.Forms.TabPage()
        Me.tmrSecond = New System.Windows.Forms.Timer(Me.components)
        Me.tmrTabChange = New System.Windows.Forms.Timer(Me.components)
        Me.lblCalls = New System.Windows.Forms.Label()
        Me.lblPuts = New System.Windows.Forms.Label()
        Me.OptCallCode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CallConID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cPositionC = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cLastC = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DeltaC = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cVolumeC = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cStrike = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.OptPutCode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PutConID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cPositionP = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cLastP = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DeltaP = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cVolumeP = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.picQuad, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picLighthouse, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grd, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tgTabs.SuspendLayout()
        Me.SuspendLayout()
        '
        'picQuad
        '
        Me.picQuad.Image = CType(resources.GetObject("picQuad.Image"), System.Drawing.Image)
        Me.picQuad.Location = New System.Drawing.Point(320, -2)
        Me.picQuad.MaximumSize = New System.Drawing.Size(16, 16)
        Me.picQuad.MinimumSize = New System.Drawing.Size(16, 16)
        Me.picQuad.Name = "picQuad"
        Me.picQuad.Size = New System.Drawing.Size(16, 16)
        Me.picQuad.TabIndex = 18
        Me.picQuad.TabStop = False
        '
        'picLighthouse
        '
        Me.picLighthouse.Image = CType(resources.GetObject("picLighthouse.Image"), System.Drawing.Image)
        Me.picLighthouse.Location = New System.Drawing.Point(299, -2)
        Me.picLighthouse.MaximumSize = New System.Drawing.Size(15, 16)
        Me.picLighthouse.MinimumSize = New System.Drawing.Size(15, 16)
        Me.picLighthouse.Name = "picLighthouse"
        Me.picLighthouse.Size = New System.Drawing.Size(15, 16)
        Me.picLighthouse.TabIndex = 17
        Me.picLighthouse.TabStop = False
        Me.picLighthouse.Visible = False
        '
        'lblStockPrice
        '
        Me.lblStockPrice.AutoSize = True
        Me.lblStockPrice.BackColor = System.Drawing.Color.Transparent
        Me.lblStockPrice.Location = New System.Drawing.Point(0, 0)
        Me.lblStockPrice.Name = "lblStockPrice"
        Me.lblStockPrice.Size = New System.Drawing.Size(15, 14)
        Me.lblStockPrice.TabIndex = 15
        Me.lblStockPrice.Text = "--"
        Me.lblStockPrice.UseMnemonic = False
        '
        'grd
        '
        Me.grd.AllowUserToAddRows = False
        Me.grd.AllowUserToDeleteRows = False
        Me.grd.AllowUserToResizeRows = False
        Me.grd.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.DisplayedCells
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.grd.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.grd.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grd.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.OptCallCode, Me.CallConID, Me.cPositionC, Me.cLastC, Me.DeltaC, Me.cVolumeC, Me.cStrike, Me.OptPutCode, Me.PutConID, Me.cPositionP, Me.cLastP, Me.DeltaP, Me.cVolumeP})
        Me.grd.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.grd.Location = New System.Drawing.Point(7, 86)
        Me.grd.Name = "grd"
        Me.grd.RowHeadersVisible = False
        Me.grd.RowTemplate.ReadOnly = True
        Me.grd.RowTemplate.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.grd.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.grd.ShowCellErrors = False
        Me.grd.ShowCellToolTips = False
        Me.grd.ShowEditingIcon = False
        Me.grd.ShowRowErrors = False
        Me.grd.Size = New System.Drawing.Size(776, 351)
        Me.grd.TabIndex = 20
        Me.TT.SetToolTip(Me.grd, "Calls on the left side. Puts on the right.")
        '
        'ilGen
        '
        Me.ilGen.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ilGen.ImageSize = New System.Drawing.Size(32, 32)
        Me.ilGen.TransparentColor = System.Drawing.Color.Transparent
        '
        'ilLight
        '
        Me.ilLight.ImageStream = CType(resources.GetObject("ilLight.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilLight.TransparentColor = System.Drawing.Color.Transparent
        Me.ilLight.Images.SetKeyName(0, "CalendarRed32.ico")
        Me.ilLight.Images.SetKeyName(1, "CalendarOrange32.ico")
        Me.ilLight.Images.SetKeyName(2, "CalendarYellow32.ico")
        Me.ilLight.Images.SetKeyName(3, "CalendarGreen32.ico")
        Me.ilLight.Images.SetKeyName(4, "CalendarCyan32.ico")
        Me.ilLight.Images.SetKeyName(5, "CalendarBlue32.ico")
        Me.ilLight.Images.SetKeyName(6, "CalendarDarkBlue32.ico")
        '
        'ilDark
        '
        Me.ilDark.ImageStream = CType(resources.GetObject("ilDark.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilDark.TransparentColor = System.Drawing.Color.Transparent
        Me.ilDark.Images.SetKeyName(0, "DarkRed.ico")
        Me.ilDark.Images.SetKeyName(1, "DarkOrange.ico")
        Me.ilDark.Images.SetKeyName(2, "DarkYellow.ico")
        Me.ilDark.Images.SetKeyName(3, "DarkPurple.ico")
        Me.ilDark.Images.SetKeyName(4, "DarkGreen.ico")
        Me.ilDark.Images.SetKeyName(5, "DarkBlue.ico")
        Me.ilDark.Images.SetKeyName(6, "DarkBlue2.ico")
        '
        'tmrRepaint
        '
        Me.tmrRepaint.Interval = 3000
        '
        'lblThisTab
        '
        Me.lblThisTab.AutoSize = True
        Me.lblThisTab.BackColor = System.Drawing.Color.Transparent
        Me.lblThisTab.Font = New System.Drawing.Font("Calibri", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblThisTab.Location = New System.Drawing.Point(95, -2)
        Me.lblThisTab.Name = "lblThisTab"
        Me.lblThisTab.Size = New System.Drawing.Size(13, 13)
        Me.lblThisTab.TabIndex = 22
        Me.lblThisTab.Text = "--"
        Me.lblThisTab.UseMnemonic = False
        '
        'tgTabs
        '
        Me.tgTabs.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tgTabs.CausesValidation = False
        Me.tgTabs.Controls.Add(Me.tab0)
        Me.tgTabs.DisplayStyle = System.Windows.Forms.TabStyle.VS2010
        '
        '
        '
        Me.tgTabs.DisplayStyleProvider.BorderColor = System.Drawing.Color.Transparent
        Me.tgTabs.DisplayStyleProvider.BorderColorHot = System.Drawing.Color.FromArgb(CType(CType(155, Byte), Integer), CType(CType(167, Byte), Integer), CType(CType(183, Byte), Integer))
        Me.tgTabs.DisplayStyleProvider.BorderColorSelected = System.Drawing.Color.FromArgb(CType(CType(127, Byte), Integer), CType(CType(157, Byte), Integer), CType(CType(185, Byte), Integer))
        Me.tgTabs.DisplayStyleProvider.CloserColor = System.Drawing.Color.FromArgb(CType(CType(117, Byte), Integer), CType(CType(99, Byte), Integer), CType(CType(61, Byte), Integer))
        Me.tgTabs.DisplayStyleProvider.FocusTrack = True
        Me.tgTabs.DisplayStyleProvider.HotTrack = True
        Me.tgTabs.DisplayStyleProvider.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.tgTabs.DisplayStyleProvider.Opacity = 1.0!
        Me.tgTabs.DisplayStyleProvider.Overlap = 0
        Me.tgTabs.DisplayStyleProvider.Padding = New System.Drawing.Point(6, 5)
        Me.tgTabs.DisplayStyleProvider.Radius = 3
        Me.tgTabs.DisplayStyleProvider.ShowTabCloser = False
        Me.tgTabs.DisplayStyleProvider.TextColor = System.Drawing.Color.White
        Me.tgTabs.DisplayStyleProvider.TextColorDisabled = System.Drawing.Color.WhiteSmoke
        Me.tgTabs.DisplayStyleProvider.TextColorSelected = System.Drawing.SystemColors.ControlText
        Me.tgTabs.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tgTabs.HotTrack = True
        Me.tgTabs.ImageList = Me.ilGen
        Me.tgTabs.ImageSize = 32
        Me.tgTabs.ItemSize = New System.Drawing.Size(100, 36)
        Me.tgTabs.Location = New System.Drawing.Point(0, 19)
        Me.tgTabs.Margin = New System.Windows.Forms.Padding(0)
        Me.tgTabs.Name = "tgTabs"
        Me.tgTabs.SelectedIndex = 0
        Me.tgTabs.Size = New System.Drawing.Size(770, 44)
        Me.tgTabs.TabIndex = 24
        '
        'tab0
        '
        Me.tab0.CausesValidation = False
        Me.tab0.Location = New System.Drawing.Point(4, 41)
        Me.tab0.Name = "tab0"
        Me.tab0.Size = New System.Drawing.Size(762, 0)
        Me.tab0.TabIndex = 0
        Me.tab0.Text = "loading"
        Me.tab0.UseVisualStyleBackColor = True
        '
        'tmrSecond
        '
        Me.tmrSecond.Interval = 1000
        '
        'tmrTabChange
        '
        Me.tmrTabChange.Interval = 750
        '
        'lblCalls
        '
        Me.lblCalls.BackColor = System.Drawing.Color.Transparent
        Me.lblCalls.Font = New System.Drawing.Font("Calibri", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCalls.Location = New System.Drawing.Point(12, 63)
        Me.lblCalls.Name = "lblCalls"
        Me.lblCalls.Size = New System.Drawing.Size(324, 20)
        Me.lblCalls.TabIndex = 25
        Me.lblCalls.Text = "CALLS"
        Me.lblCalls.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblCalls.UseMnemonic = False
        '
        'lblPuts
        '
        Me.lblPuts.BackColor = System.Drawing.Color.Transparent
        Me.lblPuts.Font = New System.Drawing.Font("Calibri", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPuts.Location = New System.Drawing.Point(342, 63)
        Me.lblPuts.Name = "lblPuts"
        Me.lblPuts.Size = New System.Drawing.Size(324, 20)
        Me.lblPuts.TabIndex = 26
        Me.lblPuts.Text = "PUTS"
        Me.lblPuts.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblPuts.UseMnemonic = False
        '
        'OptCallCode
        '
        Me.OptCallCode.HeaderText = "Call"
        Me.OptCallCode.Name = "OptCallCode"
        Me.OptCallCode.ReadOnly = True
        Me.OptCallCode.Visible = False
        Me.OptCallCode.Width = 34
        '
        'CallConID
        '
        Me.CallConID.HeaderText = "ConID"
        Me.CallConID.Name = "CallConID"
        Me.CallConID.ReadOnly = True
        Me.CallConID.Visible = False
        Me.CallConID.Width = 45
        '
        'cPositionC
        '
        Me.cPositionC.HeaderText = "Position"
        Me.cPositionC.MinimumWidth = 30
        Me.cPositionC.Name = "cPositionC"
        Me.cPositionC.ReadOnly = True
        Me.cPositionC.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.cPositionC.Width = 57
        '
        'cLastC
        '
        Me.cLastC.HeaderText = "Last$"
        Me.cLastC.MinimumWidth = 30
        Me.cLastC.Name = "cLastC"
        Me.cLastC.ReadOnly = True
        Me.cLastC.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.cLastC.Width = 41
        '
        'DeltaC
        '
        Me.DeltaC.HeaderText = "Delta"
        Me.DeltaC.Name = "DeltaC"
        Me.DeltaC.ReadOnly = True
        Me.DeltaC.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DeltaC.Width = 43
        '
        'cVolumeC
        '
        Me.cVolumeC.HeaderText = "Volume"
        Me.cVolumeC.MinimumWidth = 60
        Me.cVolumeC.Name = "cVolumeC"
        Me.cVolumeC.ReadOnly = True
        Me.cVolumeC.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.cVolumeC.Width = 60
        '
        'cStrike
        '
        Me.cStrike.HeaderText = "STRIKE"
        Me.cStrike.MinimumWidth = 30
        Me.cStrike.Name = "cStrike"
        Me.cStrike.ReadOnly = True
        Me.cStrike.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.cStrike.Width = 48
        '
        'OptPutCode
        '
        Me.OptPutCode.HeaderText = "Put"
        Me.OptPutCode.Name = "OptPutCode"
        Me.OptPutCode.ReadOnly = True
        Me.OptPutCode.Visible = False
        Me.OptPutCode.Width = 49
        '
        'PutConID
        '
        Me.PutConID.HeaderText = "ConID"
        Me.PutConID.Name = "PutConID"
        Me.PutConID.ReadOnly = True
        Me.PutConID.Visible = False
        Me.PutConID.Width = 64
        '
        'cPositionP
        '
        Me.cPositionP.HeaderText = "Position"
        Me.cPositionP.MinimumWidth = 30
        Me.cPositionP.Name = "cPositionP"
        Me.cPositionP.ReadOnly = True
        Me.cPositionP.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.cPositionP.Width = 57
        '
        'cLastP
        '
        Me.cLastP.HeaderText = "Last$"
        Me.cLastP.MinimumWidth = 30
        Me.cLastP.Name = "cLastP"
        Me.cLastP.ReadOnly = True
        Me.cLastP.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.cLastP.Width = 41
        '
        'DeltaP
        '
        Me.DeltaP.HeaderText = "Delta"
        Me.DeltaP.Name = "DeltaP"
        Me.DeltaP.ReadOnly = True
        Me.DeltaP.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DeltaP.Width = 43
        '
        'cVolumeP
        '
        Me.cVolumeP.HeaderText = "Volume"
        Me.cVolumeP.MinimumWidth = 30
        Me.cVolumeP.Name = "cVolumeP"
        Me.cVolumeP.ReadOnly = True
        Me.cVolumeP.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.cVolumeP.Width = 54
        '
        'frmOptionTabs
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(795, 449)
        Me.Controls.Add(Me.lblPuts)
        Me.Controls.Add(Me.lblCalls)
        Me.Controls.Add(Me.tgTabs)
        Me.Controls.Add(Me.lblThisTab)
        Me.Controls.Add(Me.grd)
        Me.Controls.Add(Me.picQuad)
        Me.Controls.Add(Me.picLighthouse)
        Me.Controls.Add(Me.lblStockPrice)
        Me.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "frmOptionTabs"
        Me.Text = "Options"
        CType(Me.picQuad, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picLighthouse, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grd, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tgTabs.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents picQuad As PictureBox
    Friend WithEvents picLighthouse As PictureBox
    Friend WithEvents lblStockPrice As Label
    Friend WithEvents grd As DataGridView
    Friend WithEvents ilGen As ImageList
    Friend WithEvents ilLight As ImageList
    Friend WithEvents ilDark As ImageList
    Friend WithEvents tmrRepaint As Timer
    Friend WithEvents TT As ToolTip
    Friend WithEvents lblThisTab As Label
    Friend WithEvents tgTabs As CustomTabControl
    Friend WithEvents tab0 As TabPage
    Friend WithEvents tmrSecond As Timer
    Friend WithEvents tmrTabChange As Timer
    Friend WithEvents lblCalls As Label
    Friend WithEvents lblPuts As Label
    Friend WithEvents OptCallCode As DataGridViewTextBoxColumn
    Friend WithEvents CallConID As DataGridViewTextBoxColumn
    Friend WithEvents cPositionC As DataGridViewTextBoxColumn
    Friend WithEvents cLastC As DataGridViewTextBoxColumn
    Friend WithEvents DeltaC As DataGridViewTextBoxColumn
    Friend WithEvents cVolumeC As DataGridViewTextBoxColumn
    Friend WithEvents cStrike As DataGridViewTextBoxColumn
    Friend WithEvents OptPutCode As DataGridViewTextBoxColumn
    Friend WithEvents PutConID As DataGridViewTextBoxColumn
    Friend WithEvents cPositionP As DataGridViewTextBoxColumn
    Friend WithEvents cLastP As DataGridViewTextBoxColumn
    Friend WithEvents DeltaP As DataGridViewTextBoxColumn
    Friend WithEvents cVolumeP As DataGridViewTextBoxColumn
End Class
End Namespace
