' The project file (.tpdx) made, saved and opened through tpdxGlobals, and frmHost.Export's zipped XML read back through XmlWrapperReader.
Imports System.IO
Imports TPDx

' A failed open or export shows a message box, which would wait forever under Xvfb.
<TestFixture(), Timeout(60000)> _
Public Class ProjectFileTests

    Private folder As String
    Private file As String

    <SetUp()> _
    Public Sub MakeProject()
        folder = Path.Combine(Path.GetTempPath(), "tpdx-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        file = Path.Combine(folder, "office.tpdx")
        tpdxGlobals.SetLaunchClient(tpdxEnums.LaunchClientType.Systems)
        tpdxGlobals.NewProject(file)
        SampleModel.Fill(tpdxGlobals.TheProject)
        tpdxGlobals.SaveProject()
        tpdxGlobals.CloseProject()
    End Sub

    <TearDown()> _
    Public Sub RemoveFolder()
        tpdxGlobals.CloseProject()
        tpdxGlobals.TheProject = Nothing
        Directory.Delete(folder, True)
    End Sub

    ''' <summary>
    ''' The sample model's content, with each reference pointing at the model's own object.
    ''' </summary>
    Private Sub AssertSampleModel(ByVal m As Model)
        Assert.That(m.Name, [Is].Not.Empty)
        Assert.That(m.Zones.Select(Function(z) z.Name), [Is].EqualTo({"Office", "Meeting"}))
        Assert.That(m.Zones(1).Volume, [Is].EqualTo(60))
        Assert.That(m.ZoneGroups.Count, [Is].EqualTo(1))
        Dim sys As sysMechVent = CType(m.Systems.Single(), sysMechVent)
        Assert.That(sys.Name, [Is].EqualTo("AHU 1"))
        Dim hg As HeatGroup = m.Plantroom.HeatGroups.Single()
        For Each z As Zone In m.Zones
            Assert.That(z.ZoneGroups.Single(), [Is].SameAs(m.ZoneGroups(0)))
            Assert.That(z.System, [Is].SameAs(sys))
            Dim member As sysMechVentMember = CType(sys.FindMemberByGUID(z.GUID), sysMechVentMember)
            Assert.That(member.Zone, [Is].SameAs(z))
            Assert.That(member.ZoneHeating.Group, [Is].SameAs(hg))
        Next
        Assert.That(sys.Members.Count, [Is].EqualTo(2))
        Dim circ As hcircOneBoiler = CType(m.Plantroom.Circuits.Single(), hcircOneBoiler)
        Assert.That(circ.HeatGroup, [Is].SameAs(hg))
        Assert.That(hg.Circuit, [Is].SameAs(circ))
        Assert.That(circ.Boiler.DesignCondition, [Is].SameAs(m.Plantroom.DesignConditions.Single()))
        Assert.That(circ.Boiler.DesignCondition.Name, [Is].EqualTo("Winter"))
    End Sub

    <Test()> _
    Public Sub SavedProjectOpensWithTheSameModel()
        tpdxGlobals.OpenProject(file)
        AssertSampleModel(tpdxGlobals.TheProject)
    End Sub

    ''' <summary>
    ''' frmHost.Export on the project, and its database read back as a studio host reads it.
    ''' </summary>
    Private Function ReadExport() As Model
        Dim host As New frmHost
        host.Export(file)

        Dim xml As New Xml.XmlDocument
        Using zip As Ionic.Zip.ZipFile = Ionic.Zip.ZipFile.Read(file & "2013"), entry As New MemoryStream
            zip("database").Extract(entry)
            entry.Position = 0
            xml.Load(entry)
        End Using
        Dim reader As New XmlWrapperReader(xml, xml.SelectSingleNode("/TPDx/Project"), New List(Of XmlWrapperDelayLoadBase))
        Dim m As New Model
        m.Serialise(reader)
        reader.Finalise()
        Return m
    End Function

    <Test()> _
    Public Sub ExportedDatabaseReadsBackIntoTheSameModel()
        AssertSampleModel(ReadExport())
    End Sub

    ''' <summary>
    ''' Members that make a missing pre-heat coil when saved (CAV rooftop), and members whose zone
    ''' heating reads their system (the NPO heating and ventilation systems), read back with the
    ''' components they were saved with, each on its member.
    ''' </summary>
    <Test()> _
    Public Sub ExportedMembersReadBackWithTheirComponents()
        For Each make As Func(Of Model, HVACSystem) In New Func(Of Model, HVACSystem)() {Function(p As Model) New sysCAVRooftop, Function(p As Model) New npoSystem9(p)}
            tpdxGlobals.OpenProject(file)
            Dim old As HVACSystem = tpdxGlobals.TheProject.Systems.Single()
            Dim sys As HVACSystem = make(tpdxGlobals.TheProject)
            sys.Name = old.Name
            sys.Zones = old.Zones
            tpdxGlobals.TheProject.Systems.Remove(old)
            tpdxGlobals.TheProject.Systems.Add(sys)
            Dim saved As String()() = sys.Members.Select(Function(m) m.Components.Select(Function(c) c.Name).ToArray()).ToArray()
            tpdxGlobals.SaveProject()
            tpdxGlobals.CloseProject()

            Dim read As HVACSystem = ReadExport().Systems.Single()
            Assert.That(read.GetType(), [Is].EqualTo(sys.GetType()))
            Assert.That(read.Members.Select(Function(m) m.Components.Select(Function(c) c.Name).ToArray()).ToArray(), [Is].EqualTo(saved))
            For Each member As HVACSystemMember In read.Members
                Assert.That(member.Parent, [Is].SameAs(read))
                Assert.That(member.Components.Select(Function(c) c.ParentObject), Has.All.SameAs(member))
            Next
            If TypeOf read Is npoSystem9 Then Assert.That(read.Members.Select(Function(m) m.Components.OfType(Of compZoneHeating)().Single().Group), Has.All.Not.Null.And.SameAs(CType(read, npoSystem9).HeatFuel))
        Next
    End Sub
End Class
