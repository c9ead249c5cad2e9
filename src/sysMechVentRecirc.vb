' Models a mechanical ventilation system with recirculation: one shared set of plant components
' (pre-heat coil, exchanger, fresh-air and extract fans, mixing box or optimiser, heating coil),
' plus one member per zone that holds the zone's damper and zone heating. The constructor builds
' and names the components, and InitComponents lists them in Components. The Zones setter and
' AddZone keep Members matched one-to-one with Zones. Export draws the whole layout into a TPD
' plant room, including the ducts, controllers, sensor arcs, day types and a damper-plus-zone
' group repeated once per member. Clone, the property transfer store and Serialise copy this
' state, and each of them re-runs InitComponents after replacing components.
Option Explicit On

Imports System.ComponentModel
Imports System.Resources
Imports TPDx.tpdxEnums
Imports TPD

Public Class sysMechVentRecirc
    Inherits HVACSystem
    'Fields
    Private ExchangerField As compExchanger = Nothing
    Private FreshAirFanField As compFan = Nothing
    Private ExtractFanField As compFan = Nothing
    Private OptimiserField As compOptimiser = Nothing
    Private HeatingCoilField As compHeatCoil = Nothing
    ''' <summary>
    ''' Left Nothing here; the PreHeatCoil getter and Serialise create it the first time it is
    ''' needed.
    ''' </summary>
    Private PreHeatCoilField As compPreHeat = Nothing
    ''' <summary>
    ''' Looks up every display name and label this class assigns, so names follow the active
    ''' resource culture.
    ''' </summary>
    Private rm As ResourceManager = My.Resources.ResourceManager()

    'Properties 
    <Browsable(False)> _
    <OurCategory("LBL_System")> _
    Public Overrides ReadOnly Property Type() As SystemType
        Get
            ' Fixed identifier for this kind of system, returned whatever the configuration.
            Return SystemType.sysMechVentRecirc
        End Get
    End Property

    <Browsable(False)> _
    Public Overrides ReadOnly Property TypeStr() As String
        Get
            Return rm.GetString("LBL_MechanicalVentilationWithRecirc")
        End Get
    End Property

    'methods 
    Public Sub New()
        'we need to create all the components to be shared for the various systems
        ExchangerField = New compExchanger
        ' Both fans are built with the same arguments; they differ only in the SFP and name set
        ' below.
        FreshAirFanField = New compFan(Me, False, True, False)
        ExtractFanField = New compFan(Me, False, True, False)
        OptimiserField = New compOptimiser
        HeatingCoilField = New compHeatCoil

        ExchangerField.Name = rm.GetString("LBL_Exchanger")
        ' Default specific fan powers: 1.2 for the supply (fresh-air) fan and 0.9 for the extract
        ' fan.
        FreshAirFanField.SFP = 1.2
        FreshAirFanField.Name = rm.GetString("LBL_FreshAirFan")
        ExtractFanField.SFP = 0.9
        ExtractFanField.Name = rm.GetString("LBL_ExtractFan")
        OptimiserField.Name = rm.GetString("LBL_MixingBox")
        HeatingCoilField.Name = rm.GetString("LBL_HeatingCoil")
        ' These go through the public properties, which at this point return the same fan objects
        ' as the fields.
        FreshAirFan.FanType = FanType.Sized
        ExtractFan.FanType = FanType.Sized
        ' Must run after every field above exists, because it adds each one to Components.
        InitComponents()
    End Sub

    ''' <summary>
    ''' Rebuilds Components from empty, so the repeated calls from the constructor, Clone and
    ''' Serialise never leave duplicates. Order is pre-heat coil first, then exchanger, fans, mixing
    ''' box and heating coil. The heating coil is re-flagged as having a setpoint on every call.
    ''' </summary>
    Public Overrides Sub InitComponents()
        Components.Clear()
        ' Uses the property rather than the field, so a missing pre-heat coil is created here
        ' instead of adding Nothing.
        Components.Add(PreHeatCoil)
        Components.Add(ExchangerField)
        Components.Add(FreshAirFanField)
        Components.Add(ExtractFanField)
        Components.Add(OptimiserField)
        Components.Add(HeatingCoilField)
        HeatingCoilField.HasSetpoint = True
        MyBase.InitComponents()
    End Sub

    ''' <summary>
    ''' These setters only swap the stored object. Components keeps the old object until
    ''' InitComponents runs again, which is why Clone calls it after assigning all the clones.
    ''' </summary>
    Public Property ExtractFan() As compFan
        Get
            Return ExtractFanField
        End Get
        Set(ByVal Value As compFan)
            ExtractFanField = Value
        End Set
    End Property

    Public Property FreshAirFan() As compFan
        Get
            Return FreshAirFanField
        End Get
        Set(ByVal Value As compFan)
            FreshAirFanField = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter replaces Nothing with a default pre-heat coil, so reading it never yields
    ''' Nothing.
    ''' </summary>
    Public Property PreHeatCoil() As compPreHeat
        Get
            'NB this can be called by the superclass InitComponents before it is initialised so we need to test for this
            If PreHeatCoilField Is Nothing Then PreHeatCoilField = New compPreHeat
            Return PreHeatCoilField
        End Get
        Set(ByVal Value As compPreHeat)
            PreHeatCoilField = Value
        End Set
    End Property

    Public Property Exchanger() As compExchanger
        Get
            Return ExchangerField
        End Get
        Set(ByVal Value As compExchanger)
            ExchangerField = Value
        End Set
    End Property

    Public Property Optimiser() As compOptimiser
        Get
            Return OptimiserField
        End Get
        Set(ByVal Value As compOptimiser)
            OptimiserField = Value
        End Set
    End Property

    Public Property HeatingCoil() As compHeatCoil
        Get
            Return HeatingCoilField
        End Get
        Set(ByVal Value As compHeatCoil)
            HeatingCoilField = Value
        End Set
    End Property

    <Browsable(False)> _
    <OurCategory("LBL_System")> _
    Public Overrides Property Zones() As System.Collections.ObjectModel.Collection(Of Zone)
        Get
            ' Returns the base field directly; only the setter adds logic on top of the base
            ' property.
            Return ZonesField
        End Get
        Set(ByVal Value As System.Collections.ObjectModel.Collection(Of Zone))
            ' Stores the new collection through the base class first, so the loops below read the
            ' new zones.
            MyBase.Zones() = Value
            'we need to remove any members if the zones have been deleted
            For ct As Integer = Members.Count - 1 To 0 Step -1
                Dim mem As sysMechVentRecircMember = DirectCast(Members(ct), sysMechVentRecircMember)
                If Not Zones.Contains(mem.Zone) Then
                    Members.Remove(mem)
                End If
            Next
            'we need to create a new member for any added zones 
            For ct As Integer = Zones.Count - 1 To 0 Step -1
                Dim thisZone As Zone = Zones(ct)
                thisZone.System = Me
                'here we test if a member has been created for this zone
                Dim blnNew As Boolean = False
                For ct2 As Integer = 0 To Members.Count - 1
                    If Members.Item(ct2).Zone Is thisZone Then
                        blnNew = True
                        Exit For
                    End If
                Next
                If Not blnNew Then
                    Dim member As New sysMechVentRecircMember(Me)
                    member.Zone = thisZone
                    Members.Add(member)
                End If
            Next
        End Set
    End Property

    Public Overrides Sub AddZone(ByVal _zone As Zone)
        ' Adding a zone already in the list does nothing at all.
        If Zones.Contains(_zone) Then Exit Sub
        Zones.Add(_zone)
        _zone.System = Me
        'here we test if a member has been created for this zone
        Dim blnNew As Boolean = False
        For ct As Integer = 0 To Members.Count - 1
            If Members.Item(ct).Zone Is _zone Then
                blnNew = True
                Exit For
            End If
        Next
        If Not blnNew Then
            Dim member As New sysMechVentRecircMember(Me)
            member.Zone = _zone
            ' When other members exist, the new member copies the first member's description, and
            ' gets clones of its zone heating and damper so the two are not shared. A first member
            ' keeps its defaults.
            If Members.Count > 0 Then
                Dim siblingMember As sysMechVentRecircMember = DirectCast(Members.First, sysMechVentRecircMember)
                member.Description = siblingMember.Description
                member.ZoneHeating = DirectCast(siblingMember.ZoneHeating.Clone(Me, Nothing, Nothing, Nothing), compZoneHeating)
                member.Damper = DirectCast(siblingMember.Damper.Clone(Me, Nothing, Nothing, Nothing), compDamper)
                member.Zone.System = Me
                'avoids reinstantiating the default heating group 
                If Not siblingMember.ZoneHeating.Group Is Nothing Then member.ZoneHeating.Group = siblingMember.ZoneHeating.Group
                ' Re-registers the member's components after its damper and zone heating objects
                ' were replaced.
                member.InitComponents()
            End If
            Members.Add(member)
        End If
    End Sub

    Public Overrides Sub Export(ByVal doc As TPD.TPDDoc, ByVal plant As TPD.PlantRoom)
        ' Before anything is written, the extract flow and the mixing box maximum fresh air are
        ' both forced to the fresh-air fan's flow rate, so extract balances supply.
        ExtractFan.FlowRate = FreshAirFan.FlowRate
        Optimiser.MaxFreshAir = FreshAirFan.FlowRate
        Dim sys As TPD.System, Junct1 As TPD.Junction, Junct2 As TPD.Junction, Junct3 As TPD.Junction
        Dim HC As TPD.HeatingCoil, Fan1 As TPD.Fan, Fan2 As TPD.Fan
        Dim Damper As TPD.Damper, SysZone As TPD.SystemZone
        Dim Duct1 As TPD.Duct, Duct2 As TPD.Duct, Duct3 As TPD.Duct
        Dim Ex As TPD.Exchanger, PreHC As TPD.HeatingCoil
        Dim Con As TPD.Controller, Con1 As TPD.Controller
        Dim Con2 As TPD.Controller, Con3 As TPD.Controller
        Dim Con4 As TPD.Controller, Con5 As TPD.Controller
        Dim CArc As TPD.ControlArc, CArc1 As TPD.ControlArc, CArc2 As TPD.ControlArc
        Dim CArc3 As TPD.ControlArc, CArc4 As TPD.ControlArc, CArc5 As TPD.ControlArc
        Dim SArc As TPD.SensorArc, SArc1 As TPD.SensorArc, SArc2 As TPD.SensorArc
        Dim SArc3 As TPD.SensorArc
        Dim Schedule As TPD.PlantDayType, CompGrp As TPD.ComponentGroup
        ' Starts at 150 and -50, then narrows to the lowest zone upper limit and the highest zone
        ' lower limit. Example: zones with limits 18–24 and 20–26 give 24 and 20. With no zones,
        ' both starting values remain.
        Dim maxHeatingTemp As Double = 150
        Dim minCoolingTemp As Double = -50
        Dim Opt As TPD.Optimiser
        Dim memberDamper As TPD.Damper, memberZone As TPD.SystemZone
        Dim z As Zone
        For Each z In Zones
            If z.UpperLimit < maxHeatingTemp Then maxHeatingTemp = z.UpperLimit
            If z.LowerLimit > minCoolingTemp Then minCoolingTemp = z.LowerLimit
        Next
        'Add Plant info to the TPD Plant
        sys = plant.AddSystem
        ' The system takes its GUID from the newly created TPD system, so every export changes it.
        GUID = sys.GUID
        Con4 = Nothing

        'rename the system so we can id it for script creation etc
        sys.Name = TypeStr & " - " & Name
        Junct1 = sys.AddJunction
        Junct2 = sys.AddJunction

        ' Each component writes its own TPD object. The SetPosition and SetDirection calls below
        ' only place items on the plant diagram.
        Ex = DirectCast(Exchanger.Export(sys, True), TPD.Exchanger)
        Fan2 = DirectCast(FreshAirFan.Export(sys, True), TPD.Fan)
        Fan1 = DirectCast(ExtractFan.Export(sys, True), TPD.Fan)
        Damper = sys.AddDamper
        SysZone = sys.AddSystemZone
        Opt = DirectCast(Optimiser.Export(sys, True), TPD.Optimiser)
        Junct3 = sys.AddJunction
        HC = DirectCast(HeatingCoil.Export(sys, True), TPD.HeatingCoil)

        'Junct 1 & 2
        Junct1.SetPosition(100, 110)
        Junct2.SetPosition(100, 190)
        Ex.SetPosition(160, 100)
        Opt.SetPosition(240, 100)
        HC.SetPosition(320, 100)
        Fan2.SetPosition(360, 100)
        Fan1.SetPosition(340, 210)
        Damper.SetPosition(480, 90)
        SysZone.SetPosition(540, 80)
        Junct3.SetPosition(240, 200)
        Fan1.SetDirection(tpdDirection.SouthWest)
        Junct2.SetDirection(tpdDirection.SouthWest)
        Junct3.SetDirection(tpdDirection.NorthWest)
        
        ' When enabled, the pre-heat coil sits between the inlet junction and the exchanger;
        ' otherwise the inlet duct runs straight to the exchanger.
        If PreHeatCoil.Enabled Then
            PreHC = DirectCast(PreHeatCoil.Export(sys, True), TPD.HeatingCoil)
            PreHC.SetPosition(130, 100)
            'Ducts
            sys.AddDuct(Junct1, 1, PreHC, 1)
            sys.AddDuct(PreHC, 1, Ex, 1)
        Else
            'Ducts
            sys.AddDuct(Junct1, 1, Ex, 1)
        End If
        ' Supply path: exchanger, mixing box, heating coil, supply fan, damper, zone. Return path:
        ' zone, extract fan, Junct3. Junct3 splits to the exchanger's second port (exhaust out via
        ' Junct2) and to the mixing box's second port (recirculation). Duct1 and Duct2 are kept
        ' for the sensor arcs.
        sys.AddDuct(Ex, 1, Opt, 1)
        sys.AddDuct(Opt, 1, HC, 1)
        Duct1 = sys.AddDuct(HC, 1, Fan2, 1)
        Duct2 = sys.AddDuct(Fan2, 1, Damper, 1)
        sys.AddDuct(Damper, 1, SysZone, 1)
        Duct3 = sys.AddDuct(SysZone, 1, Fan1, 1)
        sys.AddDuct(Fan1, 1, Junct3, 1)
        sys.AddDuct(Junct3, 1, Ex, 2)
        sys.AddDuct(Junct3, 1, Opt, 2)
        sys.AddDuct(Ex, 2, Junct2, 1)
        
        'Nodes
        Duct3.AddNode(580, 110)
        Duct3.AddNode(580, 230)
        'Update Profiles
        Ex.LatentEfficiency.Value = Exchanger.LatentEfficiency
        Ex.SensibleEfficiency.Value = Exchanger.SensibleEfficiency
        Ex.Setpoint.Value = Exchanger.Setpoint
        Fan2.DesignFlowRate.Value = FreshAirFan.FlowRate
        Fan2.HeatGainFactor = FreshAirFan.HeatGainFactor
        Fan2.OverallEfficiency.Value = FreshAirFan.Efficiency
        Fan2.Pressure = FreshAirFan.Pressure
        ' The extract fan's design flow also uses the fresh-air flow, which matches the value
        ' copied to ExtractFan at the start.
        Fan1.DesignFlowRate.Value = FreshAirFan.FlowRate
        Fan1.HeatGainFactor = ExtractFan.HeatGainFactor
        Fan1.OverallEfficiency.Value = ExtractFan.Efficiency
        Fan1.Pressure = ExtractFan.Pressure
        'Controllers
        Con3 = sys.AddController
        Con2 = sys.AddController
        Con1 = sys.AddController
        Con = sys.AddController
        Con5 = sys.AddController
        Con3.SetPosition(360, 150)
        Con2.SetPosition(420, 150)
        Con1.SetPosition(400, 180)
        Con.SetPosition(520, 180)
        Con5.SetPosition(300, 40)
        'ControlArcs
        CArc = Con3.AddControlArc(HC)
        CArc1 = Con3.AddChainArc(Con2)
        CArc2 = Con3.AddChainArc(Con1)
        CArc3 = Con1.AddChainArc(Con)
        CArc5 = Con5.AddControlArc(Ex)
        'SensorArcs
        SArc3 = Con.AddSensorArcToComponent(SysZone, 1)
        SArc1 = Con2.AddSensorArc(Duct2)
        SArc2 = Con5.AddSensorArc(Duct1)

        'Nodes
        CArc5.AddNode(180, 50)
        SArc2.AddNode(350, 50)
        CArc.AddNode(330, 160)
        CArc1.AddNode(370, 160)
        CArc2.AddNode(370, 190)
        CArc3.AddNode(410, 190)
        SArc1.AddNode(450, 160)
        SArc3.AddNode(555, 190)
        Con3.ControlType = tpdControlType.tpdControlProportionalPlusIntegralPlusDifferential
        Con1.ControlType = tpdControlType.tpdControlProportionalPlusIntegralPlusDifferential
        Con2.Band = 1
        Con2.ControlType = tpdControlType.tpdControlDifferentialPlusConstant
        Con2.Gradient = -1
        Con2.Max = 1
        Con2.Min = 0
        Con2.SensorArc1 = SArc1
        Con2.SensorType = tpdSensorType.tpdSensorTemperaturePlant
        ' Supply air limit is the warmest zone lower limit plus the coil's DeltaT; for example, 20
        ' + 10 gives 30.
        Con2.Setpoint = minCoolingTemp + HeatingCoil.DeltaT
        ' Differential-plus-constant with gradient -1 and a band of 1, output clamped to 0–1,
        ' acting on the zone thermostat reading.
        Con.Band = 1
        Con.ControlType = tpdControlType.tpdControlDifferentialPlusConstant
        Con.Gradient = -1
        Con.Max = 1
        Con.Min = 0
        Con.SensorArc1 = SArc3
        Con.SensorType = tpdSensorType.tpdSensorTemperatureZone
        Con.SensorPresetType = tpdSensorPresetType.tpdSensorPresetHeatingThermostat
        Con.Setpoint = 0
        Con5.ControlType = tpdControlType.tpdControlUncontrolled
        Con5.Setpoint = 0
        Con5.SensorArc1 = SArc2
        ' Con4 on the mixing box is skipped only for UKBRStudio with plain mixing-box behaviour.
        ' In the Optimiser mode it passes through uncontrolled. Otherwise Min and Max are both 1,
        ' so its output is held at 1. Con4 stays Nothing when skipped.
        If Not (LaunchClient = LaunchClientType.UKBRStudio And Optimiser.Behaviour = MixingBoxType.MixingBox) Then
            Con4 = sys.AddController
            Con4.SetPosition(300, 70)
            SArc = Con4.AddSensorArc(Duct1)
            SArc.AddNode(350, 80)
            CArc4 = Con4.AddControlArc(Opt)
            CArc4.AddNode(270, 80)
            If Optimiser.Behaviour = MixingBoxType.Optimiser Then
                Con4.ControlType = tpdControlType.tpdControlUncontrolled
                Con4.Name = rm.GetString("LBL_PassThroughOp")
            Else
                Con4.ControlType = tpdControlType.tpdControlDifferentialPlusConstant
                Con4.Min = 1
                Con4.Max = 1
            End If
            Con4.Setpoint = 0
            Con4.SensorArc1 = SArc
        End If

        'Add Day Types
        For ct As Integer = 1 To doc.EnergyCentre.GetCalendar.GetDayTypeCount
            Schedule = doc.EnergyCentre.GetCalendar.GetDayType(ct)
            Con3.AddDayType(Schedule)
            Con2.AddDayType(Schedule)
            Con1.AddDayType(Schedule)
            Con5.AddDayType(Schedule)
            Con.AddDayType(Schedule)
            If Not (LaunchClient = LaunchClientType.UKBRStudio And Optimiser.Behaviour = MixingBoxType.MixingBox) Then Con4.AddDayType(Schedule)
        Next

        'Create the Grouping
        Dim CGComponents(1) As TPD.SystemComponent
        Dim CGControllers(0) As TPD.Controller
        CGComponents(0) = Damper
        CGComponents(1) = SysZone
        CGControllers(0) = Con
        CompGrp = sys.AddGroup(CGComponents, CGControllers)
        CompGrp.SetMultiplicity(Members.Count)

        'Connect the Fans & HC to their electrical and heating Groups
        If Not FreshAirFan.ElecGroup Is Nothing Then Fan2.SetElectricalGroup1(FreshAirFan.ElecGroup.TPDObject)
        If Not ExtractFan.ElecGroup Is Nothing Then Fan1.SetElectricalGroup1(ExtractFan.ElecGroup.TPDObject)
        If Not HeatingCoil.HeatingGroup Is Nothing Then HC.SetHeatingGroup(HeatingCoil.HeatingGroup.TPDObject)

        For Each member As sysMechVentRecircMember In Members
            ' Member i uses group components 2i+3 (damper) and 2i+4 (zone); for example, member 1
            ' uses 5 and 6. IndexOf is looked up again on each pass.
            memberDamper = DirectCast(member.Damper.Export(CompGrp.GetComponent(2 + (Members.IndexOf(member) * 2) + 1), False), TPD.Damper)
            memberZone = member.Zone.Export(CompGrp.GetComponent(2 + (Members.IndexOf(member) * 2) + 2), False)
            member.ZoneHeating.Export(memberZone, True)
            ' The damper capacity is set to the zone's floor area, taken from its load in the
            ' energy centre.
            memberDamper.Capacity = member.Zone.GetZoneLoad(sys.GetPlantRoom.GetEnergyCentre).FloorArea
            ' This overwrites the system multiplicity on each pass, so the last member's value is
            ' the one left.
            sys.Multiplicity = member.Multiplicity
            If LaunchClient <> LaunchClientType.UKBRStudio AndAlso FreshAirFan.FanType = FanType.Sized Then
                memberZone.FlowRate.SizeValue1 = HeatingCoil.DeltaT
                memberZone.FlowRate.SizeValue2 = FreshAirFan.SizingDeltaT
            End If
        Next
        ' UKBRStudio exports stop here, so the sized flow-type settings below apply only to other
        ' clients.
        If LaunchClient = LaunchClientType.UKBRStudio Then Exit Sub


        If Optimiser.FlowType = FanType.Sized Then
            Opt.MinFreshAirType = TPD.tpdFlowRateType.tpdFlowRateDesignValue
        End If
        If FreshAirFan.FanType = FanType.Sized Then
            Fan2.DesignFlowType = TPD.tpdFlowRateType.tpdFlowRateScaledDesignValue
            Fan1.DesignFlowType = TPD.tpdFlowRateType.tpdFlowRateScaledDesignValue
            Opt.DesignFlowType = TPD.tpdFlowRateType.tpdFlowRateScaledDesignValue
        End If

    End Sub
    'Clone Method
    Public Overrides Function Clone(ByVal zones As Dictionary(Of String, Zone), _
                                    ByVal grps As Dictionary(Of BaseGroup, BaseGroup), _
                                    ByVal dcs As Dictionary(Of DesignCondition, DesignCondition)) As HVACSystem
        ' The constructor builds default components, which are replaced by clones below;
        ' InitComponents then points Components at the clones.
        Dim newSystem As New sysMechVentRecirc
        newSystem.Description = Description
        newSystem.Multiplicity = Multiplicity
        newSystem.Name = Name
        newSystem.GUID = GUID
        newSystem.ExcludeFromExport = ExcludeFromExport

        'Clone Components
        newSystem.ExtractFan = DirectCast(ExtractFan.Clone(newSystem, Nothing, dcs, grps), compFan)
        newSystem.FreshAirFan = DirectCast(FreshAirFan.Clone(newSystem, Nothing, dcs, grps), compFan)
        newSystem.Exchanger = DirectCast(Exchanger.Clone(newSystem, Nothing, dcs, grps), compExchanger)
        newSystem.Optimiser = DirectCast(Optimiser.Clone(newSystem, Nothing, dcs, grps), compOptimiser)
        newSystem.HeatingCoil = DirectCast(HeatingCoil.Clone(newSystem, Nothing, dcs, grps), compHeatCoil)
        newSystem.PreHeatCoil = DirectCast(PreHeatCoil.Clone(newSystem, Nothing, dcs, grps), compPreHeat)
        newSystem.InitComponents()
        Dim newZones As New System.Collections.ObjectModel.Collection(Of Zone)
        ' Zones are mapped to their copies by GUID through the supplied dictionary, which throws
        ' KeyNotFoundException if a GUID is missing.
        For Each z As Zone In Me.Zones
            newZones.Add(zones(z.GUID))
        Next
        ' Setting Zones creates a blank member for each copied zone. The loop below fills each one
        ' from the source member for the same zone GUID.
        newSystem.Zones = newZones

        For Each member As sysMechVentRecircMember In newSystem.Members
            Dim source As sysMechVentRecircMember = DirectCast(FindMemberByGUID(member.Zone.GUID), sysMechVentRecircMember)
            member.Description = source.Description
            'NOTE --> the clone method will assign the zones group memebership
            member.ZoneHeating = DirectCast(source.ZoneHeating.Clone(newSystem, Nothing, dcs, grps), compZoneHeating)
            member.Damper = DirectCast(source.Damper.Clone(newSystem, Nothing, dcs, grps), compDamper)
            member.Zone.System = newSystem
            member.InitComponents()
        Next

        ' The regulations object is cloned only when one is present; otherwise the copy keeps
        ' whatever the constructor left.
        If Not RegsObject Is Nothing Then
            newSystem.RegsObject = RegsObject.Clone()
        End If
        Return newSystem
    End Function

    Public Overrides Sub ApplyOccupancySchedule(ByVal sched As PlantSchedule)
        FreshAirFan.TPDObject.SetSchedule(sched)
        ExtractFan.TPDObject.SetSchedule(sched)
        Optimiser.TPDObject.SetSchedule(sched)
        ' The same occupancy schedule drives both fans and the mixing box, where it is applied to
        ' the fresh-air setpoint.
        Optimiser.TPDObject.ScheduleMode = tpdOptimiserScheduleMode.tpdOptimiserScheduleFreshAirSetpoint
        ' Not binds only to the client test, so the schedule is removed for plain mixing-box
        ' behaviour on any client other than UKBRStudio.
        If Not (LaunchClient = LaunchClientType.UKBRStudio) And Optimiser.Behaviour = MixingBoxType.MixingBox Then Optimiser.TPDObject.RemoveSchedule()
    End Sub

    ''' <summary>
    ''' Publishes fan SFPs, heat gains and exchanger efficiencies, with each Set flag marking its
    ''' group as valid. Any exception falls back to the base implementation.
    ''' </summary>
    Public Overrides Sub UpdatePropertyTransferStore()
        Try
            With PropertyTransferStore
                .SupplyFanSet = True
                .SupplyFanSFP = FreshAirFan.SFP
                .SupplyFanHeatGain = FreshAirFan.HeatGainFactor
                .ExtractFanSet = True
                .ExtractFanSFP = ExtractFan.SFP
                .ExtractFanHeatGain = ExtractFan.HeatGainFactor
                .ExchangerSet = True
                .ExchangerSensEff = Exchanger.SensibleEfficiency
                .ExchangerLateEff = Exchanger.LatentEfficiency
                If LaunchClient = LaunchClientType.UKBRStudio Then .AmendForUKBR()
            End With
        Catch
            MyBase.UpdatePropertyTransferStore()
        End Try
    End Sub

    ''' <summary>
    ''' Copies back only the groups whose Set flag is True. Any exception falls back to the base
    ''' implementation.
    ''' </summary>
    Public Overrides Sub ApplyPropertyTransferStore()
        Try
            With PropertyTransferStore
                If .SupplyFanSet Then
                    FreshAirFan.SFP = .SupplyFanSFP
                    FreshAirFan.HeatGainFactor = .SupplyFanHeatGain
                End If
                If .ExtractFanSet Then
                    ExtractFan.SFP = .ExtractFanSFP
                    ExtractFan.HeatGainFactor = .ExtractFanHeatGain
                End If
                If .ExchangerSet Then
                    Exchanger.SensibleEfficiency = .ExchangerSensEff
                    Exchanger.LatentEfficiency = .ExchangerLateEff
                End If
            End With
        Catch ex As Exception
            MyBase.ApplyPropertyTransferStore()
        End Try
    End Sub

    ''' <summary>
    ''' Reads or writes each component under a fixed element name. After a read, InitComponents runs
    ''' again so that Components holds the loaded objects instead of the constructor defaults.
    ''' </summary>
    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        'handle legacy files - can cause a crash in the resource loader during InitComponents
        If Me.PreHeatCoilField Is Nothing Then
            Me.PreHeatCoilField = New compPreHeat
            Me.InitComponents()
        End If
        MyBase.Serialise(node)
        node.Serialise("Exchanger", Me.ExchangerField)
        node.Serialise("FreshAirFan", Me.FreshAirFanField)
        node.Serialise("ExtractFan", Me.ExtractFanField)
        node.Serialise("Optimiser", Me.OptimiserField)
        node.Serialise("HeatingCoil", Me.HeatingCoilField)
        node.Serialise("PreHeatCoil", Me.PreHeatCoilField)
        If node.Type = XmlWrapper.WRType.Read Then InitComponents()
    End Sub

End Class
