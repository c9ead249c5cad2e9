<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class pnlStageExport
    Inherits TPDx.pnlBase

    'UserControl1 overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(pnlStageExport))
        Me.tlpStage3 = New System.Windows.Forms.TableLayoutPanel
        Me.tvwSystems = New EDSL.Controls.Tree.TreeViewAdv
        Me.colSystem = New EDSL.Controls.Tree.TreeColumn
        Me.colAction = New EDSL.Controls.Tree.TreeColumn
        Me.nodIcon = New EDSL.Controls.Tree.NodeControls.NodeIcon
        Me.nodSystem = New EDSL.Controls.Tree.NodeControls.NodeTextBox
        Me.nodState = New EDSL.Controls.Tree.NodeControls.NodeIcon
        Me.nodAction = New EDSL.Controls.Tree.NodeControls.NodeTextBox
        Me.btnGenerate = New System.Windows.Forms.Button
        Me.grpFile = New System.Windows.Forms.GroupBox
        Me.tlpFile = New System.Windows.Forms.TableLayoutPanel
        Me.txtFile = New System.Windows.Forms.TextBox
        Me.btnFile = New System.Windows.Forms.Button
        Me.lblFile = New System.Windows.Forms.Label
        Me.dlgOpen = New System.Windows.Forms.OpenFileDialog
        Me.dlgSave = New System.Windows.Forms.SaveFileDialog
        Me.imgsIcons = New System.Windows.Forms.ImageList(Me.components)
        Me.tlpStage3.SuspendLayout()
        Me.grpFile.SuspendLayout()
        Me.tlpFile.SuspendLayout()
        Me.SuspendLayout()
        '
        'tlpStage3
        '
        Me.tlpStage3.ColumnCount = 3
        Me.tlpStage3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpStage3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpStage3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpStage3.Controls.Add(Me.tvwSystems, 1, 3)
        Me.tlpStage3.Controls.Add(Me.btnGenerate, 1, 5)
        Me.tlpStage3.Controls.Add(Me.grpFile, 1, 1)
        Me.tlpStage3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpStage3.Location = New System.Drawing.Point(0, 0)
        Me.tlpStage3.Name = "tlpStage3"
        Me.tlpStage3.RowCount = 7
        Me.tlpStage3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpStage3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 77.0!))
        Me.tlpStage3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpStage3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpStage3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpStage3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 31.0!))
        Me.tlpStage3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpStage3.Size = New System.Drawing.Size(654, 487)
        Me.tlpStage3.TabIndex = 0
        '
        'tvwSystems
        '
        Me.tvwSystems.BackColor = System.Drawing.SystemColors.Window
        Me.tvwSystems.Columns.Add(Me.colSystem)
        Me.tvwSystems.Columns.Add(Me.colAction)
        Me.tvwSystems.DefaultToolTipProvider = Nothing
        Me.tvwSystems.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvwSystems.DragDropMarkColor = System.Drawing.Color.Black
        Me.tvwSystems.FullRowSelect = True
        Me.tvwSystems.LineColor = System.Drawing.SystemColors.ControlDark
        Me.tvwSystems.Location = New System.Drawing.Point(23, 120)
        Me.tvwSystems.Model = Nothing
        Me.tvwSystems.Name = "tvwSystems"
        Me.tvwSystems.NodeControls.Add(Me.nodIcon)
        Me.tvwSystems.NodeControls.Add(Me.nodSystem)
        Me.tvwSystems.NodeControls.Add(Me.nodState)
        Me.tvwSystems.NodeControls.Add(Me.nodAction)
        Me.tvwSystems.SelectedNode = Nothing
        Me.tvwSystems.ShowLines = False
        Me.tvwSystems.ShowPlusMinus = False
        Me.tvwSystems.Size = New System.Drawing.Size(608, 293)
        Me.tvwSystems.TabIndex = 1
        Me.tvwSystems.Text = "tvwSystems"
        Me.tvwSystems.UseColumns = True
        '
        'colSystem
        '
        Me.colSystem.Header = "System"
        Me.colSystem.SortOrder = System.Windows.Forms.SortOrder.None
        Me.colSystem.TooltipText = Nothing
        Me.colSystem.Width = 500
        '
        'colAction
        '
        Me.colAction.Header = "Current Status"
        Me.colAction.SortOrder = System.Windows.Forms.SortOrder.None
        Me.colAction.TooltipText = Nothing
        Me.colAction.Width = 150
        '
        'nodIcon
        '
        Me.nodIcon.DataPropertyName = "Image"
        Me.nodIcon.LeftMargin = 1
        Me.nodIcon.ParentColumn = Me.colSystem
        '
        'nodSystem
        '
        Me.nodSystem.DataPropertyName = "Text"
        Me.nodSystem.EditEnabled = False
        Me.nodSystem.IncrementalSearchEnabled = True
        Me.nodSystem.LeftMargin = 3
        Me.nodSystem.ParentColumn = Me.colSystem
        '
        'nodState
        '
        Me.nodState.DataPropertyName = "StateImage"
        Me.nodState.LeftMargin = 1
        Me.nodState.ParentColumn = Me.colAction
        '
        'nodAction
        '
        Me.nodAction.DataPropertyName = "CurrentAction"
        Me.nodAction.EditEnabled = False
        Me.nodAction.IncrementalSearchEnabled = True
        Me.nodAction.LeftMargin = 3
        Me.nodAction.ParentColumn = Me.colAction
        '
        'btnGenerate
        '
        Me.btnGenerate.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnGenerate.Image = CType(resources.GetObject("btnGenerate.Image"), System.Drawing.Image)
        Me.btnGenerate.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnGenerate.Location = New System.Drawing.Point(543, 439)
        Me.btnGenerate.Name = "btnGenerate"
        Me.btnGenerate.Size = New System.Drawing.Size(88, 25)
        Me.btnGenerate.TabIndex = 2
        Me.btnGenerate.Text = "Generate"
        Me.btnGenerate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnGenerate.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnGenerate.UseVisualStyleBackColor = True
        '
        'grpFile
        '
        Me.grpFile.Controls.Add(Me.tlpFile)
        Me.grpFile.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpFile.Location = New System.Drawing.Point(23, 23)
        Me.grpFile.Name = "grpFile"
        Me.grpFile.Size = New System.Drawing.Size(608, 71)
        Me.grpFile.TabIndex = 3
        Me.grpFile.TabStop = False
        '
        'tlpFile
        '
        Me.tlpFile.ColumnCount = 2
        Me.tlpFile.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpFile.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.tlpFile.Controls.Add(Me.txtFile, 0, 1)
        Me.tlpFile.Controls.Add(Me.btnFile, 1, 1)
        Me.tlpFile.Controls.Add(Me.lblFile, 0, 0)
        Me.tlpFile.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpFile.Location = New System.Drawing.Point(3, 16)
        Me.tlpFile.Name = "tlpFile"
        Me.tlpFile.RowCount = 2
        Me.tlpFile.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.tlpFile.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.tlpFile.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpFile.Size = New System.Drawing.Size(602, 52)
        Me.tlpFile.TabIndex = 0
        '
        'txtFile
        '
        Me.txtFile.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtFile.Location = New System.Drawing.Point(3, 28)
        Me.txtFile.Name = "txtFile"
        Me.txtFile.ReadOnly = True
        Me.txtFile.Size = New System.Drawing.Size(566, 20)
        Me.txtFile.TabIndex = 2
        '
        'btnFile
        '
        Me.btnFile.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnFile.Location = New System.Drawing.Point(575, 28)
        Me.btnFile.Name = "btnFile"
        Me.btnFile.Size = New System.Drawing.Size(24, 21)
        Me.btnFile.TabIndex = 3
        Me.btnFile.Text = "..."
        Me.btnFile.UseVisualStyleBackColor = True
        '
        'lblFile
        '
        Me.lblFile.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblFile.AutoSize = True
        Me.lblFile.Location = New System.Drawing.Point(3, 6)
        Me.lblFile.Name = "lblFile"
        Me.lblFile.Size = New System.Drawing.Size(200, 13)
        Me.lblFile.TabIndex = 4
        Me.lblFile.Text = "Systems File to be Created / Overwritten:"
        '
        'dlgOpen
        '
        Me.dlgOpen.DefaultExt = "tpd"
        Me.dlgOpen.FileName = "OpenFileDialog1"
        Me.dlgOpen.Filter = "TPD Files (*.tpd)|*.tpd"
        '
        'dlgSave
        '
        Me.dlgSave.DefaultExt = "tpd"
        Me.dlgSave.Filter = "TPD Files (*.tpd)|*.tpd"
        '
        'imgsIcons
        '
        Me.imgsIcons.ImageStream = CType(resources.GetObject("imgsIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgsIcons.TransparentColor = System.Drawing.Color.Transparent
        Me.imgsIcons.Images.SetKeyName(0, "line")
        Me.imgsIcons.Images.SetKeyName(1, "tick")
        Me.imgsIcons.Images.SetKeyName(2, "cross")
        '
        'pnlStageExport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tlpStage3)
        Me.Name = "pnlStageExport"
        Me.Size = New System.Drawing.Size(654, 487)
        Me.tlpStage3.ResumeLayout(False)
        Me.grpFile.ResumeLayout(False)
        Me.tlpFile.ResumeLayout(False)
        Me.tlpFile.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tlpStage3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tvwSystems As EDSL.Controls.Tree.TreeViewAdv
    Friend WithEvents btnGenerate As System.Windows.Forms.Button
    Friend WithEvents grpFile As System.Windows.Forms.GroupBox
    Friend WithEvents tlpFile As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents txtFile As System.Windows.Forms.TextBox
    Friend WithEvents btnFile As System.Windows.Forms.Button
    Friend WithEvents colSystem As EDSL.Controls.Tree.TreeColumn
    Friend WithEvents dlgOpen As System.Windows.Forms.OpenFileDialog
    Friend WithEvents dlgSave As System.Windows.Forms.SaveFileDialog
    Friend WithEvents nodIcon As EDSL.Controls.Tree.NodeControls.NodeIcon
    Friend WithEvents nodSystem As EDSL.Controls.Tree.NodeControls.NodeTextBox
    Friend WithEvents colAction As EDSL.Controls.Tree.TreeColumn
    Friend WithEvents nodAction As EDSL.Controls.Tree.NodeControls.NodeTextBox
    Friend WithEvents nodState As EDSL.Controls.Tree.NodeControls.NodeIcon
    Friend WithEvents lblFile As System.Windows.Forms.Label
    Friend WithEvents imgsIcons As ImageList
End Class
