''' <summary>
''' Models a chilled beam system in which one fresh-air fan, one extract fan, a heat exchanger,
''' heating and cooling coils and an optional preheat coil serve a group of zones. Each zone is held
''' by a sysChilledBeamGrpMember carrying its damper, zone heating and chilled beam. InitComponents
''' rebuilds the Components list from the component fields and must run again whenever those fields
''' are replaced, as the constructor, Clone and a Serialise read all do. The Zones setter and
''' AddZone keep Members matched one-to-one with Zones. Export writes the plant system, ducts and
''' controllers, replicates a damper-and-zone group once per member and then fills each copy from
''' its member.
''' </summary>
Public Class sysChilledBeamGrp
    Inherits HVACSystem

    ''' <summary>
    ''' The preheat field starts as Nothing and is created on demand by the PreHeatCoil getter or by
    ''' Serialise; the other component fields are created in the constructor.
    ''' </summary>
    Private ExchangerField As compExchanger = Nothing
    Private FreshAirFanField As compFan = Nothing
    Private ExtractFanField As compFan = Nothing
    Private HeatingCoilField As compHeatCoil = Nothing
    Private CoolingCoilField As compCoolCoil = Nothing
    Private PreHeatCoilField As compPreHeat = Nothing
    ''' <summary>
    ''' Supplies the localised component names and type label, and the chilled beam type label that
    ''' Export compares against.
    ''' </summary>
    Dim rm As System.Resources.ResourceManager = My.Resources.ResourceManager
    ''' <summary>
    ''' Builds every component except the preheat coil, gives the fans default SFPs of 1.2 (supply)
    ''' and 0.9 (extract), and marks both fans as sized before InitComponents builds the Components
    ''' list.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ExchangerField = New compExchanger(False)
        FreshAirFanField = New compFan(Me, False, True, False)
        ExtractFanField = New compFan(Me, False, True, False)
        HeatingCoilField = New compHeatCoil(Me)
        CoolingCoilField = New compCoolCoil(Me)

        ExchangerField.Name = rm.GetString("LBL_Exchanger")
        FreshAirFanField.SFP = 1.2
        FreshAirFanField.Name = rm.GetString("LBL_FreshAirFan")
        ExtractFanField.SFP = 0.9
        ExtractFanField.Name = rm.GetString("LBL_ExtractFan")
        HeatingCoilField.Name = rm.GetString("LBL_HeatingCoil")
        CoolingCoilField.Name = rm.GetString("LBL_CoolingCoil")

        ' These properties return the same fan objects created just above, so this sets the
        ' fields' fan type.
        FreshAirFan.FanType = tpdxEnums.FanType.Sized
        ExtractFan.FanType = tpdxEnums.FanType.Sized

        ' InitComponents reads the PreHeatCoil property, which creates the preheat coil, so after
        ' construction PreHeatCoilField is no longer Nothing.
        InitComponents()
    End Sub

    <OurCategory("LBL_System"), System.ComponentModel.Browsable(False)> Public Overrides ReadOnly Property Type As tpdxEnums.SystemType
        Get
            Return tpdxEnums.SystemType.sysChilledBeamGrp
        End Get
    End Property

    <System.ComponentModel.Browsable(False)> Public Overrides ReadOnly Property TypeStr As String
        Get
            Return rm.GetString("LBL_ChilledBeamWithGroupedMechVent")
        End Get
    End Property

    ''' <summary>
    ''' Clears and refills Components in a fixed order (preheat, exchanger, fresh air fan, extract
    ''' fan, heating coil, cooling coil), sets the coil flags again, then lets the base class
    ''' finish.
    ''' </summary>
    Public Overrides Sub InitComponents()
        Components.Clear()
        ' Uses the property rather than the field so a missing preheat coil is created here
        ' instead of Nothing being added to the list.
        Components.Add(PreHeatCoil)
        Components.Add(ExchangerField)
        Components.Add(FreshAirFanField)
        Components.Add(ExtractFanField)
        Components.Add(HeatingCoilField)
        Components.Add(CoolingCoilField)
        ' These flags enable the values Export reads: TargetTemp becomes the heat controller
        ' setpoint, and the cooling coil's DehumDewpoint feeds the off-coil controller chain.
        HeatingCoil.HasTargetTemp = True
        CoolingCoil.HasSetpoint = True
        CoolingCoil.HasDehumDewpoint = True
        MyBase.InitComponents()
    End Sub

    Public Property ExtractFan As compFan
        Get
            Return ExtractFanField
        End Get
        Set(value As compFan)
            ExtractFanField = value
        End Set
    End Property

    Public Property FreshAirFan As compFan
        Get
            Return FreshAirFanField
        End Get
        Set(value As compFan)
            FreshAirFanField = value
        End Set
    End Property

    ''' <summary>
    ''' Lazily creates a default preheat coil on first read, so callers never receive Nothing from
    ''' this getter.
    ''' </summary>
    Public Property PreHeatCoil As compPreHeat
        Get
            If PreHeatCoilField Is Nothing Then
                PreHeatCoilField = New compPreHeat
            End If
            Return PreHeatCoilField
        End Get
        Set(value As compPreHeat)
            PreHeatCoilField = value
        End Set
    End Property

    Public Property Exchanger As compExchanger
        Get
            Return ExchangerField
        End Get
        Set(value As compExchanger)
            ExchangerField = value
        End Set
    End Property

    Public Property HeatingCoil As compHeatCoil
        Get
            Return HeatingCoilField
        End Get
        Set(value As compHeatCoil)
            HeatingCoilField = value
        End Set
    End Property

    Public Property CoolingCoil As compCoolCoil
        Get
            Return CoolingCoilField
        End Get
        Set(value As compCoolCoil)
            CoolingCoilField = value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the base field; the setter assigns through the base, then reconciles
    ''' Members so each zone in the new list has exactly one member.
    ''' </summary>
    <OurCategory("LBL_System"), System.ComponentModel.Browsable(False)> Public Overrides Property Zones() As Collections.ObjectModel.Collection(Of Zone)
        Get
            Return ZonesField
        End Get
        Set(ByVal value As Collections.ObjectModel.Collection(Of Zone))
            ' Assigned first because both loops below read Zones and expect the new list.
            MyBase.Zones = value

            ' Remove unused members
            For i As Integer = Members.Count - 1 To 0 Step -1
                ' Iterates backwards because members are removed during the loop; any member whose
                ' zone is absent from the new list is dropped.
                Dim mem As sysChilledBeamGrpMember = Members(i)
                If Not Zones.Contains(mem.Zone) Then
                    Members.Remove(mem)
                End If
            Next

            ' Add new zones
            For i As Integer = Zones.Count - 1 To 0 Step -1
                Dim zn As Zone = Zones(i)
                ' Every zone, new or existing, is pointed at this system. Because the loop runs
                ' backwards, new members are appended in reverse zone order: zones A, B, C with no
                ' members give Members C, B, A.
                zn.System = Me

                Dim ExistsAlready As Boolean = False
                ' Matches by reference, not by GUID, so an equal but distinct Zone object gets a
                ' new member.
                For t As Integer = 0 To Members.Count - 1
                    If Members(t).Zone Is zn Then
                        ExistsAlready = True
                        Exit For
                    End If
                Next

                If Not ExistsAlready Then
                    ' Members created here keep their defaults; unlike AddZone, nothing is copied
                    ' from an existing member.
                    Dim m As New sysChilledBeamGrpMember(Me)
                    m.Zone = zn
                    Members.Add(m)
                End If
            Next

        End Set
    End Property

    ''' <summary>
    ''' Ignores a zone already in the list; otherwise adds it, points it at this system and creates
    ''' a member if none refers to it.
    ''' </summary>
    Public Overrides Sub AddZone(_zone As Zone)
        If Zones.Contains(_zone) Then Return
        Zones.Add(_zone)
        _zone.System = Me

        Dim ExistsAlready As Boolean = False
        For i As Integer = 0 To Members.Count - 1
            If Members(i).Zone Is _zone Then
                ExistsAlready = True
                Exit For
            End If
        Next
        If Not ExistsAlready Then
            Dim m As New sysChilledBeamGrpMember(Me)
            m.Zone = _zone

            ' When members exist, the new member copies the first member's description and a clone
            ' of its damper so an added zone matches the group; the first member added keeps its
            ' defaults.
            If Members.Count > 0 Then
                Dim m1 As sysChilledBeamGrpMember = Members.First
                m.Description = m1.Description

                ' Nothing is passed for the design condition and group lookups, so the clone's
                ' references are not remapped.
                m.Damper = m1.Damper.Clone(Me, Nothing, Nothing, Nothing)
                m.Zone.System = Me
                ' Rebuilds the member's component list after its damper is replaced.
                m.InitComponents()
                m.Zone.System = Me
            End If

            Members.Add(m)
        End If
    End Sub

    ''' <summary>
    ''' Writes this system into the plant room: components and ducts, an exchanger bypass
    ''' controller, an off-coil cooling controller chain, a heating controller, a group replicated
    ''' per member, then per-member damper, zone and terminal settings. The extract fan's flow is
    ''' first set equal to the fresh air fan's, so both fans share one design flow.
    ''' </summary>
    Public Overrides Sub Export(doc As TPD.TPDDoc, plant As TPD.PlantRoom)
        ' Fan flow rates
        ExtractFan.FlowRate = FreshAirFan.FlowRate

        Dim sys As TPD.System = plant.AddSystem
        ' Keeps the plant object's GUID so this model refers to the exported system.
        GUID = sys.GUID

        ' Find low band for comps.
        Dim DefLow As Double = 150
        ' DefLow becomes the lowest zone UpperLimit, capped at 150; zones with limits 24 and 22
        ' give 22, and no zones leave 150. It sets the off-coil setpoint further down.
        For Each zn As Zone In Zones
            If zn.UpperLimit < DefLow Then
                DefLow = zn.UpperLimit
            End If
        Next

        With sys
            .Name = TypeStr & " - " & Name

            ' Junction for exchanger bypass
            Dim j1 As TPD.Junction = .AddJunction
            ' j1 is the supply air inlet and j2 the exhaust outlet around the exchanger; j2 runs
            ' right to left with the extract leg.
            Dim j2 As TPD.Junction = .AddJunction

            ' Each component's own Export creates its plant object; the properties below are then
            ' overwritten from this model.
            Dim exch As TPD.Exchanger = Exchanger.Export(sys, True)

            Dim fan As TPD.Fan = FreshAirFan.Export(sys, True)

            Dim fan2 As TPD.Fan = ExtractFan.Export(sys, True)

            Dim Damper As TPD.Damper = .AddDamper
            Dim c1 As TPD.HeatingCoil = HeatingCoil.Export(sys, True)
            Dim c2 As TPD.CoolingCoil = CoolingCoil.Export(sys, True)
            Dim zn As TPD.SystemZone = .AddSystemZone
            ' Positions and directions only affect the drawn layout, not the simulation.
            j1.SetPosition(100, 110)
            j2.SetPosition(100, 190)
            exch.SetPosition(160, 100)
            fan.SetPosition(450, 100)
            fan2.SetPosition(250, 190)
            Damper.SetPosition(600, 90)
            c1.setposition(350, 100)
            c2.setposition(250, 100)
            zn.SetPosition(700, 80)

            fan2.SetDirection(TPD.tpdDirection.tpdRightToLeft)
            j2.SetDirection(TPD.tpdDirection.tpdRightToLeft)


            Dim PreHeat As TPD.HeatingCoil
            ' When enabled, the preheat coil sits between the inlet junction and the exchanger;
            ' otherwise the inlet ducts straight to the exchanger.
            If PreHeatCoil.Enabled Then
                PreHeat = PreHeatCoil.Export(sys, True)
                PreHeat.SetPosition(130, 100)
                .AddDuct(j1, 1, PreHeat, 1)
                .AddDuct(PreHeat, 1, exch, 1)
            Else
                .AddDuct(j1, 1, exch, 1)
            End If
            ' Supply path: exchanger port 1, cooling coil, heating coil, fresh air fan, damper,
            ' zone. Return path: zone, extract fan, exchanger port 2, outlet. d2 (before the fan)
            ' and d4 (after it) are kept as sensor points.
            .AddDuct(exch, 1, c2, 1)
            .AddDuct(c2, 1, c1, 1)
            Dim d2 As TPD.Duct = .AddDuct(c1, 1, fan, 1)
            Dim d4 As TPD.Duct = .AddDuct(fan, 1, Damper, 1)
            .AddDuct(Damper, 1, zn, 1)
            Dim d1 As TPD.Duct = .AddDuct(zn, 1, fan2, 1)
            .AddDuct(fan2, 1, exch, 2)
            .AddDuct(exch, 2, j2, 1)

            ' Routing nodes so the return duct is drawn around the zone back to the extract fan.
            d1.AddNode(800, 110)
            d1.AddNode(800, 210)

            With exch
                .LatentEfficiency.Value = Exchanger.LatentEfficiency
                .SensibleEfficiency.Value = Exchanger.SensibleEfficiency
                .Setpoint.Value = Exchanger.Setpoint
            End With

            With fan
                .DesignFlowRate.Value = FreshAirFan.FlowRate
                .HeatGainFactor = FreshAirFan.HeatGainFactor
                .OverallEfficiency.Value = FreshAirFan.Efficiency
                .Pressure = FreshAirFan.Pressure
            End With

            With fan2
                ' Uses the fresh air fan's flow, matching the flow copy at the start of Export.
                .DesignFlowRate.Value = FreshAirFan.FlowRate
                .HeatGainFactor = ExtractFan.HeatGainFactor
                .OverallEfficiency.Value = ExtractFan.Efficiency
                .Pressure = ExtractFan.Pressure
            End With

            ' Pass Thru
            Dim c2con As TPD.Controller = .AddController
            ' Bypass controller: senses duct d2 after the coils and controls the exchanger with
            ' setpoint 0.
            c2con.SetPosition(300, 250)
            Dim s2 As TPD.SensorArc = c2con.AddSensorArc(d2)
            Dim ca2 As TPD.ControlArc = c2con.AddControlArc(exch)

            c2con.ControlType = TPD.tpdControlType.tpdBypass
            c2con.Setpoint = 0
            c2con.SensorArc1 = s2
            c2con.Name = rm.GetString("LBL_PassThrough")


            ' Off Coil Controllers
            Dim HumSensor As TPD.Controller = .AddController
            ' Cooling chain: HumSensor (zone RH) feeds HumSensorSignal; that and TempSensor feed
            ' TempSensorSignal (coldest); TempSensorSignal and OffCoilChain feed c2setter, the
            ' only one controlling the cooling coil.
            Dim HumSensorSignal As TPD.Controller = .AddController
            Dim TempSensor As TPD.Controller = .AddController
            Dim TempSensorSignal As TPD.Controller = .AddController
            Dim OffCoilChain As TPD.Controller = .AddController
            Dim c2setter As TPD.Controller = .AddController

            HumSensor.SetPosition(670, 170)
            HumSensorSignal.SetPosition(560, 170)
            TempSensor.SetPosition(530, 150)
            TempSensorSignal.SetPosition(500, 180)
            OffCoilChain.SetPosition(480, 150)
            c2setter.SetPosition(420, 150)

            Dim sa As TPD.SensorArc = HumSensor.AddSensorArcToComponent(zn, 1)
            Dim ca As TPD.ControlArc = HumSensorSignal.AddChainArc(HumSensor)

            Dim s3 As TPD.SensorArc = TempSensor.AddSensorArc(d4)
            Dim ca3 As TPD.ControlArc = TempSensorSignal.AddChainArc(TempSensor)
            Dim ca4 As TPD.ControlArc = TempSensorSignal.AddChainArc(HumSensorSignal)

            Dim s4 As TPD.SensorArc = OffCoilChain.AddSensorArc(d4)
            Dim ca5 As TPD.ControlArc = c2setter.AddChainArc(TempSensorSignal)
            Dim ca6 As TPD.ControlArc = c2setter.AddChainArc(OffCoilChain)
            Dim ca7 As TPD.ControlArc = c2setter.AddControlArc(c2)
            ' The controllers in this chain share gradient 1, output range 0 to 1 and band 0.1;
            ' only TempSensor uses a narrower band.
            HumSensor.ControlType = TPD.tpdControlType.tpdTemperature
            HumSensor.SensorArc1 = sa
            HumSensor.SensorType = TPD.tpdSensorType.tpdSensorRHFromZone
            HumSensor.SensorPresetType = TPD.tpdSensorPresetType.tpdSensorPresetZone2
            HumSensor.Gradient = 1
            HumSensor.Max = 1
            HumSensor.Min = 0
            HumSensor.Band = 0.1

            OffCoilChain.ControlType = TPD.tpdControlType.tpdTemperature
            OffCoilChain.SensorArc1 = s4
            OffCoilChain.SensorType = TPD.tpdSensorType.tpdSensorAirT
            ' Off-coil target is the lowest zone upper limit less the coil's DeltaT; DefLow 22 and
            ' DeltaT 8 give 14.
            OffCoilChain.Setpoint = DefLow - CoolingCoil.DeltaT
            OffCoilChain.Gradient = 1
            OffCoilChain.Max = 1
            OffCoilChain.Min = 0
            OffCoilChain.Band = 0.1

            TempSensor.ControlType = TPD.tpdControlType.tpdTemperature
            TempSensor.SensorArc1 = s3
            TempSensor.SensorType = TPD.tpdSensorType.tpdSensorTFromZone
            ' The setpoint is the humidity ratio derived from the cooling coil's dehumidification
            ' dewpoint via tpdxMisc.HumratFromDewpoint.
            TempSensor.Setpoint = tpdxMisc.HumratFromDewpoint(CoolingCoil.DehumDewpoint)
            TempSensor.Gradient = 1
            TempSensor.Max = 1
            TempSensor.Min = 0
            TempSensor.Band = 0.0001

            HumSensorSignal.ControlType = TPD.tpdControlType.tpdMixed
            TempSensorSignal.ControlType = TPD.tpdControlType.tpdColdest
            c2setter.ControlType = TPD.tpdControlType.tpdMixed

            ' Heat Controller
            Dim hc1 As TPD.Controller = .AddController
            hc1.SetPosition(440, 50)
            Dim hh1 As TPD.SensorArc = hc1.AddSensorArc(d4)
            Dim ca1 As TPD.ControlArc = hc1.AddControlArc(c1)

            hc1.ControlType = TPD.tpdControlType.tpdTemperature
            hc1.SensorArc1 = hh1
            hc1.SensorType = TPD.tpdSensorType.tpdSensorAirT
            hc1.Setpoint = HeatingCoil.TargetTemp
            hc1.Band = 0.1
            hc1.Gradient = -1
            hc1.Max = 1
            hc1.Min = 0

            Dim d As TPD.PlantDayType

            ' Day types are 1-based; every controller created above receives every day type in the
            ' calendar.
            For i As Integer = 1 To doc.EnergyCentre.GetCalendar.GetDayTypeCount
                d = doc.EnergyCentre.GetCalendar.GetDayType(i)
                OffCoilChain.AddDayType(d)
                c2setter.AddDayType(d)
                TempSensor.AddDayType(d)
                TempSensorSignal.AddDayType(d)
                c2con.AddDayType(d)
                HumSensor.AddDayType(d)
                HumSensorSignal.AddDayType(d)
                hc1.AddDayType(d)
            Next

            ' The damper and zone, with HumSensor, form the group; SetMultiplicity replicates it
            ' once per member, so each zone has its own damper and RH sensing.
            Dim comps(1) As TPD.SystemComponent
            comps(0) = Damper
            comps(1) = zn

            Dim ctrls(0) As TPD.Controller
            ctrls(0) = HumSensor

            Dim grp As TPD.ComponentGroup
            grp = .AddGroup(comps, ctrls)
            grp.SetMultiplicity(Members.Count)

            ' Electrical groups are linked only when one has been assigned to the fan.
            If Not FreshAirFan.ElecGroup Is Nothing Then
                fan.SetElectricalGroup1(FreshAirFan.ElecGroup.TPDObject)
            End If

            If Not ExtractFan.ElecGroup Is Nothing Then
                fan2.SetElectricalGroup1(ExtractFan.ElecGroup.TPDObject)
            End If

            For Each mem As sysChilledBeamGrpMember In Members
                ' Member index i uses group components 2 + 2i + 1 for its damper and 2 + 2i + 2
                ' for its zone, so index 0 takes 3 and 4 and index 1 takes 5 and 6. IndexOf relies
                ' on each member appearing once.
                Dim d1d As TPD.Damper = mem.Damper.Export(grp.GetComponent(2 + Members.IndexOf(mem) * 2 + 1), False)
                Dim zn1 As TPD.SystemZone = mem.Zone.Export(grp.GetComponent(2 + Members.IndexOf(mem) * 2 + 2), False)

                Dim bi As TPD.ChilledBeam
                Dim bj As TPD.ChilledBeam
                Dim z As TPD.ZoneComponent

                ' Compares against the localised label. An active beam with heating takes its
                ' heating duty, design condition, group and size fraction from ZoneHeating and
                ' exports alone; any other type exports separate zone heating and beam components.
                If mem.ZoneChilledBeam.Type = rm.GetString("LBL_ActiveWithHeating") Then
                    mem.ZoneChilledBeam.HeatingDuty = mem.ZoneHeating.Duty
                    mem.ZoneChilledBeam.HeatingDesignCondition = mem.ZoneHeating.DesignCondition
                    mem.ZoneChilledBeam.HeatingGroup = mem.ZoneHeating.Group
                    mem.ZoneChilledBeam.HeatingSizeFraction = mem.ZoneHeating.SizeFraction

                    bi = mem.ZoneChilledBeam.Export(zn1, True)
                Else
                    z = mem.ZoneHeating.Export(zn1, True)
                    bj = mem.ZoneChilledBeam.Export(zn1, True)
                End If

                d1d.DesignFlowType = TPD.tpdFlowRateType.tpdFlowNearestZoneFlowRate
                ' Assigns the plant system's multiplicity, so after the loop it holds the last
                ' member's value.
                .Multiplicity = mem.Multiplicity

                ' Sized fans give each zone a thermally sized flow scaled by the induction ratio;
                ' otherwise the flow is fixed at fan flow times induction ratio, e.g. 0.5 × 3 =
                ' 1.5.
                If FreshAirFan.FanType = tpdxEnums.FanType.Sized Then
                    zn1.FlowRate.Type = TPD.tpdSizedVariable.tpdSizedSized
                    zn1.FlowRate.Method = TPD.tpdSizeFlowMethod.tpdSizeThermal
                    zn1.FlowRate.SizeFraction = mem.ZoneChilledBeam.InductionRatio
                Else
                    zn1.FlowRate.Type = TPD.tpdSizedVariable.tpdSizedFixed
                    zn1.FlowRate.Value = fan.DesignFlowRate.Value * mem.ZoneChilledBeam.InductionRatio
                End If

            Next

            ' Only sized fans are switched to sized design flow; otherwise the design flow types
            ' set during export remain.
            If FreshAirFan.FanType = tpdxEnums.FanType.Sized Then
                fan.DesignFlowType = TPD.tpdFlowRateType.tpdFlowSized
                fan2.DesignFlowType = TPD.tpdFlowRateType.tpdFlowSized
            End If

        End With
    End Sub

    ''' <summary>
    ''' Copies scalar settings, clones each component, then maps zones by GUID; a zone GUID missing
    ''' from zoneLookup makes Item throw.
    ''' </summary>
    Public Overloads Overrides Function Clone(zoneLookup As Dictionary(Of String, Zone), grps As Dictionary(Of BaseGroup, BaseGroup), dcs As Dictionary(Of DesignCondition, DesignCondition)) As HVACSystem
        Dim newsys As New sysChilledBeamGrp

        newsys.Description = Description
        newsys.Multiplicity = Multiplicity ' Required prior to designCondition setting.
        newsys.Name = Name
        newsys.GUID = GUID
        newsys.ExcludeFromExport = ExcludeFromExport

        newsys.ExtractFan = ExtractFan.Clone(newsys, Nothing, dcs, grps)
        newsys.FreshAirFan = FreshAirFan.Clone(newsys, Nothing, dcs, grps)
        newsys.Exchanger = Exchanger.Clone(newsys, Nothing, dcs, grps)
        newsys.PreHeatCoil = PreHeatCoil.Clone(newsys, Nothing, dcs, grps)
        ' Assigned through the fields; InitComponents then rebuilds Components from the new
        ' objects.
        newsys.HeatingCoilField = HeatingCoilField.Clone(newsys, Nothing, dcs, grps)
        newsys.CoolingCoilField = CoolingCoilField.Clone(newsys, Nothing, dcs, grps)
        newsys.InitComponents()

        Dim znx As New Collections.ObjectModel.Collection(Of Zone)
        For Each z As Zone In Zones
            znx.Add(zoneLookup.Item(z.GUID))
        Next
        ' The Zones setter creates a fresh member per zone and points each zone at newsys, so
        ' members are filled in afterwards.
        newsys.Zones = znx

        For Each m As sysChilledBeamGrpMember In newsys.Members
            ' Finds the source member for the same zone GUID and copies its description and cloned
            ' damper, zone heating and chilled beam.
            Dim os As sysChilledBeamGrpMember = FindMemberByGUID(m.Zone.GUID)
            m.Description = os.Description
            m.Damper = os.Damper.Clone(newsys, Nothing, dcs, grps)
            m.ZoneHeating = os.ZoneHeating.Clone(newsys, Nothing, dcs, grps)
            m.ZoneChilledBeam = os.ZoneChilledBeam.Clone(newsys, Nothing, dcs, grps)

            m.Zone.System = newsys
            m.InitComponents()
        Next

        ' Regulation data is cloned only when present.
        If Not RegsObject Is Nothing Then
            newsys.RegsObject = RegsObject.Clone()
        End If

        Return newsys

    End Function

    ''' <summary>
    ''' Both fans share the given occupancy schedule through their plant objects.
    ''' </summary>
    Public Overrides Sub ApplyOccupancySchedule(sched As TPD.PlantSchedule)
        FreshAirFan.TPDObject.SetSchedule(sched)
        ExtractFan.TPDObject.SetSchedule(sched)
    End Sub

    ''' <summary>
    ''' Copies fan SFPs and heat gains and exchanger efficiencies into the shared store, with a
    ''' UK-specific amendment for that client; any exception falls back to the base implementation.
    ''' </summary>
    Public Overrides Sub UpdatePropertyTransferStore()
        Try
            PropertyTransferStore.SupplyFanSet = True
            PropertyTransferStore.SupplyFanSFP = FreshAirFan.SFP
            PropertyTransferStore.SupplyFanHeatGain = FreshAirFan.HeatGainFactor
            PropertyTransferStore.ExtractFanSet = True
            PropertyTransferStore.ExtractFanSFP = ExtractFan.SFP
            PropertyTransferStore.ExtractFanHeatGain = ExtractFan.HeatGainFactor
            PropertyTransferStore.ExchangerSet = True
            PropertyTransferStore.ExchangerSensEff = Exchanger.SensibleEfficiency
            PropertyTransferStore.ExchangerLateEff = Exchanger.LatentEfficiency

            If tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
                PropertyTransferStore.AmendForUKBR()
            End If
        Catch
            MyBase.UpdatePropertyTransferStore()
        End Try
    End Sub

    ''' <summary>
    ''' Applies each group of values only if its Set flag is true; any exception falls back to the
    ''' base implementation.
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
    ''' Ensures a preheat coil exists before writing, keeps a fixed node name per component, and
    ''' after a read rebuilds Components because the fields now hold the loaded objects.
    ''' </summary>
    Public Overrides Sub Serialise(node As XmlWrapper)
        If PreHeatCoilField Is Nothing Then
            PreHeatCoilField = New compPreHeat
            InitComponents()
        End If
        MyBase.Serialise(node)
        node.Serialise(Of compExchanger)("Exchanger", ExchangerField)
        node.Serialise(Of compFan)("FreshAirFan", FreshAirFanField)
        node.Serialise(Of compFan)("ExtractFan", ExtractFanField)
        node.Serialise(Of compHeatCoil)("HeatingCoil", HeatingCoilField)
        node.Serialise(Of compCoolCoil)("CoolingCoil", CoolingCoilField)
        node.Serialise(Of compPreHeat)("PreHeatCoil", PreHeatCoilField)
        If node.Type = XmlWrapper.WRType.Read Then InitComponents()
    End Sub

End Class
