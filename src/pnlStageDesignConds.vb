' Provides a wizard page where the user assigns sized plant and system components to design
' conditions by dragging nodes between two trees. InitTrees rebuilds both tree models from the
' project. The conditions tree gets one top-level node per design condition, with its assigned
' components beneath it. The components tree gets unassigned components, either under their group
' or at top level, narrowed by the filter combo. Dropping onto the conditions tree writes each
' component's DesignCondition, dropping back onto the components tree clears it, and both end by
' rebuilding the trees. Selecting a condition loads it into the text boxes, and edits there are
' written straight back to Standard conditions through selectedSource.
Imports EDSL.Controls.Tree
Imports EDSL.Controls.Tree.NodeControls
Imports System.Runtime.InteropServices
Imports System.Collections.ObjectModel
Imports Microsoft.VisualBasic.ControlChars
Imports System.Windows.Forms.Keys
Imports System.Threading

<ComVisible(False)> _
Partial Public Class pnlStageDesignConds
    Inherits pnlBase

    ''' <summary>
    ''' Backing model for tvwComponents. InitTrees clears and refills it: it holds group nodes that
    ''' have at least one child, plus unassigned plant and PV nodes at top level.
    ''' </summary>
    Private componentModelField As New TreeModel
    ''' <summary>
    ''' Backing model for tvwCircuits. It holds one top-level node per design condition, and each
    ''' component assigned to that condition is a child of its node.
    ''' </summary>
    Private circuitModelField As New TreeModel

    ''' <summary>
    ''' Set by each tree's ItemDrag handler. tvwZones_DragEnter reads it so that the components tree
    ''' only accepts drags started in the conditions tree.
    ''' </summary>
    Private dragSource As TreeViewAdv
    ''' <summary>
    ''' The condition currently shown in the detail boxes. While it is Nothing, txtName_TextChanged
    ''' writes nothing back.
    ''' </summary>
    Private selectedSource As DesignCondition

    ''' <summary>
    ''' Used both for UI labels and for the "LBL_Sized" text that the duty and size fields are
    ''' compared against, so the comparisons follow the current UI culture.
    ''' </summary>
    Dim rm As System.Resources.ResourceManager = My.Resources.ResourceManager
    ''' <summary>
    ''' Constructor.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' The thread UI culture is set before InitializeComponent and before the GetString calls
        ' below, because ResourceManager.GetString without a culture argument uses
        ' CurrentUICulture.
        Thread.CurrentThread.CurrentUICulture = _
            Globalization.CultureInfo.GetCultureInfo(tpdxGlobals.OurLanguage)
        InitializeComponent()

        grpSelected.Text = rm.GetString("LBL_SelectedCondition")
        lblName.Text = rm.GetString("LBL_Name")
        lblDesc.Text = rm.GetString("LBL_Description")
        lblStart.Text = rm.GetString("LBL_StartDay")
        lblEnd.Text = rm.GetString("LBL_EndDay")

        grpComponents.Text = rm.GetString("LBL_UnassignedComponents")
        tvwComponents.Text = rm.GetString("LBL_UnassignedComponents")
        tcComps.Header = rm.GetString("LBL_Components")
        btnExpandComps.Text = rm.GetString("LBL_Expand")
        btnCollapseComps.Text = rm.GetString("LBL_Collapse")
        btnRefreshComps.Text = rm.GetString("LBL_Refresh")

        grpCircuits.Text = rm.GetString("LBL_DesignConditions")

        btnNewCirc.ToolTipText = rm.GetString("LBL_AddADesignCondition")
        btnRemCirc.ToolTipText = rm.GetString("LBL_RemoveDesignCondition")
        btnCircExpand.ToolTipText = rm.GetString("LBL_Expand")
        btnCircCollapse.ToolTipText = rm.GetString("LBL_Collapse")
        btnCircRefresh.ToolTipText = rm.GetString("LBL_Refresh")

        tvwCircuits.Text = rm.GetString("LBL_Systems")
        tcCircName.Header = rm.GetString("LBL_ConditionName")
        tcCircType.Header = rm.GetString("LBL_Type")
        ' The order of these items matters: InitTrees treats SelectedIndex 0 as no filter, 1 as
        ' heating, 2 as cooling, 3 as electrical and 4 as renewables.
        combFilter.Items.AddRange(New Object() {rm.GetString("LBL_NoFilter"), _
                                    rm.GetString("LBL_HeatingOnly"), _
                                    rm.GetString("LBL_CoolingOnly"), _
                                    rm.GetString("LBL_ElectricalOnly"), _
                                    rm.GetString("LBL_RenewableOnly")})
    End Sub

    ''' <summary>
    ''' Initialises the trees and some other controls.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function Initialise() As Boolean
        ' If the index actually changes here, combFilter_SelectedIndexChanged already rebuilds the
        ' trees. The explicit InitTrees call below covers the case where the index was already 0.
        ' Either way the filter is reset to "no filter" on every Initialise, including the one in
        ' ValidatePage.
        combFilter.SelectedIndex = 0
        ' Clears and disables the detail group until a condition is selected.
        Me.SelectSource(Nothing)

        InitTrees()

        ' Selects the first condition so that the detail boxes are filled. With no conditions,
        ' Children(0) throws, the exception is swallowed, and nothing is selected.
        Try
            If tvwCircuits.SelectedNode Is Nothing Then
                tvwCircuits.SelectedNode = tvwCircuits.Root.Children(0)
            End If
        Catch ex As Exception
        End Try

        ' Always reports success; no failure path exists here.
        Return True
    End Function

    ''' <summary>
    ''' Initialises the two trees.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitTrees()
        ' Every group and component section below tests this index, and 0 lets every section
        ' through.
        Dim filter As Integer = combFilter.SelectedIndex
        ' Electrical = filter 1 or filter 3 (also when no filter)
        ' Fuel groups = filter 1 (also when no filter)
        ' Heating groups = filter 1 (also when no filter)
        ' Cooling groups = filter 2 (also when no filter)
        ' Refrigerant groups = filter 1 or filter 2 (also when no filter)
        ' Renewables = filter 4 (also when no filter)

        componentModelField.Nodes.Clear()
        ' Both models are rebuilt from scratch on every call, so every node object is new after
        ' each rebuild.
        circuitModelField.Nodes.Clear()

        ' Maps each condition to its node, so a component can be attached by looking up its
        ' DesignCondition. Indexing with a Nothing key throws ArgumentNullException, and indexing
        ' with a condition no longer in the project list throws KeyNotFoundException. The Try
        ' blocks below rely on both exceptions to route a component elsewhere.
        Dim dcNodes As New Dictionary(Of DesignCondition, DesNode)
        ' Maps group objects to their nodes. Group nodes are created for every group the filter
        ' allows, but only the ones that receive children are added to the tree at the end. A
        ' group object that appears twice in a list would make Add throw.
        Dim groups As New Dictionary(Of BaseGroup, DesNode)

        Dim cdn As DesignCondition
        Dim dcnode As DesNode

        For Each cdn In tpdxGlobals.theProject.plantroom.DesignConditions
            ' Condition nodes are created with IsCircuit True and carry the condition type, which
            ' DesNode.Type turns into the type label.
            dcnode = New DesNode(True, cdn.Name, imgs.Images("dc"), cdn, cdn.TypeEnum)
            circuitModelField.Nodes.Add(dcnode)
            dcNodes.Add(cdn, dcnode)
        Next

        Dim node As DesNode
        If filter = 0 Or filter = 1 Or filter = 3 Then
            ' electric groups 
            Dim grp As ElecGroup
            For Each grp In tpdxGlobals.theProject.plantroom.ElectricGroups
                ' Group nodes are also created with IsCircuit True. That is why
                ' tvwSystems_DragDrop treats a dragged group like a condition and assigns every
                ' component under it.
                node = New DesNode(True, grp.Name, imgs.Images("grp"), grp)
                groups.Add(grp, node)
            Next
        End If

        If filter = 0 Or filter = 1 Then
            ' fuel groups 
            Dim grp2 As FuelGroup
            For Each grp2 In tpdxGlobals.theProject.plantroom.FuelGroups
                node = New DesNode(True, grp2.Name, imgs.Images("grp"), grp2)
                groups.Add(grp2, node)
            Next
        End If

        If filter = 0 Or filter = 1 Then
            ' heating groups
            Dim grp3 As HeatGroup
            For Each grp3 In tpdxGlobals.theProject.plantroom.HeatGroups
                node = New DesNode(True, grp3.Name, imgs.Images("grp"), grp3)
                groups.Add(grp3, node)
            Next
        End If

        If filter = 0 Or filter = 2 Then
            ' cooling groups
            Dim grp4 As CoolGroup
            For Each grp4 In tpdxGlobals.theProject.plantroom.CoolGroups
                node = New DesNode(True, grp4.Name, imgs.Images("grp"), grp4)
                groups.Add(grp4, node)
            Next
        End If

        If filter = 0 Or filter = 1 Or filter = 2 Then
            ' refrigerant groups
            Dim grp5 As RefGroup
            For Each grp5 In tpdxGlobals.theProject.plantroom.RefrigerantGroups
                node = New DesNode(True, grp5.Name, imgs.Images("grp"), grp5)
                groups.Add(grp5, node)
            Next
        End If

        If filter = 0 Or filter = 4 Then
            'renewables
            Dim renew As Renewable
            Dim pv As PVPanel
            For Each renew In tpdxGlobals.theProject.plantroom.Renewables
                ' Only PV renewables produce nodes; other renewable types are skipped.
                If renew.Type = tpdxEnums.RenewableType.PV Then
                    pv = CType(renew, PVPanel)
                    ' A PV panel is listed only when its inverter size text equals the localised
                    ' "Sized" label, the same test used for plant duties.
                    If pv.ACInverterSizeConv = rm.GetString("LBL_Sized") Then
                        node = New DesNode(False, pv.Name, imgs.Images("elec"), pv)
                        Try
                            ' Tag is typed Object, so .DesignCondition is resolved late-bound at
                            ' run time. If the panel has no condition or a stale one, the lookup
                            ' throws and the Catch below handles it.
                            dcNodes(node.Tag.DesignCondition).Nodes.Add(node)
                        Catch e As Exception
                            ' The stale or missing link is cleared so the model matches the
                            ' display, and the panel is shown at the top level of the components
                            ' tree, not under any group.
                            node.Tag.DesignCondition = Nothing
                            componentModelField.Nodes.Add(node)
                        End Try
                    End If
                End If
            Next
        End If

        Dim circ As BaseCircuit
        Dim cmp As compBase

        ' Plant components are labelled "circuit: component". They are never placed under a group:
        ' each one goes either under its condition or at the top level of the components tree.
        For Each circ In tpdxGlobals.theProject.plantroom.circuits
            For Each cmp In circ.Components
                ' Reset on every component, so a component that is filtered out, unsized or of an
                ' unlisted type does not re-add the previous iteration's node.
                node = Nothing
                ' Only the component types listed here can produce a node; every other type falls
                ' through with node still Nothing.
                Select Case cmp.ComponentType
                    Case tpdxEnums.ComponentType.CHP
                        If filter = 0 Or filter = 1 Then
                            Dim chp As compCHP = CType(cmp, compCHP)
                            If chp.Duty = rm.GetString("LBL_Sized") Then
                                node = New DesNode(False, _
                                                    circ.Name & ": " & chp.Name, _
                                                    imgs.Images("chp"), _
                                                    cmp)
                            End If
                        End If
                    Case tpdxEnums.ComponentType.Boiler
                        If filter = 0 Or filter = 1 Then
                            Dim boiler As compBoiler = CType(cmp, compBoiler)
                            If boiler.Duty = rm.GetString("LBL_Sized") Then
                                node = New DesNode(False, _
                                                    circ.Name & ": " & boiler.Name, _
                                                    imgs.Images("blr"), _
                                                    cmp)
                            End If
                        End If
                    Case tpdxEnums.ComponentType.Chiller
                        If filter = 0 Or filter = 2 Then
                            Dim chiller As compChiller = CType(cmp, compChiller)
                            If chiller.Duty = rm.GetString("LBL_Sized") Then
                                node = New DesNode(False, _
                                                    circ.Name & ": " & chiller.Name, _
                                                    imgs.Images("chlr"), _
                                                    cmp)
                            End If
                        End If
                    Case tpdxEnums.ComponentType.WSChiller
                        If filter = 0 Or filter = 2 Then
                            Dim chiller As compWSChiller = CType(cmp, compWSChiller)
                            If chiller.Duty = rm.GetString("LBL_Sized") Then
                                node = New DesNode(False, _
                                                    circ.Name & ": " & chiller.Name, _
                                                    imgs.Images("chlr"), _
                                                    cmp)
                            End If
                        End If
                    Case tpdxEnums.ComponentType.AbsChiller
                        If filter = 0 Or filter = 2 Then
                            Dim chiller As compAbsChiller = CType(cmp, compAbsChiller)
                            If chiller.Duty = rm.GetString("LBL_Sized") Then
                                node = New DesNode(False, _
                                                    circ.Name & ": " & chiller.Name, _
                                                    imgs.Images("chlr"), _
                                                    cmp)
                            End If
                        End If
                    Case tpdxEnums.ComponentType.ASHP
                        If filter = 0 Or filter = 1 Or filter = 2 Then
                            Dim ashp As compAirSourceHeatPump = CType(cmp, compAirSourceHeatPump)
                            ' Heat pumps use the Boolean Sized flag instead of comparing a duty
                            ' string with the "Sized" label.
                            If ashp.Sized Then
                                node = New DesNode(False, _
                                                    circ.Name & ": " & ashp.Name, _
                                                    imgs.Images("ashp"), _
                                                    ashp)
                            End If
                        End If
                    Case tpdxEnums.ComponentType.WSHP
                        If filter = 0 Or filter = 1 Or filter = 2 Then
                            Dim wshp As compWaterSourceHeatPump = CType(cmp, compWaterSourceHeatPump)
                            If wshp.Sized Then
                                node = New DesNode(False, _
                                                    circ.Name & ": " & wshp.Name, _
                                                    imgs.Images("wshp"), _
                                                    wshp)
                            End If
                        End If
                    Case tpdxEnums.ComponentType.DryCooler
                        If filter = 0 Or filter = 1 Or filter = 2 Then
                            Dim dryc As compDryCooler = CType(cmp, compDryCooler)
                            ' Dry coolers are tested on their maximum flow-rate text, not on a
                            ' duty.
                            If dryc.MaxFlowRateConv = rm.GetString("LBL_Sized") Then
                                node = New DesNode(False, _
                                                    circ.Name & ": " & dryc.Name, _
                                                    imgs.Images("dryc"), _
                                                    dryc)
                            End If
                        End If
                End Select
                ' Same routing as the PV panels: a valid condition places the node under that
                ' condition, and any lookup failure clears the link and puts the node at the top
                ' level.
                If Not node Is Nothing Then
                    Try
                        dcNodes(node.Tag.DesignCondition).Nodes.Add(node)
                    Catch e As Exception
                        node.Tag.DesignCondition = Nothing
                        componentModelField.Nodes.Add(node)
                    End Try
                End If
            Next
        Next

        Dim sys As HVACSystem
        Dim cmp1 As compCoolCoil
        Dim cmp2 As compZoneHeating
        Dim cmp3 As compHeatCoil
        Dim cmp4 As compChilledBeam
        Dim cmp5 As compBase

        ' System components are labelled "system: component" and system-member components "zone:
        ' component". Unlike plant components, these nodes fall back to their group when they have
        ' no valid condition.
        For Each sys In tpdxGlobals.theProject.Systems
            ' A system with no zones is skipped completely, including its members' components.
            If sys.Zones.Count <> 0 Then
                For Each cmp5 In sys.Components
                    Select Case cmp5.ComponentType
                        Case tpdxEnums.ComponentType.CoolCoil
                            If filter = 0 Or filter = 2 Then
                                cmp1 = CType(cmp5, compCoolCoil)
                                If cmp1.Duty = rm.GetString("LBL_Sized") Then
                                    ' A coil that has a refrigerant group is shown with the DX
                                    ' icon; otherwise it gets the plain cooling-coil icon.
                                    If Not cmp1.RefrigerantGroup Is Nothing Then
                                        node = New DesNode(False, _
                                                            sys.Name & ": " & cmp1.Name, _
                                                            imgs.Images("dx"), _
                                                            cmp1)
                                    Else
                                        node = New DesNode(False, _
                                                            sys.Name & ": " & cmp1.Name, _
                                                            imgs.Images("cc"), _
                                                            cmp1)
                                    End If
                                    ' Components in the unassigned system are flagged Imported.
                                    ' tvwSystems_DragDrop reads that flag when the target
                                    ' condition reports IsMulti.
                                    If sys.Type = tpdxEnums.SystemType.sysUnassigned Then
                                        node.Imported = True
                                    End If
                                    ' The condition is tried first. Exit Select skips the group
                                    ' placement below, so a coil never appears in both trees.
                                    If Not cmp1.DesignCondition Is Nothing Then
                                        Try
                                            dcNodes(cmp1.DesignCondition).Nodes.Add(node)
                                            Exit Select
                                        Catch e As Exception
                                            ' The referenced condition no longer exists, so the
                                            ' link is cleared and the coil falls back to its
                                            ' cooling group.
                                            cmp1.DesignCondition = Nothing
                                            If Not cmp1.CoolGroup Is Nothing Then
                                                groups(cmp1.CoolGroup).Nodes.Add(node)
                                                Exit Select
                                            End If
                                        End Try
                                    End If
                                    ' Group fallback: the cooling group is tried first, then the
                                    ' refrigerant group. A coil with neither group and no valid
                                    ' condition gets no parent and does not appear in either tree.
                                    If Not cmp1.CoolGroup Is Nothing Then
                                        groups(cmp1.CoolGroup).Nodes.Add(node)
                                    ElseIf Not cmp1.RefrigerantGroup Is Nothing Then
                                        node.Image = imgs.Images("dx")
                                        ' The resource format wraps the name so that a cooling
                                        ' entry can be told apart from heating entries, which can
                                        ' share the same refrigerant group (see the zone heat-coil
                                        ' branch).
                                        node.Name = String.Format(rm.GetString("FMT_NameCooling"), node.Name)
                                        groups(cmp1.RefrigerantGroup).Nodes.Add(node)
                                    End If
                                End If
                            End If
                        ' Radiators and direct-electric heaters share compZoneHeating and use its
                        ' single Group property for the fallback.
                        Case tpdxEnums.ComponentType.Radiator, tpdxEnums.ComponentType.DirectElectric
                            If filter = 0 Or filter = 1 Then
                                cmp2 = CType(cmp5, compZoneHeating)
                                If cmp2.Duty = rm.GetString("LBL_Sized") Then
                                    node = New DesNode(False, _
                                                        sys.Name & ": " & cmp2.Name, _
                                                        imgs.Images("zh"), _
                                                        cmp2)
                                    If sys.Type = tpdxEnums.SystemType.sysUnassigned Then
                                        node.Imported = True
                                    End If
                                    ' Same order as the cooling coil: a valid condition first,
                                    ' otherwise the link is cleared and the component falls back
                                    ' to its group. With no group it is not shown.
                                    If Not cmp2.DesignCondition Is Nothing Then
                                        Try
                                            dcNodes(cmp2.DesignCondition).Nodes.Add(node)
                                            Exit Select
                                        Catch e As Exception
                                            cmp2.DesignCondition = Nothing
                                            If Not cmp2.Group Is Nothing Then
                                                groups(cmp2.Group).Nodes.Add(node)
                                                Exit Select
                                            End If
                                        End Try
                                    End If
                                    If Not cmp2.Group Is Nothing Then
                                        groups(cmp2.Group).Nodes.Add(node)
                                    End If
                                End If
                            End If
                        Case tpdxEnums.ComponentType.HeatCoil
                            If filter = 0 Or filter = 1 Then
                                cmp3 = CType(cmp5, compHeatCoil)
                                ' Tries to view the coil as a preheat coil and skips it if it is
                                ' disabled. For any other heat coil the cast throws, the exception
                                ' is swallowed, and processing continues.
                                Try
                                    Dim tempCoil As compPreHeat = CType(cmp5, compPreHeat)
                                    If Not tempCoil.Enabled Then
                                        Exit Select
                                    End If
                                Catch e As Exception
                                End Try
                                If cmp3.Duty = rm.GetString("LBL_Sized") Then
                                    node = New DesNode(False, _
                                                        sys.Name & ": " & cmp3.Name, _
                                                        imgs.Images("hc"), _
                                                        cmp3)
                                    If sys.Type = tpdxEnums.SystemType.sysUnassigned Then
                                        node.Imported = True
                                    End If
                                    If Not cmp3.DesignCondition Is Nothing Then
                                        Try
                                            dcNodes(cmp3.DesignCondition).Nodes.Add(node)
                                            Exit Select
                                        Catch e As Exception
                                            cmp3.DesignCondition = Nothing
                                            If Not cmp3.HeatingGroup Is Nothing Then
                                                groups(cmp3.HeatingGroup).Nodes.Add(node)
                                                Exit Select
                                            End If
                                        End Try
                                    End If
                                    ' For system-level heat coils the fallback order is heating
                                    ' group, then electric group, then fuel group; the refrigerant
                                    ' group is not consulted. The zone-level branch further down
                                    ' uses a different order.
                                    If Not cmp3.HeatingGroup Is Nothing Then
                                        groups(cmp3.HeatingGroup).Nodes.Add(node)
                                    ElseIf Not cmp3.ElecGroup Is Nothing Then
                                        groups(cmp3.ElecGroup).Nodes.Add(node)
                                    ElseIf Not cmp3.FuelGroup Is Nothing Then
                                        groups(cmp3.FuelGroup).Nodes.Add(node)
                                    End If
                                End If
                            End If
                        ' Chilled beams use the plain cooling-coil icon and fall back only to
                        ' their cooling group.
                        Case tpdxEnums.ComponentType.ChilledBeam
                            If filter = 0 Or filter = 2 Then
                                cmp4 = CType(cmp5, compChilledBeam)
                                If cmp4.Duty = rm.GetString("LBL_Sized") Then
                                    node = New DesNode(False, _
                                                        sys.Name & ": " & cmp4.Name, _
                                                        imgs.Images("cc"), _
                                                        cmp4)
                                    If sys.Type = tpdxEnums.SystemType.sysUnassigned Then
                                        node.Imported = True
                                    End If
                                    If Not cmp4.DesignCondition Is Nothing Then
                                        Try
                                            dcNodes(cmp4.DesignCondition).Nodes.Add(node)
                                            Exit Select
                                        Catch e As Exception
                                            cmp4.DesignCondition = Nothing
                                            If Not cmp4.CoolGroup Is Nothing Then
                                                groups(cmp4.CoolGroup).Nodes.Add(node)
                                                Exit Select
                                            End If
                                        End Try
                                    End If
                                    If Not cmp4.CoolGroup Is Nothing Then
                                        groups(cmp4.CoolGroup).Nodes.Add(node)
                                    End If
                                End If
                            End If
                    End Select
                Next

                ' System members contribute zone-level components. They are handled like the
                ' system-level ones, but their labels use the member's zone name.
                Dim mem As HVACSystemMember
                For Each mem In sys.Members
                    Dim cmp6 As compBase
                    For Each cmp6 In mem.Components
                        Select Case cmp6.ComponentType
                            Case tpdxEnums.ComponentType.CoolCoil
                                If filter = 0 Or filter = 2 Then
                                    cmp1 = CType(cmp6, compCoolCoil)
                                    If cmp1.Duty = rm.GetString("LBL_Sized") Then
                                        If Not cmp1.RefrigerantGroup Is Nothing Then
                                            ' The label is "zone: coil". The icon choice and the
                                            ' DX naming follow the same rules as for system-level
                                            ' cooling coils.
                                            node = New DesNode(False, _
                                                                mem.Zone.Name & ": " & cmp1.Name, _
                                                                imgs.Images("dx"), _
                                                                cmp1)
                                        Else
                                            node = New DesNode(False, _
                                                                mem.Zone.Name & ": " & cmp1.Name, _
                                                                imgs.Images("cc"), _
                                                                cmp1)
                                        End If
                                        If sys.Type = tpdxEnums.SystemType.sysUnassigned Then
                                            node.Imported = True
                                        End If
                                        If Not cmp1.DesignCondition Is Nothing Then
                                            Try
                                                dcNodes(cmp1.DesignCondition).Nodes.Add(node)
                                                Exit Select
                                            Catch e As Exception
                                                cmp1.DesignCondition = Nothing
                                                If Not cmp1.CoolGroup Is Nothing Then
                                                    groups(cmp1.CoolGroup).Nodes.Add(node)
                                                    Exit Select
                                                End If
                                            End Try
                                        End If
                                        If Not cmp1.CoolGroup Is Nothing Then
                                            groups(cmp1.CoolGroup).Nodes.Add(node)
                                        ElseIf Not cmp1.RefrigerantGroup Is Nothing Then
                                            node.Image = imgs.Images("dx")
                                            node.Name = String.Format(rm.GetString("FMT_NameCooling"), node.Name)
                                            groups(cmp1.RefrigerantGroup).Nodes.Add(node)
                                        End If
                                    End If
                                End If
                            Case tpdxEnums.ComponentType.Radiator, tpdxEnums.ComponentType.DirectElectric
                                If filter = 0 Or filter = 1 Then
                                    cmp2 = CType(cmp6, compZoneHeating)
                                    If cmp2.Duty = rm.GetString("LBL_Sized") Then
                                        node = New DesNode(False, _
                                                            mem.Zone.Name & ": " & cmp2.Name, _
                                                            imgs.Images("zh"), _
                                                            cmp2)
                                        If sys.Type = tpdxEnums.SystemType.sysUnassigned Then
                                            node.Imported = True
                                        End If
                                        If Not cmp2.DesignCondition Is Nothing Then
                                            Try
                                                dcNodes(cmp2.DesignCondition).Nodes.Add(node)
                                                Exit Select
                                            Catch e As Exception
                                                cmp2.DesignCondition = Nothing
                                                If Not cmp2.Group Is Nothing Then
                                                    groups(cmp2.Group).Nodes.Add(node)
                                                    Exit Select
                                                End If
                                            End Try
                                        End If
                                        If Not cmp2.Group Is Nothing Then
                                            groups(cmp2.Group).Nodes.Add(node)
                                        End If
                                    End If
                                End If
                            Case tpdxEnums.ComponentType.HeatCoil
                                If filter = 0 Or filter = 1 Then
                                    cmp3 = CType(cmp6, compHeatCoil)
                                    Try
                                        ' Same disabled-preheat skip as at system level; a cast
                                        ' failure just means the coil is not a preheat coil.
                                        Dim tempCoil As compPreHeat = CType(cmp6, compPreHeat)
                                        If Not tempCoil.Enabled Then
                                            Exit Select
                                        End If
                                    Catch e As Exception
                                    End Try
                                    If cmp3.Duty = rm.GetString("LBL_Sized") Then
                                        ' Unlike system-level heat coils, zone heat coils can
                                        ' carry a refrigerant group, and then they get the DX
                                        ' icon.
                                        If Not cmp3.RefrigerantGroup Is Nothing Then
                                            node = New DesNode(False, _
                                                                mem.Zone.Name & ": " & cmp3.Name, _
                                                                imgs.Images("dx"), _
                                                                cmp3)
                                        Else
                                            node = New DesNode(False, _
                                                                mem.Zone.Name & ": " & cmp3.Name, _
                                                                imgs.Images("hc"), _
                                                                cmp3)
                                        End If
                                        If sys.Type = tpdxEnums.SystemType.sysUnassigned Then
                                            node.Imported = True
                                        End If
                                        If Not cmp3.DesignCondition Is Nothing Then
                                            Try
                                                dcNodes(cmp3.DesignCondition).Nodes.Add(node)
                                                Exit Select
                                            Catch e As Exception
                                                cmp3.DesignCondition = Nothing
                                                If Not cmp3.HeatingGroup Is Nothing Then
                                                    groups(cmp3.HeatingGroup).Nodes.Add(node)
                                                    Exit Select
                                                End If
                                            End Try
                                        End If
                                        ' Zone-level fallback order: heating group, then
                                        ' refrigerant group (with the heating name format), then
                                        ' fuel group, then electric group.
                                        If Not cmp3.HeatingGroup Is Nothing Then
                                            groups(cmp3.HeatingGroup).Nodes.Add(node)
                                        ElseIf Not cmp3.RefrigerantGroup Is Nothing Then
                                            ' Marks the heating side of a refrigerant group,
                                            ' matching the cooling format used for cooling coils.
                                            node.Name = String.Format(rm.GetString("FMT_NameHeating"), node.Name)
                                            groups(cmp3.RefrigerantGroup).Nodes.Add(node)
                                        ElseIf Not cmp3.FuelGroup Is Nothing Then
                                            groups(cmp3.FuelGroup).Nodes.Add(node)
                                        ElseIf Not cmp3.ElecGroup Is Nothing Then
                                            groups(cmp3.ElecGroup).Nodes.Add(node)
                                        End If
                                    End If
                                End If
                            ' Zone chilled beams mirror the system-level case: a valid condition
                            ' first, otherwise the cooling group, otherwise not shown.
                            Case tpdxEnums.ComponentType.ChilledBeam
                                If filter = 0 Or filter = 2 Then
                                    cmp4 = CType(cmp6, compChilledBeam)
                                    If cmp4.Duty = rm.GetString("LBL_Sized") Then
                                        node = New DesNode(False, _
                                                            mem.Zone.Name & ": " & cmp4.Name, _
                                                            imgs.Images("cc"), _
                                                            cmp4)
                                        If sys.Type = tpdxEnums.SystemType.sysUnassigned Then
                                            node.Imported = True
                                        End If
                                        If Not cmp4.DesignCondition Is Nothing Then
                                            Try
                                                dcNodes(cmp4.DesignCondition).Nodes.Add(node)
                                                Exit Select
                                            Catch e As Exception
                                                cmp4.DesignCondition = Nothing
                                                If Not cmp4.CoolGroup Is Nothing Then
                                                    groups(cmp4.CoolGroup).Nodes.Add(node)
                                                    Exit Select
                                                End If
                                            End Try
                                        End If
                                        If Not cmp4.CoolGroup Is Nothing Then
                                            groups(cmp4.CoolGroup).Nodes.Add(node)
                                        End If
                                    End If
                                End If
                        End Select
                    Next
                Next

            End If

        Next

        ' Only groups that received at least one component are shown, so the filter and the
        ' assignments decide which groups appear.
        For Each kvp In groups
            If kvp.Value.Nodes.Count > 0 Then
                componentModelField.Nodes.Add(kvp.Value)
            End If
        Next


        ' The models are assigned only after they are fully built.
        tvwComponents.Model = componentModelField
        tvwCircuits.Model = circuitModelField

        ' Both trees are expanded after every rebuild, so any collapse state from before the
        ' rebuild is not kept.
        tvwComponents.ExpandAll()
        tvwCircuits.ExpandAll()
    End Sub
