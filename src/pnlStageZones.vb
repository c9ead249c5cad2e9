' Binds the project's zones, zone groups and HVAC systems to two tree views: one lists zones not
' yet given a system, grouped by zone group, and the other lists systems with their zones.
' Initialise rebuilds both TreeModels from TheProject. After that, the drag, drop and remove
' handlers change the models and the project objects together, so the trees stay in step with
' zone-to-system assignments. A drag packs a Collection(Of ZoneNode), and the drop handler of the
' other tree acts on it. The tscAddBy index (0 default, 1 system per group, 2 system per zone)
' decides how systems are created when zones are dropped on empty space.
Imports System.Collections.ObjectModel
Imports EDSL.Controls.Tree
Imports EDSL.Controls.Tree.NodeControls
Imports System.Runtime.InteropServices

<ComVisible(False)> _
Public Partial Class pnlStageZones
    Inherits pnlBase

    Public Sub New()

        ' The UI culture is set before InitializeComponent and before any rm.GetString call.
        ' ResourceManager.GetString with no culture argument uses CurrentUICulture, so every
        ' caption below resolves in the chosen language.
        System.Threading.Thread.CurrentThread.CurrentUICulture = Globalization.CultureInfo.GetCultureInfo(OurLanguage)
        InitializeComponent()


        tvwZones.Text = rm.GetString("LBL_UnassignedZones")
        tcZones.Header = rm.GetString("LBL_Zones")
        grpZones.Text = rm.GetString("LBL_UnassignedZones")

        btnExpandZones.Text = rm.GetString("LBL_Expand")
        btnCollapseZones.Text = rm.GetString("LBL_Collapse")
        btnRefreshZones.Text = rm.GetString("LBL_Refresh")

        grpSystems.Text = rm.GetString("LBL_Systems")
        btnNewSys.ToolTipText = rm.GetString("LBL_AddASystem")
        btnRemSys.ToolTipText = rm.GetString("LBL_RemoveSystems")
        btnSysExpand.ToolTipText = rm.GetString("LBL_Expand")
        btnSysCollapse.ToolTipText = rm.GetString("LBL_Collapse")
        btnSysRefresh.ToolTipText = rm.GetString("LBL_Refresh")

        tvwSystems.Text = rm.GetString("LBL_Systems")
        tcSystemName.Header = rm.GetString("LBL_SystemName")
        tcSystemZoneCount.Header = rm.GetString("LBL_Zones")
        tcSystemType.Header = rm.GetString("LBL_Type")
        btnRemoveSystem.Text = rm.GetString("LBL_Remove")

        ' The order of these three items fixes SelectedIndex 0, 1 and 2, which tvwSystems_DragDrop
        ' tests to pick default, one-system-per-group or one-system-per-zone creation.
        tscAddBy.Items.AddRange(New Object() {rm.GetString("LBL_Default"), rm.GetString("LBL_SystemPerGroup"), rm.GetString("LBL_SystemPerZone")})
    End Sub
