' Lists the project's HVAC systems in a tree, lets the user change each system's type from a
' context menu, edits the selected members in a property grid, shows a matching schematic image
' and checks the values before the page is left. PopulateTree builds a two-level model from
' TheProject.Systems: system nodes carry their HVACSystem in Tag, and zone nodes beneath them
' carry the zone GUID string. A tree selection routes the matching members into pgComponents
' through SelectSystem, SelectSystems or SelectGroups, then redraws the schematic through
' UpdateSystemImage and GetSystemImage. AssignSystem builds a replacement object for the chosen
' type, carries the old system's name, zones and stored properties across, and swaps it into both
' TheProject.Systems and the existing tree node. ValidatePage re-runs Initialise, range-checks
' each system type's values, reports the first failure in a message box, and then requires at
' least one system that is not occupied-and-unheated.
Imports EDSL.Controls.Tree
Imports EDSL.Controls.Tree.NodeControls

<System.Runtime.InteropServices.ComVisible(False)> _
Public Class pnlStageSystems
    Inherits pnlBase
#Region "Local Classes"
    ''' <summary>
    ''' Model node used at both tree levels: a system node (IsSystem True) whose Tag holds the
    ''' HVACSystem, and a zone node whose Tag holds the zone GUID string. The tree control wraps
    ''' each one in a TreeNodeAdv whose own Tag points back to this SystemNode, which is why the
    ''' handlers below read nod.Tag.Tag to reach the system or GUID.
    ''' </summary>
    Private Class SystemNode
        Inherits Node
        ''' <summary>
        ''' Leaves IsSystemField False and TypeField Nothing, so a node built this way acts as a
        ''' zone node until IsSystem is set to True.
        ''' </summary>
        Public Sub New()
        End Sub
        ''' <summary>
        ''' The type and role go straight into the fields rather than through the properties, so a
        ''' zone node still stores the system's type string even though its Type getter hides it.
        ''' Tag is assigned before Name on purpose: the Name setter writes back into Tag.Name when
        ''' the node is a system node, so for PopulateTree's system nodes this writes sys.Name back
        ''' onto the same HVACSystem.
        ''' </summary>
        Public Sub New(ByVal txt As String, ByVal type As String, ByVal isSys As Boolean, ByVal tagObj As Object, ByVal img As Image)
            TypeField = type
            IsSystemField = isSys
            Me.Tag = tagObj
            Me.Image = img
            Me.Name = txt
        End Sub
        ''' <summary>
        ''' Shadows the base Name so that the node's name and its displayed Text are one value. The
        ''' value is typed Object and is passed through as is, so whatever is assigned becomes both
        ''' the tree text and, for a system node, the system's name.
        ''' </summary>
        Public Shadows Property Name() As Object
            Get
                Return MyBase.Text
            End Get
            Set(ByVal value As Object)
                MyBase.Text = value
                ' Only system nodes push the value into their Tag, through late binding: renaming
                ' a system node renames the HVACSystem it carries, while a zone node's Tag is a
                ' GUID string and is left alone.
                If Me.IsSystem() Then Me.Tag.Name = value
            End Set
        End Property
        ''' <summary>
        ''' Reports a type only for system nodes; for a zone node the getter returns Nothing and the
        ''' setter ignores the value. AssignSystem writes the new TypeStr here after it swaps a
        ''' system, which is allowed because it only does so for system nodes.
        ''' </summary>
        Public Shadows Property Type() As String
            Get
                Dim ret As String = Nothing
                If Me.IsSystem Then
                    ret = Me.TypeField
                End If
                Return ret
            End Get
            Set(ByVal value As String)
                If Me.IsSystem Then Me.TypeField = value
            End Set
        End Property
        Private TypeField As String
        ''' <summary>
        ''' Decides which role the node plays. The selection handler, the right-click check and
        ''' UpdateSystemImage all branch on it, and the Name and Type accessors use it to decide
        ''' whether Tag is an HVACSystem.
        ''' </summary>
        Public Property IsSystem() As Boolean
            Get
                Return IsSystemField
            End Get
            Set(ByVal value As Boolean)
                IsSystemField = value
            End Set
        End Property
        Private IsSystemField As Boolean
    End Class
#End Region
    ''' <summary>
    ''' One model is kept for the panel's lifetime: PopulateTree clears and refills its Nodes
    ''' instead of creating a new model, then hands it to the tree again.
    ''' </summary>
    Private WithEvents sysModel As New TreeModel
    ''' <summary>
    ''' Source of every localised caption and validation message in this panel; each lookup resolves
    ''' against the current thread's UI culture, which the constructor sets.
    ''' </summary>
    Private rm As System.Resources.ResourceManager = My.Resources.ResourceManager
    ''' <summary>
    ''' The bitmap currently displayed in imgSystem. UpdateSystemImage keeps it here so it can be
    ''' disposed once a newer image has replaced it.
    ''' </summary>
    Private shownImage As Image = Nothing
