' Lets the user assign cooling coils and chilled beams to cooling circuits by dragging them
' between two trees. tvwComponents lists the components with no valid circuit group, under their
' HVAC system. tvwCircuits lists each cool or refrigerant group at the root, with its assigned
' components beneath it. InitTrees rebuilds both tree models from TheProject, so the trees are
' views and the components' CoolGroup or RefrigerantGroup references are the real state. Drag
' handlers change those references and move nodes directly, while removal and circuit creation
' change the project and then rebuild. Selecting a circuit shows its properties in pgCircuit and a
' diagram in circPanel, and ValidatePage checks assignments and circuit values.
Imports EDSL.Controls.Tree.NodeControls
Imports System.Globalization
Imports System.Threading
Imports EDSL.Controls.Tree

Public Class pnlStageCoolCircs
    Inherits pnlBase

    ''' <summary>
    ''' Model for the left tree: one plain Node per HVAC system, holding only the components that
    ''' InitTrees did not place under a circuit group.
    ''' </summary>
    Private componentModel As New TreeModel
    ''' <summary>
    ''' Model for the right tree: one CircuitNode per cool or refrigerant group whose Circuit is
    ''' set, with the group in Tag and the assigned component nodes as its children.
    ''' </summary>
    Private circuitModel As New TreeModel

    ''' <summary>
    ''' Tree that started the current drag, set in each ItemDrag handler. tvwSystems_DragDrop uses
    ''' it to choose how to pull component nodes out of the dragged selection, and
    ''' tvwZones_DragEnter refuses drops that did not start in tvwCircuits.
    ''' </summary>
    Private dragSource As TreeViewAdv

    ''' <summary>
    ''' True while the code itself changes the circuit selection or the grid.
    ''' pgCircuit_SelectedGridItemChanged returns at once while it is set, so those changes do not
    ''' open profile editor dialogs.
    ''' </summary>
    Dim bInit As Boolean = False

    Private rm As System.Resources.ResourceManager = My.Resources.Resources.ResourceManager
    ''' <summary>
    ''' Bitmap currently shown in circPanel, kept so that UpdateImage can dispose of it once a new
    ''' one replaces it.
    ''' </summary>
    Private shownImage As Bitmap = Nothing

    ''' <summary>
    ''' Cleans the project data and rebuilds both trees. When nothing is selected in the circuit
    ''' tree, it selects the first root node with bInit raised, which fills the grid and the image
    ''' without opening dialogs. Always returns True.
    ''' </summary>
    Public Overrides Function Initialise() As Boolean
        TheProject.PurgeBadData()
        InitTrees()
        If tvwCircuits.SelectedNode Is Nothing Then
            bInit = True
            If tvwCircuits.Root IsNot Nothing Then
                If tvwCircuits.Root.Children.Count > 0 Then
                    tvwCircuits.SelectedNode = tvwCircuits.Root.Children.Item(0)
                End If
            End If
            bInit = False
        End If
        ActiveGrid = pgCircuit
        Return True
    End Function

#Region "Trees"

    ''' <summary>
    ''' Rebuilds both tree models from the project. Group nodes are built first and recorded in a
    ''' dictionary, so AddComp can place each component under the node of the group it references.
    ''' Components whose group has no node stay in the left tree under their system.
    ''' </summary>
    Private Sub InitTrees()
        componentModel.Nodes.Clear()
        circuitModel.Nodes.Clear()

        ' Add Circuits
        Dim htCoolGroupCircuitNode As New Dictionary(Of BaseGroup, CircuitNode)
        ' Cool groups without a circuit are collected here and removed after the loop, because
        ' removing them from CoolGroups inside the For Each over it would break the enumeration.
        Dim colRogueCoolGroups As New ObjectModel.Collection(Of BaseGroup)
        For Each grp As CoolGroup In TheProject.Plantroom.CoolGroups
            If grp.Circuit Is Nothing Then
                ' Delete Groups with no Circuit
                colRogueCoolGroups.Add(grp)
            Else
                Dim circNode As New CircuitNode(grp.Circuit.Name, False, True, False)
                circNode.Image = imgs.Images("coolcirc")
                circNode.Tag = grp
                circNode.Details = grp.Circuit.TypeStr
                ' Dictionary.Add throws if the same group is met twice, so each group must appear
                ' only once across CoolGroups and RefrigerantGroups.
                htCoolGroupCircuitNode.Add(grp, circNode)
                circuitModel.Nodes.Add(circNode)
            End If
        Next
        For Each grp As RefGroup In TheProject.Plantroom.RefrigerantGroups
            ' Refrigerant groups without a circuit get no node, but unlike cool groups they are
            ' left in the project.
            If grp.Circuit Is Nothing Then
            Else
                Dim circNode As New CircuitNode(grp.Circuit.Name, False, True, True)
                circNode.Image = imgs.Images("refcirc")
                circNode.Tag = grp
                circNode.Details = grp.Circuit.TypeStr
                htCoolGroupCircuitNode.Add(grp, circNode)
                circuitModel.Nodes.Add(circNode)
            End If
        Next
        For i As Integer = colRogueCoolGroups.Count - 1 To 0 Step -1
            TheProject.Plantroom.CoolGroups.Remove(colRogueCoolGroups(i))
        Next

        ' Add Components
        For Each sys As HVACSystem In TheProject.Systems
            ' Count is used as a Boolean. Systems with no zones are skipped entirely, so none of
            ' their components reach either tree.
            If sys.Zones.Count Then
                Dim sysnode As New Node
                sysnode.Text = sys.Name & " [" & sys.TypeStr & "]"
                sysnode.Image = imgs.Images("system")
                sysnode.Tag = sys

                ' Add all SYSTEM components (not in members)
                For Each comp As compBase In sys.Components
                    ' System-level components are passed with no member. Where AddComp checks for
                    ' a member, the details text then falls back to the system name alone.
                    AddComp(comp, sys, sysnode, htCoolGroupCircuitNode)
                Next

                ' Add all MEMBER components
                For Each mem As HVACSystemMember In sys.Members
                    For Each comp As compBase In mem.Components
                        AddComp(comp, sys, sysnode, htCoolGroupCircuitNode, mem)
                    Next
                Next

                ' A system node is kept only if at least one of its components was left
                ' unassigned. A system whose components all sit under circuits does not appear in
                ' the left tree.
                If sysnode.Nodes.Count > 0 Then componentModel.Nodes.Add(sysnode)
            End If
        Next

        ' The models are assigned only after they are filled, and then every level is expanded so
        ' the whole rebuilt structure is visible.
        tvwComponents.Model = componentModel
        tvwComponents.ExpandAll()

        tvwCircuits.Model = circuitModel
        tvwCircuits.ExpandAll()
    End Sub

    ''' <summary>
    ''' Places one component node in the trees. Cooling coils take one of three branches, chosen by
    ''' the launch client and the system type; chilled beams follow the pattern of the last branch.
    ''' Other component types get no node. In the second and third branches, and for chilled beams,
    ''' a reference to a group that has no circuit node is reset to Nothing and the node goes back
    ''' under the system. This keeps the project data and the trees in step.
    ''' </summary>
    Private Sub AddComp(ByVal _comp As compBase, _
                        ByVal _system As HVACSystem, _
                        ByVal _sysnode As Node, _
                        ByVal grps As Dictionary(Of BaseGroup, CircuitNode), _
                        Optional ByVal _member As HVACSystemMember = Nothing)
        Select Case _comp.ComponentType
            Case tpdxEnums.ComponentType.CoolCoil
                Dim coolingCoil As compCoolCoil = _comp
                ' Applies to VRF and the four baseline system types outside UKBRStudio. The coil's
                ' refrigerant group is copied from the matching member's coil. The VRF cases add
                ' no node, so those coils appear in neither tree. The baseline cases attach a DX
                ' node under the refrigerant group's circuit node.
                If LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio AndAlso (_system.Type = tpdxEnums.SystemType.sysVRF Or _system.Type = tpdxEnums.SystemType.sysVRFMechVent Or _system.Type = tpdxEnums.SystemType.sysVRFGrpMechVent Or _system.Type = tpdxEnums.SystemType.sysBaseline1 Or _system.Type = tpdxEnums.SystemType.sysBaseline2 Or _system.Type = tpdxEnums.SystemType.sysBaseline3 Or _system.Type = tpdxEnums.SystemType.sysBaseline4) Then
                    Select Case _system.Type
                        Case tpdxEnums.SystemType.sysVRF
                            Dim vrfMem As sysVRFMember = _member
                            coolingCoil.RefrigerantGroup = vrfMem.HeatingCoil.RefrigerantGroup
                        Case tpdxEnums.SystemType.sysVRFMechVent
                            Dim vrfMVMem As sysVRFMechVentMember = _member
                            coolingCoil.RefrigerantGroup = vrfMVMem.HeatingCoil.RefrigerantGroup
                        Case tpdxEnums.SystemType.sysVRFGrpMechVent
                            Dim vrfGMVMem As sysVRFGrpMechVentMember = _member
                            coolingCoil.RefrigerantGroup = vrfGMVMem.HeatingCoil.RefrigerantGroup

                        Case tpdxEnums.SystemType.sysBaseline1
                            Dim ptacMem As npoPTACMember = _member
                            coolingCoil.RefrigerantGroup = ptacMem.CoolingCoil.RefrigerantGroup
                            Dim circNode2 As New CircuitNode(coolingCoil.Name, False, False, True)
                            circNode2.Tag = coolingCoil
                            circNode2.Image = imgs.Images("dx")
                            circNode2.Details = _system.Name & ", " & _member.Zone.Name

                            ' The refrigerant group must already have a node in grps, because this
                            ' branch does no ContainsKey check and Item throws for a missing key.
                            grps.Item(coolingCoil.RefrigerantGroup).Nodes.Add(circNode2)
                        Case tpdxEnums.SystemType.sysBaseline2
                            Dim ptacMem As npoPTHPMember = _member
                            coolingCoil.RefrigerantGroup = ptacMem.CoolingCoil.RefrigerantGroup
                            Dim circNode2 As New CircuitNode(coolingCoil.Name, False, False, True)
                            circNode2.Tag = coolingCoil
                            circNode2.Image = imgs.Images("dx")
                            circNode2.Details = _system.Name & ", " & _member.Zone.Name

                            grps.Item(coolingCoil.RefrigerantGroup).Nodes.Add(circNode2)
                        Case tpdxEnums.SystemType.sysBaseline3
                            Dim ptacMem As npoPSZACMember = _member
                            coolingCoil.RefrigerantGroup = ptacMem.CoolingCoil.RefrigerantGroup
                            Dim circNode2 As New CircuitNode(coolingCoil.Name, False, False, True)
                            circNode2.Tag = coolingCoil
                            circNode2.Image = imgs.Images("dx")
                            circNode2.Details = _system.Name & ", " & _member.Zone.Name

                            grps.Item(coolingCoil.RefrigerantGroup).Nodes.Add(circNode2)
                        Case tpdxEnums.SystemType.sysBaseline4
                            Dim ptacMem As npoPSZHPMember = _member
                            coolingCoil.RefrigerantGroup = ptacMem.CoolingCoil.RefrigerantGroup
                            Dim circNode2 As New CircuitNode(coolingCoil.Name, False, False, True)
                            circNode2.Tag = coolingCoil
                            circNode2.Image = imgs.Images("dx")
                            circNode2.Details = _system.Name & ", " & _member.Zone.Name

                            grps.Item(coolingCoil.RefrigerantGroup).Nodes.Add(circNode2)
                    End Select
                ElseIf LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio AndAlso (_system.Type = tpdxEnums.SystemType.sysBaseline5 Or _system.Type = tpdxEnums.SystemType.sysBaseline6) Then
                    Dim circNode2 As New CircuitNode(coolingCoil.Name, False, False, False)
                    If _member IsNot Nothing Then
                        circNode2.Details = _system.Name & ", " & _member.Zone.Name
                    Else
                        circNode2.Details = _system.Name
                    End If
                    circNode2.Tag = coolingCoil
                    circNode2.Image = imgs.Images("dx")
                    ' An unset refrigerant group means the coil is unassigned, so its node goes
                    ' under the system in the left tree.
                    If coolingCoil.RefrigerantGroup Is Nothing Then
                        _sysnode.Nodes.Add(circNode2)
                    Else
                        ' ContainsKey fails when the group got no circuit node, for example a
                        ' refrigerant group without a circuit. The coil's reference is then
                        ' cleared, so it counts as unassigned from now on.
                        If coolingCoil.RefrigerantGroup IsNot Nothing AndAlso grps.ContainsKey(coolingCoil.RefrigerantGroup) Then
                            grps.Item(coolingCoil.RefrigerantGroup).Nodes.Add(circNode2)
                        Else
                            coolingCoil.RefrigerantGroup = Nothing
                            _sysnode.Nodes.Add(circNode2)
                        End If
                    End If
                Else
                    ' All remaining cases, including every coil under UKBRStudio, use the coil's
                    ' CoolGroup rather than a refrigerant group.
                    Dim circNode As New CircuitNode(coolingCoil.Name, False, False, False)
                    If _member IsNot Nothing Then
                        circNode.Details = _system.Name & ", " & _member.Zone.Name
                    Else
                        circNode.Details = _system.Name
                    End If
                    circNode.Tag = coolingCoil
                    circNode.Image = imgs.Images("coolcoil")
                    ' Add Components to Group
                    If coolingCoil.CoolGroup Is Nothing Then
                        _sysnode.Nodes.Add(circNode)
                    Else
                        If coolingCoil.CoolGroup IsNot Nothing AndAlso grps.ContainsKey(coolingCoil.CoolGroup) Then
                            grps.Item(coolingCoil.CoolGroup).Nodes.Add(circNode)
                        Else
                            ' This changes the project data, not just the view. A coil that
                            ' pointed at a group with no node, such as a cool group InitTrees just
                            ' deleted for lacking a circuit, becomes unassigned.
                            coolingCoil.CoolGroup = Nothing
                            _sysnode.Nodes.Add(circNode)
                        End If
                    End If
                End If
            Case tpdxEnums.ComponentType.ChilledBeam
                Dim chilledBeam As compChilledBeam = _comp
                ' Chilled beams are handled like the general cooling coil branch, through their
                ' CoolGroup and with the same image.
                Dim circNode As New CircuitNode(chilledBeam.Name, False, False, False)
                If _member IsNot Nothing Then
                    circNode.Details = _system.Name & ", " & _member.Zone.Name
                Else
                    circNode.Details = _system.Name
                End If
                circNode.Tag = chilledBeam
                circNode.Image = imgs.Images("coolcoil")
                ' Add Components to Group
                If chilledBeam.CoolGroup Is Nothing Then
                    _sysnode.Nodes.Add(circNode)
                Else
                    If chilledBeam.CoolGroup IsNot Nothing AndAlso grps.ContainsKey(chilledBeam.CoolGroup) Then
                        grps.Item(chilledBeam.CoolGroup).Nodes.Add(circNode)
                    Else
                        chilledBeam.CoolGroup = Nothing
                        _sysnode.Nodes.Add(circNode)
                    End If
                End If
        End Select

    End Sub

    Private Sub btnExpandZones_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExpandComps.Click
        tvwComponents.ExpandAll()
    End Sub

    Private Sub btnCollapseZones_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCollapseComps.Click
        tvwComponents.CollapseAll()
    End Sub

    ''' <summary>
    ''' Both refresh buttons rebuild both models from the project, discarding any node arrangement
    ''' not yet reflected in the components' group references.
    ''' </summary>
    Private Sub btnRefreshZones_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefreshComps.Click
        InitTrees()
    End Sub

    ''' <summary>
    ''' The circuit toolbar's remove button, the Remove button and the Delete key all go through
    ''' RemoveSystems.
    ''' </summary>
    Private Sub btnRemSys_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemCirc.Click
        RemoveSystems()
    End Sub

    Private Sub btnSysExpand_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCircExpand.Click
        tvwCircuits.ExpandAll()
    End Sub

    Private Sub btnSysCollapse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCircCollapse.Click
        tvwCircuits.CollapseAll()
    End Sub

    Private Sub btnSysRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCircRefresh.Click
        InitTrees()
    End Sub


#End Region

#Region "Dragging"

    ''' <summary>
    ''' Starts a drag of every selected component node. The data object is the SelectedNodes
    ''' collection, which both DragEnter handlers test for by type.
    ''' </summary>
    Private Sub tvwZones_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles tvwComponents.ItemDrag
        dragSource = tvwComponents
        tvwComponents.DoDragDrop(tvwComponents.SelectedNodes, DragDropEffects.All)
    End Sub

    ''' <summary>
    ''' The circuit tree accepts drops from either tree, as long as the data is the collection of
    ''' TreeNodeAdv that SelectedNodes returns.
    ''' </summary>
    Private Sub tvwSystems_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles tvwCircuits.DragEnter
        If e.Data.GetDataPresent(GetType(ObjectModel.ReadOnlyCollection(Of TreeNodeAdv))) Then
            e.Effect = DragDropEffects.Move
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Assigns the dragged components to the group under the drop point. The target is resolved
    ''' from the dropped-on node to its group, and refrigerant or locked targets are refused. Any
    ''' failure while resolving, for example a drop on empty space where DropPosition has no node,
    ''' instead creates a new cool group with a single-chiller circuit. The source nodes are checked
    ''' for locked circuits before anything changes; then each coil or chilled beam gets the group
    ''' and its node moves under the group node.
    ''' </summary>
    Private Sub tvwSystems_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles tvwCircuits.DragDrop

        ' Check if you have dropped on a node
        Dim rm As System.Resources.ResourceManager = My.Resources.Resources.ResourceManager
        Dim circGroup As BaseGroup = Nothing
        Dim substituteCircuit As Boolean = False

        Dim circNode As CircuitNode = Nothing
        Try
            ' DropPosition.Node is the view node, and its Tag is the CircuitNode model node.
            circNode = tvwCircuits.DropPosition.Node.Tag

            ' If this is referring to the circuit, refer it to the circuit group
            If circNode.IsCircuit Then circNode = circNode.Nodes(0)
            ' A component node is replaced by its parent, so a drop on a component targets the
            ' group that contains it.
            If Not circNode.IsCircuit And Not circNode.IsGroup Then circNode = circNode.Parent

            circGroup = circNode.Tag

            ' Refrigerant groups cannot receive dropped components, so the drop is ignored.
            If circNode.IsRefrigerant Then Exit Sub

            If circGroup IsNot Nothing Then
                If circGroup.Circuit.Locked Then
                    MsgBox(rm.GetString("LBL_CannotModifyContentsOfASHRAECircuits"))
                    Exit Sub
                End If
            End If

        Catch ex As Exception
            ' If no group has been created, assume a substitute circuit should be created
            ' to hand to the dropped nodes
            substituteCircuit = True
            ' The new group is not yet in the project. It gets a circuit and a tree node only
            ' after the source checks pass, in the substituteCircuit block below.
            circGroup = New CoolGroup
        End Try

        ' If this is the first node to be added, create a circuit there
        Dim dragNodes As Collections.ObjectModel.Collection(Of Node) = Nothing
        ' Component nodes are pulled from the selection differently per source. GetNodesFromRight
        ' skips group and circuit nodes. GetNodesFromLeft keeps only CircuitNode objects with a
        ' tag, which leaves out system nodes.
        If dragSource Is tvwCircuits Then
            ' Nodes being transferred from right to right
            dragNodes = GetNodesFromRight(e.Data.GetData(GetType(ObjectModel.ReadOnlyCollection(Of TreeNodeAdv))))
        Else
            ' Nodes being transferred from left to right
            dragNodes = GetNodesFromLeft(e.Data.GetData(GetType(ObjectModel.ReadOnlyCollection(Of TreeNodeAdv))))
        End If

        ' Refuses the whole drop if any dragged node sits under a locked circuit. A node from the
        ' left tree has a system node as parent, whose tag is an HVACSystem. The cast to BaseGroup
        ' then fails and the empty Catch lets the node through.
        For Each nd As CircuitNode In dragNodes
            Try
                Dim parentNode As Node = nd.Parent
                Dim parentGroup As BaseGroup = parentNode.Tag
                If parentGroup IsNot Nothing Then
                    If parentGroup.Circuit.Locked Then
                        MsgBox(rm.GetString("LBL_CannotModifyContentsOfASHRAECircuits"))
                        Exit Sub
                    End If
                End If
            Catch ex As Exception
            End Try
        Next

        If substituteCircuit Then
            ' The circuit is built on the new group and registered through NewCircuit. Its group
            ' node is added at the root so the dragged nodes have a parent to go under.
            Dim cct = New ccircOneChiller(circGroup)
            NewCircuit(cct)
            circNode = New CircuitNode(circGroup.Circuit.Name, False, True, False)
            circNode.Image = imgs.Images("coolcirc")
            circNode.Tag = circGroup
            circNode.Details = circGroup.Circuit.TypeStr
            circuitModel.Nodes.Add(circNode)
        End If

        ' Layout is suspended on both trees while the nodes move, so they are not laid out again
        ' for each node.
        tvwCircuits.SuspendLayout()
        tvwComponents.SuspendLayout()

        ' Add the selected nodes to the circuit
        For Each nd As Node In dragNodes
            Try
                Dim BaseComp As compBase = nd.Tag
                Dim oldpnode As Node = nd.Parent

                ' Add Components to Group
                Select Case BaseComp.ComponentType
                    Case tpdxEnums.ComponentType.CoolCoil
                        Dim nodcoolcoil As compCoolCoil = BaseComp
                        nodcoolcoil.CoolGroup = circGroup
                        ' Other component types match no case and stay where they were.
                        circNode.Nodes.Add(nd)
                    Case tpdxEnums.ComponentType.ChilledBeam
                        Dim chilledbeam As compChilledBeam = nd.Tag
                        chilledbeam.CoolGroup = circGroup
                        circNode.Nodes.Add(nd)
                End Select

                ' When the move leaves a plain system node with no children, that node is removed
                ' so empty systems do not linger in the left tree. Emptied group nodes are
                ' CircuitNode objects and are kept.
                If oldpnode.Nodes.Count = 0 Then
                    If oldpnode.GetType IsNot GetType(CircuitNode) Then oldpnode.Parent.Nodes.Remove(oldpnode)
                End If
            Catch ex As Exception
            End Try
        Next

        tvwCircuits.ResumeLayout()
        tvwComponents.ResumeLayout()

        ' Reselects the target group's root node with bInit raised. nd.Tag.Tag is late-bound from
        ' the view node to the model node to its group, and is compared by reference.
        For Each nd As TreeNodeAdv In tvwCircuits.Root.Children
            If nd.Tag.Tag Is circGroup Then
                bInit = True
                tvwCircuits.SelectedNode = nd
                bInit = False
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Collects component nodes from a selection in the circuit tree. For each selected node it
    ''' looks at the node itself and two levels below it, keeping only nodes that are neither
    ''' circuits nor groups. Example: selecting one group node with three coils gives those three
    ''' coils, while selecting a single coil gives that coil. Grandchildren are added before
    ''' children, and the selected node comes last.
    ''' </summary>
    Private Function GetNodesFromRight(ByVal data As ObjectModel.ReadOnlyCollection(Of TreeNodeAdv)) As Collections.ObjectModel.Collection(Of Node)
        Dim dragNodes As New Collections.ObjectModel.Collection(Of Node)
        For Each selnode As TreeNodeAdv In data
            Dim topNode As CircuitNode = selnode.Tag
            ' Every child is cast to CircuitNode, which relies on the circuit tree holding only
            ' CircuitNode objects, as InitTrees and AddComp build it.
            For Each n1 As CircuitNode In topNode.Nodes
                For Each n2 As CircuitNode In n1.Nodes
                    If Not n2.IsCircuit And Not n2.IsGroup Then dragNodes.Add(n2)
                Next
                If Not n1.IsCircuit And Not n1.IsGroup Then dragNodes.Add(n1)
            Next
            If Not topNode.IsCircuit And Not topNode.IsGroup Then dragNodes.Add(topNode)
        Next
        Return dragNodes
    End Function

    ''' <summary>
    ''' Collects component nodes from a selection in the component tree, using the same two-level
    ''' walk. Only nodes whose exact runtime type is CircuitNode and whose Tag is set qualify.
    ''' System nodes are plain Node objects, so selecting a system drags all of its listed
    ''' components.
    ''' </summary>
    Private Function GetNodesFromLeft(ByVal data As ObjectModel.ReadOnlyCollection(Of TreeNodeAdv)) As Collections.ObjectModel.Collection(Of Node)
        Dim dragNodes As New Collections.ObjectModel.Collection(Of Node)
        For Each selnode As TreeNodeAdv In data
            Dim topNode As Node = selnode.Tag
            For Each n1 As Node In topNode.Nodes
                For Each n2 As Node In n1.Nodes
                    If n2.Tag IsNot Nothing AndAlso n2.GetType Is GetType(CircuitNode) Then dragNodes.Add(n2)
                Next
                If n1.Tag IsNot Nothing AndAlso n1.GetType Is GetType(CircuitNode) Then dragNodes.Add(n1)
            Next
            If topNode.Tag IsNot Nothing AndAlso topNode.GetType Is GetType(CircuitNode) Then dragNodes.Add(topNode)
        Next
        Return dragNodes
    End Function

    ''' <summary>
    ''' Drags from the circuit tree use the same data format. They can be dropped back on the
    ''' circuit tree to move components between groups, or on the component tree to unassign them.
    ''' </summary>
    Private Sub tvwSystems_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles tvwCircuits.ItemDrag
        dragSource = tvwCircuits
        tvwCircuits.DoDragDrop(tvwCircuits.SelectedNodes, DragDropEffects.All)
    End Sub

    ''' <summary>
    ''' The component tree accepts only drops that began in the circuit tree, so a drag within the
    ''' left tree shows no drop effect.
    ''' </summary>
    Private Sub tvwZones_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles tvwComponents.DragEnter
        If e.Data.GetDataPresent(GetType(ObjectModel.ReadOnlyCollection(Of TreeNodeAdv))) And dragSource Is tvwCircuits Then
            e.Effect = DragDropEffects.Move
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Unassigns the dragged components and returns their nodes to their systems in the left tree.
    ''' Every parent group is checked first, so one locked circuit cancels the whole drop before any
    ''' change. For each node, the component's group is cleared and the node leaves its group. The
    ''' owning system is then found by reference, and the node is added under that system's node,
    ''' which is created if needed.
    ''' </summary>
    Private Sub tvwZones_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles tvwComponents.DragDrop
        Dim dragNodes As Collections.ObjectModel.Collection(Of Node)
        Dim data As ObjectModel.ReadOnlyCollection(Of TreeNodeAdv) = e.Data.GetData(GetType(ObjectModel.ReadOnlyCollection(Of TreeNodeAdv)))
        dragNodes = GetNodesFromRight(data)

        For Each nd As CircuitNode In dragNodes
            Dim grp As BaseGroup
            ' The cast and the Circuit access rely on each node from GetNodesFromRight sitting
            ' under a CircuitNode whose Tag is a group.
            Dim parentNode As CircuitNode = nd.Parent
            grp = parentNode.Tag
            If grp.Circuit.Locked Then
                MsgBox(rm.GetString("LBL_CannotModifyContentsOfASHRAECircuits"))
                Exit Sub
            End If
        Next

        ' Return the nodes to their systems
        For Each nd As CircuitNode In dragNodes
            Try
                Dim parentNode As Node
                ' A cooling coil or a chilled beam: both hold their circuit's group in CoolGroup.
                Dim coolComp As Object = nd.Tag
                ' Late binding lets the same line clear the group for either component type
                ' without a cast.
                coolComp.CoolGroup = Nothing
                parentNode = nd.Parent
                parentNode.Nodes.Remove(nd)

                ' Find the system that holds the component
                Dim sysNode As Node
                Dim owner As HVACSystem = Nothing
                ' Exit For leaves only the innermost loop, so the owner test is repeated after
                ' each loop level to stop the whole search at the first match.
                For Each sys As HVACSystem In TheProject.Systems
                    For Each comp As compBase In sys.Components
                        If comp Is coolComp Then
                            owner = sys
                            Exit For
                        End If
                    Next
                    If owner IsNot Nothing Then Exit For
                    For Each mem As HVACSystemMember In sys.Members
                        For Each comp As compBase In mem.Components
                            If comp Is coolComp Then
                                owner = sys
                                Exit For
                            End If
                        Next
                        If owner IsNot Nothing Then Exit For
                    Next
                    If owner IsNot Nothing Then Exit For
                Next

                sysNode = Nothing
                ' Matches the owner by reference against the system nodes already in the left
                ' tree. A system that had no unassigned components has no node yet, so one is
                ' built here the same way InitTrees builds it.
                For Each existingNode As Node In componentModel.Nodes
                    If existingNode.Tag Is owner Then
                        sysNode = existingNode
                        Exit For
                    End If
                Next
                If sysNode Is Nothing Then
                    sysNode = New Node
                    sysNode.Text = owner.Name & " [" & owner.TypeStr & "]"
                    sysNode.Image = imgs.Images("system")
                    sysNode.Tag = owner
                    componentModel.Nodes.Add(sysNode)
                End If
                sysNode.Nodes.Add(nd)
            Catch ex As Exception
            End Try
        Next
    End Sub

#End Region

#Region "Validation"

    ''' <summary>
    ''' Rebuilds the trees, then checks in order. Under UKBRStudio, every component must be
    ''' assigned. Every non-refrigerant group node whose circuit is not exported must have at least
    ''' one component. Each non-exported single-chiller or NPOWS chiller circuit must hold values in
    ''' range. The first failure shows a message and returns False.
    ''' </summary>
    Public Overrides Function ValidatePage() As Boolean

        ' Initialise runs InitTrees, so the checks below see the project's current references,
        ' including any dangling group links that AddComp just cleared.
        Initialise()

        ' Check that all components have been allocated to cooling circuits
        If LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
            ' After the rebuild, each node left in the component model is a system with at least
            ' one unassigned component, so any node at all means something is unassigned.
            If componentModel.Nodes.Count > 0 Then
                MsgBox(rm.GetString("STR_NotAllComponentsAppliedToACoolingCircuit"))
                Return False
            End If
        End If


        ' Check that all cooling circuits have components attached
        For Each circnode As CircuitNode In circuitModel.Nodes

            ' Ignore refrigerant circuits and circuits with components
            If circnode.Nodes.Count <> 0 OrElse circnode.IsRefrigerant Then Continue For

            ' Non-refrigerant root nodes carry a CoolGroup in Tag, as InitTrees builds them.
            Dim _grp As CoolGroup = circnode.Tag
            Dim _circ As BaseCircuit = _grp.Circuit

            ' Ignore ASHRAE circuits
            If _circ.AlreadyExported Then Continue For

            ' Alert user to error
            MsgBox(String.Format(rm.GetString("FMT_NameDoesNotServeAnyComponents"), circnode.Text))
            Return False
        Next

        ' Carry out cooling circuit specific validation
        For Each circuit As BaseCircuit In TheProject.Plantroom.Circuits

            ' Ignore ASHRAE circuits
            If circuit.AlreadyExported Then Continue For

            Select Case circuit.Type
                Case tpdxEnums.CircuitType.C_OneChiller
                    Dim nodChiller As ccircOneChiller = circuit

                    ' Bounds for a single-chiller circuit: length at least 0, distribution
                    ' efficiency above 0 and at most 100, and pump efficiency above 0 and at most
                    ' 1. A pump efficiency of 0.8 passes, while 80 fails the last test.
                    If nodChiller.CircuitLength < 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_CircuitLengthForNameShouldBeNoLessThan0"), circuit.Name))
                        Return False
                    End If
                    If nodChiller.CoolGroup.DistributionEfficiency <= 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_DistributionEfficiencyForNameShouldBeGreaterThan0"), circuit.Name))
                        Return False
                    End If
                    If nodChiller.CoolGroup.DistributionEfficiency > 100 Then
                        MsgBox(String.Format(rm.GetString("FMT_DistributionEfficiencyForNameShouldBeNoGreaterThan100"), circuit.Name))
                        Return False
                    End If
                    If nodChiller.Pump.Efficiency <= 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_PumpEfficiencyForNameShouldBeGreaterThan0"), circuit.Name))
                        Return False
                    End If
                    If nodChiller.Pump.Efficiency > 1 Then
                        MsgBox(String.Format(rm.GetString("FMT_PumpEfficiencyForNameShouldBeNoGreaterThan1"), circuit.Name))
                        Return False
                    End If

                Case tpdxEnums.CircuitType.C_NPOWSChiller
                    Dim nchill As npoCooling = circuit

                    ' The NPOWS chiller circuit shares the length and distribution efficiency
                    ' bounds, and its chiller's motor efficiency must lie from 0 to 100 inclusive.
                    If nchill.CircuitLength < 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_CircuitLengthForNameShouldBeNoLessThan0"), circuit.Name))
                        Return False
                    End If
                    If nchill.CoolGroup.DistributionEfficiency <= 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_DistributionEfficiencyForNameShouldBeGreaterThan0"), circuit.Name))
                        Return False
                    End If
                    If nchill.CoolGroup.DistributionEfficiency > 100 Then
                        MsgBox(String.Format(rm.GetString("FMT_DistributionEfficiencyForNameShouldBeNoGreaterThan100"), circuit.Name))
                        Return False
                    End If
                    If nchill.Chiller.MotorEfficiency > 100 Or nchill.Chiller.MotorEfficiency < 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_MotorEfficiencyForNameShouldBeBetween0And100"), circuit.Name))
                        Return False
                    End If

                ' Parallel and serial circuits get no further checks here.
                Case tpdxEnums.CircuitType.C_Parrallel, tpdxEnums.CircuitType.C_Serial
            End Select
        Next

        Return True
    End Function

#End Region

#Region "Image"

    ''' <summary>
    ''' Shows the diagram for the selected node's circuit in circPanel. It climbs from the selected
    ''' node to its group and takes the group's circuit, or that circuit's parent. It then picks an
    ''' embedded image name by circuit type and loads it from the assembly's manifest resources.
    ''' With nothing selected, the panel and the grid are cleared.
    ''' </summary>
    Private Sub UpdateImage()
        ' Get the circuit group that has been selected
        Dim circleNode As CircuitNode
        Try
            ' SelectedNode is Nothing when nothing is selected, so reading Tag throws and the
            ' Catch clears the view.
            circleNode = tvwCircuits.SelectedNode.Tag
        Catch ex As Exception
            circPanel.Image = Nothing
            circPanel.Refresh()
            pgCircuit.SelectedObject = Nothing
            Exit Sub
        End Try

        ' Climbs through parents until a group node is found. In the circuit tree, components sit
        ' under a root group node.
        While circleNode.IsGroup = False
            circleNode = circleNode.Parent
        End While
        ' Tag is late-bound here. The group node's Tag is a BaseGroup, whose Circuit gives the
        ' circuit.
        Dim bc As BaseCircuit = circleNode.Tag.Circuit

        ' Get the appropriate image (either on the respective chiller or boiler)
        Dim loadimage As Bitmap = Nothing
        Dim strimg As String = ""
        If bc IsNot Nothing Then

            Dim TopCirc As BaseCircuit = bc
            ' A sub-circuit is drawn with its parent's picture, so the image is chosen from the
            ' top circuit's type.
            If bc.Parent IsNot Nothing Then TopCirc = bc.Parent

            Select Case TopCirc.Type
                Case tpdxEnums.CircuitType.C_OneChiller
                    strimg = "cool_circ"
                Case tpdxEnums.CircuitType.HDC_CHP
                    strimg = "trigen_c"
                Case tpdxEnums.CircuitType.HC_HP
                    strimg = "circ_ashp"
                Case tpdxEnums.CircuitType.HC_GSHP
                    strimg = "circ_gshp"
                Case tpdxEnums.CircuitType.HC_HPCoolTower
                    strimg = "circ_hpct"
                Case tpdxEnums.CircuitType.HC_HPDryCooler
                    strimg = "circ_hpdc"
                Case tpdxEnums.CircuitType.HC_HPSlinky
                    strimg = "circ_hpslinky"
                Case tpdxEnums.CircuitType.C_NPOWSChiller
                    strimg = "coolcirc_wschillertower"
            End Select
        Else
            pgCircuit.SelectedObject = Nothing
        End If
        Try
            ' The resource name is the panel's namespace, the image name and ".png".
            ' GetManifestResourceStream returns Nothing when no resource has that name, for
            ' instance when no circuit type matched and strimg stayed empty. The panel is then
            ' cleared below.
            strimg = Me.GetType.Namespace & "." & strimg & ".png"
            Dim ass As Reflection.Assembly = Me.GetType.Assembly
            Dim st As IO.Stream = ass.GetManifestResourceStream(strimg)
            If st IsNot Nothing Then loadimage = New Bitmap(st)
        Catch ex As Exception
        End Try

        If loadimage IsNot Nothing Then
            circPanel.SetSystemImage(loadimage)
            circPanel.Init()
            ' The previous bitmap is disposed of only after the panel has been handed the new one.
            If shownImage IsNot Nothing Then shownImage.Dispose()
            shownImage = loadimage
        Else
            circPanel.Image = Nothing
            circPanel.Refresh()
        End If
        ' Picks the size mode for whatever image the panel now holds.
        FitImage()


    End Sub

    Private Sub btnRemoveSystem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRemoveSystem.Click
        RemoveSystems()
    End Sub

    ''' <summary>
    ''' The context menu opens at the cursor only for right-clicks on nodes marked as circuits.
    ''' </summary>
    Private Sub tvwCircuits_NodeMouseClick(ByVal sender As Object, ByVal e As EDSL.Controls.Tree.TreeNodeAdvMouseEventArgs) Handles tvwCircuits.NodeMouseClick
        If e.Button <> System.Windows.Forms.MouseButtons.Right Then Exit Sub
        If tvwCircuits.SelectedNode Is Nothing Then Exit Sub
        Dim nd As CircuitNode = tvwCircuits.SelectedNode.Tag
        If nd.IsCircuit Then mnuCircuits.Show(Cursor.Position.X, Cursor.Position.Y)
    End Sub

    ''' <summary>
    ''' Fills pgCircuit with the selected node's circuit, using the group above when a component is
    ''' selected. The circuit is shown only when bit value 2 of its GroupTypes is set; otherwise the
    ''' grid is emptied. bInit stays raised through UpdateImage and the grid expansion, so the grid
    ''' item changes they cause do not open editors.
    ''' </summary>
    Private Sub tvwCircuits_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvwCircuits.SelectionChanged
        bInit = True
        Try
            ' Any failure here, such as an empty selection, leaves the grid as it was, but the
            ' image is still refreshed below.
            Dim circnode As CircuitNode = tvwCircuits.SelectedNodes(0).Tag
            If circnode.IsGroup = False Then
                circnode = circnode.Parent
            End If
            Dim circ As BaseCircuit = circnode.Tag.Circuit
            If circ.GroupTypes And 2 Then
                pgCircuit.SelectedObject = circ
            Else
                pgCircuit.SelectedObject = Nothing
            End If
        Catch ex As Exception
        End Try

        UpdateImage()
        pgCircuit.ExpandAllGridItems()

        bInit = False
    End Sub

    ''' <summary>
    ''' Deletes the selected groups or unassigns the selected components, then rebuilds the trees.
    ''' The lock check runs over the whole selection first, so one locked circuit cancels
    ''' everything. Refrigerant nodes are then skipped, and group nodes whose circuit has a parent
    ''' are left alone. For a deleted group, child coils lose their CoolGroup and the circuit is
    ''' cleared. The group and circuit also leave the plantroom unless the circuit is exported.
    ''' </summary>
    Private Sub RemoveSystems()
        Dim selnodes As ObjectModel.ReadOnlyCollection(Of TreeNodeAdv) = tvwCircuits.SelectedNodes

        For Each snode As TreeNodeAdv In selnodes
            Dim circNode As CircuitNode = snode.Tag
            ' A selected component is checked against the lock of the group it sits under.
            If Not circNode.IsGroup Then circNode = circNode.Parent
            Dim grp As BaseGroup = circNode.Tag
            If grp.Circuit.Locked Then
                MsgBox(rm.GetString("STR_CannotDeleteCircuitsAssociatedWithASHRAESystems"))
                Exit Sub
            End If
        Next

        ' run through, delete circuit groups and components connected to delete groups
        For Each selnode As TreeNodeAdv In selnodes
            Dim circNode As CircuitNode = selnode.Tag
            If circNode.IsRefrigerant Then
                Continue For
            End If

            If circNode.IsGroup Then
                Dim grp As BaseGroup = circNode.Tag
                Dim circ As BaseCircuit = grp.Circuit
                If circ.Parent IsNot Nothing Then Continue For
                For Each nd As Node In circNode.Nodes
                    Try
                        ' Children whose tag does not convert to a cooling coil are passed over by
                        ' the empty Catch.
                        Dim coolcoil As compCoolCoil = nd.Tag
                        coolcoil.CoolGroup = Nothing
                    Catch ex As Exception

                    End Try
                Next
                ' Clear runs even on exported circuits; only removal from the plantroom depends on
                ' AlreadyExported.
                circ.Clear()
                If Not circ.AlreadyExported Then
                    TheProject.Plantroom.CoolGroups.Remove(grp)
                    TheProject.Plantroom.Circuits.Remove(circ)
                End If

            Else
                Dim comp As compBase = circNode.Tag

                Try
                    Dim temp As Object = comp
                    ' Late-bound, so any component type with a CoolGroup member is unassigned; one
                    ' without that member throws and is skipped.
                    temp.CoolGroup = Nothing
                Catch ex As Exception

                End Try
            End If
        Next

        ' The rebuild puts unassigned components back under their systems and drops the nodes of
        ' removed groups.
        InitTrees()
    End Sub

    Private Sub tvwCircuits_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tvwCircuits.KeyDown
        If e.KeyCode = Keys.Delete Then
            RemoveSystems()
        End If
    End Sub

    ''' <summary>
    ''' Adds a circuit to the plantroom. Under UKBRStudio, every profile of each chiller in the new
    ''' circuit is pointed at a grid-supplied electricity fuel source. That source is created and
    ''' added to the plantroom if none exists.
    ''' </summary>
    Private Sub NewCircuit(ByVal newCirc As BaseCircuit)
        TheProject.Plantroom.Circuits.Add(newCirc)
        ' Only EnergyPlus has electricity sources setup internally - This is required to hook up the fuel (electricity) sources to chillers
        If LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
            For Each comp As compBase In newCirc.Components
                If comp.ComponentType = tpdxEnums.ComponentType.Chiller Then
                    Dim chill As compChiller = comp
                    ' Find grid supplied fuel source
                    Dim gsfs As FuelSource = Nothing
                    ' The loop does not stop at a match, so with several grid-supplied sources the
                    ' last one in the list is used.
                    For Each fs As FuelSource In TheProject.Plantroom.FuelSources
                        If fs.Type = tpdxEnums.FuelType.GridSuppliedElectricity Then
                            gsfs = fs
                        End If
                    Next
                    If gsfs Is Nothing Then
                        ' This should never happen
                        gsfs = New FuelSource
                        gsfs.Name = rm.GetString("LBL_GridSuppliedElectricity")
                        gsfs.Type = tpdxEnums.FuelType.GridSuppliedElectricity
                        TheProject.Plantroom.FuelSources.Add(gsfs)
                    End If
                    ' Fuel sources for other fuel types will be set up by user
                    For Each profile As compChillerProfile In chill.ChillerProfiles
                        profile.FuelSource = gsfs
                    Next
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Adds a single-chiller circuit built around a new cool group, then rebuilds both trees from
    ''' the project.
    ''' </summary>
    Private Sub SingleChillerToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SingleChillerToolStripMenuItem1.Click
        NewCircuit(New ccircOneChiller(New CoolGroup))
        InitTrees()
    End Sub

    ''' <summary>
    ''' Collects the distinct cool groups behind the selected nodes, climbing from each node to its
    ''' group. For each group met for the first time, its top-level circuit is cleared and removed
    ''' from the plantroom. The groups are returned so a caller can attach new circuits to them.
    ''' Example: selecting two coils in the same group returns that group once and removes its
    ''' circuit once.
    ''' </summary>
    Private Function GetGroups() As Collections.ObjectModel.Collection(Of BaseGroup)
        ' Get the circuit group that has been selected
        Dim newgrps As New Collections.ObjectModel.Collection(Of BaseGroup)
        For Each selnode As TreeNodeAdv In tvwCircuits.SelectedNodes
            Dim circleNode As CircuitNode = selnode.Tag
            While circleNode.IsGroup = False
                circleNode = circleNode.Parent
            End While
            Dim cgrp As CoolGroup = circleNode.Tag

            If Not newgrps.Contains(cgrp) Then
                Dim bc As BaseCircuit = cgrp.Circuit
                If bc.Parent IsNot Nothing Then bc = bc.Parent

                bc.Clear()
                TheProject.Plantroom.Circuits.Remove(bc)

                newgrps.Add(cgrp)
            End If
        Next

        Return newgrps
    End Function

    ''' <summary>
    ''' Gives each selected group a new single-chiller circuit, then rebuilds the trees. GetGroups
    ''' has already removed the old top-level circuits, and RemoveCircuit is then called on whatever
    ''' Circuit the group still reports.
    ''' </summary>
    Private Sub SingleChillerToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim groups As Collections.ObjectModel.Collection(Of BaseGroup) = GetGroups()
        For Each grp1 As CoolGroup In groups
            RemoveCircuit(grp1.Circuit)
            Dim newcirc1 = New ccircOneChiller(grp1)
            TheProject.Plantroom.Circuits.Add(newcirc1)
        Next

        InitTrees()
    End Sub


    ''' <summary>
    ''' Removes the top-level circuit above the given circuit from the plantroom. Does nothing for
    ''' Nothing or for exported circuits.
    ''' </summary>
    Private Sub RemoveCircuit(ByVal _circ As BaseCircuit)
        If _circ Is Nothing Then Exit Sub
        If _circ.Parent IsNot Nothing Then _circ = _circ.Parent
        If _circ.AlreadyExported Then Exit Sub
        ' Don't delete ASHRAE circuits - the group isn't deleted anyway
        TheProject.Plantroom.Circuits.Remove(_circ)
    End Sub

