' The renewables, fuel sources and design conditions pages, and the PV and turbine profile editors, driven through their own handlers inside frmHost.
Imports System.IO
Imports System.ComponentModel
Imports System.Reflection
Imports System.Windows.Forms
Imports TPDx
Imports EDSL.Controls.Tree

''' <summary>
''' STA is the apartment Windows Forms needs for the host, its trees and the DataObject used in
''' drag-drop. The 60-second timeout ends a test that stalls on a message box or an editor nobody
''' closes.
''' </summary>
<TestFixture(), Apartment(Threading.ApartmentState.STA), Timeout(60000)> _
Public Class RenewablesPageTests
    Inherits PageTestBase

    ''' <summary>
    ''' A one-boiler heating circuit in the plantroom; the sample's roofs and walls take panels.
    ''' </summary>
    Protected Overrides Sub Prepare()
        ' Prepare runs inside the base set-up after the TSD import and before frmHost is made, so
        ' the pages build their trees with this circuit in place. The fuel sources and design
        ' conditions tests rely on it being the only one-boiler circuit, through their Single
        ' calls.
        tpdxGlobals.TheProject.Plantroom.Circuits.Add(New hcircOneBoiler(New HeatGroup))
    End Sub

    ''' <summary>
    ''' The page as the wizard shows it: its wizard page current, then initialised.
    ''' </summary>
    Private Function OpenPage(Of T As pnlBase)() As T
        ' Finds the first wizard page whose first control is a T, makes it current, and only then
        ' calls Initialise, in the order the wizard itself uses.
        For i As Integer = 0 To wiz.Pages.Count - 1
            ' The count check skips pages with no controls before Controls(0) is read.
            If wiz.Pages(i).Controls.Count > 0 AndAlso TypeOf wiz.Pages(i).Controls(0) Is T Then
                wiz.PageIndex = i
                Dim page As T = CType(wiz.Pages(i).Controls(0), T)
                page.Initialise()
                ' DoEvents lets the messages queued by the page change and Initialise run before
                ' the test touches the page.
                Application.DoEvents()
                Return page
            End If
        Next
        ' When no page hosts a T the result is Nothing, and the caller's first use of the page
        ' fails.
        Return Nothing
    End Function

    <Test()> _
    Public Sub PVPanelMadeOnTheRenewablesPageExportsWithItsValues()
        Dim page As pnlStageRenewables = OpenPage(Of pnlStageRenewables)()
        page.PVPanelToolStripMenuItem.PerformClick()
        Dim pv As PVPanel = tpdxGlobals.TheProject.Plantroom.Renewables.OfType(Of PVPanel)().Single()
        ' Selecting the panel's row is what makes the page put the panel in pgCircuit, as the next
        ' assertion checks.
        page.tvwCircuits.SelectedNode = page.tvwCircuits.Root.Children.Single(Function(r) CType(r.Tag, Node).Tag Is pv)
        Assert.That(page.pgCircuit.SelectedObject, [Is].SameAs(pv))

        ' Each GridSet goes through the property's converter, as typing in the grid does. Inverter
        ' size is first switched to the value label and then given a number. Specify Values is
        ' chosen before the geometry is typed.
        GridSet(pv, "Name", "Roof array")
        GridSet(pv, "Multiplicity", "4")
        GridSet(pv, "SolarConversionEfficiencyConv", "15")
        GridSet(pv, "ACInverterSizeConv", Label("LBL_Value"))
        GridSet(pv, "ACInverterSizeConv", "3.5")
        GridSet(pv, "PanelCalcTypeConv", Label("LBL_SpecifyValues"))
        GridSet(pv, "OrientationConv", "135")
        GridSet(pv, "InclinationConv", "30")
        GridSet(pv, "SurfaceAreaConv", "25")
        GridSet(pv, "SolarReflectanceConv", "0.2")
        ' Worked through to the export below: "15" for efficiency comes out as 0.15, "3.5" for
        ' inverter size as 3500, and Specify Values as UseZoneSurface 0.
        Assert.That(page.ValidatePage(), [Is].True)

        Dim doc As New TPD.TPDDoc
        doc.Create(Path.Combine(folder, "plant.tpd"))
        Dim room As TPD.PlantRoom = doc.EnergyCentre.AddPlantRoom()
        pv.Export(room, New Drawing.Point(100, 100))
        ' A turbine's efficiency profile is added to a base of 0.
        Dim turbine As TPD.WindTurbine = CType(New Turbine().Export(room, New Drawing.Point(200, 100)), TPD.WindTurbine)
        Assert.That(turbine.Efficiency.Value, [Is].EqualTo(0))
        ' Saving, closing and reopening the TPD file shows that the values are in the file, not
        ' only on the objects in memory.
        doc.Save()
        doc.Close()
        Dim reopened As New TPD.TPDDoc
        Assert.That(reopened.Open(Path.Combine(folder, "plant.tpd")), [Is].True)
        Dim plant As TPD.PlantRoom = reopened.EnergyCentre.GetPlantRoom(1)
        ' Plant room components are numbered from 1, so Range(1, count) visits each one. Single
        ' also proves the turbine was not exported as a PV panel.
        Dim tpdPanel As TPD.PVPanel = Enumerable.Range(1, plant.GetComponentCount).Select(Function(i) plant.GetComponent(i)).OfType(Of TPD.PVPanel).Single()
        Assert.That(tpdPanel.Name, [Is].EqualTo("Roof array"))
        Assert.That(tpdPanel.GUID, [Is].EqualTo(pv.GUID))
        Assert.That(tpdPanel.Multiplicity, [Is].EqualTo(4))
        Assert.That(tpdPanel.PanelEfficiency.Value, [Is].EqualTo(0.15).Within(0.000001))
        Assert.That(tpdPanel.InverterSize.Type, [Is].EqualTo(TPD.tpdSizedVariable.tpdSizedVariableValue))
        Assert.That(tpdPanel.InverterSize.Value, [Is].EqualTo(3500))
        Assert.That(tpdPanel.UseZoneSurface, [Is].EqualTo(0))
        Assert.That(tpdPanel.Orientation.Value, [Is].EqualTo(135))
        Assert.That(tpdPanel.Inclination.Value, [Is].EqualTo(30))
        Assert.That(tpdPanel.Area, [Is].EqualTo(25))
        Assert.That(tpdPanel.Reflectance, [Is].EqualTo(0.2).Within(0.000001))
    End Sub

    ''' <summary>
    ''' Selects the grid row of the profile, as a click on it does: the page opens the profile's
    ''' editor as a dialog, which drive works and closes.
    ''' </summary>
    Private Sub EditProfileFromTheGrid(ByVal page As pnlStageRenewables, ByVal drive As Action(Of Form))
        Dim driven As Boolean = False
        ' This is a Windows Forms timer, so its ticks run on the UI thread, inside the editor
        ' dialog's message loop, while the grid assignment below waits.
        Dim driver As New Timer
        driver.Interval = 100
        AddHandler driver.Tick, Sub()
                                    Dim dlg As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) TypeOf f Is frmPVEditor OrElse TypeOf f Is frmTurbineEditor)
                                    ' The flag makes drive run once, even if the timer ticks again
                                    ' while drive is still clicking inside the dialog.
                                    If dlg Is Nothing OrElse driven Then Return
                                    driven = True
                                    drive(dlg)
                                End Sub
        driver.Start()
        ' Selecting the row labelled with the efficiency-profile text is the click that opens the
        ' editor. Single needs exactly one such row in the grid.
        page.pgCircuit.SelectedGridItem = GridItems(page.pgCircuit).Single(Function(g) g.Label = Label("LBL_EfficiencyProfile"))
        driver.Stop()
        driver.Dispose()
        ' If the page never showed an editor, the assignment returns without a tick having found
        ' one, and this assertion fails.
        Assert.That(driven, [Is].True)
    End Sub

    ''' <summary>
    ''' The row of the editor's point whose efficiency shows as the text given.
    ''' </summary>
    Private Function PointRow(ByVal tree As TreeViewAdv, ByVal efficiency As String) As Object
        ' Tag is read late-bound and matched on the efficiency text the row shows. The row's
        ' object is returned, so callers set its properties as text, the way a cell edit does.
        ' First throws when no row matches.
        Return tree.Root.Children.First(Function(r) r.Tag.Efficiency = efficiency).Tag
    End Function

    Private Function Points(ByVal xy As IEnumerable(Of Double())) As Double()()
        ' Turns the lazy Select into a jagged array, which EqualTo compares pair by pair with the
        ' expected points.
        Return xy.ToArray()
    End Function

    <Test()> _
    Public Sub ProfileEditorsOpenedFromTheGridAddEditAndRemovePointsThePanelAndTurbineKeep()
        Dim page As pnlStageRenewables = OpenPage(Of pnlStageRenewables)()
        page.PVPanelToolStripMenuItem.PerformClick()
        page.TurbineToolStripMenuItem.PerformClick()
        Dim pv As PVPanel = tpdxGlobals.TheProject.Plantroom.Renewables.OfType(Of PVPanel)().Single()
        Dim turbine As Turbine = tpdxGlobals.TheProject.Plantroom.Renewables.OfType(Of Turbine)().Single()

        page.tvwCircuits.SelectedNode = page.tvwCircuits.Root.Children.Single(Function(r) CType(r.Tag, Node).Tag Is pv)
        EditProfileFromTheGrid(page, Sub(f)
                                         Dim ed As frmPVEditor = CType(f, frmPVEditor)
                                         ed.btnAdd.PerformClick()
                                         ' The point btnAdd makes shows efficiency "0". Once
                                         ' edited, it is found again by its new text "18", so no
                                         ' other point may show 18.
                                         PointRow(ed.tvwEfficiency, "0").Efficiency = "18"
                                         PointRow(ed.tvwEfficiency, "18").Irradiance = "200"
                                         ed.tvwEfficiency.SelectedNode = ed.tvwEfficiency.Root.Children.Last()
                                         ed.btnRemove.PerformClick()
                                         ed.btnOK.PerformClick()
                                     End Sub)
        ' Each pair is X then Y. Irradiance 200 and efficiency 18 give {200, 18}, which the
        ' expected list places between the points at 0 and 500.
        Dim pvPoints As Double()() = {New Double() {0, 20}, New Double() {200, 18}, New Double() {500, 20}}
        Assert.That(Points(pv.EfficiencyProfile.Select(Function(p) New Double() {p.X, p.Y})), [Is].EqualTo(pvPoints))

        page.tvwCircuits.SelectedNode = page.tvwCircuits.Root.Children.Single(Function(r) CType(r.Tag, Node).Tag Is turbine)
        EditProfileFromTheGrid(page, Sub(f)
                                         Dim ed As frmTurbineEditor = CType(f, frmTurbineEditor)
                                         ed.btnAdd.PerformClick()
                                         ed.tvwEfficiency.Root.Children(0).Tag.WindSpeed = "12"
                                         ed.tvwEfficiency.Root.Children.Last().Tag.Efficiency = "10"
                                         ed.tvwEfficiency.SelectedNode = ed.tvwEfficiency.Root.Children(1)
                                         ed.btnRemove.PerformClick()
                                         ed.btnOK.PerformClick()
                                     End Sub)
        ' For the turbine, X is wind speed and Y is efficiency. This is the list the editor keeps
        ' after the add, the two edits and the removal of the second row.
        Dim turbinePoints As Double()() = {New Double() {0, 0}, New Double() {4, 20}, New Double() {5, 19}, New Double() {6, 16}, New Double() {7, 15}, New Double() {8, 14}, New Double() {9, 14}, New Double() {12, 10}}
        Assert.That(Points(turbine.EfficiencyProfile.Select(Function(p) New Double() {p.X, p.Y})), [Is].EqualTo(turbinePoints))

        ' The profiles are checked again after a save, close and reopen of the .tpdx, so they must
        ' be written to the project file and read back from it.
        tpdxGlobals.SaveProject()
        tpdxGlobals.CloseProject()
        tpdxGlobals.OpenProject(file)
        Dim saved As Collections.ObjectModel.Collection(Of Renewable) = tpdxGlobals.TheProject.Plantroom.Renewables
        Assert.That(Points(saved.OfType(Of PVPanel)().Single().EfficiencyProfile.Select(Function(p) New Double() {p.X, p.Y})), [Is].EqualTo(pvPoints))
        Assert.That(Points(saved.OfType(Of Turbine)().Single().EfficiencyProfile.Select(Function(p) New Double() {p.X, p.Y})), [Is].EqualTo(turbinePoints))
    End Sub

    ''' <summary>
    ''' A surface dropped on a PV panel and another on a solar hot water panel put both in zone
    ''' surface mode: the grid hides the typed geometry and the page asks for a linked surface, not
    ''' for an area. A PV panel in that mode with no surface is refused; set to Specify Values it is
    ''' checked on its typed values.
    ''' </summary>
    <Test()> _
    Public Sub SurfaceDroppedOnAPanelLinksItInZoneSurfaceMode()
        tpdxGlobals.TheProject.Plantroom.Circuits.Add(New hdcircBoiler1TankSHW(New HeatGroup, New DHWGroup, New SHWPanel))
        Dim page As pnlStageRenewables = OpenPage(Of pnlStageRenewables)()
        page.PVPanelToolStripMenuItem.PerformClick()
        Dim pv As PVPanel = tpdxGlobals.TheProject.Plantroom.Renewables.OfType(Of PVPanel)().Single()
        Dim shw As SHWPanel = tpdxGlobals.TheProject.Plantroom.Renewables.OfType(Of SHWPanel)().Single()
        ' Set by the surface tree's ItemDrag before its DoDragDrop.
        GetType(pnlStageRenewables).GetField("dragSource", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(page, page.tvwComponents)
        ' The loop uses the first two flat roofs, so the sample project must contain at least two.
        Dim roofs As Surface() = tpdxGlobals.TheProject.Surfaces.Where(Function(x) x.BEName = "Flat roof").ToArray()
        For i As Integer = 0 To 1
            ' The CType gives both branches of If the common type Renewable.
            Dim panel As Renewable = If(i = 0, CType(pv, Renewable), shw)
            ' Surface rows sit under zone rows, so SelectMany flattens one level to reach them.
            page.tvwComponents.SelectedNode = page.tvwComponents.Root.Children.SelectMany(Function(z) z.Children).Single(Function(r) CType(r.Tag, Node).Tag Is roofs(i))
            ' The payload is the SelectedNodes collection, which is what the surface tree's own
            ' drag carries.
            DropOn(page.tvwCircuits, page.tvwComponents.SelectedNodes, page.tvwCircuits.Root.Children.Single(Function(r) CType(r.Tag, Node).Tag Is panel))
            Assert.That(roofs(i).Renewable, [Is].SameAs(panel))
        Next

        Assert.That(pv.PanelCalcType, [Is].EqualTo(PanelCalcType.UseZoneSurface))
        Assert.That(shw.PanelCalcType, [Is].EqualTo(PanelCalcType.UseZoneSurface))
        GridSet(pv, "PanelCalcTypeConv", Label("LBL_SpecifyValues"))
        ' A panel with a linked surface stays in zone-surface mode even when Specify Values is set
        ' through the grid. The bare panel below, with no surface, does switch.
        Assert.That(pv.PanelCalcType, [Is].EqualTo(PanelCalcType.UseZoneSurface))
        ' Selecting the panel again rebuilds the grid: the calculation-method row shows and the
        ' surface-area row is hidden.
        page.tvwCircuits.SelectedNode = page.tvwCircuits.Root.Children.Single(Function(r) CType(r.Tag, Node).Tag Is pv)
        Assert.That(GridItems(page.pgCircuit).Select(Function(g) g.Label), Has.Member(Label("LBL_CalculationMethod")).And.No.Member(Label("LBL_SurfaceArea")))
        ' MessagesWhile closes and records any message box, so an empty list means validation
        ' showed none.
        Assert.That(MessagesWhile(Sub() Assert.That(page.ValidatePage(), [Is].True)), [Is].Empty)

        Dim doc As New TPD.TPDDoc
        doc.Create(Path.Combine(folder, "plant.tpd"))
        ' The TSD data has to be in the energy centre before the surface is exported, because the
        ' surface is marked on its zone's load there.
        doc.EnergyCentre.AddTSDData(Path.Combine(folder, "office.tsd"), 0)
        Dim tpdPanel As TPD.PVPanel = CType(pv.Export(doc.EnergyCentre.AddPlantRoom(), New Drawing.Point(100, 100)), TPD.PVPanel)
        roofs(0).Export(doc)
        ' TPD holds this flag as an integer, and the linked panel exports it as -1.
        Assert.That(tpdPanel.UseZoneSurface, [Is].EqualTo(-1))
        Dim load As TPD.ZoneLoad = doc.EnergyCentre.GetTSDData(1).GetZoneLoadForGuid(roofs(0).Zone.GUID)
        ' The surface is found by its number among the surfaces of its zone's load, which are
        ' numbered from 1.
        Assert.That(Enumerable.Range(1, load.GetSurfaceCount).Select(Function(n) load.GetSurface(n)).Single(Function(x) x.SurfaceNumber = roofs(0).Number).Marked, [Is].EqualTo(4))

        page.PVPanelToolStripMenuItem.PerformClick()
        ' Last, because the first PV panel is still in the list.
        Dim bare As PVPanel = tpdxGlobals.TheProject.Plantroom.Renewables.OfType(Of PVPanel)().Last()
        ' A new panel starts in zone-surface mode with no surface linked, so validation shows
        ' exactly one message, the no-surface one.
        Assert.That(MessagesWhile(Sub() page.ValidatePage()), [Is].EqualTo({String.Format(Label("FMT_NoSurfaceSpecifiedForName"), bare.Name)}))
        GridSet(bare, "PanelCalcTypeConv", Label("LBL_SpecifyValues"))
        Assert.That(bare.PanelCalcType, [Is].EqualTo(PanelCalcType.SpecifyValues))
        ' In Specify Values mode with no area typed, the one message becomes the bad surface-area
        ' one.
        Assert.That(MessagesWhile(Sub() page.ValidatePage()), [Is].EqualTo({String.Format(Label("FMT_NameHasABadValueForSurfaceArea"), bare.Name)}))

        ' A zone row dropped on a panel takes all of its surfaces there.
        Dim zoneRow As TreeNodeAdv = page.tvwComponents.Root.Children(0)
        Dim zoneSurfaces As List(Of Surface) = zoneRow.Children.Select(Function(r) CType(CType(r.Tag, Node).Tag, Surface)).ToList()
        page.tvwComponents.SelectedNode = zoneRow
        DropOn(page.tvwCircuits, page.tvwComponents.SelectedNodes, page.tvwCircuits.Root.Children.Single(Function(r) CType(r.Tag, Node).Tag Is bare))
        ' Every surface under the zone row ends up linked to the bare panel, and the panel returns
        ' to zone-surface mode.
        Assert.That(zoneSurfaces.Select(Function(s) s.Renewable), Has.All.SameAs(bare))
        Assert.That(bare.PanelCalcType, [Is].EqualTo(PanelCalcType.UseZoneSurface))
    End Sub

    <Test()> _
    Public Sub LibraryFuelSourceGivenToAComponentOnTheFuelSourcesPageIsExportedForIt()
        Global.Example.Program.AddFuelLibrary(host)
        Dim gas As TPD.FuelSource = tpdxGlobals.CustomFuelSources.First()
        gas.CO2Factor = 0.21

        Dim page As pnlStageFuelSources = OpenPage(Of pnlStageFuelSources)()
        Dim profile As compBoilerProfile = tpdxGlobals.TheProject.Plantroom.Circuits.OfType(Of hcircOneBoiler)().Single().Boiler.BoilerProfiles.Single()
        page.tvwComponents.SelectedNode = page.tvwComponents.Root.Children.Single(Function(r) CType(r.Tag, Node).Tag Is profile)
        ' With no target, the pointer stays over empty space near the bottom of the fuel-source
        ' tree. The drop there makes the tree's single row, which the next line selects.
        DropOn(page.tvwCircuits, page.tvwComponents.SelectedNodes, Nothing)
        page.tvwCircuits.SelectedNode = page.tvwCircuits.Root.Children.Single()
        ' The custom menu holds one item per library source, and the one named like the library
        ' gas assigns it to the selected row.
        page.mnuCustom.Items.Cast(Of ToolStripItem)().Single(Function(i) i.Text = gas.Name).PerformClick()

        Dim source As FuelSource = tpdxGlobals.TheProject.Plantroom.FuelSources.Single()
        Assert.That(source, [Is].InstanceOf(GetType(CustomFuelSource)))
        Assert.That(profile.FuelSource, [Is].SameAs(source))
        Assert.That(source.Name, [Is].EqualTo(gas.Name))
        Assert.That(source.CO2Factor, [Is].EqualTo(0.21))
        Assert.That(page.ValidatePage(), [Is].True)

        ' Saved, then opened in another run, whose host builds its library anew.
        tpdxGlobals.SaveProject()
        tpdxGlobals.CloseProject()
        tpdxGlobals.OpenProject(file)
        ' After reopening, the library is added again, as a new run's host would do, and the saved
        ' source must still validate against it.
        Global.Example.Program.AddFuelLibrary(host)
        page = OpenPage(Of pnlStageFuelSources)()
        source = tpdxGlobals.TheProject.Plantroom.FuelSources.Single()
        Assert.That(source.Name, [Is].EqualTo(gas.Name))
        Assert.That(page.ValidatePage(), [Is].True)

        Dim doc As New TPD.TPDDoc
        doc.Create(Path.Combine(folder, "plant.tpd"))
        source.Export(doc.EnergyCentre)
        Assert.That(doc.EnergyCentre.GetFuelSourceCount(), [Is].EqualTo(1))
        Assert.That(doc.EnergyCentre.GetFuelSource(1).Name, [Is].EqualTo(gas.Name))
        ' Export leaves exactly one fuel source in the energy centre, and the project's source
        ' keeps a reference to that TPD object.
        Assert.That(source.TPDObject, [Is].SameAs(doc.EnergyCentre.GetFuelSource(1)))
    End Sub

    <Test()> _
    Public Sub ComponentDroppedOnANewDesignConditionCarriesItIntoTheModel()
        Dim page As pnlStageDesignConds = OpenPage(Of pnlStageDesignConds)()
        Dim boiler As compBoiler = tpdxGlobals.TheProject.Plantroom.Circuits.OfType(Of hcircOneBoiler)().Single().Boiler
        page.tvwComponents.SelectedNode = page.tvwComponents.Root.Children.Single(Function(r) CType(r.Tag, Node).Tag Is boiler)
        ' Dropping over empty space makes a new design condition. It is taken with Last because
        ' the project may already hold others.
        DropOn(page.tvwCircuits, page.tvwComponents.SelectedNodes, Nothing)

        Dim condition As DesignCondition = tpdxGlobals.TheProject.Plantroom.DesignConditions.Last()
        Assert.That(condition.TypeEnum, [Is].EqualTo(tpdxEnums.DesignConditionType.Standard))
        Assert.That(boiler.DesignCondition, [Is].SameAs(condition))
        page.tvwCircuits.SelectedNode = page.tvwCircuits.Root.Children.Single(Function(r) CType(r.Tag, Node).Tag Is condition)
        page.txtName.Text = "Peak heating"
        page.txtStart.Text = "32"
        page.txtEnd.Text = "59"
        ' ValidatePage writes the text boxes into the condition. Day 32 starts at hour 31 × 24 + 1
        ' = 745, and day 59 ends at hour 59 × 24 = 1416, so both ends of the day range are
        ' inclusive.
        Assert.That(page.ValidatePage(), [Is].True)
        Assert.That(condition.StartHour, [Is].EqualTo(31 * 24 + 1))
        Assert.That(condition.EndHour, [Is].EqualTo(59 * 24))
    End Sub
    <Test()> _
    Public Sub HeatingFilterListsACoilWhoseOnlyGroupIsElectric()
        Dim cav As New sysCAVRooftop With {.Name = "AHU"}
        tpdxGlobals.TheProject.Systems.Add(cav)
        ' AddZone makes the member whose heating coil is used below.
        cav.AddZone(tpdxGlobals.TheProject.Zones(0))
        Dim coil As compHeatCoil = CType(cav.Members(0), sysCAVRooftopMember).HeatingCoil
        ' The coil is given only an electric group, which is also added to the plantroom's
        ' electric groups that the page lists.
        coil.ElecGroup = New ElecGroup With {.Name = "Panel heaters"}
        tpdxGlobals.TheProject.Plantroom.ElectricGroups.Add(coil.ElecGroup)
        Dim page As pnlStageDesignConds = OpenPage(Of pnlStageDesignConds)()
        ' With the filter at index 1, the tree shows the electric group as a row whose only child
        ' is the coil.
        page.combFilter.SelectedIndex = 1

        Dim row As TreeNodeAdv = page.tvwComponents.Root.Children.Single(Function(r) CType(r.Tag, Node).Tag Is coil.ElecGroup)
        Assert.That(row.Children.Select(Function(r) CType(r.Tag, Node).Tag), [Is].EqualTo({coil}))
    End Sub
End Class
