' Shows heating components that are on no circuit, grouped under their HVAC systems, in
' tvwComponents. Beside it, tvwCircuits holds one top node per heating or refrigerant group, with
' that group's components beneath it. Dragging components between the two trees sets or clears the
' component's group reference, and dropping onto no node builds a new circuit. Menus add circuits
' or change the type of the selected ones, and the circuit selection drives the property grid and
' the diagram. InitTrees rebuilds both tree models from TheProject after every structural change,
' and bInit stops the grid handler from opening editor dialogs while the code itself is changing
' the selection.
Imports EDSL.Controls.Tree
Imports EDSL.Controls.Tree.NodeControls
Imports System.Resources

Public Class pnlStageHeatCircs
    Inherits pnlBase

    ''' <summary>
    ''' Model behind tvwComponents: its top-level nodes are plain Nodes tagged with an HVACSystem,
    ''' and their children are CircuitNodes tagged with a component.
    ''' </summary>
    Dim componentModelField As New TreeModel
    ''' <summary>
    ''' Model behind tvwCircuits: each top-level CircuitNode is tagged with a BaseGroup, and its
    ''' children are component CircuitNodes.
    ''' </summary>
    Dim circuitModelField As New TreeModel
    ''' <summary>
    ''' Set when an ItemDrag starts, so the drop handlers know which tree the data came from;
    ''' tvwComponents accepts a drop only when this is tvwCircuits.
    ''' </summary>
    Dim dragSource As TreeViewAdv
    ''' <summary>
    ''' True while the selection is being changed in code; pgCircuit_SelectedGridItemChanged returns
    ''' at once while it is set.
    ''' </summary>
    Dim bInit As Boolean = False

    ''' <summary>
    ''' Source of every localised label and message string used on this panel.
    ''' </summary>
    Dim rm As ResourceManager = My.Resources.ResourceManager
    ''' <summary>
    ''' Bitmap currently shown in circPanel, kept so it can be disposed when UpdateImage replaces
    ''' it.
    ''' </summary>
    Dim shownImage As Drawing.Bitmap = Nothing

    Public Overrides Function Initialise() As Boolean

        ' For the UKBRStudio client, the grouping headers, the separators and every heat-pump
        ' entry in both the add menu and the set-as menu are hidden, which leaves only the
        ' water-circuit choices.
        If LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
            WaterCircuitsToolStripMenuItem.Visible = False
            ToolStripSeparator2.Visible = False
            ToolStripSeparator3.Visible = False
            RefrigerantCircuitsToolStripMenuItem.Visible = False
            ToolStripSeparator4.Visible = False
            BasicRefrigerantCircuitToolStripMenuItem.Visible = False
            HeatPumpCoolingTowersToolStripMenuItem.Visible = False
            HeatPumpDryCoolersToolStripMenuItem.Visible = False
            GroundSourceHeatPumpToolStripMenuItem.Visible = False
            HeatingCircuitsToolStripMenuItem.Visible = False
            ToolStripSeparator1.Visible = False
            ToolStripSeparator5.Visible = False
            RefrigerantCircuitsToolStripMenuItem1.Visible = False
            ToolStripSeparator6.Visible = False
            BasicRefrigerantCircuitToolStripMenuItem1.Visible = False
            HeatPumpCoolingTowersToolStripMenuItem1.Visible = False
            HeatPumpDryCoolersToolStripMenuItem1.Visible = False
            GroundSourceHeatPumpToolStripMenuItem1.Visible = False
            HeatPumpSlinkyCoilToolStripMenuItem.Visible = False
        End If

        ' In case there is some problem indicated on the Validate Configuration page.
        ' No zones there it says but they show up here.
        TheProject.PurgeBadData()

        ' The trees are rebuilt before the selection step because that step reads
        ' tvwCircuits.Root, which must reflect the purged project.
        InitTrees()

        ' The first circuit is picked only when nothing is selected, so a selection already made
        ' survives the repeated Initialise calls that ValidatePage makes. bInit keeps the grid
        ' from opening editors during this change.
        If tvwCircuits.SelectedNode Is Nothing Then
            bInit = True
            If tvwCircuits.Root.Children.Count > 0 Then
                tvwCircuits.SelectedNode = tvwCircuits.Root.Children(0)
            End If
            bInit = False
        End If

        ' Needed by Export to upload background image.
        ActiveGrid = pgCircuit

        ' Always reports success; the real checks are in ValidatePage.
        Return True

    End Function

#Region "Shared Components Tree Handlers"

    ''' <summary>
    ''' Rebuilds both models from scratch. Groups that have a circuit become top nodes in the
    ''' circuit tree, groups without one are deleted from the plantroom, and each component is then
    ''' placed by AddComp, either under its circuit node or under its system node.
    ''' </summary>
    Private Sub InitTrees()

        ' Maps each displayed group to its top node, so that AddComp can hang a component under
        ' the circuit its group reference points to.
        Dim grps As New Dictionary(Of BaseGroup, CircuitNode)
        ' Groups without a circuit are collected here and removed only after both loops, because
        ' removing them during For Each would break the enumeration.
        Dim Groups As Collections.ObjectModel.Collection(Of BaseGroup) = New Collections.ObjectModel.Collection(Of BaseGroup)()

        Dim cn As CircuitNode

        ' Both models are cleared, so every call is a complete rebuild and leaves no stale nodes
        ' from an earlier run.
        componentModelField.Nodes.Clear()
        circuitModelField.Nodes.Clear()

        ' Do all the heatgroups.
        For Each hg As HeatGroup In TheProject.Plantroom.HeatGroups
            ' A group with no circuit gets no node and is queued for deletion.
            If hg.Circuit Is Nothing Then
                Groups.Add(hg)
            Else
                ' Top node of a heating circuit, built with the same flags that NewCircuit and the
                ' drop handler use for a heating group.
                cn = New CircuitNode(hg.Circuit.Name, False, True, False)
                cn.Image = imgs.Images.Item("heatcirc")
                cn.Tag = hg
                cn.Details = hg.Circuit.TypeStr
                ' Dictionary.Add throws if the same group appears twice in the plantroom lists.
                grps.Add(hg, cn)
                circuitModelField.Nodes.Add(cn)
            End If
        Next

        ' Do all the refgroups.
        For Each rg As RefGroup In TheProject.Plantroom.RefrigerantGroups
            ' For now ignore cooling groups.
            If rg.CoolingOnly Then Continue For
            ' Cooling-only refrigerant groups have already been skipped by the line above, so they
            ' are neither shown nor queued for deletion.
            If rg.Circuit Is Nothing Then
                Groups.Add(rg)
            Else
                ' The last flag marks this top node as refrigerant. Later, the drop handler and
                ' SetContextItems use that flag to decide which group reference to set and which
                ' menu entries to show.
                cn = New CircuitNode(rg.Circuit.Name, False, True, True)
                cn.Image = imgs.Images.Item("refcirc")
                cn.Tag = rg
                cn.Details = rg.Circuit.TypeStr
                grps.Add(rg, cn)
                circuitModelField.Nodes.Add(cn)
            End If
        Next

        ' The removal runs backwards through the list and matches the exact runtime type, so each
        ' queued group is deleted from the list that holds its kind.
        For i As Integer = Groups.Count - 1 To 0 Step -1
            If Groups(i).GetType Is GetType(HeatGroup) Then
                TheProject.Plantroom.HeatGroups.Remove(Groups(i))
            End If
            If Groups(i).GetType Is GetType(RefGroup) Then
                TheProject.Plantroom.RefrigerantGroups.Remove(Groups(i))
            End If
        Next

        Dim n As Node

        For Each hvs As HVACSystem In TheProject.Systems
            ' Systems with no zones are left out altogether, so their components appear in neither
            ' tree.
            If hvs.Zones.Count = 0 Then
                Continue For
            End If

            ' System node; it is added to the model only if AddComp leaves it with at least one
            ' child.
            n = New Node
            n.Text = hvs.Name & " [" & hvs.TypeStr & "]"
            n.Image = imgs.Images.Item("system")
            n.Tag = hvs

            For Each cp As compBase In hvs.Components
                ' System-level components are passed without a member, so their Details text shows
                ' only the system name.
                AddComp(cp, hvs, n, grps)
            Next

            For Each cp As HVACSystemMember In hvs.Members
                ' Iterate through the components
                For Each co As compBase In cp.Components
                    ' Member-level components pass their member, so Details also shows the
                    ' member's zone name.
                    AddComp(co, hvs, n, grps, cp)
                Next ' compBase
            Next ' HVACSystemMember

            ' A system whose components all sit on circuits ends up with no node here;
            ' tvwZones_DragDrop creates one again when a component is dragged back.
            If n.Nodes.Count > 0 Then
                componentModelField.Nodes.Add(n)
            End If
        Next

        ' Each model is assigned only after it is fully built, and ExpandAll shows every level at
        ' once.
        tvwComponents.Model = componentModelField
        tvwComponents.ExpandAll()

        tvwCircuits.Model = circuitModelField
        tvwCircuits.ExpandAll()

    End Sub

    ' Adds components to tree unassigned to a group.
    Private Sub AddComp(ByVal _comp As compBase, ByVal _system As HVACSystem, ByVal _sysnode As Node, ByVal grps As Dictionary(Of BaseGroup, CircuitNode), Optional ByVal _member As HVACSystemMember = Nothing)

        Dim cn As CircuitNode
        Dim bRef As Boolean

        Dim hcC As compHeatCoil = Nothing
        Dim zh As compZoneHeating = Nothing
        Dim nm As String
        Dim img As String
        Dim grp As BaseGroup

        nm = ""
        img = ""
        grp = Nothing
        bRef = False

        ' Only heat coils and radiators are listed. Pumps and every other component type return
        ' here and never appear on this page.
        Select Case _comp.ComponentType
            Case tpdxEnums.ComponentType.HeatCoil
                hcC = _comp
                nm = hcC.Name
                img = "heatcoil"
                grp = hcC.HeatingGroup

                ' Coils already tied to a fuel or electric group are left off this page.
                If Not hcC.FuelGroup Is Nothing Or Not hcC.ElecGroup Is Nothing Then Exit Sub
                ' Always assign 4 pipe components if this is a 4 Pipe system and add the
                ' heating or cooling group as necessary.
                If _comp.GetType Is GetType(compPreHeat) Then
                    Dim ph As compPreHeat = _comp
                    If Not ph.Enabled Then Exit Sub
                    If Not LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
                        If _system.Type = tpdxEnums.SystemType.sysBaseline2 Or _system.Type = tpdxEnums.SystemType.sysBaseline4 Then
                            img = "dx"
                            grp = ph.RefrigerantGroup
                            bRef = True
                        End If
                    End If

                Else
                    ' Other coils on the VRF system types or the baseline 2 or 4 types are
                    ' refrigerant coils. For example, a coil in a sysVRF system whose
                    ' RefrigerantGroup has a circuit gets the "dx" image and lands under that
                    ' refrigerant circuit's node.
                    If Not LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
                        If _system.Type = tpdxEnums.SystemType.sysVRF Or _system.Type = tpdxEnums.SystemType.sysVRFMechVent Or _system.Type = tpdxEnums.SystemType.sysVRFGrpMechVent Or _system.Type = tpdxEnums.SystemType.sysBaseline2 Or _system.Type = tpdxEnums.SystemType.sysBaseline4 Then
                            img = "dx"
                            grp = hcC.RefrigerantGroup
                            bRef = True
                        End If
                    End If
                End If

            Case tpdxEnums.ComponentType.Radiator
                zh = _comp
                nm = zh.Name
                img = "rad"
                grp = zh.Group
                ' A radiator on a fuel-type group is hidden. A radiator with no group, or with a
                ' non-fuel group, goes on to placement.
                If Not grp Is Nothing Then
                    ' Local radiators should have no assigned group but system radiators
                    ' may be on a heating circuit.
                    If grp.Type = tpdxEnums.GroupType.Fuel Then Exit Sub
                End If

            Case tpdxEnums.ComponentType.Pump
                Exit Sub

            Case Else
                Exit Sub

        End Select

        ' Component node, built with the group flag off; the refrigerant flag set above later
        ' tells the drop handler which group reference to set.
        cn = New CircuitNode(nm, False, False, bRef)
        If _member Is Nothing Then
            cn.Details = _system.Name
        Else
            cn.Details = _system.Name & ", " & _member.Zone.Name
        End If
        cn.Tag = _comp
        cn.Image = imgs.Images.Item(img)

        ' Placement: no group puts the node under its system; a group found in grps puts it under
        ' that circuit. Any other group is cleared and the node goes under the system. That third
        ' case includes groups that InitTrees has just deleted for lacking a circuit, and
        ' cooling-only refrigerant groups, because neither is in grps.
        If grp Is Nothing Then
            _sysnode.Nodes.Add(cn)
        ElseIf grps.ContainsKey(grp) Then
            grps.Item(grp).Nodes.Add(cn)
        Else

            ' Its a bum reference so lose it.
            Select Case _comp.ComponentType
                Case tpdxEnums.ComponentType.HeatCoil
                    ' Both coil references are cleared, whichever of them was used for placement.
                    hcC.HeatingGroup = Nothing
                    hcC.RefrigerantGroup = Nothing

                Case tpdxEnums.ComponentType.Radiator
                    zh.Group = Nothing

            End Select
            _sysnode.Nodes.Add(cn)
        End If

    End Sub

    ''' <summary>
    ''' The expand, collapse and refresh buttons for each tree only expand or collapse the view or
    ''' call InitTrees; both refresh buttons run the same full rebuild of both trees.
    ''' </summary>
    Private Sub btnExpandZones_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExpandComps.Click
        tvwComponents.ExpandAll()
    End Sub

    Private Sub btnCollapseZones_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCollapseComps.Click
        tvwComponents.CollapseAll()
    End Sub

    Private Sub btnRefreshZones_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefreshComps.Click
        InitTrees()
    End Sub

    ''' <summary>
    ''' This button, btnRemoveSystem and the Delete key all go through RemoveSystems.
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

    ''' <summary>
    ''' The drag data is the tree's SelectedNodes read-only collection. Both DragEnter handlers test
    ''' for that exact type, and dragSource records which tree it came from.
    ''' </summary>
    Private Sub tvwZones_ItemDrag(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles tvwComponents.ItemDrag

        dragSource = tvwComponents
        tvwComponents.DoDragDrop(tvwComponents.SelectedNodes, DragDropEffects.All)

    End Sub

    Private Sub tvwSystems_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles tvwCircuits.DragEnter
        ' The circuit tree accepts a move from either tree, as long as the data is a TreeNodeAdv
        ' collection.
        If e.Data.GetDataPresent(GetType(Collections.ObjectModel.ReadOnlyCollection(Of TreeNodeAdv))) Then
            e.Effect = DragDropEffects.Move
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Adds the dragged components to the circuit under the cursor, or to a new circuit when there
    ''' is none. It sets each component's group reference to match, then reselects the target
    ''' circuit.
    ''' </summary>
    Private Sub tvwSystems_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles tvwCircuits.DragDrop

        Dim hg As BaseGroup = Nothing
        Dim bNew As Boolean = False
        Dim nc As CircuitNode = Nothing
        Dim n As Collections.ObjectModel.Collection(Of Node)
        Dim p As compBase
        Dim sn As Node

        ' Find the circuit 
        Try
            ' The drop target is resolved to a group node. From a top node the code steps to its
            ' first child, and from a component node it steps back up to the parent. Any exception
            ' while resolving, such as having no node under the cursor, switches to creating a new
            ' circuit.
            Dim dr As DropPosition = tvwCircuits.DropPosition
            nc = dr.Node.Tag

            If nc.IsCircuit Then
                nc = nc.Nodes(0)
            End If
            If Not nc.IsCircuit And Not nc.IsGroup Then
                nc = nc.Parent
            End If

            hg = nc.Tag
            ' A drop onto a locked circuit is refused before anything changes.
            If Not hg Is Nothing AndAlso hg.Circuit.Locked Then
                MsgBox(rm.GetString("LBL_CannotModifyContentsOfASHRAECircuits"))
                Return
            End If

        Catch ex As Exception
            bNew = True
            hg = Nothing
        End Try

        ' The dragged selection is turned into component nodes. Circuit-tree selections go through
        ' GetNodesFromRight, component-tree selections through GetNodesFromLeft.
        If dragSource Is tvwCircuits Then
            n = GetNodesFromRight(e.Data.GetData(GetType(Collections.ObjectModel.ReadOnlyCollection(Of TreeNodeAdv))))
        Else
            n = GetNodesFromLeft(e.Data.GetData(GetType(Collections.ObjectModel.ReadOnlyCollection(Of TreeNodeAdv))))
        End If

        ' The whole drop is refused if any dragged component now sits in a locked circuit. When
        ' the parent's Tag is not a BaseGroup, for example a system node tagged with an
        ' HVACSystem, the cast throws and that node is simply skipped.
        For Each sn In n
            Try
                Dim cn As Node = sn.Parent
                Dim zg As BaseGroup = cn.Tag
                If Not zg Is Nothing AndAlso zg.Circuit.Locked Then
                    MsgBox(rm.GetString("LBL_CannotModifyContentsOfASHRAECircuits"))
                    Return
                End If

            Catch ex As Exception

            End Try
        Next

        ' If no group then need to create a new one.
        If bNew Then
            ' The first dragged component decides the new circuit's kind: a refrigerant one gets a
            ' RefGroup with hcHeatPump, any other gets a HeatGroup with hcircOneBoiler. First
            ' needs at least one dragged component.
            Dim ncRef As CircuitNode = n.First
            Dim newCirc As BaseCircuit

            If ncRef.IsRefrigerant Then
                hg = New RefGroup
                newCirc = New hcHeatPump(hg)
            Else
                hg = New HeatGroup
                newCirc = New hcircOneBoiler(hg)
            End If
            ' The new circuit joins the plantroom at once, and its top node is added to the model
            ' so it can receive the components below.
            TheProject.Plantroom.Circuits.Add(newCirc)

            nc = New CircuitNode(hg.Circuit.Name, False, True, ncRef.IsRefrigerant)
            If ncRef.IsRefrigerant Then
                nc.Image = imgs.Images.Item("refcirc")
            Else
                nc.Image = imgs.Images.Item("heatcirc")
            End If

            nc.Tag = hg
            nc.Details = hg.Circuit.TypeStr
            circuitModelField.Nodes.Add(nc)
        End If

        ' Layout is suspended on both trees while many nodes change parent, and resumed after the
        ' loop.
        tvwCircuits.SuspendLayout()
        tvwComponents.SuspendLayout()

        ' Same for all the newly added components.
        For Each ncircCn As CircuitNode In n
            Try
                p = ncircCn.Tag

                ' The node Parent is the vertical tree, not the circuit tree.
                Dim pn As Node = ncircCn.Parent

                Select Case p.ComponentType
                    Case tpdxEnums.ComponentType.HeatCoil

                        Dim ch As compHeatCoil = p

                        ' Set the group if necessary
                        If ncircCn.IsRefrigerant Then
                            ch.RefrigerantGroup = hg
                        Else
                            ch.HeatingGroup = hg
                        End If
                        ' The node is added under the target group, after which its former parent
                        ' is checked for emptiness.
                        nc.Nodes.Add(ncircCn)

                    Case tpdxEnums.ComponentType.Radiator
                        ' Can only add radiators into a heating circuit not a refrig lo temp circuit.
                        If Not nc.IsRefrigerant Then
                            Dim zh As compZoneHeating = ncircCn.Tag
                            zh.Group = hg
                            nc.Nodes.Add(ncircCn)
                        End If
                End Select

                ' A system node left empty is removed from the component tree. An emptied circuit
                ' node is a CircuitNode, so it stays.
                If pn.Nodes.Count = 0 AndAlso (Not pn.GetType Is GetType(CircuitNode)) Then
                    pn.Parent.Nodes.Remove(pn)
                End If

            Catch ex As Exception
            End Try

        Next

        tvwCircuits.ResumeLayout()
        tvwComponents.ResumeLayout()

        ' The top node whose group is hg is reselected with bInit raised, which refreshes the grid
        ' and diagram for the circuit just changed or created.
        For Each cn As TreeNodeAdv In tvwCircuits.Root.Children
            If cn.Tag.Tag Is hg Then
                bInit = True
                tvwCircuits.SelectedNode = cn
                bInit = False
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' Collects component nodes from a circuit-tree selection, searching each selected node and two
    ''' levels below it, and keeps only nodes that are neither circuit nor group. Selecting a top
    ''' node yields all its components; selecting one component yields just that one.
    ''' </summary>
    Private Function GetNodesFromRight(ByVal data As Collections.ObjectModel.ReadOnlyCollection(Of TreeNodeAdv)) As Collections.ObjectModel.Collection(Of Node)
        Dim ret As New Collections.ObjectModel.Collection(Of Node)

        For Each cn As TreeNodeAdv In data
            Dim n As CircuitNode = cn.Tag
            ' For Each with As CircuitNode casts every child, so every node below a selected
            ' circuit-tree node must be a CircuitNode.
            For Each ncomp As CircuitNode In n.Nodes
                For Each ncircComp As CircuitNode In ncomp.Nodes
                    If Not ncircComp.IsCircuit And Not ncircComp.IsGroup Then
                        ret.Add(ncircComp)
                    End If
                Next
                If Not ncomp.IsCircuit And Not ncomp.IsGroup Then
                    ret.Add(ncomp)
                End If
            Next
            If Not n.IsCircuit And Not n.IsGroup Then
                ret.Add(n)
            End If
        Next

        Return ret

    End Function

    ''' <summary>
    ''' Does the same for a component-tree selection. It keeps only tagged nodes whose exact type is
    ''' CircuitNode, so plain system Nodes are skipped; dragging a system node therefore yields all
    ''' of its components.
    ''' </summary>
    Private Function GetNodesFromLeft(ByVal data As Collections.ObjectModel.ReadOnlyCollection(Of TreeNodeAdv)) As Collections.ObjectModel.Collection(Of Node)
        Dim ret As New Collections.ObjectModel.Collection(Of Node)

        For Each cn As TreeNodeAdv In data
            Dim n As Node = cn.Tag
            For Each ncomp As Node In n.Nodes
                For Each ncircComp As Node In ncomp.Nodes
                    If Not ncircComp.Tag Is Nothing AndAlso (ncircComp.GetType Is GetType(CircuitNode)) Then
                        ret.Add(ncircComp)
                    End If
                Next
                If Not ncomp.Tag Is Nothing AndAlso (ncomp.GetType Is GetType(CircuitNode)) Then
                    ret.Add(ncomp)
                End If
            Next
            If Not n.Tag Is Nothing AndAlso (n.GetType Is GetType(CircuitNode)) Then
                ret.Add(n)
            End If
        Next

        Return ret

    End Function

    Private Sub tvwSystems_ItemDrag(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles tvwCircuits.ItemDrag

        dragSource = tvwCircuits
        tvwCircuits.DoDragDrop(tvwCircuits.SelectedNodes, DragDropEffects.All)

    End Sub

    ''' <summary>
    ''' The component tree accepts only drops that started in the circuit tree; dragging within
    ''' itself shows no drop effect.
    ''' </summary>
    Private Sub tvwZones_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles tvwComponents.DragEnter
        If e.Data.GetDataPresent(GetType(Collections.ObjectModel.ReadOnlyCollection(Of TreeNodeAdv))) And dragSource Is tvwCircuits Then
            e.Effect = DragDropEffects.Move
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Takes components dragged from the circuit tree off their groups and puts them back under
    ''' their system's node, creating that node if the system has none.
    ''' </summary>
    Private Sub tvwZones_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles tvwComponents.DragDrop

        Dim ns As Collections.ObjectModel.ReadOnlyCollection(Of TreeNodeAdv) = e.Data.GetData(GetType(Collections.ObjectModel.ReadOnlyCollection(Of TreeNodeAdv)))
        Dim n As Collections.ObjectModel.Collection(Of Node) = GetNodesFromRight(ns)

        ' The lock check runs over all dragged components before any change, so a refused drop
        ' leaves everything as it was. Nodes from GetNodesFromRight always have a group node as
        ' parent.
        For Each cn As CircuitNode In n
            Dim ct As CircuitNode = cn.Parent
            Dim hg As BaseGroup = ct.Tag

            If hg.Circuit.Locked Then
                MsgBox(rm.GetString("LBL_CannotModifyContentsOfASHRAECircuits"))
                Return
            End If

        Next

        For Each cn As CircuitNode In n
            Try
                Dim p As compBase = cn.Tag
                Dim pn As Node = cn.Parent
                Select Case p.ComponentType
                    Case tpdxEnums.ComponentType.HeatCoil

                        Dim ch As compHeatCoil = p

                        ' Both coil references are cleared, so a coil leaves heating and
                        ' refrigerant circuits alike.
                        ch.HeatingGroup = Nothing
                        ch.RefrigerantGroup = Nothing
                    Case tpdxEnums.ComponentType.Radiator
                        Dim zh As compZoneHeating = cn.Tag
                        zh.Group = Nothing
                End Select

                pn.Nodes.Remove(cn)

                ' Find the system
                Dim sys As HVACSystem = Nothing

                ' The owning system is found by identity, first in system-level components and
                ' then in member components. Exit For only leaves the innermost loop, so the Not
                ' Nothing checks after each loop end the outer searches.
                For Each h As HVACSystem In TheProject.Systems

                    For Each co As compBase In h.Components
                        If co Is p Then
                            sys = h
                            Exit For
                        End If
                    Next
                    If Not sys Is Nothing Then Exit For

                    For Each m As HVACSystemMember In h.Members
                        For Each co As compBase In m.Components
                            If co Is p Then
                                sys = h
                                Exit For
                            End If
                        Next
                        If Not sys Is Nothing Then Exit For
                    Next
                    If Not sys Is Nothing Then Exit For
                Next

                Dim nSys As Node = Nothing

                ' The system's node is looked up among the top nodes of the component model; it is
                ' missing when every component of that system was on a circuit.
                For Each n2 As Node In componentModelField.Nodes
                    If n2.Tag Is sys Then
                        nSys = n2
                        Exit For
                    End If
                Next

                If nSys Is Nothing Then
                    nSys = New Node()
                    nSys.Text = sys.Name & " [" & sys.TypeStr & "]"
                    nSys.Image = imgs.Images.Item("system")
                    nSys.Tag = sys
                    componentModelField.Nodes.Add(nSys)
                End If

                nSys.Nodes.Add(cn)

            Catch ex As Exception

            End Try

        Next

    End Sub

#End Region

    ''' <summary>
    ''' Checks the page before moving on: Initialise runs first, so the checks see purged data and
    ''' fresh trees. Any message shown returns False.
    ''' </summary>
    Public Overrides Function ValidatePage() As Boolean

        Initialise()

        ' For the UKBRStudio client, every circuit must serve at least one component and no
        ' component may be left unassigned.
        If LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
            For Each cn As Node In circuitModelField.Nodes
                If cn.Nodes.Count = 0 Then
                    Dim hg As BaseCircuit
                    Try
                        ' The Tag is a BaseGroup, so assigning it to a BaseCircuit throws; the
                        ' Catch then reads the group's Circuit instead.
                        hg = cn.Tag
                    Catch ex As Exception
                        hg = cn.Tag.Circuit
                    End Try
                    If hg.AlreadyExported Then Continue For
                    ' The tank-type exemption is tested on the top-level circuit, after the
                    ' exported check on the circuit itself. Boiler-with-tank circuits may stay
                    ' empty.
                    If Not hg.Parent Is Nothing Then hg = hg.Parent
                    If hg.Type = tpdxEnums.CircuitType.HD_BoilerTank Or hg.Type = tpdxEnums.CircuitType.HD_BoilerTankSHW Or hg.Type = tpdxEnums.CircuitType.HD_Boiler2TankSHW Then Continue For
                    MsgBox(String.Format(rm.GetString("FMT_NameDoesNotServeAnyComponents"), cn.Text))
                    Return False
                End If
            Next
            ' Any top node left in the component model means some component is still not on a
            ' heating circuit.
            If componentModelField.Nodes.Count > 0 Then
                MsgBox(rm.GetString("STR_NotAllComponentsAppliedToAHeatingCircuit"))
                Return False
            End If
        End If


        ' Checks the components of every circuit not yet exported. Absorption chillers and
        ' chillers have empty Case branches and pass unchecked.
        For Each hg As BaseCircuit In TheProject.Plantroom.Circuits
            If hg.AlreadyExported Then Continue For

            For Each cp As compBase In hg.Components
                Select Case cp.ComponentType
                    Case tpdxEnums.ComponentType.AbsChiller

                    Case tpdxEnums.ComponentType.Boiler

                        Dim cb As compBoiler = cp

                        ' Each boiler profile needs a positive capacity, and every efficiency
                        ' point needs Y above 0 and a part load X from 0 to 100 inclusive.
                        For Each bp As compBoilerProfile In cb.BoilerProfiles
                            If bp.Capacity <= 0 Then
                                MsgBox(String.Format(rm.GetString("FMT_NameBoilerNameNameBoilerCapMustBeGreaterThan0"), hg.Name, cb.Name, bp.Name))
                                Return False
                            End If
                            For Each eff As EfficiencyPoint In bp.EfficiencyProfile
                                If eff.Y <= 0 Then
                                    MsgBox(String.Format(rm.GetString("FMT_NameBoilerNameNameEfficiencyMustBeGreaterThan0"), hg.Name, cb.Name, bp.Name))
                                    Return False
                                End If
                                If eff.X < 0 Then
                                    MsgBox(String.Format(rm.GetString("FMT_NameBoilerNameNamePartLoadMustBeNoLessThan0"), hg.Name, cb.Name, bp.Name))
                                    Return False
                                End If
                                If eff.X > 100 Then
                                    MsgBox(String.Format(rm.GetString("FMT_NameBoilerNameNamePartLoadMustBeNoGreaterThan100"), hg.Name, cb.Name, bp.Name))
                                    Return False
                                End If
                            Next
                            ' Starting at -1, below the allowed range, means the first point never
                            ' matches. Only neighbouring points are compared: X values 0, 50, 50
                            ' fail, while 50, 0, 50 pass this loop.
                            Dim XOld As Double = -1
                            For Each eff As EfficiencyPoint In bp.EfficiencyProfile
                                If eff.X = XOld Then
                                    MsgBox(String.Format(rm.GetString("FMT_NameNameCannotHaveTwoPointsAtTheSamePartLoad"), cb.Name, bp.Name))
                                    Return False
                                End If
                                XOld = eff.X
                            Next
                        Next

                    Case tpdxEnums.ComponentType.Chiller
                    Case tpdxEnums.ComponentType.CHP

                        Dim ccp As compCHP = cp
                        ' A CHP needs a positive heat-to-power ratio and size fraction, and a
                        ' boiler-CHP circuit, which has no cooling, may not size by cooling.
                        If ccp.HeatPowerRatio <= 0 Then
                            MsgBox(String.Format(rm.GetString("FMT_HeatToPowerRatioForNameShouldBeGreaterThan0"), hg.Name))
                            Return False
                        End If
                        If ccp.SizeFraction <= 0 Then
                            MsgBox(String.Format(rm.GetString("FMT_SizedFractionForNameShouldBeGreaterThan0"), hg.Name))
                            Return False
                        End If
                        If hg.Type = tpdxEnums.CircuitType.HD_BoilerCHP And ccp.SizeMethod = tpdxEnums.CHPSizeMethod.Cooling Then
                            MsgBox(String.Format(rm.GetString("FMT_SizeMethodForNameSetCoolingYetNoCooling"), hg.Name))
                            Return False
                        End If

                    Case tpdxEnums.ComponentType.PlantExchanger

                        Dim cp2 As compPlantExchanger = cp
                        ' The exchanger setpoint must be positive only when some bypass is chosen;
                        ' with bypass None any setpoint passes.
                        If Not cp2.Bypass = tpdxEnums.HeatExchangerBypassType.None AndAlso cp2.Setpoint <= 0 Then
                            MsgBox(String.Format(rm.GetString("FMT_HeatExchangerSetpointForNameShouldBeGreaterThan0"), hg.Name))
                            Return False
                        End If

                    Case tpdxEnums.ComponentType.Pump

                        Dim cp2 As compPump = cp
                        ' Pump efficiency is a fraction in (0, 1]: 0.85 passes, while 85 fails the
                        ' upper check.
                        If cp2.Efficiency <= 0 Then
                            MsgBox(String.Format(rm.GetString("FMT_PumpEfficiencyForNameShouldBeGreaterThan0"), hg.Name))
                            Return False
                        End If
                        If cp2.Efficiency > 1 Then
                            MsgBox(String.Format(rm.GetString("FMT_PumpEfficiencyForNameShouldBeNoGreaterThan1"), hg.Name))
                            Return False
                        End If

                End Select

            Next

        Next

        Return True
    End Function

    ''' <summary>
    ''' Shows the diagram of the selected circuit. It walks up to the group node, takes the
    ''' top-level circuit's type, maps it to an embedded PNG name and loads the image into
    ''' circPanel.
    ''' </summary>
    Private Sub UpdateImage()
        Dim hg As BaseCircuit
        Dim nc As CircuitNode

        ' With no selection, the Tag access throws, and the diagram and grid are cleared.
        Try
            nc = tvwCircuits.SelectedNode.Tag
        Catch ex As Exception
            circPanel.Image = Nothing
            circPanel.Refresh()
            pgCircuit.SelectedObject = Nothing
            Return
        End Try

        ' Steps up from a component node to its group node.
        While Not nc.IsGroup
            nc = nc.Parent
        End While

        hg = nc.Tag.Circuit
        Dim g As Drawing.Bitmap = Nothing
        Dim s As String = ""

        If Not hg Is Nothing Then
            Dim ht As BaseCircuit = hg
            ' The diagram is chosen by the top-level circuit's type, not the child circuit's.
            If Not hg.Parent Is Nothing Then ht = hg.Parent
            Select Case ht.Type
                Case tpdxEnums.CircuitType.H_OneBoiler
                    s = "heatcirc_oneboiler"
                Case tpdxEnums.CircuitType.HD_Boiler2TankSHW
                    s = "hdcirc_boiler2tankshw_h"
                Case tpdxEnums.CircuitType.HD_BoilerCHP
                    s = "hdcirc_chp_h"
                Case tpdxEnums.CircuitType.HD_BoilerTank
                    s = "hdcirc_boilertank_h"
                Case tpdxEnums.CircuitType.HD_BoilerTankSHW
                    s = "hdcirc_boilertankshw_h"
                Case tpdxEnums.CircuitType.HDC_CHP
                    s = "trigen_h"
                Case tpdxEnums.CircuitType.HC_HP
                    s = "circ_ashp"
                Case tpdxEnums.CircuitType.HC_GSHP
                    s = "circ_gshp"
                Case tpdxEnums.CircuitType.HC_HPCoolTower
                    s = "circ_hpct"
                Case tpdxEnums.CircuitType.HC_HPDryCooler
                    s = "circ_hpdc"
                Case tpdxEnums.CircuitType.HC_HPSlinky
                    s = "circ_hpslinky"
                ' C_Abs, and any type not listed, leaves s empty. The resource name then matches
                ' nothing, GetManifestResourceStream returns Nothing and the diagram is cleared.
                Case tpdxEnums.CircuitType.C_Abs

            End Select
        Else
            pgCircuit.SelectedObject = Nothing
        End If

        Dim file As IO.Stream

        Try
            ' Embedded resource names take the form namespace.file.png; for H_OneBoiler this
            ' becomes the panel's namespace followed by ".heatcirc_oneboiler.png".
            s = Me.GetType().Namespace & "." & s & ".png"
            file = Me.GetType.Assembly.GetManifestResourceStream(s)
            If file IsNot Nothing Then
                g = New Drawing.Bitmap(file)
            End If
        Catch ex As Exception
        End Try


        If Not g Is Nothing Then
            spltCirc.Refresh()
            spltStg3.Refresh()

            circPanel.SetSystemImage(g)
            circPanel.Init()
            ' The old bitmap is disposed only after the new one has been handed to circPanel, so
            ' the panel never holds a disposed image.
            If shownImage IsNot Nothing Then shownImage.Dispose()
            shownImage = g
        Else
            circPanel.Image = Nothing
            circPanel.Refresh()
        End If

        ' Size mode is recomputed for whatever image is now shown.
        FitImage()

    End Sub

    Private Sub btnRemoveSystem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveSystem.Click
        RemoveSystems()
    End Sub

    ''' <summary>
    ''' Updates the menu, grid, context menu and diagram for a new selection. bInit stays set for
    ''' the whole handler so the grid refresh cannot open editor dialogs.
    ''' </summary>
    Private Sub tvwCircuits_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tvwCircuits.SelectionChanged
        bInit = True
        If tvwCircuits.SelectedNodes.Count = 0 Then
            mnuCircuits.Enabled = False
        Else
            mnuCircuits.Enabled = True
        End If
        Try
            Dim cn As CircuitNode = tvwCircuits.SelectedNodes(0).Tag

            ' Only one level is walked here: a component node's parent is its group node.
            If Not cn.IsGroup Then cn = cn.Parent

            Dim hg As BaseCircuit = cn.Tag.Circuit

            ' The grid shows the circuit only when the lowest bit of GroupTypes is set; otherwise
            ' it is cleared.
            If (hg.GroupTypes And 1) <> 0 Then
                pgCircuit.SelectedObject = hg
            Else
                pgCircuit.SelectedObject = Nothing
            End If

            ' The group's refrigerant flag chooses which set-as menu entries are shown, so
            ' SetCircuit sees only types of the selected group's family.
            If cn.IsRefrigerant Then
                SetContextItems(2)
            Else
                SetContextItems(1)
            End If

        Catch ex As Exception
        End Try

        ' Runs even when the lookup above failed, so an empty selection still clears the diagram.
        UpdateImage()
        pgCircuit.ExpandAllGridItems()
        bInit = False

    End Sub

    ''' <summary>
    ''' Deletes the selected circuits, or takes selected components off their circuits, then
    ''' rebuilds both trees. A first pass refuses the whole operation if any selected item belongs
    ''' to a locked circuit, so nothing is half removed.
    ''' </summary>
    Private Sub RemoveSystems()

        Dim nList As Collections.ObjectModel.ReadOnlyCollection(Of TreeNodeAdv) = tvwCircuits.SelectedNodes

        For Each corr As TreeNodeAdv In nList
            Dim cn As CircuitNode = corr.Tag

            If Not cn.IsGroup Then cn = cn.Parent

            Dim hg As BaseGroup = cn.Tag
            If hg.Circuit.Locked Then
                MsgBox(rm.GetString("STR_CannotDeleteCircuitsAssociatedWithASHRAESystems"))
                Return
            End If

        Next

        For Each corr As TreeNodeAdv In nList
            Dim cn As CircuitNode = corr.Tag
            If cn.IsGroup Then
                ' If we are dealing with a group then parent will be a CircuitNode.
                Dim hg2 As BaseGroup = cn.Tag

                Dim hg As BaseCircuit = hg2.Circuit

                ' Every component of a deleted group loses its group reference, so InitTrees later
                ' shows it as unassigned.
                For Each cn2 As Node In cn.Nodes
                    Try
                        Dim cp As compBase = cn2.Tag
                        Select Case cp.ComponentType
                            Case tpdxEnums.ComponentType.HeatCoil
                                Dim ch As compHeatCoil = cp
                                ' Set the group if necessary
                                ch.HeatingGroup = Nothing
                                ch.RefrigerantGroup = Nothing
                            Case tpdxEnums.ComponentType.Radiator
                                Dim zh As compZoneHeating = cn2.Tag
                                zh.Group = Nothing
                            Case tpdxEnums.ComponentType.Pump

                        End Select
                    Catch ex As Exception
                    End Try
                Next

                ' The group's own circuit is cleared before the switch to the top-level parent,
                ' which is then removed.
                hg.Clear()
                If Not hg.Parent Is Nothing Then hg = hg.Parent
                ' Only remove if an all or nothing export has not occured.
                If Not hg.AlreadyExported Then
                    If hg2.GetType() Is GetType(HeatGroup) Then
                        TheProject.Plantroom.HeatGroups.Remove(hg2)
                    Else
                        TheProject.Plantroom.RefrigerantGroups.Remove(hg2)
                    End If
                    TheProject.Plantroom.Circuits.Remove(hg)
                End If

            Else
                ' A selected component node is only detached; its circuit stays.
                Try
                    Dim cp As compBase = cn.Tag
                    Select Case cp.ComponentType
                        Case tpdxEnums.ComponentType.HeatCoil
                            Dim ch As compHeatCoil = cp
                            ' Set the group if necessary
                            ch.HeatingGroup = Nothing
                            ch.RefrigerantGroup = Nothing
                        Case tpdxEnums.ComponentType.Radiator
                            Dim zh As compZoneHeating = cn.Tag
                            zh.Group = Nothing
                        Case tpdxEnums.ComponentType.Pump
                    End Select
                Catch ex As Exception
                End Try

            End If

        Next

        ' The rebuild moves detached components back under their systems and drops the deleted
        ' circuits.
        InitTrees()

    End Sub

    Private Sub tvwCircuits_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tvwCircuits.KeyDown
        If e.KeyCode = Keys.Delete Then
            RemoveSystems()
        End If
    End Sub


    ''' <summary>
    ''' Adds a new circuit and its group to the plantroom and the circuit tree, then selects it. The
    ''' image is chosen by whether the group is a RefGroup.
    ''' </summary>
    Private Sub NewCircuit(ByVal newCirc As BaseCircuit, ByVal hg As BaseGroup)
        Dim bRef As Boolean = False

        If hg.GetType Is GetType(RefGroup) Then
            bRef = True
        End If

        TheProject.Plantroom.Circuits.Add(newCirc)
        Dim nc As New CircuitNode(hg.Circuit.Name, False, True, bRef)
        If Not bRef Then
            nc.Image = imgs.Images("heatcirc")
        Else
            nc.Image = imgs.Images("refcirc")
        End If
        nc.Tag = hg
        nc.Details = hg.Circuit.TypeStr
        circuitModelField.Nodes.Add(nc)
        SetGroupSelected(hg)
    End Sub

    ''' <summary>
    ''' Clears the selection and then selects the top node tagged with hg; if no such node exists,
    ''' nothing stays selected.
    ''' </summary>
    Sub SetGroupSelected(ByVal hg As BaseGroup)
        tvwCircuits.SelectedNode = Nothing
        Dim nSel As TreeNodeAdv
        For Each nSel In tvwCircuits.Root.Children
            If nSel.Tag.Tag Is hg Then
                tvwCircuits.SelectedNode = nSel
                Return
            End If
        Next

    End Sub

    ''' <summary>
    ''' The add-menu handlers each create a fresh group and a circuit wrapping it. Heating circuits
    ''' use a HeatGroup, heat pumps a RefGroup, and some circuits also get a new DHWGroup, SHWPanel
    ''' or CoolGroup.
    ''' </summary>
    Private Sub SingleBoilerToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SingleBoilerToolStripMenuItem1.Click
        Dim NewHCirc As New HeatGroup
        NewCircuit(New hcircOneBoiler(NewHCirc), NewHCirc)
    End Sub

    Private Sub CombinationCircuitsGoHereToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CombinationCircuitsGoHereToolStripMenuItem.Click
        Dim NewHCirc As New HeatGroup
        NewCircuit(New hdcircBoilerTank(NewHCirc, New DHWGroup), NewHCirc)
    End Sub

    Private Sub BoilerHeatingDHWSHWWithTwoTanksToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BoilerHeatingDHWSHWWithTwoTanksToolStripMenuItem.Click
        Dim NewHCirc As New HeatGroup
        NewCircuit(New hdcircBoiler2TankSHW(NewHCirc, New DHWGroup, New SHWPanel), NewHCirc)
    End Sub

    Private Sub BoilerHeatingDHWSHWWithTankToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BoilerHeatingDHWSHWWithTankToolStripMenuItem.Click
        Dim NewHCirc As New HeatGroup
        NewCircuit(New hdcircBoiler1TankSHW(NewHCirc, New DHWGroup, New SHWPanel), NewHCirc)
    End Sub

    Private Sub CHPHeatingDHWBackupBoilersToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHPHeatingDHWBackupBoilersToolStripMenuItem.Click
        Dim NewHCirc As New HeatGroup
        NewCircuit(New hdcircBoilerCHP(NewHCirc, New DHWGroup), NewHCirc)
    End Sub

    ''' <summary>
    ''' This handler serves the add-menu item TriGenerationToolStripMenuItem; the set-as item with
    ''' the suffixed name is handled at SetCircuit's callers.
    ''' </summary>
    Private Sub TriGenerationToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TriGenerationToolStripMenuItem.Click
        Dim NewHCirc As New HeatGroup
        NewCircuit(New trigenCHPAbs(NewHCirc, New DHWGroup, New CoolGroup), NewHCirc)
    End Sub

    Private Sub BasicRefrigerantCircuitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BasicRefrigerantCircuitToolStripMenuItem.Click
        Dim NewHCirc As New RefGroup
        NewCircuit(New hcHeatPump(NewHCirc), NewHCirc)
    End Sub

    Private Sub HeatPumpCoolingTowersToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HeatPumpCoolingTowersToolStripMenuItem.Click
        Dim NewHCirc As New RefGroup
        NewCircuit(New hcHeatPumpCT(NewHCirc), NewHCirc)
    End Sub

    Private Sub HeatPumpDryCoolersToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HeatPumpDryCoolersToolStripMenuItem.Click
        Dim NewHCirc As New RefGroup
        NewCircuit(New hcHeatPumpDC(NewHCirc), NewHCirc)
    End Sub

    Private Sub GroundSourceHeatPumpToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroundSourceHeatPumpToolStripMenuItem.Click
        Dim NewHCirc As New RefGroup
        NewCircuit(New hcGSHeatPump(NewHCirc), NewHCirc)
    End Sub

    Private Sub HeatPumpSlinkyCoilToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HeatPumpSlinkyCoilToolStripMenuItem.Click
        Dim NewHCirc As New RefGroup
        NewCircuit(New hcHeatPumpSlinky(NewHCirc), NewHCirc)
    End Sub

    ''' <summary>
    ''' This has side effects as well as collecting groups. Each distinct selected group of the first
    ''' one's kind has its top-level circuit cleared and removed from the plantroom before the new
    ''' type is known. Callers must attach a replacement circuit.
    ''' </summary>
    Private Function GetGroups() As Collections.ObjectModel.Collection(Of BaseGroup)
        Dim Groups As New Collections.ObjectModel.Collection(Of BaseGroup)

        For Each corr As TreeNodeAdv In tvwCircuits.SelectedNodes
            Dim cn As CircuitNode = corr.Tag
            While Not cn.IsGroup
                cn = cn.Parent
            End While
            Dim hg As BaseGroup = cn.Tag
            ' Several selected nodes can belong to one group; Contains keeps its circuit from
            ' being cleared twice. Groups of another kind than the first are left alone.
            If Not Groups.Contains(hg) AndAlso (Groups.Count = 0 OrElse hg.GetType Is Groups(0).GetType) Then
                Dim hc As BaseCircuit = hg.Circuit
                If Not hc.Parent Is Nothing Then hc = hc.Parent
                hc.Clear()
                TheProject.Plantroom.Circuits.Remove(hc)
                Groups.Add(hg)
            End If
        Next

        Return Groups
    End Function

    ''' <summary>
    ''' The set-as handlers pass only a circuit type; SetCircuit converts the selected groups.
    ''' </summary>
    Private Sub SingleBoilerToolStripMenuItem_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SingleBoilerToolStripMenuItem.Click
        SetCircuit(tpdxEnums.CircuitType.H_OneBoiler)
    End Sub

    Private Sub CombinationCircuitsGoHereToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CombinationCircuitsGoHereToolStripMenuItem1.Click
        SetCircuit(tpdxEnums.CircuitType.HD_BoilerTank)
    End Sub

    Private Sub BoilerHeatingDHWSHWWithTankToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BoilerHeatingDHWSHWWithTankToolStripMenuItem1.Click
        SetCircuit(tpdxEnums.CircuitType.HD_BoilerTankSHW)
    End Sub

    ''' <summary>
    ''' Whatever the item's name says, this sets the two-tank type, and New gives it the two-tank
    ''' label.
    ''' </summary>
    Private Sub BoilerHeatingDHWWithTankToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BoilerHeatingDHWWithTankToolStripMenuItem.Click
        SetCircuit(tpdxEnums.CircuitType.HD_Boiler2TankSHW)
    End Sub

    Private Sub CHPHeatingDHWBackupBoilersToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHPHeatingDHWBackupBoilersToolStripMenuItem1.Click
        SetCircuit(tpdxEnums.CircuitType.HD_BoilerCHP)
    End Sub

    Private Sub TriGenerationToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TriGenerationToolStripMenuItem1.Click
        SetCircuit(tpdxEnums.CircuitType.HDC_CHP)
    End Sub


    Private Sub BasicRefCircToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BasicRefrigerantCircuitToolStripMenuItem1.Click
        SetCircuit(tpdxEnums.CircuitType.HC_HP)
    End Sub

    Private Sub GroundSourceHeatPumpToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroundSourceHeatPumpToolStripMenuItem1.Click
        SetCircuit(tpdxEnums.CircuitType.HC_GSHP)
    End Sub

    Private Sub HeatPumpDryCoolersToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HeatPumpDryCoolersToolStripMenuItem1.Click
        SetCircuit(tpdxEnums.CircuitType.HC_HPDryCooler)
    End Sub

    Private Sub HeatPumpCoolingTowersToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HeatPumpCoolingTowersToolStripMenuItem1.Click
        SetCircuit(tpdxEnums.CircuitType.HC_HPCoolTower)
    End Sub

    Private Sub HeatPumpSlinkyToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HeatPumpSlinkyToolStripMenuItem.Click
        SetCircuit(tpdxEnums.CircuitType.HC_HPSlinky)
    End Sub

    ''' <summary>
    ''' Gives each selected group of the first group's kind a new circuit of the requested type.
    ''' GetGroups has already cleared and removed their old top-level circuits. Groups.First needs a
    ''' selection, which holds because mnuCircuits is disabled when nothing is selected.
    ''' </summary>
    Private Sub SetCircuit(ByVal type As tpdxEnums.CircuitType)
        Dim Groups As Collections.ObjectModel.Collection(Of BaseGroup) = GetGroups()
        Dim bRef As Boolean = False
        ' The first group decides the family. GetGroups has left selected groups of the other kind
        ' out, so they keep their circuits.
        If Groups.First.GetType Is GetType(RefGroup) Then
            bRef = True
        End If
        For Each hg As BaseGroup In Groups
            Dim hc As BaseCircuit = Nothing
            If bRef Then
                If hg.GetType Is GetType(RefGroup) Then
                    Select Case type
                        Case tpdxEnums.CircuitType.HC_HP
                            hc = New hcHeatPump(hg)
                        Case tpdxEnums.CircuitType.HC_HPCoolTower
                            hc = New hcHeatPumpCT(hg)
                        Case tpdxEnums.CircuitType.HC_HPDryCooler
                            hc = New hcHeatPumpDC(hg)
                        Case tpdxEnums.CircuitType.HC_GSHP
                            hc = New hcGSHeatPump(hg)
                        Case tpdxEnums.CircuitType.HC_HPSlinky
                            hc = New hcHeatPumpSlinky(hg)
                    End Select
                End If
            Else
                If hg.GetType Is GetType(HeatGroup) Then
                    Select Case type
                        Case tpdxEnums.CircuitType.H_OneBoiler
                            hc = New hcircOneBoiler(hg)
                        Case tpdxEnums.CircuitType.HD_BoilerTank
                            hc = New hdcircBoilerTank(hg, New DHWGroup)
                        Case tpdxEnums.CircuitType.HD_BoilerTankSHW
                            hc = New hdcircBoiler1TankSHW(hg, New DHWGroup, New SHWPanel)
                        Case tpdxEnums.CircuitType.HD_Boiler2TankSHW
                            hc = New hdcircBoiler2TankSHW(hg, New DHWGroup, New SHWPanel)
                        Case tpdxEnums.CircuitType.HD_BoilerCHP
                            hc = New hdcircBoilerCHP(hg, New DHWGroup)
                        Case tpdxEnums.CircuitType.HDC_CHP
                            hc = New trigenCHPAbs(hg, New DHWGroup, New CoolGroup)
                    End Select
                End If
            End If
            ' A type outside the group's family builds no circuit, and that group is skipped.
            If hc Is Nothing Then Continue For

            RemoveCircuit(hg.Circuit)
            TheProject.Plantroom.Circuits.Add(hc)
            ' Only the Details column is refreshed in place; the node text keeps the circuit name
            ' captured when the tree was built.
            For Each cn As CircuitNode In circuitModelField.Nodes
                If cn.Tag Is hg Then
                    cn.Details = hg.Circuit.TypeStr
                End If
            Next
        Next
        ' Reselecting the first group refreshes the grid and diagram for the new type.
        SetGroupSelected(Groups.First)

    End Sub

    ''' <summary>
    ''' Accepts Nothing, walks up to the top-level circuit and removes it from the plantroom unless
    ''' it has already been exported.
    ''' </summary>
    Private Sub RemoveCircuit(ByVal _circ As BaseCircuit)
        If _circ Is Nothing Then Return
        If Not _circ.Parent Is Nothing Then _circ = _circ.Parent
        ' Only remove if an all or nothing export has not occured.
        If Not _circ.AlreadyExported Then
            TheProject.Plantroom.Circuits.Remove(_circ)
        End If
    End Sub

    Private Sub circPanel_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles circPanel.SizeChanged
        FitImage()
    End Sub

    ''' <summary>
    ''' Zooms when the panel is smaller than the image in either dimension, otherwise centres it at
    ''' full size. A 400x300 panel with a 500x200 image zooms because 400 is less than 500.
    ''' </summary>
    Private Sub FitImage()
        If circPanel.Image Is Nothing Then Return
        If circPanel.Size.Width < circPanel.Image.Size.Width Or circPanel.Size.Height < circPanel.Image.Size.Height Then
            circPanel.SizeMode = PictureBoxSizeMode.Zoom
        Else
            circPanel.SizeMode = PictureBoxSizeMode.CenterImage
        End If

    End Sub

    ''' <summary>
    ''' Opens the boiler profile editor or the CHP profile editor when the user selects those grid
    ''' entries, passing the profile collection the grid item holds. Nothing opens while bInit is
    ''' set.
    ''' </summary>
    Private Sub pgCircuit_SelectedGridItemChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.SelectedGridItemChangedEventArgs) Handles pgCircuit.SelectedGridItemChanged
        If bInit Then Return
        If pgCircuit.SelectedGridItem Is Nothing OrElse pgCircuit.SelectedGridItem.Value Is Nothing Then Return
        If pgCircuit.SelectedGridItem.Value.GetType Is GetType(compBoiler.BoilerProfilesObject) Then
            Dim frmBoil As New frmBoilerEditor(CType(pgCircuit.SelectedGridItem.Value.profiles, Collections.ObjectModel.Collection(Of compBoilerProfile)))
            frmBoil.ShowDialog()
            frmBoil.Dispose()
        End If
        If pgCircuit.SelectedGridItem.Value.GetType Is GetType(compCHP.CHPProfileObject) Then
            Dim frmBoil As New frmCHPEditor(CType(pgCircuit.SelectedGridItem.Value.profiles, List(Of EfficiencyPoint)))
            frmBoil.ShowDialog()
            frmBoil.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Shows the set-as menu entries for one family: 1 shows the six heating types, 2 shows three
    ''' heat-pump types, and any other value hides all type entries. Headers, separators, and the
    ''' cooling-tower and dry-cooler entries are always hidden.
    ''' </summary>
    Public Sub SetContextItems(ByVal iType As Integer)
        HeatingCircuitsToolStripMenuItem.Visible = False
        ToolStripSeparator1.Visible = False
        SingleBoilerToolStripMenuItem.Visible = iType = 1
        CombinationCircuitsGoHereToolStripMenuItem1.Visible = iType = 1
        BoilerHeatingDHWSHWWithTankToolStripMenuItem1.Visible = iType = 1
        BoilerHeatingDHWWithTankToolStripMenuItem.Visible = iType = 1
        CHPHeatingDHWBackupBoilersToolStripMenuItem1.Visible = iType = 1
        TriGenerationToolStripMenuItem1.Visible = iType = 1
        ToolStripSeparator5.Visible = False
        RefrigerantCircuitsToolStripMenuItem1.Visible = False
        ToolStripSeparator6.Visible = False
        BasicRefrigerantCircuitToolStripMenuItem1.Visible = iType = 2
        HeatPumpCoolingTowersToolStripMenuItem1.Visible = False
        HeatPumpDryCoolersToolStripMenuItem1.Visible = False
        GroundSourceHeatPumpToolStripMenuItem1.Visible = iType = 2
        HeatPumpSlinkyToolStripMenuItem.Visible = iType = 2
    End Sub

    ''' <summary>
    ''' The UI culture is set from OurLanguage before InitializeComponent, so that rm and the
    ''' designer resources resolve in that language. The control texts are then filled from rm.
    ''' </summary>
    Public Sub New()

        Threading.Thread.CurrentThread.CurrentUICulture = Globalization.CultureInfo.GetCultureInfo(OurLanguage())
        InitializeComponent()

        grpComponents.Text = rm.GetString("LBL_UnassignedComponents")
        tvwComponents.Text = rm.GetString("LBL_UnassignedZones")

        tcComps.Header = rm.GetString("LBL_Components")
        tcCompDetails.Header = rm.GetString("LBL_Details")

        btnExpandComps.Text = rm.GetString("LBL_Expand")
        btnCollapseComps.Text = rm.GetString("LBL_Collapse")
        btnRefreshComps.Text = rm.GetString("LBL_Refresh")

        grpCircuits.Text = rm.GetString("LBL_HeatingCircuits")
        ToolStripDropDownButton1.Text = rm.GetString("LBL_AddHeatingCircuit")
        WaterCircuitsToolStripMenuItem.Text = rm.GetString("LBL_HotWaterCircuits")
        SingleBoilerToolStripMenuItem1.Text = rm.GetString("LBL_BasicHeatingCircuit")
        CombinationCircuitsGoHereToolStripMenuItem.Text = rm.GetString("LBL_BoilerHeatingDHWWithTank")
        BoilerHeatingDHWSHWWithTankToolStripMenuItem.Text = rm.GetString("LBL_BoilerHeatingDHWSHWWithTank")
        BoilerHeatingDHWSHWWithTwoTanksToolStripMenuItem.Text = rm.GetString("LBL_BoilerHeatingDHWSHWWithTwoTanks")
        CHPHeatingDHWBackupBoilersToolStripMenuItem.Text = rm.GetString("LBL_CHPHeatingDHWBackupBoilers")
        TriGenerationToolStripMenuItem.Text = rm.GetString("LBL_TriGeneration")
        RefrigerantCircuitsToolStripMenuItem.Text = rm.GetString("LBL_RefrigerantCircuits")
        BasicRefrigerantCircuitToolStripMenuItem.Text = rm.GetString("LBL_AirSourceHeatPump")
        HeatPumpCoolingTowersToolStripMenuItem.Text = rm.GetString("LBL_HeatPumpCoolingTowers")
        HeatPumpDryCoolersToolStripMenuItem.Text = rm.GetString("LBL_HeatPumpDryCoolers")
        GroundSourceHeatPumpToolStripMenuItem.Text = rm.GetString("LBL_HeatPumpWithVerticalBoreholes")
        HeatPumpSlinkyCoilToolStripMenuItem.Text = rm.GetString("LBL_HeatPumpSlinkyCoil")
        btnRemCirc.ToolTipText = rm.GetString("LBL_RemoveHeatingCircuit")

        btnCircExpand.ToolTipText = rm.GetString("LBL_Expand")
        btnCircCollapse.ToolTipText = rm.GetString("LBL_Collapse")
        btnCircRefresh.ToolTipText = rm.GetString("LBL_Refresh")

        tvwCircuits.Text = rm.GetString("LBL_Systems")

        tcCircName.Header = rm.GetString("LBL_CircuitName")
        tcDetails.Header = rm.GetString("LBL_Details")

        AddCircuitToolStripMenuItem.Text = rm.GetString("LBL_SetAs")
        HeatingCircuitsToolStripMenuItem.Text = rm.GetString("LBL_HeatingCircuits")
        SingleBoilerToolStripMenuItem.Text = rm.GetString("LBL_BasicHeatingCircuit")
        CombinationCircuitsGoHereToolStripMenuItem1.Text = rm.GetString("LBL_BoilerHeatingDHWWithTank")
        BoilerHeatingDHWSHWWithTankToolStripMenuItem1.Text = rm.GetString("LBL_BoilerHeatingDHWSHWWithTank")
        BoilerHeatingDHWWithTankToolStripMenuItem.Text = rm.GetString("LBL_BoilerHeatingDHWSHWWithTwoTanks")
        CHPHeatingDHWBackupBoilersToolStripMenuItem1.Text = rm.GetString("LBL_CHPHeatingDHWBackupBoilers")
        TriGenerationToolStripMenuItem1.Text = rm.GetString("LBL_TriGeneration")
        RefrigerantCircuitsToolStripMenuItem1.Text = rm.GetString("LBL_RefrigerantCircuits")
        BasicRefrigerantCircuitToolStripMenuItem1.Text = rm.GetString("LBL_AirSourceHeatPump")
        HeatPumpCoolingTowersToolStripMenuItem1.Text = rm.GetString("LBL_HeatPumpCoolingTowers")
        HeatPumpDryCoolersToolStripMenuItem1.Text = rm.GetString("LBL_HeatPumpDryCoolers")
        GroundSourceHeatPumpToolStripMenuItem1.Text = rm.GetString("LBL_HeatPumpWithVerticalBoreholes")
        HeatPumpSlinkyToolStripMenuItem.Text = rm.GetString("LBL_HeatPumpSlinkyCoil")
        btnRemoveSystem.Text = rm.GetString("LBL_Remove")

    End Sub

End Class
