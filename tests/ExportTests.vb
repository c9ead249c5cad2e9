' Export to the host document: the export page's Generate writes a project into a document through TPDCreationObject, and frmHost's DoTPDImport rebuilds a project from it.
Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports TPDx

<TestFixture(), Apartment(ApartmentState.STA), Timeout(120000)> _
Public Class ExportTests

    Private dir As String
    Private proc As pnlStageExport.WindowProcDelegate

    <SetUp()> _
    Public Sub MakeFolder()
        dir = Path.Combine(Path.GetTempPath(), "tpdx-export-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        ' The sample's building file, with its results split in two files of one zone each.
        Dim sample As String = Path.Combine(TestContext.CurrentContext.TestDirectory, "..", "..", "..", "..", "example", "sample")
        File.Copy(Path.Combine(sample, "office.tbd"), Path.Combine(dir, "office.tbd"))
        Dim lines As String() = File.ReadAllLines(Path.Combine(sample, "office.tsd"))
        Dim zoneLines = lines.Where(Function(l) l.StartsWith("zonedata")).ToList()
        Dim common = lines.Where(Function(l) Not l.StartsWith("zonedata")).ToList()
        File.WriteAllLines(Path.Combine(dir, "office.tsd"), common.Concat({zoneLines(0)}))
        File.WriteAllLines(Path.Combine(dir, "meeting.tsd"), common.Concat({zoneLines(1)}))
    End Sub

    <TearDown()> _
    Public Sub RemoveFolder()
        tpdxGlobals.CloseProject()
        tpdxGlobals.TheProject = Nothing
        tpdxGlobals.activeDoc = Nothing
        tpdxGlobals.ExistingFile = False
        tpdxGlobals.ExistingPlantroom = Nothing
        Directory.Delete(dir, True)
    End Sub

    ''' <summary>
    ''' The project as the pages make it: both results files imported; a CAV system on the office
    ''' and mechanical ventilation with a radiator on the meeting room; the CAV heating coil and
    ''' the radiator on a single-boiler circuit, sized for a design condition of their own, the
    ''' cooling coil on a single-chiller circuit; both zones on a boiler DHW circuit; a heat pump
    ''' refrigerant circuit, a PV panel and a gas fuel source.
    ''' </summary>
    Private Function MakeProject() As Model
        tpdxGlobals.SetLaunchClient(tpdxEnums.LaunchClientType.Systems)
        tpdxGlobals.ExistingFile = False
        tpdxGlobals.ExistingPlantroom = Nothing
        tpdxGlobals.NewProject(Path.Combine(dir, "office.tpdx"))
        Dim project As Model = tpdxGlobals.TheProject
        For Each tsdPath As String In {Path.Combine(dir, "office.tsd"), Path.Combine(dir, "meeting.tsd")}
            Dim tsdDoc As New TSD.TSDDocument
            tsdDoc.openReadOnly(tsdPath)
            Assert.That(tpdxGlobals.ImportTSD(tsdDoc, New BackgroundWorker With {.WorkerReportsProgress = True}), [Is].True)
            project.TSDs.Add(tsdPath)
        Next

        Dim office As Zone = project.Zones.First(Function(z) z.Name = "Open plan office")
        Dim meeting As Zone = project.Zones.First(Function(z) z.Name = "Meeting room")
        Dim cav As sysCAVRooftop = AssignSystem(project, "Office AHU", {office}, New sysCAVRooftop)
        Dim vent As sysMechVent = AssignSystem(project, "Meeting vent", {meeting}, New sysMechVent)
        Dim peak As New DesignCondition(tpdxEnums.DesignConditionType.Standard, "Peak week", 1, 168)
        project.Plantroom.DesignConditions.Add(peak)

        Dim heat As New HeatGroup
        project.Plantroom.Circuits.Add(New hcircOneBoiler(heat))
        heat.Name = "LTHW"
        Dim cool As New CoolGroup
        project.Plantroom.Circuits.Add(New ccircOneChiller(cool))
        cool.Name = "CHW"
        Dim cavMember As sysCAVRooftopMember = CType(cav.Members(0), sysCAVRooftopMember)
        cavMember.HeatingCoil.HeatingGroup = heat
        cavMember.HeatingCoil.DesignCondition = peak
        cavMember.CoolingCoil.CoolGroup = cool
        Dim radiator As compZoneHeating = CType(vent.Members(0), sysMechVentMember).ZoneHeating
        radiator.Group = heat
        radiator.DesignCondition = peak
        Dim dhw As New DHWGroup
        project.Plantroom.Circuits.Add(New dcircBoilerNoTank(dhw))
        dhw.Name = "HWS"
        office.DHWGroup = dhw
        meeting.DHWGroup = dhw
        Dim refrigerant As New RefGroup
        project.Plantroom.Circuits.Add(New hcHeatPump(refrigerant))
        refrigerant.Name = "VRF loop"

        project.Plantroom.Renewables.Add(New PVPanel With {.Name = "Roof PV"})
        project.Plantroom.FuelSources.Add(New FuelSource(tpdxEnums.FuelType.NaturalGas) With {.Name = "Mains gas"})
        project.TPDFilePath = Path.Combine(dir, "office.tpd")
        Return project
    End Function

    ''' <summary>
    ''' As the zone page drags a zone into a new system and the systems page then gives it a type.
    ''' </summary>
    Private Shared Function AssignSystem(Of T As HVACSystem)(ByVal project As Model, ByVal name As String, ByVal zones As Zone(), ByVal typed As T) As T
        Dim unassigned As New sysOccupiedUnheated With {.Name = name, .Multiplicity = 1}
        project.Systems.Add(unassigned)
        For Each zone As Zone In zones
            unassigned.AddZone(zone)
        Next
        unassigned.UpdatePropertyTransferStore()
        unassigned.ClearSystem(typed.Type)
        typed.Name = unassigned.Name
        typed.Multiplicity = unassigned.Multiplicity
        typed.Zones = unassigned.Zones
        typed.PropertyTransferStore = unassigned.PropertyTransferStore
        typed.ApplyPropertyTransferStore()
        project.Systems.Remove(unassigned)
        project.Systems.Add(typed)
        Return typed
    End Function

    ''' <summary>
    ''' Generate on the export page, with the host's active document: the page ticks each stage
    ''' on its own thread as its message arrives, and its last tick closes the wizard. In front
    ''' of the page's procedure, the document is opened from its file when saving is reported, as
    ''' the host may go on once the wizard closes. Returns the document opened again at the end.
    ''' </summary>
    Private Function Generate(ByVal project As Model) As TPD.TPDDoc
        Dim active As New TPD.TPDDoc
        active.Create(Path.Combine(dir, "Untitled.tpd"))
        tpdxGlobals.activeDoc = active
        Dim host As New frmHost
        host.Show()
        Dim wiz As EDSL.Controls.Wizard.WizardForm = CType(host.Controls(0), EDSL.Controls.Wizard.WizardForm)
        wiz.PageIndex = wiz.Pages.Count - 1
        Dim page As pnlStageExport = CType(wiz.Pages(wiz.PageIndex).Controls(0), pnlStageExport)
        page.Initialise()
        Application.DoEvents()
        Dim pageThread As Thread = Thread.CurrentThread
        Dim otherThreads As Integer = 0
        AddHandler page.tvwSystems.Invalidated, Sub() If Thread.CurrentThread IsNot pageThread Then Interlocked.Increment(otherThreads)

        page.btnGenerate.PerformClick()
        Dim hwnd As Integer = CInt(GetType(pnlStageExport).GetField("gHW", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(page))
        Dim pageProc As Integer
        Dim savedWhenReported As TPD.TPDDoc = Nothing
        proc = Function(hw As Integer, msg As Integer, wp As Integer, lp As Integer) As Integer
                   If msg = 1337 AndAlso wp = TPDCreationObject.MSG_SAVING Then
                       savedWhenReported = New TPD.TPDDoc
                       If Not savedWhenReported.Open(project.TPDFilePath) Then savedWhenReported = Nothing
                   End If
                   Return pnlStageExport.CallWindowProc(pageProc, hw, msg, wp, lp)
               End Function
        pageProc = pnlStageExport.SetWindowLong(hwnd, -4, proc)
        Dim until As DateTime = DateTime.Now.AddSeconds(60)
        While Not host.IsDisposed AndAlso host.Visible AndAlso DateTime.Now < until
            Application.DoEvents()
            Thread.Sleep(10)
        End While

        Assert.That(host.Visible AndAlso Not host.IsDisposed, [Is].False, "the wizard did not close")
        Assert.That(otherThreads, [Is].EqualTo(0), "the progress list was redrawn from a worker thread")
        Assert.That(savedWhenReported, [Is].Not.Null, "no document when saving was reported")
        Assert.That(savedWhenReported.EnergyCentre.GetPlantRoomCount(), [Is].EqualTo(1))
        Dim doc As New TPD.TPDDoc
        Assert.That(doc.Open(project.TPDFilePath), [Is].True)
        Return doc
    End Function

    <Test()> _
    Public Sub GenerateWritesEachStageIntoTheDocument()
        Dim doc As TPD.TPDDoc = Generate(MakeProject())

        Dim ec As TPD.EnergyCentre = doc.EnergyCentre
        Assert.That(ec.GetTSDDataCount(), [Is].EqualTo(2))
        Assert.That(ec.GetTSDData(1).GetZoneLoad(1).Name, [Is].EqualTo("Open plan office"))
        Assert.That(ec.GetTSDData(2).GetZoneLoad(1).Name, [Is].EqualTo("Meeting room"))
        Dim dcs As New List(Of String)
        For i As Integer = 1 To ec.GetDesignConditionCount()
            dcs.Add(ec.GetDesignCondition(i).Name)
        Next
        Assert.That(dcs, Has.Member("Peak week").And.Member("Winter design day").And.Member("July design day"))
        Dim fuels As New List(Of String)
        For i As Integer = 1 To ec.GetFuelSourceCount()
            fuels.Add(ec.GetFuelSource(i).Name)
        Next
        Assert.That(fuels, Has.Member("Mains gas"))

        Assert.That(ec.GetPlantRoomCount(), [Is].EqualTo(1))
        Dim room As TPD.PlantRoom = ec.GetPlantRoom(1)
        Dim systems As New List(Of String)
        For i As Integer = 1 To room.GetSystemCount()
            systems.Add(room.GetSystem(i).Name)
        Next
        Assert.That(systems.Count, [Is].EqualTo(2))
        Assert.That(systems, Has.Some.EndsWith("Office AHU").And.Some.EndsWith("Meeting vent"))
        Assert.That(room.GetHeatingGroupCount(), [Is].EqualTo(1))
        Assert.That(room.GetCoolingGroupCount(), [Is].EqualTo(1))
        Assert.That(room.GetDHWGroupCount(), [Is].EqualTo(1))
        Assert.That(room.GetRefrigerantGroupCount(), [Is].EqualTo(1))
        Assert.That(room.GetRefrigerantGroup(1).Name, [Is].EqualTo("VRF loop"))
        ' The office coils and the meeting room radiator hang on the groups, the heating ones
        ' sized for the design condition; both zones draw hot water from the DHW group.
        Dim heat As TPD.HeatingGroup = room.GetHeatingGroup(1)
        Assert.That(heat.Name, [Is].EqualTo("LTHW"))
        Assert.That(heat.GetComponentCount(), [Is].EqualTo(2))
        Dim coil As TPD.HeatingCoil = CType(heat.GetComponent(1), TPD.HeatingCoil)
        Assert.That(coil.GetDesignConditionCount(), [Is].EqualTo(1))
        Assert.That(coil.GetDesignCondition(1).Name, [Is].EqualTo("Peak week"))
        Assert.That(heat.GetComponent(2), [Is].InstanceOf(GetType(TPD.Radiator)))
        Assert.That(room.GetCoolingGroup(1).Name, [Is].EqualTo("CHW"))
        Assert.That(room.GetCoolingGroup(1).GetComponentCount(), [Is].EqualTo(1))
        Assert.That(room.GetDHWGroup(1).Name, [Is].EqualTo("HWS"))
        Assert.That(room.GetDHWGroup(1).GetComponentCount(), [Is].EqualTo(2))
        Dim pvs As New List(Of String)
        For i As Integer = 1 To room.GetComponentCount()
            If TypeOf room.GetComponent(i) Is TPD.PVPanel Then pvs.Add(room.GetComponent(i).Name)
        Next
        Assert.That(pvs, [Is].EqualTo({"Roof PV"}))
    End Sub

    ''' <summary>
    ''' A heating and ventilation system on both zones: each member's own zone in the written
    ''' system's zone group is sized on the supply fan's sizing temperature difference.
    ''' </summary>
    <Test()> _
    Public Sub HeatingVentilationSizesEachMembersOwnZone()
        Dim project As Model = MakeProject()
        project.Systems.Clear()
        Dim hv As npoSystem9 = AssignSystem(project, "Heating vent", project.Zones.ToArray(), New npoSystem9(project))
        Assert.That(hv.Members.Count, [Is].EqualTo(2))
        Assert.That(hv.SupplyFan.FanType, [Is].EqualTo(tpdxEnums.FanType.Sized))

        Dim tpdSys As TPD.System = Nothing
        Dim room As TPD.PlantRoom = Generate(project).EnergyCentre.GetPlantRoom(1)
        For i As Integer = 1 To room.GetSystemCount()
            If room.GetSystem(i).Name.EndsWith("Heating vent") Then tpdSys = room.GetSystem(i)
        Next
        Dim group As TPD.ComponentGroup = Enumerable.Range(1, tpdSys.GetComponentCount()).Select(Function(i) tpdSys.GetComponent(i)).OfType(Of TPD.ComponentGroup)().Single()
        Assert.That(hv.SupplyFan.SizingDeltaT, [Is].GreaterThan(0))
        For Each index As Integer In {4, 6}
            Dim zone As TPD.SystemZone = CType(group.GetComponent(index), TPD.SystemZone)
            Assert.That(zone.FlowRate.SizeValue1, [Is].EqualTo(hv.SupplyFan.SizingDeltaT).Within(0.000001))
            Assert.That(zone.FlowRate.SizeValue2, [Is].EqualTo(hv.SupplyFan.SizingDeltaT).Within(0.000001))
        Next
    End Sub

    Private Shared Function FindButton(ByVal parent As Control, ByVal name As String) As Button
        For Each c As Control In parent.Controls
            If c.Name = name AndAlso TypeOf c Is Button Then Return CType(c, Button)
            Dim b As Button = FindButton(c, name)
            If b IsNot Nothing Then Return b
        Next
        Return Nothing
    End Function

    <Test()> _
    Public Sub ModifyingTheDocumentRebuildsTheProject()
        Dim written As Model = MakeProject()
        Generate(written).Close()
        tpdxGlobals.CloseProject()

        ' The start command given that document: the host opens it, the wizard goes on to the
        ' project type page, and Next with "Modify the existing Systems project" and its plantroom.
        Dim doc As New TPD.TPDDoc
        Assert.That(doc.Open(written.TPDFilePath), [Is].True)
        Using host As New frmHost
            host.SetPointer(doc, written.TPDFilePath)
            host.Show()
            Dim nextButton As Button = FindButton(host, "btnNext")
            nextButton.PerformClick()
            Assert.That(host.radCurrent.Enabled, [Is].True)
            Assert.That(host.cmbPlantroom.Items.Count, [Is].EqualTo(2))
            host.radCurrent.Checked = True
            host.cmbPlantroom.SelectedIndex = 1
            nextButton.PerformClick()
        End Using

        Dim project As Model = tpdxGlobals.TheProject
        Assert.That(project.Zones.Select(Function(z) z.Name), [Is].EquivalentTo({"Open plan office", "Meeting room"}))
        Assert.That(project.Surfaces.Count, [Is].EqualTo(6))
        Assert.That(project.Systems.Count, [Is].EqualTo(2))
        Dim cav As HVACSystem = project.Systems.Single(Function(s) s.Name.EndsWith("Office AHU"))
        Dim vent As HVACSystem = project.Systems.Single(Function(s) s.Name.EndsWith("Meeting vent"))
        Assert.That(cav.Zones.Select(Function(z) z.Name), [Is].EqualTo({"Open plan office"}))
        Assert.That(vent.Zones.Select(Function(z) z.Name), [Is].EqualTo({"Meeting room"}))
        Dim heat As HeatGroup = project.Plantroom.HeatGroups.Single()
        Dim cool As CoolGroup = project.Plantroom.CoolGroups.Single()
        Dim dhw As DHWGroup = project.Plantroom.DHWGroups.Single()
        Assert.That(heat.TPDObject.Name, [Is].EqualTo("LTHW"))
        Assert.That(cool.TPDObject.Name, [Is].EqualTo("CHW"))
        Assert.That(dhw.TPDObject.Name, [Is].EqualTo("HWS"))
        Assert.That(project.Plantroom.RefrigerantGroups.Single().TPDObject.Name, [Is].EqualTo("VRF loop"))
        ' The coils and the radiator come back in their systems, on their groups and with their
        ' design condition; the zones come back on the DHW group.
        Dim coil As compHeatCoil = cav.Components.OfType(Of compHeatCoil)().Single()
        Assert.That(coil.HeatingGroup, [Is].SameAs(heat))
        Assert.That(coil.DesignCondition.Name, [Is].EqualTo("Peak week"))
        Assert.That(heat.DesignCondition, [Is].SameAs(coil.DesignCondition))
        Assert.That(cav.Components.OfType(Of compCoolCoil)().Single().CoolGroup, [Is].SameAs(cool))
        Assert.That(vent.Components.OfType(Of compZoneHeating)().Single().Group, [Is].SameAs(heat))
        Assert.That(project.Zones.All(Function(z) z.DHWGroup Is dhw), [Is].True)
        Assert.That(project.Plantroom.ElectricGroups.Count, [Is].GreaterThanOrEqualTo(2))
        Assert.That(project.Plantroom.DesignConditions.Select(Function(d) d.Name), Has.Member("Peak week").And.Member("Winter design day").And.Member("July design day"))
        Assert.That(project.Plantroom.FuelSources.Select(Function(f) f.Name), Has.Member("Mains gas"))
    End Sub

End Class
