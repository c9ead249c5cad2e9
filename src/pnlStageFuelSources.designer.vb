<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<System.Runtime.InteropServices.ComVisible(False)> _
Partial Class pnlStageFuelSources
    Inherits TPDx.pnlBase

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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(pnlStageFuelSources))
        Me.tlpStage3 = New System.Windows.Forms.TableLayoutPanel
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
        Me.tcCO2 = New EDSL.Controls.Tree.TreeColumn
        Me.mnuCircuits = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.BiomassToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.BiogasToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.WasteHeatToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.NaturalGasToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DualFuelAppliancesMineralWoodToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.LPGToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.FuelOilToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AnthraciteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ManufacturedSmokelessFuelincCokeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CoalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.GridSuppliedElectricityToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.GridDisplacedElectricityToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DistrictHeatingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CustomToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.UnassignToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.btnRemoveSystem = New System.Windows.Forms.ToolStripMenuItem
        Me.nodCircIcon = New EDSL.Controls.Tree.NodeControls.NodeIcon
        Me.nodCircName = New EDSL.Controls.Tree.NodeControls.NodeTextBox
        Me.nodCO2 = New EDSL.Controls.Tree.NodeControls.NodeTextBox
        Me.nodType = New EDSL.Controls.Tree.NodeControls.NodeTextBox
        Me.imgs = New System.Windows.Forms.ImageList(Me.components)
        Me.mnuCustom = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.RemoveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.tlpStage3.SuspendLayout()
        Me.grpComponents.SuspendLayout()
        Me.tlpZones.SuspendLayout()
        Me.tsComponents.SuspendLayout()
        Me.grpCircuits.SuspendLayout()
        Me.tlpSystems.SuspendLayout()
        Me.tsCircuits.SuspendLayout()
        Me.mnuCircuits.SuspendLayout()
        Me.mnuCustom.SuspendLayout()
        Me.SuspendLayout()
        '
        'tlpStage3
        '
        Me.tlpStage3.ColumnCount = 2
        Me.tlpStage3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpStage3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpStage3.Controls.Add(Me.grpComponents, 0, 0)
        Me.tlpStage3.Controls.Add(Me.grpCircuits, 1, 0)
        Me.tlpStage3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpStage3.Location = New System.Drawing.Point(0, 0)
        Me.tlpStage3.Name = "tlpStage3"
        Me.tlpStage3.RowCount = 1
        Me.tlpStage3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpStage3.Size = New System.Drawing.Size(996, 707)
        Me.tlpStage3.TabIndex = 1
        '
        'grpComponents
        '
        Me.grpComponents.Controls.Add(Me.tlpZones)
        Me.grpComponents.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpComponents.Location = New System.Drawing.Point(20, 20)
        Me.grpComponents.Margin = New System.Windows.Forms.Padding(20)
        Me.grpComponents.Name = "grpComponents"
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
        Me.tcComps.Width = 200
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
        Me.tsComponents.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnExpandComps, Me.btnCollapseComps, Me.stSepZones2, Me.btnRefreshComps})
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
        'grpCircuits
        '
        Me.grpCircuits.Controls.Add(Me.tlpSystems)
        Me.grpCircuits.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpCircuits.Location = New System.Drawing.Point(518, 20)
        Me.grpCircuits.Margin = New System.Windows.Forms.Padding(20)
        Me.grpCircuits.Name = "grpCircuits"
        Me.grpCircuits.Size = New System.Drawing.Size(458, 667)
        Me.grpCircuits.TabIndex = 2
        Me.grpCircuits.TabStop = False
        Me.grpCircuits.Text = "Fuel Sources"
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
        Me.tlpSystems.Size = New System.Drawing.Size(452, 648)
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
        Me.btnNewCirc.ToolTipText = "Add a Fuel Source"
        '
        'btnRemCirc
        '
        Me.btnRemCirc.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnRemCirc.Image = CType(resources.GetObject("btnRemCirc.Image"), System.Drawing.Image)
        Me.btnRemCirc.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnRemCirc.Name = "btnRemCirc"
        Me.btnRemCirc.Size = New System.Drawing.Size(23, 22)
        Me.btnRemCirc.Text = "ToolStripButton2"
        Me.btnRemCirc.ToolTipText = "Remove Fuel Source"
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
        Me.tvwCircuits.Columns.Add(Me.tcCO2)
        Me.tvwCircuits.ContextMenuStrip = Me.mnuCircuits
        Me.tvwCircuits.DefaultToolTipProvider = Nothing
        Me.tvwCircuits.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvwCircuits.DragDropMarkColor = System.Drawing.Color.Black
        Me.tvwCircuits.LineColor = System.Drawing.SystemColors.ControlDark
        Me.tvwCircuits.Location = New System.Drawing.Point(3, 28)
        Me.tvwCircuits.Model = Nothing
        Me.tvwCircuits.Name = "tvwCircuits"
        Me.tvwCircuits.NodeControls.Add(Me.nodCircIcon)
        Me.tvwCircuits.NodeControls.Add(Me.nodCircName)
        Me.tvwCircuits.NodeControls.Add(Me.nodCO2)
        Me.tvwCircuits.NodeControls.Add(Me.nodType)
        Me.tvwCircuits.SelectedNode = Nothing
        Me.tvwCircuits.SelectionMode = EDSL.Controls.Tree.TreeSelectionMode.Multi
        Me.tvwCircuits.Size = New System.Drawing.Size(446, 617)
        Me.tvwCircuits.TabIndex = 1
        Me.tvwCircuits.Text = "Systems"
        Me.tvwCircuits.UseColumns = True
        '
        'tcCircName
        '
        Me.tcCircName.Header = "Source Name"
        Me.tcCircName.Sortable = True
        Me.tcCircName.SortOrder = System.Windows.Forms.SortOrder.None
        Me.tcCircName.TooltipText = Nothing
        Me.tcCircName.Width = 250
        '
        'tcCircType
        '
        Me.tcCircType.Header = "Type"
        Me.tcCircType.Sortable = True
        Me.tcCircType.SortOrder = System.Windows.Forms.SortOrder.None
        Me.tcCircType.TooltipText = Nothing
        Me.tcCircType.Width = 100
        '
        'tcCO2
        '
        Me.tcCO2.Header = "CO2 Factor (kg/kWh)"
        Me.tcCO2.SortOrder = System.Windows.Forms.SortOrder.None
        Me.tcCO2.TooltipText = Nothing
        Me.tcCO2.Width = 75
        '
        'mnuCircuits
        '
        Me.mnuCircuits.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BiomassToolStripMenuItem, Me.BiogasToolStripMenuItem, Me.WasteHeatToolStripMenuItem, Me.NaturalGasToolStripMenuItem, Me.DualFuelAppliancesMineralWoodToolStripMenuItem, Me.LPGToolStripMenuItem, Me.FuelOilToolStripMenuItem, Me.AnthraciteToolStripMenuItem, Me.ManufacturedSmokelessFuelincCokeToolStripMenuItem, Me.CoalToolStripMenuItem, Me.GridSuppliedElectricityToolStripMenuItem, Me.GridDisplacedElectricityToolStripMenuItem, Me.DistrictHeatingToolStripMenuItem, Me.CustomToolStripMenuItem, Me.UnassignToolStripMenuItem, Me.ToolStripSeparator1, Me.btnRemoveSystem})
        Me.mnuCircuits.Name = "mnuSystems"
        Me.mnuCircuits.Size = New System.Drawing.Size(292, 362)
        '
        'BiomassToolStripMenuItem
        '
        Me.BiomassToolStripMenuItem.Name = "BiomassToolStripMenuItem"
        Me.BiomassToolStripMenuItem.Size = New System.Drawing.Size(291, 22)
        Me.BiomassToolStripMenuItem.Text = "Biomass"
        '
        'BiogasToolStripMenuItem
        '
        Me.BiogasToolStripMenuItem.Name = "BiogasToolStripMenuItem"
        Me.BiogasToolStripMenuItem.Size = New System.Drawing.Size(291, 22)
        Me.BiogasToolStripMenuItem.Text = "Biogas"
        '
        'WasteHeatToolStripMenuItem
        '
        Me.WasteHeatToolStripMenuItem.Name = "WasteHeatToolStripMenuItem"
        Me.WasteHeatToolStripMenuItem.Size = New System.Drawing.Size(291, 22)
        Me.WasteHeatToolStripMenuItem.Text = "Waste Heat"
        '
        'NaturalGasToolStripMenuItem
        '
        Me.NaturalGasToolStripMenuItem.Name = "NaturalGasToolStripMenuItem"
        Me.NaturalGasToolStripMenuItem.Size = New System.Drawing.Size(291, 22)
        Me.NaturalGasToolStripMenuItem.Text = "Natural Gas"
        '
        'DualFuelAppliancesMineralWoodToolStripMenuItem
        '
        Me.DualFuelAppliancesMineralWoodToolStripMenuItem.Name = "DualFuelAppliancesMineralWoodToolStripMenuItem"
        Me.DualFuelAppliancesMineralWoodToolStripMenuItem.Size = New System.Drawing.Size(291, 22)
        Me.DualFuelAppliancesMineralWoodToolStripMenuItem.Text = "Dual Fuel Appliances (Mineral + Wood)"
        '
        'LPGToolStripMenuItem
        '
        Me.LPGToolStripMenuItem.Name = "LPGToolStripMenuItem"
        Me.LPGToolStripMenuItem.Size = New System.Drawing.Size(291, 22)
        Me.LPGToolStripMenuItem.Text = "LPG"
        '
        'FuelOilToolStripMenuItem
        '
        Me.FuelOilToolStripMenuItem.Name = "FuelOilToolStripMenuItem"
        Me.FuelOilToolStripMenuItem.Size = New System.Drawing.Size(291, 22)
        Me.FuelOilToolStripMenuItem.Text = "Fuel Oil"
        '
        'AnthraciteToolStripMenuItem
        '
        Me.AnthraciteToolStripMenuItem.Name = "AnthraciteToolStripMenuItem"
        Me.AnthraciteToolStripMenuItem.Size = New System.Drawing.Size(291, 22)
        Me.AnthraciteToolStripMenuItem.Text = "Anthracite"
        '
        'ManufacturedSmokelessFuelincCokeToolStripMenuItem
        '
        Me.ManufacturedSmokelessFuelincCokeToolStripMenuItem.Name = "ManufacturedSmokelessFuelincCokeToolStripMenuItem"
        Me.ManufacturedSmokelessFuelincCokeToolStripMenuItem.Size = New System.Drawing.Size(291, 22)
        Me.ManufacturedSmokelessFuelincCokeToolStripMenuItem.Text = "Manufactured smokeless Fuel (inc. Coke)"
        '
        'CoalToolStripMenuItem
        '
        Me.CoalToolStripMenuItem.Name = "CoalToolStripMenuItem"
        Me.CoalToolStripMenuItem.Size = New System.Drawing.Size(291, 22)
        Me.CoalToolStripMenuItem.Text = "Coal"
        '
        'GridSuppliedElectricityToolStripMenuItem
        '
        Me.GridSuppliedElectricityToolStripMenuItem.Name = "GridSuppliedElectricityToolStripMenuItem"
        Me.GridSuppliedElectricityToolStripMenuItem.Size = New System.Drawing.Size(291, 22)
        Me.GridSuppliedElectricityToolStripMenuItem.Text = "Grid supplied electricity"
        '
        'GridDisplacedElectricityToolStripMenuItem
        '
        Me.GridDisplacedElectricityToolStripMenuItem.Name = "GridDisplacedElectricityToolStripMenuItem"
        Me.GridDisplacedElectricityToolStripMenuItem.Size = New System.Drawing.Size(291, 22)
        Me.GridDisplacedElectricityToolStripMenuItem.Text = "Grid displaced electricity"
        Me.GridDisplacedElectricityToolStripMenuItem.Visible = False
        '
        'DistrictHeatingToolStripMenuItem
        '
        Me.DistrictHeatingToolStripMenuItem.Name = "DistrictHeatingToolStripMenuItem"
        Me.DistrictHeatingToolStripMenuItem.Size = New System.Drawing.Size(291, 22)
        Me.DistrictHeatingToolStripMenuItem.Text = "District Heating"
        '
        'CustomToolStripMenuItem
        '
        Me.CustomToolStripMenuItem.Name = "CustomToolStripMenuItem"
        Me.CustomToolStripMenuItem.Size = New System.Drawing.Size(291, 22)
        Me.CustomToolStripMenuItem.Text = "Custom"
        '
        'UnassignToolStripMenuItem
        '
        Me.UnassignToolStripMenuItem.Name = "UnassignToolStripMenuItem"
        Me.UnassignToolStripMenuItem.Size = New System.Drawing.Size(291, 22)
        Me.UnassignToolStripMenuItem.Text = "Unassign"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(288, 6)
        '
        'btnRemoveSystem
        '
        Me.btnRemoveSystem.Name = "btnRemoveSystem"
        Me.btnRemoveSystem.Size = New System.Drawing.Size(291, 22)
        Me.btnRemoveSystem.Text = "Remove"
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
        Me.nodCO2.ParentColumn = Me.tcCO2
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
        Me.imgs.Images.SetKeyName(5, "blr")
        Me.imgs.Images.SetKeyName(6, "chlr")
        Me.imgs.Images.SetKeyName(7, "wshp")
        Me.imgs.Images.SetKeyName(8, "ashp")
        Me.imgs.Images.SetKeyName(9, "ct")
        Me.imgs.Images.SetKeyName(10, "dc")
        '
        'mnuCustom
        '
        Me.mnuCustom.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripSeparator2, Me.RemoveToolStripMenuItem})
        Me.mnuCustom.Name = "mnuCustom"
        Me.mnuCustom.Size = New System.Drawing.Size(118, 32)
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(114, 6)
        '
        'RemoveToolStripMenuItem
        '
        Me.RemoveToolStripMenuItem.Name = "RemoveToolStripMenuItem"
        Me.RemoveToolStripMenuItem.Size = New System.Drawing.Size(117, 22)
        Me.RemoveToolStripMenuItem.Text = "Remove"
        '
        'pnlStageFuelSources
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tlpStage3)
        Me.Name = "pnlStageFuelSources"
        Me.Size = New System.Drawing.Size(996, 707)
        Me.tlpStage3.ResumeLayout(False)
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
        Me.mnuCircuits.ResumeLayout(False)
        Me.mnuCustom.ResumeLayout(False)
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
    Friend WithEvents mnuCircuits As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents btnRemoveSystem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents BiomassToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BiogasToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WasteHeatToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NaturalGasToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DualFuelAppliancesMineralWoodToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LPGToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FuelOilToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AnthraciteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ManufacturedSmokelessFuelincCokeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CoalToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GridSuppliedElectricityToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GridDisplacedElectricityToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CustomToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UnassignToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tcCO2 As EDSL.Controls.Tree.TreeColumn
    Friend WithEvents nodCO2 As EDSL.Controls.Tree.NodeControls.NodeTextBox
    Friend WithEvents nodType As EDSL.Controls.Tree.NodeControls.NodeTextBox
    Friend WithEvents DistrictHeatingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCustom As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents RemoveToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
