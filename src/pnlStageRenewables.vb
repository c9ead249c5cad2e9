' Edits the renewable-energy stage of a project through two linked trees: one lists unassigned
' surfaces that are eligible for PV or solar hot water, grouped by zone, and the other lists each
' PV panel, SHW panel and turbine with the surfaces assigned to it. InitTrees rebuilds both tree
' models from TheProject. Drag-and-drop between the trees sets or clears Surface.Renewable.
' Selecting a node in the sources tree drives the property grid through SelectSource and the
' diagram through UpdateImage. ValidatePage first re-initialises, then checks each source's
' parameters and that no zone has surfaces assigned to two different sources of the same type.
Imports System.Collections.ObjectModel
Imports EDSL.Controls.Tree

<System.Runtime.InteropServices.ComVisible(False)> Partial Public Class pnlStageRenewables
    Inherits pnlBase

    ''' <summary>
    ''' Model behind tvwComponents: one Zone node per zone, holding that zone's unassigned eligible
    ''' surfaces. InitTrees clears and refills it.
    ''' </summary>
    Private surfaceModelField As TreeModel = New TreeModel
    ''' <summary>
    ''' Model behind tvwCircuits: one top-level node per renewable, with its assigned Surface nodes
    ''' as children. UpdateImage walks up to this model's Root to find the owning source.
    ''' </summary>
    Private renewableModelField As TreeModel = New TreeModel

    Private pvModelField As TreeModel = New TreeModel
    Private turbModelField As TreeModel = New TreeModel

    ''' <summary>
    ''' Records which tree started the current drag, so each tree's drag handlers accept only drags
    ''' that come from the other tree.
    ''' </summary>
    Private dragSource As TreeViewAdv
    ''' <summary>
    ''' Kind of tree node. PV, SHW and Turbine nodes are roots of the sources tree. Zone nodes
    ''' appear only in the surfaces tree. Surface nodes can sit under either a zone or a source.
    ''' </summary>
    Private Enum RenewNodeType
        Surface
        Zone
        Turbine
        PV
        SHW
    End Enum
    Private selectedSource As Renewable

    <System.Runtime.InteropServices.ComVisible(False)> _
    Private Class RenewableNode
        Inherits Node

        ''' <summary>
        ''' Fixed at construction, with no setter, so a node never changes kind.
        ''' </summary>
        Private typeField As RenewNodeType
        Private pvField As Boolean
        Private shwField As Boolean
        Private zoneNameField As String
        Private areaField As Double
        Private benameField As String

        ''' <summary>
        ''' Set only by the Surface constructor. PVImg and SHWImg read it only for Surface nodes, so
        ''' nodes built with the other constructor can leave it Nothing.
        ''' </summary>
        Private imgList As ImageList

        ''' <summary>
        ''' Constructor for Zone and source nodes; the PV and SHW flags stay False.
        ''' </summary>
        Public Sub New(ByVal nodeType As RenewNodeType)
            MyBase.New()

            typeField = nodeType
        End Sub

        Public ReadOnly Property Type() As RenewNodeType
            Get
                Return typeField
            End Get
        End Property

        ''' <summary>
        ''' Constructor for Surface nodes. isPV and isSHW are passed the surface's PVEligible and
        ''' SolarEligible flags and choose the tick or cross icons.
        ''' </summary>
        Public Sub New(ByVal isPV As Boolean, ByVal isSHW As Boolean, ByVal imgs As ImageList)
            MyBase.New()

            typeField = RenewNodeType.Surface
            pvField = isPV
            shwField = isSHW
            imgList = imgs
        End Sub

        ''' <summary>
        ''' Held as a Double but exposed as a String. The getter formats with "F", so 12.5 shows as
        ''' "12.50" in a culture with two decimal digits.
        ''' </summary>
        Public Property Area() As String
            Get
                If Type <> RenewNodeType.Surface Then Return ""
                Return areaField.ToString("F")
            End Get
            Set(ByVal value As String)
                Dim dVal As Double = CDbl(0)
                ' TryParse writes 0 into dVal when parsing fails, so text such as "abc" stores an
                ' area of 0.
                Double.TryParse(value, dVal)
                areaField = dVal
            End Set
        End Property

        Public Property BEName() As String
            Get
                If Type <> RenewNodeType.Surface Then Return ""
                Return benameField
            End Get
            Set(ByVal value As String)
                benameField = value
            End Set
        End Property

        Public Property PV() As Boolean
            Get
                Return pvField
            End Get
            Set(ByVal value As Boolean)
                pvField = value
            End Set
        End Property

        Public Property SHW() As Boolean
            Get
                Return shwField
            End Get
            Set(ByVal value As Boolean)
                shwField = value
            End Set
        End Property

        Public Property ZoneName() As String
            Get
                Return zoneNameField
            End Get
            Set(ByVal value As String)
                zoneNameField = value
            End Set
        End Property

        ''' <summary>
        ''' Tick when the surface is PV-eligible, cross when not, and Nothing for any non-surface
        ''' node so those rows show no icon.
        ''' </summary>
        Public ReadOnly Property PVImg() As Image
            Get
                Dim img As Image = Nothing

                If typeField = RenewNodeType.Surface Then
                    If pvField Then
                        img = imgList.Images("tick")
                    Else
                        img = imgList.Images("cross")
                    End If
                End If

                Return img
            End Get
        End Property
        Public ReadOnly Property SHWImg() As Image
            Get
                Dim img As Image = Nothing

                If typeField = RenewNodeType.Surface Then
                    If shwField Then
                        img = imgList.Images("tick")
                    Else
                        img = imgList.Images("cross")
                    End If
                End If

                Return img
            End Get
        End Property
    End Class
    ''' <summary>
    ''' Raised while selection is being handled, so pgCircuit_SelectedGridItemChanged ignores
    ''' grid-item changes caused by swapping the selected object and opens no profile editor.
    ''' </summary>
    Private bInit As Boolean = False

    Private rm As Resources.ResourceManager = My.Resources.ResourceManager
    ''' <summary>
    ''' Last bitmap handed to circPanel. It is kept so it can be disposed when UpdateImage replaces
    ''' it.
    ''' </summary>
    Private shownImage As Bitmap = Nothing

    ''' <summary>
    ''' Purges bad data, clears the grid, rebuilds both trees, then selects the first source so the
    ''' grid and diagram show something. ValidatePage and tvwZones_DragDrop also call it to refresh
    ''' the whole page.
    ''' </summary>
    Public Overrides Function Initialise() As Boolean
        TheProject.PurgeBadData()

        SelectSource(Nothing)

        InitTrees()

        Try
            ' Children(0) throws when the sources tree is empty; the empty Catch then leaves
            ' nothing selected. bInit guards the programmatic selection change.
            If tvwCircuits.SelectedNode Is Nothing Then
                bInit = True
                tvwCircuits.SelectedNode = tvwCircuits.Root.Children(0)
                bInit = False
            End If
        Catch ex As Exception
        End Try

        ActiveGrid = pgCircuit

        Return True

    End Function

    ''' <summary>
    ''' Works in two passes. First, every renewable gets a root node in the sources model, recorded
    ''' in renewNodes. Second, each surface goes under its renewable's node when it has a valid
    ''' assignment. Otherwise it goes under its zone's node in the surfaces model, provided it is
    ''' eligible for PV or solar water. Both models are cleared first, so calling this again gives a
    ''' fresh copy of the project state.
    ''' </summary>
    Private Sub InitTrees()
        surfaceModelField.Nodes.Clear()
        renewableModelField.Nodes.Clear()

        Dim renewNodes As New Dictionary(Of Renewable, RenewableNode)
        Dim zoneNodes As New Dictionary(Of Zone, RenewableNode)

        Dim zoneField As Zone

        Dim node As RenewableNode
        Dim znode As RenewableNode
        Dim snode As RenewableNode

        For Each rs As Renewable In TheProject.Plantroom.Renewables
            node = Nothing
            Select Case rs.Type
                Case RenewableType.PV
                    node = New RenewableNode(RenewNodeType.PV)
                    node.Image = imgs.Images("pv")
                    node.Text = rs.Name
                    node.Tag = rs

                Case RenewableType.SHW
                    ' SHW nodes are labelled with their circuit name first. A panel "Panel A" on
                    ' circuit "C1" shows "C1: Panel A".
                    Dim shw As SHWPanel = rs
                    node = New RenewableNode(RenewNodeType.SHW)
                    node.Image = imgs.Images("shw")
                    node.Text = shw.Circuit.Name & ": " & shw.Name
                    node.Tag = rs

                Case RenewableType.Turbine
                    node = New RenewableNode(RenewNodeType.Turbine)
                    node.Image = imgs.Images("turbine")
                    node.Text = rs.Name
                    node.Tag = rs
            End Select

            renewNodes.Add(rs, node)
            renewableModelField.Nodes.Add(node)
        Next

        For Each surf As Surface In TheProject.Surfaces
            If surf.Renewable IsNot Nothing Then
                Dim ok As Boolean = True
                ' An SHW assignment is dropped from the project when the panel has no circuit, or
                ' when its circuit's parent is no longer among the plantroom circuits. Such a
                ' surface falls through and is treated as unassigned.
                If surf.Renewable.Type = RenewableType.SHW Then
                    Dim s As SHWPanel = surf.Renewable
                    If s.Circuit Is Nothing Then
                        surf.Renewable = Nothing
                        ok = False
                    ElseIf TheProject.Plantroom.Circuits.Contains(s.Circuit.Parent) = False Then
                        surf.Renewable = Nothing
                        ok = False
                    End If
                End If
                If ok Then
                    snode = New RenewableNode(surf.PVEligible, surf.SolarEligible, imgs)
                    snode.Text = String.Format(rm.GetString("FMT_SurfaceNum"), surf.Number.ToString)
                    snode.ZoneName = surf.Zone.Name
                    snode.Image = imgs.Images("surface")
                    snode.Tag = surf
                    snode.Area = surf.Area
                    snode.BEName = surf.BEName

                    ' Attaches the surface under the source node built in the first pass, looked
                    ' up by the same Renewable object.
                    renewNodes(surf.Renewable).Nodes.Add(snode)

                    ' Skips the zone grouping, so an assigned surface appears only in the sources
                    ' tree.
                    Continue For
                End If
            End If

            ' Unassigned surfaces eligible for neither PV nor solar water appear in neither tree.
            If Not surf.PVEligible And Not surf.SolarEligible Then Continue For

            zoneField = surf.Zone


            znode = Nothing
            ' The Dictionary indexer throws for a zone not seen yet. The Catch then creates and
            ' registers the zone node, so each zone gets exactly one node, created at its first
            ' eligible unassigned surface.
            Try
                znode = zoneNodes(zoneField)
            Catch ex As Exception
                znode = New RenewableNode(RenewNodeType.Zone)
                znode.Text = zoneField.Name
                znode.Image = imgs.Images("zone")
                znode.Tag = zoneField

                surfaceModelField.Nodes.Add(znode)
                zoneNodes.Add(zoneField, znode)
            End Try

            snode = New RenewableNode(surf.PVEligible, surf.SolarEligible, imgs)
            snode.Text = String.Format(rm.GetString("FMT_SurfaceNum"), surf.Number.ToString)
            snode.ZoneName = surf.Zone.Name
            snode.Image = imgs.Images("surface")
            snode.Tag = surf
            snode.Area = surf.Area
            snode.BEName = surf.BEName

            znode.Nodes.Add(snode)
        Next


        ' Models are attached only after they are fully built, then expanded so every surface is
        ' visible.
        tvwComponents.Model = surfaceModelField
        tvwComponents.ExpandAll()

        tvwCircuits.Model = renewableModelField
        tvwCircuits.ExpandAll()
    End Sub

    Private Sub btnExpandZones_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExpandComps.Click
        tvwComponents.ExpandAll()
    End Sub

    Private Sub btnCollapseZones_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCollapseComps.Click
        tvwComponents.CollapseAll()
    End Sub

    Private Sub btnRefreshZones_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefreshComps.Click
        InitTrees()
    End Sub

    Private Sub btnRemSys_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemCirc.Click
        RemoveItems()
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
    ''' The drag data is the tree's SelectedNodes, a ReadOnlyCollection(Of TreeNodeAdv). The target
    ''' handlers test for exactly that type.
    ''' </summary>
    Private Sub tvwZones_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles tvwComponents.ItemDrag
        dragSource = tvwComponents

        tvwComponents.DoDragDrop(tvwComponents.SelectedNodes, DragDropEffects.All)
    End Sub

    ''' <summary>
    ''' Runs on DragOver, so the effect is recomputed as the pointer moves. Move is offered only for
    ''' a drag from the surfaces tree over a PV or SHW node. Any other target, or no node under the
    ''' pointer (the empty Catch), gives None.
    ''' </summary>
    Private Sub tvwSystems_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles tvwCircuits.DragOver
        If e.Data.GetDataPresent(GetType(ReadOnlyCollection(Of TreeNodeAdv))) And dragSource Is tvwComponents Then
            Dim node As RenewableNode = Nothing

            Try
                node = tvwCircuits.DropPosition.Node.Tag
            Catch ex As Exception

            End Try

            If node IsNot Nothing Then
                Select Case node.Type
                    Case RenewNodeType.PV, RenewNodeType.SHW
                        e.Effect = DragDropEffects.Move
                    Case Else
                        e.Effect = DragDropEffects.None
                End Select
            Else
                e.Effect = DragDropEffects.None
            End If
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Assigns surfaces to the source they are dropped on. Only the first dragged node, sel(0), is
    ''' used. A Zone moves every child eligible for the target's type; a single Surface moves alone.
    ''' Both the tree nodes and Surface.Renewable are updated, so no rebuild is needed.
    ''' </summary>
    Private Sub tvwSystems_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles tvwCircuits.DragDrop
        If e.Effect <> DragDropEffects.Move Then Exit Sub

        Dim sel As ReadOnlyCollection(Of TreeNodeAdv) = e.Data.GetData(GetType(ReadOnlyCollection(Of TreeNodeAdv)))

        Dim rNode As RenewableNode = Nothing

        Try
            rNode = tvwCircuits.DropPosition.Node.Tag
        Catch ex As Exception
        End Try

        If rNode IsNot Nothing Then

            Dim newNode As RenewableNode = sel(0).Tag

            ' A drop on a surface counts as a drop on the source that owns it.
            If rNode.Type = RenewNodeType.Surface Then rNode = rNode.Parent

            Select Case rNode.Type
                Case RenewNodeType.PV
                Case RenewNodeType.SHW
                Case Else
                    Exit Sub
            End Select

            Select Case newNode.Type
                Case RenewNodeType.Zone
                    Dim ddNode As RenewableNode

                    ' ToArray takes a snapshot, so children can be removed from newNode inside the
                    ' loop.
                    For Each ddNode In newNode.Nodes.ToArray()

                        Dim surf As Surface = ddNode.Tag

                        ' The target decides which flag counts. A surface with PVEligible True and
                        ' SolarEligible False moves onto a PV panel but stays in its zone when
                        ' dropped on an SHW panel.
                        If If(rNode.Type = RenewNodeType.PV, surf.PVEligible, surf.SolarEligible) Then
                            newNode.Nodes.Remove(ddNode)

                            ' A zone node is removed once its last surface has left, so the
                            ' surfaces tree shows no empty zones.
                            If newNode.Nodes.Count = 0 Then
                                newNode.Parent.Nodes.Remove(newNode)
                            End If

                            rNode.Nodes.Add(ddNode)

                            ' This assignment is what persists in the project; the node move above
                            ' only updates the display.
                            surf.Renewable = rNode.Tag
                        End If
                    Next
                Case RenewNodeType.Surface

                    Dim surf As Surface = newNode.Tag

                    ' Only surfaces eligible for the target's type, PV or solar hot water, are
                    ' moved.
                    If If(rNode.Type = RenewNodeType.PV, surf.PVEligible, surf.SolarEligible) Then
                        'Can't have the original node with no children!
                        If newNode.Parent.Nodes.Count = 1 Then
                            newNode.Parent.Parent.Nodes.Remove(newNode.Parent)
                        End If

                        rNode.Nodes.Add(newNode)

                        surf.Renewable = rNode.Tag
                    End If

            End Select

            ' Switches the target to UseZoneSurface, even if no surface was eligible. ValidatePage
            ' then requires at least one assigned surface instead of checking manual orientation,
            ' inclination, area and reflectance.
            If rNode.Type = RenewNodeType.PV Then
                Dim pv As PVPanel = rNode.Tag
                pv.PanelCalcType = PanelCalcType.UseZoneSurface
            ElseIf rNode.Type = RenewNodeType.SHW Then
                Dim shw As SHWPanel = rNode.Tag
                shw.PanelCalcType = PanelCalcType.UseZoneSurface
            End If
        End If


    End Sub

    ''' <summary>
    ''' Starts a drag from the sources tree, with the same data type as the surfaces-tree drag.
    ''' </summary>
    Private Sub tvwSystems_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles tvwCircuits.ItemDrag
        dragSource = tvwCircuits

        tvwCircuits.DoDragDrop(tvwCircuits.SelectedNodes, DragDropEffects.All)
    End Sub

    ''' <summary>
    ''' Offers Move only for drags that began in the sources tree.
    ''' </summary>
    Private Sub tvwZones_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles tvwComponents.DragEnter
        If e.Data.GetDataPresent(GetType(ReadOnlyCollection(Of TreeNodeAdv))) And dragSource Is tvwCircuits Then
            e.Effect = DragDropEffects.Move
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Unassigns surfaces. Dropping a PV or SHW node clears every surface under it, and dropping a
    ''' Surface node clears just that surface; the source stays in the plantroom. Initialise then
    ''' rebuilds both trees, so the freed surfaces reappear under their zones.
    ''' </summary>
    Private Sub tvwZones_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles tvwComponents.DragDrop
        Dim newIntNodes As ReadOnlyCollection(Of TreeNodeAdv) = e.Data.GetData(GetType(ReadOnlyCollection(Of TreeNodeAdv)))

        For Each intNode As TreeNodeAdv In newIntNodes
            Dim node As RenewableNode = intNode.Tag

            Select Case node.Type
                Case RenewNodeType.PV, RenewNodeType.SHW

                    For Each snode As RenewableNode In node.Nodes
                        Dim surf As Surface = snode.Tag
                        surf.Renewable = Nothing
                    Next
                Case RenewNodeType.Surface
                    Dim surf As Surface = node.Tag
                    surf.Renewable = Nothing
            End Select
        Next

        Initialise()
    End Sub

    ''' <summary>
    ''' Initialise runs first, so InitTrees has already dropped stale SHW assignments before any
    ''' check. Checks run in order and stop at the first failure, showing a message and returning
    ''' False.
    ''' </summary>
    Public Overrides Function ValidatePage() As Boolean
        Initialise()


        For Each rs As Renewable In TheProject.Plantroom.Renewables
            Select Case rs.Type
                Case RenewableType.PV
                    Dim found As Boolean = False
                    Dim pv As PVPanel = rs

                    ' With UseZoneSurface, a panel passes if any surface references it by
                    ' identity. Otherwise its own geometry fields are checked instead.
                    If pv.PanelCalcType = PanelCalcType.UseZoneSurface Then
                        For Each surf As Surface In TheProject.Surfaces
                            If surf.Renewable Is rs Then
                                found = True
                                Exit For
                            End If
                        Next

                        If Not found Then
                            MsgBox(String.Format(rm.GetString("FMT_NoSurfaceSpecifiedForName"), rs.Name))
                            Return False
                        End If
                    Else
                        ' Orientation outside -360..360 is rejected when the launch client is
                        ' UKBRStudio, or when the value is not exactly -1000. So 400 is always
                        ' rejected, while -1000 is rejected only under UKBRStudio.
                        If ((pv.Orientation < -360 Or pv.Orientation > 360) And (LaunchClient = Global.TPDx.LaunchClientType.UKBRStudio Or pv.Orientation <> -1000)) Then
                            MsgBox(String.Format(rm.GetString("FMT_NameHasABadValueForOrientation"), rs.Name))
                            Return False
                        End If

                        ' Same pattern for inclination, whose accepted range is 0..90 inclusive.
                        If ((pv.Inclination > 90 Or pv.Inclination < 0) And (LaunchClient = Global.TPDx.LaunchClientType.UKBRStudio Or pv.Inclination <> -1000)) Then
                            MsgBox(String.Format(rm.GetString("FMT_NameHasABadValueForInclination"), rs.Name))
                            Return False
                        End If


                        If pv.SurfaceArea <= 0 Then
                            MsgBox(String.Format(rm.GetString("FMT_NameHasABadValueForSurfaceArea"), rs.Name))
                            Return False
                        End If

                        ' Reflectance must lie in [0, 1): 0 passes, 1 fails.
                        If pv.SolarReflectance < 0 Or pv.SolarReflectance >= 1 Then
                            MsgBox(String.Format(rm.GetString("FMT_NameHasABadValueForSolarReflectance"), rs.Name))
                            Return False
                        End If
                    End If

                    ' A zero or negative inverter size is allowed only when ACInverterSizeConv is
                    ' "Sized".
                    If pv.ACInverterSize <= 0 AndAlso pv.ACInverterSizeConv <> "Sized" Then
                        MsgBox(String.Format(rm.GetString("FMT_ACInverterSizeForNameShouldBeGreaterThan0"), pv.Name))
                        Return False
                    End If
                    ' Efficiency must lie in (0, 1]: 1 passes, 0 and 1.01 fail.
                    If pv.SolarConversionEfficiency <= 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_SolarConversionFactorForNameShouldBeGreaterThan0"), pv.Name))
                        Return False
                    ElseIf pv.SolarConversionEfficiency > 1 Then
                        MsgBox(String.Format(rm.GetString("FMT_SolarConversionFactorForNameShouldBeNoGreaterThan1"), pv.Name))
                        Return False
                    End If
                    If pv.Multiplicity <= 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_MultiplicityForNameShouldBeRealNumGreaterThan0"), pv.Name))
                        Return False
                    End If

                Case RenewableType.SHW
                    Dim found As Boolean = False
                    Dim shw As SHWPanel = rs

                    If shw.PanelCalcType = PanelCalcType.UseZoneSurface Then
                        For Each surf As Surface In TheProject.Surfaces
                            If surf.Renewable Is rs Then
                                found = True
                                Exit For
                            End If
                        Next

                        If Not found Then
                            MsgBox(String.Format(rm.GetString("FMT_NoSurfaceSpecifiedForName"), rs.Name))
                            Return False
                        End If
                    Else
                        If ((shw.Orientation < -360 Or shw.Orientation > 360) And (LaunchClient = Global.TPDx.LaunchClientType.UKBRStudio Or shw.Orientation <> -1000)) Then
                            MsgBox(String.Format(rm.GetString("FMT_NameHasABadValueForOrientation"), rs.Name))
                            Return False
                        End If

                        If ((shw.Inclination > 90 Or shw.Inclination < 0) And (LaunchClient = Global.TPDx.LaunchClientType.UKBRStudio Or shw.Inclination <> -1000)) Then
                            MsgBox(String.Format(rm.GetString("FMT_NameHasABadValueForInclination"), rs.Name))
                            Return False
                        End If


                        If shw.SurfaceArea <= 0 Then
                            MsgBox(String.Format(rm.GetString("FMT_NameHasABadValueForSurfaceArea"), rs.Name))
                            Return False
                        End If

                        If shw.SolarReflectance < 0 Or shw.SolarReflectance >= 1 Then
                            MsgBox(String.Format(rm.GetString("FMT_NameHasABadValueForSolarReflectance"), rs.Name))
                            Return False
                        End If
                    End If

                    ' These coefficient and efficiency checks apply whatever PanelCalcType is.
                    If shw.AlphaOne <= 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_AlphaOneForNameShouldBeGreaterThan0"), shw.Name))
                        Return False
                    End If
                    If shw.AlphaTwo <= 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_AlphaTwoForNameShouldBeGreaterThan0"), shw.Name))
                        Return False
                    End If
                    If shw.MaximumEfficiency <= 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_MaximumEfficiencyForNameShouldBeGreaterThan0"), shw.Name))
                        Return False
                    End If

                    If shw.Multiplicity <= 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_MultiplicityForNameShouldBeRealNumGreaterThan0"), shw.Name))
                        Return False
                    End If
                    If shw.MaximumEfficiency > 1 Then
                        MsgBox(String.Format(rm.GetString("FMT_MaximumEfficiencyForNameShouldBeNoGreaterThan1"), shw.Name))
                        Return False
                    End If

                    ' These checks are on the panel's circuit, and their messages name the
                    ' circuit. A length of 0 passes; pump efficiency must lie in (0, 1].
                    Dim circ As shwcircPort = shw.Circuit
                    If circ.CircuitLength < 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_CircuitLengthForNameShouldBeNoLessThan0"), circ.Name))
                        Return False
                    End If
                    If circ.Pump.Efficiency <= 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_PumpEfficiencyForNameShouldBeGreaterThan0"), circ.Name))
                        Return False
                    ElseIf circ.Pump.Efficiency > 1 Then
                        MsgBox(String.Format(rm.GetString("FMT_PumpEfficiencyForNameShouldBeNoGreaterThan1"), circ.Name))
                        Return False
                    End If

                Case RenewableType.Turbine
                    Dim turb As Turbine = rs

                    If turb.MinWindSpeed <= 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_MinimumWindSpeedForNameShouldBeGreaterThan0"), turb.Name))
                        Return False
                    End If

                    ' Cut-off speed must be strictly above the minimum, so a minimum of 3 with a
                    ' cut-off of 3 fails.
                    If turb.CutoffWindSpeed <= turb.MinWindSpeed Then
                        MsgBox(String.Format(rm.GetString("FMT_CutOffWindSpeedNameShouldGreaterThanMinimum"), turb.Name))
                        Return False
                    End If

                    If turb.SweptArea <= 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_SweptAreaForNameShouldBeGreaterThan0"), turb.Name))
                        Return False
                    End If

                    If turb.HubHeight <= 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_HubHeightForNameShouldBeGreaterThan0"), turb.Name))
                        Return False
                    End If
                    ' Multiplicity below 1 fails, so 0.5 is rejected.
                    If turb.Multiplicity < 1 Then
                        MsgBox(String.Format(rm.GetString("FMT_MultiplicityForNameShouldBeAWholeNumberNoLessThan1"), turb.Name))
                        Return False
                    End If
            End Select
        Next

        ' Pairwise pass over all surfaces, with zones compared by GUID. If zone Z has surface 1 on
        ' PV panel A and surface 2 on PV panel B, validation fails. Surface 1 on PV A with surface
        ' 2 on SHW S passes.
        For Each surf As Surface In TheProject.Surfaces
            Dim rens As Renewable = surf.Renewable
            Dim zon As Zone = surf.Zone

            If rens Is Nothing Then Continue For

            For Each surf2 As Surface In TheProject.Surfaces
                If surf2 Is surf Then Continue For
                If surf2.Renewable Is Nothing Then Continue For

                If surf2.Zone.GUID = zon.GUID And surf2.Renewable IsNot rens And surf2.Renewable.Type = rens.Type Then
                    MsgBox(String.Format(rm.GetString("FMT_NameSurfacesAppliedMoreThanOneRenewableSameType"), zon.Name))
                    Return False
                End If
            Next
        Next

        Return True
    End Function

    ''' <summary>
    ''' Shows a source in the property grid; Nothing clears the grid. For an SHW panel the grid
    ''' shows its circuit rather than the panel itself.
    ''' </summary>
    Public Sub SelectSource(ByVal src As Renewable)

        If src Is Nothing Then
            pgCircuit.SelectedObject = Nothing
            Exit Sub
        End If

        Select Case src.Type
            Case RenewableType.PV, RenewableType.Turbine
                pgCircuit.SelectedObject = src

            Case RenewableType.SHW
                Dim shwsrc As SHWPanel = src
                pgCircuit.SelectedObject = shwsrc.Circuit
        End Select


        pgCircuit.ExpandAllGridItems()

    End Sub

    ''' <summary>
    ''' Collects the selected nodes into two de-duplicated lists, surfaces and sources. Selected
    ''' surfaces are unassigned first. PV sources have every referencing surface cleared and are
    ''' then removed from the plantroom, and turbines are removed directly. InitTrees then rebuilds
    ''' both trees from the changed project.
    ''' </summary>
    Public Sub RemoveItems()
        Dim srcs As New Collection(Of Renewable)
        Dim surfs As New Collection(Of Surface)

        Dim node As RenewableNode

        For Each tnode As TreeNodeAdv In tvwCircuits.SelectedNodes
            node = tnode.Tag
            If node.Type = RenewNodeType.Surface Then
                ' Contains keeps the same object from being listed twice when several nodes share
                ' it.
                If Not surfs.Contains(node.Tag) Then surfs.Add(node.Tag)
            Else
                If Not srcs.Contains(node.Tag) Then srcs.Add(node.Tag)
            End If
        Next

        For Each surf As Surface In surfs
            surf.Renewable = Nothing
        Next

        For Each rens As Renewable In srcs
            Select Case rens.Type
                Case RenewableType.PV
                    Dim pv As PVPanel = rens

                    ' Clears every reference in the project before removal, so no surface keeps
                    ' pointing at a removed panel.
                    For Each surf As Surface In TheProject.Surfaces
                        If surf.Renewable Is pv Then
                            surf.Renewable = Nothing
                        End If
                    Next

                    TheProject.Plantroom.Renewables.Remove(pv)

                Case RenewableType.SHW

                Case RenewableType.Turbine
                    Dim turb As Turbine = rens
                    TheProject.Plantroom.Renewables.Remove(turb)
            End Select
        Next

        InitTrees()
    End Sub

    ''' <summary>
    ''' Adds a PV panel to the project and appends its node to the sources model directly, without a
    ''' rebuild; the new node has no surfaces.
    ''' </summary>
    Private Sub tsPVAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsPVAdd.Click
        Dim newPanel As New PVPanel
        newPanel.Name = rm.GetString("LBL_NewPVPanel")
        TheProject.Plantroom.Renewables.Add(newPanel)

        Dim node As New RenewableNode(RenewNodeType.PV)
        node.Text = newPanel.Name
        node.Image = imgs.Images("pv")
        node.Tag = newPanel

        renewableModelField.Nodes.Add(node)

    End Sub

    Private Sub btnNewTurbine_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNewTurbine.Click
        Dim turb As New Turbine
        turb.Name = rm.GetString("LBL_NewTurbine")
        TheProject.Plantroom.Renewables.Add(turb)

        Dim node As New RenewableNode(RenewNodeType.Turbine)
        node.Text = turb.Name
        node.Image = imgs.Images("turbine")
        node.Tag = turb

        renewableModelField.Nodes.Add(node)
    End Sub

    ''' <summary>
    ''' Shared handler for both menu items. Select Case True runs the branch whose item matches
    ''' sender, repeating the logic of the toolbar buttons.
    ''' </summary>
    Private Sub PVPanelToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PVPanelToolStripMenuItem.Click, TurbineToolStripMenuItem.Click
        Select Case True
            Case sender Is PVPanelToolStripMenuItem
                Dim newPanel As New PVPanel
                newPanel.Name = rm.GetString("LBL_NewPVPanel")
                TheProject.Plantroom.Renewables.Add(newPanel)

                Dim node As New RenewableNode(RenewNodeType.PV)
                node.Text = newPanel.Name
                node.Image = imgs.Images("pv")
                node.Tag = newPanel

                renewableModelField.Nodes.Add(node)

            Case sender Is TurbineToolStripMenuItem
                Dim turb As New Turbine
                turb.Name = rm.GetString("LBL_NewTurbine")
                TheProject.Plantroom.Renewables.Add(turb)

                Dim node As New RenewableNode(RenewNodeType.Turbine)
                node.Text = turb.Name
                node.Image = imgs.Images("turbine")
                node.Tag = turb

                renewableModelField.Nodes.Add(node)
        End Select

    End Sub

    ''' <summary>
    ''' bInit stays raised while the grid's selected object is replaced, so the resulting grid-item
    ''' change opens no editor. A Surface node shows its owning source. Any exception, for example
    ''' when no node is selected, clears the grid.
    ''' </summary>
    Private Sub tvwCircuits_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvwCircuits.SelectionChanged
        bInit = True

        Dim node As RenewableNode

        Try
            Dim tvnadv As TreeNodeAdv = tvwCircuits.SelectedNode
            node = tvnadv.Tag

            Select Case node.Type
                Case RenewNodeType.PV
                    SelectSource(node.Tag)

                Case RenewNodeType.SHW
                    SelectSource(node.Tag)

                Case RenewNodeType.Turbine
                    SelectSource(node.Tag)

                Case RenewNodeType.Surface
                    SelectSource(node.Parent.Tag)

                Case Else
                    SelectSource(Nothing)
            End Select

            UpdateImage()

        Catch ex As Exception
            SelectSource(Nothing)
        End Try

        bInit = False
    End Sub

    Private Sub btnRemoveSystem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveSystem.Click
        RemoveItems()
    End Sub

    Private Sub tvwCircuits_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tvwCircuits.KeyDown
        If e.KeyCode = Keys.Delete Then
            RemoveItems()
        End If
    End Sub

    ''' <summary>
    ''' Walks from the selected node up to its top-level node in the sources model, so selecting a
    ''' surface shows its source's diagram. The resource name is chosen from the source type, and
    ''' for SHW from the type of the circuit's parent. An unmatched circuit type leaves the name
    ''' empty; no resource is then found and the panel is cleared.
    ''' </summary>
    Private Sub UpdateImage()
        Dim node As RenewableNode
        Try
            ' With no selection, or a Tag that is not a RenewableNode, this throws; the Catch
            ' clears the panel and the grid.
            node = tvwCircuits.SelectedNode.Tag
        Catch ex As Exception
            circPanel.Image = Nothing
            circPanel.Refresh()
            pgCircuit.SelectedObject = Nothing
            Exit Sub
        End Try


        While node.Parent IsNot renewableModelField.Root
            node = node.Parent
        End While

        Dim r As Renewable = node.Tag

        Dim img As Bitmap = Nothing
        Dim filename As String = ""

        If r IsNot Nothing Then
            Select Case r.Type
                Case RenewableType.PV
                    filename = "pv"

                Case RenewableType.Turbine
                    filename = "turbine"

                Case RenewableType.SHW
                    Dim r2 As SHWPanel = r

                    Select Case r2.Circuit.Parent.Type
                        Case CircuitType.HD_BoilerTankSHW
                            filename = "hdcirc_boilertankshw_s"

                        Case CircuitType.HD_Boiler2TankSHW
                            filename = "hdcirc_boiler2tankshw_s"
                    End Select


            End Select
        End If

        Try
            ' Builds the manifest resource name from the panel's namespace, so "pv" becomes
            ' "<namespace>.pv.png". GetManifestResourceStream returns Nothing when no such
            ' resource exists.
            filename = Me.GetType.Namespace & "." & filename & ".png"

            Dim s As IO.Stream = Me.GetType.Assembly.GetManifestResourceStream(filename)
            If s IsNot Nothing Then
                img = New Bitmap(s)
            End If

        Catch ex As Exception

        End Try

        If img IsNot Nothing Then
            circPanel.SetSystemImage(img)
            circPanel.Init()
            ' The previous bitmap is disposed only after the panel has been given the new one.
            If shownImage IsNot Nothing Then shownImage.Dispose()
            shownImage = img
        Else
            circPanel.Image = Nothing
            circPanel.Refresh()
        End If
        FitImage()

    End Sub

    Private Sub circPanel_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles circPanel.SizeChanged
        FitImage()
    End Sub
    ''' <summary>
    ''' Uses Zoom when the image is larger than the panel in either dimension, otherwise centres it
    ''' at natural size. A 400×150 image in a 300×200 panel is zoomed; a 200×150 image is centred.
    ''' </summary>
    Private Sub FitImage()
        If circPanel.Image Is Nothing Then Exit Sub

        Dim sz As Size = circPanel.Size

        If sz.Width < circPanel.Image.Size.Width Or circPanel.Size.Height < circPanel.Image.Size.Height Then
            circPanel.SizeMode = PictureBoxSizeMode.Zoom
        Else
            circPanel.SizeMode = PictureBoxSizeMode.CenterImage
        End If
    End Sub

    ''' <summary>
    ''' Opens the profile editor when the selected grid item holds a PV or turbine profile object,
    ''' passing that object's profiles. The dialog is modal and disposed after it closes. The
    ''' handler does nothing while bInit is raised.
    ''' </summary>
    Private Sub pgCircuit_SelectedGridItemChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.SelectedGridItemChangedEventArgs) Handles pgCircuit.SelectedGridItemChanged
        If bInit Then Exit Sub
        If pgCircuit.SelectedGridItem Is Nothing OrElse pgCircuit.SelectedGridItem.Value Is Nothing Then Exit Sub

        If pgCircuit.SelectedGridItem.Value.GetType Is GetType(PVPanel.PVProfileObject) Then
            'NB The item changed event is raised even before the edit button is clicked - it needs handled first!
            Dim pv As New frmPVEditor(pgCircuit.SelectedGridItem.Value.profiles)

            pv.ShowDialog()
            pv.Dispose()
        End If

        If pgCircuit.SelectedGridItem.Value.GetType Is GetType(Turbine.TurbineProfileObject) Then
            'NB The item changed event is raised even before the edit button is clicked - it needs handled first!
            Dim turbineEditor As New frmTurbineEditor(pgCircuit.SelectedGridItem.Value.profiles)

            turbineEditor.ShowDialog()
            turbineEditor.Dispose()
        End If
    End Sub

    Public Sub New()

        ' The UI culture is set before InitializeComponent so resources load in the chosen
        ' language. The captions below are then replaced from the resource manager's strings.
        Threading.Thread.CurrentThread.CurrentUICulture = Globalization.CultureInfo.GetCultureInfo(OurLanguage)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        grpComponents.Text = rm.GetString("LBL_EligibleSurfaces")
        tcComps.Header = rm.GetString("LBL_Surfaces")
        tcArea.Header = rm.GetString("LBL_AreaM2")
        tcBEName.Header = rm.GetString("LBL_BuildingElement")
        btnExpandComps.Text = rm.GetString("LBL_Expand")
        btnCollapseComps.Text = rm.GetString("LBL_Collapse")
        btnRefreshComps.Text = rm.GetString("LBL_Refresh")

        grpCircuits.Text = rm.GetString("LBL_RenewableEnergySources")
        tsPVAdd.Text = rm.GetString("LBL_AddAPVPanel")
        btnNewTurbine.ToolTipText = rm.GetString("LBL_AddATurbine")
        btnRemCirc.ToolTipText = rm.GetString("LBL_RemoveRenewable")
        btnCircExpand.ToolTipText = rm.GetString("LBL_Expand")
        btnCircCollapse.ToolTipText = rm.GetString("LBL_Collapse")
        btnCircRefresh.ToolTipText = rm.GetString("LBL_Refresh")
        tcCircName.Header = rm.GetString("LBL_SourceName")
        tcCircType.Header = rm.GetString("LBL_AreaM2")
        TreeColumn1.Header = rm.GetString("LBL_BuildingElement")

        ElectricalToolStripMenuItem.Text = rm.GetString("LBL_New")
        PVPanelToolStripMenuItem.Text = rm.GetString("LBL_PVPanel")
        TurbineToolStripMenuItem.Text = rm.GetString("LBL_Turbine")
        btnRemoveSystem.Text = rm.GetString("LBL_Remove")


        tcPVIrr.Header = rm.GetString("LBL_IrradianceWm2")
        tcPVEff.Header = rm.GetString("LBL_EfficiencyPC")
        tcTurbSpeed.Header = rm.GetString("LBL_WindSpeedMS")
        tcTurbEff.Header = rm.GetString("LBL_EfficiencyPC")

    End Sub

End Class
