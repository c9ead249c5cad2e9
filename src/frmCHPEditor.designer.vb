<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCHPEditor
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
        Me.components = New System.ComponentModel.Container
        Dim ReportDataSource1 As Microsoft.Reporting.WinForms.ReportDataSource = New Microsoft.Reporting.WinForms.ReportDataSource
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCHPEditor))
        Me.ProfilePointBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.rptGraph = New Microsoft.Reporting.WinForms.ReportViewer
        Me.tlpChiller = New System.Windows.Forms.TableLayoutPanel
        Me.tlpEfficiency = New System.Windows.Forms.TableLayoutPanel
        Me.tvwEfficiency = New EDSL.Controls.Tree.TreeViewAdv
        Me.tcPartLoad = New EDSL.Controls.Tree.TreeColumn
        Me.tcEfficiency = New EDSL.Controls.Tree.TreeColumn
        Me.nodEff = New EDSL.Controls.Tree.NodeControls.NodeTextBox
        Me.nodPL = New EDSL.Controls.Tree.NodeControls.NodeTextBox
        Me.flpButtons = New System.Windows.Forms.FlowLayoutPanel
        Me.btnClear = New System.Windows.Forms.Button
        Me.btnRemove = New System.Windows.Forms.Button
        Me.btnAdd = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        Me.ttCHP = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.ProfilePointBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tlpChiller.SuspendLayout()
        Me.tlpEfficiency.SuspendLayout()
        Me.flpButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'ProfilePointBindingSource
        '
        '
        'rptGraph
        '
        Me.rptGraph.Dock = System.Windows.Forms.DockStyle.Fill
        ReportDataSource1.Name = "ProfilePoint"
        ReportDataSource1.Value = Me.ProfilePointBindingSource
        Me.rptGraph.LocalReport.DataSources.Add(ReportDataSource1)
        Me.rptGraph.LocalReport.ReportEmbeddedResource = "TPDx.rptGraphCHP.rdlc"
        Me.rptGraph.Location = New System.Drawing.Point(185, 3)
        Me.rptGraph.Name = "rptGraph"
        Me.rptGraph.ShowBackButton = False
        Me.rptGraph.ShowContextMenu = False
        Me.rptGraph.ShowCredentialPrompts = False
        Me.rptGraph.ShowDocumentMapButton = False
        Me.rptGraph.ShowExportButton = False
        Me.rptGraph.ShowFindControls = False
        Me.rptGraph.ShowPageNavigationControls = False
        Me.rptGraph.ShowParameterPrompts = False
        Me.rptGraph.ShowPrintButton = False
        Me.rptGraph.ShowProgress = False
        Me.rptGraph.ShowPromptAreaButton = False
        Me.rptGraph.ShowRefreshButton = False
        Me.rptGraph.ShowStopButton = False
        Me.rptGraph.ShowToolBar = False
        Me.rptGraph.ShowZoomControl = False
        Me.rptGraph.Size = New System.Drawing.Size(244, 182)
        Me.rptGraph.TabIndex = 0
        '
        'tlpChiller
        '
        Me.tlpChiller.ColumnCount = 2
        Me.tlpChiller.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpChiller.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.tlpChiller.Controls.Add(Me.tlpEfficiency, 0, 0)
        Me.tlpChiller.Controls.Add(Me.btnOK, 1, 1)
        Me.tlpChiller.Controls.Add(Me.rptGraph, 1, 0)
        Me.tlpChiller.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpChiller.Location = New System.Drawing.Point(0, 0)
        Me.tlpChiller.Name = "tlpChiller"
        Me.tlpChiller.RowCount = 2
        Me.tlpChiller.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpChiller.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tlpChiller.Size = New System.Drawing.Size(432, 219)
        Me.tlpChiller.TabIndex = 1
        '
        'tlpEfficiency
        '
        Me.tlpEfficiency.ColumnCount = 1
        Me.tlpEfficiency.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpEfficiency.Controls.Add(Me.tvwEfficiency, 0, 0)
        Me.tlpEfficiency.Controls.Add(Me.flpButtons, 0, 1)
        Me.tlpEfficiency.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpEfficiency.Location = New System.Drawing.Point(3, 3)
        Me.tlpEfficiency.Name = "tlpEfficiency"
        Me.tlpEfficiency.RowCount = 2
        Me.tlpEfficiency.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpEfficiency.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.tlpEfficiency.Size = New System.Drawing.Size(176, 182)
        Me.tlpEfficiency.TabIndex = 1
        '
        'tvwEfficiency
        '
        Me.tvwEfficiency.BackColor = System.Drawing.SystemColors.Window
        Me.tvwEfficiency.Columns.Add(Me.tcPartLoad)
        Me.tvwEfficiency.Columns.Add(Me.tcEfficiency)
        Me.tvwEfficiency.DefaultToolTipProvider = Nothing
        Me.tvwEfficiency.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvwEfficiency.DragDropMarkColor = System.Drawing.Color.Black
        Me.tvwEfficiency.LineColor = System.Drawing.SystemColors.ControlDark
        Me.tvwEfficiency.Location = New System.Drawing.Point(3, 3)
        Me.tvwEfficiency.Model = Nothing
        Me.tvwEfficiency.Name = "tvwEfficiency"
        Me.tvwEfficiency.NodeControls.Add(Me.nodEff)
        Me.tvwEfficiency.NodeControls.Add(Me.nodPL)
        Me.tvwEfficiency.SelectedNode = Nothing
        Me.tvwEfficiency.ShowLines = False
        Me.tvwEfficiency.ShowPlusMinus = False
        Me.tvwEfficiency.Size = New System.Drawing.Size(170, 144)
        Me.tvwEfficiency.TabIndex = 0
        Me.tvwEfficiency.Text = "TreeViewAdv1"
        Me.tvwEfficiency.UseColumns = True
        '
        'tcPartLoad
        '
        Me.tcPartLoad.Header = "Part Load"
        Me.tcPartLoad.MaxColumnWidth = 83
        Me.tcPartLoad.MinColumnWidth = 83
        Me.tcPartLoad.SortOrder = System.Windows.Forms.SortOrder.None
        Me.tcPartLoad.TooltipText = Nothing
        Me.tcPartLoad.Width = 83
        '
        'tcEfficiency
        '
        Me.tcEfficiency.Header = "Efficiency"
        Me.tcEfficiency.MaxColumnWidth = 83
        Me.tcEfficiency.MinColumnWidth = 83
        Me.tcEfficiency.SortOrder = System.Windows.Forms.SortOrder.None
        Me.tcEfficiency.TooltipText = Nothing
        Me.tcEfficiency.Width = 83
        '
        'nodEff
        '
        Me.nodEff.DataPropertyName = "Efficiency"
        Me.nodEff.EditOnClick = True
        Me.nodEff.IncrementalSearchEnabled = True
        Me.nodEff.LeftMargin = 3
        Me.nodEff.ParentColumn = Me.tcEfficiency
        '
        'nodPL
        '
        Me.nodPL.DataPropertyName = "PartLoad"
        Me.nodPL.EditOnClick = True
        Me.nodPL.IncrementalSearchEnabled = True
        Me.nodPL.LeftMargin = 3
        Me.nodPL.ParentColumn = Me.tcPartLoad
        '
        'flpButtons
        '
        Me.flpButtons.Controls.Add(Me.btnClear)
        Me.flpButtons.Controls.Add(Me.btnRemove)
        Me.flpButtons.Controls.Add(Me.btnAdd)
        Me.flpButtons.Dock = System.Windows.Forms.DockStyle.Fill
        Me.flpButtons.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.flpButtons.Location = New System.Drawing.Point(0, 150)
        Me.flpButtons.Margin = New System.Windows.Forms.Padding(0)
        Me.flpButtons.Name = "flpButtons"
        Me.flpButtons.Size = New System.Drawing.Size(176, 32)
        Me.flpButtons.TabIndex = 1
        '
        'btnClear
        '
        Me.btnClear.Image = CType(resources.GetObject("btnClear.Image"), System.Drawing.Image)
        Me.btnClear.Location = New System.Drawing.Point(144, 3)
        Me.btnClear.Margin = New System.Windows.Forms.Padding(3, 3, 8, 3)
        Me.btnClear.Name = "btnClear"
        Me.btnClear.Size = New System.Drawing.Size(24, 24)
        Me.btnClear.TabIndex = 1
        Me.btnClear.UseVisualStyleBackColor = True
        '
        'btnRemove
        '
        Me.btnRemove.Image = CType(resources.GetObject("btnRemove.Image"), System.Drawing.Image)
        Me.btnRemove.Location = New System.Drawing.Point(109, 3)
        Me.btnRemove.Margin = New System.Windows.Forms.Padding(3, 3, 8, 3)
        Me.btnRemove.Name = "btnRemove"
        Me.btnRemove.Size = New System.Drawing.Size(24, 24)
        Me.btnRemove.TabIndex = 3
        Me.btnRemove.UseVisualStyleBackColor = True
        '
        'btnAdd
        '
        Me.btnAdd.Image = CType(resources.GetObject("btnAdd.Image"), System.Drawing.Image)
        Me.btnAdd.Location = New System.Drawing.Point(79, 3)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(24, 24)
        Me.btnAdd.TabIndex = 4
        Me.btnAdd.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Image = CType(resources.GetObject("btnOK.Image"), System.Drawing.Image)
        Me.btnOK.Location = New System.Drawing.Point(377, 191)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(52, 25)
        Me.btnOK.TabIndex = 5
        Me.btnOK.Text = "OK"
        Me.btnOK.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'frmCHPEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(432, 219)
        Me.ControlBox = False
        Me.Controls.Add(Me.tlpChiller)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCHPEditor"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "CHP Efficiency Editor"
        Me.TopMost = True
        CType(Me.ProfilePointBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tlpChiller.ResumeLayout(False)
        Me.tlpEfficiency.ResumeLayout(False)
        Me.flpButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents rptGraph As Microsoft.Reporting.WinForms.ReportViewer
    Friend WithEvents tlpChiller As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tlpEfficiency As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tvwEfficiency As EDSL.Controls.Tree.TreeViewAdv
    Friend WithEvents flpButtons As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents btnClear As System.Windows.Forms.Button
    Friend WithEvents btnRemove As System.Windows.Forms.Button
    Friend WithEvents tcEfficiency As EDSL.Controls.Tree.TreeColumn
    Friend WithEvents tcPartLoad As EDSL.Controls.Tree.TreeColumn
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents ProfilePointBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents nodEff As EDSL.Controls.Tree.NodeControls.NodeTextBox
    Friend WithEvents nodPL As EDSL.Controls.Tree.NodeControls.NodeTextBox
    Friend WithEvents ttCHP As System.Windows.Forms.ToolTip
    Friend WithEvents btnOK As System.Windows.Forms.Button
End Class
