' Stand-in for the host program's plant-document library (TPD): plantroom components, the pipes between them and the plant groups (heating, cooling, DHW, refrigerant, electrical, fuel).
Namespace TPD

    Friend Module Results
        ''' <summary>
        ''' Hourly values for hours firstHour to lastHour, indexed by hour. The stand-in document
        ''' holds no simulation results, so every hour reads 0.
        ''' </summary>
        Friend Function HourlyArray(ByVal firstHour As Integer, ByVal lastHour As Integer) As Array
            Return Array.CreateInstance(GetType(Single), New Integer() {lastHour - firstHour + 1}, New Integer() {firstHour})
        End Function
    End Module

    ''' <summary>
    ''' What every plantroom component has: name, GUID, plantroom, place on the diagram, fuel
    ''' sources by slot, the pipes at its ports and its results.
    ''' </summary>
    <Serializable()> _
    Public MustInherit Class PlantComponent
        Private ReadOnly guidField As String = NewGuid()
        Private position As Global.System.Drawing.Point
        Private direction As tpdDirection
        Private ReadOnly fuelSources As New Dictionary(Of Integer, FuelSource)
        Friend room As PlantRoom
        Friend ReadOnly inputPipes As New List(Of Pipe)
        Friend ReadOnly outputPipes As New List(Of Pipe)
        ''' <summary>
        ''' For a group: the components attached to it.
        ''' </summary>
        Friend ReadOnly attached As New List(Of Object)

        Public Property Name() As String = ""
        Public Property Description() As String = ""
        Public Property Multiplicity() As Integer = 1

        Public ReadOnly Property GUID() As String
            Get
                Return guidField
            End Get
        End Property

        Public Function GetPlantRoom() As PlantRoom
            Return room
        End Function

        Public Sub SetPosition(ByVal x As Integer, ByVal y As Integer)
            position = New Global.System.Drawing.Point(x, y)
        End Sub

        Public Sub SetDirection(ByVal dir As tpdDirection)
            direction = dir
        End Sub

        Public Sub SetFuelSource(ByVal index As Integer, ByVal source As FuelSource)
            fuelSources(index) = source
        End Sub

        ''' <summary>
        ''' The fuel source in this slot, or Nothing.
        ''' </summary>
        Public Function GetFuelSource(ByVal index As Integer) As FuelSource
            Dim source As FuelSource = Nothing
            fuelSources.TryGetValue(index, source)
            Return source
        End Function

        ''' <summary>
        ''' The index-th pipe (from 1) coming into the given port.
        ''' </summary>
        Public Function GetInputPipe(ByVal port As Integer, ByVal index As Integer) As Pipe
            Return ItemAt(inputPipes.FindAll(Function(p) p.ToPort = port), index)
        End Function

        ''' <summary>
        ''' The index-th pipe (from 1) leaving the given port.
        ''' </summary>
        Public Function GetOutputPipe(ByVal port As Integer, ByVal index As Integer) As Pipe
            Return ItemAt(outputPipes.FindAll(Function(p) p.FromPort = port), index)
        End Function

        ''' <summary>
        ''' One result column for hours firstHour to lastHour, indexed by hour.
        ''' </summary>
        Public Function GetResultsData(ByVal period As tpdResultsPeriod, ByVal combiner As tpdCombinerType, ByVal column As Integer, ByVal firstHour As Integer, ByVal lastHour As Integer) As Object
            ' This stub ignores period, combiner and column, so every result column asked for
            ' comes back the same; in the host library these arguments select which results are
            ' returned.
            Return HourlyArray(firstHour, lastHour)
        End Function
    End Class

    ''' <summary>
    ''' A pipe from port FromPort of one component to port ToPort of another.
    ''' </summary>
    <Serializable()> _
    Public Class Pipe
        Friend ReadOnly FromComponent As PlantComponent
        Friend ReadOnly FromPort As Integer
        Friend ReadOnly ToComponent As PlantComponent
        Friend ReadOnly ToPort As Integer

        Friend Sub New(ByVal fromC As PlantComponent, ByVal fromP As Integer, ByVal toC As PlantComponent, ByVal toP As Integer)
            FromComponent = fromC
            FromPort = fromP
            ToComponent = toC
            ToPort = toP
            fromC.outputPipes.Add(Me)
            toC.inputPipes.Add(Me)
        End Sub

        ''' <summary>
        ''' The water temperature in the pipe for hours 1 to 8760, indexed by hour.
        ''' </summary>
        Public Function GetTempHourly() As Array
            Return HourlyArray(1, 8760)
        End Function
    End Class

    <Serializable()> _
    Public Class PlantJunction
        Inherits PlantComponent
    End Class

    <Serializable()> _
    Public Class Pump
        Inherits PlantComponent

        Public Property Capacity() As Double
        Public Property DesignFlowRate() As Double
        Public Property Pressure() As Double
        Public ReadOnly Property OverallEfficiency() As New ProfileData()
    End Class

    ''' <summary>
    ''' Units in sequence, boilers or chillers; each unit (from 1) has its efficiency, share and
    ''' threshold.
    ''' </summary>
    <Serializable()> _
    Public MustInherit Class SequencedUnits
        Inherits PlantComponent

        Private ReadOnly efficiencies As New Dictionary(Of Integer, ProfileData)
        Private ReadOnly percentages As New Dictionary(Of Integer, Double)
        Private ReadOnly thresholds As New Dictionary(Of Integer, Double)

        Public Property DesignDeltaT() As Double
        Public Property DesignPressureDrop() As Double
        Public Property Sequence() As tpdBoilerSequence
        Public ReadOnly Property Setpoint() As New ProfileData()

        Protected Function UnitEfficiency(ByVal unit As Integer) As ProfileData
            If Not efficiencies.ContainsKey(unit) Then efficiencies(unit) = New ProfileData()
            Return efficiencies(unit)
        End Function

        Protected Sub SetUnitPercentage(ByVal unit As Integer, ByVal percentage As Double)
            percentages(unit) = percentage
        End Sub

        Protected Sub SetUnitThreshold(ByVal unit As Integer, ByVal threshold As Double)
            thresholds(unit) = threshold
        End Sub
    End Class

    Public Interface IMultiBoiler
        ReadOnly Property Duty() As SizedVariable
    End Interface

    ''' <summary>
    ''' Boilers in sequence.
    ''' </summary>
    <Serializable()> _
    Public Class MultiBoiler
        Inherits SequencedUnits
        Implements IMultiBoiler

        Public ReadOnly Property Duty() As New SizedVariable() Implements IMultiBoiler.Duty

        Public Function GetBoilerEfficiency(ByVal boiler As Integer) As ProfileData
            Return UnitEfficiency(boiler)
        End Function

        Public Sub SetBoilerPercentage(ByVal boiler As Integer, ByVal percentage As Double)
            SetUnitPercentage(boiler, percentage)
        End Sub

        Public Sub SetBoilerThreshold(ByVal boiler As Integer, ByVal threshold As Double)
            SetUnitThreshold(boiler, threshold)
        End Sub
    End Class

    Public Interface IMultiChiller
        ReadOnly Property Duty() As SizedVariable
    End Interface

    ''' <summary>
    ''' Chillers in sequence.
    ''' </summary>
    <Serializable()> _
    Public Class MultiChiller
        Inherits SequencedUnits
        Implements IMultiChiller

        Public ReadOnly Property Duty() As New SizedVariable() Implements IMultiChiller.Duty

        Public Function GetChillerEfficiency(ByVal chiller As Integer) As ProfileData
            Return UnitEfficiency(chiller)
        End Function

        Public Sub SetChillerPercentage(ByVal chiller As Integer, ByVal percentage As Double)
            SetUnitPercentage(chiller, percentage)
        End Sub

        Public Sub SetChillerThreshold(ByVal chiller As Integer, ByVal threshold As Double)
            SetUnitThreshold(chiller, threshold)
        End Sub
    End Class

    Public Interface IAbsorptionChiller
        ReadOnly Property Duty() As SizedVariable
    End Interface

    <Serializable()> _
    Public Class AbsorptionChiller
        Inherits PlantComponent
        Implements IAbsorptionChiller

        Public Property DesignPressureDrop1() As Double
        Public Property DesignPressureDrop2() As Double
        Public ReadOnly Property Duty() As New SizedVariable() Implements IAbsorptionChiller.Duty
        Public ReadOnly Property Efficiency() As New ProfileData()
    End Class

    <Serializable()> _
    Public Class WaterSourceChiller
        Inherits PlantComponent

        Public Property DesignDeltaT1() As Double
        Public Property DesignDeltaT2() As Double
        Public Property DesignPressureDrop1() As Double
        Public Property DesignPressureDrop2() As Double
        Public ReadOnly Property Duty() As New SizedVariable()
        Public ReadOnly Property Efficiency() As New ProfileData()
        Public ReadOnly Property MotorEfficiency() As New ProfileData()
        Public ReadOnly Property Setpoint() As New ProfileData()
    End Class

    <Serializable()> _
    Public Class CoolingTower
        Inherits PlantComponent

        Public Property AirWaterFlowRatio() As Double
        Public Property DesignDeltaT() As Double
        Public Property DesignExternalWetbulb() As Double
        Public Property DesignPressureDrop() As Double
        Public Property DesignSupplyTemp() As Double
        Public Property DesignWaterFlowRate() As Double
        Public Property FanMode2Ratio() As Double
        Public Property MinAirFlowRate() As Double
        Public Property MinSetPDeltaT() As Double
        Public Property FixedDesignCondition() As Boolean
        Public ReadOnly Property FanSFP() As New ProfileData()
        Public ReadOnly Property MaxAirFlowRate() As New SizedVariable()
        Public ReadOnly Property Setpoint() As New ProfileData()
    End Class

    <Serializable()> _
    Public Class DryCooler
        Inherits PlantComponent

        Public ReadOnly Property Efficiency() As New ProfileData()
        Public ReadOnly Property FanSFP() As New ProfileData()
        Public ReadOnly Property MaxFlowRate() As New SizedVariable()
    End Class

    <Serializable()> _
    Public Class HeatExchanger
        Inherits PlantComponent

        Public Property BypassPosition() As tpdExchangerPosition
        Public Property SetpointPosition() As tpdExchangerPosition
        Public Property DesignPressureDrop1() As Double
        Public Property DesignPressureDrop2() As Double
        Public ReadOnly Property Efficiency() As New ProfileData()
        Public ReadOnly Property Setpoint() As New ProfileData()
    End Class

    <Serializable()> _
    Public Class Tank
        Inherits PlantComponent

        Public Property DesignPressureDrop1() As Double
        Public Property DesignPressureDrop2() As Double
        Public Property DesignPressureDrop3() As Double
        Public Property HeatExEff1() As Double
        Public Property HeatExEff2() As Double
        Public Property Height() As Double
        Public Property InsConductivity() As Double
        Public Property InsThickness() As Double
        Public Property Volume() As Double
        Public ReadOnly Property AmbTemp() As New ProfileData()
        Public ReadOnly Property Setpoint() As New ProfileData()
    End Class

    <Serializable()> _
    Public Class CHP
        Inherits PlantComponent

        Public Property Capacity() As Double
        Public Property DesignDeltaT() As Double
        Public Property DesignPressureDrop() As Double
        Public ReadOnly Property Duty() As New SizedVariable()
        Public ReadOnly Property Efficiency() As New ProfileData()
        Public ReadOnly Property HeatPowerRatio() As New ProfileData()
        Public ReadOnly Property Setpoint() As New ProfileData()
    End Class

    ''' <summary>
    ''' What heat pumps (water and air source) have: type, capacities, powers and their ratios.
    ''' </summary>
    <Serializable()> _
    Public MustInherit Class HeatPumpBase
        Inherits PlantComponent

        Public Property [Type]() As tpdHeatPumpType
        Public Property CoolCapPowRatio() As Double
        Public Property HeatCapPowRatio() As Double
        Public Property HeatCoolDutyRatio() As Double
        Public Property HeatSizeFraction() As Double
        Public Property StandbyPower() As Double
        Public ReadOnly Property CoolingCapacity() As New SizedVariable()
        Public ReadOnly Property HeatingCapacity() As New SizedVariable()
        Public ReadOnly Property CoolingPower() As New ProfileData()
        Public ReadOnly Property HeatingPower() As New ProfileData()
    End Class

    <Serializable()> _
    Public Class HeatPump
        Inherits HeatPumpBase

        Public Property DesignDeltaT() As Double
    End Class

    <Serializable()> _
    Public Class AirSourceHeatPump
        Inherits HeatPumpBase

        Public Property MaxDemFanRatio() As Double
        Public ReadOnly Property CondenserFanLoad() As New ProfileData()
    End Class

    <Serializable()> _
    Public Class GroundSource
        Inherits PlantComponent

        Public Property Bhdiameter() As Double
        Public Property Bhlength() As Double
        Public Property GfunctionReferenceRatio() As Double
        Public Property GroundConductivity() As Double
        Public Property GroundDensity() As Double
        Public Property GroundHeatCapacity() As Double
        Public Property GroundTemp() As Double
        Public Property GroutConductivity() As Double
        Public Property NumBoreholes() As Integer
        Public Property PipeConductivity() As Double
        Public Property PipeInDiameter() As Double
        Public Property PipeOutDiameter() As Double
    End Class

    <Serializable()> _
    Public Class SlinkyCoil
        Inherits PlantComponent

        Public Property GroundConductivity() As Double
        Public Property GroundDensity() As Double
        Public Property GroundHeatCap() As Double
        Public Property GroundSolarReflectance() As Double
        Public Property LoopPitch() As Double
        Public Property LoopWidth() As Double
        Public Property PipeConductivity() As Double
        Public Property PipeDiamIn() As Double
        Public Property PipeDiamOut() As Double
        Public Property TrenchDepth() As Double
        Public Property TrenchLength() As Double
    End Class

    ''' <summary>
    ''' Panels on zone surfaces; the zone loads added are those whose marked surfaces carry them.
    ''' </summary>
    <Serializable()> _
    Public MustInherit Class SurfacePanel
        Inherits PlantComponent

        Private ReadOnly zoneLoads As New List(Of ZoneLoad)

        Public Property Area() As Double
        Public Property Reflectance() As Double
        ''' <summary>
        ''' A COM boolean: -1, as a new panel has it, when the panel takes its area from zone surfaces.
        ''' </summary>
        Public Property UseZoneSurface() As Integer = -1
        Public ReadOnly Property Inclination() As New ProfileData()
        Public ReadOnly Property Orientation() As New ProfileData()

        Public Sub AddZoneLoad(ByVal load As ZoneLoad)
            zoneLoads.Add(load)
        End Sub
    End Class

    ''' <summary>
    ''' Photovoltaic panels.
    ''' </summary>
    <Serializable()> _
    Public Class PVPanel
        Inherits SurfacePanel

        Public Property MinIrradiance() As Double
        Public Property PowerTempCoeff() As Double
        Public ReadOnly Property PanelEfficiency() As New ProfileData()
        Public ReadOnly Property InverterSize() As New SizedVariable()
    End Class

    ''' <summary>
    ''' Solar hot water panels.
    ''' </summary>
    <Serializable()> _
    Public Class SolarPanel
        Inherits SurfacePanel

        Public Property AlphaOne() As Double
        Public Property AlphaTwo() As Double
        Public Property Capacity() As Double
        Public Property DesignFlowPerM2() As Double
        Public Property DesignPressureDrop() As Double
        Public Property EtaZero() As Double
        ''' <summary>
        ''' A COM boolean: -1 for true.
        ''' </summary>
        Public Property NoNegativeLoad() As Integer
    End Class

    <Serializable()> _
    Public Class WindTurbine
        Inherits PlantComponent

        Public Property Area() As Double
        Public Property CutOffSpeed() As Double
        Public Property HubHeight() As Double
        Public Property MinSpeed() As Double
        Public ReadOnly Property Efficiency() As New ProfileData()
    End Class

#Region "Groups"
    ''' <summary>
    ''' What the pipe groups (heating, cooling, DHW, refrigerant) have: sizes and distribution
    ''' efficiency.
    ''' </summary>
    <Serializable()> _
    Public MustInherit Class DistributionGroup
        Inherits PlantComponent

        Public Property Capacity() As Double
        Public Property DesignDeltaT() As Double
        Public Property DesignPressureDrop() As Double
        Public ReadOnly Property DistributionEfficiency() As New ProfileData()
    End Class

    ''' <summary>
    ''' A pipe group that lists the components attached to it, in the order they were attached.
    ''' </summary>
    <Serializable()> _
    Public MustInherit Class ListingGroup
        Inherits DistributionGroup

        Public Function GetComponentCount() As Integer
            Return attached.Count
        End Function

        Public Function GetComponent(ByVal index As Integer) As Object
            Return ItemAt(attached, index)
        End Function
    End Class

    Public Interface IHeatingGroup
        Property MinimumReturnTemp() As Double
    End Interface

    <Serializable()> _
    Public Class HeatingGroup
        Inherits ListingGroup
        Implements IHeatingGroup

        Public Property MinimumReturnTemp() As Double Implements IHeatingGroup.MinimumReturnTemp
    End Class

    <Serializable()> _
    Public Class CoolingGroup
        Inherits ListingGroup

        Public Property MaximumReturnTemp() As Double
    End Class

    Public Interface IDHWGroup
        Property MinimumReturnTemp() As Double
        Property LoadDistribution() As tpdLoadDistribution
    End Interface

    <Serializable()> _
    Public Class DHWGroup
        Inherits ListingGroup
        Implements IDHWGroup

        Public Property MinimumReturnTemp() As Double Implements IDHWGroup.MinimumReturnTemp
        Public Property LoadDistribution() As tpdLoadDistribution Implements IDHWGroup.LoadDistribution
    End Class

    Public Interface IRefrigerantGroup
        ReadOnly Property PipeLength() As ProfileData
    End Interface

    <Serializable()> _
    Public Class RefrigerantGroup
        Inherits DistributionGroup
        Implements IRefrigerantGroup

        Public ReadOnly Property PipeLength() As New ProfileData() Implements IRefrigerantGroup.PipeLength
    End Class

    <Serializable()> _
    Public Class ElectricalGroup
        Inherits PlantComponent
    End Class

    <Serializable()> _
    Public Class FuelGroup
        Inherits PlantComponent
    End Class

#End Region

End Namespace
