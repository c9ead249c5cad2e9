<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class pnlStageDesignConds
    Inherits pnlBase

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

    'Required by Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(pnlStageDesignConds))
        Me.tlpStage3 = New System.Windows.Forms.TableLayoutPanel
        Me.grpSelected = New System.Windows.Forms.GroupBox
        Me.tlpSelected = New System.Windows.Forms.TableLayoutPanel
        Me.lblName = New System.Windows.Forms.Label
        Me.lblDesc = New System.Windows.Forms.Label
        Me.lblStart = New System.Windows.Forms.Label
        Me.lblEnd = New System.Windows.Forms.Label
        Me.txtName = New System.Windows.Forms.TextBox
        Me.txtDesc = New System.Windows.Forms.TextBox
        Me.txtStart = New System.Windows.Forms.TextBox
        Me.txtEnd = New System.Windows.Forms.TextBox
        Me.grpComponents = New System.Windows.Forms.GroupBox
        Me.tlpZones = New System.Windows.Forms.TableLayoutPanel
        Me.tvwComponents = New EDSL.Controls.Tree.TreeViewAdv
        Me.tcComps = New EDSL.Controls.Tree.TreeColumn
        Me.nodZonIcon = New EDSL.Controls.Tree.NodeControls.NodeIcon
        Me.nodZonText = New EDSL.Controls.Tree.NodeControls.NodeTextBox
        Me.tsComponents = New System.Windows.Forms.ToolStrip
        Me.btnExpandComps = New System.Windows.Forms.ToolStripButton
        Me.btnCollapseComps = New System.Windows.Forms.ToolStripButton
        Me.stSepZones2 = New System.Windows.Forms.ToolStripSeparator
        Me.btnRefreshComps = New System.Windows.Forms.ToolStripButton
        Me.combFilter = New System.Windows.Forms.ToolStripComboBox
        Me.grpCircuits = New System.Windows.Forms.GroupBox
        Me.tlpSystems = New System.Windows.Forms.TableLayoutPanel
        Me.tsCircuits = New System.Windows.Forms.ToolStrip
        Me.btnNewCirc = New System.Windows.Forms.ToolStripButton
        Me.btnRemCirc = New System.Windows.Forms.ToolStripButton
        Me.stSepSys = New System.Windows.Forms.ToolStripSeparator
        Me.btnCircExpand = New System.Windows.Forms.ToolStripButton
        Me.btnCircCollapse = New System.Windows.Forms.ToolStripButton
        Me.stSepSys2 = New System.Windows.Forms.ToolStripSeparator
        Me.btnCircRefresh = New System.Windows.Forms.ToolStripButton
        Me.tvwCircuits = New EDSL.Controls.Tree.TreeViewAdv
        Me.tcCircName = New EDSL.Controls.Tree.TreeColumn
        Me.tcCircType = New EDSL.Controls.Tree.TreeColumn
        Me.nodIcon = New EDSL.Controls.Tree.NodeControls.NodeIcon
        Me.nodName = New EDSL.Controls.Tree.NodeControls.NodeTextBox
        Me.nodDCType = New EDSL.Controls.Tree.NodeControls.NodeTextBox
        Me.nodCircIcon = New EDSL.Controls.Tree.NodeControls.NodeIcon
        Me.nodCircName = New EDSL.Controls.Tree.NodeControls.NodeTextBox
        Me.nodCO2 = New EDSL.Controls.Tree.NodeControls.NodeTextBox
        Me.nodType = New EDSL.Controls.Tree.NodeControls.NodeTextBox
        Me.imgs = New System.Windows.Forms.ImageList(Me.components)
        Me.tlpStage3.SuspendLayout()
        Me.grpSelected.SuspendLayout()
        Me.tlpSelected.SuspendLayout()
        Me.grpComponents.SuspendLayout()
        Me.tlpZones.SuspendLayout()
        Me.tsComponents.SuspendLayout()
        Me.grpCircuits.SuspendLayout()
        Me.tlpSystems.SuspendLayout()
        Me.tsCircuits.SuspendLayout()
        Me.SuspendLayout()
        '
        'tlpStage3
        '
        Me.tlpStage3.ColumnCount = 2
        Me.tlpStage3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpStage3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpStage3.Controls.Add(Me.grpSelected, 1, 1)
        Me.tlpStage3.Controls.Add(Me.grpComponents, 0, 0)
        Me.tlpStage3.Controls.Add(Me.grpCircuits, 1, 0)
        Me.tlpStage3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpStage3.Location = New System.Drawing.Point(0, 0)
        Me.tlpStage3.Name = "tlpStage3"
        Me.tlpStage3.RowCount = 2
        Me.tlpStage3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpStage3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 200.0!))
        Me.tlpStage3.Size = New System.Drawing.Size(996, 707)
        Me.tlpStage3.TabIndex = 1
        '
        'grpSelected
        '
        Me.grpSelected.Controls.Add(Me.tlpSelected)
        Me.grpSelected.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpSelected.Location = New System.Drawing.Point(518, 527)
        Me.grpSelected.Margin = New System.Windows.Forms.Padding(20)
        Me.grpSelected.Name = "grpSelected"
        Me.grpSelected.Size = New System.Drawing.Size(458, 160)
        Me.grpSelected.TabIndex = 3
        Me.grpSelected.TabStop = False
        Me.grpSelected.Text = "Selected Condition"
        '
        'tlpSelected
        '
        Me.tlpSelected.ColumnCount = 4
        Me.tlpSelected.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 82.0!))
        Me.tlpSelected.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpSelected.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 75.0!))
        Me.tlpSelected.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpSelected.Controls.Add(Me.lblName, 0, 0)
        Me.tlpSelected.Controls.Add(Me.lblDesc, 0, 1)
        Me.tlpSelected.Controls.Add(Me.lblStart, 0, 2)
        Me.tlpSelected.Controls.Add(Me.lblEnd, 2, 2)
        Me.tlpSelected.Controls.Add(Me.txtName, 1, 0)
        Me.tlpSelected.Controls.Add(Me.txtDesc, 1, 1)
        Me.tlpSelected.Controls.Add(Me.txtStart, 1, 2)
        Me.tlpSelected.Controls.Add(Me.txtEnd, 3, 2)
        Me.tlpSelected.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpSelected.Location = New System.Drawing.Point(3, 16)
        Me.tlpSelected.Name = "tlpSelected"
        Me.tlpSelected.RowCount = 3
        Me.tlpSelected.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.tlpSelected.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpSelected.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.tlpSelected.Size = New System.Drawing.Size(452, 141)
        Me.tlpSelected.TabIndex = 0
        '
        'lblName
        '
        Me.lblName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblName.AutoSize = True
        Me.lblName.Location = New System.Drawing.Point(44, 6)
        Me.lblName.Margin = New System.Windows.Forms.Padding(3, 6, 3, 0)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(35, 13)
        Me.lblName.TabIndex = 0
        Me.lblName.Text = "Name"
        '
        'lblDesc
        '
        Me.lblDesc.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDesc.AutoSize = True
        Me.lblDesc.Location = New System.Drawing.Point(19, 36)
        Me.lblDesc.Margin = New System.Windows.Forms.Padding(3, 6, 3, 0)
        Me.lblDesc.Name = "lblDesc"
        Me.lblDesc.Size = New System.Drawing.Size(60, 13)
        Me.lblDesc.TabIndex = 1
        Me.lblDesc.Text = "Description"
        '
        'lblStart
        '
        Me.lblStart.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblStart.AutoSize = True
        Me.lblStart.Location = New System.Drawing.Point(28, 117)
        Me.lblStart.Margin = New System.Windows.Forms.Padding(3, 6, 3, 0)
        Me.lblStart.Name = "lblStart"
        Me.lblStart.Size = New System.Drawing.Size(51, 13)
        Me.lblStart.TabIndex = 2
        Me.lblStart.Text = "Start Day"
        '
        'lblEnd
        '
        Me.lblEnd.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblEnd.AutoSize = True
        Me.lblEnd.Location = New System.Drawing.Point(253, 117)
        Me.lblEnd.Margin = New System.Windows.Forms.Padding(3, 6, 3, 0)
        Me.lblEnd.Name = "lblEnd"
        Me.lblEnd.Size = New System.Drawing.Size(48, 13)
        Me.lblEnd.TabIndex = 3
        Me.lblEnd.Text = "End Day"
        '
        'txtName
        '
        Me.tlpSelected.SetColumnSpan(Me.txtName, 3)
        Me.txtName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtName.Location = New System.Drawing.Point(85, 3)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(364, 20)
        Me.txtName.TabIndex = 4
        '
        'txtDesc
        '
        Me.tlpSelected.SetColumnSpan(Me.txtDesc, 3)
        Me.txtDesc.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtDesc.Location = New System.Drawing.Point(85, 33)
        Me.txtDesc.Multiline = True
        Me.txtDesc.Name = "txtDesc"
        Me.txtDesc.Size = New System.Drawing.Size(364, 75)
        Me.txtDesc.TabIndex = 5
        '
        'txtStart
        '
        Me.txtStart.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtStart.Location = New System.Drawing.Point(85, 114)
        Me.txtStart.Name = "txtStart"
        Me.txtStart.Size = New System.Drawing.Size(141, 20)
        Me.txtStart.TabIndex = 6
        '
        'txtEnd
        '
        Me.txtEnd.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtEnd.Location = New System.Drawing.Point(307, 114)
        Me.txtEnd.Name = "txtEnd"
        Me.txtEnd.Size = New System.Drawing.Size(142, 20)
        Me.txtEnd.TabIndex = 7
        '
        'grpComponents
        '
        Me.grpComponents.Controls.Add(Me.tlpZones)
        Me.grpComponents.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpComponents.Location = New System.Drawing.Point(20, 20)
        Me.grpComponents.Margin = New System.Windows.Forms.Padding(20)
        Me.grpComponents.Name = "grpComponents"
        Me.tlpStage3.SetRowSpan(Me.grpComponents, 2)
        Me.grpComponents.Size = New System.Drawing.Size(458, 667)
        Me.grpComponents.TabIndex = 1
        Me.grpComponents.TabStop = False
        Me.grpComponents.Text = "Unassigned Components"
        '
        'tlpZones
        '
        Me.tlpZones.ColumnCount = 1
        Me.tlpZones.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpZones.Controls.Add(Me.tvwComponents, 0, 1)
        Me.tlpZones.Controls.Add(Me.tsComponents, 0, 0)
        Me.tlpZones.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpZones.Location = New System.Drawing.Point(3, 16)
        Me.tlpZones.Name = "tlpZones"
        Me.tlpZones.RowCount = 2
        Me.tlpZones.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.tlpZones.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpZones.Size = New System.Drawing.Size(452, 648)
        Me.tlpZones.TabIndex = 0
        '
        'tvwComponents
        '
        Me.tvwComponents.AllowDrop = True
        Me.tvwComponents.BackColor = System.Drawing.SystemColors.Window
        Me.tvwComponents.Columns.Add(Me.tcComps)
        Me.tvwComponents.DefaultToolTipProvider = Nothing
        Me.tvwComponents.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvwComponents.DragDropMarkColor = System.Drawing.Color.Black
        Me.tvwComponents.FullRowSelect = True
        Me.tvwComponents.LineColor = System.Drawing.SystemColors.ControlDark
        Me.tvwComponents.Location = New System.Drawing.Point(3, 28)
        Me.tvwComponents.Model = Nothing
        Me.tvwComponents.Name = "tvwComponents"
        Me.tvwComponents.NodeControls.Add(Me.nodZonIcon)
        Me.tvwComponents.NodeControls.Add(Me.nodZonText)
        Me.tvwComponents.SelectedNode = Nothing
        Me.tvwComponents.SelectionMode = EDSL.Controls.Tree.TreeSelectionMode.Multi
        Me.tvwComponents.Size = New System.Drawing.Size(446, 617)
        Me.tvwComponents.TabIndex = 0
        Me.tvwComponents.Text = "Unassigned Components"
        Me.tvwComponents.UseColumns = True
        '
        'tcComps
        '
        Me.tcComps.Header = "Components"
        Me.tcComps.Sortable = True
        Me.tcComps.SortOrder = System.Windows.Forms.SortOrder.None
        Me.tcComps.TooltipText = Nothing
        Me.tcComps.Width = 500
        '
        'nodZonIcon
        '
        Me.nodZonIcon.DataPropertyName = "Image"
        Me.nodZonIcon.LeftMargin = 1
        Me.nodZonIcon.ParentColumn = Me.tcComps
        '
        'nodZonText
        '
        Me.nodZonText.DataPropertyName = "Name"
        Me.nodZonText.EditEnabled = False
        Me.nodZonText.IncrementalSearchEnabled = True
        Me.nodZonText.LeftMargin = 3
        Me.nodZonText.ParentColumn = Me.tcComps
        Me.nodZonText.Trimming = System.Drawing.StringTrimming.EllipsisCharacter
        '
        'tsComponents
        '
        Me.tsComponents.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsComponents.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnExpandComps, Me.btnCollapseComps, Me.stSepZones2, Me.btnRefreshComps, Me.combFilter})
        Me.tsComponents.Location = New System.Drawing.Point(0, 0)
        Me.tsComponents.Name = "tsComponents"
        Me.tsComponents.Size = New System.Drawing.Size(452, 25)
        Me.tsComponents.TabIndex = 1
        Me.tsComponents.Text = "ToolStrip1"
        '
        'btnExpandComps
        '
        Me.btnExpandComps.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnExpandComps.Image = CType(resources.GetObject("btnExpandComps.Image"), System.Drawing.Image)
        Me.btnExpandComps.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnExpandComps.Name = "btnExpandComps"
        Me.btnExpandComps.Size = New System.Drawing.Size(23, 22)
        Me.btnExpandComps.Text = "Expand"
        '
        'btnCollapseComps
        '
        Me.btnCollapseComps.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnCollapseComps.Image = CType(resources.GetObject("btnCollapseComps.Image"), System.Drawing.Image)
        Me.btnCollapseComps.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnCollapseComps.Name = "btnCollapseComps"
        Me.btnCollapseComps.Size = New System.Drawing.Size(23, 22)
        Me.btnCollapseComps.Text = "Collapse"
        '
        'stSepZones2
        '
        Me.stSepZones2.Name = "stSepZones2"
        Me.stSepZones2.Size = New System.Drawing.Size(6, 25)
        '
        'btnRefreshComps
        '
        Me.btnRefreshComps.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnRefreshComps.Image = CType(resources.GetObject("btnRefreshComps.Image"), System.Drawing.Image)
        Me.btnRefreshComps.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnRefreshComps.Name = "btnRefreshComps"
        Me.btnRefreshComps.Size = New System.Drawing.Size(23, 22)
        Me.btnRefreshComps.Text = "Refresh"
        '
        'combFilter
        '
        Me.combFilter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.combFilter.Name = "combFilter"
        Me.combFilter.Size = New System.Drawing.Size(121, 25)
        '
        'grpCircuits
        '
        Me.grpCircuits.Controls.Add(Me.tlpSystems)
        Me.grpCircuits.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpCircuits.Location = New System.Drawing.Point(518, 20)
        Me.grpCircuits.Margin = New System.Windows.Forms.Padding(20)
        Me.grpCircuits.Name = "grpCircuits"
        Me.grpCircuits.Size = New System.Drawing.Size(458, 467)
        Me.grpCircuits.TabIndex = 2
        Me.grpCircuits.TabStop = False
        Me.grpCircuits.Text = "Design Conditions"
        '
        'tlpSystems
        '
        Me.tlpSystems.ColumnCount = 1
        Me.tlpSystems.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpSystems.Controls.Add(Me.tsCircuits, 0, 0)
        Me.tlpSystems.Controls.Add(Me.tvwCircuits, 0, 1)
        Me.tlpSystems.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpSystems.Location = New System.Drawing.Point(3, 16)
        Me.tlpSystems.Name = "tlpSystems"
        Me.tlpSystems.RowCount = 2
        Me.tlpSystems.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.tlpSystems.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpSystems.Size = New System.Drawing.Size(452, 448)
        Me.tlpSystems.TabIndex = 0
        '
        'tsCircuits
        '
        Me.tsCircuits.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsCircuits.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnNewCirc, Me.btnRemCirc, Me.stSepSys, Me.btnCircExpand, Me.btnCircCollapse, Me.stSepSys2, Me.btnCircRefresh})
        Me.tsCircuits.Location = New System.Drawing.Point(0, 0)
        Me.tsCircuits.Name = "tsCircuits"
        Me.tsCircuits.Size = New System.Drawing.Size(452, 25)
        Me.tsCircuits.TabIndex = 0
        Me.tsCircuits.Text = "ToolStrip2"
        '
        'btnNewCirc
        '
        Me.btnNewCirc.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnNewCirc.Image = CType(resources.GetObject("btnNewCirc.Image"), System.Drawing.Image)
        Me.btnNewCirc.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnNewCirc.Name = "btnNewCirc"
        Me.btnNewCirc.Size = New System.Drawing.Size(23, 22)
        Me.btnNewCirc.ToolTipText = "Add a Design Condition"
        '
        'btnRemCirc
        '
        Me.btnRemCirc.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnRemCirc.Image = CType(resources.GetObject("btnRemCirc.Image"), System.Drawing.Image)
        Me.btnRemCirc.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnRemCirc.Name = "btnRemCirc"
        Me.btnRemCirc.Size = New System.Drawing.Size(23, 22)
        Me.btnRemCirc.Text = "ToolStripButton2"
        Me.btnRemCirc.ToolTipText = "Remove Design Condition"
        '
        'stSepSys
        '
        Me.stSepSys.Name = "stSepSys"
        Me.stSepSys.Size = New System.Drawing.Size(6, 25)
        '
        'btnCircExpand
        '
        Me.btnCircExpand.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnCircExpand.Image = CType(resources.GetObject("btnCircExpand.Image"), System.Drawing.Image)
        Me.btnCircExpand.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnCircExpand.Name = "btnCircExpand"
        Me.btnCircExpand.Size = New System.Drawing.Size(23, 22)
        Me.btnCircExpand.Text = "ToolStripButton3"
        Me.btnCircExpand.ToolTipText = "Expand"
        '
        'btnCircCollapse
        '
        Me.btnCircCollapse.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnCircCollapse.Image = CType(resources.GetObject("btnCircCollapse.Image"), System.Drawing.Image)
        Me.btnCircCollapse.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnCircCollapse.Name = "btnCircCollapse"
        Me.btnCircCollapse.Size = New System.Drawing.Size(23, 22)
        Me.btnCircCollapse.Text = "ToolStripButton4"
        Me.btnCircCollapse.ToolTipText = "Collapse"
        '
        'stSepSys2
        '
        Me.stSepSys2.Name = "stSepSys2"
        Me.stSepSys2.Size = New System.Drawing.Size(6, 25)
        '
        'btnCircRefresh
        '
        Me.btnCircRefresh.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnCircRefresh.Image = CType(resources.GetObject("btnCircRefresh.Image"), System.Drawing.Image)
        Me.btnCircRefresh.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnCircRefresh.Name = "btnCircRefresh"
        Me.btnCircRefresh.Size = New System.Drawing.Size(23, 22)
        Me.btnCircRefresh.Text = "ToolStripButton5"
        Me.btnCircRefresh.ToolTipText = "Refresh"
        '
        'tvwCircuits
        '
        Me.tvwCircuits.AllowDrop = True
        Me.tvwCircuits.BackColor = System.Drawing.SystemColors.Window
        Me.tvwCircuits.Columns.Add(Me.tcCircName)
        Me.tvwCircuits.Columns.Add(Me.tcCircType)
        Me.tvwCircuits.DefaultToolTipProvider = Nothing
        Me.tvwCircuits.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvwCircuits.DragDropMarkColor = System.Drawing.Color.Black
        Me.tvwCircuits.LineColor = System.Drawing.SystemColors.ControlDark
        Me.tvwCircuits.Location = New System.Drawing.Point(3, 28)
        Me.tvwCircuits.Model = Nothing
        Me.tvwCircuits.Name = "tvwCircuits"
        Me.tvwCircuits.NodeControls.Add(Me.nodIcon)
        Me.tvwCircuits.NodeControls.Add(Me.nodName)
        Me.tvwCircuits.NodeControls.Add(Me.nodDCType)
        Me.tvwCircuits.SelectedNode = Nothing
        Me.tvwCircuits.SelectionMode = EDSL.Controls.Tree.TreeSelectionMode.Multi
        Me.tvwCircuits.Size = New System.Drawing.Size(446, 417)
        Me.tvwCircuits.TabIndex = 1
        Me.tvwCircuits.Text = "Systems"
        Me.tvwCircuits.UseColumns = True
        '
        'tcCircName
        '
        Me.tcCircName.Header = "Condition Name"
        Me.tcCircName.Sortable = True
        Me.tcCircName.SortOrder = System.Windows.Forms.SortOrder.None
        Me.tcCircName.TooltipText = Nothing
        Me.tcCircName.Width = 300
        '
        'tcCircType
        '
        Me.tcCircType.Header = "Type"
        Me.tcCircType.Sortable = True
        Me.tcCircType.SortOrder = System.Windows.Forms.SortOrder.None
        Me.tcCircType.TooltipText = Nothing
        Me.tcCircType.Width = 150
        '
        'nodIcon
        '
        Me.nodIcon.DataPropertyName = "Image"
        Me.nodIcon.LeftMargin = 1
        Me.nodIcon.ParentColumn = Me.tcCircName
        '
        'nodName
        '
        Me.nodName.DataPropertyName = "Text"
        Me.nodName.EditEnabled = False
        Me.nodName.IncrementalSearchEnabled = True
        Me.nodName.LeftMargin = 3
        Me.nodName.ParentColumn = Me.tcCircName
        '
        'nodDCType
        '
        Me.nodDCType.DataPropertyName = "Type"
        Me.nodDCType.EditEnabled = False
        Me.nodDCType.IncrementalSearchEnabled = True
        Me.nodDCType.LeftMargin = 3
        Me.nodDCType.ParentColumn = Me.tcCircType
        '
        'nodCircIcon
        '
        Me.nodCircIcon.DataPropertyName = "Image"
        Me.nodCircIcon.LeftMargin = 1
        Me.nodCircIcon.ParentColumn = Me.tcCircName
        '
        'nodCircName
        '
        Me.nodCircName.DataPropertyName = "Name"
        Me.nodCircName.EditEnabled = False
        Me.nodCircName.IncrementalSearchEnabled = True
        Me.nodCircName.LeftMargin = 3
        Me.nodCircName.ParentColumn = Me.tcCircName
        Me.nodCircName.Trimming = System.Drawing.StringTrimming.EllipsisCharacter
        '
        'nodCO2
        '
        Me.nodCO2.DataPropertyName = "CO2Factor"
        Me.nodCO2.EditOnClick = True
        Me.nodCO2.IncrementalSearchEnabled = True
        Me.nodCO2.LeftMargin = 3
        Me.nodCO2.ParentColumn = Nothing
        '
        'nodType
        '
        Me.nodType.DataPropertyName = "Type"
        Me.nodType.EditEnabled = False
        Me.nodType.IncrementalSearchEnabled = True
        Me.nodType.LeftMargin = 3
        Me.nodType.ParentColumn = Me.tcCircType
        '
        'imgs
        '
        Me.imgs.ImageStream = CType(resources.GetObject("imgs.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgs.TransparentColor = System.Drawing.Color.Transparent
        Me.imgs.Images.SetKeyName(0, "system")
        Me.imgs.Images.SetKeyName(1, "zone")
        Me.imgs.Images.SetKeyName(2, "fuelsrc")
        Me.imgs.Images.SetKeyName(3, "pump")
        Me.imgs.Images.SetKeyName(4, "elec")
        Me.imgs.Images.SetKeyName(5, "dc")
        Me.imgs.Images.SetKeyName(6, "grp")
        Me.imgs.Images.SetKeyName(7, "chp")
        Me.imgs.Images.SetKeyName(8, "cc")
        Me.imgs.Images.SetKeyName(9, "hc")
        Me.imgs.Images.SetKeyName(10, "zh")
        Me.imgs.Images.SetKeyName(11, "blr")
        Me.imgs.Images.SetKeyName(12, "chlr")
        Me.imgs.Images.SetKeyName(13, "dx")
        Me.imgs.Images.SetKeyName(14, "wshp")
        Me.imgs.Images.SetKeyName(15, "ashp")
        Me.imgs.Images.SetKeyName(16, "dryc")
        '
        'pnlStageDesignConds
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tlpStage3)
        Me.Name = "pnlStageDesignConds"
        Me.Size = New System.Drawing.Size(996, 707)
        Me.tlpStage3.ResumeLayout(False)
        Me.grpSelected.ResumeLayout(False)
        Me.tlpSelected.ResumeLayout(False)
        Me.tlpSelected.PerformLayout()
        Me.grpComponents.ResumeLayout(False)
        Me.tlpZones.ResumeLayout(False)
        Me.tlpZones.PerformLayout()
        Me.tsComponents.ResumeLayout(False)
        Me.tsComponents.PerformLayout()
        Me.grpCircuits.ResumeLayout(False)
        Me.tlpSystems.ResumeLayout(False)
        Me.tlpSystems.PerformLayout()
        Me.tsCircuits.ResumeLayout(False)
        Me.tsCircuits.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tvwComponents As EDSL.Controls.Tree.TreeViewAdv
    Friend WithEvents tlpStage3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents grpComponents As System.Windows.Forms.GroupBox
    Friend WithEvents tlpZones As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tsComponents As System.Windows.Forms.ToolStrip
    Friend WithEvents btnExpandComps As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnCollapseComps As System.Windows.Forms.ToolStripButton
    Friend WithEvents grpCircuits As System.Windows.Forms.GroupBox
    Friend WithEvents tlpSystems As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tsCircuits As System.Windows.Forms.ToolStrip
    Friend WithEvents tvwCircuits As EDSL.Controls.Tree.TreeViewAdv
    Friend WithEvents tcComps As EDSL.Controls.Tree.TreeColumn
    Friend WithEvents nodZonIcon As EDSL.Controls.Tree.NodeControls.NodeIcon
    Friend WithEvents nodZonText As EDSL.Controls.Tree.NodeControls.NodeTextBox
    Friend WithEvents tcCircName As EDSL.Controls.Tree.TreeColumn
    Friend WithEvents tcCircType As EDSL.Controls.Tree.TreeColumn
    Friend WithEvents nodCircIcon As EDSL.Controls.Tree.NodeControls.NodeIcon
    Friend WithEvents nodCircName As EDSL.Controls.Tree.NodeControls.NodeTextBox
    Friend WithEvents imgs As System.Windows.Forms.ImageList
    Friend WithEvents stSepZones2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnRefreshComps As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnNewCirc As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnRemCirc As System.Windows.Forms.ToolStripButton
    Friend WithEvents stSepSys As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnCircExpand As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnCircCollapse As System.Windows.Forms.ToolStripButton
    Friend WithEvents stSepSys2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnCircRefresh As System.Windows.Forms.ToolStripButton
    Friend WithEvents nodCO2 As EDSL.Controls.Tree.NodeControls.NodeTextBox
    Friend WithEvents nodType As EDSL.Controls.Tree.NodeControls.NodeTextBox
    Friend WithEvents grpSelected As System.Windows.Forms.GroupBox
    Friend WithEvents tlpSelected As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents lblDesc As System.Windows.Forms.Label
    Friend WithEvents lblStart As System.Windows.Forms.Label
    Friend WithEvents lblEnd As System.Windows.Forms.Label
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents txtDesc As System.Windows.Forms.TextBox
    Friend WithEvents txtStart As System.Windows.Forms.TextBox
    Friend WithEvents txtEnd As System.Windows.Forms.TextBox
    Friend WithEvents nodIcon As EDSL.Controls.Tree.NodeControls.NodeIcon
    Friend WithEvents nodName As EDSL.Controls.Tree.NodeControls.NodeTextBox
    Friend WithEvents nodDCType As EDSL.Controls.Tree.NodeControls.NodeTextBox
    Friend WithEvents combFilter As System.Windows.Forms.ToolStripComboBox
End Class
