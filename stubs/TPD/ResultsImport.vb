' Stand-in for the host program's plant-document library (TPD): the import of a results file and its building file into the energy centre, and the message that reports it.
Imports System.IO
Imports System.Runtime.InteropServices

Namespace TPD

    Friend Module ResultsImport

        ''' <summary>
        ''' Reads the results file through the TSD library and its building file through the TBD
        ''' library into a TSDData: one zone load per zone of the results, in their order, with the
        ''' building zone's name, volume, floor area and the surfaces the building file gives output
        ''' for. The building's heating and cooling design days not yet in the energy centre are
        ''' added to it as design conditions.
        ''' </summary>
        Friend Function ReadResults(ByVal path As String, ByVal centre As EnergyCentre) As TSDData
            Dim results As New TSD.TSDDocument
            If Not results.openReadOnly(path) Then Throw New FileNotFoundException("The results file cannot be read.", path)
            Dim buildingPath As String = results.SimulationData.buildingPath
            Dim building As New TBD.TBDDocument
            If Not building.openReadOnly(buildingPath) Then Throw New FileNotFoundException("The building file cannot be read.", buildingPath)

            Dim zones As New Dictionary(Of String, TBD.zone)
            Dim zi As Integer = 0
            While building.Building.GetZone(zi) IsNot Nothing
                zones(building.Building.GetZone(zi).GUID) = building.Building.GetZone(zi)
                zi += 1
            End While

            Dim data As New TSDData()
            data.TSDPath = path
            data.TBDPath = buildingPath
            Dim buildingData As TSD.BuildingData = results.SimulationData.GetBuildingData()
            Dim index As Integer = 1
            While buildingData.GetZoneData(index) IsNot Nothing
                Dim zoneData As TSD.ZoneData = buildingData.GetZoneData(index)
                If Not zones.ContainsKey(zoneData.zoneGUID) Then
                    Throw New InvalidDataException("Zone " & zoneData.name & " of " & path & " is not in the building file " & buildingPath & ".")
                End If
                Dim zone As TBD.zone = zones(zoneData.zoneGUID)
                Dim load As New ZoneLoad(zone.name, zone.GUID, zone.volume, zone.floorArea)
                AddSurfaces(load, zone, building.Building)
                data.AddZoneLoad(load)
                index += 1
            End While
            results.close()

            Dim di As Integer = 0
            While building.Building.GetHeatingDesignDay(di) IsNot Nothing
                AddDesignDay(centre, building.Building.GetHeatingDesignDay(di).name, tpdDesignConditionType.tpdDC_HeatingDay)
                di += 1
            End While
            di = 0
            While building.Building.GetCoolingDesignDay(di) IsNot Nothing
                AddDesignDay(centre, building.Building.GetCoolingDesignDay(di).name, tpdDesignConditionType.tpdDC_CoolingDay)
                di += 1
            End While
            Return data
        End Function

        ''' <summary>
        ''' One surface load per surface number of the zone found in the building's output
        ''' specifications, with bit 1 of OutputSpec set.
        ''' </summary>
        Private Sub AddSurfaces(ByVal load As ZoneLoad, ByVal zone As TBD.zone, ByVal building As TBD.Building)
            Dim numbers As New HashSet(Of Integer)
            Dim si As Integer = 0
            While building.GetSurfaceOutputSpec(si) IsNot Nothing
                Dim spec As TBD.SurfaceOutputSpec = building.GetSurfaceOutputSpec(si)
                Dim i As Integer = 0
                While spec.GetSurface(i) IsNot Nothing
                    Dim surface As TBD.zoneSurface = spec.GetSurface(i)
                    If surface.zone Is zone AndAlso numbers.Add(surface.number) Then
                        Dim s As New SurfaceLoad()
                        s.SurfaceNumber = surface.number
                        s.Area = surface.area
                        If surface.buildingElement IsNot Nothing Then s.BEName = surface.buildingElement.name
                        s.OutputSpec = 1
                        load.AddSurface(s)
                    End If
                    i += 1
                End While
                si += 1
            End While
        End Sub

        Private Sub AddDesignDay(ByVal centre As EnergyCentre, ByVal name As String, ByVal type As tpdDesignConditionType)
            For i As Integer = 1 To centre.GetDesignConditionCount()
                Dim existing As DesignConditionLoad = centre.GetDesignCondition(i)
                If existing.Name = name AndAlso existing.Type = type Then Return
            Next
            Dim condition As DesignConditionLoad = centre.AddDesignCondition()
            condition.Name = name
            condition.Type = type
            condition.StartHour = 0
            condition.EndHour = 23
        End Sub

        <DllImport("user32", EntryPoint:="PostMessageA")> _
        Friend Function PostMessage(ByVal hwnd As Integer, ByVal msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
        End Function

    End Module

End Namespace