#Region "Components Tree Button Handlers"

    Private Sub btnExpandZones_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExpandComps.Click
        tvwComponents.ExpandAll()
    End Sub

    Private Sub btnCollapseZones_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCollapseComps.Click
        tvwComponents.CollapseAll()
    End Sub

    ''' <summary>
    ''' Rebuilds both trees from the current project data with the current filter.
    ''' </summary>
    Private Sub btnRefreshZones_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefreshComps.Click
        InitTrees()
    End Sub

#End Region

#Region "Systems Tree Button Handlers"

    ''' <summary>
    ''' Creates a Standard condition covering hours 1 to 8760. SelectSource shows this as start day
    ''' Floor(1/24+1)=1 and end day Floor(8760/24)=365.
    ''' </summary>
    Private Sub btnNewSys_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNewCirc.Click
        Dim cdn As New DesignCondition(tpdxEnums.DesignConditionType.Standard, rm.GetString("LBL_NewDesignCondition"), 1, 8760)

        tpdxGlobals.theProject.Plantroom.DesignConditions.Add(cdn)


        ' The node is added directly to the existing model instead of calling InitTrees, so the
        ' rest of the tree is left as it is.
        Dim dcnode As New DesNode(True, cdn.Name, imgs.Images("dc"), cdn, cdn.TypeEnum)
        circuitModelField.Nodes.Add(dcnode)

        ' Redraws the tree so the new condition node is shown.
        tvwCircuits.Refresh()
    End Sub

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

#Region "Drag/Drop Handlers"

    ''' <summary>
    ''' The selected node collection becomes the drag data; both DragEnter handlers test for exactly
    ''' that ReadOnlyCollection(Of TreeNodeAdv) type.
    ''' </summary>
    Private Sub tvwZones_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles tvwComponents.ItemDrag
        dragSource = tvwComponents

        Me.tvwComponents.DoDragDrop(tvwComponents.SelectedNodes, DragDropEffects.All)
    End Sub

    ''' <summary>
    ''' This handler does not check dragSource, so nodes dragged inside the conditions tree are
    ''' accepted too. Dropping a condition node onto another condition moves all its components.
    ''' </summary>
    Private Sub tvwSystems_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles tvwCircuits.DragEnter
        If e.Data.GetDataPresent(GetType(Collections.ObjectModel.ReadOnlyCollection(Of TreeNodeAdv))) Then
            e.Effect = DragDropEffects.Move
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub tvwSystems_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles tvwCircuits.DragDrop
        Dim nodes As ReadOnlyCollection(Of TreeNodeAdv) = DirectCast(e.Data.GetData(GetType(ReadOnlyCollection(Of TreeNodeAdv))), ReadOnlyCollection(Of TreeNodeAdv))

        Dim cdn As DesignCondition = Nothing

        ' Find the design condition at the drop point.

        Try
            Dim tempNode As DesNode
            ' DropPosition.Node is the tree node under the cursor, and its Tag holds the DesNode.
            ' If the drop lands on empty space the node is Nothing, the exception is swallowed,
            ' and cdn stays Nothing.
            Dim drp As DropPosition = tvwCircuits.DropPosition
            tempNode = CType(drp.Node.Tag, DesNode)
            ' Walks up from a component node to its owning condition; a node that is already a
            ' condition stops the loop at once.
            While Not tempNode.IsCircuit
                tempNode = CType(tempNode.Parent, DesNode)
            End While
            cdn = CType(tempNode.Tag, DesignCondition)
        Catch ex As Exception
        End Try

        ' Dropping onto blank space therefore creates a new whole-year Standard condition and
        ' assigns the dragged components to it. Unlike btnNewSys_Click, no node is added here; the
        ' InitTrees call at the end shows the new condition.
        If cdn Is Nothing Then
            ' Add new condition to project.
            cdn = New DesignCondition(tpdxEnums.DesignConditionType.Standard, rm.GetString("LBL_NewDesignCondition"), 1, 8760)
            tpdxGlobals.theProject.Plantroom.DesignConditions.Add(cdn)
        End If

        ' When the target reports IsMulti, only nodes flagged Imported (components of the
        ' unassigned system) are assigned, and every other dragged node is skipped without notice.
        Dim multi As Boolean = cdn.IsMulti

        Dim dest As DesNode
        For Each n As TreeNodeAdv In nodes
            dest = CType(n.Tag, DesNode)
            ' A dragged node with IsCircuit True is either a condition node or a group node. All
            ' of its direct children are reassigned, while the condition or group itself is left
            ' unchanged.
            If dest.IsCircuit Then
                ' dest is a condition: assign each of its components.
                For Each node As DesNode In dest.Nodes
                    Try
                        If multi Then
                            ' choose only imported components.
                            If node.Imported Then
                                ' A late-bound write. Tags that have no settable DesignCondition
                                ' throw, and the exception is swallowed.
                                node.Tag.DesignCondition = cdn
                            End If
                        Else
                            node.Tag.DesignCondition = cdn
                        End If
                    Catch ex As Exception
                    End Try
                Next
            Else
                ' dest is just a normal component, not a circuit.
                Try
                    If multi Then
                        ' choose only imported components.
                        If dest.Imported Then
                            dest.Tag.DesignCondition = cdn
                        End If
                    Else
                        dest.Tag.DesignCondition = cdn
                    End If
                Catch ex As Exception
                End Try
            End If
        Next

        ' The rebuild moves the reassigned components under their new condition and removes them
        ' from the components tree.
        InitTrees()
    End Sub

    ''' <summary>
    ''' The conditions tree is remembered as the source so that the components tree will accept the
    ''' drop.
    ''' </summary>
    Private Sub tvwSystems_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles tvwCircuits.ItemDrag
        dragSource = tvwCircuits

        Me.tvwCircuits.DoDragDrop(tvwCircuits.SelectedNodes, DragDropEffects.All)
    End Sub

    ''' <summary>
    ''' The components tree accepts a drop only when the drag started in the conditions tree.
    ''' </summary>
    Private Sub tvwZones_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles tvwComponents.DragEnter
        If e.Data.GetDataPresent(GetType(Collections.ObjectModel.ReadOnlyCollection(Of TreeNodeAdv))) And dragSource Is tvwCircuits Then
            e.Effect = DragDropEffects.Move
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub tvwZones_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles tvwComponents.DragDrop
        Dim nodes As ReadOnlyCollection(Of TreeNodeAdv) = DirectCast(e.Data.GetData(GetType(ReadOnlyCollection(Of TreeNodeAdv))), ReadOnlyCollection(Of TreeNodeAdv))

        Dim node As DesNode
        For Each n As TreeNodeAdv In nodes
            node = CType(n.Tag, DesNode)
            Try
                ' Clears the assignment of each dragged node's own object. Dropping a condition
                ' node here does not unassign its children, because only the dragged node's Tag is
                ' touched.
                node.Tag.DesignCondition = Nothing
            Catch ex As Exception
            End Try
        Next

        ' After the rebuild, the unassigned components return to their groups or to the top level.
        InitTrees()
    End Sub

