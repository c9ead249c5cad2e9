' Lets the user assign the project's zones to domestic hot water circuits by dragging nodes
' between two trees. The left tree lists, under their system, the zones that have no DHW group;
' the right tree lists each DHW group's circuit with the zones assigned to it. InitTrees rebuilds
' both tree models from the project's groups and systems and runs after every structural change,
' while the drag-and-drop handlers write Zone.DHWGroup directly and move the nodes. Selecting a
' circuit node shows its circuit in the property grid and loads an embedded diagram. ValidatePage
' re-runs Initialise, then rejects empty circuits and out-of-range circuit values.
Imports EDSL.Controls.Tree
Imports System.Collections.ObjectModel
Imports EDSL.Controls.Tree.NodeControls
Public Class pnlStageDHWCircs
    Inherits pnlBase

    ''' <summary>
    ''' Model for the left tree. Its top-level nodes are plain system Nodes, each holding
    ''' CircuitNode zones that have no DHW group. Systems whose zones are all assigned are left out,
    ''' so an empty Nodes collection means every zone is assigned.
    ''' </summary>
    Private componentModelField As New TreeModel
    ''' <summary>
    ''' Model for the right tree. Its top-level CircuitNodes are tagged with a DHWGroup and hold the
    ''' zone CircuitNodes assigned to that group.
    ''' </summary>
    Private circuitModelField As New TreeModel
    ''' <summary>
    ''' Records which tree started the current drag. The ItemDrag handlers set it and the drag
    ''' handlers read it to decide which extractor to apply to the dropped nodes.
    ''' </summary>
    Private dragSource As TreeViewAdv
    ''' <summary>
    ''' True while the selection is being set by code. pgCircuit_SelectedGridItemChanged returns
    ''' early while it is set, so a profile editor is not opened just because the grid was refilled.
    ''' </summary>
    Private bInit As Boolean = False
    Private rm As Resources.ResourceManager = My.Resources.ResourceManager
    ''' <summary>
    ''' The bitmap currently handed to circPanel, kept so it can be disposed when a new diagram
    ''' replaces it.
    ''' </summary>
    Private shownImage As Bitmap = Nothing

    ''' <summary>
    ''' Rebuilds both trees from freshly purged project data. If nothing is selected in the circuit
    ''' tree, it selects the first circuit node so the page opens with a circuit chosen. Always
    ''' returns True.
    ''' </summary>
    Public Overrides Function Initialise() As Boolean
        tpdxGlobals.TheProject.PurgeBadData()
        InitTrees()
        ' A selection that survived the rebuild is left alone; only an empty selection is replaced
        ' with the first top-level circuit node.
        If tvwCircuits.SelectedNode Is Nothing Then
            bInit = True
            If tvwCircuits.Root IsNot Nothing Then
                If tvwCircuits.Root.Children.Count > 0 Then
                    tvwCircuits.SelectedNode = tvwCircuits.Root.Children(0)
                End If
            End If
            bInit = False
        End If
        ' Registers this page's property grid as the global active grid.
        tpdxGlobals.ActiveGrid = pgCircuit
        Return True
    End Function

    ''' <summary>
    ''' Calls Initialise first, so the checks run against trees rebuilt from the current project.
    ''' That rebuild also drops groups without a circuit and unlinks zones from unknown groups. It
    ''' shows a message and returns False at the first failed rule, in this order: unassigned zones,
    ''' empty circuits, then per-circuit values. It returns True only when every rule passes.
    ''' </summary>
    Public Overrides Function ValidatePage() As Boolean
        Me.Initialise()

        ' For this launch client only, any node left in the zone tree means at least one zone has
        ' no DHW group, and the page is rejected.
        If tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio AndAlso componentModelField.Nodes.Count > 0 Then
            MsgBox(rm.GetString("STR_NotAllZonesAppliedToADHWCircuit"))
            Return False
        End If

        'Check there are no empty circuits (other than those already exported)
        For Each circNode In circuitModelField.Nodes
            ' A top-level circuit node with no children serves no zones. Such a circuit is
            ' rejected unless it has already been exported.
            If circNode.Nodes.Count = 0 Then
                'Check for exports
                Dim heatGroup As DHWGroup = circNode.Tag
                Dim circ As BaseCircuit = heatGroup.Circuit
                If circ.AlreadyExported = True Then
                    Continue For
                End If
                MsgBox(String.Format(rm.GetString("FMT_NameDoesNotServeAnyZones"), circNode.Text))
                Return False
            End If
        Next

        'Check circuits for bad data
        For Each circ In tpdxGlobals.TheProject.Plantroom.Circuits
            If circ.AlreadyExported = True Then Continue For
            Select Case circ.Type
                ' The plain boiler circuit is itself the DHW circuit, so it gets only the shared
                ' length and efficiency checks.
                Case tpdxEnums.CircuitType.D_OneBoiler
                    Dim dCirc As dcircBoilerNoTank = circ
                    If dCirc.CircuitLength < 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_CircuitLengthForNameShouldBeNoLessThan0"), circ.Name))
                        Return False
                    End If
                    If dCirc.DHWGroup.DistributionEfficiency <= 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_DistributionEfficiencyForNameShouldBeGreaterThan0"), circ.Name))
                        Return False
                    End If
                    If dCirc.DHWGroup.DistributionEfficiency > 100 Then
                        MsgBox(String.Format(rm.GetString("FMT_DistributionEfficiencyForNameShouldBeNoGreaterThan100"), circ.Name))
                        Return False
                    End If
                    If dCirc.Pump.Efficiency <= 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_PumpEfficiencyForNameShouldBeGreaterThan0"), circ.Name))
                        Return False
                    End If
                    If dCirc.Pump.Efficiency > 1 Then
                        MsgBox(String.Format(rm.GetString("FMT_PumpEfficiencyForNameShouldBeNoGreaterThan1"), circ.Name))
                        Return False
                    End If
                ' For combined circuits the DHW part is reached through DHWCircuit. Beyond the
                ' shared checks, the tank's height, insulation conductivity, insulation thickness
                ' and volume must each be strictly greater than 0.
                Case tpdxEnums.CircuitType.HD_BoilerTank
                    Dim hdCirc As hdcircBoilerTank = circ
                    Dim dCirc As dcircTank = hdCirc.DHWCircuit
                    If dCirc.CircuitLength < 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_CircuitLengthForNameShouldBeNoLessThan0"), circ.Name))
                        Return False
                    End If
                    If dCirc.DHWGroup.DistributionEfficiency <= 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_DistributionEfficiencyForNameShouldBeGreaterThan0"), circ.Name))
                        Return False
                    End If
                    If dCirc.DHWGroup.DistributionEfficiency > 100 Then
                        MsgBox(String.Format(rm.GetString("FMT_DistributionEfficiencyForNameShouldBeNoGreaterThan100"), circ.Name))
                        Return False
                    End If
                    If dCirc.Pump.Efficiency <= 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_PumpEfficiencyForNameShouldBeGreaterThan0"), circ.Name))
                        Return False
                    End If
                    If dCirc.Pump.Efficiency > 1 Then
                        MsgBox(String.Format(rm.GetString("FMT_PumpEfficiencyForNameShouldBeNoGreaterThan1"), circ.Name))
                        Return False
                    End If
                    If dCirc.Tank.Height <= 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_TankHeightForNameShouldBeGreaterThan0"), circ.Name))
                        Return False
                    End If
                    If dCirc.Tank.InsulationConductivity <= 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_TankInsCondForNameShouldBeGreaterThan0"), circ.Name))
                        Return False
                    End If
                    If dCirc.Tank.InsulationThickness <= 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_TankInsThicknessForNameShouldBeGreaterThan0"), circ.Name))
                        Return False
                    End If
                    If dCirc.Tank.Volume <= 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_TankVolumeForNameShouldBeGreaterThan0"), circ.Name))
                        Return False
                    End If
                ' Runs the same checks as the boiler-with-tank case, reached through a different
                ' combined circuit class.
                Case tpdxEnums.CircuitType.HD_BoilerTankSHW
                    Dim hdCirc As hdcircBoiler1TankSHW = circ
                    Dim dCirc As dcircTank = hdCirc.DHWCircuit
                    If dCirc.CircuitLength < 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_CircuitLengthForNameShouldBeNoLessThan0"), circ.Name))
                        Return False
                    End If
                    If dCirc.DHWGroup.DistributionEfficiency <= 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_DistributionEfficiencyForNameShouldBeGreaterThan0"), circ.Name))
                        Return False
                    End If
                    If dCirc.DHWGroup.DistributionEfficiency > 100 Then
                        MsgBox(String.Format(rm.GetString("FMT_DistributionEfficiencyForNameShouldBeNoGreaterThan100"), circ.Name))
                        Return False
                    End If
                    If dCirc.Pump.Efficiency <= 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_PumpEfficiencyForNameShouldBeGreaterThan0"), circ.Name))
                        Return False
                    End If
                    If dCirc.Pump.Efficiency > 1 Then
                        MsgBox(String.Format(rm.GetString("FMT_PumpEfficiencyForNameShouldBeNoGreaterThan1"), circ.Name))
                        Return False
                    End If
                    If dCirc.Tank.Height <= 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_TankHeightForNameShouldBeGreaterThan0"), circ.Name))
                        Return False
                    End If
                    If dCirc.Tank.InsulationConductivity <= 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_TankInsCondForNameShouldBeGreaterThan0"), circ.Name))
                        Return False
                    End If
                    If dCirc.Tank.InsulationThickness <= 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_TankInsThicknessForNameShouldBeGreaterThan0"), circ.Name))
                        Return False
                    End If
                    If dCirc.Tank.Volume <= 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_TankVolumeForNameShouldBeGreaterThan0"), circ.Name))
                        Return False
                    End If
                ' Both tanks must pass the four strictly-positive tank checks. The primary tank is
                ' checked first, so the message names the first failing value.
                Case tpdxEnums.CircuitType.HD_Boiler2TankSHW
                    Dim hdCirc As hdcircBoiler2TankSHW = circ
                    Dim dCirc As dcirc2Tank = hdCirc.DHWCircuit
                    If dCirc.CircuitLength < 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_CircuitLengthForNameShouldBeNoLessThan0"), circ.Name))
                        Return False
                    End If
                    If dCirc.DHWGroup.DistributionEfficiency <= 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_DistributionEfficiencyForNameShouldBeGreaterThan0"), circ.Name))
                        Return False
                    End If
                    If dCirc.DHWGroup.DistributionEfficiency > 100 Then
                        MsgBox(String.Format(rm.GetString("FMT_DistributionEfficiencyForNameShouldBeNoGreaterThan100"), circ.Name))
                        Return False
                    End If
                    If dCirc.Pump.Efficiency <= 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_PumpEfficiencyForNameShouldBeGreaterThan0"), circ.Name))
                        Return False
                    End If
                    If dCirc.Pump.Efficiency > 1 Then
                        MsgBox(String.Format(rm.GetString("FMT_PumpEfficiencyForNameShouldBeNoGreaterThan1"), circ.Name))
                        Return False
                    End If
                    If dCirc.PrimaryTank.Height <= 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_PrimaryTankHeightForNameShouldBeGreaterThan0"), circ.Name))
                        Return False
                    End If
                    If dCirc.PrimaryTank.InsulationConductivity <= 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_PrimaryTankInsCondForNameShouldBeGreaterThan0"), circ.Name))
                        Return False
                    End If
                    If dCirc.PrimaryTank.InsulationThickness <= 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_PrimaryTankInsThickForNameShouldBeGreaterThan0"), circ.Name))
                        Return False
                    End If
                    If dCirc.PrimaryTank.Volume <= 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_PrimaryTankVolumeForNameShouldBeGreaterThan0"), circ.Name))
                        Return False
                    End If
                    If dCirc.SecondaryTank.Height <= 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_SecondaryTankHeightForNameShouldBeGreaterThan0"), circ.Name))
                        Return False
                    End If
                    If dCirc.SecondaryTank.InsulationConductivity <= 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_SecondaryTankInsCondForNameShouldBeGreaterThan0"), circ.Name))
                        Return False
                    End If
                    If dCirc.SecondaryTank.InsulationThickness <= 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_SecondaryTankInsThickForNameShouldBeGreaterThan0"), circ.Name))
                        Return False
                    End If
                    If dCirc.SecondaryTank.Volume <= 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_SecondaryTankVolumeForNameShouldBeGreaterThan0"), circ.Name))
                        Return False
                    End If
                ' The DHW part of this combined circuit is fed through a heat exchanger rather
                ' than a tank, so it has no tank checks.
                Case tpdxEnums.CircuitType.HD_BoilerCHP
                    Dim hdCirc As hdcircBoilerCHP = circ
                    Dim dCirc As dcircBoilerExch = hdCirc.DHWCircuit

                    'Check Circuit
                    If dCirc.CircuitLength < 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_CircuitLengthForNameShouldBeNoLessThan0"), circ.Name))
                        Return False
                    End If
                    If dCirc.DHWGroup.DistributionEfficiency <= 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_DistributionEfficiencyForNameShouldBeGreaterThan0"), circ.Name))
                        Return False
                    End If
                    If dCirc.DHWGroup.DistributionEfficiency > 100 Then
                        MsgBox(String.Format(rm.GetString("FMT_DistributionEfficiencyForNameShouldBeNoGreaterThan100"), circ.Name))
                        Return False
                    End If
                    If dCirc.Pump.Efficiency <= 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_PumpEfficiencyForNameShouldBeGreaterThan0"), circ.Name))
                        Return False
                    End If
                    If dCirc.Pump.Efficiency > 1 Then
                        MsgBox(String.Format(rm.GetString("FMT_PumpEfficiencyForNameShouldBeNoGreaterThan1"), circ.Name))
                        Return False
                    End If
                    ' The setpoint must be positive only when a bypass is configured. With a
                    ' bypass of None, any setpoint is accepted.
                    If dCirc.Exchanger.Bypass <> tpdxEnums.HeatExchangerBypassType.None Then
                        If dCirc.Exchanger.Setpoint <= 0 Then
                            MsgBox(String.Format(rm.GetString("FMT_ExchangerSetpointForNameShouldBeGreaterThan0"), circ.Name))
                            Return False
                        End If
                    End If

            End Select
        Next
        Return True
    End Function

    ''' <summary>
    ''' Clears and refills both tree models from project data. Groups with no circuit are removed
    ''' from the project. A zone pointing to a group that is not listed is reset to no group and
    ''' shown as unassigned. For example, a zone whose group had no circuit falls into the left tree
    ''' here, because its group never entered groupDict.
    ''' </summary>
    Private Sub InitTrees()
        circuitModelField.Nodes.Clear()
        componentModelField.Nodes.Clear()
        ' Maps each listed group to its tree node, so zones can be hung under the node of the
        ' group they reference.
        Dim groupDict As New Dictionary(Of BaseGroup, CircuitNode)
        Dim toDelete As New Collection(Of BaseGroup)
        For Each dhwGrp In tpdxGlobals.TheProject.Plantroom.DHWGroups
            If dhwGrp.Circuit Is Nothing Then
                toDelete.Add(dhwGrp)
            Else
                Dim dNode As New CircuitNode(dhwGrp.Circuit.Name, False, True, False)
                dNode.Image = imgs.Images("dhwcirc")
                dNode.Tag = dhwGrp
                dNode.Details = dhwGrp.Circuit.TypeStr
                groupDict.Add(dhwGrp, dNode)
                circuitModelField.Nodes.Add(dNode)
            End If
        Next
        ' Removal waits until the For Each over DHWGroups has finished, because removing from a
        ' collection during its enumeration would break the loop.
        For i = toDelete.Count - 1 To 0 Step -1
            tpdxGlobals.TheProject.Plantroom.DHWGroups.Remove(toDelete(i))
        Next

        'Assign systems and zones
        For Each sys In tpdxGlobals.TheProject.Systems
            ' System nodes are plain Node objects rather than CircuitNode; GetNodesFromLeft relies
            ' on that type difference to tell zones from systems.
            Dim sysNode As New Node
            sysNode.Text = sys.Name & " [" & sys.TypeStr & "]"
            sysNode.Image = imgs.Images("system")
            sysNode.Tag = sys

            For Each zn In sys.Zones
                Dim zonNode As New CircuitNode(zn.Name, False, False, False)
                zonNode.Details = sys.Name
                zonNode.Tag = zn
                zonNode.Image = imgs.Images("zload")
                If zn.DHWGroup Is Nothing Then
                    sysNode.Nodes.Add(zonNode)
                Else
                    Try
                        ' The dictionary lookup throws when the zone's group is not a key. The
                        ' catch turns that into an unassigned zone and also clears the zone's
                        ' stale group link.
                        groupDict.Item(zn.DHWGroup).Nodes.Add(zonNode)
                    Catch ex As Exception
                        zn.DHWGroup = Nothing
                        sysNode.Nodes.Add(zonNode)
                    End Try
                End If
            Next
            ' A system with no unassigned zones gets no node in the left tree.
            If sysNode.Nodes.Count > 0 Then
                componentModelField.Nodes.Add(sysNode)
            End If

        Next

        ' The models are attached only after they are fully built, then both trees are expanded.
        tvwComponents.Model = componentModelField
        tvwComponents.ExpandAll()
        tvwCircuits.Model = circuitModelField
        tvwCircuits.ExpandAll()
    End Sub

    Private Sub btnExpandZones_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExpandComps.Click
        tvwComponents.ExpandAll()
    End Sub

    Private Sub btnCollapseZones_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCollapseComps.Click
        tvwComponents.CollapseAll()
    End Sub

    ''' <summary>
    ''' The zone-side refresh rebuilds both trees, not just the zone tree.
    ''' </summary>
    Private Sub btnRefreshZones_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefreshComps.Click
        InitTrees()
    End Sub

    ''' <summary>
    ''' The toolbar remove button, the Remove button and the Delete key all share RemoveSystems.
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

    ''' <summary>
    ''' The circuit-side refresh also rebuilds both trees.
    ''' </summary>
    Private Sub btnSysRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCircRefresh.Click
        InitTrees()
    End Sub

    ''' <summary>
    ''' dragSource is set before DoDragDrop because that call blocks until the drop ends, and the
    ''' drop handlers read it. The payload is the tree's SelectedNodes collection, the type the
    ''' DragEnter handlers test for.
    ''' </summary>
    Private Sub tvwZones_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles tvwComponents.ItemDrag
        dragSource = tvwComponents
        tvwComponents.DoDragDrop(tvwComponents.SelectedNodes, DragDropEffects.All)
    End Sub

    ''' <summary>
    ''' The circuit tree accepts a drag from either tree, provided the payload is a collection of
    ''' tree nodes.
    ''' </summary>
    Private Sub tvwSystems_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles tvwCircuits.DragEnter
        If e.Data.GetDataPresent(GetType(ReadOnlyCollection(Of TreeNodeAdv))) Then
            e.Effect = DragDropEffects.Move
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Resolves the target group from the drop point. A drop on a zone climbs to its parent group;
    ''' a drop on a node flagged as a circuit first steps to its first child. If there is no node at
    ''' the drop point, or any step throws, a new group with a boiler-no-tank circuit is created and
    ''' appended instead. It then moves every dropped zone under the target and points each Zone at
    ''' the group.
    ''' </summary>
    Private Sub tvwSystems_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles tvwCircuits.DragDrop
        Dim grp As DHWGroup = Nothing
        'Get circuit/group at drop point
        Dim targetNode As CircuitNode = Nothing
        Try
            Dim dp As DropPosition = tvwCircuits.DropPosition
            targetNode = dp.Node.Tag
            If targetNode.IsCircuit Then
                targetNode = targetNode.Nodes(0)
            End If
            If Not targetNode.IsCircuit And Not targetNode.IsGroup Then
                targetNode = targetNode.Parent
            End If
            ' The resolved node is expected to be a group node, whose Tag is the DHWGroup.
            grp = targetNode.Tag
        Catch ex As Exception
            'If drop position invalid, create circuit and group at end of circuit list
            grp = New DHWGroup
            ' The new circuit is built around the new group and added to the plant room. Its node
            ' is added to the tree by hand rather than by a rebuild.
            Dim circ As New dcircBoilerNoTank(grp)
            tpdxGlobals.TheProject.Plantroom.Circuits.Add(circ)
            targetNode = New CircuitNode(grp.Circuit.Name, False, True, False)
            targetNode.Image = imgs.Images("dhwcirc")
            targetNode.Tag = grp
            targetNode.Details = grp.Circuit.TypeStr
            circuitModelField.Nodes.Add(targetNode)
        End Try

        Dim nodes As Collection(Of Node) = Nothing
        ' Nodes dragged within the circuit tree are read with the right-tree walker; nodes from
        ' the zone tree are read with the left-tree walker.
        If dragSource Is tvwCircuits Then
            nodes = GetNodesFromRight(e.Data.GetData(GetType(System.Collections.ObjectModel.ReadOnlyCollection(Of TreeNodeAdv))))
        Else
            nodes = GetNodesFromLeft(e.Data.GetData(GetType(System.Collections.ObjectModel.ReadOnlyCollection(Of TreeNodeAdv))))
        End If

        ' Layout of both trees is suspended while the nodes are moved as a batch.
        tvwCircuits.SuspendLayout()
        tvwComponents.SuspendLayout()
        ' Each dropped node is a zone node. Setting zn.DHWGroup is what persists the assignment;
        ' the tree move only mirrors it. For example, dragging the last unassigned zone of system
        ' S removes S's now-empty node from the zone tree. A circuit node emptied by a move is not
        ' removed (it is a CircuitNode), so ValidatePage later reports it.
        For Each dropNode In nodes
            Dim oldParent As Node = dropNode.Parent
            Dim zn As Zone = dropNode.Tag
            zn.DHWGroup = grp
            targetNode.Nodes.Add(dropNode)
            If oldParent.Nodes.Count = 0 AndAlso oldParent.GetType IsNot GetType(CircuitNode) Then oldParent.Parent.Nodes.Remove(oldParent)
        Next
        tvwCircuits.ResumeLayout()
        tvwComponents.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Collects the zone nodes under each dragged circuit-tree node, looking up to two levels below
    ''' it. A node counts as a zone when it is flagged as neither a circuit nor a group.
    ''' Grandchildren are added before their parent, and children before the top node. Dragging a
    ''' group therefore yields all of its zones, and dragging a zone yields just that zone. Every
    ''' child is cast to CircuitNode.
    ''' </summary>
    Private Function GetNodesFromRight(ByVal data As System.Collections.ObjectModel.ReadOnlyCollection(Of TreeNodeAdv)) As System.Collections.ObjectModel.Collection(Of Node)
        Dim nodes As New System.Collections.ObjectModel.Collection(Of Node)
        For Each treeNode In data
            Dim topNode As CircuitNode = treeNode.Tag
            For Each subNode2 In topNode.Nodes
                Dim subNode As CircuitNode = subNode2
                For Each subNode3 In subNode.Nodes
                    Dim zon As CircuitNode = subNode3
                    If Not zon.IsCircuit And Not zon.IsGroup Then
                        nodes.Add(zon)
                    End If
                Next
                If Not subNode.IsCircuit And Not subNode.IsGroup Then
                    nodes.Add(subNode)
                End If
            Next
            If Not topNode.IsCircuit And Not topNode.IsGroup Then
                nodes.Add(topNode)
            End If
        Next
        Return nodes
    End Function

    ''' <summary>
    ''' Collects the zone nodes under each dragged zone-tree node, up to two levels down. It keeps
    ''' only nodes whose exact type is CircuitNode and whose Tag is set. Because system nodes are
    ''' plain Node, dragging a system yields its zones, and dragging a zone yields itself.
    ''' </summary>
    Private Function GetNodesFromLeft(ByVal data As System.Collections.ObjectModel.ReadOnlyCollection(Of TreeNodeAdv)) As System.Collections.ObjectModel.Collection(Of Node)
        Dim nodes As New System.Collections.ObjectModel.Collection(Of Node)
        For Each treeNode In data
            Dim sys As Node = treeNode.Tag
            For Each subNode As Node In sys.Nodes
                For Each subNode2 As Node In subNode.Nodes
                    If subNode2.Tag IsNot Nothing Then
                        If subNode2.GetType Is GetType(CircuitNode) Then
                            nodes.Add(subNode2)
                        End If
                    End If
                Next
                If subNode.Tag IsNot Nothing Then
                    If subNode.GetType Is GetType(CircuitNode) Then
                        nodes.Add(subNode)
                    End If
                End If
            Next
            If sys.Tag IsNot Nothing Then
                If sys.GetType Is GetType(CircuitNode) Then
                    nodes.Add(sys)
                End If
            End If

        Next
        Return nodes
    End Function

    ''' <summary>
    ''' Starts a drag from the circuit tree; the payload is its selected nodes.
    ''' </summary>
    Private Sub tvwSystems_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles tvwCircuits.ItemDrag
        dragSource = tvwCircuits
        tvwCircuits.DoDragDrop(tvwCircuits.SelectedNodes, DragDropEffects.All)
    End Sub

    ''' <summary>
    ''' The zone tree accepts drops only from the circuit tree, so dragging a zone within the left
    ''' tree has no effect.
    ''' </summary>
    Private Sub tvwZones_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles tvwComponents.DragEnter
        If e.Data.GetDataPresent(GetType(ReadOnlyCollection(Of TreeNodeAdv))) And dragSource Is tvwCircuits Then
            e.Effect = DragDropEffects.Move
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Unassigns each zone dragged back from the circuit tree. It clears the zone's group, removes
    ''' the node from its circuit, finds the system that owns the zone by GUID, and reattaches the
    ''' node under that system's node in the zone tree. The system node is created if the system had
    ''' no unassigned zones before. An exception for one node is swallowed, and the loop moves on to
    ''' the next.
    ''' </summary>
    Private Sub tvwZones_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles tvwComponents.DragDrop
        Dim data As ReadOnlyCollection(Of TreeNodeAdv) = e.Data.GetData(GetType(System.Collections.ObjectModel.ReadOnlyCollection(Of TreeNodeAdv)))
        Dim nodes As Collection(Of Node) = GetNodesFromRight(data)

        For Each zonNode As CircuitNode In nodes
            Try
                Dim zn As Zone = zonNode.Tag
                zn.DHWGroup = Nothing
                Dim oldParent As Node = zonNode.Parent
                oldParent.Nodes.Remove(zonNode)
                'Get ancestor system
                Dim sys As HVACSystem = Nothing
                ' The first system whose members include the zone's GUID is taken as its owner.
                For Each sSys As HVACSystem In tpdxGlobals.TheProject.Systems
                    If sSys.FindMemberByGUID(zn.GUID) IsNot Nothing Then
                        sys = sSys
                    End If
                    If sys IsNot Nothing Then
                        Exit For
                    End If
                Next
                Dim sysNode As Node = Nothing
                ' Only top-level nodes are searched, because system nodes are always top-level in
                ' the zone tree and are matched by reference on their Tag.
                For Each n As Node In componentModelField.Nodes
                    If n.Tag Is sys Then
                        sysNode = n
                        Exit For
                    End If
                Next
                If sysNode Is Nothing Then
                    sysNode = New Node
                    sysNode.Text = sys.Name & " [" & sys.TypeStr & "]"
                    sysNode.Image = imgs.Images("system")
                    sysNode.Tag = sys
                    componentModelField.Nodes.Add(sysNode)
                End If
                sysNode.Nodes.Add(zonNode)

            Catch ex As Exception

            End Try

        Next

    End Sub

    ''' <summary>
    ''' Shows the diagram for the selected node's circuit. If nothing usable is selected, the panel
    ''' and grid are cleared. It climbs to the group node, takes the topmost circuit (a combined
    ''' parent if there is one), and maps its type to an embedded PNG name. Only some types map to a
    ''' name; for the rest no diagram is loaded and the panel is cleared.
    ''' </summary>
    Private Sub UpdateImage()
        Dim circNode As CircuitNode
        Try
            circNode = tvwCircuits.SelectedNode.Tag
        Catch ex As Exception
            circPanel.Image = Nothing
            circPanel.Refresh()
            pgCircuit.SelectedObject = Nothing
            Exit Sub
        End Try

        ' Any zone or circuit node is walked up through its parents until the group node that
        ' holds the circuit is reached.
        While Not circNode.IsGroup
            circNode = circNode.Parent
        End While

        Dim circuit As BaseCircuit = circNode.Tag.Circuit

        Dim img As Bitmap = Nothing
        Dim imageName As String = ""
        If circuit IsNot Nothing Then
            Dim topCirc As BaseCircuit
            topCirc = circuit
            If circuit.Parent IsNot Nothing Then
                topCirc = circuit.Parent
            End If

            Select Case topCirc.Type
                Case tpdxEnums.CircuitType.D_OneBoiler
                    imageName = "dhwcirc_boilernotank"
                Case tpdxEnums.CircuitType.D_2Tank
                Case tpdxEnums.CircuitType.D_BoilerExch
                Case tpdxEnums.CircuitType.D_Tank
                Case tpdxEnums.CircuitType.H_BoilerCHPPort
                Case tpdxEnums.CircuitType.H_BoilerPort
                Case tpdxEnums.CircuitType.HD_Boiler2TankSHW
                    imageName = "hdcirc_boiler2tankshw_d"
                Case tpdxEnums.CircuitType.HD_BoilerCHP
                    imageName = "hdcirc_chp_d"
                Case tpdxEnums.CircuitType.HD_BoilerTank
                    imageName = "hdcirc_boilertank_d"
                Case tpdxEnums.CircuitType.HD_BoilerTankSHW
                    imageName = "hdcirc_boilertankshw_d"
                Case tpdxEnums.CircuitType.HDC_CHP
                    imageName = "trigen_d"
                Case tpdxEnums.CircuitType.SHW_Port

            End Select
        Else
            pgCircuit.SelectedObject = Nothing
        End If
        Try
            ' Manifest resource names are the type's namespace plus the file name, so a diagram
            ' named x is looked up as Namespace.x.png.
            imageName = Me.GetType.Namespace & "." & imageName & ".png"
            Using imgStream As IO.Stream = Me.GetType.Assembly.GetManifestResourceStream(imageName)
                If imgStream Is Nothing Then
                    Exit Try
                Else
                    ' The bitmap is copied before the Using blocks close, because a Bitmap built
                    ' from a stream needs that stream open for its whole life. The copy stays
                    ' valid after the stream is disposed.
                    Using srcImg As New Bitmap(imgStream)
                        img = New Bitmap(srcImg)
                    End Using
                End If
            End Using
        Catch ex As Exception

        End Try
        ' The old bitmap is disposed only after the panel has been given the new one, so the panel
        ' never holds a disposed image.
        If img IsNot Nothing Then
            circPanel.SetSystemImage(img)
            circPanel.Init()
            If shownImage IsNot Nothing Then shownImage.Dispose()
            shownImage = img
        Else
            circPanel.Image = Nothing
            circPanel.Refresh()
        End If
        FitImage()
    End Sub

    Private Sub btnRemoveSystem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRemoveSystem.Click
        RemoveSystems()
    End Sub

    ''' <summary>
    ''' A right-click opens the circuit context menu, but only when the selected node is flagged as
    ''' a circuit. The test uses the selected node, not necessarily the node that was clicked.
    ''' </summary>
    Private Sub tvwCircuits_NodeMouseClick(ByVal sender As Object, ByVal e As TreeNodeAdvMouseEventArgs) Handles tvwCircuits.NodeMouseClick
        If e.Button <> Windows.Forms.MouseButtons.Right Then Exit Sub
        If tvwCircuits.SelectedNode Is Nothing Then Exit Sub
        Dim circNode As CircuitNode = tvwCircuits.SelectedNode.Tag
        If Not circNode.IsCircuit Then Exit Sub
        mnuCircuits.Show(Cursor.Position.X, Cursor.Position.Y)
    End Sub

    ''' <summary>
    ''' Puts the selected node's circuit into the property grid with bInit raised, so the grid's
    ''' change handler opens no editor. A zone node is resolved by one step up to its group. Any
    ''' failure leaves the grid as it was, and the diagram is refreshed either way.
    ''' </summary>
    Private Sub tvwCircuits_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvwCircuits.SelectionChanged
        bInit = True
        Try
            Dim circNode As CircuitNode = tvwCircuits.SelectedNodes(0).Tag
            If Not circNode.IsGroup Then circNode = circNode.Parent
            Dim circ As BaseCircuit = circNode.Tag.Circuit
            pgCircuit.SelectedObject = circ
        Catch ex As Exception

        End Try
        UpdateImage()
        pgCircuit.ExpandAllGridItems()
        bInit = False
    End Sub

    ''' <summary>
    ''' For each selected group node whose circuit has no parent, it unassigns the group's zones and
    ''' clears the circuit. The group and circuit are removed from the project only if the circuit
    ''' has not been exported. Groups with a parent circuit are skipped, and a selected zone node is
    ''' simply unassigned. The final rebuild moves the unassigned zones back to the left tree;
    ''' exported circuits stay as empty nodes, which ValidatePage allows.
    ''' </summary>
    Private Sub RemoveSystems()
        For Each item In tvwCircuits.SelectedNodes
            Dim circNode As CircuitNode = item.Tag

            If circNode.IsGroup Then
                Dim grp As BaseGroup = circNode.Tag

                Dim circ As BaseCircuit = grp.Circuit
                If circ.Parent Is Nothing Then
                    For Each zonNode As Node In circNode.Nodes
                        Dim zn As Zone = zonNode.Tag
                        zn.DHWGroup = Nothing
                    Next
                    circ.Clear()
                    If circ.AlreadyExported = False Then
                        tpdxGlobals.TheProject.Plantroom.DHWGroups.Remove(grp)
                        tpdxGlobals.TheProject.Plantroom.Circuits.Remove(circ)
                    End If
                Else
                    Continue For
                End If

            Else
                Dim zn As Zone = circNode.Tag
                zn.DHWGroup = Nothing
            End If
        Next
        InitTrees()
    End Sub

    Private Sub tvwCircuits_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tvwCircuits.KeyDown
        If e.KeyCode = Keys.Delete Then RemoveSystems()
    End Sub

    ''' <summary>
    ''' Adds the circuit to the plant room and rebuilds the trees. The circuit tree shows it only
    ''' through its group, as InitTrees reads the plant room's DHW groups.
    ''' </summary>
    Private Sub NewCircuit(ByVal newCirc As BaseCircuit)
        tpdxGlobals.TheProject.Plantroom.Circuits.Add(newCirc)
        InitTrees()
    End Sub

    ''' <summary>
    ''' Collects the distinct groups behind the selected nodes, climbing from any zone to its group.
    ''' On a group's first occurrence, its topmost circuit is cleared and removed from the plant
    ''' room, with no exported check. The caller then builds new circuits for the returned groups.
    ''' </summary>
    Private Function GetGroups() As Collection(Of BaseGroup)
        Dim ret As New Collection(Of BaseGroup)
        For Each treeNode As TreeNodeAdv In tvwCircuits.SelectedNodes
            Dim circNode As CircuitNode = treeNode.Tag
            While Not circNode.IsGroup
                circNode = CType(circNode.Parent, CircuitNode)
            End While
            Dim grp As DHWGroup = circNode.Tag
            If Not ret.Contains(grp) Then
                Dim circ As BaseCircuit = grp.Circuit
                If circ.Parent IsNot Nothing Then circ = circ.Parent
                circ.Clear()
                tpdxGlobals.TheProject.Plantroom.Circuits.Remove(circ)
                ret.Add(grp)
            End If
        Next
        Return ret
    End Function

    ''' <summary>
    ''' Replaces the circuit of each selected group with a boiler-no-tank circuit built around the
    ''' same group. Zones keep their assignment because they reference the group, not the circuit.
    ''' </summary>
    Private Sub BoilerNoTankToolStripMenuItem1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BoilerNoTankToolStripMenuItem1.Click
        Dim grps As Collection(Of BaseGroup) = GetGroups()
        For Each heatGroup As DHWGroup In grps
            RemoveCircuit(heatGroup.Circuit)
            Dim circ As New dcircBoilerNoTank(heatGroup)
            tpdxGlobals.TheProject.Plantroom.Circuits.Add(circ)
        Next
        InitTrees()
    End Sub

    ''' <summary>
    ''' Adds a fresh boiler-no-tank circuit with its own new, empty group.
    ''' </summary>
    Private Sub BoilerNoTankToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BoilerNoTankToolStripMenuItem.Click
        NewCircuit(New dcircBoilerNoTank(New DHWGroup))
    End Sub

    ''' <summary>
    ''' Removes the topmost circuit of a chain from the plant room, unless it is null or already
    ''' exported.
    ''' </summary>
    Private Sub RemoveCircuit(ByVal _circ As BaseCircuit)
        If _circ Is Nothing Then Exit Sub
        If _circ.Parent IsNot Nothing Then _circ = _circ.Parent
        If _circ.AlreadyExported Then Exit Sub
        tpdxGlobals.TheProject.Plantroom.Circuits.Remove(_circ)
    End Sub

    Private Sub circPanel_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles circPanel.SizeChanged
        FitImage()
    End Sub

    ''' <summary>
    ''' Zooms the diagram when it is larger than the panel in either dimension; otherwise it is
    ''' centred at its own size. For example, an 800×600 image in a 640×700 panel zooms, because the
    ''' width does not fit.
    ''' </summary>
    Private Sub FitImage()
        If circPanel.Image Is Nothing Then Exit Sub
        If circPanel.Size.Width < circPanel.Image.Size.Width Or circPanel.Size.Height < circPanel.Image.Size.Height Then
            circPanel.SizeMode = PictureBoxSizeMode.Zoom
        Else
            circPanel.SizeMode = PictureBoxSizeMode.CenterImage
        End If
    End Sub

    ''' <summary>
    ''' When the user selects a boiler or CHP profile value in the grid, the matching editor opens
    ''' as a modal dialog on that value's profiles. The form is disposed afterwards, because a form
    ''' shown with ShowDialog is not disposed when it closes.
    ''' </summary>
    Private Sub pgCircuit_SelectedGridItemChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.SelectedGridItemChangedEventArgs) Handles pgCircuit.SelectedGridItemChanged
        If bInit Then Exit Sub
        If pgCircuit.SelectedGridItem Is Nothing OrElse pgCircuit.SelectedGridItem.Value Is Nothing Then Exit Sub
        If pgCircuit.SelectedGridItem.Value.GetType Is GetType(compBoiler.BoilerProfilesObject) Then
            Dim frm As New frmBoilerEditor(pgCircuit.SelectedGridItem.Value.profiles)
            frm.ShowDialog()
            frm.Dispose()
        End If
        If pgCircuit.SelectedGridItem.Value.GetType Is GetType(compCHP.CHPProfileObject) Then
            Dim frm As New frmCHPEditor(pgCircuit.SelectedGridItem.Value.profiles)
            frm.ShowDialog()
            frm.Dispose()
        End If
    End Sub

    Public Sub New()

        ' The UI culture is set before any resource lookups, because ResourceManager.GetString
        ' without a culture argument reads the current UI culture to choose the localised text.
        Threading.Thread.CurrentThread.CurrentUICulture = Globalization.CultureInfo.GetCultureInfo(tpdxGlobals.OurLanguage)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        grpComponents.Text = rm.GetString("LBL_UnassignedZones")
        tvwComponents.Text = rm.GetString("LBL_UnassignedZones")
        tcComps.Header = rm.GetString("LBL_Zones")
        btnExpandComps.Text = rm.GetString("LBL_Expand")
        btnCollapseComps.Text = rm.GetString("LBL_Collapse")
        btnRefreshComps.Text = rm.GetString("LBL_Refresh")

        grpCircuits.Text = rm.GetString("LBL_DomesticHotWaterCircuits")
        ToolStripDropDownButton1.Text = rm.GetString("LBL_AddDHWCircuit")
        BoilerNoTankToolStripMenuItem.Text = rm.GetString("LBL_BoilerNoTank")
        btnRemCirc.ToolTipText = rm.GetString("LBL_RemoveDHWCircuit")
        btnCircExpand.ToolTipText = rm.GetString("LBL_Expand")
        btnCircCollapse.ToolTipText = rm.GetString("LBL_Collapse")
        btnCircRefresh.ToolTipText = rm.GetString("LBL_Refresh")
        tvwCircuits.Text = rm.GetString("LBL_Systems")
        tcCircName.Header = rm.GetString("LBL_CircuitName")
        tcDetails.Header = rm.GetString("LBL_Details")

        SetAsToolStripMenuItem.Text = rm.GetString("LBL_SetAs")
        BoilerNoTankToolStripMenuItem1.Text = rm.GetString("LBL_BoilerNoTank")
        BoilerWithTankToolStripMenuItem1.Text = rm.GetString("LBL_BoilerWithTank")
        CombinationCircuitsGoHereToolStripMenuItem1.Text = rm.GetString("LBL_CombinationCircuitsGoHere")

        btnRemoveSystem.Text = rm.GetString("LBL_Remove")

    End Sub

End Class