#Region "Image"

    Private Sub circPanel_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles circPanel.SizeChanged
        FitImage()
    End Sub

    ''' <summary>
    ''' Zooms when the image is larger than the panel in either dimension, and otherwise centres it
    ''' at full size. Example: a 300 by 200 panel with a 400 by 150 image zooms because the width
    ''' does not fit, while a 250 by 150 image is centred.
    ''' </summary>
    Private Sub FitImage()
        If circPanel.Image Is Nothing Then Exit Sub
        If circPanel.Size.Width < circPanel.Image.Size.Width Or circPanel.Size.Height < circPanel.Image.Size.Height Then
            circPanel.SizeMode = PictureBoxSizeMode.Zoom
        Else
            circPanel.SizeMode = PictureBoxSizeMode.CenterImage
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Opens the matching profile editor when the user selects a chiller profiles grid item. The
    ''' exact type comparison means derived types do not open it. The editor gets the item's
    ''' profiles through late binding and is disposed of after the modal dialog closes.
    ''' </summary>
    Private Sub pgCircuit_SelectedGridItemChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.SelectedGridItemChangedEventArgs) Handles pgCircuit.SelectedGridItemChanged
        If bInit = True Then Exit Sub
        If pgCircuit.SelectedGridItem Is Nothing OrElse pgCircuit.SelectedGridItem.Value Is Nothing Then Exit Sub
        If pgCircuit.SelectedGridItem.Value.GetType Is GetType(compChiller.ChillerProfilesObject) Then
            ' Try and load an existing profile - should have been created when the grid was populated
            Dim frmCEdit As New frmChillerProfileEditor(pgCircuit.SelectedGridItem.Value.profiles)
            frmCEdit.ShowDialog()
            frmCEdit.Dispose()
        End If
        If pgCircuit.SelectedGridItem.Value.GetType Is GetType(compAbsChiller.AbsChillerProfilesObject) Then
            ' Try and load an existing profile - should have been created when the grid was populated
            Dim frmCEdit As New frmChillerEditor(pgCircuit.SelectedGridItem.Value.profiles)
            frmCEdit.ShowDialog()
            frmCEdit.Dispose()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' The UI culture is set before InitializeComponent and the GetString calls. The designer
    ''' resources and every caption below then use tpdxGlobals.OurLanguage, because GetString
    ''' without a culture reads CurrentUICulture.
    ''' </summary>
    Sub New()

        Thread.CurrentThread.CurrentUICulture = CultureInfo.GetCultureInfo(tpdxGlobals.OurLanguage)
        ' This call is required by the designer.
        InitializeComponent()

        grpComponents.Text = rm.GetString("LBL_UnassignedComponents")
        tvwComponents.Text = rm.GetString("LBL_UnassignedZones")
        tcComps.Header = rm.GetString("LBL_Components")
        tcCompDetails.Header = rm.GetString("LBL_Details")
        btnExpandComps.Text = rm.GetString("LBL_Expand")
        btnCollapseComps.Text = rm.GetString("LBL_Collapse")
        btnRefreshComps.Text = rm.GetString("LBL_Refresh")

        grpCircuits.Text = rm.GetString("LBL_CoolingCircuits")
        ToolStripDropDownButton1.Text = rm.GetString("LBL_AddCoolingCircuit")
        SingleChillerToolStripMenuItem1.Text = rm.GetString("LBL_SingleChiller")
        btnRemCirc.ToolTipText = rm.GetString("LBL_RemoveCoolingCircuit")
        btnCircExpand.ToolTipText = rm.GetString("LBL_Expand")
        btnCircCollapse.ToolTipText = rm.GetString("LBL_Collapse")
        btnCircRefresh.ToolTipText = rm.GetString("LBL_Refresh")
        tvwCircuits.Text = rm.GetString("LBL_Systems")
        tcCircName.Header = rm.GetString("LBL_CircuitName")
        tcDetails.Header = rm.GetString("LBL_Details")
        btnRemoveSystem.Text = rm.GetString("LBL_Remove")


    End Sub
End Class
