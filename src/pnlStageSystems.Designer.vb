<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class pnlStageSystems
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(pnlStageSystems))
        Me.pgComponents = New System.Windows.Forms.PropertyGrid
        Me.spltStage2 = New System.Windows.Forms.SplitContainer
        Me.spltData = New System.Windows.Forms.SplitContainer
        Me.tvwSystems = New EDSL.Controls.Tree.TreeViewAdv
        Me.tcName = New EDSL.Controls.Tree.TreeColumn
        Me.tcType = New EDSL.Controls.Tree.TreeColumn
        Me.nodIcon = New EDSL.Controls.Tree.NodeControls.NodeIcon
        Me.nodName = New EDSL.Controls.Tree.NodeControls.NodeTextBox
        Me.nodTypeStr = New EDSL.Controls.Tree.NodeControls.NodeTextBox
        Me.nodSetup = New EDSL.Controls.Tree.NodeControls.NodeTextBox
        Me.imgSystem = New TPDx.SystemPanel
        Me.spltVertical = New System.Windows.Forms.SplitContainer
        Me.imgs = New System.Windows.Forms.ImageList(Me.components)
        Me.mnuSystems = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem15 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripMenuItem
        Me.FancoilHeatingOnlyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem6 = New System.Windows.Forms.ToolStripMenuItem
        Me.PFPVAVToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem7 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem8 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem9 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem10 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem11 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem12 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem13 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem16 = New System.Windows.Forms.ToolStripMenuItem
        Me.VRFWithGroupedMechanicalVentilationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ChilledBeamWithGroupedMechVentToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripMenuItem14 = New System.Windows.Forms.ToolStripMenuItem
        Me.BaselineSystemsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem18 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem19 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem20 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem21 = New System.Windows.Forms.ToolStripMenuItem
        Me.PackagedVAVWithReheatToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PackagedVAVWithPFPBoxesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.VAVWithReheatToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.VAVWithToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.NPOSys9MenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.NPOSys10MenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.FancoilWithGroupedMechVentToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.spltStage2.Panel1.SuspendLayout()
        Me.spltStage2.Panel2.SuspendLayout()
        Me.spltStage2.SuspendLayout()
        Me.spltData.Panel1.SuspendLayout()
        Me.spltData.Panel2.SuspendLayout()
        Me.spltData.SuspendLayout()
        CType(Me.imgSystem, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spltVertical.Panel2.SuspendLayout()
        Me.spltVertical.SuspendLayout()
        Me.mnuSystems.SuspendLayout()
        Me.SuspendLayout()
        '
        'pgComponents
        '
        Me.pgComponents.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pgComponents.Location = New System.Drawing.Point(0, 0)
        Me.pgComponents.Name = "pgComponents"
        Me.pgComponents.Size = New System.Drawing.Size(366, 584)
        Me.pgComponents.TabIndex = 0
        '
        'spltStage2
        '
        Me.spltStage2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spltStage2.Location = New System.Drawing.Point(0, 0)
        Me.spltStage2.Name = "spltStage2"
        '
        'spltStage2.Panel1
        '
        Me.spltStage2.Panel1.Controls.Add(Me.spltData)
        '
        'spltStage2.Panel2
        '
        Me.spltStage2.Panel2.Controls.Add(Me.pgComponents)
        Me.spltStage2.Size = New System.Drawing.Size(766, 584)
        Me.spltStage2.SplitterDistance = 396
        Me.spltStage2.TabIndex = 1
        '
        'spltData
        '
        Me.spltData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spltData.Location = New System.Drawing.Point(0, 0)
        Me.spltData.Name = "spltData"
        Me.spltData.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spltData.Panel1
        '
        Me.spltData.Panel1.Controls.Add(Me.tvwSystems)
        '
        'spltData.Panel2
        '
        Me.spltData.Panel2.Controls.Add(Me.imgSystem)
        Me.spltData.Size = New System.Drawing.Size(396, 584)
        Me.spltData.SplitterDistance = 362
        Me.spltData.TabIndex = 1
        '
        'tvwSystems
        '
        Me.tvwSystems.BackColor = System.Drawing.SystemColors.Window
        Me.tvwSystems.Columns.Add(Me.tcName)
        Me.tvwSystems.Columns.Add(Me.tcType)
        Me.tvwSystems.DefaultToolTipProvider = Nothing
        Me.tvwSystems.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvwSystems.DragDropMarkColor = System.Drawing.Color.Black
        Me.tvwSystems.FullRowSelect = True
        Me.tvwSystems.LineColor = System.Drawing.SystemColors.ControlDark
        Me.tvwSystems.Location = New System.Drawing.Point(0, 0)
        Me.tvwSystems.Model = Nothing
        Me.tvwSystems.Name = "tvwSystems"
        Me.tvwSystems.NodeControls.Add(Me.nodIcon)
        Me.tvwSystems.NodeControls.Add(Me.nodName)
        Me.tvwSystems.NodeControls.Add(Me.nodTypeStr)
        Me.tvwSystems.NodeControls.Add(Me.nodSetup)
        Me.tvwSystems.SelectedNode = Nothing
        Me.tvwSystems.SelectionMode = EDSL.Controls.Tree.TreeSelectionMode.MultiSameParent
        Me.tvwSystems.Size = New System.Drawing.Size(396, 362)
        Me.tvwSystems.TabIndex = 0
        Me.tvwSystems.UseColumns = True
        '
        'tcName
        '
        Me.tcName.Header = "System"
        Me.tcName.SortOrder = System.Windows.Forms.SortOrder.None
        Me.tcName.TooltipText = Nothing
        Me.tcName.Width = 200
        '
        'tcType
        '
        Me.tcType.Header = "Type"
        Me.tcType.SortOrder = System.Windows.Forms.SortOrder.None
        Me.tcType.TooltipText = Nothing
        Me.tcType.Width = 200
        '
        'nodIcon
        '
        Me.nodIcon.DataPropertyName = "Image"
        Me.nodIcon.LeftMargin = 1
        Me.nodIcon.ParentColumn = Me.tcName
        '
        'nodName
        '
        Me.nodName.DataPropertyName = "Name"
        Me.nodName.IncrementalSearchEnabled = True
        Me.nodName.LeftMargin = 3
        Me.nodName.ParentColumn = Me.tcName
        '
        'nodTypeStr
        '
        Me.nodTypeStr.DataPropertyName = "Type"
        Me.nodTypeStr.EditEnabled = False
        Me.nodTypeStr.IncrementalSearchEnabled = True
        Me.nodTypeStr.LeftMargin = 3
        Me.nodTypeStr.ParentColumn = Me.tcType
        Me.nodTypeStr.Trimming = System.Drawing.StringTrimming.EllipsisCharacter
        '
        'nodSetup
        '
        Me.nodSetup.IncrementalSearchEnabled = True
        Me.nodSetup.LeftMargin = 3
        Me.nodSetup.ParentColumn = Nothing
        '
        'imgSystem
        '
        Me.imgSystem.BackColor = System.Drawing.SystemColors.Window
        Me.imgSystem.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.imgSystem.Components = Nothing
        Me.imgSystem.Dock = System.Windows.Forms.DockStyle.Fill
        Me.imgSystem.Location = New System.Drawing.Point(0, 0)
        Me.imgSystem.Name = "imgSystem"
        Me.imgSystem.SelectedComponent = Nothing
        Me.imgSystem.Size = New System.Drawing.Size(396, 218)
        Me.imgSystem.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.imgSystem.TabIndex = 0
        Me.imgSystem.TabStop = False
        '
        'spltVertical
        '
        Me.spltVertical.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spltVertical.Location = New System.Drawing.Point(0, 0)
        Me.spltVertical.Name = "spltVertical"
        Me.spltVertical.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.spltVertical.Panel1Collapsed = True
        '
        'spltVertical.Panel2
        '
        Me.spltVertical.Panel2.Controls.Add(Me.spltStage2)
        Me.spltVertical.Size = New System.Drawing.Size(766, 584)
        Me.spltVertical.SplitterDistance = 120
        Me.spltVertical.TabIndex = 2
        '
        'imgs
        '
        Me.imgs.ImageStream = CType(resources.GetObject("imgs.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgs.TransparentColor = System.Drawing.Color.Transparent
        Me.imgs.Images.SetKeyName(0, "system")
        Me.imgs.Images.SetKeyName(1, "group")
        '
        'mnuSystems
        '
        Me.mnuSystems.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem1, Me.ToolStripMenuItem15, Me.ToolStripMenuItem2, Me.ToolStripMenuItem3, Me.ToolStripMenuItem4, Me.ToolStripMenuItem5, Me.FancoilHeatingOnlyToolStripMenuItem, Me.ToolStripMenuItem6, Me.PFPVAVToolStripMenuItem, Me.ToolStripMenuItem7, Me.ToolStripMenuItem8, Me.ToolStripMenuItem9, Me.ToolStripMenuItem10, Me.ToolStripMenuItem11, Me.ToolStripMenuItem12, Me.ToolStripMenuItem13, Me.ToolStripMenuItem16, Me.VRFWithGroupedMechanicalVentilationToolStripMenuItem, Me.ChilledBeamWithGroupedMechVentToolStripMenuItem, Me.FancoilWithGroupedMechVentToolStripMenuItem, Me.ToolStripSeparator1, Me.ToolStripMenuItem14, Me.BaselineSystemsToolStripMenuItem})
        Me.mnuSystems.Name = "ContextMenuStrip1"
        Me.mnuSystems.Size = New System.Drawing.Size(294, 516)
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(293, 22)
        Me.ToolStripMenuItem1.Text = "CAV (Terminal)"
        '
        'ToolStripMenuItem15
        '
        Me.ToolStripMenuItem15.Name = "ToolStripMenuItem15"
        Me.ToolStripMenuItem15.Size = New System.Drawing.Size(293, 22)
        Me.ToolStripMenuItem15.Text = "CAV (With Reheat)"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(293, 22)
        Me.ToolStripMenuItem2.Text = "CAV"
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(293, 22)
        Me.ToolStripMenuItem3.Text = "Active Chilled Beams"
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        Me.ToolStripMenuItem4.Size = New System.Drawing.Size(293, 22)
        Me.ToolStripMenuItem4.Text = "Displacement Ventilation"
        '
        'ToolStripMenuItem5
        '
        Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        Me.ToolStripMenuItem5.Size = New System.Drawing.Size(293, 22)
        Me.ToolStripMenuItem5.Text = "Fancoil"
        '
        'FancoilHeatingOnlyToolStripMenuItem
        '
        Me.FancoilHeatingOnlyToolStripMenuItem.Name = "FancoilHeatingOnlyToolStripMenuItem"
        Me.FancoilHeatingOnlyToolStripMenuItem.Size = New System.Drawing.Size(293, 22)
        Me.FancoilHeatingOnlyToolStripMenuItem.Text = "Fancoil Heating Only"
        '
        'ToolStripMenuItem6
        '
        Me.ToolStripMenuItem6.Name = "ToolStripMenuItem6"
        Me.ToolStripMenuItem6.Size = New System.Drawing.Size(293, 22)
        Me.ToolStripMenuItem6.Text = "FATVAV"
        '
        'PFPVAVToolStripMenuItem
        '
        Me.PFPVAVToolStripMenuItem.Name = "PFPVAVToolStripMenuItem"
        Me.PFPVAVToolStripMenuItem.Size = New System.Drawing.Size(293, 22)
        Me.PFPVAVToolStripMenuItem.Text = "PFPVAV"
        '
        'ToolStripMenuItem7
        '
        Me.ToolStripMenuItem7.Name = "ToolStripMenuItem7"
        Me.ToolStripMenuItem7.Size = New System.Drawing.Size(293, 22)
        Me.ToolStripMenuItem7.Text = "Mechanical Ventilation"
        '
        'ToolStripMenuItem8
        '
        Me.ToolStripMenuItem8.Name = "ToolStripMenuItem8"
        Me.ToolStripMenuItem8.Size = New System.Drawing.Size(293, 22)
        Me.ToolStripMenuItem8.Text = "Extract Only"
        '
        'ToolStripMenuItem9
        '
        Me.ToolStripMenuItem9.Name = "ToolStripMenuItem9"
        Me.ToolStripMenuItem9.Size = New System.Drawing.Size(293, 22)
        Me.ToolStripMenuItem9.Text = "Mechanical Ventilation with Recirc"
        '
        'ToolStripMenuItem10
        '
        Me.ToolStripMenuItem10.Name = "ToolStripMenuItem10"
        Me.ToolStripMenuItem10.Size = New System.Drawing.Size(293, 22)
        Me.ToolStripMenuItem10.Text = "Mixed Mode"
        '
        'ToolStripMenuItem11
        '
        Me.ToolStripMenuItem11.Name = "ToolStripMenuItem11"
        Me.ToolStripMenuItem11.Size = New System.Drawing.Size(293, 22)
        Me.ToolStripMenuItem11.Text = "Natural Ventilation"
        '
        'ToolStripMenuItem12
        '
        Me.ToolStripMenuItem12.Name = "ToolStripMenuItem12"
        Me.ToolStripMenuItem12.Size = New System.Drawing.Size(293, 22)
        Me.ToolStripMenuItem12.Text = "VAV"
        '
        'ToolStripMenuItem13
        '
        Me.ToolStripMenuItem13.Name = "ToolStripMenuItem13"
        Me.ToolStripMenuItem13.Size = New System.Drawing.Size(293, 22)
        Me.ToolStripMenuItem13.Text = "VRF with Natural Ventilation"
        '
        'ToolStripMenuItem16
        '
        Me.ToolStripMenuItem16.Name = "ToolStripMenuItem16"
        Me.ToolStripMenuItem16.Size = New System.Drawing.Size(293, 22)
        Me.ToolStripMenuItem16.Text = "VRF with Mechanical Ventilation"
        '
        'VRFWithGroupedMechanicalVentilationToolStripMenuItem
        '
        Me.VRFWithGroupedMechanicalVentilationToolStripMenuItem.Name = "VRFWithGroupedMechanicalVentilationToolStripMenuItem"
        Me.VRFWithGroupedMechanicalVentilationToolStripMenuItem.Size = New System.Drawing.Size(293, 22)
        Me.VRFWithGroupedMechanicalVentilationToolStripMenuItem.Text = "VRF with Grouped Mechanical Ventilation"
        '
        'ChilledBeamWithGroupedMechVentToolStripMenuItem
        '
        Me.ChilledBeamWithGroupedMechVentToolStripMenuItem.Name = "ChilledBeamWithGroupedMechVentToolStripMenuItem"
        Me.ChilledBeamWithGroupedMechVentToolStripMenuItem.Size = New System.Drawing.Size(293, 22)
        Me.ChilledBeamWithGroupedMechVentToolStripMenuItem.Text = "Chilled Beam with Grouped Mech Vent"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(290, 6)
        '
        'ToolStripMenuItem14
        '
        Me.ToolStripMenuItem14.Name = "ToolStripMenuItem14"
        Me.ToolStripMenuItem14.Size = New System.Drawing.Size(293, 22)
        Me.ToolStripMenuItem14.Text = "Occupied and Unheated"
        '
        'BaselineSystemsToolStripMenuItem
        '
        Me.BaselineSystemsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem18, Me.ToolStripMenuItem19, Me.ToolStripMenuItem20, Me.ToolStripMenuItem21, Me.PackagedVAVWithReheatToolStripMenuItem, Me.PackagedVAVWithPFPBoxesToolStripMenuItem, Me.VAVWithReheatToolStripMenuItem, Me.VAVWithToolStripMenuItem, Me.NPOSys9MenuItem, Me.NPOSys10MenuItem})
        Me.BaselineSystemsToolStripMenuItem.Name = "BaselineSystemsToolStripMenuItem"
        Me.BaselineSystemsToolStripMenuItem.Size = New System.Drawing.Size(293, 22)
        Me.BaselineSystemsToolStripMenuItem.Text = "90.1 Baseline Systems"
        '
        'ToolStripMenuItem18
        '
        Me.ToolStripMenuItem18.Name = "ToolStripMenuItem18"
        Me.ToolStripMenuItem18.Size = New System.Drawing.Size(244, 22)
        Me.ToolStripMenuItem18.Text = "1: PTAC"
        '
        'ToolStripMenuItem19
        '
        Me.ToolStripMenuItem19.Name = "ToolStripMenuItem19"
        Me.ToolStripMenuItem19.Size = New System.Drawing.Size(244, 22)
        Me.ToolStripMenuItem19.Text = "2: PTHP"
        '
        'ToolStripMenuItem20
        '
        Me.ToolStripMenuItem20.Name = "ToolStripMenuItem20"
        Me.ToolStripMenuItem20.Size = New System.Drawing.Size(244, 22)
        Me.ToolStripMenuItem20.Text = "3: PSZ-AC"
        '
        'ToolStripMenuItem21
        '
        Me.ToolStripMenuItem21.Name = "ToolStripMenuItem21"
        Me.ToolStripMenuItem21.Size = New System.Drawing.Size(244, 22)
        Me.ToolStripMenuItem21.Text = "4: PSZ-HP"
        '
        'PackagedVAVWithReheatToolStripMenuItem
        '
        Me.PackagedVAVWithReheatToolStripMenuItem.Name = "PackagedVAVWithReheatToolStripMenuItem"
        Me.PackagedVAVWithReheatToolStripMenuItem.Size = New System.Drawing.Size(244, 22)
        Me.PackagedVAVWithReheatToolStripMenuItem.Text = "5: Packaged VAV with Reheat"
        '
        'PackagedVAVWithPFPBoxesToolStripMenuItem
        '
        Me.PackagedVAVWithPFPBoxesToolStripMenuItem.Name = "PackagedVAVWithPFPBoxesToolStripMenuItem"
        Me.PackagedVAVWithPFPBoxesToolStripMenuItem.Size = New System.Drawing.Size(244, 22)
        Me.PackagedVAVWithPFPBoxesToolStripMenuItem.Text = "6: Packaged VAV with PFP Boxes"
        '
        'VAVWithReheatToolStripMenuItem
        '
        Me.VAVWithReheatToolStripMenuItem.Name = "VAVWithReheatToolStripMenuItem"
        Me.VAVWithReheatToolStripMenuItem.Size = New System.Drawing.Size(244, 22)
        Me.VAVWithReheatToolStripMenuItem.Text = "7: VAV with Reheat"
        '
        'VAVWithToolStripMenuItem
        '
        Me.VAVWithToolStripMenuItem.Name = "VAVWithToolStripMenuItem"
        Me.VAVWithToolStripMenuItem.Size = New System.Drawing.Size(244, 22)
        Me.VAVWithToolStripMenuItem.Text = "8: VAV with PFP Boxes"
        '
        'NPOSys9MenuItem
        '
        Me.NPOSys9MenuItem.Name = "NPOSys9MenuItem"
        Me.NPOSys9MenuItem.Size = New System.Drawing.Size(244, 22)
        Me.NPOSys9MenuItem.Text = "9: Heating and Ventilation"
        '
        'NPOSys10MenuItem
        '
        Me.NPOSys10MenuItem.Name = "NPOSys10MenuItem"
        Me.NPOSys10MenuItem.Size = New System.Drawing.Size(244, 22)
        Me.NPOSys10MenuItem.Text = "10: Heating and Ventilation"
        '
        'FancoilWithGroupedMechVentToolStripMenuItem
        '
        Me.FancoilWithGroupedMechVentToolStripMenuItem.Name = "FancoilWithGroupedMechVentToolStripMenuItem"
        Me.FancoilWithGroupedMechVentToolStripMenuItem.Size = New System.Drawing.Size(293, 22)
        Me.FancoilWithGroupedMechVentToolStripMenuItem.Text = "Fancoil with Grouped Mech Vent"
        '
        'pnlStageSystems
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.spltVertical)
        Me.Name = "pnlStageSystems"
        Me.Size = New System.Drawing.Size(766, 584)
        Me.spltStage2.Panel1.ResumeLayout(False)
        Me.spltStage2.Panel2.ResumeLayout(False)
        Me.spltStage2.ResumeLayout(False)
        Me.spltData.Panel1.ResumeLayout(False)
        Me.spltData.Panel2.ResumeLayout(False)
        Me.spltData.ResumeLayout(False)
        CType(Me.imgSystem, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spltVertical.Panel2.ResumeLayout(False)
        Me.spltVertical.ResumeLayout(False)
        Me.mnuSystems.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pgComponents As System.Windows.Forms.PropertyGrid
    Friend WithEvents spltStage2 As System.Windows.Forms.SplitContainer
    Friend WithEvents spltVertical As System.Windows.Forms.SplitContainer
    Friend WithEvents tvwSystems As EDSL.Controls.Tree.TreeViewAdv
    Friend WithEvents tcName As EDSL.Controls.Tree.TreeColumn
    Friend WithEvents tcType As EDSL.Controls.Tree.TreeColumn
    Friend WithEvents imgSystem As SystemPanel
    Friend WithEvents imgs As ImageList
    Friend WithEvents nodIcon As EDSL.Controls.Tree.NodeControls.NodeIcon
    Friend WithEvents nodName As EDSL.Controls.Tree.NodeControls.NodeTextBox
    Friend WithEvents nodSetup As EDSL.Controls.Tree.NodeControls.NodeTextBox
    Friend WithEvents mnuSystems As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem7 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem8 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem9 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem10 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem11 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem12 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem13 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem14 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents nodTypeStr As EDSL.Controls.Tree.NodeControls.NodeTextBox
    Friend WithEvents spltData As System.Windows.Forms.SplitContainer
    Friend WithEvents ToolStripMenuItem15 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem16 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BaselineSystemsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem18 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem19 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem20 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem21 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FancoilHeatingOnlyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PFPVAVToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PackagedVAVWithReheatToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PackagedVAVWithPFPBoxesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents VAVWithReheatToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents VAVWithToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents VRFWithGroupedMechanicalVentilationToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ChilledBeamWithGroupedMechVentToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NPOSys9MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NPOSys10MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FancoilWithGroupedMechVentToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
