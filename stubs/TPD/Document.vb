' Stand-in for the host program's plant-document library (TPD): the document, its energy centre and plantrooms, results data, design conditions, fuel sources and data store.
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

Namespace TPD

    ''' <summary>
    ''' Helpers shared by the stand-in: new GUIDs, additions to its lists and 1-based reads of them.
    ''' </summary>
    Friend Module Store
        Friend Function NewGuid() As String
            Return Global.System.Guid.NewGuid().ToString("B").ToUpperInvariant()
        End Function

        ''' <summary>
        ''' Adds item to list and gives it back.
        ''' </summary>
        Friend Function AddTo(Of T)(ByVal list As List(Of T), ByVal item As T) As T
            list.Add(item)
            Return item
        End Function

        ''' <summary>
        ''' The document's collections are read from 1; an index outside the list gives Nothing.
        ''' </summary>
        Friend Function ItemAt(Of T As Class)(ByVal list As List(Of T), ByVal index As Integer) As T
            If index < 1 OrElse index > list.Count Then Return Nothing
            Return list(index - 1)
        End Function
    End Module

    Public Interface ITPD
        ReadOnly Property EnergyCentre() As EnergyCentre
    End Interface

    ''' <summary>
    ''' The plant document. The whole energy centre is kept in the file given to Create or Open.
    ''' </summary>
    Public Class TPDDoc
        Implements ITPD

        Private centre As EnergyCentre
        Private path As String

        Public ReadOnly Property EnergyCentre() As EnergyCentre Implements ITPD.EnergyCentre
            Get
                Return centre
            End Get
        End Property

        ''' <summary>
        ''' Starts an empty document at filePath and writes it there.
        ''' </summary>
        Public Sub Create(ByVal filePath As String)
            centre = New EnergyCentre()
            path = filePath
            Save()
        End Sub

        ''' <summary>
        ''' Reads the document from filePath; False when the file is missing, can't be read or is
        ''' not a document.
        ''' </summary>
        Public Function Open(ByVal filePath As String) As Boolean
            If Not File.Exists(filePath) Then Return False
            Try
                Using stream As New FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.Read)
                    ' Only a stream written by this stub's own Save can be read back here; any
                    ' other file, such as a document saved by the real library, fails to
                    ' deserialize, so Open gives False for it.
                    centre = CType(New BinaryFormatter().Deserialize(stream), EnergyCentre)
                End Using
            Catch ex As Global.System.Runtime.Serialization.SerializationException
                Return False
            Catch ex As InvalidCastException
                Return False
            Catch ex As IOException
                Return False
            End Try
            path = filePath
            Return True
        End Function

        Public Sub Save()
            Using stream As New FileStream(path, FileMode.Create, FileAccess.Write)
                Dim formatter As New BinaryFormatter()
                formatter.Serialize(stream, centre)
            End Using
        End Sub

        Public Sub Close()
            centre = Nothing
            path = Nothing
        End Sub
    End Class

    Public Interface IEnergyCentre
        Function GetCalendar() As PlantCalendar
        ReadOnly Property DataStore() As AdditionalDataStore
    End Interface

    <Serializable()> _
    Public Class EnergyCentre
        Implements IEnergyCentre

        Private ReadOnly plantRooms As New List(Of PlantRoom)
        Private ReadOnly tsdDatas As New List(Of TSDData)
        Private ReadOnly designConditions As New List(Of DesignConditionLoad)
        Private ReadOnly fuelSources As New List(Of FuelSource)
        Private ReadOnly schedules As New List(Of PlantSchedule)
        Private ReadOnly calendar As New PlantCalendar()

        Public Function AddPlantRoom() As PlantRoom
            Dim room As New PlantRoom(Me)
            room.Name = "Plantroom " & (plantRooms.Count + 1).ToString()
            Return AddTo(plantRooms, room)
        End Function

        Public Function GetPlantRoomCount() As Integer
            Return plantRooms.Count
        End Function

        Public Function GetPlantRoom(ByVal index As Integer) As PlantRoom
            Return ItemAt(plantRooms, index)
        End Function

        Public Function GetTSDDataCount() As Integer
            Return tsdDatas.Count
        End Function

        Public Function GetTSDData(ByVal index As Integer) As TSDData
            Return ItemAt(tsdDatas, index)
        End Function

        ''' <summary>
        ''' Imports a results file and its building file as a new TSDData, with a zone load per
        ''' zone of the results, and adds the building's design days as design conditions. When
        ''' hwnd is not 0, then posts message 1126 with wParam 7 to that window.
        ''' </summary>
        Public Sub AddTSDData(ByVal path As String, ByVal hwnd As Integer)
            tsdDatas.Add(ReadResults(path, Me))
            If hwnd <> 0 Then PostMessage(hwnd, 1126, 7, 0)
        End Sub

        Public Function AddDesignCondition() As DesignConditionLoad
            Return AddTo(designConditions, New DesignConditionLoad())
        End Function

        Public Function GetDesignConditionCount() As Integer
            Return designConditions.Count
        End Function

        Public Function GetDesignCondition(ByVal index As Integer) As DesignConditionLoad
            Return ItemAt(designConditions, index)
        End Function

        Public Function AddFuelSource() As FuelSource
            Return AddTo(fuelSources, New FuelSource())
        End Function

        ''' <summary>
        ''' Adds a copy of a library fuel source to this energy centre.
        ''' </summary>
        Public Function AddFuelSourceFromLib(ByVal source As FuelSource) As FuelSource
            Return AddTo(fuelSources, source.CopyAsNew())
        End Function

        Public Function GetFuelSourceCount() As Integer
            Return fuelSources.Count
        End Function

        Public Function GetFuelSource(ByVal index As Integer) As FuelSource
            Return ItemAt(fuelSources, index)
        End Function

        Public Function GetCalendar() As PlantCalendar Implements IEnergyCentre.GetCalendar
            Return calendar
        End Function

        Public ReadOnly Property DataStore() As New AdditionalDataStore() Implements IEnergyCentre.DataStore

        Public Function AddSchedule(ByVal type As tpdScheduleType) As PlantSchedule
            Return AddTo(schedules, New PlantSchedule(type))
        End Function

        ''' <summary>
        ''' The first schedule with this name, or Nothing.
        ''' </summary>
        Public Function GetSchedule(ByVal name As String) As PlantSchedule
            For Each schedule As PlantSchedule In schedules
                If schedule.Name = name Then Return schedule
            Next
            Return Nothing
        End Function
    End Class

    Public Interface IPlantRoom
        Function AddSystem() As System
        Function AddHeatingGroup() As HeatingGroup
        Function AddDHWGroup() As DHWGroup
        Function AddElectricalGroup() As ElectricalGroup
        Function AddFuelGroup() As FuelGroup
        Function AddRefrigerantGroup() As RefrigerantGroup
        Function GetEnergyCentre() As EnergyCentre
    End Interface

    ''' <summary>
    ''' A plantroom: its air systems, its plant components (groups included, in the order added),
    ''' the pipes between them and its plant controllers.
    ''' </summary>
    <Serializable()> _
    Public Class PlantRoom
        Implements IPlantRoom

        Private ReadOnly centre As EnergyCentre
        Private ReadOnly systems As New List(Of System)
        Private ReadOnly components As New List(Of PlantComponent)
        Private ReadOnly pipes As New List(Of Pipe)
        Private ReadOnly controllers As New List(Of PlantController)

        Public Property Name() As String = ""

        Friend Sub New(ByVal owner As EnergyCentre)
            centre = owner
        End Sub

        Public Function GetEnergyCentre() As EnergyCentre Implements IPlantRoom.GetEnergyCentre
            Return centre
        End Function

