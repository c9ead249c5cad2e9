<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated(), _
Global.System.Runtime.InteropServices.ComVisible(False)> _
Partial Class pnlStageHeatCircs
    Inherits pnlBase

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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(pnlStageHeatCircs))
        Me.tlpStage3 = New System.Windows.Forms.TableLayoutPanel
        Me.grpComponents = New System.Windows.Forms.GroupBox
        Me.tlpZones = New System.Windows.Forms.TableLayoutPanel
        Me.tvwComponents = New EDSL.Controls.Tree.TreeViewAdv
        Me.tcComps = New EDSL.Controls.Tree.TreeColumn
        Me.tcCompDetails = New EDSL.Controls.Tree.TreeColumn
        Me.nodZonIcon = New EDSL.Controls.Tree.NodeControls.NodeIcon
        Me.nodZonText = New EDSL.Controls.Tree.NodeControls.NodeTextBox
        Me.nodZonDet = New EDSL.Controls.Tree.NodeControls.NodeTextBox
        Me.tsComponents = New System.Windows.Forms.ToolStrip
        Me.btnExpandComps = New System.Windows.Forms.ToolStripButton
        Me.btnCollapseComps = New System.Windows.Forms.ToolStripButton
        Me.stSepZones2 = New System.Windows.Forms.ToolStripSeparator
        Me.btnRefreshComps = New System.Windows.Forms.ToolStripButton
        Me.grpCircuits = New System.Windows.Forms.GroupBox
        Me.tlpSystems = New System.Windows.Forms.TableLayoutPanel
        Me.tsCircuits = New System.Windows.Forms.ToolStrip
        Me.ToolStripDropDownButton1 = New System.Windows.Forms.ToolStripDropDownButton
        Me.WaterCircuitsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.SingleBoilerToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.CombinationCircuitsGoHereToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.BoilerHeatingDHWSHWWithTankToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.BoilerHeatingDHWSHWWithTwoTanksToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CHPHeatingDHWBackupBoilersToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TriGenerationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.RefrigerantCircuitsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.BasicRefrigerantCircuitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.HeatPumpCoolingTowersToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.HeatPumpDryCoolersToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.GroundSourceHeatPumpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.HeatPumpSlinkyCoilToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.btnRemCirc = New System.Windows.Forms.ToolStripButton
        Me.stSepSys = New System.Windows.Forms.ToolStripSeparator
        Me.btnCircExpand = New System.Windows.Forms.ToolStripButton
        Me.btnCircCollapse = New System.Windows.Forms.ToolStripButton
        Me.stSepSys2 = New System.Windows.Forms.ToolStripSeparator
        Me.btnCircRefresh = New System.Windows.Forms.ToolStripButton
        Me.tvwCircuits = New EDSL.Controls.Tree.TreeViewAdv
        Me.tcCircName = New EDSL.Controls.Tree.TreeColumn
        Me.tcDetails = New EDSL.Controls.Tree.TreeColumn
        Me.mnuCircuits = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AddCircuitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.HeatingCircuitsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.SingleBoilerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CombinationCircuitsGoHereToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.BoilerHeatingDHWSHWWithTankToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.BoilerHeatingDHWWithTankToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CHPHeatingDHWBackupBoilersToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.TriGenerationToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
        Me.RefrigerantCircuitsToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator
        Me.BasicRefrigerantCircuitToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.HeatPumpCoolingTowersToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.HeatPumpDryCoolersToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.GroundSourceHeatPumpToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.HeatPumpSlinkyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.btnRemoveSystem = New System.Windows.Forms.ToolStripMenuItem
        Me.nodCircIcon = New EDSL.Controls.Tree.NodeControls.NodeIcon
        Me.nodCircName = New EDSL.Controls.Tree.NodeControls.NodeTextBox
        Me.nodDetails = New EDSL.Controls.Tree.NodeControls.NodeTextBox
        Me.imgs = New System.Windows.Forms.ImageList(Me.components)
        Me.spltStg3 = New System.Windows.Forms.SplitContainer
        Me.spltCirc = New System.Windows.Forms.SplitContainer
        Me.circPanel = New TPDx.SystemPanel
        Me.pgCircuit = New System.Windows.Forms.PropertyGrid
        Me.tlpStage3.SuspendLayout()
        Me.grpComponents.SuspendLayout()
        Me.tlpZones.SuspendLayout()
        Me.tsComponents.SuspendLayout()
        Me.grpCircuits.SuspendLayout()
        Me.tlpSystems.SuspendLayout()
        Me.tsCircuits.SuspendLayout()
        Me.mnuCircuits.SuspendLayout()
        Me.spltStg3.Panel1.SuspendLayout()
        Me.spltStg3.Panel2.SuspendLayout()
        Me.spltStg3.SuspendLayout()
        Me.spltCirc.Panel1.SuspendLayout()
        Me.spltCirc.Panel2.SuspendLayout()
        Me.spltCirc.SuspendLayout()
        CType(Me.circPanel, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.tlpStage3.Size = New System.Drawing.Size(996, 350)
        Me.tlpStage3.TabIndex = 1
        '
        'grpComponents
        '
        Me.grpComponents.Controls.Add(Me.tlpZones)
        Me.grpComponents.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpComponents.Location = New System.Drawing.Point(20, 20)
        Me.grpComponents.Margin = New System.Windows.Forms.Padding(20)
        Me.grpComponents.Name = "grpComponents"
        Me.grpComponents.Size = New System.Drawing.Size(458, 310)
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
        Me.tlpZones.Size = New System.Drawing.Size(452, 291)
        Me.tlpZones.TabIndex = 0
        '
        'tvwComponents
        '
        Me.tvwComponents.AllowDrop = True
        Me.tvwComponents.BackColor = System.Drawing.SystemColors.Window
        Me.tvwComponents.Columns.Add(Me.tcComps)
        Me.tvwComponents.Columns.Add(Me.tcCompDetails)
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
        Me.tvwComponents.NodeControls.Add(Me.nodZonDet)
        Me.tvwComponents.SelectedNode = Nothing
        Me.tvwComponents.SelectionMode = EDSL.Controls.Tree.TreeSelectionMode.Multi
        Me.tvwComponents.Size = New System.Drawing.Size(446, 260)
        Me.tvwComponents.TabIndex = 0
        Me.tvwComponents.Text = "Unassigned Zones"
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
        'tcCompDetails
        '
        Me.tcCompDetails.Header = "Details"
        Me.tcCompDetails.SortOrder = System.Windows.Forms.SortOrder.None
        Me.tcCompDetails.TooltipText = Nothing
        Me.tcCompDetails.Width = 200
        '
        'nodZonIcon
        '
        Me.nodZonIcon.DataPropertyName = "Image"
        Me.nodZonIcon.LeftMargin = 1
        Me.nodZonIcon.ParentColumn = Me.tcComps
        '
        'nodZonText
        '
        Me.nodZonText.DataPropertyName = "Text"
        Me.nodZonText.EditEnabled = False
        Me.nodZonText.IncrementalSearchEnabled = True
        Me.nodZonText.LeftMargin = 3
        Me.nodZonText.ParentColumn = Me.tcComps
        Me.nodZonText.Trimming = System.Drawing.StringTrimming.EllipsisCharacter
        '
        'nodZonDet
        '
        Me.nodZonDet.DataPropertyName = "Details"
        Me.nodZonDet.EditEnabled = False
        Me.nodZonDet.IncrementalSearchEnabled = True
        Me.nodZonDet.LeftMargin = 3
        Me.nodZonDet.ParentColumn = Me.tcCompDetails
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
        Me.grpCircuits.Size = New System.Drawing.Size(458, 310)
        Me.grpCircuits.TabIndex = 2
        Me.grpCircuits.TabStop = False
        Me.grpCircuits.Text = "Heating Circuits"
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
        Me.tlpSystems.Size = New System.Drawing.Size(452, 291)
        Me.tlpSystems.TabIndex = 0
        '
        'tsCircuits
        '
        Me.tsCircuits.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsCircuits.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripDropDownButton1, Me.btnRemCirc, Me.stSepSys, Me.btnCircExpand, Me.btnCircCollapse, Me.stSepSys2, Me.btnCircRefresh})
        Me.tsCircuits.Location = New System.Drawing.Point(0, 0)
        Me.tsCircuits.Name = "tsCircuits"
        Me.tsCircuits.Size = New System.Drawing.Size(452, 25)
        Me.tsCircuits.TabIndex = 0
        Me.tsCircuits.Text = "ToolStrip2"
        '
        'ToolStripDropDownButton1
        '
        Me.ToolStripDropDownButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripDropDownButton1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.WaterCircuitsToolStripMenuItem, Me.ToolStripSeparator2, Me.SingleBoilerToolStripMenuItem1, Me.CombinationCircuitsGoHereToolStripMenuItem, Me.BoilerHeatingDHWSHWWithTankToolStripMenuItem, Me.BoilerHeatingDHWSHWWithTwoTanksToolStripMenuItem, Me.CHPHeatingDHWBackupBoilersToolStripMenuItem, Me.TriGenerationToolStripMenuItem, Me.ToolStripSeparator3, Me.RefrigerantCircuitsToolStripMenuItem, Me.ToolStripSeparator4, Me.BasicRefrigerantCircuitToolStripMenuItem, Me.GroundSourceHeatPumpToolStripMenuItem, Me.HeatPumpSlinkyCoilToolStripMenuItem})
        Me.ToolStripDropDownButton1.Image = CType(resources.GetObject("ToolStripDropDownButton1.Image"), System.Drawing.Image)
        Me.ToolStripDropDownButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripDropDownButton1.Name = "ToolStripDropDownButton1"
        Me.ToolStripDropDownButton1.Size = New System.Drawing.Size(29, 22)
        Me.ToolStripDropDownButton1.Text = "Add Heating Circuit"
        '
        'WaterCircuitsToolStripMenuItem
        '
        Me.WaterCircuitsToolStripMenuItem.Enabled = False
        Me.WaterCircuitsToolStripMenuItem.Name = "WaterCircuitsToolStripMenuItem"
        Me.WaterCircuitsToolStripMenuItem.Size = New System.Drawing.Size(308, 22)
        Me.WaterCircuitsToolStripMenuItem.Text = "Hot Water Circuits"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(305, 6)
        '
        'SingleBoilerToolStripMenuItem1
        '
        Me.SingleBoilerToolStripMenuItem1.Name = "SingleBoilerToolStripMenuItem1"
        Me.SingleBoilerToolStripMenuItem1.Size = New System.Drawing.Size(308, 22)
        Me.SingleBoilerToolStripMenuItem1.Text = "Basic Heating Circuit"
        '
        'CombinationCircuitsGoHereToolStripMenuItem
        '
        Me.CombinationCircuitsGoHereToolStripMenuItem.Name = "CombinationCircuitsGoHereToolStripMenuItem"
        Me.CombinationCircuitsGoHereToolStripMenuItem.Size = New System.Drawing.Size(308, 22)
        Me.CombinationCircuitsGoHereToolStripMenuItem.Text = "Boiler Heating, DHW with Tank"
        '
        'BoilerHeatingDHWSHWWithTankToolStripMenuItem
        '
        Me.BoilerHeatingDHWSHWWithTankToolStripMenuItem.Name = "BoilerHeatingDHWSHWWithTankToolStripMenuItem"
        Me.BoilerHeatingDHWSHWWithTankToolStripMenuItem.Size = New System.Drawing.Size(308, 22)
        Me.BoilerHeatingDHWSHWWithTankToolStripMenuItem.Text = "Boiler Heating, DHW && SHW with Tank"
        '
        'BoilerHeatingDHWSHWWithTwoTanksToolStripMenuItem
        '
        Me.BoilerHeatingDHWSHWWithTwoTanksToolStripMenuItem.Name = "BoilerHeatingDHWSHWWithTwoTanksToolStripMenuItem"
        Me.BoilerHeatingDHWSHWWithTwoTanksToolStripMenuItem.Size = New System.Drawing.Size(308, 22)
        Me.BoilerHeatingDHWSHWWithTwoTanksToolStripMenuItem.Text = "Boiler Heating, DHW && SHW with two Tanks"
        '
        'CHPHeatingDHWBackupBoilersToolStripMenuItem
        '
        Me.CHPHeatingDHWBackupBoilersToolStripMenuItem.Name = "CHPHeatingDHWBackupBoilersToolStripMenuItem"
        Me.CHPHeatingDHWBackupBoilersToolStripMenuItem.Size = New System.Drawing.Size(308, 22)
        Me.CHPHeatingDHWBackupBoilersToolStripMenuItem.Text = "CHP Heating && DHW, Backup Boilers"
        '
        'TriGenerationToolStripMenuItem
        '
        Me.TriGenerationToolStripMenuItem.Name = "TriGenerationToolStripMenuItem"
        Me.TriGenerationToolStripMenuItem.Size = New System.Drawing.Size(308, 22)
        Me.TriGenerationToolStripMenuItem.Text = "Tri-Generation"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(305, 6)
        '
        'RefrigerantCircuitsToolStripMenuItem
        '
        Me.RefrigerantCircuitsToolStripMenuItem.Enabled = False
        Me.RefrigerantCircuitsToolStripMenuItem.Name = "RefrigerantCircuitsToolStripMenuItem"
        Me.RefrigerantCircuitsToolStripMenuItem.Size = New System.Drawing.Size(308, 22)
        Me.RefrigerantCircuitsToolStripMenuItem.Text = "Refrigerant Circuits"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(305, 6)
        '
        'BasicRefrigerantCircuitToolStripMenuItem
        '
        Me.BasicRefrigerantCircuitToolStripMenuItem.Name = "BasicRefrigerantCircuitToolStripMenuItem"
        Me.BasicRefrigerantCircuitToolStripMenuItem.Size = New System.Drawing.Size(308, 22)
        Me.BasicRefrigerantCircuitToolStripMenuItem.Text = "Air-Source Heat Pump"
        '
        'HeatPumpCoolingTowersToolStripMenuItem
        '
        Me.HeatPumpCoolingTowersToolStripMenuItem.Name = "HeatPumpCoolingTowersToolStripMenuItem"
        Me.HeatPumpCoolingTowersToolStripMenuItem.Size = New System.Drawing.Size(308, 22)
        Me.HeatPumpCoolingTowersToolStripMenuItem.Text = "Heat Pump, Cooling Tower(s)"
        '
        'HeatPumpDryCoolersToolStripMenuItem
        '
        Me.HeatPumpDryCoolersToolStripMenuItem.Name = "HeatPumpDryCoolersToolStripMenuItem"
        Me.HeatPumpDryCoolersToolStripMenuItem.Size = New System.Drawing.Size(308, 22)
        Me.HeatPumpDryCoolersToolStripMenuItem.Text = "Heat Pump, Dry Cooler(s)"
        '
        'GroundSourceHeatPumpToolStripMenuItem
        '
        Me.GroundSourceHeatPumpToolStripMenuItem.Name = "GroundSourceHeatPumpToolStripMenuItem"
        Me.GroundSourceHeatPumpToolStripMenuItem.Size = New System.Drawing.Size(308, 22)
        Me.GroundSourceHeatPumpToolStripMenuItem.Text = "Heat Pump with Vertical Borehole(s)"
        '
        'HeatPumpSlinkyCoilToolStripMenuItem
        '
        Me.HeatPumpSlinkyCoilToolStripMenuItem.Name = "HeatPumpSlinkyCoilToolStripMenuItem"
        Me.HeatPumpSlinkyCoilToolStripMenuItem.Size = New System.Drawing.Size(308, 22)
        Me.HeatPumpSlinkyCoilToolStripMenuItem.Text = "Heat Pump, Slinky Coil"
        '
        'btnRemCirc
        '
        Me.btnRemCirc.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnRemCirc.Image = CType(resources.GetObject("btnRemCirc.Image"), System.Drawing.Image)
        Me.btnRemCirc.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnRemCirc.Name = "btnRemCirc"
        Me.btnRemCirc.Size = New System.Drawing.Size(23, 22)
        Me.btnRemCirc.Text = "ToolStripButton2"
        Me.btnRemCirc.ToolTipText = "Remove Heating Circuit"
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
        Me.tvwCircuits.Columns.Add(Me.tcDetails)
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
        Me.tvwCircuits.NodeControls.Add(Me.nodDetails)
        Me.tvwCircuits.SelectedNode = Nothing
        Me.tvwCircuits.SelectionMode = EDSL.Controls.Tree.TreeSelectionMode.Multi
        Me.tvwCircuits.Size = New System.Drawing.Size(446, 260)
        Me.tvwCircuits.TabIndex = 1
        Me.tvwCircuits.Text = "Systems"
        Me.tvwCircuits.UseColumns = True
        '
        'tcCircName
        '
        Me.tcCircName.Header = "Circuit Name"
        Me.tcCircName.Sortable = True
        Me.tcCircName.SortOrder = System.Windows.Forms.SortOrder.None
        Me.tcCircName.TooltipText = Nothing
        Me.tcCircName.Width = 150
        '
        'tcDetails
        '
        Me.tcDetails.Header = "Details"
        Me.tcDetails.Sortable = True
        Me.tcDetails.SortOrder = System.Windows.Forms.SortOrder.None
        Me.tcDetails.TooltipText = Nothing
        Me.tcDetails.Width = 150
        '
        'mnuCircuits
        '
        Me.mnuCircuits.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddCircuitToolStripMenuItem, Me.btnRemoveSystem})
        Me.mnuCircuits.Name = "mnuSystems"
        Me.mnuCircuits.Size = New System.Drawing.Size(118, 48)
        '
        'AddCircuitToolStripMenuItem
        '
        Me.AddCircuitToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HeatingCircuitsToolStripMenuItem, Me.ToolStripSeparator1, Me.SingleBoilerToolStripMenuItem, Me.CombinationCircuitsGoHereToolStripMenuItem1, Me.BoilerHeatingDHWSHWWithTankToolStripMenuItem1, Me.BoilerHeatingDHWWithTankToolStripMenuItem, Me.CHPHeatingDHWBackupBoilersToolStripMenuItem1, Me.TriGenerationToolStripMenuItem1, Me.ToolStripSeparator5, Me.RefrigerantCircuitsToolStripMenuItem1, Me.ToolStripSeparator6, Me.BasicRefrigerantCircuitToolStripMenuItem1, Me.GroundSourceHeatPumpToolStripMenuItem1, Me.HeatPumpSlinkyToolStripMenuItem})
        Me.AddCircuitToolStripMenuItem.Name = "AddCircuitToolStripMenuItem"
        Me.AddCircuitToolStripMenuItem.Size = New System.Drawing.Size(117, 22)
        Me.AddCircuitToolStripMenuItem.Text = "Set as..."
        '
        'HeatingCircuitsToolStripMenuItem
        '
        Me.HeatingCircuitsToolStripMenuItem.Enabled = False
        Me.HeatingCircuitsToolStripMenuItem.Name = "HeatingCircuitsToolStripMenuItem"
        Me.HeatingCircuitsToolStripMenuItem.Size = New System.Drawing.Size(308, 22)
        Me.HeatingCircuitsToolStripMenuItem.Text = "Heating Circuits"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(305, 6)
        '
        'SingleBoilerToolStripMenuItem
        '
        Me.SingleBoilerToolStripMenuItem.Name = "SingleBoilerToolStripMenuItem"
        Me.SingleBoilerToolStripMenuItem.Size = New System.Drawing.Size(308, 22)
        Me.SingleBoilerToolStripMenuItem.Text = "Basic Heating Circuit"
        '
        'CombinationCircuitsGoHereToolStripMenuItem1
        '
        Me.CombinationCircuitsGoHereToolStripMenuItem1.Name = "CombinationCircuitsGoHereToolStripMenuItem1"
        Me.CombinationCircuitsGoHereToolStripMenuItem1.Size = New System.Drawing.Size(308, 22)
        Me.CombinationCircuitsGoHereToolStripMenuItem1.Text = "Boiler Heating, DHW with Tank"
        '
        'BoilerHeatingDHWSHWWithTankToolStripMenuItem1
        '
        Me.BoilerHeatingDHWSHWWithTankToolStripMenuItem1.Name = "BoilerHeatingDHWSHWWithTankToolStripMenuItem1"
        Me.BoilerHeatingDHWSHWWithTankToolStripMenuItem1.Size = New System.Drawing.Size(308, 22)
        Me.BoilerHeatingDHWSHWWithTankToolStripMenuItem1.Text = "Boiler Heating, DHW && SHW with Tank"
        '
        'BoilerHeatingDHWWithTankToolStripMenuItem
        '
        Me.BoilerHeatingDHWWithTankToolStripMenuItem.Name = "BoilerHeatingDHWWithTankToolStripMenuItem"
        Me.BoilerHeatingDHWWithTankToolStripMenuItem.Size = New System.Drawing.Size(308, 22)
        Me.BoilerHeatingDHWWithTankToolStripMenuItem.Text = "Boiler Heating, DHW && SHW with two Tanks"
        '
        'CHPHeatingDHWBackupBoilersToolStripMenuItem1
        '
        Me.CHPHeatingDHWBackupBoilersToolStripMenuItem1.Name = "CHPHeatingDHWBackupBoilersToolStripMenuItem1"
        Me.CHPHeatingDHWBackupBoilersToolStripMenuItem1.Size = New System.Drawing.Size(308, 22)
        Me.CHPHeatingDHWBackupBoilersToolStripMenuItem1.Text = "CHP Heating && DHW, Backup Boilers"
        '
        'TriGenerationToolStripMenuItem1
        '
        Me.TriGenerationToolStripMenuItem1.Name = "TriGenerationToolStripMenuItem1"
        Me.TriGenerationToolStripMenuItem1.Size = New System.Drawing.Size(308, 22)
        Me.TriGenerationToolStripMenuItem1.Text = "Tri-Generation"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(305, 6)
        '
        'RefrigerantCircuitsToolStripMenuItem1
        '
        Me.RefrigerantCircuitsToolStripMenuItem1.Enabled = False
        Me.RefrigerantCircuitsToolStripMenuItem1.Name = "RefrigerantCircuitsToolStripMenuItem1"
        Me.RefrigerantCircuitsToolStripMenuItem1.Size = New System.Drawing.Size(308, 22)
        Me.RefrigerantCircuitsToolStripMenuItem1.Text = "Refrigerant Circuits"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(305, 6)
        '
        'BasicRefrigerantCircuitToolStripMenuItem1
        '
        Me.BasicRefrigerantCircuitToolStripMenuItem1.Name = "BasicRefrigerantCircuitToolStripMenuItem1"
        Me.BasicRefrigerantCircuitToolStripMenuItem1.Size = New System.Drawing.Size(308, 22)
        Me.BasicRefrigerantCircuitToolStripMenuItem1.Text = "Air-Source Heat Pump"
        '
        'HeatPumpCoolingTowersToolStripMenuItem1
        '
        Me.HeatPumpCoolingTowersToolStripMenuItem1.Name = "HeatPumpCoolingTowersToolStripMenuItem1"
        Me.HeatPumpCoolingTowersToolStripMenuItem1.Size = New System.Drawing.Size(308, 22)
        Me.HeatPumpCoolingTowersToolStripMenuItem1.Text = "Heat Pump, Cooling Tower(s)"
        '
        'HeatPumpDryCoolersToolStripMenuItem1
        '
        Me.HeatPumpDryCoolersToolStripMenuItem1.Name = "HeatPumpDryCoolersToolStripMenuItem1"
        Me.HeatPumpDryCoolersToolStripMenuItem1.Size = New System.Drawing.Size(308, 22)
        Me.HeatPumpDryCoolersToolStripMenuItem1.Text = "Heat Pump, Dry Cooler(s)"
        '
        'GroundSourceHeatPumpToolStripMenuItem1
        '
        Me.GroundSourceHeatPumpToolStripMenuItem1.Name = "GroundSourceHeatPumpToolStripMenuItem1"
        Me.GroundSourceHeatPumpToolStripMenuItem1.Size = New System.Drawing.Size(308, 22)
        Me.GroundSourceHeatPumpToolStripMenuItem1.Text = "Heat Pump with Vertical Borehole(s)"
        '
        'HeatPumpSlinkyToolStripMenuItem
        '
        Me.HeatPumpSlinkyToolStripMenuItem.Name = "HeatPumpSlinkyToolStripMenuItem"
        Me.HeatPumpSlinkyToolStripMenuItem.Size = New System.Drawing.Size(308, 22)
        Me.HeatPumpSlinkyToolStripMenuItem.Text = "Heat Pump, Slinky Coil"
        '
        'btnRemoveSystem
        '
        Me.btnRemoveSystem.Name = "btnRemoveSystem"
        Me.btnRemoveSystem.Size = New System.Drawing.Size(117, 22)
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
        'nodDetails
        '
        Me.nodDetails.DataPropertyName = "Details"
        Me.nodDetails.EditEnabled = False
        Me.nodDetails.IncrementalSearchEnabled = True
        Me.nodDetails.LeftMargin = 3
        Me.nodDetails.ParentColumn = Me.tcDetails
        Me.nodDetails.Trimming = System.Drawing.StringTrimming.EllipsisCharacter
        '
        'imgs
        '
        Me.imgs.ImageStream = CType(resources.GetObject("imgs.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgs.TransparentColor = System.Drawing.Color.Transparent
        Me.imgs.Images.SetKeyName(0, "system")
        Me.imgs.Images.SetKeyName(1, "heatcoil")
        Me.imgs.Images.SetKeyName(2, "heatcirc")
        Me.imgs.Images.SetKeyName(3, "zone")
        Me.imgs.Images.SetKeyName(4, "rad")
        Me.imgs.Images.SetKeyName(5, "circ")
        Me.imgs.Images.SetKeyName(6, "dx")
        Me.imgs.Images.SetKeyName(7, "refcirc")
        '
        'spltStg3
        '
        Me.spltStg3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spltStg3.Location = New System.Drawing.Point(0, 0)
        Me.spltStg3.Name = "spltStg3"
        Me.spltStg3.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spltStg3.Panel1
        '
        Me.spltStg3.Panel1.Controls.Add(Me.tlpStage3)
        '
        'spltStg3.Panel2
        '
        Me.spltStg3.Panel2.Controls.Add(Me.spltCirc)
        Me.spltStg3.Size = New System.Drawing.Size(996, 707)
        Me.spltStg3.SplitterDistance = 350
        Me.spltStg3.TabIndex = 2
        '
        'spltCirc
        '
        Me.spltCirc.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spltCirc.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.spltCirc.Location = New System.Drawing.Point(0, 0)
        Me.spltCirc.Name = "spltCirc"
        '
        'spltCirc.Panel1
        '
        Me.spltCirc.Panel1.Controls.Add(Me.circPanel)
        '
        'spltCirc.Panel2
        '
        Me.spltCirc.Panel2.Controls.Add(Me.pgCircuit)
        Me.spltCirc.Size = New System.Drawing.Size(996, 353)
        Me.spltCirc.SplitterDistance = 607
        Me.spltCirc.TabIndex = 0
        '
        'circPanel
        '
        Me.circPanel.BackColor = System.Drawing.SystemColors.Window
        Me.circPanel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.circPanel.Components = Nothing
        Me.circPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.circPanel.Location = New System.Drawing.Point(0, 0)
        Me.circPanel.Name = "circPanel"
        Me.circPanel.SelectedComponent = Nothing
        Me.circPanel.Size = New System.Drawing.Size(607, 353)
        Me.circPanel.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.circPanel.TabIndex = 0
        Me.circPanel.TabStop = False
        '
        'pgCircuit
        '
        Me.pgCircuit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pgCircuit.Location = New System.Drawing.Point(0, 0)
        Me.pgCircuit.Name = "pgCircuit"
        Me.pgCircuit.Size = New System.Drawing.Size(385, 353)
        Me.pgCircuit.TabIndex = 0
        '
        'pnlStageHeatCircs
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.spltStg3)
        Me.Name = "pnlStageHeatCircs"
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
        Me.spltStg3.Panel1.ResumeLayout(False)
        Me.spltStg3.Panel2.ResumeLayout(False)
        Me.spltStg3.ResumeLayout(False)
        Me.spltCirc.Panel1.ResumeLayout(False)
        Me.spltCirc.Panel2.ResumeLayout(False)
        Me.spltCirc.ResumeLayout(False)
        CType(Me.circPanel, System.ComponentModel.ISupportInitialize).EndInit()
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
    Friend WithEvents tcDetails As EDSL.Controls.Tree.TreeColumn
    Friend WithEvents nodCircIcon As EDSL.Controls.Tree.NodeControls.NodeIcon
    Friend WithEvents nodCircName As EDSL.Controls.Tree.NodeControls.NodeTextBox
    Friend WithEvents nodDetails As EDSL.Controls.Tree.NodeControls.NodeTextBox
    Friend WithEvents imgs As System.Windows.Forms.ImageList
    Friend WithEvents stSepZones2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnRefreshComps As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnRemCirc As System.Windows.Forms.ToolStripButton
    Friend WithEvents stSepSys As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnCircExpand As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnCircCollapse As System.Windows.Forms.ToolStripButton
    Friend WithEvents stSepSys2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnCircRefresh As System.Windows.Forms.ToolStripButton
    Friend WithEvents mnuCircuits As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents btnRemoveSystem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents spltStg3 As System.Windows.Forms.SplitContainer
    Friend WithEvents spltCirc As System.Windows.Forms.SplitContainer
    Friend WithEvents circPanel As TPDx.SystemPanel
    Friend WithEvents pgCircuit As System.Windows.Forms.PropertyGrid
    Friend WithEvents ToolStripDropDownButton1 As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents SingleBoilerToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CombinationCircuitsGoHereToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AddCircuitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SingleBoilerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CombinationCircuitsGoHereToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tcCompDetails As EDSL.Controls.Tree.TreeColumn
    Friend WithEvents nodZonDet As EDSL.Controls.Tree.NodeControls.NodeTextBox
    Friend WithEvents BoilerHeatingDHWSHWWithTankToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BoilerHeatingDHWSHWWithTwoTanksToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BoilerHeatingDHWSHWWithTankToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BoilerHeatingDHWWithTankToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CHPHeatingDHWBackupBoilersToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CHPHeatingDHWBackupBoilersToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TriGenerationToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TriGenerationToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WaterCircuitsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents RefrigerantCircuitsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents BasicRefrigerantCircuitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HeatingCircuitsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents RefrigerantCircuitsToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents BasicRefrigerantCircuitToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HeatPumpCoolingTowersToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HeatPumpDryCoolersToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GroundSourceHeatPumpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HeatPumpCoolingTowersToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HeatPumpDryCoolersToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GroundSourceHeatPumpToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HeatPumpSlinkyCoilToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HeatPumpSlinkyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
