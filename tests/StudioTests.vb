' The studio clients: what the launch client a studio host hands in changes, the document a model writes itself through Model.CreateTPD, and the example's studio host on a Systems project.
Imports System.ComponentModel
Imports System.IO
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Imports TPDx

' A failed step of the document creation shows a message box, which would wait forever under Xvfb.
<TestFixture(), Timeout(60000)> _
Public Class StudioTests

    Private folder As String

    ''' <summary>
    ''' The property grid's drop-down service: keeps the rows an editor offers and chooses none.
    ''' </summary>
    Private Class ListService
        Implements IServiceProvider, IWindowsFormsEditorService

        Public Rows As String()

        Public Function GetService(ByVal serviceType As Type) As Object Implements IServiceProvider.GetService
            Return Me
        End Function

        Public Sub DropDownControl(ByVal control As Control) Implements IWindowsFormsEditorService.DropDownControl
            Rows = CType(control, ListBox).Items.Cast(Of Object).Select(Function(o) o.ToString()).ToArray()
        End Sub

        Public Sub CloseDropDown() Implements IWindowsFormsEditorService.CloseDropDown
        End Sub

        Public Function ShowDialog(ByVal dialog As Form) As DialogResult Implements IWindowsFormsEditorService.ShowDialog
            Return DialogResult.None
        End Function
    End Class

    Private Function Offered(ByVal component As Object, ByVal propertyName As String) As String()
        Dim service As New ListService
        Dim editor As Drawing.Design.UITypeEditor = CType(TypeDescriptor.GetProperties(component)(propertyName).GetEditor(GetType(Drawing.Design.UITypeEditor)), Drawing.Design.UITypeEditor)
        editor.EditValue(Nothing, service, "")
        Return service.Rows
    End Function

    <SetUp()> _
    Public Sub MakeFolder()
        folder = Path.Combine(Path.GetTempPath(), "tpdx-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        ' As a studio launch finds them: no document of the Systems host to add to.
        tpdxGlobals.ExistingFile = False
        tpdxGlobals.ExistingPlantroom = Nothing
    End Sub

    <TearDown()> _
    Public Sub RemoveFolder()
        Model.ForceClient(LaunchClientType.Systems)
        tpdxGlobals.TheProject = Nothing
        Directory.Delete(folder, True)
    End Sub

    <Test()> _
    Public Sub UnderUKBRStudioANewSystemCarriesRegulationDataAndTheListsOfferItsEntries()
        Dim host As New frmHost
        host.GetWizardPages(LaunchClientType.UKBRStudio)

        Dim sys As New sysMechVent
        Assert.That(sys.RegsObject, [Is].InstanceOf(Of BRUKL_System))
        ' A PV panel's inverter is only ever sized, and its panels do not track the sun.
        Dim pv As New PVPanel
        Assert.That(Offered(pv, "ACInverterSizeConv"), [Is].EqualTo({"Sized"}))
        Assert.That(Offered(pv, "OrientationConv"), [Is].EqualTo({"Value"}))
    End Sub

    <Test()> _
    Public Sub CreateTPDWithoutResultsFilesWritesTheSystemsIntoANewDocument()
        Dim file As String = Path.Combine(folder, "studio.tpd")
        Dim model As New Model
        model.ForceModel(LaunchClientType.NPOStudio)
        SampleModel.Fill(model)
        model.TPDFilePath = file

        model.CreateTPD()
        ' CreateTPD reports nothing: the document is there once its plantroom has been saved.
        Dim doc As New TPD.TPDDoc
        Dim deadline As Date = Now.AddSeconds(30)
        Do Until (doc.Open(file) AndAlso doc.EnergyCentre.GetPlantRoomCount > 0) OrElse Now > deadline
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        Loop

        Dim plant As TPD.PlantRoom = doc.EnergyCentre.GetPlantRoom(1)
        Assert.That(plant.GetSystemCount, [Is].EqualTo(1))
        Assert.That(plant.GetSystem(1).Name, [Is].EqualTo(model.Systems(0).TypeStr & " - AHU 1"))
        Assert.That(plant.GetHeatingGroupCount, [Is].EqualTo(1))
    End Sub

    ''' <summary>
    ''' A studio's Finish stores its model through ExportTPDxModel, which saves a copy of it: the
    ''' baseline systems come back of their own types, with their members and edited values, on
    ''' the copy's plant.
    ''' </summary>
    <Test()> _
    Public Sub ExportTPDxModelKeepsBaselineSystemsOnTheirPlant()
        Dim model As New Model
        model.ForceModel(LaunchClientType.NPOStudio)
        Dim systems As HVACSystem() = {New npoPTAC(model), New npoPSZAC(model), New npoPackVAVReheat(model), New npoVAVPFP(model), New npoSystem9(model), New npoSystem10(model)}
        For Each sys As HVACSystem In systems
            Dim zones As New ObjectModel.Collection(Of Zone)
            For Each name As String In {" east", " west"}
                Dim z As New Zone(sys.TypeStr & name, 100, 30) With {.GUID = Guid.NewGuid().ToString()}
                model.Zones.Add(z)
                zones.Add(z)
            Next
            sys.Zones = zones
            model.Systems.Add(sys)
        Next
        CType(systems(2), npoPackVAVReheat).Exchanger.SensibleEfficiency = 0.62
        CType(systems(4), npoSystem9).SupplyFan.SFP = 0.99
        CType(systems(4).Members(0), npoHeatingVentilationMember).ZoneHeating.SizeFraction = 1.15
        Dim gas As New FuelSource(tpdxEnums.FuelType.NaturalGas) With {.Name = "Mains gas"}
        model.Plantroom.FuelSources.Add(gas)
        CType(CType(systems(3), npoVAVPFP).CoolingCircuit, npoCooling).Chiller.FuelSource = gas
        Dim file As String = Path.Combine(folder, "baseline.tpdx")
        model.ExportTPDxModel(file, model)

        tpdxGlobals.OpenProject(file)
        Dim read As HVACSystem() = tpdxGlobals.TheProject.Systems.ToArray()
        Dim plant As Plantroom = tpdxGlobals.TheProject.Plantroom
        Assert.That(read.Select(Function(s) s.GetType()), [Is].EqualTo(systems.Select(Function(s) s.GetType())))
        Assert.That(read.Select(Function(s) s.Members.Count), Has.All.EqualTo(2))
        Assert.That(plant.Circuits.Select(Function(c) c.GetType()), [Is].EqualTo(model.Plantroom.Circuits.Select(Function(c) c.GetType())))
        Dim ptac As npoPTAC = CType(read(0), npoPTAC)
        Assert.That(plant.Circuits, Has.Member(ptac.CoolCircuit).And.Member(ptac.HeatCircuit))
        Assert.That(CType(ptac.Members(1), npoPTACMember).CoolingCoil.RefrigerantGroup, [Is].SameAs(CType(ptac.CoolCircuit, hcHeatPump).RefrigerantGroup))
        Dim pszac As npoPSZAC = CType(read(1), npoPSZAC)
        Assert.That(plant.Circuits, Has.Member(pszac.CoolCircuit))
        Assert.That(plant.FuelGroups, Has.Member(pszac.HeatCircuit))
        Dim packaged As npoPackVAVReheat = CType(read(2), npoPackVAVReheat)
        Assert.That(plant.Circuits, Has.Member(packaged.CoolingCircuit).And.Member(packaged.HeatingCircuit))
        Dim pfp As npoVAVPFP = CType(read(3), npoVAVPFP)
        Assert.That(plant.Circuits, Has.Member(pfp.CoolingCircuit))
        Assert.That(plant.ElectricGroups, Has.Member(pfp.HeatingCircuit))
        Assert.That(plant.FuelSources, Has.Member(CType(pfp.CoolingCircuit, npoCooling).Chiller.FuelSource))
        Assert.That(packaged.Exchanger.SensibleEfficiency, [Is].EqualTo(0.62))
        Dim system9 As npoSystem9 = CType(read(4), npoSystem9)
        Assert.That(plant.FuelGroups, Has.Member(system9.HeatFuel))
        Assert.That(system9.SupplyFan.SFP, [Is].EqualTo(0.99))
        Assert.That(system9.SupplyFan.ParentObject, [Is].SameAs(system9))
        Assert.That(CType(system9.Members(0), npoHeatingVentilationMember).ZoneHeating.SizeFraction, [Is].EqualTo(1.15))
        ' Read from the member's list, as the design conditions page does, not through ZoneHeating.
        Assert.That(plant.ElectricGroups, Has.Member(read(5).Members(0).Components.OfType(Of compZoneHeating)().Single().Group))
        tpdxGlobals.CloseProject()
    End Sub

    ''' <summary>
    ''' The start command's studio given a project of the Systems wizard with an air-source heat
    ''' pump circuit, and Finish pressed on its first page: the host's Export call makes the model
    ''' it reads, and the project it writes back keeps the heat pump on its refrigerant group.
    ''' </summary>
    <Test(), Apartment(Threading.ApartmentState.STA)> _
    Public Sub StudioOpensASystemsProjectAndFinishKeepsItsHeatPumpCircuit()
        Dim file As String = Path.Combine(folder, "clinic.tpdx")
        tpdxGlobals.SetLaunchClient(LaunchClientType.Systems)
        tpdxGlobals.NewProject(file)
        SampleModel.Fill(tpdxGlobals.TheProject)
        tpdxGlobals.TheProject.Plantroom.Circuits.Add(New hcHeatPump(New RefGroup With {.Name = "ASHP loop"}))
        tpdxGlobals.SaveProject()
        tpdxGlobals.CloseProject()

        Dim systemRows As String() = Nothing
        Dim finisher As New Timer
        finisher.Interval = 100
        AddHandler finisher.Tick, Sub()
                                      Dim studio As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Text = "NPOStudio" AndAlso f.Visible)
                                      If studio Is Nothing Then Return
                                      finisher.Stop()
                                      Dim zones As pnlStageZones = CType(studio.Controls.Find("PnlStage11", True)(0), pnlStageZones)
                                      systemRows = zones.tvwSystems.Root.Children.Select(Function(r) CStr(CType(r.Tag, EDSL.Controls.Tree.Node).Tag.Name)).ToArray()
                                      CType(studio.Controls.Find("btnFinish", True)(0), Button).PerformClick()
                                  End Sub
        finisher.Start()
        Global.Example.Studio.Run({"NPOStudio", file})
        finisher.Dispose()

        Assert.That(systemRows, [Is].EqualTo({"AHU 1"}))
        tpdxGlobals.OpenProject(file)
        Dim circ As hcHeatPump = tpdxGlobals.TheProject.Plantroom.Circuits.OfType(Of hcHeatPump)().Single()
        Assert.That(circ.RefrigerantGroup, [Is].SameAs(tpdxGlobals.TheProject.Plantroom.RefrigerantGroups.Single()))
        Assert.That(tpdxGlobals.TheProject.Systems.Single().Zones.Count, [Is].EqualTo(2))
        tpdxGlobals.CloseProject()
    End Sub
End Class