#Region "Systems"
        Public Function AddSystem() As System Implements IPlantRoom.AddSystem
            Dim sys As New System(Me)
            sys.Name = "System " & (systems.Count + 1).ToString()
            Return AddTo(systems, sys)
        End Function

        Public Function GetSystemCount() As Integer
            Return systems.Count
        End Function

        Public Function GetSystem(ByVal index As Integer) As System
            Return ItemAt(systems, index)
        End Function

        ''' <summary>
        ''' Removes the system with this GUID, if there is one.
        ''' </summary>
        Public Sub RemoveSystem(ByVal guid As String)
            Dim sys As System = systems.Find(Function(s) s.GUID = guid)
            If sys IsNot Nothing Then systems.Remove(sys)
        End Sub

        ''' <summary>
        ''' Gives each system an occupancy and a system schedule named after it, as
        ''' "&lt;system name&gt; - Occupancy Schedule" and "&lt;system name&gt; - System Schedule",
        ''' unless the energy centre already has them, and sets the system schedule on the system.
        ''' </summary>
        Public Sub GenerateSystemSchedules()
            For Each sys As System In systems
                Dim occupancy As String = sys.Name & " - Occupancy Schedule"
                If centre.GetSchedule(occupancy) Is Nothing Then
                    Dim schedule As PlantSchedule = centre.AddSchedule(tpdScheduleType.tpdScheduleType_DAILY_WEEKLY)
                    schedule.Name = occupancy
                    schedule.FunctionType = tpdScheduleFunctionType.tpdScheduleFunctionType_VALUE
                    schedule.FunctionLoads = tpdScheduleLoads.tpdScheduleLoads_INTERNAL_GAIN
                End If
                Dim operation As String = sys.Name & " - System Schedule"
                Dim sysSchedule As PlantSchedule = centre.GetSchedule(operation)
                If sysSchedule Is Nothing Then
                    sysSchedule = centre.AddSchedule(tpdScheduleType.tpdScheduleType_DAILY_WEEKLY)
                    sysSchedule.Name = operation
                    sysSchedule.FunctionType = tpdScheduleFunctionType.tpdScheduleFunctionType_VALUE
                    sysSchedule.FunctionLoads = tpdScheduleLoads.tpdScheduleLoads_INTERNAL_GAIN Or tpdScheduleLoads.tpdScheduleLoads_HEATING Or tpdScheduleLoads.tpdScheduleLoads_COOLING
                End If
                sys.SetSystemSchedule(sysSchedule)
            Next
        End Sub
