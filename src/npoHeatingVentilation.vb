' Models a heating-and-ventilation HVAC system in two variants and writes it out as a TPD plant
' system. npoSystem9 draws heat from a shared fuel group and npoSystem10 from a shared electric
' group. The Type override of each subclass picks the branch taken in the constructor,
' SetupMember, Export and ClearSystem. The system holds one set of air-side components in the base
' Components list: pre-heat coil, exchanger, supply fan, optimiser and heating coil. Each zone
' gets an npoHeatingVentilationMember whose own components SetupMember fills with defaults.
' Assigning Zones or calling AddZone keeps members in step with zones, and Export then builds the
' ducts, the controllers and a damper-and-zone group repeated per member.
Imports System.Collections.ObjectModel

Public Class npoHeatingVentilation
    Inherits HVACSystem

    ''' <summary>
    ''' Builds every component except the pre-heat coil, which stays Nothing here and is created by
    ''' the PreHeatCoil getter when InitComponents first reads it.
    ''' </summary>
    Sub New()
        MyBase.New()
        ExchangerField = New compExchanger(True)
        SupplyFanField = New compFan(Me, False, True, False)
        OptimiserField = New compOptimiser
        HeatingCoilField = New compHeatCoil(Me)
        InitComponents()
    End Sub
    ''' <summary>
    ''' Runs the parameterless constructor first so the components exist, then attaches the system
    ''' to a heating group shared with other systems in proj. A group is created and registered in
    ''' the plant room only when no partner is found. Type is the subclass override, so npoSystem9
    ''' takes the fuel branch and every other type takes the electric branch.
    ''' </summary>
    Sub New(proj As Model)
        Me.New()
        'Get shared fuel group if it exists
        Dim isFirst As Boolean = True
        If Type = SystemType.sysBaseline9 Then
            'Get shared fuel group if it exists
            For Each hSys As HVACSystem In proj.Systems
                ' The match is by runtime class rather than by Type; the first other npoSystem9
                ' found supplies its HeatFuel and the search stops there.
                If Not hSys Is Me And hSys.GetType Is GetType(npoSystem9) Then
                    'Found one - let's share it
                    isFirst = False
                    Dim myHHsys As npoHeatingVentilation = CType(hSys, npoHeatingVentilation)
                    heatFuelField = myHHsys.HeatFuel
                    Exit For
                End If
            Next
            If isFirst Then
                'We'ld better create a new fuel group if this is the first HH system
                Dim hFuel As FuelGroup = New FuelGroup
                heatFuelField = hFuel
                proj.Plantroom.FuelGroups.Add(hFuel)
            End If
        Else
            'Get shared electric group if it exists
            For Each hSys As HVACSystem In proj.Systems
                ' Baseline 6 and 8 systems expose their group as HeatingCircuit and baseline 10 as
                ' HeatElec, so the branch below casts to the matching class before reading it.
                If Not hSys Is Me And (hSys.Type = SystemType.sysBaseline6 Or _
                                       hSys.Type = SystemType.sysBaseline8 Or _
                                       hSys.Type = SystemType.sysBaseline10) Then

                    'Found one - Let's share it
                    isFirst = False
                    If hSys.Type = SystemType.sysBaseline6 Then
                        Dim mySys As npoPackVAVPFP = CType(hSys, npoPackVAVPFP)
                        heatElecField = mySys.HeatingCircuit
                    ElseIf hSys.Type = SystemType.sysBaseline8 Then
                        Dim mySys As npoVAVPFP = CType(hSys, npoVAVPFP)
                        heatElecField = mySys.HeatingCircuit
                    ElseIf hSys.Type = SystemType.sysBaseline10 Then
                        Dim myHHsys As npoHeatingVentilation = CType(hSys, npoHeatingVentilation)
                        heatElecField = myHHsys.HeatElec
                    End If

                    Exit For
                End If
            Next

            ' With no partner, a new group named from resources is added to the plant room, so a
            ' later system of these types will find and share this one.
            If isFirst Then
                'We'ld better create a new electric group if this is the first HH system
                Dim hElec As New ElecGroup
                hElec.Name = rm.GetString("LBL_ElectricalGroupDirectElectric")
                heatElecField = hElec
                proj.Plantroom.ElectricGroups.Add(hElec)
            End If

            ' Only the electric branch points the system-level coils at the group; per-member
            ' coils get their groups later in SetupMember.
            HeatingCoil.ElecGroup = heatElecField
            PreHeatCoil.ElecGroup = heatElecField
        End If

    End Sub

    ''' <summary>
    ''' Shared heat sources; the constructor sets only one of the two, depending on Type.
    ''' </summary>
    Private heatFuelField As FuelGroup = Nothing
    Private heatElecField As ElecGroup = Nothing
    Private ExchangerField As compExchanger = Nothing
    Private SupplyFanField As compFan = Nothing
    Private HeatingCoilField As compHeatCoil = Nothing
    Private PreHeatCoilField As compPreHeat = Nothing
    Private OptimiserField As compOptimiser = Nothing

    Dim rm As System.Resources.ResourceManager = My.Resources.ResourceManager

    ''' <summary>
    ''' Rebuilds the Components list from the current fields in a fixed order and renames each
    ''' component from resources. The pre-heat coil is added through its property, so it is created
    ''' if still Nothing before its Name is set on the next lines. The supply fan is forced to Sized
    ''' on every call, including the call Serialise makes after a read.
    ''' </summary>
    Public Overrides Sub InitComponents()
        Components.Clear()
        Components.Add(Me.PreHeatCoil)
        Components.Add(ExchangerField)
        Components.Add(SupplyFanField)
        Components.Add(OptimiserField)
        Components.Add(HeatingCoilField)
        PreHeatCoilField.Name = rm.GetString("LBL_PreHeatCoil")
        ExchangerField.Name = rm.GetString("LBL_Exchanger")
        SupplyFanField.Name = rm.GetString("LBL_SupplyFan")
        OptimiserField.Name = rm.GetString("LBL_MixingBox")
        HeatingCoilField.Name = rm.GetString("LBL_HeatingCoil")

        SupplyFanField.FanType = FanType.Sized
        MyBase.InitComponents()
    End Sub

    ''' <summary>
    ''' Forwards the init type to every component except the pre-heat coil, then to the base.
    ''' </summary>
    Public Overrides Sub InitSpecial(ByVal type As InitType)
        Exchanger.InitSpecial(type)
        SupplyFan.InitSpecial(type)
        Optimiser.InitSpecial(type)
        HeatingCoil.InitSpecial(type)
        MyBase.InitSpecial(type)
    End Sub

    Public ReadOnly Property HeatFuel() As FuelGroup
        Get
            Return heatFuelField
        End Get
    End Property

    Public ReadOnly Property HeatElec() As ElecGroup
        Get
            Return heatElecField
        End Get
    End Property

    Public Property Exchanger() As compExchanger
        Get
            Return ExchangerField
        End Get
        Set(ByVal Value As compExchanger)
            ExchangerField = Value
        End Set
    End Property
    Public Property SupplyFan() As compFan
        Get
            Return SupplyFanField
        End Get
        Set(ByVal Value As compFan)
            SupplyFanField = Value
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

    ''' <summary>
    ''' Lazily creates the pre-heat coil, so callers reading through this property never get
    ''' Nothing.
    ''' </summary>
    Public Property PreHeatCoil() As compPreHeat
        Get
            If PreHeatCoilField Is Nothing Then PreHeatCoilField = New compPreHeat
            Return PreHeatCoilField
        End Get
        Set(ByVal Value As compPreHeat)
            PreHeatCoilField = Value
        End Set
    End Property

    ''' <summary>
    ''' Every read through this property resets HighLimitShutoff to -1000, so any other value set on
    ''' the optimiser is replaced the next time it is fetched here; code that uses OptimiserField
    ''' directly does not trigger this.
    ''' </summary>
    Public Property Optimiser() As compOptimiser
        Get
            OptimiserField.HighLimitShutoff = -1000
            Return OptimiserField
        End Get
        Set(ByVal Value As compOptimiser)
            OptimiserField = Value
        End Set
    End Property

    Public Overrides ReadOnly Property IsAshrae() As Boolean
        Get
            Return True
        End Get
    End Property

    <OurCategory("LBL_System"), System.ComponentModel.Browsable(False)> _
    Public Overrides Property Zones() As System.Collections.ObjectModel.Collection(Of Zone)
        Get
            Return ZonesField
        End Get
        Set(ByVal Value As System.Collections.ObjectModel.Collection(Of Zone))
            ' After the base stores the collection, members are reconciled: members whose zone is
            ' gone are removed, and zones without a member get one. SetupMember then reapplies the
            ' defaults to every member, including members that already existed.
            MyBase.Zones = Value
            'Check if we've deleted stuff
            Dim myMem As npoHeatingVentilationMember
            ' Walking backwards means Remove shifts only entries that have already been visited.
            For mIdx As Integer = Members.Count - 1 To 0 Step -1
                myMem = CType(Members.Item(mIdx), npoHeatingVentilationMember)
                If Not Zones.Contains(myMem.Zone) Then Members.Remove(myMem)
            Next
            Dim myZone As Zone
            Dim foundit As Boolean
            ' Each zone is claimed by this system; the inner search matches members to zones by
            ' object reference.
            For zIdx As Integer = Zones.Count - 1 To 0 Step -1
                myZone = Zones.Item(zIdx)
                myZone.System = Me
                foundit = False
                For fIdx As Integer = 0 To Members.Count - 1
                    If Members.Item(fIdx).Zone Is myZone Then
                        foundit = True
                        Exit For
                    End If
                Next
                If Not foundit Then
                    Dim myMember As New npoHeatingVentilationMember(Me, False)
                    myMember.Zone = myZone
                    Members.Add(myMember)
                End If
            Next
            For Each mem As npoHeatingVentilationMember In Members
                SetupMember(mem)
            Next
        End Set
    End Property
    ''' <summary>
    ''' Ignores a zone that is already in the list. A new member takes a clone of the first existing
    ''' member's damper when there is one. Only the new member goes through SetupMember, so existing
    ''' members keep their settings, unlike with the Zones setter.
    ''' </summary>
    Public Overrides Sub AddZone(ByVal _zone As Zone)
        If Zones.Contains(_zone) Then Exit Sub
        Zones.Add(_zone)
        _zone.System = Me
        'Check if we'ge already got a member
        Dim foundit As Boolean = False
        For fIdx As Integer = 0 To Members.Count - 1
            If Members.Item(fIdx).Zone Is _zone Then
                foundit = True
                Exit For
            End If
        Next
        'Create and copy data
        If Not foundit Then
            Dim myMember As New npoHeatingVentilationMember(Me, False)
            myMember.Zone = _zone
            If Members.Count > 0 Then
                Dim mem0 As npoHeatingVentilationMember = CType(Members.First, npoHeatingVentilationMember)
                'Try to duplicate some of the details of mem0
                myMember.Description = myMember.Description

                myMember.Damper = CType(mem0.Damper.Clone(Me, Nothing, Nothing, Nothing), compDamper)

                myMember.InitComponents()
                myMember.Zone.System = Me
            End If
            Members.Add(myMember)
            SetupMember(myMember)
        End If
    End Sub

    ''' <summary>
    ''' Applies fixed defaults to a member's components. For npoSystem9 the three heat users take
    ''' the shared fuel group, and for npoSystem10 the shared electric group. Any other type skips
    ''' group assignment but still gets the sizing, exchanger, fan and mixing box values below.
    ''' </summary>
    Private Sub SetupMember(ByVal _mem As npoHeatingVentilationMember)
        If Type = SystemType.sysBaseline9 Then
            _mem.HeatingCoil.FuelGroup = heatFuelField
            _mem.ZoneHeating.Group = heatFuelField
            _mem.PreHeatCoil.FuelGroup = heatFuelField
        ElseIf Type = SystemType.sysBaseline10 Then
            _mem.HeatingCoil.ElecGroup = heatElecField
            _mem.ZoneHeating.Group = heatElecField
            _mem.PreHeatCoil.ElecGroup = heatElecField
        End If
        _mem.HeatingCoil.SizeFraction = 1.25
        _mem.ZoneHeating.SizeFraction = 1.25
        _mem.Exchanger.SensibleEfficiency = 0.5
        _mem.Exchanger.LatentEfficiency = 0.5
        _mem.Exchanger.EnthLatentExchange = True

        ' The same Temperature_CfromF(105) value is also the fan sizing reference and the
        ' ctrlDumpF setpoint in Export, so changing it here alone leaves those out of step.
        _mem.Exchanger.Setpoint = Temperature_CfromF(105)

        _mem.SupplyFan.SFP = 0.635664
        ' Forcing MixingBox here means a member's optimiser behaviour is reset whenever the Zones
        ' setter runs.
        _mem.Optimiser.Behaviour = MixingBoxType.MixingBox
    End Sub
    ''' <summary>
    ''' Adds the system to the TPD plant room and stores its ASHRAE type number in the energy centre
    ''' data store, keyed by the system GUID. It then creates and places the components, ducts them
    ''' into a loop and wires the controllers. Finally it builds one damper-and-zone group repeated
    ''' for every member. The optimiser's MaxFreshAir is copied from the supply fan flow before
    ''' Optimiser.Export runs.
    ''' </summary>
    Public Overrides Sub Export(ByVal doc As TPD.TPDDoc, ByVal plant As TPD.PlantRoom)
        'Set Optimiser MaxFresh
        Optimiser.MaxFreshAir = SupplyFan.FlowRate

        '***Set default back up controls
        Dim ourZone As Zone
        ' The highest zone lower limit wins, starting from -50. For example, zones at 12 and 16
        ' give 16, so SizingDeltaT is Temperature_CfromF(105) minus 16; with no zones the -50
        ' start remains.
        Dim lowLimit As Double = -50
        For Each ourZone In Zones
            If ourZone.LowerLimit > lowLimit Then lowLimit = ourZone.LowerLimit
        Next
        SupplyFan.SizingDeltaT = Temperature_CfromF(105) - lowLimit

        Dim tpdSys As TPD.System = plant.AddSystem
        'guid translation and link
        Me.GUID = tpdSys.GUID
        tpdSys.Multiplicity = Multiplicity
        ' Only types 9 and 10 write the AshraeSystemType entry.
        If Type = SystemType.sysBaseline9 Then
            CType(CType(CType(tpdSys.GetPlantRoom, TPD.PlantRoom).GetEnergyCentre, TPD.EnergyCentre).DataStore, TPD.AdditionalDataStore).SetInt("AshraeSystemType" & tpdSys.GUID, 9)
        ElseIf Type = SystemType.sysBaseline10 Then
            CType(CType(CType(tpdSys.GetPlantRoom, TPD.PlantRoom).GetEnergyCentre, TPD.EnergyCentre).DataStore, TPD.AdditionalDataStore).SetInt("AshraeSystemType" & tpdSys.GUID, 10)
        End If
        tpdSys.Name = TypeStr & " - " & Name

        'supp-exch
        Dim junS1 As TPD.Junction = tpdSys.AddJunction
        Dim junS2 As TPD.Junction = tpdSys.AddJunction

        'exch-mix
        'exch-coiloa
        Dim optimiserOA As TPD.Optimiser = Optimiser.Export(tpdSys, True)
        'mix-coilpa
        Dim junS3 As TPD.Junction = tpdSys.AddJunction

        'coil-supp
        Dim htgCoil As TPD.HeatingCoil = HeatingCoil.Export(tpdSys, True)

        Dim exch As TPD.Exchanger = Exchanger.Export(tpdSys, True)
        Dim suptpd As TPD.Fan = SupplyFan.Export(tpdSys, True)

        'supp-dump
        Dim junSDmp As TPD.Damper = tpdSys.AddDamper
        'dump-junDmpZN
        Dim junDmpZN As TPD.SystemZone = tpdSys.AddSystemZone
        'junDmpZN-supp
        'controller6
        Dim ctrldampZN As TPD.Controller = tpdSys.AddController
        'controller2
        Dim ctrlDumpF As TPD.Controller = tpdSys.AddController
        Dim ctrlCoilTemp As TPD.Controller = tpdSys.AddController
        junS1.SetPosition(100, 110)
        junS2.SetPosition(100, 190)
        optimiserOA.SetPosition(260, 100)
        junS3.SetPosition(260, 200)
        htgCoil.SetPosition(380, 100)
        exch.SetPosition(160, 100)
        suptpd.SetPosition(450, 100)
        junSDmp.setposition(550, 90)
        junDmpZN.SetPosition(630, 80)
        ctrldampZN.SetPosition(590, 170)
        ctrlDumpF.SetPosition(430, 150)
        ctrlCoilTemp.SetPosition(380, 150)
        junS2.SetDirection(TPD.tpdDirection.tpdDirEast)
        junS3.SetDirection(TPD.tpdDirection.tpdDirWest)

        ' When the pre-heat coil is enabled, it sits between the inlet junction and the
        ' exchanger's first port; otherwise the junction feeds the exchanger directly.
        If Me.PreHeatCoil.Enabled Then
            Dim preHtgCoil As TPD.HeatingCoil = PreHeatCoil.Export(tpdSys, True)
            preHtgCoil.SetPosition(130, 100)
            'add use of pre heat coil
            tpdSys.AddDuct(junS1, 1, preHtgCoil, 1)
            tpdSys.AddDuct(preHtgCoil, 1, exch, 1)
        Else
            tpdSys.AddDuct(junS1, 1, exch, 1)
        End If
        'supp-coilOA
        tpdSys.AddDuct(exch, 1, optimiserOA, 1)
        'coilOA-coil
        tpdSys.AddDuct(optimiserOA, 1, htgCoil, 1)
        'coil- supp
        Dim duct6 As TPD.Duct = tpdSys.AddDuct(htgCoil, 1, suptpd, 1)
        'supp-dump
        Dim duct1 As TPD.Duct = tpdSys.AddDuct(suptpd, 1, junSDmp, 1)
        'dump - zn
        tpdSys.AddDuct(junSDmp, 1, junDmpZN, 1)
        'zn - mix back
        Dim duct7 As TPD.Duct = tpdSys.AddDuct(junDmpZN, 1, junS3, 1)
        'mix - coilOA
        tpdSys.AddDuct(junS3, 1, exch, 2)
        ' Air returning from the zone leaves junS3 along two ducts, into the second port of the
        ' exchanger and the second port of the optimiser. The exchanger's second side then
        ' discharges to junS2.
        tpdSys.AddDuct(junS3, 1, optimiserOA, 2)

        tpdSys.AddDuct(exch, 2, junS2, 1)
        ' Bends route the return duct to the right of the zone, down, and back left to the mixing
        ' junction.
        duct7.AddNode(710, 110)
        duct7.AddNode(710, 240)
        duct7.AddNode(270, 240)

        ' The coil temperature controller drives the heating coil and has both other controllers
        ' chained to it.
        Dim ctrlCoilTempA1 As TPD.ControlArc = ctrlCoilTemp.AddControlArc(htgCoil)
        Dim ctrlCoilTempA2 As TPD.ControlArc = ctrlCoilTemp.AddChainArc(ctrlDumpF)
        Dim ctrlDumpFA1 As TPD.ControlArc = ctrlCoilTemp.AddChainArc(ctrldampZN)
        ' ctrlDumpF senses duct1, the fan-to-damper duct, and ctrldampZN senses the zone component
        ' itself.
        Dim ctrlCoilTempS1 As TPD.SensorArc = ctrlDumpF.AddSensorArc(duct1)
        Dim ctrldampZNS1 As TPD.SensorArc = ctrldampZN.AddSensorArcToComponent(junDmpZN, 1)
        ctrlCoilTempA1.AddNode(390, 160)
        ctrlCoilTempA2.AddNode(390, 160)
        ctrlDumpFA1.AddNode(390, 180)
        ctrlCoilTempS1.AddNode(530, 160)
        ctrldampZNS1.AddNode(645, 180)
        ' ctrlCoilTemp gets only a control type. ctrlDumpF runs forward with gradient -1 between 0
        ' and 1 in a band of 1, against the supply air in duct1.
        ctrlCoilTemp.ControlType = TPD.tpdControlType.tpdCtlAscending
        ctrlDumpF.Band = 1
        ctrlDumpF.ControlType = TPD.tpdControlType.tpdCtlForward
        ctrlDumpF.Gradient = -1
        ctrlDumpF.Max = 1
        ctrlDumpF.Min = 0
        ctrlDumpF.SensorArc1 = ctrlCoilTempS1
        ctrlDumpF.SensorType = TPD.tpdSensorType.tpdSensor
        ctrlDumpF.Setpoint = Temperature_CfromF(105)
        ' Same forward range as ctrlDumpF, but this controller reads the zone's operating state
        ' with a nil-demand preset instead of a measured value.
        ctrldampZN.Band = 1
        ctrldampZN.ControlType = TPD.tpdControlType.tpdCtlForward
        ctrldampZN.Gradient = -1
        ctrldampZN.Max = 1
        ctrldampZN.Min = 0
        ctrldampZN.SensorArc1 = ctrldampZNS1
        ctrldampZN.SensorType = TPD.tpdSensorType.tpdSECOperatingState
        ctrldampZN.SensorPresetType = TPD.tpdSensorPresetType.tpdNilDemand

        ' The minimum fresh air controller senses duct6, the coil-to-fan duct, and drives the
        ' optimiser. With Optimiser behaviour it acts as a minimum controller; otherwise it is a
        ' forward controller with Min and Max both 1, which pins its output at 1.
        Dim ctrlOAMIN As TPD.Controller = tpdSys.AddController
        ctrlOAMIN.SetPosition(390, 70)
        Dim ctrlOAMINA1 As TPD.ControlArc = ctrlOAMIN.AddControlArc(optimiserOA)
        ctrlOAMINA1.AddNode(290, 80)
        Dim ctrlOAMINS1 As TPD.SensorArc = ctrlOAMIN.AddSensorArc(duct6)
        ctrlOAMINS1.AddNode(425, 80)
        If Me.Optimiser.Behaviour = MixingBoxType.Optimiser Then
            ctrlOAMIN.ControlType = TPD.tpdControlType.tpdCtlMinimum
        Else
            ctrlOAMIN.ControlType = TPD.tpdControlType.tpdCtlForward
            ctrlOAMIN.Min = 1
            ctrlOAMIN.Max = 1
        End If
        ctrlOAMIN.Setpoint = 0
        ctrlOAMIN.SensorArc1 = ctrlOAMINS1

        Dim i As Integer
        ' Day types are numbered from 1, and each one is registered on all four controllers.
        For i = 1 To doc.EnergyCentre.GetCalendar.GetDayTypeCount
            Dim dayType As TPD.PlantDayType = doc.EnergyCentre.GetCalendar.GetDayType(i)
            ctrldampZN.AddDayType(dayType)
            ctrlDumpF.AddDayType(dayType)
            ctrlCoilTemp.AddDayType(dayType)
            ctrlOAMIN.AddDayType(dayType)
        Next

        ' The group template holds the damper and the zone plus the zone damper controller, and
        ' its multiplicity is set to the member count.
        Dim dampComps(1) As TPD.SystemComponent
        dampComps(0) = junSDmp
        dampComps(1) = junDmpZN
        Dim dampCtrls(0) As TPD.Controller
        dampCtrls(0) = ctrldampZN
        Dim dampGroup As TPD.ComponentGroup = tpdSys.AddGroup((dampComps), (dampCtrls))
        dampGroup.setMultiplicity((Members.Count))

        '*** Need to set control types/values***
        Dim mem As npoHeatingVentilationMember
        For Each mem In Members
            mem.Damper.Name = String.Format(rm.GetString("FMT_NameDamper"), mem.Zone.Name)

            ' Each member uses the group components at 2 + 2*i + 1 and 2 + 2*i + 2, where i is the
            ' member's list position: member 0 uses 3 and 4, and member 1 uses 5 and 6. Its damper
            ' and zone are exported onto those components, and zone heating onto the exported
            ' zone.
            Dim dmp As TPD.Damper = CType(mem.Damper.Export(dampGroup.GetComponent(2 + 2 * _
                                                                                    Members.IndexOf(mem) + 1), False), TPD.Damper)
            Dim zn As TPD.SystemZone = mem.Zone.Export(dampGroup.GetComponent(2 + 2 * _
                                                                                    Members.IndexOf(mem) + 2), False)
            Dim radZn As TPD.Radiator = CType(mem.ZoneHeating.Export(zn, True), TPD.Radiator)

            ' Damper capacity is set to the zone's floor area, taken from its load in this energy
            ' centre.
            dmp.Capacity = CType(mem.Zone.GetZoneLoad(CType(tpdSys.GetPlantRoom, TPD.PlantRoom).GetEnergyCentre), TPD.IZoneLoad).FloorArea
            tpdSys.Multiplicity = mem.Multiplicity

            ' For a sized member fan, both zone flow size values take that fan's SizingDeltaT.
            If mem.SupplyFan.FanType = FanType.Sized Then
                CType(zn.FlowRate, TPD.ISizedFlowVariable).SizeValue1 = mem.SupplyFan.SizingDeltaT
                CType(zn.FlowRate, TPD.ISizedFlowVariable).SizeValue2 = mem.SupplyFan.SizingDeltaT
            End If

        Next


        ' For the UKBRStudio client the export stops here, so the sized flow types below are never
        ' set.
        If LaunchClient = LaunchClientType.UKBRStudio Then Exit Sub

        ' The optimiser's design flow type follows the supply fan's FanType, not the optimiser's
        ' own FlowType, which only decides the minimum fresh air type.
        If Me.Optimiser.FlowType = FanType.Sized Then
            optimiserOA.MinFreshAirType = TPD.tpdFlowRateType.tpdSizedFreshAirFlowRate
        End If
        'Patch Sized flowtypes in Orion
        If Me.SupplyFan.FanType = FanType.Sized Then
            suptpd.DesignFlowType = TPD.tpdFlowRateType.tpdSizedFlowRate
            optimiserOA.DesignFlowType = TPD.tpdFlowRateType.tpdSizedFlowRate
        End If


    End Sub
    ''' <summary>
    ''' Creates an instance of the runtime class, so an npoSystem9 or npoSystem10 clones as itself
    ''' through its parameterless constructor, which takes no project groups. Zones are mapped
    ''' through the dictionary keyed by zone GUID, and groups by original group; a key missing from
    ''' either dictionary throws KeyNotFoundException.
    ''' </summary>
    Public Overrides Function Clone(ByVal zones As Dictionary(Of String, Zone), ByVal grps As Dictionary(Of BaseGroup, BaseGroup), _
                                    ByVal dcs As Dictionary(Of DesignCondition, DesignCondition)) As HVACSystem


        Dim myClone As npoHeatingVentilation = CType(Activator.CreateInstance(Me.GetType), npoHeatingVentilation)
        myClone.Description = Description

        myClone.Multiplicity = Me.Multiplicity
        myClone.Name = Name
        myClone.GUID = GUID
        myClone.ExcludeFromExport = ExcludeFromExport
        Dim newZones As New Collection(Of Zone)
        Dim myZone As Zone
        For Each myZone In Me.Zones
            newZones.Add(zones(myZone.GUID))

        Next
        ' The groups are set before Zones so that SetupMember, run by the Zones setter, hands the
        ' clone's groups to the new members.
        If heatFuelField IsNot Nothing Then myClone.SetHeatFuel(CType(grps(heatFuelField), FuelGroup))
        If heatElecField IsNot Nothing Then myClone.SetHeatElec(CType(grps(heatElecField), ElecGroup))
        ' Assigning Zones builds the clone's members through the Zones setter, which sets them up
        ' with the defaults; the components copied after it keep this system's values.
        myClone.Zones = newZones
        myClone.Exchanger = Exchanger.Clone(myClone, Nothing, dcs, grps)
        myClone.HeatingCoil = HeatingCoil.Clone(myClone, Nothing, dcs, grps)
        myClone.Optimiser = Optimiser.Clone(myClone, Nothing, dcs, grps)
        myClone.PreHeatCoil = PreHeatCoil.Clone(myClone, Nothing, dcs, grps)
        myClone.SupplyFan = SupplyFan.Clone(myClone, Nothing, dcs, grps)
        ' InitComponents must come after the replacements so that the Components list holds the
        ' cloned objects rather than those made by the constructor.
        myClone.InitComponents()

        For Each _mem As npoHeatingVentilationMember In myClone.Members
            ' Each new member is matched back to the original member by its zone GUID, and takes
            ' clones of its damper and zone heating.
            Dim mem As npoHeatingVentilationMember = CType(Me.FindMemberByGUID(_mem.Zone.GUID), npoHeatingVentilationMember)
            _mem.Description = mem.Description
            _mem.Damper = CType(mem.Damper.Clone(myClone, Nothing, dcs, grps), compDamper)
            _mem.ZoneHeating = CType(mem.ZoneHeating.Clone(myClone, Nothing, dcs, grps), compZoneHeating)
            _mem.InitComponents()
            ' Reading ZoneHeating gives direct electric the current project's group, which is
            ' still this one's, so the clone's own group goes back on.
            If heatElecField IsNot Nothing Then _mem.ZoneHeating.Group = myClone.HeatElec
            _mem.HeatingCoil.ParentObject = myClone
            _mem.Zone.System = myClone
        Next

        ' Regulation data is copied only when the original has it.
        If Not RegsObject Is Nothing Then
            myClone.RegsObject = RegsObject.Clone
        End If

        Return myClone
    End Function
    ''' <summary>
    ''' The occupancy schedule drives the optimiser only when it behaves as an optimiser; otherwise
    ''' any schedule on it is removed. The schedule mode is set in both cases, and the supply fan
    ''' always takes the schedule.
    ''' </summary>
    Public Overrides Sub ApplyOccupancySchedule(ByVal sched As TPD.PlantSchedule)
        If Optimiser.Behaviour = MixingBoxType.Optimiser Then
            Optimiser.TPDObject.SetSchedule(sched)
        Else
            Optimiser.TPDObject.RemoveSchedule()
        End If
        Optimiser.TPDObject.ScheduleMode = TPD.tpdOptimiserScheduleMode.tpdOptiScheduleBCTTopUp


        SupplyFan.TPDObject.SetSchedule(sched)
    End Sub
    ''' <summary>
    ''' This system keeps no transferable properties: update stores an empty store and apply
    ''' discards it.
    ''' </summary>
    Public Overrides Sub UpdatePropertyTransferStore()
        PropertyTransferStore = New PropertyTransferStore
    End Sub

    Public Overrides Sub ApplyPropertyTransferStore()
        PropertyTransferStore = Nothing
    End Sub

    ''' <summary>
    ''' Used as callbacks by SerialiseIndex and by Clone to set a group directly, without the
    ''' constructor's sharing search.
    ''' </summary>
    Public Sub SetHeatFuel(ByVal y As FuelGroup)
        heatFuelField = y
    End Sub
    Public Sub SetHeatElec(ByVal y As ElecGroup)
        heatElecField = y
    End Sub

    ''' <summary>
    ''' If the pre-heat coil was never created, one is made and the component list rebuilt before
    ''' the base serialises it.
    ''' </summary>
    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        If PreHeatCoilField Is Nothing Then
            PreHeatCoilField = New compPreHeat
            InitComponents()
        End If
        MyBase.Serialise(node)
        ' Groups are written as references into the project's plant room lists, and on read they
        ' are resolved back to fields through the setter callbacks.
        node.SerialiseIndex(Of FuelGroup)("heatFuel", TheProject.Plantroom.FuelGroups, heatFuelField, AddressOf SetHeatFuel)
        node.SerialiseIndex(Of ElecGroup)("heatElec", TheProject.Plantroom.ElectricGroups, heatElecField, AddressOf SetHeatElec)

        node.Serialise(Of compExchanger)("Exchanger", ExchangerField)
        node.Serialise(Of compFan)("SupplyFan", SupplyFanField)
        node.Serialise(Of compHeatCoil)("HeatingCoil", HeatingCoilField)
        node.Serialise(Of compPreHeat)("PreHeatCoil", PreHeatCoilField)
        node.Serialise(Of compOptimiser)("Optimiser", OptimiserField)
        ' After a read, the fields hold newly read component objects, so the Components list and
        ' names are rebuilt from them.
        If node.Type = XmlWrapper.WRType.Read Then
            InitComponents()
        End If
    End Sub

    ''' <summary>
    ''' Called when the system changes type. It removes the shared heat group from the plant room
    ''' only when no other system still uses that kind of group. Switching to type 6 or 8 always
    ''' keeps the electric group, because those types share it in the constructor.
    ''' </summary>
    Public Overrides Sub ClearSystem(ByVal newType As tpdxEnums.SystemType)
        Dim isLast As Boolean = True
        If Type = SystemType.sysBaseline9 Then
            'Get shared fuel group if it exists
            For Each hSys As HVACSystem In TheProject.Systems
                If Not hSys Is Me And hSys.Type = SystemType.sysBaseline9 Then
                    'Found one - let's share it
                    isLast = False
                    Exit For
                End If
            Next
            If isLast Then
                'This is the only sys9 remove the 'common fuel group'
                TheProject.Plantroom.FuelGroups.Remove(heatFuelField)
            End If
        Else
            'Get shared electric group if it exists
            If newType = SystemType.sysBaseline6 Or newType = SystemType.sysBaseline8 Then
                'Don't need to do anything - way more efficient than a while loop
                isLast = False
            Else
                For Each hSys As HVACSystem In TheProject.Systems
                    If Not hSys Is Me And (hSys.Type = SystemType.sysBaseline6 Or hSys.Type = SystemType.sysBaseline8 Or hSys.Type = SystemType.sysBaseline10) Then
                        'Found one - Let's share it
                        isLast = False
                        Exit For
                    End If
                Next
            End If
            If isLast Then
                'We'll remove the electric group
                TheProject.Plantroom.ElectricGroups.Remove(heatElecField)
            End If

        End If
    End Sub