#End Region

#Region "Page Validation"

    ''' <summary>
    ''' Progress is never blocked. The page is reinitialised, which also resets the filter to "no
    ''' filter", and True is returned.
    ''' </summary>
    Public Overrides Function ValidatePage() As Boolean
        ' Allow to progress to next stage.
        Dim vp As Boolean = True

        Initialise()

        Return vp
    End Function

#End Region

#Region "Other Handlers"

    Private Sub btnRemoveSystem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        RemoveSystems()
    End Sub

    ''' <summary>
    ''' Uses the first selected node; selecting a component shows its parent condition. Components
    ''' sit exactly one level below a condition, so a single Parent step is enough. An empty
    ''' selection makes the index throw, and the detail boxes are cleared.
    ''' </summary>
    Private Sub tvwCircuits_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvwCircuits.SelectionChanged
        Try
            Dim nod As DesNode = CType(tvwCircuits.SelectedNodes(0).Tag, DesNode)
            If Not nod.IsCircuit Then
                nod = CType(nod.Parent, DesNode)
            End If
            SelectSource(CType(nod.Tag, DesignCondition))
        Catch ex As Exception
            SelectSource(Nothing)
        End Try
    End Sub

    Private Sub SelectSource(ByVal source As DesignCondition)
        ' selectedSource is cleared before the text boxes are filled, so the TextChanged events
        ' raised while loading do not write partial values into any condition. It is set again at
        ' the end.
        selectedSource = Nothing
        If Not source Is Nothing Then
            grpSelected.Enabled = True
            Select Case source.TypeEnum
                ' Design-day and imported conditions are read-only here: their name and
                ' description are shown, and the day boxes are left blank.
                Case tpdxEnums.DesignConditionType.HeatingDay, tpdxEnums.DesignConditionType.CoolingDay, tpdxEnums.DesignConditionType.Imported
                    txtName.Enabled = False
                    txtStart.Enabled = False
                    txtEnd.Enabled = False
                    txtDesc.Enabled = False

                    txtName.Text = source.Name
                    txtDesc.Text = source.Description

                    txtStart.Text = ""
                    txtEnd.Text = ""
                Case tpdxEnums.DesignConditionType.Standard
                    txtName.Enabled = True
                    txtStart.Enabled = True
                    txtEnd.Enabled = True
                    txtDesc.Enabled = True

                    txtName.Text = source.Name
                    txtDesc.Text = source.Description

                    ' Converts the stored hours into 1-based days, for example StartHour 25 gives
                    ' Floor(25/24+1)=2 and EndHour 48 gives Floor(48/24)=2. This is the inverse of
                    ' the conversion in txtName_TextChanged.
                    txtStart.Text = Math.Floor((source.StartHour / 24) + 1)
                    txtEnd.Text = Math.Floor((source.EndHour / 24))
            End Select
            selectedSource = source
        Else
            txtName.Text = ""
            txtDesc.Text = ""
            txtStart.Text = ""
            txtEnd.Text = ""
            ' With nothing selected, the group is disabled, so no edits can be made.
            grpSelected.Enabled = False
        End If
    End Sub

    Private Sub RemoveSystems()
        ' Each selected node is mapped to its condition, and only Standard conditions are removed.
        ' Components that pointed to a removed condition fail the lookup in InitTrees, get their
        ' link cleared, and reappear as unassigned.
        Dim trnodes As ReadOnlyCollection(Of TreeNodeAdv) = tvwCircuits.SelectedNodes
        Dim nodes As New Collection(Of DesNode)

        For Each n As TreeNodeAdv In trnodes
            Dim node As DesNode = CType(n.Tag, DesNode)
            If Not node.IsCircuit Then
                node = CType(node.Parent, DesNode)
            End If
            ' Prevents the same condition from being queued twice when both it and one of its
            ' components are selected.
            If Not nodes.Contains(node) Then
                nodes.Add(node)
            End If
        Next

        For Each node As DesNode In nodes
            Dim dc As DesignCondition = CType(node.Tag, DesignCondition)
            If dc.TypeEnum = tpdxEnums.DesignConditionType.Standard Then
                tpdxGlobals.TheProject.Plantroom.DesignConditions.Remove(dc)
            End If
        Next

        ' Rebuilds both trees so the removed conditions disappear and their components move back
        ' to the components tree.
        InitTrees()
    End Sub

    Private Sub tvwCircuits_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tvwCircuits.KeyDown
        ' The Delete key removes conditions just like the remove button.
        If e.KeyCode = Delete Then
            RemoveSystems()
        End If
    End Sub

    ''' <summary>
    ''' One handler serves all four boxes, so any edit rewrites every editable field of the selected
    ''' condition from the current box contents.
    ''' </summary>
    Private Sub txtName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDesc.TextChanged, txtEnd.TextChanged, txtName.TextChanged, txtStart.TextChanged
        If selectedSource Is Nothing Then
            Exit Sub
        End If

        Select Case selectedSource.TypeEnum
            Case tpdxEnums.DesignConditionType.Standard
                selectedSource.Name = txtName.Text
                selectedSource.Description = txtDesc.Text
                Try
                    Dim z1 As Integer = -1
                    ' TryParse sets z1 to 0 when parsing fails, replacing the -1. Empty or
                    ' non-numeric text therefore fails the range check and leaves StartHour
                    ' unchanged.
                    Int32.TryParse(txtStart.Text, z1)
                    ' Day 1 to 365 maps to the first hour of that day: day 1 gives hour 1, and day
                    ' 2 gives (2-1)*24+1=25.
                    If z1 > 0 And z1 < 366 Then
                        selectedSource.StartHour = (z1 - 1) * 24 + 1
                    End If
                Catch ex As Exception
                End Try
                Try
                    Dim z2 As Integer = -1
                    Int32.TryParse(txtEnd.Text, z2)
                    If z2 > 0 And z2 < 366 Then
                        ' The end day maps to the last hour of that day: day 365 gives 8760, and
                        ' day 2 gives 48.
                        selectedSource.EndHour = (z2) * 24
                    End If
                Catch ex As Exception
                End Try
            ' For design days only the description is stored. Imported conditions match no case,
            ' so nothing is written for them.
            Case tpdxEnums.DesignConditionType.HeatingDay, tpdxEnums.DesignConditionType.CoolingDay
                selectedSource.Description = txtDesc.Text
        End Select
    End Sub

    ''' <summary>
    ''' Changing the filter rebuilds both trees with the new index.
    ''' </summary>
    Private Sub combFilter_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles combFilter.SelectedIndexChanged
        InitTrees()
    End Sub