#End Region

#Region "Plant components"
        Private Function Attach(Of T As PlantComponent)(ByVal component As T) As T
            component.room = Me
            component.Name = component.GetType().Name & " " & (components.Count + 1).ToString()
            components.Add(component)
            Return component
        End Function

        Public Function GetComponentCount() As Integer
            Return components.Count
        End Function

        Public Function GetComponent(ByVal index As Integer) As PlantComponent
            Return ItemAt(components, index)
        End Function

        Public Function AddPump() As Pump
            Return Attach(New Pump())
        End Function

        Public Function AddJunction() As PlantJunction
            Return Attach(New PlantJunction())
        End Function

        Public Function AddMultiBoiler() As MultiBoiler
            Return Attach(New MultiBoiler())
        End Function

        Public Function AddChp() As CHP
            Return Attach(New CHP())
        End Function

        Public Function AddHeatExchanger() As HeatExchanger
            Return Attach(New HeatExchanger())
        End Function

        Public Function AddHeatPump() As HeatPump
            Return Attach(New HeatPump())
        End Function

        Public Function AddAirSourceHeatPump() As AirSourceHeatPump
            Return Attach(New AirSourceHeatPump())
        End Function

        Public Function AddGroundSource() As GroundSource
            Return Attach(New GroundSource())
        End Function

        Public Function AddMultiChiller() As MultiChiller
            Return Attach(New MultiChiller())
        End Function

        Public Function AddAbsorptionChiller() As AbsorptionChiller
            Return Attach(New AbsorptionChiller())
        End Function

        Public Function AddWaterSourceChiller() As WaterSourceChiller
            Return Attach(New WaterSourceChiller())
        End Function

        Public Function AddCoolingTower() As CoolingTower
            Return Attach(New CoolingTower())
        End Function

        Public Function AddDryCooler() As DryCooler
            Return Attach(New DryCooler())
        End Function

        Public Function AddTank() As Tank
            Return Attach(New Tank())
        End Function

        Public Function AddSlinkyCoil() As SlinkyCoil
            Return Attach(New SlinkyCoil())
        End Function

        Public Function AddPVPanel() As PVPanel
            Return Attach(New PVPanel())
        End Function

        Public Function AddSolarPanel() As SolarPanel
            Return Attach(New SolarPanel())
        End Function

        Public Function AddWindTurbine() As WindTurbine
            Return Attach(New WindTurbine())
        End Function
