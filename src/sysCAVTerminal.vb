' Describes an air-handling system with central plant (an optional pre-heat coil, exchanger,
' optimiser or mixing box, cooling and heating coils, fresh-air and extract fans) serving zones.
' Each zone has its own member holding a damper, terminal fan and radiator. The constructor
' creates the central parts and InitComponents registers them in Components. The Zones setter and
' AddZone keep exactly one member per zone. Export reads zone temperature limits, builds the TPD
' duct network and controllers, then repeats a damper-and-zone group once per member. Clone, the
' property transfer store and Serialise copy this state, and each replaces parts before rebuilding
' Components.
Imports TPD
Public Class sysCAVTerminal
    Inherits HVACSystem

    ''' <summary>
    ''' Each central part is created and given a localised name before InitComponents runs, because
    ''' InitComponents adds the current field references to Components. Calling it earlier would
    ''' register Nothing. Default specific fan powers are 1.2 for the fresh-air fan and 0.9 for the
    ''' extract fan.
    ''' </summary>
    Sub New()
        ExchangerField = New compExchanger
        FreshAirFanField = New compFan(Me, False, True, False)
        ExtractFanField = New compFan(Me, False, True, False)
        OptimiserField = New compOptimiser
        HeatingCoilField = New compHeatCoil(Me)
        CoolingCoilField = New compCoolCoil(Me)
        ExchangerField.Name = rm.GetString("LBL_Exchanger")
        FreshAirFanField.SFP = 1.2
        FreshAirFanField.Name = rm.GetString("LBL_FreshAirFan")
        ExtractFanField.SFP = 0.9
        ExtractFanField.Name = rm.GetString("LBL_ExtractFan")
        OptimiserField.Name = rm.GetString("LBL_MixingBox")
        HeatingCoilField.Name = rm.GetString("LBL_HeatingCoil")
        CoolingCoilField.Name = rm.GetString("LBL_CoolingCoil")

        ' Both central fans start as Sized. Export later sets sized design-flow types only while
        ' FreshAirFan keeps this type.
        FreshAirFanField.FanType = tpdxEnums.FanType.Sized
        ExtractFanField.FanType = tpdxEnums.FanType.Sized
        InitComponents()
    End Sub
    ''' <summary> Reference to the Resources Manager </summary>
    Private rm As System.Resources.ResourceManager = My.Resources.Resources.ResourceManager
    <System.ComponentModel.Browsable(False), OurCategory("LBL_System")> _
    Public Overrides ReadOnly Property Type() As tpdxEnums.SystemType
        Get
            Return tpdxEnums.SystemType.sysCAVTerminal
        End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public Overrides ReadOnly Property TypeStr() As String
        Get
            Return rm.GetString("LBL_CAVTerminal")
        End Get
    End Property


    ''' <summary>
    ''' Rebuilds Components from the current fields in a fixed order: pre-heat, exchanger, fresh-air
    ''' fan, extract fan, optimiser, heating coil, cooling coil. It must be re-run whenever a
    ''' component property is replaced, as Clone and Serialise do.
    ''' </summary>
    Public Overrides Sub InitComponents()
        Components.Clear()
        ' Goes through the property rather than the field, so a missing pre-heat coil is created
        ' here instead of adding Nothing.
        Components.Add(PreHeatCoil)
        Components.Add(ExchangerField)
        Components.Add(FreshAirFanField)
        Components.Add(ExtractFanField)
        Components.Add(OptimiserField)
        Components.Add(HeatingCoilField)
        Components.Add(CoolingCoilField)
        ' Both coils are flagged as having setpoints before the base class finishes its own
        ' initialisation.
        HeatingCoilField.HasSetpoint = True
        CoolingCoilField.HasSetpoint = True
        MyBase.InitComponents()
    End Sub
    ''' <summary>
    ''' Passes the init type to every zone member. The central components are not visited, and the
    ''' base version is not called.
    ''' </summary>
    Public Overrides Sub InitSpecial(ByVal type As tpdxEnums.InitType)
        For Each m As HVACSystemMember In Members
            m.InitSpecial(type)
        Next m
    End Sub


    Private ExchangerField As compExchanger = Nothing
    Private FreshAirFanField As compFan = Nothing
    Private ExtractFanField As compFan = Nothing
    Private OptimiserField As compOptimiser = Nothing
    Private HeatingCoilField As compHeatCoil = Nothing
    Private CoolingCoilField As compCoolCoil = Nothing
    ''' <summary>
    ''' Stays Nothing until PreHeatCoil is first read or Serialise runs, because the constructor
    ''' never assigns it.
    ''' </summary>
    Private PreHeatCoilField As compPreHeat = Nothing

    Public Property ExtractFan() As compFan
        Get
            Return ExtractFanField
        End Get
        Set(ByVal value As compFan)
            ExtractFanField = value
        End Set
    End Property

    Public Property PreHeatCoil() As compPreHeat
        Get
            ' Creates the pre-heat coil lazily, so callers never receive Nothing from this getter.
            If PreHeatCoilField Is Nothing Then
                PreHeatCoilField = New compPreHeat
            End If
            Return PreHeatCoilField
        End Get
        Set(ByVal value As compPreHeat)
            PreHeatCoilField = value
        End Set
    End Property

    Public Property FreshAirFan() As compFan
        Get
            Return FreshAirFanField
        End Get
        Set(ByVal value As compFan)
            FreshAirFanField = value
        End Set
    End Property

    Public Property Exchanger() As compExchanger
        Get
            Return ExchangerField
        End Get
        Set(ByVal value As compExchanger)
            ExchangerField = value
        End Set
    End Property

    Public Property Optimiser() As compOptimiser
        Get
            Return OptimiserField
        End Get
        Set(ByVal value As compOptimiser)
            OptimiserField = value
        End Set
    End Property

    Public Property HeatingCoil() As compHeatCoil
        Get
            Return HeatingCoilField
        End Get
        Set(ByVal value As compHeatCoil)
            HeatingCoilField = value
        End Set
    End Property

    Public Property CoolingCoil() As compCoolCoil
        Get
            Return CoolingCoilField
        End Get
        Set(ByVal value As compCoolCoil)
            CoolingCoilField = value
        End Set
    End Property


    <System.ComponentModel.Browsable(False), OurCategory("LBL_System")> _
    Public Overrides Property Zones() As System.Collections.ObjectModel.Collection(Of Zone)
        Get
            ' Returns the backing collection directly, so callers that change it bypass the member
            ' reconciliation done by the setter.
            Return ZonesField
        End Get
        Set(ByVal value As System.Collections.ObjectModel.Collection(Of Zone))
            MyBase.Zones = value
            Dim sysMem As sysCAVTerminalMember
            ' Walks backwards so that removing a member does not shift the indices still to be
            ' visited. Any member whose zone is no longer listed is dropped.
            For i As Integer = Members.Count - 1 To 0 Step -1
                sysMem = Members(i)
                If Not Zones.Contains(sysMem.Zone) Then
                    Members.Remove(sysMem)
                End If
            Next i
            ' Points every zone at this system and appends a member for each zone that lacks one.
            ' Because the loop runs backwards, new members are appended in reverse zone order:
            ' zones A, B and C with no members give members C, B, A.
            For i As Integer = Zones.Count - 1 To 0 Step -1
                Dim z As Zone = Zones.Item(i)
                z.System = Me
                Dim found As Boolean = False
                For j As Integer = 0 To Members.Count - 1
                    If Members(j).Zone Is z Then
                        found = True
                        Exit For
                    End If
                Next
                If Not found Then
                    Dim newMember As New sysCAVTerminalMember(Me)
                    newMember.Zone = z
                    ' New members made here start with their terminal fan at 8 air changes per
                    ' hour. Unlike AddZone, this setter does not copy settings from an existing
                    ' member.
                    newMember.TerminalFan.FlowRateACH = 8
                    Members.Add(newMember)
                End If
            Next
        End Set
    End Property

    Public Overrides Sub AddZone(ByVal _zone As Zone)
        ' A zone already in the list is ignored, so calling this twice adds neither a second zone
        ' entry nor a second member.
        If Zones.Contains(_zone) Then Exit Sub
        Zones.Add(_zone)
        _zone.System = Me
        Dim found As Boolean = False
        For i As Integer = 0 To Members.Count - 1
            If Members(i).Zone Is _zone Then
                found = True
                Exit For
            End If
        Next
        If Not found Then
            Dim m As New sysCAVTerminalMember(Me)
            m.Zone = _zone
            ' A new member copies the first existing member's description and clones its radiator,
            ' damper and terminal fan. Only the very first zone falls back to the default of 8 air
            ' changes per hour.
            If Members.Count > 0 Then
                Dim mem As sysCAVTerminalMember = Members.First
                m.Description = mem.Description
                ' The clones receive Nothing for the mapping dictionaries, so the heating group
                ' and electrical group are assigned explicitly below. The new member then shares
                ' those group objects with the first member instead of holding copies.
                m.Radiator = mem.Radiator.Clone(Me, Nothing, Nothing, Nothing)
                m.Damper = mem.Damper.Clone(Me, Nothing, Nothing, Nothing)
                m.TerminalFan = mem.TerminalFan.Clone(Me, Nothing, Nothing, Nothing)
                m.Zone.System = Me
                If Not mem.Radiator.HeatingGroup Is Nothing Then
                    m.Radiator.HeatingGroup = mem.Radiator.HeatingGroup
                End If
                If Not mem.TerminalFan.ElecGroup Is Nothing Then
                    m.TerminalFan.ElecGroup = mem.TerminalFan.ElecGroup
                End If
                ' Re-registers the replaced radiator, damper and terminal fan on the new member.
                m.InitComponents()
            Else
                m.TerminalFan.FlowRateACH = 8
            End If
            Members.Add(m)
        End If
    End Sub
    Public Overrides Sub Export(ByVal doc As TPDDoc, ByVal plant As TPD.PlantRoom)
        ' Before export, the extract flow and the optimiser's maximum fresh air are both set equal
        ' to the supply fan flow.
        ExtractFan.FlowRate = FreshAirFan.FlowRate
        Optimiser.MaxFreshAir = FreshAirFan.FlowRate
        Dim ca1, ca2, ca3, ca4, ca5, ca7, ca9 As ControlArc
        Dim c1 As Controller
        Dim exDuct, sdDuct, sdDuct1 As Duct
        Dim ma1 As TPD.Optimiser
        Dim cc As TPD.CoolingCoil
        Dim d1 As Damper
        Dim duct1, duct2, duct3 As Junction
        Dim ex As TPD.Exchanger
        Dim fresh, extract As Fan
        Dim ht As TPD.HeatingCoil
        ' These starting bounds are narrowed to the lowest zone UpperLimit and the highest
        ' LowerLimit. Zones with upper limits 26 and 28 and lower limits 19 and 21 give maxExTemp
        ' 26 and minExTemp 21. With no zones the values stay at 150 and -50.
        Dim maxExTemp As Double = 150
        Dim minExTemp As Double = -50
        Dim hc As SystemComponent()
        Dim cGrp As ComponentGroup
        Dim z As SystemZone
        Dim tu As FanCoilUnit
        Dim d As Damper
        Dim sys As TPD.System

        Dim ph As TPD.HeatingCoil
        For Each zn As Zone In Zones
            If zn.UpperLimit < maxExTemp Then maxExTemp = zn.UpperLimit
            If zn.LowerLimit > minExTemp Then minExTemp = zn.LowerLimit
        Next
        sys = plant.AddSystem
        ' The system's GUID is taken from the newly created TPD system, so every export overwrites
        ' it.
        GUID = sys.GUID
        c1 = Nothing
        sys.Name = TypeStr & " - " & Name
        duct1 = sys.AddJunction()
        duct2 = sys.AddJunction()
        ex = Exchanger.Export(sys, True)
        fresh = FreshAirFan.Export(sys, True)
        extract = ExtractFan.Export(sys, True)
        d1 = sys.AddDamper()
        z = sys.AddSystemZone()
        ma1 = Optimiser.Export(sys, True)
        duct3 = sys.AddJunction
        ht = HeatingCoil.Export(sys, True)
        cc = CoolingCoil.Export(sys, True)
        ' These coordinates only lay out the schematic. They do not affect the simulation.
        duct1.SetPosition(100, 110)
        duct2.SetPosition(100, 190)
        ex.SetPosition(160, 100)
        ma1.SetPosition(240, 100)
        ht.SetPosition(350, 100)
        cc.SetPosition(310, 100)
        fresh.SetPosition(390, 100)
        extract.SetPosition(380, 240)
        duct3.SetPosition(240, 200)
        d1.SetPosition(530, 90)
        z.SetPosition(650, 80)
        extract.SetDirection(tpdDirection.tpdReverseBottom)
        duct2.SetDirection(tpdDirection.tpdReverseBottom)
        duct3.SetDirection(tpdDirection.tpdReverseTop)
        ' The pre-heat coil sits between the inlet junction and the exchanger only when it is
        ' enabled. Otherwise the junction feeds the exchanger directly.
        If PreHeatCoil.Enabled Then
            ph = PreHeatCoil.Export(sys, True)
            ph.SetPosition(130, 100)
            sys.AddDuct(duct1, 1, ph, 1)
            sys.AddDuct(ph, 1, ex, 1)
        Else
            sys.AddDuct(duct1, 1, ex, 1)
        End If
        ' Supply path: exchanger port 1, optimiser, cooling coil, heating coil, fresh-air fan,
        ' damper d1, zone. sdDuct (after the heating coil) and sdDuct1 (after the fan) are kept
        ' because sensors attach to them later.
        sys.AddDuct(ex, 1, ma1, 1)
        sys.AddDuct(ma1, 1, cc, 1)
        sys.AddDuct(cc, 1, ht, 1)
        sdDuct = sys.AddDuct(ht, 1, fresh, 1)
        sdDuct1 = sys.AddDuct(fresh, 1, d1, 1)
        sys.AddDuct(d1, 1, z, 1)
        ' Return path: zone, extract fan, then junction duct3. That junction splits to exchanger
        ' port 2 and optimiser port 2, and exchanger port 2 leaves through junction duct2.
        exDuct = sys.AddDuct(z, 1, extract, 1)
        exDuct.AddNode(730, 110)
        exDuct.AddNode(730, 260)
        exDuct = sys.AddDuct(extract, 1, duct3, 1)
        exDuct.AddNode(250, 250)
        sys.AddDuct(duct3, 1, ex, 2)
        sys.AddDuct(duct3, 1, ma1, 2)
        sys.AddDuct(ex, 2, duct2, 1)
        ' Controllers are grouped by role. c1 controllers sense the zone, c4 controllers sense
        ' supply temperature, c2 controllers combine, c3 controllers drive a coil, and c5ExT
        ' drives the exchanger.
        Dim c1Heat, c2HeatMin, c3Heat, c4Heat, c1Cool, c2CoolMin, c3Cool, c4Cool, c5ExT As Controller

        c3Heat = sys.AddController
        c3Heat.Name = rm.GetString("LBL_HeatMin")
        c4Heat = sys.AddController
        c4Heat.Name = rm.GetString("LBL_HeatTemp")
        c2HeatMin = sys.AddController
        c2HeatMin.Name = rm.GetString("LBL_HeatGroupCombiner")
        c1Heat = sys.AddController
        c1Heat.Name = rm.GetString("LBL_HeatGroup")
        c3Cool = sys.AddController
        c3Cool.Name = rm.GetString("LBL_CoolMin")
        c4Cool = sys.AddController
        c4Cool.Name = rm.GetString("LBL_CoolTemp")
        c2CoolMin = sys.AddController
        c2CoolMin.Name = rm.GetString("LBL_CoolGroupCombiner")
        c1Cool = sys.AddController
        c1Cool.Name = rm.GetString("LBL_CoolGroup")
        c5ExT = sys.AddController
        c5ExT.Name = rm.GetString("LBL_PassThroughEx")

        c3Heat.SetPosition(350, 150)
        c4Heat.SetPosition(460, 150)
        c2HeatMin.SetPosition(370, 180)
        c1Heat.SetPosition(630, 180)

        c3Cool.SetPosition(310, 150)
        c4Cool.SetPosition(420, 150)
        c2CoolMin.SetPosition(330, 180)
        c1Cool.SetPosition(600, 200)

        c5ExT.SetPosition(320, 40)

        'Heating Coil Min controll - stage 1
        ca1 = c3Heat.AddControlArc(ht)
        ca1.AddNode(360, 160)
        '2
        ca5 = c3Heat.AddChainArc(c4Heat)
        ca5.AddNode(360, 160)
        ca1 = c3Heat.AddChainArc(c2HeatMin)
        ca1.AddNode(360, 190)
        ca1.AddNode(360, 170)
        ca9 = c2HeatMin.AddChainArc(c1Heat)
        ca9.AddNode(380, 190)

        'Cooling Coil Min controll - stage1
        ca1 = c3Cool.AddControlArc(cc)
        ca1.AddNode(320, 160)
        '2
        ca2 = c3Cool.AddChainArc(c4Cool)
        ca2.AddNode(320, 160)
        ca1 = c3Cool.AddChainArc(c2CoolMin)
        ca1.AddNode(320, 190)
        ca1.AddNode(320, 170)
        ca3 = c2CoolMin.AddChainArc(c1Cool)
        ca3.AddNode(490, 210)
        ca3.AddNode(490, 190)
        ca3.AddNode(340, 190)
        'cav
        ca4 = c5ExT.AddControlArc(ex)
        ca4.AddNode(180, 50)

        Dim sa10, sa3, sa12, sa4, sa5, sa11 As SensorArc
        ' C4 Temp Controller
        sa10 = c1Heat.AddSensorArcToComponent(z, 1)
        sa10.AddNode(665, 190)
        sa5 = c4Heat.AddSensorArc(sdDuct1)
        sa5.AddNode(490, 160)
        sa3 = c1Cool.AddSensorArcToComponent(z, 1)
        sa3.AddNode(665, 210)
        sa4 = c4Cool.AddSensorArc(sdDuct1)
        sa4.AddNode(490, 160)

        sa11 = c5ExT.AddSensorArc(sdDuct)
        sa11.AddNode(380, 50)

        ' Both the heating drive controller and its combiner take the minimum. On the cooling side
        ' the combiner takes the maximum instead.
        c3Heat.ControlType = tpdControlType.tpdControlMin

        c2HeatMin.ControlType = tpdControlType.tpdControlMin
        c4Heat.Band = 1
        c4Heat.ControlType = TPD.tpdControlType.tpdControlNormal

        ' Heating loops use gradient -1 and cooling loops use +1, with band 1 and output limited
        ' to 0..1, so the two sides respond in opposite directions to temperature.
        c4Heat.Gradient = -1
        c4Heat.Max = 1
        c4Heat.Min = 0
        c4Heat.SensorArc1 = sa5
        c4Heat.SensorType = tpdSensorType.tpdTemp
        ' Supply heating limit is the tightest zone lower limit plus the heating coil DeltaT. For
        ' example, minExTemp 21 with DeltaT 10 gives 31.
        c4Heat.Setpoint = minExTemp + HeatingCoil.DeltaT

        c1Heat.Band = 1
        c1Heat.ControlType = TPD.tpdControlType.tpdControlNormal

        c1Heat.Gradient = -1
        c1Heat.Max = 1
        c1Heat.Min = 0
        c1Heat.SensorArc1 = sa10
        c1Heat.SensorType = tpdSensorType.tpdZoneTemp
        ' The setpoint is left at 0 while SensorPresetType selects the zone heating setpoint
        ' preset.
        c1Heat.SensorPresetType = tpdSensorPresetType.tpdHeatingSetpoint
        c1Heat.Setpoint = 0

        c3Cool.ControlType = tpdControlType.tpdControlMin

        c2CoolMin.ControlType = tpdControlType.tpdControlMax
        c4Cool.Band = 1
        c4Cool.ControlType = TPD.tpdControlType.tpdControlNormal

        c4Cool.Gradient = 1
        c4Cool.Max = 1
        c4Cool.Min = 0
        c4Cool.SensorArc1 = sa4
        c4Cool.SensorType = tpdSensorType.tpdTemp
        ' Supply cooling limit is the tightest zone upper limit minus the cooling coil DeltaT. For
        ' example, maxExTemp 26 with DeltaT 10 gives 16.
        c4Cool.Setpoint = maxExTemp - CoolingCoil.DeltaT
        ' Cooling C1 ERROR B error GS High OSP Zone Temp.
        c1Cool.Band = 1
        c1Cool.ControlType = TPD.tpdControlType.tpdControlNormal

        c1Cool.Gradient = 1
        c1Cool.Max = 1
        c1Cool.Min = 0
        c1Cool.SensorArc1 = sa3
        c1Cool.SensorType = tpdSensorType.tpdZoneTemp
        c1Cool.SensorPresetType = tpdSensorPresetType.tpdCoolingSetpoint
        c1Cool.Setpoint = 0
        c5ExT.ControlType = tpdControlType.tpdControlPassThrough
        c5ExT.Setpoint = 0
        c5ExT.SensorArc1 = sa11

        ' c1 is skipped only for the UKBRStudio client with plain mixing-box behaviour. The same
        ' test at the day-type loop stops c1, which is otherwise left as Nothing, from being used
        ' when it was not created.
        If Not (tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio And Optimiser.Behaviour = tpdxEnums.MixingBoxType.MixingBox) Then
            c1 = sys.AddController
            c1.SetPosition(320, 70)
            sa12 = c1.AddSensorArc(sdDuct)
            sa12.AddNode(380, 80)
            ca7 = c1.AddControlArc(ma1)
            ca7.AddNode(270, 80)
            ' Optimiser behaviour passes the sdDuct reading straight through. Any other behaviour
            ' uses normal control with Min and Max both 1, which pins the output at 1.
            If Optimiser.Behaviour = tpdxEnums.MixingBoxType.Optimiser Then
                c1.ControlType = tpdControlType.tpdControlPassThrough
                c1.Name = rm.GetString("LBL_PassThroughOp")
            Else
                c1.ControlType = tpdControlType.tpdControlNormal
                c1.Min = 1
                c1.Max = 1
            End If
            c1.Setpoint = 0
            c1.SensorArc1 = sa12
        End If
        ' Day types are indexed from 1 to the count, and every controller created above receives
        ' each one.
        For i As Integer = 1 To doc.EnergyCentre.GetCalendar.GetDayTypeCount
            Dim da As PlantDayType = doc.EnergyCentre.GetCalendar.GetDayType(i)
            c3Heat.AddDayType(da)
            c4Heat.AddDayType(da)
            c2HeatMin.AddDayType(da)
            c1Heat.AddDayType(da)
            c3Cool.AddDayType(da)
            c4Cool.AddDayType(da)
            c2CoolMin.AddDayType(da)
            c1Cool.AddDayType(da)
            c5ExT.AddDayType(da)
            If Not (tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio And Optimiser.Behaviour = tpdxEnums.MixingBoxType.MixingBox) Then
                c1.AddDayType(da)
            End If
        Next
        ' The damper and zone form a group repeated once per member, carrying the two zone
        ' controllers into every copy.
        hc = New SystemComponent() {d1, z}
        Dim cont() As Controller = {c1Heat, c1Cool}
        cGrp = sys.AddGroup(hc, cont)
        cGrp.SetMultiplicity(Members.Count)
        For Each m As sysCAVTerminalMember In Members
            m.Damper.Name = String.Format(rm.GetString("FMT_NameDamper"), m.Zone.Name)
            ' Group components are addressed as 2 + index*2 + 1 for the damper and + 2 for the
            ' zone. Member 0 uses components 3 and 4, and member 1 uses 5 and 6.
            d = m.Damper.Export(cGrp.GetComponent(2 + ((Members.IndexOf(m) * 2) + 1)), False)
            z = m.Zone.Export(cGrp.GetComponent(2 + ((Members.IndexOf(m) * 2) + 2)), False)
            ' The member's terminal fan and radiator are exported together as a fan coil unit in
            ' the terminal position of the zone just exported.
            Dim rec As New compFanCoilUnit(m, m.TerminalFan, m.Radiator, Nothing, tpdxEnums.ZoneCompPositionType.Terminal)
            tu = rec.Export(z, True)
            If Not CoolingCoil.DesignCondition Is Nothing Then
                CType(tu.HeatingDuty, ISizedVariable).AddDesignCondition(CoolingCoil.DesignCondition.TPDObject)
            End If
            ' Damper capacity is set to the zone's floor area taken from its zone load.
            CType(d, IDamper).Capacity = CType(m.Zone.GetZoneLoad(sys.GetPlantRoom.GetEnergyCentre), IZoneLoad).FloorArea
            ' The system multiplicity is reassigned on each pass, so after the loop it holds the
            ' last member's value.
            sys.Multiplicity = m.Multiplicity
            ' Outside UKBRStudio, a sized fresh-air fan makes each zone flow size from the heating
            ' and cooling coil DeltaT values.
            If Not tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio AndAlso FreshAirFan.FanType = tpdxEnums.FanType.Sized Then
                CType(z.FlowRate, ISizedFlowVariable).SizeValue1 = HeatingCoil.DeltaT
                CType(z.FlowRate, ISizedFlowVariable).SizeValue2 = CoolingCoil.DeltaT
            End If
        Next
        ' For UKBRStudio, none of the sized flow-type settings below are applied.
        If tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then Exit Sub

        If Optimiser.FlowType = tpdxEnums.FanType.Sized Then
            ma1.MinFreshAirType = tpdFlowRateType.tpdFlowRateAllAttachedZonesFreshAir
        End If
        If FreshAirFan.FanType = tpdxEnums.FanType.Sized Then
            fresh.DesignFlowType = tpdFlowRateType.tpdFlowRateSized
            extract.DesignFlowType = tpdFlowRateType.tpdFlowRateSized
            ma1.DesignFlowType = tpdFlowRateType.tpdFlowRateSized
        End If
    End Sub


    ''' <summary>
    ''' The occupancy schedule is applied and then removed again outside UKBRStudio when the
    ''' behaviour is a mixing box. Note that Not binds only to the comparison here, unlike the test
    ''' in Export.
    ''' </summary>
    Public Overrides Sub ApplyOccupancySchedule(ByVal sched As PlantSchedule)
        Optimiser.TPDObject.SetSchedule(sched)
        Optimiser.TPDObject.ScheduleMode = tpdOptimiserScheduleMode.tpdSchedule
        If Not tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio And Optimiser.Behaviour = tpdxEnums.MixingBoxType.MixingBox Then
            Optimiser.TPDObject.RemoveSchedule()
        End If
    End Sub
    ''' <summary>
    ''' Builds a new instance whose default parts are replaced by clones, and then calls
    ''' InitComponents so Components refers to the clones. Zones are mapped through the dictionary
    ''' by GUID; a GUID missing from it raises KeyNotFoundException. Assigning Zones creates default
    ''' members, which are then overwritten from the source member for the same zone.
    ''' </summary>
    Public Overrides Function Clone(ByVal zones As Generic.Dictionary(Of String, Zone), ByVal grps As Generic.Dictionary(Of BaseGroup, BaseGroup), ByVal dcs As Generic.Dictionary(Of DesignCondition, DesignCondition)) As HVACSystem
        Dim sh As New sysCAVTerminal
        sh.Description = Description
        sh.Multiplicity = Multiplicity
        sh.Name = Name
        sh.GUID = GUID
        sh.ExcludeFromExport = ExcludeFromExport
        sh.ExtractFan = ExtractFan.Clone(sh, Nothing, dcs, grps)
        sh.FreshAirFan = FreshAirFan.Clone(sh, Nothing, dcs, grps)
        sh.Exchanger = Exchanger.Clone(sh, Nothing, dcs, grps)
        sh.Optimiser = Optimiser.Clone(sh, Nothing, dcs, grps)
        sh.HeatingCoil = HeatingCoil.Clone(sh, Nothing, dcs, grps)
        sh.CoolingCoil = CoolingCoil.Clone(sh, Nothing, dcs, grps)
        sh.PreHeatCoil = PreHeatCoil.Clone(sh, Nothing, dcs, grps)
        ' Must follow the part assignments above; otherwise Components would still list the parts
        ' created by the constructor.
        sh.InitComponents()
        Dim cZones As New Collections.ObjectModel.Collection(Of Zone)
        For Each z As Zone In Me.Zones
            cZones.Add(zones.Item(z.GUID))
        Next
        sh.Zones = cZones
        For Each m As sysCAVTerminalMember In sh.Members
            ' Each new member is matched to the source member through the zone GUID, which the
            ' zones dictionary keeps identical between source and clone.
            Dim memb As sysCAVTerminalMember = Me.FindMemberByGUID(m.Zone.GUID)
            m.Description = memb.Description
            m.Radiator = memb.Radiator.Clone(sh, Nothing, dcs, grps)
            m.Damper = memb.Damper.Clone(sh, Nothing, dcs, grps)
            m.TerminalFan = memb.TerminalFan.Clone(sh, Nothing, dcs, grps)
            m.Zone.System = sh
            m.InitComponents()
        Next
        If Not RegsObject Is Nothing Then
            sh.RegsObject = RegsObject.Clone
        End If
        Return sh
    End Function
    ''' <summary>
    ''' Reads terminal fan settings from the first member only. When there are no members,
    ''' Members(0) throws and the Catch falls back to the base version.
    ''' </summary>
    Public Overrides Sub UpdatePropertyTransferStore()
        Try
            Dim sm As sysCAVTerminalMember = Members(0)
            PropertyTransferStore.SupplyFanSet = True
            PropertyTransferStore.SupplyFanSFP = FreshAirFan.SFP
            PropertyTransferStore.SupplyFanHeatGain = FreshAirFan.HeatGainFactor
            PropertyTransferStore.ExtractFanSet = True
            PropertyTransferStore.ExtractFanSFP = ExtractFan.SFP
            PropertyTransferStore.ExtractFanHeatGain = ExtractFan.HeatGainFactor
            PropertyTransferStore.ExchangerSet = True
            PropertyTransferStore.ExchangerSensEff = Exchanger.SensibleEfficiency
            PropertyTransferStore.ExchangerLateEff = Exchanger.LatentEfficiency
            PropertyTransferStore.TerminalFanSet = True
            ' Only one flow quantity is stored, chosen by fan type. A Sized terminal fan stores
            ' none of the three.
            If sm.TerminalFan.FanType = tpdxEnums.FanType.AirChangesPerHour Then
                PropertyTransferStore.TerminalFanFlowRateACH = sm.TerminalFan.FlowRateACH
            ElseIf sm.TerminalFan.FanType = tpdxEnums.FanType.LitrePerSecPerMetreSq Then
                PropertyTransferStore.TerminalFanFlowPerArea = sm.TerminalFan.FlowRatePerMetreSq
            ElseIf Not sm.TerminalFan.FanType = tpdxEnums.FanType.Sized Then
                PropertyTransferStore.TerminalFanFlowRate = sm.TerminalFan.FlowRate
            End If
            PropertyTransferStore.TerminalFanSFP = sm.TerminalFan.SFP
            PropertyTransferStore.TerminalFanHeatGain = sm.TerminalFan.HeatGainFactor
            PropertyTransferStore.TerminalFanFlowSizeType = sm.TerminalFan.FanType
            If tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
                PropertyTransferStore.AmendForUKBR()
            End If
        Catch
            MyBase.UpdatePropertyTransferStore()
        End Try
    End Sub
    ''' <summary>
    ''' Applies the stored terminal fan values to every member. A stored flow of 0 counts as unset
    ''' and keeps the member's current value, but the fan type is always overwritten. If an
    ''' exception occurs, any assignments already made stay in place before the base version runs.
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
                If .TerminalFanSet Then
                    For Each m As sysCAVTerminalMember In Members
                        m.TerminalFan.SFP = .TerminalFanSFP
                        If Not .TerminalFanFlowRateACH = 0 Then
                            m.TerminalFan.FlowRateACH = .TerminalFanFlowRateACH
                        End If
                        If Not .TerminalFanFlowRate = 0 Then
                            m.TerminalFan.FlowRate = .TerminalFanFlowRate
                        End If
                        If Not .TerminalFanFlowPerArea = 0 Then
                            m.TerminalFan.FlowRatePerMetreSq = .TerminalFanFlowPerArea
                        End If
                        m.TerminalFan.HeatGainFactor = .TerminalFanHeatGain
                        m.TerminalFan.FanType = .TerminalFanFlowSizeType
                    Next
                End If
            End With
        Catch ex As Exception
            MyBase.ApplyPropertyTransferStore()
        End Try
    End Sub

    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        ' Makes sure a pre-heat coil exists and is registered, so the node always receives one
        ' when writing.
        If PreHeatCoilField Is Nothing Then
            PreHeatCoilField = New compPreHeat
            InitComponents()
        End If
        MyBase.Serialise(node)
        node.Serialise("Exchanger", ExchangerField)
        node.Serialise("FreshAirFan", FreshAirFanField)
        node.Serialise("ExtractFan", ExtractFanField)
        node.Serialise("Optimiser", OptimiserField)
        node.Serialise("HeatingCoil", HeatingCoilField)
        node.Serialise("CoolingCoil", CoolingCoilField)
        node.Serialise("PreHeatCoil", PreHeatCoilField)
        ' Reading replaces the component fields, so Components is rebuilt to point at the loaded
        ' objects.
        If node.Type = XmlWrapper.WRType.Read Then
            InitComponents()
        End If
    End Sub
End Class
