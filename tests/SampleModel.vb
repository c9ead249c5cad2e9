' The model the project file and studio tests start from.
Imports TPDx

''' <summary>
''' Filled the way the pages fill it: two zones of one zone group put on a new system that is then
''' made a mechanical ventilation system, and a one-boiler heating circuit heating both zones and
''' sized on the building's heating design day.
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