#End Region

#Region "Groups"
        Private Function CountOf(Of T As PlantComponent)() As Integer
            Return components.OfType(Of T)().Count()
        End Function

        Private Function NthOf(Of T As PlantComponent)(ByVal index As Integer) As T
            Return ItemAt(components.OfType(Of T)().ToList(), index)
        End Function

        Public Function AddHeatingGroup() As HeatingGroup Implements IPlantRoom.AddHeatingGroup
            Return Attach(New HeatingGroup())
        End Function

        Public Function GetHeatingGroupCount() As Integer
            Return CountOf(Of HeatingGroup)()
        End Function

        Public Function GetHeatingGroup(ByVal index As Integer) As HeatingGroup
            Return NthOf(Of HeatingGroup)(index)
        End Function

        Public Function AddCoolingGroup() As CoolingGroup
            Return Attach(New CoolingGroup())
        End Function

        Public Function GetCoolingGroupCount() As Integer
            Return CountOf(Of CoolingGroup)()
        End Function

        Public Function GetCoolingGroup(ByVal index As Integer) As CoolingGroup
            Return NthOf(Of CoolingGroup)(index)
        End Function

        Public Function AddDHWGroup() As DHWGroup Implements IPlantRoom.AddDHWGroup
            Return Attach(New DHWGroup())
        End Function

        Public Function GetDHWGroupCount() As Integer
            Return CountOf(Of DHWGroup)()
        End Function

        Public Function GetDHWGroup(ByVal index As Integer) As DHWGroup
            Return NthOf(Of DHWGroup)(index)
        End Function

        Public Function AddRefrigerantGroup() As RefrigerantGroup Implements IPlantRoom.AddRefrigerantGroup
            Return Attach(New RefrigerantGroup())
        End Function

        Public Function GetRefrigerantGroupCount() As Integer
            Return CountOf(Of RefrigerantGroup)()
        End Function

        Public Function GetRefrigerantGroup(ByVal index As Integer) As RefrigerantGroup
            Return NthOf(Of RefrigerantGroup)(index)
        End Function

        Public Function AddElectricalGroup() As ElectricalGroup Implements IPlantRoom.AddElectricalGroup
            Return Attach(New ElectricalGroup())
        End Function

        Public Function GetElectricalGroupCount() As Integer
            Return CountOf(Of ElectricalGroup)()
        End Function

        Public Function GetElectricalGroup(ByVal index As Integer) As ElectricalGroup
            Return NthOf(Of ElectricalGroup)(index)
        End Function

        Public Function AddFuelGroup() As FuelGroup Implements IPlantRoom.AddFuelGroup
            Return Attach(New FuelGroup())
        End Function
#End Region

