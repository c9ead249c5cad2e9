''' <summary>
''' Models a VRF system in which one shared ventilation chain serves a group of zones; each zone has
''' a member that carries its own coils, fan and damper. The shared chain is an optional pre-heat
''' coil, a heat exchanger, a fresh-air fan and an extract fan. Setting Zones or calling AddZone
''' keeps Members at one member per zone, and InitComponents must follow any replacement of the
''' shared components so that Components holds the current objects. Export writes all of this as a
''' TPD network: the shared chain is drawn once, and the damper and zone pair sits in a group
''' repeated once per member. Each member's damper, zone and fan-coil unit are then exported into
''' that group's slots. Clone, the property-transfer pair and Serialise all copy components first
''' and rebuild component and member state after.
''' </summary>
Public Class sysVRFGrpMechVent
    Inherits HVACSystem

#Region "Private fields for properties"
    Private ExchangerField As compExchanger = Nothing
    Private FreshAirFanField As compFan = Nothing
    Private ExtractFanField As compFan = Nothing
    Private PreHeatCoilField As compPreHeat = Nothing
#End Region

    Private rm As System.Resources.ResourceManager = My.Resources.Resources.ResourceManager

    Public Sub New()
        ' The pre-heat coil is not created here; InitComponents reads the PreHeatCoil property,
        ' which creates it on first access, so Components never receives Nothing for it.
        ExchangerField = New compExchanger(True)
        FreshAirFanField = New compFan(Me, False, True, False)
        ExtractFanField = New compFan(Me, False, True, False)

        ExchangerField.Name = rm.GetString("LBL_Exchanger")
        ' The default SFPs differ: 1.2 for the fresh-air fan and 0.9 for the extract fan.
        FreshAirFanField.SFP = 1.2
        FreshAirFanField.Name = rm.GetString("LBL_FreshAirFan")
        ExtractFanField.SFP = 0.9
        ExtractFanField.Name = rm.GetString("LBL_ExtractFan")

        ' These go through the properties, which return the same fan objects as the fields set
        ' just above.
        FreshAirFan.FanType = tpdxEnums.FanType.Sized
        ExtractFan.FanType = tpdxEnums.FanType.Sized
        InitComponents()
    End Sub

    <System.ComponentModel.Browsable(False), OurCategory("LBL_System")> _
    Public Overrides ReadOnly Property Type() As tpdxEnums.SystemType
        Get
            Return tpdxEnums.SystemType.sysVRFGrpMechVent
        End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public Overrides ReadOnly Property TypeStr As String
        Get
            Return rm.GetString("LBL_VRFWithGroupedMechanicalVentilation")
        End Get
    End Property

    Public Overrides Sub InitComponents()
        ' Clearing first lets this run again after components are replaced, as Clone and Serialise
        ' do, without adding duplicates. The fixed order is pre-heat, exchanger, fresh, extract,
        ' and the base class runs after it.
        Components.Clear()
        Components.Add(PreHeatCoil)
        Components.Add(ExchangerField)
        Components.Add(FreshAirFanField)
        Components.Add(ExtractFanField)
        MyBase.InitComponents()
    End Sub

    Public Property ExtractFan As compFan
        Get
            Return ExtractFanField
        End Get
        Set(ByVal value As compFan)
            ' Replacing a component here does not refresh Components; call InitComponents
            ' afterwards, as Clone does, or Components keeps the old object.
            ExtractFanField = value
        End Set
    End Property
    Public Property FreshAirFan As compFan
        Get
            Return FreshAirFanField
        End Get
        Set(ByVal value As compFan)
            FreshAirFanField = value
        End Set
    End Property
    Public Property PreHeatCoil As compPreHeat
        Get
            ' The coil is created lazily, so callers of this getter never see Nothing, even for a
            ' system read from data that lacked a pre-heat coil.
            If PreHeatCoilField Is Nothing Then
                PreHeatCoilField = New compPreHeat
            End If
            Return PreHeatCoilField
        End Get
        Set(ByVal value As compPreHeat)
            PreHeatCoilField = value
        End Set
    End Property

    Public Property Exchanger As compExchanger
        Get
            Return ExchangerField
        End Get
        Set(ByVal value As compExchanger)
            ExchangerField = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False), OurCategory("LBL_System")> _
    Public Overrides Property Zones() As System.Collections.ObjectModel.Collection(Of Zone)
        Get
            Return ZonesField
        End Get
        Set(ByVal value As System.Collections.ObjectModel.Collection(Of Zone))
            ' The setter brings Members in line with the new zone list: it drops members of zones
            ' that left, then adds a blank member for each zone without one. Unlike AddZone, new
            ' members here copy nothing from existing members.
            MyBase.Zones = value
            ' Iterating backwards lets Members.Remove run inside the loop without skipping the
            ' next item. Example: members for A, B, C with new zones B, D removes C, then keeps B,
            ' then removes A.
            For i As Integer = Members.Count - 1 To 0 Step -1
                Dim m As sysVRFGrpMechVentMember = Members(i)
                If Not Zones.Contains(m.Zone) Then Members.Remove(m)
            Next
            ' Zones are walked last to first, so zones without members get them in reverse order.
            ' Example: zones X and Y with no members produce members Y then X.
            For zi As Integer = Zones.Count - 1 To 0 Step -1
                Dim z As Zone = Zones(zi)
                ' Each zone in the new list is pointed at this system, whether or not it already
                ' had a member.
                z.System = Me
                Dim Found As Boolean = False
                For i = 0 To Members.Count - 1
                    If Members(i).Zone Is z Then
                        Found = True
                        Exit For
                    End If
                Next
                If Not Found Then
                    Dim NewMember As New sysVRFGrpMechVentMember(Me)
                    NewMember.Zone = z
                    Members.Add(NewMember)
                End If
            Next
        End Set
    End Property

    Public Overrides Sub AddZone(ByVal _zone As Zone)
        ' A zone already in the list is ignored, so repeated calls never create a second member.
        If Zones.Contains(_zone) Then Exit Sub
        Zones.Add(_zone)
        _zone.System = Me

        Dim Found As Boolean = False
        For i = 0 To Members.Count - 1
            If Members(i).Zone Is _zone Then
                Found = True
                Exit For
            End If
        Next
        If Not Found Then
            Dim NewMember As New sysVRFGrpMechVentMember(Me)
            NewMember.Zone = _zone
            ' The first member acts as a template: its description, heating coil, cooling coil and
            ' damper are cloned for the new member. The very first zone added gets a member with
            ' default parts.
            If Members.Count > 0 Then
                Dim Mem As sysVRFGrpMechVentMember = Members.First
                NewMember.Description = Mem.Description
                NewMember.HeatingCoil = Mem.HeatingCoil.Clone(Me, Nothing, Nothing, Nothing)
                NewMember.CoolingCoil = Mem.CoolingCoil.Clone(Me, Nothing, Nothing, Nothing)
                NewMember.Damper = Mem.Damper.Clone(Me, Nothing, Nothing, Nothing)
                NewMember.Zone.System = Me
                ' Groups are assigned by reference, not cloned, so the new member's coils join the
                ' same heating and cooling groups as the template.
                If Not Mem.HeatingCoil.HeatingGroup Is Nothing Then NewMember.HeatingCoil.HeatingGroup = Mem.HeatingCoil.HeatingGroup
                If Not Mem.CoolingCoil.CoolGroup Is Nothing Then NewMember.CoolingCoil.CoolGroup = Mem.CoolingCoil.CoolGroup
                ' InitComponents runs after the coils and damper are replaced so the member's
                ' component list holds the new objects; ParentObject is then set on the coils to
                ' this system.
                NewMember.InitComponents()
                NewMember.HeatingCoil.ParentObject = Me
                NewMember.CoolingCoil.ParentObject = Me
                NewMember.Zone.System = Me
            End If
            Members.Add(NewMember)
        End If
    End Sub

#Region "TPD Export"


    Public Overrides Sub Export(ByVal doc As TPD.TPDDoc, ByVal plant As TPD.PlantRoom)
        ExtractFan.FlowRate = FreshAirFan.FlowRate
        Dim sys As TPD.System = plant.AddSystem
        ' The TPD system's GUID is stored on this object, so the GUID held after export is the
        ' exported one.
        GUID = sys.GUID

        Dim FanCoilDucts As TPD.Duct = Nothing
        Dim ductExtractFan As TPD.Duct = Nothing
        sys.Name = TypeStr & " - " & Name

        Dim juncExchAirIn As TPD.Junction = sys.AddJunction()
        Dim juncExchAirOut As TPD.Junction = sys.AddJunction
        Dim exchangerUnit As TPD.Exchanger = Exchanger.Export(sys, True)
        Dim fanFresh As TPD.Fan = FreshAirFan.Export(sys, True)
        Dim fanExtract As TPD.Fan = ExtractFan.Export(sys, True)

        Dim Damp As TPD.Damper = sys.AddDamper()
        ''3.CREATE SYSTEMZONE
        Dim sysZone As TPD.SystemZone = sys.AddSystemZone

        '1.POSITIONING
        juncExchAirIn.SetPosition(100, 110)
        juncExchAirOut.SetPosition(100, 190)
        exchangerUnit.SetPosition(160, 100)
        fanFresh.SetPosition(340, 100)
        fanExtract.SetPosition(340, 190)
        Damp.SetPosition(480, 90)
        sysZone.SetPosition(540, 80)

        ' The return path runs right to left, from the zone back through the extract fan and
        ' exchanger to the outlet junction, so these two face left.
        fanExtract.SetDirection(TPD.tpdDirection.tpdDirLeft)
        juncExchAirOut.SetDirection(TPD.tpdDirection.tpdDirLeft)

        ' When enabled, the pre-heat coil sits between the inlet junction and exchanger port 1.
        ' Either way FanCoilDucts ends up as the duct entering the exchanger, and it later serves
        ' as sensor s1.
        If PreHeatCoil.Enabled Then
            Dim prehtgCoil As TPD.HeatingCoil = PreHeatCoil.Export(sys, True)
            prehtgCoil.SetPosition(130, 100)

            sys.AddDuct(juncExchAirIn, 1, prehtgCoil, 1)
            FanCoilDucts = sys.AddDuct(prehtgCoil, 1, exchangerUnit, 1)
        Else
            FanCoilDucts = sys.AddDuct(juncExchAirIn, 1, exchangerUnit, 1)
        End If

        ' The supply path is exchanger port 1, fresh fan, damper, zone. The extract path is zone,
        ' extract fan, exchanger port 2, outlet junction.
        sys.AddDuct(exchangerUnit, 1, fanFresh, 1)
        Dim ductFreshAir As TPD.Duct = sys.AddDuct(fanFresh, 1, Damp, 1)

        sys.AddDuct(Damp, 1, sysZone, 1)
        Dim ductZonesAir As TPD.Duct = sys.AddDuct(sysZone, 1, fanExtract, 1)

        ductExtractFan = sys.AddDuct(fanExtract, 1, exchangerUnit, 2)

        sys.AddDuct(exchangerUnit, 2, juncExchAirOut, 1)

        ' The two nodes route the zone-to-extract duct down the right side of the drawing, from
        ' the supply row at y 110 to the extract row at y 210.
        ductZonesAir.AddNode(580, 110)
        ductZonesAir.AddNode(580, 210)

        exchangerUnit.LatentEfficiency.Value = Exchanger.LatentEfficiency
        exchangerUnit.SensibleEfficiency.Value = Exchanger.SensibleEfficiency
        exchangerUnit.Setpoint.Value = Exchanger.Setpoint

        'NOW EXTRACT/SUPPLY FANS
        fanFresh.DesignFlowRate.Value = FreshAirFan.FlowRate
        fanFresh.HeatGainFactor = FreshAirFan.HeatGainFactor
        fanFresh.OverallEfficiency.Value = FreshAirFan.Efficiency
        fanFresh.Pressure = FreshAirFan.Pressure

        fanExtract.DesignFlowRate.Value = FreshAirFan.FlowRate
        fanExtract.HeatGainFactor = ExtractFan.HeatGainFactor
        fanExtract.OverallEfficiency.Value = ExtractFan.Efficiency
        fanExtract.Pressure = ExtractFan.Pressure

        '-------------------------------------------------------------------------------------
        Dim Controller1 As TPD.Controller = Nothing
        Dim Controller2 As TPD.Controller = Nothing
        Dim Controller3 As TPD.Controller = Nothing
        Dim Controller4 As TPD.Controller = Nothing
        Dim ContrArc1a As TPD.ControlArc = Nothing
        Dim ContrArc2a As TPD.ControlArc = Nothing
        Dim ContrArc3 As TPD.ControlArc = Nothing
        Dim ContrArc4 As TPD.ControlArc = Nothing

        ' Control wiring: Controller3 drives the exchanger and chains to Controller1 and
        ' Controller4, and Controller4 chains to Controller2. All four are added before any arc,
        ' since arcs reference other controllers.
        Controller1 = sys.AddController
        Controller2 = sys.AddController
        Controller3 = sys.AddController
        Controller4 = sys.AddController

        ContrArc1a = DirectCast(Controller3, TPD.IController).AddControlArc(exchangerUnit)
        ContrArc2a = DirectCast(Controller3, TPD.IController).AddChainArc(Controller1)
        ContrArc3 = DirectCast(Controller4, TPD.IController).AddChainArc(Controller2)
        ContrArc4 = DirectCast(Controller3, TPD.IController).AddChainArc(Controller4)

        Dim s1 As TPD.SensorArc = Nothing
        ' Controller1 reads two air nodes: the duct entering exchanger port 1 (s1) and the duct
        ' from the extract fan into port 2 (s2).
        s1 = DirectCast(Controller1, TPD.IController).AddSensorArc(FanCoilDucts)
        Dim s2 As TPD.SensorArc = Nothing
        s2 = DirectCast(Controller1, TPD.IController).AddSensorArc(ductExtractFan)
        Dim s3 As TPD.SensorArc = Nothing
        ' Controller2's sensor is on the zone component, and Controller2 is later attached to the
        ' damper and zone group.
        s3 = DirectCast(Controller2, TPD.IController).AddSensorArcToComponent(sysZone, 1)

        DirectCast(Controller3, TPD.IController).ControlType = TPD.tpdControlType.tpdCtrlSolar
        DirectCast(Controller4, TPD.IController).ControlType = TPD.tpdControlType.tpdCtrlHeating
        ' Controller1 uses a differential control type on s1 and s2, with setpoint 1, band 1 and
        ' output bounded to 0..1.
        DirectCast(Controller1, TPD.IController).ControlType = TPD.tpdControlType.tpdCtrlDifferential
        DirectCast(Controller1, TPD.IController).Setpoint = 1
        DirectCast(Controller1, TPD.IController).Band = 1
        DirectCast(Controller1, TPD.IController).Gradient = 1
        DirectCast(Controller1, TPD.IController).Max = 1
        DirectCast(Controller1, TPD.IController).Min = 0
        DirectCast(Controller1, TPD.IController).SensorArc1 = s1
        DirectCast(Controller1, TPD.IController).SensorArc2 = s2
        DirectCast(Controller1, TPD.IController).SensorType = TPD.tpdSensorType.tpdSensorAirNode


        DirectCast(Controller2, TPD.IController).Band = 1
        ' Controller2 has a negative gradient and a setpoint of -1 with output bounded to 0..1; it
        ' reads operative temperature from s3.
        DirectCast(Controller2, TPD.IController).ControlType = TPD.tpdControlType.tpdCtrlCooling
        DirectCast(Controller2, TPD.IController).Gradient = -1
        DirectCast(Controller2, TPD.IController).Max = 1
        DirectCast(Controller2, TPD.IController).Min = 0

        DirectCast(Controller2, TPD.IController).SensorArc1 = s3
        DirectCast(Controller2, TPD.IController).SensorType = TPD.tpdSensorType.tpdSensorOperativeTemp
        DirectCast(Controller2, TPD.IController).SensorPresetType = TPD.tpdSensorPresetType.tpdSensorPresetLatentLoadKgKg
        DirectCast(Controller2, TPD.IController).Setpoint = -1
        '3.CONTROLS POSITIONING
        DirectCast(Controller1, TPD.IController).SetPosition(150, 280)
        DirectCast(Controller2, TPD.IController).SetPosition(500, 160)
        DirectCast(Controller3, TPD.IController).SetPosition(265, 250)
        DirectCast(Controller4, TPD.IController).SetPosition(380, 280)

        'DAY TYPES
        For dayIdx As Integer = 1 To DirectCast(doc.EnergyCentre, TPD.IEnergyCentre).GetCalendar.GetDayTypeCount
            ' Calendar day types are indexed from 1 up to the count inclusive, and every
            ' controller is attached to every day type.
            Dim dayType As TPD.PlantDayType = DirectCast(doc.EnergyCentre, TPD.IEnergyCentre).GetCalendar.GetDayType(dayIdx)
            DirectCast(Controller1, TPD.IController).AddDayType(dayType)
            DirectCast(Controller2, TPD.IController).AddDayType(dayType)
            DirectCast(Controller3, TPD.IController).AddDayType(dayType)
            DirectCast(Controller4, TPD.IController).AddDayType(dayType)
        Next

        'SUPPLY DAMPER AND ZONE
        Dim comps(1) As TPD.SystemComponent
        ' The group holds one damper and one zone, controlled by Controller2; its multiplicity is
        ' the member count, giving one damper and zone copy per member.
        comps(0) = Damp
        comps(1) = sysZone
        Dim conts(0) As TPD.Controller
        conts(0) = Controller2

        Dim fancoilGroup As TPD.ComponentGroup = sys.AddGroup(comps, conts)
        fancoilGroup.SetMultiplicity(Members.Count)
        If Not FreshAirFan.ElecGroup Is Nothing Then fanFresh.SetElectricalGroup1(FreshAirFan.ElecGroup.TPDObject)
        If Not ExtractFan.ElecGroup Is Nothing Then fanExtract.SetElectricalGroup1(ExtractFan.ElecGroup.TPDObject)

        For Each m As sysVRFGrpMechVentMember In Members
            ' Slot indexes assume each copy fills two consecutive slots, damper then zone, after
            ' an offset of 2. Member 0 uses slots 3 and 4, and member 1 uses slots 5 and 6.
            Dim dmp As TPD.Damper = m.Damper.Export(fancoilGroup.GetComponent(2 + Members.IndexOf(m) * 2 + 1), False)
            Dim z As TPD.SystemZone = m.Zone.Export(fancoilGroup.GetComponent(2 + Members.IndexOf(m) * 2 + 2), False)
            ' The member's fan and coils are wrapped as a fan-coil unit and exported into that
            ' member's zone.
            Dim fc As New compFanCoilUnit(m, m.Fan, m.HeatingCoil, m.CoolingCoil, tpdxEnums.ZoneCompPositionType.Terminal, True)
            Dim fcu As TPD.DXCoilUnit = fc.Export(z, True)
            If m.Fan.FanType = tpdxEnums.FanType.Sized Then
                ' For a sized terminal fan, the unit's design flow is tied to whichever coil
                ' design conditions exist.
                If Not m.HeatingCoil.DesignCondition Is Nothing Then fcu.DesignFlowRate.AddDesignCondition(m.HeatingCoil.DesignCondition.TPDObject)
                If Not m.CoolingCoil.DesignCondition Is Nothing Then fcu.DesignFlowRate.AddDesignCondition(m.CoolingCoil.DesignCondition.TPDObject)
                fcu.DesignFlowType = 4 'tpdMaxN24
                fcu.MinimumFlowType = 5 ' TMinFlow
            End If
            dmp.DesignFlowType = TPD.tpdFlowRateType.tpdLitrePerSecM2
            ' This runs inside the loop, so the system keeps the multiplicity of the last member
            ' exported.
            sys.Multiplicity = m.Multiplicity
            ' For clients other than UKBRStudio, sized terminal fans set both zone flow size
            ' values to the fan's SizingDeltaT, and the unit is placed indoors.
            If LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then
                If m.Fan.FanType = tpdxEnums.FanType.Sized Then
                    z.FlowRate.SizeValue1 = m.Fan.SizingDeltaT
                    z.FlowRate.SizeValue2 = m.Fan.SizingDeltaT
                End If
                fcu.ZonePosition = TPD.tpdZoneComponentPosition.tpdIndoor
            End If
        Next
        ' UKBRStudio exports end here, so autosizing of the shared fans is skipped for that
        ' client.
        If LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then Return

        'SIZING
        If FreshAirFan.FanType = tpdxEnums.FanType.Sized Then
            ' Both shared fans are autosized based only on the fresh-air fan's type; the extract
            ' fan's own FanType is not checked.
            fanFresh.DesignFlowType = TPD.tpdFlowRateType.tpdAutoSizeH
            fanExtract.DesignFlowType = TPD.tpdFlowRateType.tpdAutoSizeH
        End If

    End Sub
#End Region

    Public Overrides Function Clone(ByVal zones As Dictionary(Of String, Zone), ByVal grps As Dictionary(Of BaseGroup, BaseGroup), ByVal dcs As Dictionary(Of DesignCondition, DesignCondition)) As HVACSystem
        ' The new system builds default components in its constructor; the clones below replace
        ' them, and InitComponents then rebuilds Components around the clones.
        Dim n As New sysVRFGrpMechVent
        n.Description = Description
        n.Multiplicity = Multiplicity
        n.Name = Name
        n.GUID = GUID
        n.ExcludeFromExport = ExcludeFromExport
        n.ExtractFan = ExtractFan.Clone(n, Nothing, dcs, grps)
        n.FreshAirFan = FreshAirFan.Clone(n, Nothing, dcs, grps)
        n.Exchanger = Exchanger.Clone(n, Nothing, dcs, grps)

        n.PreHeatCoil = PreHeatCoil.Clone(n, Nothing, dcs, grps)
        n.InitComponents()
        Dim z As New System.Collections.ObjectModel.Collection(Of Zone)
        For Each zone As Zone In Me.Zones
            ' The zones dictionary maps each original zone's GUID to its copy, and Dictionary
            ' lookup throws if a GUID is missing.
            z.Add(zones(zone.GUID))
        Next
        ' Setting Zones goes through the overriding setter, which creates one blank member per
        ' copied zone; the loop below then fills each one in.
        n.Zones = z

        For Each m As sysVRFGrpMechVentMember In n.Members
            ' The original member is found through the zone GUID of the new member, and its
            ' description, coils, fan and damper are cloned into the new member.
            Dim om As sysVRFGrpMechVentMember = FindMemberByGUID(m.Zone.GUID)

            m.Description = om.Description
            m.HeatingCoil = om.HeatingCoil.Clone(n, Nothing, dcs, grps)
            m.CoolingCoil = om.CoolingCoil.Clone(n, Nothing, dcs, grps)
            m.Fan = om.Fan.Clone(n, Nothing, dcs, grps)
            m.Damper = om.Damper.Clone(n, Nothing, dcs, grps)
            m.Zone.System = n
            m.InitComponents()
        Next

        ' Regulation data is copied only when present; otherwise the clone keeps its own default.
        If Not RegsObject Is Nothing Then n.RegsObject = RegsObject.Clone

        Return n
    End Function

    Public Overrides Sub ApplyOccupancySchedule(ByVal sched As TPD.PlantSchedule)
        ' Both fans get the same schedule through their TPD objects.
        FreshAirFan.TPDObject.SetSchedule(sched)
        ExtractFan.TPDObject.SetSchedule(sched)
    End Sub

    Public Overrides Sub UpdatePropertyTransferStore()
        Try
            ' Terminal-fan settings come from the first member only. An empty member list throws
            ' here, and any exception falls back to the base implementation.
            Dim m As sysVRFGrpMechVentMember = Members(0)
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
            ' Only one flow figure is recorded, chosen by fan type. Air changes per hour record
            ' FlowRateACH, per-area types record FlowRatePerMetreSq, other non-sized types record
            ' FlowRate, and sized fans record none.
            If m.Fan.FanType = tpdxEnums.FanType.AirChangesPerHour Then
                PropertyTransferStore.TerminalFanFlowRateACH = m.Fan.FlowRateACH
            ElseIf m.Fan.FanType = tpdxEnums.FanType.LitrePerSecPerMetreSq Then
                PropertyTransferStore.TerminalFanFlowPerArea = m.Fan.FlowRatePerMetreSq
            ElseIf m.Fan.FanType <> tpdxEnums.FanType.Sized Then
                PropertyTransferStore.TerminalFanFlowRate = m.Fan.FlowRate
            End If
            PropertyTransferStore.TerminalFanSFP = m.Fan.SFP
            PropertyTransferStore.TerminalFanHeatGain = m.Fan.HeatGainFactor
            PropertyTransferStore.TerminalFanFlowSizeType = m.Fan.FanType
            If LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then PropertyTransferStore.AmendForUKBR()
        Catch
            MyBase.UpdatePropertyTransferStore()
        End Try
    End Sub

    Public Overrides Sub ApplyPropertyTransferStore()
        Try
            With PropertyTransferStore
                ' Each group is applied only if its Set flag is true, so a store filled by another
                ' system type changes only what it recorded.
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
                    ' Terminal settings go to every member alike.
                    For Each m As sysVRFGrpMechVentMember In Members
                        m.Fan.SFP = .TerminalFanSFP
                        ' A zero flow value counts as not recorded and leaves the member's value
                        ' unchanged. Example: a store taken from a sized fan has all three flows
                        ' at zero, so only SFP, heat gain and fan type are copied.
                        If Not .TerminalFanFlowRateACH = 0 Then m.Fan.FlowRateACH = .TerminalFanFlowRateACH
                        If Not .TerminalFanFlowRate = 0 Then m.Fan.FlowRate = .TerminalFanFlowRate
                        If Not .TerminalFanFlowPerArea = 0 Then m.Fan.FlowRatePerMetreSq = .TerminalFanFlowPerArea
                        m.Fan.HeatGainFactor = .TerminalFanHeatGain
                        m.Fan.FanType = .TerminalFanFlowSizeType
                    Next
                End If
            End With
        Catch ex As Exception
            ' Any failure while applying falls back to the base implementation; steps already
            ' applied stay in place.
            MyBase.ApplyPropertyTransferStore()
        End Try
    End Sub

    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        ' A missing pre-heat coil is created and Components rebuilt before writing, so the
        ' PreHeatCoil entry always has an object to serialise.
        If PreHeatCoilField Is Nothing Then
            PreHeatCoilField = New compPreHeat
            InitComponents()
        End If
        ' Base data goes first, then the four shared components under fixed names.
        MyBase.Serialise(node)
        node.Serialise("Exchanger", ExchangerField)
        node.Serialise("FreshAirFan", FreshAirFanField)
        node.Serialise("ExtractFan", ExtractFanField)
        node.Serialise("PreHeatCoil", PreHeatCoilField)
        ' On read, the fields now hold the deserialised objects, so Components is rebuilt to point
        ' at them.
        If node.Type = XmlWrapper.WRType.Read Then
            InitComponents()
        End If
    End Sub
End Class