#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Sets the thread's UI culture from OurLanguage before InitializeComponent and before any
    ''' rm.GetString call, so the designer-built controls and every caption assigned below come from
    ''' that language's resources. Changing that order would leave some labels in the previous
    ''' culture.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        Threading.Thread.CurrentThread.CurrentUICulture = Globalization.CultureInfo.GetCultureInfo(OurLanguage)
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me.tcName.Header = rm.GetString("LBL_System")
        ' Column headers for the tree's two columns are taken from resources, like the menu
        ' captions that follow.
        Me.tcType.Header = rm.GetString("LBL_Type")

        ' Context-menu captions are filled from resources here; every one of these items is also
        ' wired to AssignSystem, which maps the clicked item back to a system class, so adding an
        ' item means updating both places.
        Me.ToolStripMenuItem1.Text = rm.GetString("LBL_CAVTerminal")
        Me.ToolStripMenuItem15.Text = rm.GetString("LBL_CAVWithReheat")
        Me.ToolStripMenuItem2.Text = rm.GetString("LBL_CAV")
        Me.ToolStripMenuItem3.Text = rm.GetString("LBL_ActiveChilledBeams")
        Me.ToolStripMenuItem4.Text = rm.GetString("LBL_DisplacementVentilation")
        Me.ToolStripMenuItem5.Text = rm.GetString("LBL_Fancoil")
        Me.FancoilHeatingOnlyToolStripMenuItem.Text = rm.GetString("LBL_FancoilHeatingOnly")
        Me.ToolStripMenuItem6.Text = rm.GetString("LBL_FATVAV")
        Me.PFPVAVToolStripMenuItem.Text = rm.GetString("LBL_PFPVAV")
        Me.ToolStripMenuItem7.Text = rm.GetString("LBL_MechanicalVentilation")
        Me.ToolStripMenuItem8.Text = rm.GetString("LBL_ExtractOnly")
        Me.ToolStripMenuItem9.Text = rm.GetString("LBL_MechanicalVentilationWithRecirc")
        Me.ToolStripMenuItem10.Text = rm.GetString("LBL_MixedMode")
        Me.ToolStripMenuItem11.Text = rm.GetString("LBL_NaturalVentilation")
        Me.ToolStripMenuItem12.Text = rm.GetString("LBL_VAV")
        Me.ToolStripMenuItem13.Text = rm.GetString("LBL_VRFWithNaturalVentilation")
        Me.ToolStripMenuItem16.Text = rm.GetString("LBL_VRFWithMechanicalVentilation")
        Me.ToolStripMenuItem14.Text = rm.GetString("LBL_OccupiedAndUnheated")

        ' Captions for the numbered baseline entries; Initialise hides the baseline parent item
        ' when the launch client is UKBRStudio.
        Me.BaselineSystemsToolStripMenuItem.Text = rm.GetString("LBL_901BaselineSystems")
        Me.ToolStripMenuItem18.Text = rm.GetString("LBL_1PTAC")
        Me.ToolStripMenuItem19.Text = rm.GetString("LBL_2PTHP")
        Me.ToolStripMenuItem20.Text = rm.GetString("LBL_3PSZAC")
        Me.ToolStripMenuItem21.Text = rm.GetString("LBL_4PSZHP")
        Me.PackagedVAVWithReheatToolStripMenuItem.Text = rm.GetString("LBL_5PackagedVAVWithReheat")
        Me.PackagedVAVWithPFPBoxesToolStripMenuItem.Text = rm.GetString("LBL_6PackagedVAVWithPFPBoxes")
        Me.VAVWithReheatToolStripMenuItem.Text = rm.GetString("LBL_7VAVWithReheat")
        Me.VAVWithToolStripMenuItem.Text = rm.GetString("LBL_8VAVWithPFPBoxes")

        ' The grouped mechanical-ventilation variants, including the fancoil one below, are hidden
        ' by Initialise for UKBRStudio.
        Me.VRFWithGroupedMechanicalVentilationToolStripMenuItem.Text = rm.GetString("LBL_VRFWithGroupedMechanicalVentilation")
        Me.ChilledBeamWithGroupedMechVentToolStripMenuItem.Text = rm.GetString("LBL_ChilledBeamWithGroupedMechVent")

        ' Captions for the two numbered NPO system entries, which AssignSystem maps to npoSystem9
        ' and npoSystem10.
        Me.NPOSys9MenuItem.Text = rm.GetString("LBL_9HeatingAndVentilation")
        Me.NPOSys10MenuItem.Text = rm.GetString("LBL_10HeatingAndVentilation")

        Me.FancoilWithGroupedMechVentToolStripMenuItem.Text = rm.GetString("LBL_FancoilWithGroupedMechVent")


    End Sub
#End Region
    ''' <summary>
    ''' Rebuilds the tree only once the panel has a parent, then limits the menu to the types
    ''' offered for the current launch client and makes pgComponents the active grid. It always
    ''' returns True. ValidatePage calls it again so the tree reflects the project before checking.
    ''' </summary>
    Public Overrides Function Initialise() As Boolean
        If Not Me.Parent Is Nothing Then Me.PopulateTree()
        Select Case LaunchClient()
            ' UKBRStudio hides the baseline submenu, the PFPVAV item and the three grouped
            ' mechanical-ventilation types.
            Case LaunchClientType.UKBRStudio
                BaselineSystemsToolStripMenuItem.Visible = False
                PFPVAVToolStripMenuItem.Visible = False
                VRFWithGroupedMechanicalVentilationToolStripMenuItem.Visible = False
                ChilledBeamWithGroupedMechVentToolStripMenuItem.Visible = False
                FancoilWithGroupedMechVentToolStripMenuItem.Visible = False
            ' Every other client keeps those entries and hides only the active chilled beams item.
            Case Else
                ToolStripMenuItem3.Visible = False

        End Select
        ActiveGrid = pgComponents
        Return True
    End Function
    ''' <summary>
    ''' Rebuilds the model from TheProject.Systems in collection order. Systems of type
    ''' sysUnassigned are skipped entirely, so neither they nor their zones appear. Each remaining
    ''' system becomes a top-level node with its zones as children.
    ''' </summary>
    Public Sub PopulateTree()
        Dim node As SystemNode
        Me.sysModel.Nodes.Clear()
        For Each sys As HVACSystem In TheProject.Systems
            If sys.Type <> SystemType.sysUnassigned Then
                ' A system node carries the HVACSystem itself as Tag and the 'system' image from
                ' imgs; passing True makes the constructor's Name assignment write sys.Name back
                ' onto sys.
                node = New SystemNode(sys.Name, sys.TypeStr, True, sys, imgs.Images.Item("system"))
                Me.sysModel.Nodes.Add(node)
                For Each z As Zone In sys.Zones
                    ' Zone nodes get the system's type string and the 'group' image. Since isSys
                    ' is False their Tag stays the zone GUID string, which SelectionChanged later
                    ' resolves to a member through FindMemberByGUID.
                    Dim grpNode As New SystemNode(z.Name, sys.TypeStr, False, z.GUID, imgs.Images.Item("group"))
                    node.Nodes.Add(grpNode)
                Next z
            End If
        Next sys
        ' Assigning the model makes the control build its TreeNodeAdv wrappers. The first
        ' top-level node is then selected when one exists; with no listed systems nothing is
        ' selected.
        Me.tvwSystems.Model = sysModel
        If Me.tvwSystems.Root.Children.Count > 0 Then Me.tvwSystems.SelectedNode = Me.tvwSystems.Root.Children.Item(0)
    End Sub

    ''' <summary>
    ''' Loads whatever the tree selection refers to into the grid and then refreshes the schematic.
    ''' There are three outcomes. If several nodes are selected and all are system nodes,
    ''' SelectSystems shows all of them. If the first node is a system node otherwise, SelectSystem
    ''' shows that one system even if other nodes are also selected. If the first node is a zone
    ''' node, SelectGroups shows the members found by GUID.
    ''' </summary>
    Private Sub tvwSystems_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvwSystems.SelectionChanged
        If Me.tvwSystems.SelectedNode Is Nothing Then Exit Sub
        If Me.tvwSystems.SelectedNode.Tag Is Nothing Then Exit Sub
        ' Only item 0 of SelectedNodes decides between the system and zone branches; the rest are
        ' used only to collect systems or GUIDs.
        Dim nodes As ObjectModel.ReadOnlyCollection(Of TreeNodeAdv) = Me.tvwSystems.SelectedNodes
        Dim firstNode As SystemNode = CType(nodes.Item(0).Tag, SystemNode)
        If firstNode.Tag Is Nothing Then Return
        Dim grp As New ObjectModel.Collection(Of HVACSystemMember)
        Dim sys As HVACSystem
        Dim bolAreSystems As Boolean = True
        Dim sysList As New ObjectModel.Collection(Of HVACSystem)
        ' Multi-selection counts as a batch of systems only if every node is a system node. One
        ' zone node among them stops the scan, and control falls to the single-system or group
        ' path. Example: selecting System A, System B and a zone of A gives bolAreSystems False,
        ' so only System A is shown.
        If nodes.Count > 1 Then
            For Each nod As TreeNodeAdv In nodes
                Dim s As SystemNode = CType(nod.Tag, SystemNode)
                If Not s.IsSystem Then
                    bolAreSystems = False
                    Exit For
                Else
                    sysList.Add(CType(s.Tag, HVACSystem))
                End If
            Next nod
        Else
            ' A single selected node never takes the batch path, so a lone system goes through
            ' SelectSystem.
            bolAreSystems = False
        End If
        If firstNode.IsSystem Then
            If bolAreSystems Then
                SelectSystems(sysList)
            Else
                sys = CType(firstNode.Tag, HVACSystem)
                SelectSystem(sys)
            End If
        Else
            'Group is selected so create a collection of members (from each sys if more than 1 are selected) and pass to Select Groups
            Dim tagtext As String = CType(firstNode.Tag, String)
            ' The owning system is taken from the first selected zone's parent node. Every
            ' selected node's GUID (nod.Tag.Tag) is looked up among that one system's members, in
            ' selection order.
            sys = CType(firstNode.Parent.Tag, HVACSystem)
            For Each nod As TreeNodeAdv In nodes
                grp.Add(sys.FindMemberByGUID(CType(nod.Tag.Tag, String)))
            Next
            SelectGroups(grp)
        End If

        ' Runs after the grid is loaded; UpdateSystemImage follows the primary selected node, or
        ' that node's parent system when it is a zone.
        UpdateSystemImage()
        Me.pgComponents.ExpandAllGridItems()
    End Sub

    ''' <summary>
    ''' Handles every type entry in the context menu. For each selected tree node it builds a fresh
    ''' object of the chosen class. If that object's TypeStr differs from the current system's, it
    ''' moves the old system's identity, zones and stored properties to it and swaps it into the
    ''' project and the tree. Choosing the type a system already has leaves that system untouched,
    ''' so its settings are kept.
    ''' </summary>
    Private Sub AssignSystem(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem3.Click, ToolStripMenuItem2.Click, ToolStripMenuItem1.Click, ToolStripMenuItem16.Click, ToolStripMenuItem15.Click, ToolStripMenuItem14.Click, ToolStripMenuItem13.Click, ToolStripMenuItem12.Click, ToolStripMenuItem11.Click, ToolStripMenuItem10.Click, ToolStripMenuItem9.Click, ToolStripMenuItem8.Click, ToolStripMenuItem7.Click, ToolStripMenuItem6.Click, ToolStripMenuItem5.Click, ToolStripMenuItem4.Click, ToolStripMenuItem21.Click, ToolStripMenuItem20.Click, ToolStripMenuItem19.Click, ToolStripMenuItem18.Click, FancoilHeatingOnlyToolStripMenuItem.Click, PFPVAVToolStripMenuItem.Click, PackagedVAVWithReheatToolStripMenuItem.Click, PackagedVAVWithPFPBoxesToolStripMenuItem.Click, VAVWithReheatToolStripMenuItem.Click, VAVWithToolStripMenuItem.Click, VRFWithGroupedMechanicalVentilationToolStripMenuItem.Click, ChilledBeamWithGroupedMechVentToolStripMenuItem.Click, NPOSys9MenuItem.Click, NPOSys10MenuItem.Click, FancoilWithGroupedMechVentToolStripMenuItem.Click
        Dim sysStage As HVACSystem
        For Each nod As TreeNodeAdv In Me.tvwSystems.SelectedNodes
            Dim newSys As HVACSystem = Nothing
            ' Select Case True runs the first Case whose comparison is True, so each menu item
            ' maps to one class. The npo classes take TheProject in their constructors; the other
            ' classes are created without arguments.
            Select Case True        'This is working with 2 systems selected - all have to be the same though
                Case sender.Equals(ToolStripMenuItem1) ' "CAV (Terminal)"
                    newSys = New sysCAVTerminal
                Case sender.Equals(ToolStripMenuItem2) ' "CAV"
                    newSys = New sysCAVRooftop
                Case sender.Equals(ToolStripMenuItem3) ' "Active Chilled Beams"
                    newSys = New sysChilledCeilingChilledBeam
                Case sender.Equals(ToolStripMenuItem4) ' "Displacement Ventilation"
                    newSys = New sysDisplacementVent
                Case sender.Equals(ToolStripMenuItem5) ' "Fancoil"
                    newSys = New sysFancoil
                Case sender.Equals(ToolStripMenuItem6) ' "FATVAV"
                    newSys = New sysFATVAV
                Case sender.Equals(ToolStripMenuItem7) ' "Mechanical Ventilation"
                    newSys = New sysMechVent
                Case sender.Equals(ToolStripMenuItem8) ' "Extract Only"
                    newSys = New sysExtractOnly
                Case sender.Equals(ToolStripMenuItem9) ' Mechanical Ventilation with Recirc
                    newSys = New sysMechVentRecirc
                Case sender.Equals(ToolStripMenuItem10) ' Mixed Mode
                    newSys = New sysMixedMode
                Case sender.Equals(ToolStripMenuItem11) ' Natural Ventilation
                    newSys = New sysNatVent
                Case sender.Equals(ToolStripMenuItem12) ' "VAV"
                    newSys = New sysVAV
                Case sender.Equals(ToolStripMenuItem13) ' "VRF With Natural Ventilation"
                    newSys = New sysVRF
                Case sender.Equals(ToolStripMenuItem14)
                    newSys = New sysOccupiedUnheated
                Case sender.Equals(ToolStripMenuItem15) ' "CAV (with reheat)"
                    newSys = New sysCAVReheat
                Case sender.Equals(ToolStripMenuItem16) ' "VRF with Mechanical Ventilation"
                    newSys = New sysVRFMechVent
                Case sender.Equals(FancoilHeatingOnlyToolStripMenuItem)
                    newSys = New sysFancoilHeatingOnly
                Case sender.Equals(PFPVAVToolStripMenuItem)
                    newSys = New sysPFPVAV
                Case sender.Equals(ToolStripMenuItem18)
                    newSys = New npoPTAC(TheProject)
                Case sender.Equals(ToolStripMenuItem19)
                    newSys = New npoPTHP(TheProject)
                Case sender.Equals(ToolStripMenuItem20)
                    newSys = New npoPSZAC(TheProject)
                Case sender.Equals(ToolStripMenuItem21)
                    newSys = New npoPSZHP(TheProject)
                Case sender.Equals(PackagedVAVWithReheatToolStripMenuItem)
                    newSys = New npoPackVAVReheat(TheProject)
                Case sender.Equals(PackagedVAVWithPFPBoxesToolStripMenuItem)
                    newSys = New npoPackVAVPFP(TheProject)
                Case sender.Equals(VAVWithReheatToolStripMenuItem)
                    newSys = New npoVAVReheat(TheProject)
                Case sender.Equals(VAVWithToolStripMenuItem)
                    newSys = New npoVAVPFP(TheProject)
                Case sender.Equals(VRFWithGroupedMechanicalVentilationToolStripMenuItem)
                    newSys = New sysVRFGrpMechVent
                Case sender.Equals(ChilledBeamWithGroupedMechVentToolStripMenuItem)
                    newSys = New sysChilledBeamGrp
                Case sender.Equals(NPOSys9MenuItem)
                    newSys = New npoSystem9(TheProject)
                Case sender.Equals(NPOSys10MenuItem)
                    newSys = New npoSystem10(TheProject)
                Case sender.Equals(FancoilWithGroupedMechVentToolStripMenuItem)
                    newSys = New sysFancoilGrp
            End Select
            ' The system currently held by the node's model node is read through the double Tag:
            ' the TreeNodeAdv's Tag is the SystemNode, and its Tag is the HVACSystem.
            sysStage = CType(nod.Tag.tag, HVACSystem)
            If sysStage.TypeStr <> newSys.TypeStr Then
                ' Order matters here. The old system's transfer store is refreshed before
                ' ClearSystem runs, and the same store is handed to newSys. It is applied only
                ' after Name, Description, Multiplicity and Zones have been copied across.
                sysStage.UpdatePropertyTransferStore()
                sysStage.ClearSystem(newSys.Type)
                newSys.Name = sysStage.Name
                newSys.Description = sysStage.Description
                newSys.Multiplicity = sysStage.Multiplicity
                newSys.Zones = sysStage.Zones
                newSys.PropertyTransferStore = sysStage.PropertyTransferStore
                newSys.ApplyPropertyTransferStore()
                If LaunchClient() = LaunchClientType.UKBRStudio Then
                    ' Only UKBRStudio runs this extra initialisation, and only on the first
                    ' member; First() requires the new system to have at least one member by this
                    ' point.
                    newSys.Members.First().InitBRUKL()
                End If
                ' The project collection is updated by removing the old object and adding the new
                ' one, while the tree's existing node is updated in place rather than rebuilt.
                TheProject.Systems.Remove(sysStage)
                TheProject.Systems.Add(newSys)
                ' The existing model node is reused: its Type is rewritten, which is allowed
                ' because it is a system node, and its Tag is redirected to newSys, so later
                ' selection and image code read the new object.
                Dim node As SystemNode = CType(nod.Tag, SystemNode)
                node.Type = newSys.TypeStr
                node.Tag = newSys
            End If
        Next nod
        ' Refresh repaints the changed names and types. The grid and schematic are then reloaded
        ' from the primary selected node alone, even when several systems were changed in one
        ' click.
        Me.tvwSystems.Refresh()
        Dim n As HVACSystem = CType(tvwSystems.SelectedNode.Tag.Tag, HVACSystem)
        SelectSystem(n)
        UpdateSystemImage()
        Me.pgComponents.ExpandAllGridItems()
    End Sub

    ''' <summary>
    ''' Opens the system-type menu on a right-click, but only when the tree's current SelectedNode
    ''' is a system node. The check uses the selection rather than the clicked node, and the menu
    ''' appears at the screen cursor position.
    ''' </summary>
    Private Sub tvwSystems_NodeMouseClick(ByVal sender As Object, ByVal e As EDSL.Controls.Tree.TreeNodeAdvMouseEventArgs) Handles tvwSystems.NodeMouseClick
        If e.Button <> MouseButtons.Right Then Exit Sub
        If Me.tvwSystems.SelectedNode Is Nothing Then Exit Sub
        Dim selNode As SystemNode = CType(tvwSystems.SelectedNode.Tag, SystemNode)
        If Not selNode.IsSystem Then Exit Sub
        Me.mnuSystems.Show(Cursor.Position.X, Cursor.Position.Y)
    End Sub

    ''' <summary>
    ''' Expands every collapsed ancestor of a grid item from the top down. The recursive call runs
    ''' before this level's Expanded is set, so the outermost collapsed ancestor opens first.
    ''' Recursion stops at the first ancestor that is already expanded.
    ''' </summary>
    Private Sub ExpandParents(ByVal gridItem As System.Windows.Forms.GridItem)
        If Not gridItem.Parent.Expanded Then
            ExpandParents(gridItem.Parent)
            gridItem.Parent.Expanded = True
        End If
    End Sub
    ''' <summary>
    ''' Returns False if any range check fails or if no system other than occupied-and-unheated
    ''' exists. The first loop stops at the first failing value across all systems and shows one
    ''' message for it. Types with no Case here, such as the baseline, grouped and PFPVAV systems,
    ''' pass that loop without checks.
    ''' </summary>
    Public Overrides Function ValidatePage() As Boolean
        Dim result As Boolean = True
        Me.Initialise()
        For Each stage2Sys As HVACSystem In TheProject.Systems
            ' Two patterns follow. Where values live on members, Exit For leaves only the member
            ' loop, and the 'If Not result Then Exit For' after that loop leaves the system loop.
            ' Where values live on the system itself, Exit For sits directly inside Select Case,
            ' which is not a loop, so it leaves the system loop at once.
            Select Case stage2Sys.Type
                Case SystemType.sysChilledCeilingChilledBeam
                    Dim chilledBeamSystem As sysChilledCeilingChilledBeam = CType(stage2Sys, sysChilledCeilingChilledBeam)
                    For Each member As sysChilledCeilingChilledBeamMember In chilledBeamSystem.Members
                        ' Sensible efficiency is checked as a fraction from 0 to 1 inclusive: 0.75
                        ' passes, -0.1 fails this lower check and 1.2 fails the upper one.
                        ' Per-member messages name the member's zone.
                        If member.Exchanger.SensibleEfficiency < 0 Then
                            MsgBox(String.Format(rm.GetString("FMT_ExchangerSensEffForNameMustBeNoLessThan0"), member.Zone.Name))
                            result = False
                            Exit For
                        End If
                        If member.Exchanger.SensibleEfficiency > 1 Then
                            MsgBox(String.Format(rm.GetString("FMT_ExchangerSensEffForNameMustBeNoGreaterThan1"), member.Zone.Name))
                            result = False
                            Exit For
                        End If
                        ' The exchanger setpoint and the fan SFP values allow 0 and reject only
                        ' negatives.
                        If member.Exchanger.Setpoint < 0 Then
                            MsgBox(String.Format(rm.GetString("FMT_ExchangerSetpointForNameMustBeNoLessThan0"), member.Zone.Name))
                            result = False
                            Exit For
                        End If
                        If member.ExtractFan.SFP < 0 Then
                            MsgBox(String.Format(rm.GetString("FMT_ExtractFanSFPForNameMustBeNoLessThan0"), member.Zone.Name))
                            result = False
                            Exit For
                        End If
                        If member.FreshAirFan.SFP < 0 Then
                            MsgBox(String.Format(rm.GetString("FMT_FreshAirFanSFPForNameMustBeNoLessThan0"), member.Zone.Name))
                            result = False
                            Exit For
                        End If
                        ' A multiplicity below 1 fails, so 0 or a negative count is rejected.
                        ' Unlike the checks above it, this message names the system rather than
                        ' the zone.
                        If member.Multiplicity < 1 Then
                            MsgBox(String.Format(rm.GetString("FMT_MultiplicityForNameMustBeAWholeNumberNoLessThan1"), chilledBeamSystem.Name))
                            result = False
                            Exit For
                        End If
                    Next
                    If Not result Then Exit For
                Case SystemType.sysCAVRooftop
                    Dim cavRoofSystem As sysCAVRooftop = CType(stage2Sys, sysCAVRooftop)
                    For Each member As sysCAVRooftopMember In cavRoofSystem.Members
                        If member.Exchanger.SensibleEfficiency < 0 Then
                            MsgBox(String.Format(rm.GetString("FMT_ExchangerSensEffForNameMustBeNoLessThan0"), member.Zone.Name))
                            result = False
                            Exit For
                        End If
                        If member.Exchanger.SensibleEfficiency > 1 Then
                            MsgBox(String.Format(rm.GetString("FMT_ExchangerSensEffForNameMustBeNoGreaterThan1"), member.Zone.Name))
                            result = False
                            Exit For
                        End If
                        If member.Exchanger.Setpoint < 0 Then
                            MsgBox(String.Format(rm.GetString("FMT_ExchangerSetpointForNameMustBeNoLessThan0"), member.Zone.Name))
                            result = False
                            Exit For
                        End If
                        If member.ExtractFan.SFP < 0 Then
                            MsgBox(String.Format(rm.GetString("FMT_ExtractFanSFPForNameMustBeNoLessThan0"), member.Zone.Name))
                            result = False
                            Exit For
                        End If
                        If member.FreshAirFan.SFP < 0 Then
                            MsgBox(String.Format(rm.GetString("FMT_FreshAirFanSFPForNameMustBeNoLessThan0"), member.Zone.Name))
                            result = False
                            Exit For
                        End If
                        ' Coil DeltaT must be strictly positive: 0 fails here, whereas 0 is
                        ' accepted for SFP and setpoint.
                        If member.HeatingCoil.DeltaT <= 0 Then
                            MsgBox(String.Format(rm.GetString("FMT_HeatingCoilDeltaTForNameMustBeGreaterThan0"), member.Zone.Name))
                            result = False
                            Exit For
                        End If
                        If member.CoolingCoil.DeltaT <= 0 Then
                            MsgBox(String.Format(rm.GetString("FMT_CoolingCoilDeltaTForNameMustBeGreaterThan0"), member.Zone.Name))
                            result = False
                            Exit For
                        End If
                        If member.Multiplicity < 1 Then
                            MsgBox(String.Format(rm.GetString("FMT_MultiplicityForNameMustBeAWholeNumberNoLessThan1"), cavRoofSystem.Name))
                            result = False
                            Exit For
                        End If
                    Next
                    If Not result Then Exit For
                Case SystemType.sysCAVReheat
                    Dim cavSystem As sysCAVReheat = CType(stage2Sys, sysCAVReheat)
                    ' CAV with reheat keeps its exchanger, fans, coils and multiplicity on the
                    ' system itself, so these checks use the system name and there is no member
                    ' loop.
                    If cavSystem.Exchanger.SensibleEfficiency < 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_ExchangerSensEffForNameMustBeNoLessThan0"), cavSystem.Name))
                        result = False
                        Exit For
                    End If
                    If cavSystem.Exchanger.SensibleEfficiency > 1 Then
                        MsgBox(String.Format(rm.GetString("FMT_ExchangerSensEffForNameMustBeNoGreaterThan1"), cavSystem.Name))
                        result = False
                        Exit For
                    End If
                    If cavSystem.Exchanger.Setpoint < 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_ExchangerSetpointForNameMustBeNoLessThan0"), cavSystem.Name))
                        result = False
                        Exit For
                    End If
                    If cavSystem.ExtractFan.SFP < 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_ExtractFanSFPForNameMustBeNoLessThan0"), cavSystem.Name))
                        result = False
                        Exit For
                    End If
                    If cavSystem.FreshAirFan.SFP < 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_FreshAirFanSFPForNameMustBeNoLessThan0"), cavSystem.Name))
                        result = False
                        Exit For
                    End If
                    If cavSystem.HeatingCoil.DeltaT <= 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_HeatingCoilDeltaTForNameMustBeGreaterThan0"), cavSystem.Name))
                        result = False
                        Exit For
                    End If
                    If cavSystem.CoolingCoil.DeltaT <= 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_CoolingCoilDeltaTForNameMustBeGreaterThan0"), cavSystem.Name))
                        result = False
                        Exit For
                    End If
                    If cavSystem.Multiplicity < 1 Then
                        MsgBox(String.Format(rm.GetString("FMT_MultiplicityForNameMustBeAWholeNumberNoLessThan1"), cavSystem.Name))
                        result = False
                        Exit For
                    End If

                ' CAV terminal checks its system-level plant first and then each member's terminal
                ' fan. A system-level failure leaves the system loop before the member loop runs.
                Case SystemType.sysCAVTerminal
                    Dim cavSystem As sysCAVTerminal = CType(stage2Sys, sysCAVTerminal)
                    If cavSystem.Exchanger.SensibleEfficiency < 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_ExchangerSensEffForNameMustBeNoLessThan0"), cavSystem.Name))
                        result = False
                        Exit For
                    End If
                    If cavSystem.Exchanger.SensibleEfficiency > 1 Then
                        MsgBox(String.Format(rm.GetString("FMT_ExchangerSensEffForNameMustBeNoGreaterThan1"), cavSystem.Name))
                        result = False
                        Exit For
                    End If
                    If cavSystem.Exchanger.Setpoint < 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_ExchangerSetpointForNameMustBeNoLessThan0"), cavSystem.Name))
                        result = False
                        Exit For
                    End If
                    If cavSystem.ExtractFan.SFP < 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_ExtractFanSFPForNameMustBeNoLessThan0"), cavSystem.Name))
                        result = False
                        Exit For
                    End If
                    If cavSystem.FreshAirFan.SFP < 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_FreshAirFanSFPForNameMustBeNoLessThan0"), cavSystem.Name))
                        result = False
                        Exit For
                    End If
                    If cavSystem.HeatingCoil.DeltaT <= 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_HeatingCoilDeltaTForNameMustBeGreaterThan0"), cavSystem.Name))
                        result = False
                        Exit For
                    End If
                    If cavSystem.CoolingCoil.DeltaT <= 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_CoolingCoilDeltaTForNameMustBeGreaterThan0"), cavSystem.Name))
                        result = False
                        Exit For
                    End If
                    If cavSystem.Multiplicity < 1 Then
                        MsgBox(String.Format(rm.GetString("FMT_MultiplicityForNameMustBeAWholeNumberNoLessThan1"), cavSystem.Name))
                        result = False
                        Exit For
                    End If
                    For Each member As sysCAVTerminalMember In cavSystem.Members
                        If member.TerminalFan.SFP < 0 Then
                            MsgBox(String.Format(rm.GetString("FMT_TerminalFanSFPForNameMustBeNoLessThan0"), member.Zone.Name))
                            result = False
                            Exit For
                        End If
                        ' Terminal fan flow rate must be above 0, whereas the extract-only flow
                        ' rate check below accepts 0.
                        If member.TerminalFan.FlowRate <= 0 Then
                            MsgBox(String.Format(rm.GetString("FMT_TerminalFanFlowRateForNameMustBeGreaterThan0"), member.Zone.Name))
                            result = False
                            Exit For
                        End If
                    Next
                    If Not result Then Exit For
                Case SystemType.sysDisplacementVent
                    Dim dispVentSystem As sysDisplacementVent = CType(stage2Sys, sysDisplacementVent)
                    For Each member As sysDisplacementVentMember In dispVentSystem.Members
                        If member.Exchanger.SensibleEfficiency < 0 Then
                            MsgBox(String.Format(rm.GetString("FMT_ExchangerSensEffForNameMustBeNoLessThan0"), member.Zone.Name))
                            result = False
                            Exit For
                        End If
                        If member.Exchanger.SensibleEfficiency > 1 Then
                            MsgBox(String.Format(rm.GetString("FMT_ExchangerSensEffForNameMustBeNoGreaterThan1"), member.Zone.Name))
                            result = False
                            Exit For
                        End If
                        If member.Exchanger.Setpoint < 0 Then
                            MsgBox(String.Format(rm.GetString("FMT_ExchangerSetpointForNameMustBeNoLessThan0"), member.Zone.Name))
                            result = False
                            Exit For
                        End If
                        If member.ExtractFan.SFP < 0 Then
                            MsgBox(String.Format(rm.GetString("FMT_ExtractFanSFPForNameMustBeNoLessThan0"), member.Zone.Name))
                            result = False
                            Exit For
                        End If
                        If member.FreshAirFan.SFP < 0 Then
                            MsgBox(String.Format(rm.GetString("FMT_FreshAirFanSFPForNameMustBeNoLessThan0"), member.Zone.Name))
                            result = False
                            Exit For
                        End If
                        If member.Multiplicity < 1 Then
                            MsgBox(String.Format(rm.GetString("FMT_MultiplicityForNameMustBeAWholeNumberNoLessThan1"), dispVentSystem.Name))
                            result = False
                            Exit For
                        End If
                    Next
                    If Not result Then Exit For
                ' Fancoil members add a terminal fan SFP check to the exchanger and fan checks; no
                ' coil or flow rate checks apply.
                Case SystemType.sysFancoil
                    Dim fancoilSystem As sysFancoil = CType(stage2Sys, sysFancoil)
                    For Each member As sysFancoilMember In fancoilSystem.Members
                        If member.Exchanger.SensibleEfficiency < 0 Then
                            MsgBox(String.Format(rm.GetString("FMT_ExchangerSensEffForNameMustBeNoLessThan0"), member.Zone.Name))
                            result = False
                            Exit For
                        End If
                        If member.Exchanger.SensibleEfficiency > 1 Then
                            MsgBox(String.Format(rm.GetString("FMT_ExchangerSensEffForNameMustBeNoGreaterThan1"), member.Zone.Name))
                            result = False
                            Exit For
                        End If
                        If member.Exchanger.Setpoint < 0 Then
                            MsgBox(String.Format(rm.GetString("FMT_ExchangerSetpointForNameMustBeNoLessThan0"), member.Zone.Name))
                            result = False
                            Exit For
                        End If
                        If member.ExtractFan.SFP < 0 Then
                            MsgBox(String.Format(rm.GetString("FMT_ExtractFanSFPForNameMustBeNoLessThan0"), member.Zone.Name))
                            result = False
                            Exit For
                        End If
                        If member.FreshAirFan.SFP < 0 Then
                            MsgBox(String.Format(rm.GetString("FMT_FreshAirFanSFPForNameMustBeNoLessThan0"), member.Zone.Name))
                            result = False
                            Exit For
                        End If
                        If member.TerminalFan.SFP < 0 Then
                            MsgBox(String.Format(rm.GetString("FMT_TerminalFanSFPForNameMustBeNoLessThan0"), member.Zone.Name))
                            result = False
                            Exit For
                        End If
                        If member.Multiplicity < 1 Then
                            MsgBox(String.Format(rm.GetString("FMT_MultiplicityForNameMustBeAWholeNumberNoLessThan1"), fancoilSystem.Name))
                            result = False
                            Exit For
                        End If
                    Next
                    If Not result Then Exit For

                ' FATVAV follows the same two-stage layout as CAV terminal: system-level plant and
                ' multiplicity first, then each member's terminal fan SFP and flow rate.
                Case SystemType.sysFATVAV
                    Dim fatvavSystem As sysFATVAV = CType(stage2Sys, sysFATVAV)
                    If fatvavSystem.Exchanger.SensibleEfficiency < 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_ExchangerSensEffForNameMustBeNoLessThan0"), fatvavSystem.Name))
                        result = False
                        Exit For
                    End If
                    If fatvavSystem.Exchanger.SensibleEfficiency > 1 Then
                        MsgBox(String.Format(rm.GetString("FMT_ExchangerSensEffForNameMustBeNoGreaterThan1"), fatvavSystem.Name))
                        result = False
                        Exit For
                    End If
                    If fatvavSystem.Exchanger.Setpoint < 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_ExchangerSetpointForNameMustBeNoLessThan0"), fatvavSystem.Name))
                        result = False
                        Exit For
                    End If
                    If fatvavSystem.ExtractFan.SFP < 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_ExtractFanSFPForNameMustBeNoLessThan0"), fatvavSystem.Name))
                        result = False
                        Exit For
                    End If
                    If fatvavSystem.FreshAirFan.SFP < 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_FreshAirFanSFPForNameMustBeNoLessThan0"), fatvavSystem.Name))
                        result = False
                        Exit For
                    End If
                    If fatvavSystem.HeatingCoil.DeltaT <= 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_HeatingCoilDeltaTForNameMustBeGreaterThan0"), fatvavSystem.Name))
                        result = False
                        Exit For
                    End If
                    If fatvavSystem.CoolingCoil.DeltaT <= 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_CoolingCoilDeltaTForNameMustBeGreaterThan0"), fatvavSystem.Name))
                        result = False
                        Exit For
                    End If
                    If fatvavSystem.Multiplicity < 1 Then
                        MsgBox(String.Format(rm.GetString("FMT_MultiplicityForNameMustBeAWholeNumberNoLessThan1"), fatvavSystem.Name))
                        result = False
                        Exit For
                    End If
                    For Each member As sysFATVAVMember In fatvavSystem.Members
                        If member.TerminalFan.SFP < 0 Then
                            MsgBox(String.Format(rm.GetString("FMT_TerminalFanSFPForNameMustBeNoLessThan0"), member.Zone.Name))
                            result = False
                            Exit For
                        End If
                        If member.TerminalFan.FlowRate <= 0 Then
                            MsgBox(String.Format(rm.GetString("FMT_TerminalFanFlowRateForNameMustBeGreaterThan0"), member.Zone.Name))
                            result = False
                            Exit For
                        End If
                    Next
                    If Not result Then Exit For
                ' Heating-only fancoil members get the same checks as the fancoil members above.
                Case SystemType.sysFancoilHeatingOnly
                    Dim hotWaterSystem As sysFancoilHeatingOnly = CType(stage2Sys, sysFancoilHeatingOnly)
                    For Each member As sysFancoilHeatingOnlyMember In hotWaterSystem.Members
                        If member.Exchanger.SensibleEfficiency < 0 Then
                            MsgBox(String.Format(rm.GetString("FMT_ExchangerSensEffForNameMustBeNoLessThan0"), member.Zone.Name))
                            result = False
                            Exit For
                        End If
                        If member.Exchanger.SensibleEfficiency > 1 Then
                            MsgBox(String.Format(rm.GetString("FMT_ExchangerSensEffForNameMustBeNoGreaterThan1"), member.Zone.Name))
                            result = False
                            Exit For
                        End If
                        If member.Exchanger.Setpoint < 0 Then
                            MsgBox(String.Format(rm.GetString("FMT_ExchangerSetpointForNameMustBeNoLessThan0"), member.Zone.Name))
                            result = False
                            Exit For
                        End If
                        If member.ExtractFan.SFP < 0 Then
                            MsgBox(String.Format(rm.GetString("FMT_ExtractFanSFPForNameMustBeNoLessThan0"), member.Zone.Name))
                            result = False
                            Exit For
                        End If
                        If member.FreshAirFan.SFP < 0 Then
                            MsgBox(String.Format(rm.GetString("FMT_FreshAirFanSFPForNameMustBeNoLessThan0"), member.Zone.Name))
                            result = False
                            Exit For
                        End If
                        If member.TerminalFan.SFP < 0 Then
                            MsgBox(String.Format(rm.GetString("FMT_TerminalFanSFPForNameMustBeNoLessThan0"), member.Zone.Name))
                            result = False
                            Exit For
                        End If
                        If member.Multiplicity < 1 Then
                            MsgBox(String.Format(rm.GetString("FMT_MultiplicityForNameMustBeAWholeNumberNoLessThan1"), hotWaterSystem.Name))
                            result = False
                            Exit For
                        End If
                    Next
                    If Not result Then Exit For
                Case SystemType.sysMechVent
                    Dim mechVentSystem As sysMechVent = CType(stage2Sys, sysMechVent)
                    For Each member As sysMechVentMember In mechVentSystem.Members
                        If member.Exchanger.SensibleEfficiency < 0 Then
                            MsgBox(String.Format(rm.GetString("FMT_ExchangerSensEffForNameMustBeNoLessThan0"), member.Zone.Name))
                            result = False
                            Exit For
                        End If
                        If member.Exchanger.SensibleEfficiency > 1 Then
                            MsgBox(String.Format(rm.GetString("FMT_ExchangerSensEffForNameMustBeNoGreaterThan1"), member.Zone.Name))
                            result = False
                            Exit For
                        End If
                        If member.Exchanger.Setpoint < 0 Then
                            MsgBox(String.Format(rm.GetString("FMT_ExchangerSetpointForNameMustBeNoLessThan0"), member.Zone.Name))
                            result = False
                            Exit For
                        End If
                        If member.ExtractFan.SFP < 0 Then
                            MsgBox(String.Format(rm.GetString("FMT_ExtractFanSFPForNameMustBeNoLessThan0"), member.Zone.Name))
                            result = False
                            Exit For
                        End If
                        If member.FreshAirFan.SFP < 0 Then
                            MsgBox(String.Format(rm.GetString("FMT_FreshAirFanSFPForNameMustBeNoLessThan0"), member.Zone.Name))
                            result = False
                            Exit For
                        End If
                        If member.Multiplicity < 1 Then
                            MsgBox(String.Format(rm.GetString("FMT_MultiplicityForNameMustBeAWholeNumberNoLessThan1"), mechVentSystem.Name))
                            result = False
                            Exit For
                        End If
                    Next
                    If Not result Then Exit For
                ' Extract-only members have only extract fan SFP, extract fan flow rate (0
                ' allowed) and multiplicity checked, and every message here names the system
                ' rather than the zone.
                Case SystemType.sysExtractOnly
                    Dim extractOnlySystem As sysExtractOnly = CType(stage2Sys, sysExtractOnly)
                    For Each member As sysExtractOnlyMember In extractOnlySystem.Members
                        If member.ExtractFan.SFP < 0 Then
                            MsgBox(String.Format(rm.GetString("FMT_ExtractFanSFPForNameMustBeNoLessThan0"), extractOnlySystem.Name))
                            result = False
                            Exit For
                        End If
                        If member.ExtractFan.FlowRate < 0 Then
                            MsgBox(String.Format(rm.GetString("FMT_ExtractFanFlowRateForNameMustBeNoLessThan0"), extractOnlySystem.Name))
                            result = False
                            Exit For
                        End If
                        If member.Multiplicity < 1 Then
                            MsgBox(String.Format(rm.GetString("FMT_MultiplicityForNameMustBeAWholeNumberNoLessThan1"), extractOnlySystem.Name))
                            result = False
                            Exit For
                        End If
                    Next
                    If Not result Then Exit For
                ' Mechanical ventilation with recirculation is checked at system level. Of the
                ' coils, only its heating coil DeltaT is tested.
                Case SystemType.sysMechVentRecirc
                    Dim mvwrSystem As sysMechVentRecirc = CType(stage2Sys, sysMechVentRecirc)
                    If mvwrSystem.Exchanger.SensibleEfficiency < 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_ExchangerSensEffForNameMustBeNoLessThan0"), mvwrSystem.Name))
                        result = False
                        Exit For
                    End If
                    If mvwrSystem.Exchanger.SensibleEfficiency > 1 Then
                        MsgBox(String.Format(rm.GetString("FMT_ExchangerSensEffForNameMustBeNoGreaterThan1"), mvwrSystem.Name))
                        result = False
                        Exit For
                    End If
                    If mvwrSystem.Exchanger.Setpoint < 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_ExchangerSetpointForNameMustBeNoLessThan0"), mvwrSystem.Name))
                        result = False
                        Exit For
                    End If
                    If mvwrSystem.ExtractFan.SFP < 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_ExtractFanSFPForNameMustBeNoLessThan0"), mvwrSystem.Name))
                        result = False
                        Exit For
                    End If
                    If mvwrSystem.FreshAirFan.SFP < 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_FreshAirFanSFPForNameMustBeNoLessThan0"), mvwrSystem.Name))
                        result = False
                        Exit For
                    End If
                    If mvwrSystem.HeatingCoil.DeltaT <= 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_HeatingCoilDeltaTForNameMustBeGreaterThan0"), mvwrSystem.Name))
                        result = False
                        Exit For
                    End If
                    If mvwrSystem.Multiplicity < 1 Then
                        MsgBox(String.Format(rm.GetString("FMT_MultiplicityForNameMustBeAWholeNumberNoLessThan1"), mvwrSystem.Name))
                        result = False
                        Exit For
                    End If

                ' Mixed-mode members get the same checks as fancoil members, including terminal
                ' fan SFP.
                Case SystemType.sysMixedMode
                    Dim mixedModeSystem As sysMixedMode = CType(stage2Sys, sysMixedMode)
                    For Each member As sysMixedModeMember In mixedModeSystem.Members
                        If member.Exchanger.SensibleEfficiency < 0 Then
                            MsgBox(String.Format(rm.GetString("FMT_ExchangerSensEffForNameMustBeNoLessThan0"), member.Zone.Name))
                            result = False
                            Exit For
                        End If
                        If member.Exchanger.SensibleEfficiency > 1 Then
                            MsgBox(String.Format(rm.GetString("FMT_ExchangerSensEffForNameMustBeNoGreaterThan1"), member.Zone.Name))
                            result = False
                            Exit For
                        End If
                        If member.Exchanger.Setpoint < 0 Then
                            MsgBox(String.Format(rm.GetString("FMT_ExchangerSetpointForNameMustBeNoLessThan0"), member.Zone.Name))
                            result = False
                            Exit For
                        End If
                        If member.ExtractFan.SFP < 0 Then
                            MsgBox(String.Format(rm.GetString("FMT_ExtractFanSFPForNameMustBeNoLessThan0"), member.Zone.Name))
                            result = False
                            Exit For
                        End If
                        If member.FreshAirFan.SFP < 0 Then
                            MsgBox(String.Format(rm.GetString("FMT_FreshAirFanSFPForNameMustBeNoLessThan0"), member.Zone.Name))
                            result = False
                            Exit For
                        End If
                        If member.TerminalFan.SFP < 0 Then
                            MsgBox(String.Format(rm.GetString("FMT_TerminalFanSFPForNameMustBeNoLessThan0"), member.Zone.Name))
                            result = False
                            Exit For
                        End If
                        If member.Multiplicity < 1 Then
                            MsgBox(String.Format(rm.GetString("FMT_MultiplicityForNameMustBeAWholeNumberNoLessThan1"), mixedModeSystem.Name))
                            result = False
                            Exit For
                        End If
                    Next
                    If Not result Then Exit For
                ' Natural ventilation members have only their multiplicity checked.
                Case SystemType.sysNatVent
                    Dim natVentSystem As sysNatVent = CType(stage2Sys, sysNatVent)
                    For Each member As sysNatVentMember In natVentSystem.Members
                        If member.Multiplicity < 1 Then
                            MsgBox(String.Format(rm.GetString("FMT_MultiplicityForNameMustBeAWholeNumberNoLessThan1"), natVentSystem.Name))
                            result = False
                            Exit For
                        End If
                    Next
                    If Not result Then Exit For
                ' VAV keeps its plant on the system, so it is checked like CAV with reheat, using
                ' the system name in every message.
                Case SystemType.sysVAV
                    Dim vavSystem As sysVAV = CType(stage2Sys, sysVAV)
                    If vavSystem.Exchanger.SensibleEfficiency < 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_ExchangerSensEffForNameMustBeNoLessThan0"), vavSystem.Name))
                        result = False
                        Exit For
                    End If
                    If vavSystem.Exchanger.SensibleEfficiency > 1 Then
                        MsgBox(String.Format(rm.GetString("FMT_ExchangerSensEffForNameMustBeNoGreaterThan1"), vavSystem.Name))
                        result = False
                        Exit For
                    End If
                    If vavSystem.Exchanger.Setpoint < 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_ExchangerSetpointForNameMustBeNoLessThan0"), vavSystem.Name))
                        result = False
                        Exit For
                    End If
                    If vavSystem.ExtractFan.SFP < 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_ExtractFanSFPForNameMustBeNoLessThan0"), vavSystem.Name))
                        result = False
                        Exit For
                    End If
                    If vavSystem.FreshAirFan.SFP < 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_FreshAirFanSFPForNameMustBeNoLessThan0"), vavSystem.Name))
                        result = False
                        Exit For
                    End If
                    If vavSystem.HeatingCoil.DeltaT <= 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_HeatingCoilDeltaTForNameMustBeGreaterThan0"), vavSystem.Name))
                        result = False
                        Exit For
                    End If
                    If vavSystem.CoolingCoil.DeltaT <= 0 Then
                        MsgBox(String.Format(rm.GetString("FMT_CoolingCoilDeltaTForNameMustBeGreaterThan0"), vavSystem.Name))
                        result = False
                        Exit For
                    End If
                    If vavSystem.Multiplicity < 1 Then
                        MsgBox(String.Format(rm.GetString("FMT_MultiplicityForNameMustBeAWholeNumberNoLessThan1"), vavSystem.Name))
                        result = False
                        Exit For
                    End If
                ' VRF members have only their heating coil DeltaT and multiplicity checked.
                Case SystemType.sysVRF
                    Dim vrfSystem As sysVRF = CType(stage2Sys, sysVRF)
                    For Each member As sysVRFMember In vrfSystem.Members
                        If member.HeatingCoil.DeltaT <= 0 Then
                            MsgBox(String.Format(rm.GetString("FMT_HeatingCoilDeltaTForNameMustBeGreaterThan0"), member.Zone.Name))
                            result = False
                            Exit For
                        End If
                        If member.Multiplicity < 1 Then
                            MsgBox(String.Format(rm.GetString("FMT_MultiplicityForNameMustBeAWholeNumberNoLessThan1"), vrfSystem.Name))
                            result = False
                            Exit For
                        End If
                    Next
                    If Not result Then Exit For
                ' VRF with mechanical ventilation checks the exchanger, fans and multiplicity on
                ' each member.
                Case SystemType.sysVRFMechVent
                    Dim vrfSystem As sysVRFMechVent = CType(stage2Sys, sysVRFMechVent)
                    For Each member As sysVRFMechVentMember In vrfSystem.Members
                        If member.Exchanger.SensibleEfficiency < 0 Then
                            MsgBox(String.Format(rm.GetString("FMT_ExchangerSensEffForNameMustBeNoLessThan0"), member.Zone.Name))
                            result = False
                            Exit For
                        End If
                        If member.Exchanger.SensibleEfficiency > 1 Then
                            MsgBox(String.Format(rm.GetString("FMT_ExchangerSensEffForNameMustBeNoGreaterThan1"), member.Zone.Name))
                            result = False
                            Exit For
                        End If
                        If member.Exchanger.Setpoint < 0 Then
                            MsgBox(String.Format(rm.GetString("FMT_ExchangerSetpointForNameMustBeNoLessThan0"), member.Zone.Name))
                            result = False
                            Exit For
                        End If
                        If member.ExtractFan.SFP < 0 Then
                            MsgBox(String.Format(rm.GetString("FMT_ExtractFanSFPForNameMustBeNoLessThan0"), member.Zone.Name))
                            result = False
                            Exit For
                        End If
                        If member.FreshAirFan.SFP < 0 Then
                            MsgBox(String.Format(rm.GetString("FMT_FreshAirFanSFPForNameMustBeNoLessThan0"), member.Zone.Name))
                            result = False
                            Exit For
                        End If
                        If member.Multiplicity < 1 Then
                            MsgBox(String.Format(rm.GetString("FMT_MultiplicityForNameMustBeAWholeNumberNoLessThan1"), vrfSystem.Name))
                            result = False
                            Exit For
                        End If
                    Next
                    If Not result Then Exit For
                ' Occupied-and-unheated members have only their multiplicity checked.
                Case SystemType.sysOccupiedAndUnheated
                    Dim unheatedSystem As sysOccupiedUnheated = CType(stage2Sys, sysOccupiedUnheated)
                    For Each member As sysOccupiedUnheatedMember In unheatedSystem.Members
                        If member.Multiplicity < 1 Then
                            MsgBox(String.Format(rm.GetString("FMT_MultiplicityForNameMustBeAWholeNumberNoLessThan1"), unheatedSystem.Name))
                            result = False
                            Exit For
                        End If
                    Next
                    If Not result Then Exit For
            End Select
        Next
        'Check that there is at least one system providing heating or cooling
        Dim htgClgExists As Boolean = False
        ' Any system whose type is not sysOccupiedAndUnheated counts, including sysUnassigned. An
        ' empty project fails here. This check runs whatever the first loop found, so two messages
        ' can appear in one call.
        For Each stage2Sys As HVACSystem In TheProject.Systems
            If stage2Sys.Type <> SystemType.sysOccupiedAndUnheated Then
                htgClgExists = True
                Exit For
            End If
        Next
        If Not htgClgExists Then
            result = False
            MsgBox(rm.GetString("STR_ThereAreNoSystemsProvidingHeatingOrCooling"))
        End If
        Return result
    End Function

    ''' <summary>
    ''' Puts the members of several systems into the grid at once. The first pass totals member
    ''' counts to size the array, and the second copies members in system order. Example: systems
    ''' with 3 and 2 members give count 5, so objects has 5 slots and k runs 0 to 4. A zero total
    ''' gives objects(-1), which VB treats as an empty array.
    ''' </summary>
    Public Sub SelectSystems(ByVal syss As ObjectModel.Collection(Of HVACSystem))
        Dim count As Integer = 0
        For Each sys As HVACSystem In syss
            count += sys.Members.Count
        Next
        Dim objects(count - 1) As Object
        Dim k As Integer = 0
        For Each sys As HVACSystem In syss
            If sys.Members Is Nothing Then Continue For
            For i As Integer = 0 To sys.Members.Count - 1
                Dim member As Object = sys.Members.Item(i)
                objects(k) = member
                k += 1
            Next
        Next
        ' With several objects selected, the PropertyGrid shows only the properties they have in
        ' common, and an edit there is applied to all of them.
        Me.pgComponents.SelectedObjects = objects
    End Sub
    ''' <summary>
    ''' Shows one system's members in the grid. A system whose Members is Nothing returns early,
    ''' leaving the grid on its previous selection. A system with no members gets an empty array
    ''' with an upper bound of -1.
    ''' </summary>
    Public Sub SelectSystem(ByVal sys As HVACSystem)
        If sys.Members Is Nothing Then Exit Sub
        Dim objects(sys.Members.Count - 1) As Object
        For i As Integer = 0 To sys.Members.Count - 1
            Dim member As Object = sys.Members.Item(i)

            Select Case LaunchClient()
                Case LaunchClientType.Systems
                Case LaunchClientType.UKBRStudio
                Case LaunchClientType.NPOStudio
            End Select
            objects(i) = member
        Next
        Me.pgComponents.SelectedObjects = objects
    End Sub
    ''' <summary>
    ''' Loads the members resolved from the selected zone nodes into the grid, in the order
    ''' SelectionChanged collected them; one selected zone gives a one-element array.
    ''' </summary>
    Public Sub SelectGroups(ByVal grps As ObjectModel.Collection(Of HVACSystemMember))
        Dim objects(grps.Count - 1) As Object
        For i As Integer = 0 To grps.Count - 1
            Dim grp As Object = grps.Item(i)

            Select Case LaunchClient()
                Case LaunchClientType.Systems
                Case LaunchClientType.UKBRStudio
                Case LaunchClientType.NPOStudio
            End Select
            objects(i) = grp
        Next
        Me.pgComponents.SelectedObjects = objects
    End Sub
    ''' <summary>
    ''' Finds a grid row by its label anywhere in the grid. It climbs from the currently selected
    ''' item up to the root and searches down from there, so a grid item must already be selected.
    ''' </summary>
    Private Function FindGridItem(ByVal strName As String) As GridItem
        Dim sel As GridItem = Me.pgComponents.SelectedGridItem
        'Find root node
        While sel.Parent IsNot Nothing
            sel = sel.Parent
        End While
        Return FindGridItem(strName, sel)
    End Function
    ''' <summary>
    ''' Depth-first pre-order search: a row is tested before its children, and the first match in
    ''' that order is returned, so with duplicate labels the one higher in the tree wins. Returns
    ''' Nothing when no label matches.
    ''' </summary>
    Private Function FindGridItem(ByVal strName As String, ByVal root As GridItem) As GridItem
        If root.Label = strName Then Return root
        For Each item As GridItem In root.GridItems
            Dim result As GridItem = FindGridItem(strName, item)
            If result IsNot Nothing Then Return result
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Links the grid to the schematic. The selected row's label is looked up as a hotspot in
    ''' imgSystem, and if none matches, the parent row's label is tried.
    ''' </summary>
    Private Sub pgComponents_SelectedGridItemChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.SelectedGridItemChangedEventArgs) Handles pgComponents.SelectedGridItemChanged
        'Try to find the component hotspot.
        Dim selection As GridItem = e.NewSelection
        Dim strName As String = selection.Label
        ' Example: a row with no hotspot of its own, nested under a row whose label names a
        ' component, highlights that component. If neither label matches, comp stays Nothing and
        ' SelectedComponent is set to Nothing.
        Dim comp As SystemPanel.Component = Me.imgSystem.GetComponentByName(strName)
        If comp Is Nothing Then
            If e.NewSelection.Parent IsNot Nothing Then
                comp = Me.imgSystem.GetComponentByName(selection.Parent.Label)
            End If
        End If
        Me.imgSystem.SelectedComponent = comp
    End Sub
    ''' <summary>
    ''' Redraws the schematic for the system that owns the primary selected node; a zone node is
    ''' replaced by its parent system node first. The type is read late-bound from the HVACSystem in
    ''' Tag and mapped to an image by GetSystemImage.
    ''' </summary>
    Private Sub UpdateSystemImage()
        Dim node As SystemNode = CType(Me.tvwSystems.SelectedNode.Tag, SystemNode)
        If Not node.IsSystem Then node = CType(node.Parent, SystemNode)
        Dim sys As SystemType = CType(node.Tag.Type, SystemType)
        ' An empty component collection is passed, so Init starts with no hotspots supplied by
        ' this panel.
        Dim comps As New ObjectModel.Collection(Of SystemPanel.Component)
        Dim img As Image = GetSystemImage(sys)
        Me.imgSystem.SetSystemImage(img)
        Me.imgSystem.Components = comps
        Me.imgSystem.Init()
        ' The new image is installed before the old one is disposed, so imgSystem never holds a
        ' disposed bitmap; shownImage then takes over the new one for the next replacement.
        If shownImage IsNot Nothing Then shownImage.Dispose()
        shownImage = img
        ' Chooses the size mode for the new image's dimensions against the current box size.
        FitImage()
    End Sub
    ''' <summary>
    ''' Maps a system type to an embedded schematic and returns a new Bitmap on each call, which the
    ''' caller then owns. The occupied-and-unheated drawing is the default, so unassigned systems
    ''' and any type without a Case fall back to it.
    ''' </summary>
    Public Function GetSystemImage(ByVal _system As SystemType) As Image
        Dim strName As String = "sys_occupied_unheated.png"
        Select Case _system
            Case SystemType.sysOccupiedAndUnheated, SystemType.sysUnassigned
                'Do nothing as the unknown image is the default
            Case SystemType.sysBaseline1
                ' Several types share a drawing: baselines 1 and 3, baselines 2 and 4, and
                ' baselines 9 and 10. Baseline 7 reuses the VAV image, and baseline 8, FATVAV and
                ' PFPVAV share the FATVAV image.
                strName = "sys_baseline_1_3.png"
            Case SystemType.sysBaseline2
                strName = "sys_baseline_2_4.png"
            Case SystemType.sysBaseline3
                strName = "sys_baseline_1_3.png"
            Case SystemType.sysBaseline4
                strName = "sys_baseline_2_4.png"
            Case SystemType.sysBaseline5
                strName = "sys_baseline5.png"
            Case SystemType.sysBaseline6
                strName = "sys_baseline6.png"
            Case SystemType.sysBaseline7
                strName = "sys_vav.png"
            Case SystemType.sysBaseline8
                strName = "sys_fatvav.png"
            Case SystemType.sysBaseline9, SystemType.sysBaseline10
                strName = "sys_baseline910.png"

            Case SystemType.sysCAVTerminal
                strName = "sys_cav_terminal.png"
            Case SystemType.sysCAVReheat
                strName = "sys_cav_reheat.png"
            Case SystemType.sysCAVRooftop
                strName = "sys_cav_rooftop.png"
            Case SystemType.sysChilledBeamGrp
                strName = "sys_chilledbeamgrpmv.png"
            Case SystemType.sysChilledCeilingChilledBeam
                strName = "sys_active_chilledbeam.png"
            Case SystemType.sysDisplacementVent
                strName = "sys_dispvent.png"
            Case SystemType.sysFancoil
                strName = "sys_fancoil.png"
            Case SystemType.sysFancoilGrp
                strName = "sys_fancoil_group.png"
            Case SystemType.sysFancoilHeatingOnly
                strName = "sys_fancoil_heatingonly.png"
            Case SystemType.sysFATVAV, SystemType.sysPFPVAV
                strName = "sys_fatvav.png"
            Case SystemType.sysMechVent
                strName = "sys_mechvent.png"
            Case SystemType.sysExtractOnly
                strName = "sys_extractonly.png"
            Case SystemType.sysMechVentRecirc
                strName = "sys_mechvent_recirc.png"
            Case SystemType.sysMixedMode
                strName = "sys_mixedmode.png"
            Case SystemType.sysNatVent
                strName = "sys_natvent.png"
            Case SystemType.sysVAV
                strName = "sys_vav.png"
            Case SystemType.sysVRF
                strName = "sys_vrf.png"
            Case SystemType.sysVRFMechVent
                strName = "sys_vrf_mv.png"
            Case SystemType.sysVRFGrpMechVent
                strName = "sys_vrf_mv_grp.png"
        End Select
        ' Embedded resources are named as the namespace plus the file name, so in a namespace N
        ' the VAV drawing is looked up as N.sys_vav.png. Each file must be embedded under this
        ' class's namespace.
        strName = Me.GetType.Namespace & "." & strName
        ' If no resource has that name, GetManifestResourceStream returns Nothing and the Bitmap
        ' constructor throws.
        Dim s As IO.Stream = Me.GetType().Assembly.GetManifestResourceStream(strName)
        Dim addedImage As New Bitmap(s)
        Return addedImage
    End Function


    ''' <summary>
    ''' Refits the image whenever the picture box is resized, so the zoom choice follows the panel
    ''' layout.
    ''' </summary>
    Private Sub imgSystem_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles imgSystem.SizeChanged
        FitImage()
    End Sub
    ''' <summary>
    ''' Shows the image at its natural size, centred, while it fits, and switches to Zoom when the
    ''' box is smaller in either dimension. Example: a 400x300 box with a 500x250 image is too
    ''' narrow, so Zoom applies; a 600x400 box keeps CenterImage.
    ''' </summary>
    Private Sub FitImage()
        ' Nothing to fit before the first schematic has been set.
        If imgSystem.Image Is Nothing Then Exit Sub
        If imgSystem.Size.Width < imgSystem.Image.Size.Width Or imgSystem.Size.Height < imgSystem.Image.Size.Height Then
            imgSystem.SizeMode = PictureBoxSizeMode.Zoom
        Else
            imgSystem.SizeMode = PictureBoxSizeMode.CenterImage
        End If
    End Sub

    Private Sub tvwSystems_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tvwSystems.KeyUp
        If e.KeyCode = Keys.F12 Then
        End If
    End Sub
End Class