#Region "Pipes and controllers"
        ''' <summary>
        ''' Connects port fromPort of one component to port toPort of another.
        ''' </summary>
        Public Function AddPipe(ByVal fromComponent As PlantComponent, ByVal fromPort As Integer, ByVal toComponent As PlantComponent, ByVal toPort As Integer) As Pipe
            Return AddTo(pipes, New Pipe(fromComponent, fromPort, toComponent, toPort))
        End Function

        Public Function AddController() As PlantController
            Return AddTo(controllers, New PlantController())
        End Function
#End Region
    End Class

    ''' <summary>
    ''' A results file imported into the energy centre, with one zone load per zone.
    ''' </summary>
    <Serializable()> _
    Public Class TSDData
        Private ReadOnly zoneLoads As New List(Of ZoneLoad)

        Public Property TSDPath() As String = ""
        Public Property TBDPath() As String = ""

        Friend Sub AddZoneLoad(ByVal load As ZoneLoad)
            zoneLoads.Add(load)
        End Sub

        Public Function GetZoneLoadCount() As Integer
            Return zoneLoads.Count
        End Function

        Public Function GetZoneLoad(ByVal index As Integer) As ZoneLoad
            Return ItemAt(zoneLoads, index)
        End Function

        Public Function GetZoneLoadForGuid(ByVal guid As String) As ZoneLoad
            Return zoneLoads.Find(Function(z) z.GUID = guid)
        End Function
    End Class

    Public Interface IZoneLoad
        ReadOnly Property FloorArea() As Double
    End Interface

    <Serializable()> _
    Public Class ZoneLoad
        Implements IZoneLoad

        Private ReadOnly surfaces As New List(Of SurfaceLoad)

        Public ReadOnly Property Name() As String
        Public ReadOnly Property GUID() As String
        Public ReadOnly Property Volume() As Double
        Public ReadOnly Property FloorArea() As Double Implements IZoneLoad.FloorArea

        Friend Sub New(ByVal zoneName As String, ByVal zoneGuid As String, ByVal zoneVolume As Double, ByVal zoneFloorArea As Double)
            Name = zoneName
            GUID = zoneGuid
            Volume = zoneVolume
            FloorArea = zoneFloorArea
        End Sub

        Friend Sub AddSurface(ByVal surface As SurfaceLoad)
            surfaces.Add(surface)
        End Sub

        Public Function GetSurfaceCount() As Integer
            Return surfaces.Count
        End Function

        Public Function GetSurface(ByVal index As Integer) As SurfaceLoad
            Return ItemAt(surfaces, index)
        End Function
    End Class

    ''' <summary>
    ''' A zone surface. OutputSpec bit 1 is set when the building file gives the surface output;
    ''' Marked is free for the caller (the plug-in marks PV and solar surfaces).
    ''' </summary>
    <Serializable()> _
    Public Class SurfaceLoad
        Public Property SurfaceNumber() As Integer
        Public Property Area() As Double
        Public Property BEName() As String = ""
        Public Property OutputSpec() As Integer
        Public Property Marked() As Integer
    End Class

    <Serializable()> _
    Public Class DesignConditionLoad
        Public Property Name() As String = ""
        Public Property [Type]() As tpdDesignConditionType
        Public Property StartHour() As Integer
        Public Property EndHour() As Integer = 23
    End Class

    <Serializable()> _
    Public Class FuelSource
        Private guidField As String = NewGuid()
        Private hourlyValues(23) As Single
        Private yearlyValues(8759) As Single

        Public Property Name() As String = ""
        Public Property Description() As String = ""
        Public Property CO2Factor() As Double
        ''' <summary>
        ''' A COM boolean: -1 for an electrical source, 0 otherwise.
        ''' </summary>
        Public Property Electrical() As Integer
        Public Property TimeOfUseType() As tpdTimeOfUseType
        Public Property PeakCost() As Double
        Public Property OffPeakCost() As Double

        ''' <summary>
        ''' A new source's own; a host gives its library sources the GUIDs they were saved with.
        ''' </summary>
        Public Property GUID() As String
            Get
                Return guidField
            End Get
            Set(ByVal value As String)
                guidField = value
            End Set
        End Property

        ''' <summary>
        ''' Cost for hour 1 to 24 of the day.
        ''' </summary>
        Public Function GetHourlyValue(ByVal hour As Integer) As Single
            Return hourlyValues(hour - 1)
        End Function

        ''' <summary>
        ''' Cost for hour 1 to 8760 of the year.
        ''' </summary>
        Public Function GetYearlyValue(ByVal hour As Integer) As Single
            Return yearlyValues(hour - 1)
        End Function

        Friend Function CopyAsNew() As FuelSource
            Dim copy As FuelSource = CType(MemberwiseClone(), FuelSource)
            copy.guidField = NewGuid()
            copy.hourlyValues = CType(hourlyValues.Clone(), Single())
            copy.yearlyValues = CType(yearlyValues.Clone(), Single())
            Return copy
        End Function
    End Class

    Public Interface IAdditionalDataStore
        Sub SetInt(ByVal key As String, ByVal value As Integer)
    End Interface

    ''' <summary>
    ''' Named values kept with the energy centre.
    ''' </summary>
    <Serializable()> _
    Public Class AdditionalDataStore
        Implements IAdditionalDataStore

        Private ReadOnly ints As New Dictionary(Of String, Integer)

        Public Sub SetInt(ByVal key As String, ByVal value As Integer) Implements IAdditionalDataStore.SetInt
            ints(key) = value
        End Sub
    End Class

End Namespace
