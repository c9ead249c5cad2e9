' Issue 3: the plug-in's own model written into a new host plant document through its Export methods, the document kept in its file, and values shown through the unit converter.
Imports System.IO
Imports TPDx

''' <summary>
''' The model both test files use, filled the way the pages fill it: two zones of one zone group
''' put on a new system that is then made a mechanical ventilation system, and a one-boiler heating
''' circuit heating both zones and sized on the building's heating design day.
''' </summary>
Friend Module SampleModel
    Friend Sub Fill(ByVal model As Model)
        Dim grp As New ZoneGroup("Ground floor", False, "")
        model.ZoneGroups.Add(grp)
        Dim stage As New sysOccupiedUnheated
        stage.Name = "AHU 1"
        model.Systems.Add(stage)
        For Each z As Zone In {New Zone("Office", 300, 100), New Zone("Meeting", 60, 20)}
            z.GUID = "Z" & (model.Zones.Count + 1).ToString()
            z.ZoneGroups.Add(grp)
            model.Zones.Add(z)
            stage.AddZone(z)
        Next
        Dim sys As New sysMechVent
        sys.Name = stage.Name
        sys.Zones = stage.Zones
        model.Systems.Remove(stage)
        model.Systems.Add(sys)

        Dim dc As New DesignCondition(tpdxEnums.DesignConditionType.HeatingDay, "Winter", 1, 24)
        model.Plantroom.DesignConditions.Add(dc)
        Dim hg As New HeatGroup
        Dim circ As New hcircOneBoiler(hg)
        model.Plantroom.Circuits.Add(circ)
        circ.Boiler.DesignCondition = dc
        For Each m As sysMechVentMember In sys.Members
            m.ZoneHeating.Group = hg
        Next
    End Sub
End Module

<TestFixture()> _
Public Class HostDocumentTests

    Private folder As String

    <SetUp()> _
    Public Sub MakeFolder()
        folder = Path.Combine(Path.GetTempPath(), "tpdx-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        tpdxGlobals.SetLaunchClient(tpdxEnums.LaunchClientType.Systems)
    End Sub

    <TearDown()> _
    Public Sub RemoveFolder()
        tpdxGlobals.TheProject = Nothing
        Directory.Delete(folder, True)
    End Sub

    ''' <summary>
    ''' Writes the sample model into a new document at file in TPDCreationObject's order: results
    ''' file, design conditions, plantroom, groups, circuits, systems.
    ''' </summary>
    Private Function ExportSample(ByVal file As String) As TPD.TPDDoc
        IO.File.WriteAllText(Path.Combine(folder, "b.tbd"), "zone Z1 | Office | 300 | 100" & vbLf & "zone Z2 | Meeting | 60 | 20" & vbLf & "heatingdesignday Winter")
        IO.File.WriteAllText(Path.Combine(folder, "r.tsd"), "building b.tbd" & vbLf & "zonedata Z1 | Office" & vbLf & "zonedata Z2 | Meeting")
        tpdxGlobals.TheProject = New Model
        SampleModel.Fill(tpdxGlobals.TheProject)
        Dim model As Model = tpdxGlobals.TheProject

        Dim doc As New TPD.TPDDoc
        doc.Create(file)
        doc.EnergyCentre.AddTSDData(Path.Combine(folder, "r.tsd"), 0)
        For Each dc As DesignCondition In model.Plantroom.DesignConditions
            dc.Export(doc.EnergyCentre)
        Next
        Dim plant As TPD.PlantRoom = doc.EnergyCentre.AddPlantRoom
        For Each hg As HeatGroup In model.Plantroom.HeatGroups
            hg.Export(plant)
        Next
        For Each c As BaseCircuit In model.Plantroom.Circuits
            c.Export(plant, New Drawing.Point(100, 100))
        Next
        For Each s As HVACSystem In model.Systems
            s.Export(doc, plant)
        Next
        Return doc
    End Function

    <Test()> _
    Public Sub AirSystemAndHeatingCircuitReadBackFromTheDocument()
        Dim doc As TPD.TPDDoc = ExportSample(Path.Combine(folder, "new.tpd"))
        Dim sys As HVACSystem = tpdxGlobals.TheProject.Systems(0)
        Dim plant As TPD.PlantRoom = doc.EnergyCentre.GetPlantRoom(1)

        Assert.That(plant.GetSystemCount, [Is].EqualTo(1))
        Dim tpdSys As TPD.System = plant.GetSystem(1)
        Assert.That(tpdSys.Name, [Is].EqualTo(sys.TypeStr & " - AHU 1"))
        Assert.That(tpdSys.GUID, [Is].EqualTo(sys.GUID))
        ' One copy of the member's components per zone, each zone on its own zone load.
        Dim grp As TPD.ComponentGroup = CType(tpdSys.GetComponent(1), TPD.ComponentGroup)
        For i As Integer = 0 To 1
            Dim zone As TPD.SystemZone = CType(grp.GetComponent(i * 6 + 6), TPD.SystemZone)
            Assert.That(zone.GetZoneLoad(1).GUID, [Is].EqualTo(sys.Members(i).Zone.GUID))
        Next

        ' The circuit's heating group takes both zones' radiators; its boiler is sized on the design day.
        Assert.That(plant.GetHeatingGroupCount, [Is].EqualTo(1))
        Assert.That(plant.GetHeatingGroup(1).GetComponentCount, [Is].EqualTo(2))
        Assert.That(CType(plant.GetHeatingGroup(1).GetComponent(1), TPD.Radiator).GetSystem, [Is].SameAs(tpdSys))
        Dim boiler As TPD.MultiBoiler = Enumerable.Range(1, plant.GetComponentCount).Select(Function(i) plant.GetComponent(i)).OfType(Of TPD.MultiBoiler).Single()
        Assert.That(boiler.Duty.Type, [Is].EqualTo(TPD.tpdSizedVariable.tpdSizedVariableSize))
        Assert.That(boiler.Duty.GetDesignCondition(1), [Is].SameAs(doc.EnergyCentre.GetDesignCondition(1)))
        Assert.That(doc.EnergyCentre.GetDesignCondition(1).Name, [Is].EqualTo("Winter"))
    End Sub

    <Test()> _
    Public Sub SavedDocumentOpensWithItsContent()
        Dim file As String = Path.Combine(folder, "saved.tpd")
        Dim doc As TPD.TPDDoc = ExportSample(file)
        Dim sysGuid As String = doc.EnergyCentre.GetPlantRoom(1).GetSystem(1).GUID
        doc.Save()
        doc.Close()

        Dim again As New TPD.TPDDoc
        Assert.That(again.Open(file), [Is].True)
        Assert.That(again.EnergyCentre.GetPlantRoomCount, [Is].EqualTo(1))
        Dim plant As TPD.PlantRoom = again.EnergyCentre.GetPlantRoom(1)
        Assert.That(plant.GetSystemCount, [Is].EqualTo(1))
        Assert.That(plant.GetSystem(1).GUID, [Is].EqualTo(sysGuid))
        Assert.That(again.EnergyCentre.GetTSDData(1).GetZoneLoadForGuid("Z2").Name, [Is].EqualTo("Meeting"))
        ' Links between objects come back as links: the group's radiator is still in the system.
        Assert.That(CType(plant.GetHeatingGroup(1).GetComponent(2), TPD.Radiator).GetSystem, [Is].SameAs(plant.GetSystem(1)))
    End Sub

    <Test()> _
    Public Sub ConvertedValueParsesBackToTheSameStoredValue()
        Dim ex As New compExchanger
        ex.SensibleEfficiency = 0.725
        Dim shown As String = ex.SensibleEfficiencyConv
        Assert.That(shown, [Is].EqualTo((72.5).ToString("0.0")))
        ex.SensibleEfficiencyConv = shown
        Assert.That(ex.SensibleEfficiency, [Is].EqualTo(0.725).Within(0.0000001))
    End Sub
End Class