End Class
''' <summary>
''' Baseline 9 variant; its Type sends the shared-group logic down the fuel branch and writes 9 to
''' the data store on export.
''' </summary>
Public Class npoSystem9
    Inherits npoHeatingVentilation
    Private rm As System.Resources.ResourceManager = My.Resources.ResourceManager
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal proj As Model)
        MyBase.New(proj)
    End Sub
    <OurCategory("LBL_System")> _
    <System.ComponentModel.Browsable(False)> _
    Public Overrides ReadOnly Property Type() As tpdxEnums.SystemType
        Get
            Return tpdxEnums.SystemType.sysBaseline9
        End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public Overrides ReadOnly Property TypeStr() As String
        Get
            ' Display name used in the exported TPD system name, ahead of the system's own Name.
            Return rm.GetString("LBL_ASHRAESys9FullName")
        End Get
    End Property
End Class
''' <summary>
''' Baseline 10 variant; its Type selects the electric group branch and the type 10 data store entry
''' on export.
''' </summary>
Public Class npoSystem10
    Inherits npoHeatingVentilation
    Private rm As System.Resources.ResourceManager = My.Resources.ResourceManager
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal proj As Model)
        MyBase.New(proj)
    End Sub
    <System.ComponentModel.Browsable(False)> _
    <OurCategory("LBL_System")> _
    Public Overrides ReadOnly Property Type() As tpdxEnums.SystemType
        Get
            Return tpdxEnums.SystemType.sysBaseline10
        End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public Overrides ReadOnly Property TypeStr() As String
        Get
            Return rm.GetString("LBL_ASHRAESys10FullName")
        End Get
    End Property
End Class
