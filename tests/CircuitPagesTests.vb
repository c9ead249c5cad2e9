' The heating, cooling and DHW circuit pages (pnlStageHeatCircs, pnlStageCoolCircs, pnlStageDHWCircs) and the boiler editor driven through their own handlers inside frmHost's wizard.
Imports System.IO
Imports System.ComponentModel
Imports System.Reflection
Imports System.Collections.ObjectModel
Imports System.Windows.Forms
Imports TPDx
Imports EDSL.Controls.Tree

<TestFixture(), Apartment(Threading.ApartmentState.STA), Timeout(60000)> _
Public Class CircuitPagesTests
    Inherits PageTestBase

    ''' <summary>
    ''' The sample's zone group dragged onto the systems tree as one system group, made a VAV system
    ''' (a heating and a cooling coil, and zone heating in each zone) or the type picked, then Next
    ''' to the heating page.
    ''' </summary>
    Private Function HeatingPage(Optional ByVal pick As Func(Of pnlStageSystems, ToolStripMenuItem) = Nothing) As pnlStageHeatCircs
        wiz.PageIndex = 4
        Dim zones As pnlStageZones = CType(wiz.Pages(4).Controls(0), pnlStageZones)
        zones.Initialise()
        zones.tvwZones.SelectedNode = zones.tvwZones.Root.Children(0)
        Dim nodeType As Type = GetType(pnlStageZones).GetNestedType("ZoneNode", BindingFlags.NonPublic)
        Dim payload As Object = Activator.CreateInstance(GetType(Collection(Of )).MakeGenericType(nodeType))
        For Each row As TreeNodeAdv In zones.tvwZones.SelectedNodes
            payload.Add(row.Tag)
        Next
        DropOn(zones.tvwSystems, payload, Nothing)
        PressNext()
        Dim systems As pnlStageSystems = CType(wiz.Pages(5).Controls(0), pnlStageSystems)
        systems.tvwSystems.SelectedNode = systems.tvwSystems.Root.Children(0)
        Dim typeItem As ToolStripMenuItem = If(pick Is Nothing, systems.ToolStripMenuItem12, pick(systems)) ' VAV unless picked
        typeItem.PerformClick()
        PressNext()
        Assert.That(wiz.PageIndex, [Is].EqualTo(6))
        Return CType(wiz.Pages(6).Controls(0), pnlStageHeatCircs)
    End Function

    ''' <summary>
    ''' The components listed under the system's row of the left tree.
    ''' </summary>
    Private Function Listed(ByVal tree As TreeViewAdv) As List(Of compBase)
        Return tree.Root.Children.Single().Children.Select(Function(r) CType(CType(r.Tag, Node).Tag, compBase)).ToList()
    End Function

    <Test()> _
    Public Sub BoilerCircuitMadeOnTheHeatingPageTakesTheDraggedCoilsIntoItsGroup()
        Dim page As pnlStageHeatCircs = HeatingPage()
        page.SingleBoilerToolStripMenuItem1.PerformClick()
        Dim circ As hcircOneBoiler = CType(tpdxGlobals.TheProject.Plantroom.Circuits.Single(), hcircOneBoiler)
        Assert.That(page.pgCircuit.SelectedObject, [Is].SameAs(circ))
        Assert.That(page.circPanel.Image, [Is].Not.Null)

        Dim comps As List(Of compBase) = Listed(page.tvwComponents)
        Assert.That(comps.OfType(Of compHeatCoil)(), [Is].Not.Empty)
        Assert.That(comps.OfType(Of compZoneHeating)(), [Is].Not.Empty)
        page.tvwComponents.SelectedNode = page.tvwComponents.Root.Children(0)
        DropOn(page.tvwCircuits, page.tvwComponents.SelectedNodes, page.tvwCircuits.Root.Children(0))

        Assert.That(comps.OfType(Of compHeatCoil)().Select(Function(c) c.HeatingGroup), Has.All.SameAs(circ.HeatGroup))
        Assert.That(comps.OfType(Of compZoneHeating)().Select(Function(c) c.Group), Has.All.SameAs(circ.HeatGroup))
        Assert.That(page.tvwComponents.Root.Children, [Is].Empty)
        Assert.That(page.tvwCircuits.Root.Children(0).Children.Count, [Is].EqualTo(comps.Count))

        PressNext()
        Assert.That(wiz.PageIndex, [Is].EqualTo(7))
    End Sub

    <Test()> _
    Public Sub ChillerCircuitMadeOnTheCoolingPageTakesTheDraggedCoilsIntoItsGroup()
        HeatingPage()
        PressNext()
        Assert.That(wiz.PageIndex, [Is].EqualTo(7))
        Dim page As pnlStageCoolCircs = CType(wiz.Pages(7).Controls(0), pnlStageCoolCircs)
        page.SingleChillerToolStripMenuItem1.PerformClick()
        Dim circ As ccircOneChiller = CType(tpdxGlobals.TheProject.Plantroom.Circuits.Single(), ccircOneChiller)

        Dim comps As List(Of compBase) = Listed(page.tvwComponents)
        Assert.That(comps.OfType(Of compCoolCoil)(), [Is].Not.Empty)
        page.tvwComponents.SelectedNode = page.tvwComponents.Root.Children(0)
        DropOn(page.tvwCircuits, page.tvwComponents.SelectedNodes, page.tvwCircuits.Root.Children(0))

        Assert.That(comps.OfType(Of compCoolCoil)().Select(Function(c) c.CoolGroup), Has.All.SameAs(circ.CoolGroup))
        Assert.That(page.tvwComponents.Root.Children, [Is].Empty)
        Assert.That(page.pgCircuit.SelectedObject, [Is].SameAs(circ))
        Assert.That(page.circPanel.Image, [Is].Not.Null)

        PressNext()
        Assert.That(wiz.PageIndex, [Is].EqualTo(8))
    End Sub

    ''' <summary>
    ''' A type picked for a boiler and a heat pump circuit selected together replaces the boiler's
    ''' circuit and keeps the heat pump's.
    ''' </summary>
    <Test()> _
    Public Sub TypePickedForABoilerAndAHeatPumpCircuitTogetherKeepsTheHeatPump()
        Dim page As pnlStageHeatCircs = HeatingPage()
        page.SingleBoilerToolStripMenuItem1.PerformClick()
        page.BasicRefrigerantCircuitToolStripMenuItem.PerformClick()
        Dim plant As Plantroom = tpdxGlobals.TheProject.Plantroom
        Dim heatPump As hcHeatPump = plant.Circuits.OfType(Of hcHeatPump)().Single()
        page.tvwCircuits.SelectedNode = page.tvwCircuits.Root.Children(0)
        GetType(TreeViewAdv).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(page.tvwCircuits, {New KeyEventArgs(Keys.Down Or Keys.Shift)})
        Assert.That(page.tvwCircuits.SelectedNodes.Count, [Is].EqualTo(2))
        page.SingleBoilerToolStripMenuItem.PerformClick()
        Assert.That(plant.Circuits.OfType(Of hcircOneBoiler)().Count(), [Is].EqualTo(1))
        Assert.That(plant.Circuits, Has.Member(heatPump))
        Assert.That(plant.RefrigerantGroups, Has.Member(heatPump.RefrigerantGroup))
    End Sub

    ''' <summary>
    ''' Chilled beams on a chiller circuit: one dragged back to the components tree and one
    ''' removed from the circuit both leave its group.
    ''' </summary>
    <Test()> _
    Public Sub ChilledBeamsDraggedBackOrRemovedLeaveTheirCircuit()
        HeatingPage(Function(s) s.ChilledBeamWithGroupedMechVentToolStripMenuItem)
        PressNext()
        Dim page As pnlStageCoolCircs = CType(wiz.Pages(7).Controls(0), pnlStageCoolCircs)
        page.SingleChillerToolStripMenuItem1.PerformClick()
        page.tvwComponents.SelectedNode = page.tvwComponents.Root.Children(0)
        DropOn(page.tvwCircuits, page.tvwComponents.SelectedNodes, page.tvwCircuits.Root.Children(0))
        Dim rows As List(Of TreeNodeAdv) = page.tvwCircuits.Root.Children(0).Children.Where(Function(r) TypeOf CType(r.Tag, Node).Tag Is compChilledBeam).ToList()
        Dim beams As List(Of compChilledBeam) = rows.Select(Function(r) CType(CType(r.Tag, Node).Tag, compChilledBeam)).ToList()
        Assert.That(beams.Count, [Is].EqualTo(2))
        Assert.That(beams.Select(Function(b) b.CoolGroup), Has.All.Not.Null)

        GetType(pnlStageCoolCircs).GetField("dragSource", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(page, page.tvwCircuits)
        page.tvwCircuits.SelectedNode = rows(0)
        DropOn(page.tvwComponents, page.tvwCircuits.SelectedNodes, Nothing)
        Assert.That(beams(0).CoolGroup, [Is].Null)
        page.tvwCircuits.SelectedNode = rows(1)
        page.btnRemCirc.PerformClick()
        Assert.That(beams(1).CoolGroup, [Is].Null)
    End Sub

    ''' <summary>
    ''' A PTAC's DX coil dragged from its locked refrigerant circuit to the components tree is
    ''' refused with the page's message.
    ''' </summary>
    <Test()> _
    Public Sub DXCoilDraggedFromALockedRefrigerantCircuitIsRefused()
        HeatingPage(Function(s) s.ToolStripMenuItem18)
        PressNext()
        Dim page As pnlStageCoolCircs = CType(wiz.Pages(7).Controls(0), pnlStageCoolCircs)
        GetType(pnlStageCoolCircs).GetField("dragSource", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(page, page.tvwCircuits)
        page.tvwCircuits.SelectedNode = page.tvwCircuits.Root.Children.Single(Function(r) TypeOf CType(r.Tag, Node).Tag Is RefGroup).Children(0)
        Assert.That(MessagesWhile(Sub() DropOn(page.tvwComponents, page.tvwCircuits.SelectedNodes, Nothing)), [Is].EqualTo({Label("LBL_CannotModifyContentsOfASHRAECircuits")}))
    End Sub

    <Test()> _
    Public Sub EfficiencyPointAddedInTheBoilerEditorIsKeptByTheBoiler()
        Dim page As pnlStageHeatCircs = HeatingPage()
        page.SingleBoilerToolStripMenuItem1.PerformClick()
        Dim boiler As compBoiler = CType(tpdxGlobals.TheProject.Plantroom.Circuits.Single(), hcircOneBoiler).Boiler
        Dim row As GridItem = GridItems(page.pgCircuit).Single(Function(gi) TypeOf gi.Value Is compBoiler.BoilerProfilesObject)

        ' The row opens the editor as a dialog; the timer works it as a person would.
        Dim shown As Boolean = False
        Dim driver As New Timer
        driver.Interval = 100
        AddHandler driver.Tick, Sub()
                                    Dim ed As frmBoilerEditor = Application.OpenForms.OfType(Of frmBoilerEditor)().FirstOrDefault()
                                    If ed Is Nothing OrElse Not ed.Visible Then Return
                                    driver.Stop()
                                    shown = True
                                    ed.tvwBoilers.SelectedNode = ed.tvwBoilers.Root.Children(0)
                                    ed.btnPtAdd.PerformClick()
                                    Dim added As Object = ed.tvwEff.Root.Children.Last().Tag
                                    added.X = "60"
                                    added.Y = "95"
                                    ed.btnOK.PerformClick()
                                End Sub
        driver.Start()
        page.pgCircuit.SelectedGridItem = row
        driver.Stop()

        Assert.That(shown, [Is].True)
        Dim pts As List(Of EfficiencyPoint) = boiler.BoilerProfiles.Single().EfficiencyProfile.ToList()
        Assert.That(pts.Any(Function(p) p.X = 60 AndAlso p.Y = 95), [Is].True)
    End Sub

    ''' <summary>
    ''' A DHW circuit made on its page serves no zones until the system's zones are dragged onto it:
    ''' before that Next is refused with the page's message; after it Next saves the assignment.
    ''' </summary>
    <Test()> _
    Public Sub DHWCircuitServesTheZonesDraggedOntoItAndIsRefusedWithoutThem()
        HeatingPage()
        PressNext()
        PressNext()
        Assert.That(wiz.PageIndex, [Is].EqualTo(8))
        Dim page As pnlStageDHWCircs = CType(wiz.Pages(8).Controls(0), pnlStageDHWCircs)
        page.BoilerNoTankToolStripMenuItem.PerformClick()
        Dim circ As dcircBoilerNoTank = CType(tpdxGlobals.TheProject.Plantroom.Circuits.Single(), dcircBoilerNoTank)
        Assert.That(MessagesWhile(AddressOf PressNext), [Is].EqualTo({String.Format(Label("FMT_NameDoesNotServeAnyZones"), circ.Name)}))
        Assert.That(wiz.PageIndex, [Is].EqualTo(8))

        page.tvwComponents.SelectedNode = page.tvwComponents.Root.Children.Single()
        DropOn(page.tvwCircuits, page.tvwComponents.SelectedNodes, page.tvwCircuits.Root.Children.Single())
        Assert.That(tpdxGlobals.TheProject.Zones.Select(Function(z) z.DHWGroup), Has.All.SameAs(circ.DHWGroup))
        Assert.That(page.tvwComponents.Root.Children, [Is].Empty)
        PressNext()
        Assert.That(wiz.PageIndex, [Is].EqualTo(9))

        tpdxGlobals.CloseProject()
        tpdxGlobals.OpenProject(file)
        Dim saved As dcircBoilerNoTank = CType(tpdxGlobals.TheProject.Plantroom.Circuits.Single(), dcircBoilerNoTank)
        Assert.That(tpdxGlobals.TheProject.Zones.Select(Function(z) z.DHWGroup), Has.All.SameAs(saved.DHWGroup))
    End Sub

    ''' <summary>
    ''' Every type on the heating page's add menu is made, selected with its diagram and its grid
    ''' rows read. The vertical borehole's rows asked the converter for quantities it did not know,
    ''' and the menu item threw.
    ''' </summary>
    <Test()> _
    Public Sub EveryHeatingCircuitTypeOnTheMenuShowsItsDiagramAndGridRows()
        Dim page As pnlStageHeatCircs = HeatingPage()
        Dim items As List(Of ToolStripMenuItem) = page.ToolStripDropDownButton1.DropDownItems.OfType(Of ToolStripMenuItem)().Where(Function(i) i.Available AndAlso i.Enabled).ToList()
        Assert.That(items.Count, [Is].EqualTo(9))
        For Each item As ToolStripMenuItem In items
            item.PerformClick()
            Dim circ As BaseCircuit = tpdxGlobals.TheProject.Plantroom.Circuits.Last()
            Dim shown As BaseCircuit = CType(page.pgCircuit.SelectedObject, BaseCircuit)
            Assert.That(If(shown.Parent, shown), [Is].SameAs(circ), item.Text)
            Assert.That(page.circPanel.Image, [Is].Not.Null, item.Text)
            For Each gi As GridItem In GridItems(page.pgCircuit).Where(Function(g) g.PropertyDescriptor IsNot Nothing)
                Assert.That(gi.PropertyDescriptor.Converter.ConvertToString(gi.Value), [Is].Not.Null, item.Text & ": " & gi.Label)
            Next
        Next
        Assert.That(tpdxGlobals.TheProject.Plantroom.Circuits.Count, [Is].EqualTo(items.Count))
    End Sub

    ''' <summary>
    ''' The combined CHP circuit spans a heating, a DHW and a cooling group. The project as the
    ''' heating page leaves it is written as Export writes it: the backup chiller had never been
    ''' shown in a grid, so its profiles were still unmade, and writing threw.
    ''' </summary>
    <Test()> _
    Public Sub TriGenerationCircuitLinksItsThreeGroupsAndIsWrittenToTheDatabase()
        Dim page As pnlStageHeatCircs = HeatingPage()
        page.TriGenerationToolStripMenuItem.PerformClick()
        Dim circ As trigenCHPAbs = CType(tpdxGlobals.TheProject.Plantroom.Circuits.Single(), trigenCHPAbs)
        page.tvwComponents.SelectedNode = page.tvwComponents.Root.Children(0)
        DropOn(page.tvwCircuits, page.tvwComponents.SelectedNodes, page.tvwCircuits.Root.Children(0))
        Dim plant As Plantroom = tpdxGlobals.TheProject.Plantroom
        Assert.That(plant.HeatGroups.Single().Circuit.Parent, [Is].SameAs(circ))
        Assert.That(plant.DHWGroups.Single().Circuit.Parent, [Is].SameAs(circ))
        Assert.That(plant.CoolGroups.Single().Circuit.Parent, [Is].SameAs(circ))
        Dim sys As sysVAV = CType(tpdxGlobals.TheProject.Systems.Single(), sysVAV)
        Assert.That(sys.HeatingCoil.HeatingGroup, [Is].SameAs(plant.HeatGroups.Single()))

        Dim doc As New Xml.XmlDocument
        Dim writer As New XmlWrapperWriter(doc, doc.CreateElement("Project"))
        tpdxGlobals.TheProject.Serialise(writer)
        Dim reader As New XmlWrapperReader(doc, writer._node, New List(Of XmlWrapperDelayLoadBase))
        Dim m As New Model
        m.Serialise(reader)
        reader.Finalise()
        Dim back As trigenCHPAbs = CType(m.Plantroom.Circuits.Single(), trigenCHPAbs)
        Assert.That(m.Plantroom.CoolGroups.Single().Circuit, [Is].SameAs(back.CoolingCircuit))
        Assert.That(m.Plantroom.DHWGroups.Single().Circuit.Parent, [Is].SameAs(back))
        Assert.That(back.CoolingCircuit.BackupChiller.ChillerProfiles.Single().Parent, [Is].SameAs(back.CoolingCircuit.BackupChiller))
    End Sub

    ''' <summary>
    ''' A person picking a category row (or any row without a value) in the circuit grid: the
    ''' heating and cooling pages read the row's value's type and threw, which ended the program.
    ''' </summary>
    <Test()> _
    Public Sub PickingACategoryRowInTheCircuitGridsOpensNothing()
        Dim heat As pnlStageHeatCircs = HeatingPage()
        heat.SingleBoilerToolStripMenuItem1.PerformClick()
        heat.pgCircuit.SelectedGridItem = GridItems(heat.pgCircuit).First(Function(gi) gi.GridItemType = GridItemType.Category)
        PressNext()
        Dim cool As pnlStageCoolCircs = CType(wiz.Pages(7).Controls(0), pnlStageCoolCircs)
        cool.SingleChillerToolStripMenuItem1.PerformClick()
        cool.tvwCircuits.SelectedNode = cool.tvwCircuits.Root.Children(0)
        cool.pgCircuit.SelectedGridItem = GridItems(cool.pgCircuit).First(Function(gi) gi.GridItemType = GridItemType.Category)
        Assert.That(Application.OpenForms.Count, [Is].EqualTo(1))
    End Sub
End Class