#End Region

    ''' <summary>
    ''' Tree node that holds a condition, group or component object in Tag. IsCircuit marks
    ''' condition and group nodes, and the condition type supplies the Type text. Imported flags
    ''' components of the unassigned system.
    ''' </summary>
    <ComVisible(False)> _
    Private Class DesNode
        Inherits Node

        Private isCircuitField As Boolean
        Private typeField As tpdxEnums.DesignConditionType
        Private isImportField As Boolean

        Dim rm As System.Resources.ResourceManager = My.Resources.ResourceManager

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal iscirc As Boolean)
            MyBase.New()
            isCircuitField = iscirc
        End Sub

        Public Sub New(ByVal iscirc As Boolean, ByVal name As String, ByVal img As Image, ByVal obj As Object)
            MyBase.New()
            isCircuitField = iscirc
            Text = name
            Image = img
            Tag = obj
        End Sub

        Public Sub New(ByVal iscirc As Boolean, ByVal name As String, ByVal img As Image, ByVal obj As Object, ByVal typ As tpdxEnums.DesignConditionType)
            MyBase.New()
            isCircuitField = iscirc
            Text = name
            Image = img
            Tag = obj
            typeField = typ
        End Sub

        ''' <summary>
        ''' Set by InitTrees for components of the unassigned system and read by tvwSystems_DragDrop
        ''' when the target reports IsMulti.
        ''' </summary>
        Public Property Imported() As Boolean
            Get
                Return isImportField
            End Get
            Set(ByVal value As Boolean)
                isImportField = value
            End Set
        End Property

        ''' <summary>
        ''' Wraps Text so that InitTrees can rename nodes, for example when it applies the cooling
        ''' and heating name formats.
        ''' </summary>
        Public Property Name() As String
            Get
                Return Me.Text
            End Get
            Set(ByVal value As String)
                Me.Text = value
            End Set
        End Property

        ''' <summary>
        ''' Returns the localised name of the condition type for condition nodes. Group and
        ''' component nodes return an empty string, as does a condition node built without a type
        ''' argument whose default type value matches none of the cases.
        ''' </summary>
        Public ReadOnly Property Type() As String
            Get
                Dim tstr As String = ""
                If IsCircuit Then
                    Select Case typeField
                        Case tpdxEnums.DesignConditionType.Standard
                            tstr = rm.GetString("LBL_Standard")
                        Case tpdxEnums.DesignConditionType.CoolingDay
                            tstr = rm.GetString("LBL_CoolingDesignDay")
                        Case tpdxEnums.DesignConditionType.HeatingDay
                            tstr = rm.GetString("LBL_HeatingDesignDay")
                        Case tpdxEnums.DesignConditionType.Imported
                            tstr = rm.GetString("LBL_Imported")
                    End Select
                End If
                Return tstr
            End Get
        End Property

        ''' <summary>
        ''' True for condition nodes and group nodes alike; the drag-and-drop and selection code
        ''' tells them apart only by which tree they are in.
        ''' </summary>
        Public ReadOnly Property IsCircuit() As Boolean
            Get
                Return isCircuitField
            End Get
        End Property

    End Class

End Class