#Region "ZoneNode Class"
    ''' <summary>
    ''' Model node for the zones tree and for zones moved into the systems tree. A node is either a
    ''' zone-group node (IsGroup True, Tag a ZoneGroup) or a zone node (IsGroup False, Tag a Zone).
    ''' </summary>
    <ComVisible(False)> _
    Private Class ZoneNode
        Inherits Node

        Private nameField As String
        Public ReadOnly Property Name() As String
            Get
                Return nameField
            End Get

        End Property

        Private isGroupField As Boolean
        Public ReadOnly Property IsGroup() As Boolean
            Get
                Return isGroupField
            End Get

        End Property

        ''' <summary>
        ''' True only for group nodes whose ZoneGroup.IsSystem was set when the node was built. The
        ''' drop code then moves the whole group rather than a single zone.
        ''' </summary>
        Private tpdSystemField As Boolean
        Public ReadOnly Property TPDSystem() As Boolean
            Get
                Return tpdSystemField
            End Get

        End Property

        ''' <summary>
        ''' Two-argument form used for zone leaves, so TPDSystem stays False.
        ''' </summary>
        Public Sub New(ByVal _name As String, ByVal _isGroup As Boolean)
            nameField = _name
            isGroupField = _isGroup

        End Sub

        Public Sub New(ByVal _name As String, ByVal _isGroup As Boolean, ByVal _isSys As Boolean)
            nameField = _name
            isGroupField = _isGroup
            tpdSystemField = _isSys

        End Sub

    End Class
#End Region

#Region "SystemNode Class"
    ''' <summary>
    ''' Top-level node in the systems tree whose Tag holds the HVACSystem and whose children are the
    ''' ZoneNodes assigned to it.
    ''' </summary>
    <ComVisible(False)> _
    Private Class SystemNode
        Inherits Node

        Private nameField As String
        Public Property Name() As String
            Get
                Return nameField
            End Get
            Set(ByVal value As String)
                nameField = value
                ' The late-bound write renames the underlying HVACSystem as well, so Tag must be
                ' assigned before Name. Otherwise the call is made on Nothing.
                Me.Tag.Name = value
            End Set
        End Property

        Private zoneCountField As Int32
        ''' <summary>
        ''' Counted live from the child nodes, so it follows zones added or removed in the tree
        ''' without any extra bookkeeping.
        ''' </summary>
        Public ReadOnly Property ZoneCount() As Int32
            Get
                Return Nodes.Count
            End Get

        End Property

        Private typeField As String
        Public Property Type() As String
            Get
                Return typeField
            End Get
            Set(ByVal value As String)
                typeField = value
            End Set
        End Property

        Private isSystemField As Boolean
        Public Property IsSystem() As Boolean
            Get
                Return isSystemField
            End Get
            Set(ByVal value As Boolean)
                isSystemField = value
            End Set
        End Property

    End Class
#End Region

    ''' <summary>
    ''' Models behind tvwZones and tvwSystems. Initialise replaces their contents, and the drag,
    ''' drop and remove code edits them in place.
    ''' </summary>
    Private zoneModelField As New TreeModel()
    Private systemModelField As New TreeModel()
    Private rm As System.Resources.ResourceManager = My.Resources.ResourceManager
    ''' <summary>
    ''' Set only while tvwZones.DoDragDrop is running. It lets tvwZones_DragDrop ignore a drag that
    ''' started in the same tree.
    ''' </summary>
    Private draggingFromZones As Boolean = False
    ''' <summary>
    ''' Rebuilds both trees from the project in three passes: group nodes, then system nodes, then
    ''' zones placed under either their system or every one of their groups. Any exception is only
    ''' written to the console, and the trees keep their previous models if it happens before the
    ''' final assignments.
    ''' </summary>
    Public Overrides Function Initialise() As Boolean
        Try
            ' Resets the add-by choice to Default on every rebuild, including refreshes and
            ' validation.
            tscAddBy.SelectedIndex = 0
            zoneModelField.Nodes.Clear()

            ' Maps each ZoneGroup to its node so zones can be attached in the third pass without
            ' searching the tree.
            Dim groupNodes As New Dictionary(Of ZoneGroup, ZoneNode)
            For Each zg As ZoneGroup In TheProject.ZoneGroups
                Dim node As New ZoneNode(zg.Name, True, zg.IsSystem)
                node.Tag = zg

                If zg.IsSystem Then
                    node.Image = imgs.Images("system")
                Else
                    node.Image = imgs.Images("zonegroup")

                End If

                groupNodes.Add(zg, node)
                zoneModelField.Nodes.Add(node)
            Next

            systemModelField.Nodes.Clear()
            Dim sysNodes As New Dictionary(Of HVACSystem, SystemNode)
            For Each s As HVACSystem In TheProject.Systems
                ' Systems of the unassigned type get no node. Their zones therefore fall through
                ' to the group branch below and show as unassigned.
                If s.Type = SystemType.sysUnassigned Then
                    Continue For

                End If

                ' add system node
                Dim sysNode As New SystemNode
                sysNode.Tag = s
                sysNode.Name = s.Name
                sysNode.Image = imgs.Images("system")
                sysNode.Type = s.TypeStr
                sysNodes.Add(s, sysNode)
                systemModelField.Nodes.Add(sysNode)

            Next

            ' process zones and put them into the group (unassigned zones)
            For Each z As Zone In TheProject.Zones
                ' Invisible zones appear in neither tree.
                If Not z.Visible Then
                    Continue For

                End If

                ' if the zone already has a system, add it to the system 
                If Not z.System Is Nothing Then
                    Dim sysNode As SystemNode = Nothing
                    ' The zone's system may be missing from sysNodes because it is of the
                    ' unassigned type. In that case sysNode stays Nothing.
                    If sysNodes.ContainsKey(z.System) Then
                        sysNode = sysNodes(z.System)
                    End If
                    ' A zone belonging to two groups gets two separate ZoneNode copies, one per
                    ' group, all sharing the same Zone as Tag. The move code later relies on this
                    ' when it looks copies up by Tag.
                    If sysNode Is Nothing Then
                        ' if there is no system then it should not be visible!

                        For Each zg As ZoneGroup In z.ZoneGroups
                            Dim zoneNode As New ZoneNode(z.Name, False)
                            zoneNode.Tag = z
                            zoneNode.Image = imgs.Images("zone")
                            groupNodes(zg).Nodes.Add(zoneNode)
                        Next

                    Else

                        Dim zoneNode As New ZoneNode(z.Name, False)
                        zoneNode.Tag = z
                        zoneNode.Image = imgs.Images("zone")
                        sysNode.Nodes.Add(zoneNode)
                    End If

                Else
                    ' the zone doesn't have a system, add it to the zone groups
                    For Each zg As ZoneGroup In z.ZoneGroups
                        Dim zoneNode As New ZoneNode(z.Name, False)
                        zoneNode.Tag = z
                        zoneNode.Image = imgs.Images("zone")
                        groupNodes(zg).Nodes.Add(zoneNode)
                    Next

                End If
            Next

            ' remove empty zonegroups
            For idx As Int32 = zoneModelField.Nodes.Count - 1 To 0 Step -1
                ' The loop walks backward so that removing a group does not shift the indexes
                ' still to visit. A group whose zones all went to systems is dropped from the
                ' list.
                Dim grp As ZoneNode = zoneModelField.Nodes(idx)

                If grp.Nodes.Count = 0 Then
                    zoneModelField.Nodes.Remove(grp)
                End If
            Next
            ' The models are attached only after they are fully built, so the views never show a
            ' half-filled tree.
            tvwZones.Model = zoneModelField
            tvwSystems.Model = systemModelField
        Catch ex As Exception
            Console.WriteLine(ex.Message())
        End Try

    End Function

    ''' <summary>
    ''' Matches top-level group nodes by name rather than by reference, so with duplicate names the
    ''' first wins. Returns Nothing when the group node was removed for being empty.
    ''' </summary>
    Private Function FindZoneGroupNode(ByVal zg As ZoneGroup) As ZoneNode
        Dim retVal As ZoneNode = Nothing
        For Each node As ZoneNode In zoneModelField.Nodes
            If node.Name = zg.Name Then
                retVal = node
                Exit For

            End If

        Next
        Return retVal
    End Function
    ''' <summary>
    ''' Rebuilds the trees first, then fails if the project has no systems at all, or on the first
    ''' non-unassigned system with no zones. Only that first system is reported.
    ''' </summary>
    Public Overrides Function ValidatePage() As Boolean
        ' initialise the page again
        Dim retVal As Boolean = True
        Initialise()

        If TheProject.Systems.Count = 0 Then
            MsgBox(rm.GetString("STR_ThereAreNoSystems"))
            retVal = False

        Else
            For Each system As HVACSystem In TheProject.Systems
                ' Not applies to the comparison first, and And evaluates both sides. For example,
                ' a system of the unassigned type with zero zones passes this check, while any
                ' other type with zero zones fails.
                If Not system.Type = SystemType.sysUnassigned And system.Zones.Count = 0 Then
                    MsgBox(String.Format(rm.GetString("FMT_SystemNameHasNoZonesAppliedToIt"), system.Name))
                    retVal = False
                    Exit For

                End If

            Next

        End If

        Return retVal
    End Function

    Private Sub btnViewByGroups_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub btnViewByZones_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub btnExpandZones_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExpandZones.Click
        tvwZones.ExpandAll()

    End Sub

    Private Sub btnCollapseZones_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCollapseZones.Click
        tvwZones.CollapseAll()

    End Sub

    ''' <summary>
    ''' Discards any unsaved tree-only changes by rebuilding from the project objects.
    ''' </summary>
    Private Sub btnRefreshZones_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefreshZones.Click
        Initialise()

    End Sub

    Private Sub btnNewSys_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNewSys.Click
        ' A new system always starts as sysOccupiedUnheated with multiplicity 1 and the localised
        ' default name. It is added to the project before its node is created.
        Dim system As New sysOccupiedUnheated
        system.Name = rm.GetString("LBL_NewHVACSystem")
        system.Multiplicity = 1


        TheProject.Systems.Add(system)

        ' Tag is set before Name because the SystemNode.Name setter writes through to Tag.Name.
        Dim sysNode As New SystemNode
        sysNode.Tag = system
        sysNode.IsSystem = True
        sysNode.Name = system.Name
        sysNode.Image = imgs.Images(2)
        sysNode.Type = system.TypeStr

        systemModelField.Nodes.Add(sysNode)
        tvwSystems.Refresh()

    End Sub

    Private Sub btnRemSys_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemSys.Click
        ButtonRemove()

    End Sub
    Private Sub btnRemoveSystem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveSystem.Click
        ButtonRemove()

    End Sub
    ''' <summary>
    ''' Zones are collected and returned to their groups first, while their system nodes are still
    ''' in the model. The selected system nodes are removed afterwards. This way a removed system's
    ''' zones reappear as unassigned rather than vanishing with it.
    ''' </summary>
    Private Sub ButtonRemove()
        Dim data As Collection(Of ZoneNode) = GetSelectedZones()
        RemoveZoneNodes(data)
        RemoveSystems()

    End Sub

    ''' <summary>
    ''' Removes from the project each selected row whose Tag is a SystemNode, then removes those
    ''' nodes from the model. Zone rows in the selection are ignored here.
    ''' </summary>
    Private Sub RemoveSystems()
        Dim systemsToRemove As New Collection(Of SystemNode)

        ' Removals are collected and applied after this loop, so the model is not changed while
        ' SelectedNodes is still being enumerated.
        For Each node As TreeNodeAdv In tvwSystems.SelectedNodes
            If Not node.Tag Is Nothing AndAlso node.Tag.GetType() Is GetType(SystemNode) Then
                Dim sysNode As SystemNode = node.Tag
                TheProject.Systems.Remove(sysNode.Tag)
                systemsToRemove.Add(sysNode)

            End If
        Next

        For Each node As SystemNode In systemsToRemove
            node.Parent.Nodes.Remove(node)

        Next
    End Sub

#Region "Rearrange"

    Private Sub btnSysExpand_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSysExpand.Click
        tvwSystems.ExpandAll()

    End Sub

    Private Sub btnSysCollapse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSysCollapse.Click
        tvwSystems.CollapseAll()

    End Sub

    Private Sub btnSysRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSysRefresh.Click
        Initialise()
    End Sub
    ''' <summary>
    ''' Delete in the systems tree does the same as the remove buttons.
    ''' </summary>
    Private Sub tvwSystems_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tvwSystems.KeyDown
        If e.KeyCode = Keys.Delete Then
            ButtonRemove()
        End If

    End Sub
    ''' <summary>
    ''' Packs the ZoneNodes behind the selected rows, which can be groups or zones. The systems
    ''' tree's DragEnter accepts this collection type.
    ''' </summary>
    Private Sub tvwZones_ItemDrag(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles tvwZones.ItemDrag
        Dim zoneNodes As New Collection(Of ZoneNode)

        For Each node As TreeNodeAdv In tvwZones.SelectedNodes
            zoneNodes.Add(node.Tag)

        Next
        ' DoDragDrop blocks until the drop completes, so the flag is True for exactly the time a
        ' drop back onto tvwZones could fire. Finally clears it even if the drop throws.
        draggingFromZones = True
        Try
            tvwZones.DoDragDrop(zoneNodes, DragDropEffects.All)
        Finally
            draggingFromZones = False
        End Try

    End Sub

    ''' <summary>
    ''' Shows the copy cursor only for a payload of ZoneNode collections. Other data is refused.
    ''' </summary>
    Private Sub tvwSystems_DragEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles tvwSystems.DragEnter
        If e.Data.GetDataPresent(GetType(System.Collections.ObjectModel.Collection(Of ZoneNode))) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If

    End Sub

    ''' <summary>
    ''' Assigns dragged zones to systems. A drop on a system row or one of its zone rows targets
    ''' that system. A drop elsewhere creates systems according to tscAddBy. Each dragged zone or
    ''' group is then detached from its old system and group nodes and re-attached to the target.
    ''' </summary>
    Private Sub tvwSystems_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles tvwSystems.DragDrop
        Dim data As System.Collections.ObjectModel.Collection(Of ZoneNode) = e.Data.GetData(GetType(System.Collections.ObjectModel.Collection(Of ZoneNode)))

        ' get a system node
        ' if the drop position isn't on a node, add a new system to the project
        Dim sysNode As SystemNode = Nothing
        ' figure out the nodetype
        Dim sysType As Type = GetType(SystemNode)
        Dim zoneType As Type = GetType(ZoneNode)
        Dim nodeType As Type = Nothing
        ' nodeType stays Nothing when the drop lands on empty space or on a row without a Tag.
        If Not tvwSystems.DropPosition.Node Is Nothing AndAlso Not tvwSystems.DropPosition.Node.Tag Is Nothing Then
            nodeType = tvwSystems.DropPosition.Node.Tag.GetType()
        End If
        ' Select Case True takes the first case that holds, so the Equals calls below are reached
        ' only when nodeType is not Nothing.
        Select Case True
            Case nodeType Is Nothing
                ' system per zone or system per group
                If tscAddBy.SelectedIndex = 0 Then
                    ' Default mode: one new system receives everything dropped. In the other modes
                    ' sysNode stays Nothing here, and the per-group or per-zone branch further
                    ' down creates the systems.
                    Dim system As New sysOccupiedUnheated
                    system.Name = rm.GetString("LBL_NewHVACSystem")
                    system.Multiplicity = 1


                    TheProject.Systems.Add(system)

                    sysNode = New SystemNode
                    sysNode.Tag = system
                    sysNode.IsSystem = True
                    sysNode.Name = system.Name
                    sysNode.Image = imgs.Images(2)
                    sysNode.Type = system.TypeStr


                    ' if we drag a single node give the system the identify of the zone to prompt the user
                    If data.Count = 1 Then
                        ' With one item dragged, the new system takes that item's name, which may
                        ' be a group name rather than a zone name.
                        system.Name = data.Item(0).Name
                        sysNode.Name = data.Item(0).Name
                    End If


                    systemModelField.Nodes.Add(sysNode)
                End If

            Case nodeType.Equals(sysType)
                ' add the zones to the system node in the position or to a newly created node
                sysNode = tvwSystems.DropPosition.Node.Tag
            Case nodeType.Equals(zoneType)
                ' A drop on a zone row inside a system resolves to the SystemNode that holds that
                ' row.
                sysNode = tvwSystems.DropPosition.Node.Parent.Tag

        End Select

        ' we have the sys node from somewhere
        ' now add the zones to the system
        If Not sysNode Is Nothing Then
            ' Items are processed from last to first. Each iteration may remove nodes from the
            ' zone model.
            For zoneIdx As Int32 = data.Count - 1 To 0 Step -1

                Dim zoneNode As ZoneNode = data(zoneIdx)
                ' When the dragged zone sits inside a system-type group, the whole parent group is
                ' moved, so zones of such a group are not split between systems.
                If zoneNode.Parent IsNot Nothing AndAlso zoneNode.Parent.GetType Is GetType(ZoneNode) Then
                    Dim parentZoneNode As ZoneNode = zoneNode.Parent
                    If parentZoneNode.TPDSystem Then
                        zoneNode = parentZoneNode

                    End If
                End If
                If zoneNode.IsGroup Or zoneNode.TPDSystem Then

                    ' Moves every zone of the group. The zone is detached from its previous system
                    ' before being added to the target, both in the tree and on the HVACSystem
                    ' objects.
                    For zgZones As Int32 = zoneNode.Nodes.Count - 1 To 0 Step -1
                        Dim zg As ZoneNode = zoneNode.Nodes(zgZones)
                        Dim z As Zone = zg.Tag
                        If Not z.System Is Nothing Then
                            ' remove the zone from the old system
                            z.System.RemoveZone(z)
                        End If
                        sysNode.Nodes.Add(zg)
                        sysNode.Tag.AddZone(z)

                        ' remove the selected zone node from all groups
                        For zgIdx As Int32 = z.ZoneGroups.Count - 1 To 0 Step -1
                            Dim zzg As ZoneGroup = z.ZoneGroups(zgIdx)
                            ' find the zone in the zone group that matches node
                            Dim nodeToFind As ZoneNode = FindZoneGroupNode(zzg)

                            ' Each group holds its own copy of the zone, so the copy is found by
                            ' Tag identity and removed from every group the zone belongs to. A
                            ' group emptied this way is removed from the zones tree.
                            For nodeIdx As Int32 = nodeToFind.Nodes.Count - 1 To 0 Step -1
                                Dim listItem As ZoneNode = nodeToFind.Nodes(nodeIdx)

                                If listItem.Tag Is z Then
                                    nodeToFind.Nodes.Remove(listItem)
                                    Exit For

                                End If
                            Next

                            If nodeToFind.Nodes.Count = 0 Then
                                zoneModelField.Nodes.Remove(nodeToFind)

                            End If
                        Next

                    Next

                Else
                    ' A single zone either comes from the unassigned list (no system yet) or from
                    ' another system's row.
                    Dim z As Zone = zoneNode.Tag

                    ' add the node to the system
                    If z.System Is Nothing Then
                        ' the zone wasn't assigned to a system
                        If Not sysNode Is Nothing Then
                            ' add the node to the new system node
                            sysNode.Nodes.Add(zoneNode)

                            sysNode.Tag.AddZone(z)

                            ' remove the selected zone node from all groups
                            For zgIdx As Int32 = z.ZoneGroups.Count - 1 To 0 Step -1
                                Dim zg As ZoneGroup = z.ZoneGroups(zgIdx)

                                ' find the zone in the zonegroup that matches nodeToFind
                                Dim nodeToFind As ZoneNode = FindZoneGroupNode(zg)

                                For nodeIdx As Int32 = nodeToFind.Nodes.Count - 1 To 0 Step -1
                                    Dim listItem As ZoneNode = nodeToFind.Nodes(nodeIdx)

                                    If listItem.Tag Is z Then
                                        nodeToFind.Nodes.Remove(listItem)
                                        Exit For

                                    End If
                                Next

                                If nodeToFind.Nodes.Count = 0 Then
                                    zoneModelField.Nodes.Remove(nodeToFind)

                                End If

                            Next

                        End If

                    Else
                        ' The old system is found through its top-level node. If the zone's system
                        ' has no node, for example an unassigned-type system, the zone is left
                        ' where it is.
                        Dim systemNode As SystemNode = FindSystemNode(z.System)
                        Dim sys As HVACSystem = Nothing
                        If Not systemNode Is Nothing Then
                            sys = systemNode.Tag
                        End If
                        If Not sys Is Nothing Then
                            ' remove the zone from the old system
                            ' if the system was not valid then the zone is still assigned, need to consider this
                            sys.RemoveZone(z)
                            sysNode.Tag.AddZone(z)

                            ' The row is taken out of the old system's node before being added
                            ' under the target, so it shows under just one system.
                            systemNode.Nodes.Remove(zoneNode)
                            sysNode.Nodes.Add(zoneNode)

                        End If
                    End If
                End If
            Next
        Else
            ' No target system yet, meaning mode 1 or 2. Each dragged item creates its own system
            ' or systems.
            For zoneIdx As Int32 = data.Count - 1 To 0 Step -1

                Dim zoneNode As ZoneNode = data(zoneIdx)
                ' Per group: a dragged group, or a zone inside a system-type group, yields one
                ' system named after the group. A plain zone dragged alone is ignored in this
                ' mode.
                If tscAddBy.SelectedIndex = 1 Then
                    ' one system per group
                    If zoneNode.Parent IsNot Nothing AndAlso zoneNode.Parent.GetType Is GetType(ZoneNode) Then
                        Dim parentZoneNode As ZoneNode = zoneNode.Parent
                        If parentZoneNode.TPDSystem Then
                            zoneNode = parentZoneNode

                        End If
                    End If
                    ' For example, dragging group G holding zones A and B creates one system named
                    ' G containing A and B. G's node is then removed once both zones have left it.
                    If zoneNode.IsGroup Or zoneNode.TPDSystem Then
                        Dim system As New sysOccupiedUnheated
                        system.Name = zoneNode.Name
                        system.Multiplicity = 1

                        TheProject.Systems.Add(system)

                        sysNode = New SystemNode
                        sysNode.Tag = system
                        sysNode.IsSystem = True
                        sysNode.Name = system.Name
                        sysNode.Image = imgs.Images(2)
                        sysNode.Type = system.TypeStr

                        systemModelField.Nodes.Add(sysNode)

                        For zgZones As Int32 = zoneNode.Nodes.Count - 1 To 0 Step -1
                            Dim zg As ZoneNode = zoneNode.Nodes(zgZones)
                            Dim z As Zone = zg.Tag
                            If Not z.System Is Nothing Then
                                ' remove the zone from the old system
                                z.System.RemoveZone(z)
                            End If
                            sysNode.Nodes.Add(zg)
                            sysNode.Tag.AddZone(z)

                            ' remove the selected zone node from all groups
                            For zgIdx As Int32 = z.ZoneGroups.Count - 1 To 0 Step -1
                                Dim zzg As ZoneGroup = z.ZoneGroups(zgIdx)
                                Dim nodeToFind As ZoneNode = FindZoneGroupNode(zzg)

                                For nodeIdx As Int32 = nodeToFind.Nodes.Count - 1 To 0 Step -1
                                    Dim listItem As ZoneNode = nodeToFind.Nodes(nodeIdx)

                                    If listItem.Tag Is z Then
                                        nodeToFind.Nodes.Remove(listItem)
                                        Exit For

                                    End If
                                Next

                                If nodeToFind.Nodes.Count = 0 Then
                                    zoneModelField.Nodes.Remove(nodeToFind)

                                End If
                            Next

                        Next
                    End If

                Else
                    ' one system per zone
                    If zoneNode.Parent IsNot Nothing AndAlso zoneNode.Parent.GetType Is GetType(ZoneNode) Then
                        Dim parentZoneNode As ZoneNode = zoneNode.Parent
                        If parentZoneNode.TPDSystem Then
                            zoneNode = parentZoneNode

                        End If
                    End If
                    ' Per zone: dragging group G holding A and B creates two systems, named A and
                    ' B, each holding one zone.
                    If zoneNode.IsGroup Or zoneNode.TPDSystem Then

                        For zgZones As Int32 = zoneNode.Nodes.Count - 1 To 0 Step -1
                            Dim zg As ZoneNode = zoneNode.Nodes(zgZones)
                            Dim z As Zone = zg.Tag
                            If Not z.System Is Nothing Then
                                ' remove the zone from the old system
                                z.System.RemoveZone(z)
                            End If

                            Dim system As New sysOccupiedUnheated
                            system.Name = z.Name
                            system.Multiplicity = 1

                            TheProject.Systems.Add(system)

                            sysNode = New SystemNode
                            sysNode.Tag = system
                            sysNode.IsSystem = True
                            sysNode.Name = system.Name
                            sysNode.Image = imgs.Images(2)
                            sysNode.Type = system.TypeStr

                            systemModelField.Nodes.Add(sysNode)
                            sysNode.Nodes.Add(zg)
                            sysNode.Tag.AddZone(z)

                            ' remove the selected zone node from all groups
                            For zgIdx As Int32 = z.ZoneGroups.Count - 1 To 0 Step -1
                                Dim zzg As ZoneGroup = z.ZoneGroups(zgIdx)
                                Dim nodeToFind As ZoneNode = FindZoneGroupNode(zzg)

                                For nodeIdx As Int32 = nodeToFind.Nodes.Count - 1 To 0 Step -1
                                    Dim listItem As ZoneNode = nodeToFind.Nodes(nodeIdx)

                                    If listItem.Tag Is z Then
                                        nodeToFind.Nodes.Remove(listItem)
                                        Exit For

                                    End If
                                Next

                                If nodeToFind.Nodes.Count = 0 Then
                                    zoneModelField.Nodes.Remove(nodeToFind)

                                End If
                            Next

                        Next

                    Else
                        ' A single zone gets a fresh system named after it, whether or not it had
                        ' one before.
                        Dim z As Zone = zoneNode.Tag

                        If z.System Is Nothing Then
                            ' the zone wasn't assigned to a system
                            Dim system As New sysOccupiedUnheated
                            system.Name = z.Name
                            system.Multiplicity = 1

                            TheProject.Systems.Add(system)

                            sysNode = New SystemNode
                            sysNode.Tag = system
                            sysNode.IsSystem = True
                            sysNode.Name = system.Name
                            sysNode.Image = imgs.Images(2)
                            sysNode.Type = system.TypeStr

                            systemModelField.Nodes.Add(sysNode)
                            sysNode.Nodes.Add(zoneNode)
                            sysNode.Tag.AddZone(z)

                            ' remove the selected zone node from all groups
                            For zgIdx As Int32 = z.ZoneGroups.Count - 1 To 0 Step -1
                                Dim zg As ZoneGroup = z.ZoneGroups(zgIdx)
                                Dim nodeToFind As ZoneNode = FindZoneGroupNode(zg)

                                For nodeIdx As Int32 = nodeToFind.Nodes.Count - 1 To 0 Step -1
                                    Dim listItem As ZoneNode = nodeToFind.Nodes(nodeIdx)

                                    If listItem.Tag Is z Then
                                        nodeToFind.Nodes.Remove(listItem)
                                        Exit For

                                    End If
                                Next

                                If nodeToFind.Nodes.Count = 0 Then
                                    zoneModelField.Nodes.Remove(nodeToFind)

                                End If
                            Next

                        Else
                            ' A zone already in a system is moved out of it into its own new
                            ' system. This happens only when the old system has a node in the
                            ' systems tree.
                            Dim systemNode As SystemNode = FindSystemNode(z.System)
                            Dim sys As HVACSystem = Nothing
                            If Not systemNode Is Nothing Then
                                sys = systemNode.Tag
                            End If
                            If Not sys Is Nothing Then
                                ' remove the zone from the old system
                                sys.RemoveZone(z)

                                Dim system As New sysOccupiedUnheated
                                system.Name = z.Name
                                system.Multiplicity = 1

                                TheProject.Systems.Add(system)

                                sysNode = New SystemNode
                                sysNode.Tag = system
                                sysNode.IsSystem = True
                                sysNode.Name = system.Name
                                sysNode.Image = imgs.Images(2)
                                sysNode.Type = system.TypeStr

                                systemModelField.Nodes.Add(sysNode)
                                sysNode.Tag.AddZone(z)

                                ' The row is moved from the old system node to the new one, so the
                                ' old node's zone count drops by one.
                                systemNode.Nodes.Remove(zoneNode)
                                sysNode.Nodes.Add(zoneNode)

                            End If
                        End If
                    End If
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Builds a lookup of top-level system nodes keyed by Tag on every call. Returns Nothing when
    ''' the system has no node. ToDictionary throws if two nodes share a Tag.
    ''' </summary>
    Private Function FindSystemNode(ByVal system As HVACSystem) As SystemNode
        Dim nodeLookup As Dictionary(Of Object, Node) = systemModelField.Nodes.ToDictionary(Function(x) x.Tag)
        Dim retVal As SystemNode = Nothing

        If nodeLookup.ContainsKey(system) Then
            retVal = nodeLookup(system)
        End If

        Return retVal
    End Function

    ''' <summary>
    ''' Dragging in the systems tree carries the zones under the selection, not the system nodes
    ''' themselves. Dropping them on the zones tree unassigns them.
    ''' </summary>
    Private Sub tvwSystems_ItemDrag(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles tvwSystems.ItemDrag
        Dim zoneNodes As Collection(Of ZoneNode) = GetSelectedZones()

        tvwSystems.DoDragDrop(zoneNodes, DragDropEffects.All)

    End Sub

    ''' <summary>
    ''' Turns the systems-tree selection into a distinct list of zone nodes. A selected system
    ''' contributes all of its zones. A selected zone also pulls in zones elsewhere in the tree
    ''' whose only group is the same system-type group.
    ''' </summary>
    Private Function GetSelectedZones() As Collection(Of ZoneNode)
        Dim retval As New Collection(Of ZoneNode)
        Dim SysNodeType As Type = GetType(SystemNode)
        Dim nodeType As Type
        Dim ZoneNodeType As Type = GetType(ZoneNode)

        ' get the seleted items
        For Each node As TreeNodeAdv In tvwSystems.SelectedNodes

            ' get the nodetype
            Try
                ' A row with no Tag throws here, and the row is then skipped through the Nothing
                ' case.
                nodeType = node.Tag.GetType()
            Catch ex As Exception
                nodeType = Nothing
            End Try


            Select Case True
                Case nodeType Is Nothing
                Case nodeType Is ZoneNodeType
                    ' get the zone
                    If Not retval.Contains(node.Tag) Then
                        retval.Add(node.Tag)

                    End If

                    ' find the group of the zone.  If it belongs to a single non-system group then add them all
                    ' find the zonenode
                    Dim zoneNode As ZoneNode = node.Tag
                    ' find the group
                    Dim z As Zone = zoneNode.Tag
                    ' Only the first group is used. The widening below applies when it is the
                    ' zone's sole group and that group is a system.
                    Dim zg As ZoneGroup = z.ZoneGroups.First()
                    If z.ZoneGroups.Count = 1 And zg.IsSystem Then
                        ' find all nodes from the same site and add them
                        Dim site As Node = zoneNode.Parent.Parent

                        ' Scans every child of the grandparent node and every child of those. For
                        ' example, selecting zone A whose only group is system group G also
                        ' selects each other zone whose only group is G.
                        For Each grp As Node In site.Nodes
                            For Each zline As Node In grp.Nodes
                                Dim z2 As Zone = zline.Tag
                                If z2.ZoneGroups.Count = 1 And z2.ZoneGroups.First() Is zg Then
                                    If Not retval.Contains(zline) Then
                                        retval.Add(zline)

                                    End If

                                End If

                            Next

                        Next

                    End If

                ' A whole system was selected, so each of its zone rows is collected.
                Case nodeType Is SysNodeType
                    ' add all the zones underneath the sysnode
                    For Each zoneNode As TreeNodeAdv In node.Children
                        If Not retval.Contains(zoneNode.Tag) Then
                            retval.Add(zoneNode.Tag)

                        End If
                    Next

            End Select

        Next

        Return retval
    End Function

    ''' <summary>
    ''' Unassigns each zone: it is removed from its system and its system row, then a new copy is
    ''' added under each of its groups, recreating group nodes that were removed for being empty.
    ''' </summary>
    Private Sub RemoveZoneNodes(ByVal data As Collection(Of ZoneNode))
        For Each node As ZoneNode In data
            ' Exit For ends the whole loop, so items after the first group node in data are not
            ' processed.
            If node.IsGroup Then
                Exit For

            End If

            Dim z As Zone = node.Tag
            Dim sys As HVACSystem = z.System
            ' The zone's reference is cleared before RemoveZone is called on the saved system.
            z.System = Nothing
            sys.RemoveZone(z)

            Dim sysNode As SystemNode = FindSystemNode(sys)

            If Not sysNode Is Nothing Then
                sysNode.Nodes.Remove(node)

            End If

            For Each zg As ZoneGroup In z.ZoneGroups
                Dim zgNode As ZoneNode = FindZoneGroupNode(zg)

                ' The group node no longer exists because the group emptied earlier. It is rebuilt
                ' with the same image rules Initialise uses.
                If zgNode Is Nothing Then
                    zgNode = New ZoneNode(zg.Name, True, zg.IsSystem)
                    zoneModelField.Nodes.Add(zgNode)
                    zgNode.Tag = zg
                    If zg.IsSystem Then
                        zgNode.Image = imgs.Images("system")
                    Else
                        zgNode.Image = imgs.Images("zonegroup")
                    End If

                End If

                ' A new node is created per group rather than reusing the one that was in the
                ' system tree.
                Dim zNode As New ZoneNode(node.Name, False)
                zNode.Image = node.Image
                zNode.Tag = node.Tag
                zgNode.Nodes.Add(zNode)

                ' For a system-type group, the zone is added straight back to that group's own
                ' system.
                If zg.IsSystem Then
                    zg.System.AddZone(z)

                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Accepts the same ZoneNode collection format as the systems tree, so zones dragged from there
    ''' can be dropped here.
    ''' </summary>
    Private Sub tvwZones_DragEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles tvwZones.DragEnter
        If e.Data.GetDataPresent(GetType(System.Collections.ObjectModel.Collection(Of ZoneNode))) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If

    End Sub

    ''' <summary>
    ''' Uses the current systems-tree selection instead of the dropped payload. Both come from
    ''' GetSelectedZones, since tvwSystems_ItemDrag packed that same selection.
    ''' </summary>
    Private Sub tvwZones_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles tvwZones.DragDrop
        ' get the selected zones and remove those zones from the list
        If draggingFromZones Then
            Return
        End If

        Dim data As Collection(Of ZoneNode) = GetSelectedZones()

        RemoveZoneNodes(data)
    End Sub

    ''' <summary>
    ''' Allows in-place name editing only when the selected row is a system. Zone rows are
    ''' read-only.
    ''' </summary>
    Private Sub tvwSystems_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tvwSystems.SelectionChanged
        If tvwSystems.SelectedNode Is Nothing Then
            Return

        End If

        ' figure out the nodetype
        Dim sysType As Type = GetType(SystemNode)
        Dim zoneType As Type = GetType(ZoneNode)

        ' A selected row without a Tag would throw here.
        If tvwSystems.SelectedNode.Tag.GetType() Is sysType Then
            nodSysName.EditEnabled = True
        Else
            nodSysName.EditEnabled = False

        End If

    End Sub

#End Region
End Class
