' Models an HVAC system type that gives each zone its own packaged unit with DX heating, cooling
' and optional pre-heat coils. Every system of this exact type in the model shares one heat pump
' circuit and its refrigerant group. The constructor either reuses that circuit from a sibling
' system or creates and registers it, and SetupMember then binds each member's coils to the
' circuit's refrigerant group and applies fixed sizing and control values. Zones and AddZone keep
' one member per zone. Clone rebuilds members against remapped zones, groups and design
' conditions. Export writes one TPD system per member with a fixed component, duct and controller
' layout.
Imports System.Xml.Serialization
Imports TPDx.tpdxEnums
Imports TPDx.tpdxMisc
Imports TPDx.tpdxEnumConversion
Imports TPDx.tpdxDefaults
Imports TPDx.XmlWrapper.WRType
Imports TPDx.XmlWrapper


Public Class npoPSZHP
    Inherits HVACSystem

    ''' <summary>
    ''' The heat pump circuit shared by all systems of this type. The constructor, SetCirc or
    ''' Serialise sets it, and SetupMember and ClearSystem need it to be non-null.
    ''' </summary>
    Private circField As hcHeatPump = Nothing
    Private rm As Resources.ResourceManager = My.Resources.ResourceManager

    ''' <summary>
    ''' Leaves circField as Nothing, so Clone and deserialisation must supply the circuit through
    ''' SetCirc before members are set up.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal proj As Model)
        MyBase.New()

        ' The match uses the exact runtime type. The first sibling found supplies the circuit, and
        ' its refrigerant group is read straight from that circuit.
        Dim first As Boolean = True
        Dim grp As RefGroup = Nothing
        For Each s As HVACSystem In proj.Systems
            If s IsNot Me And s.GetType Is GetType(npoPSZHP) Then
                first = False
                Dim def As npoPSZHP = CType(s, npoPSZHP)
                circField = CType(def.Circuit, hcHeatPump)
                grp = circField.RefrigerantGroup
                Exit For
            End If
        Next

        ' Runs only when no sibling of this type exists. The new circuit is locked and added to
        ' the plantroom, and its heat pump gets the same 1.15 and 1.25 factors that SetupMember
        ' gives each member's coils.
        If first Then
            grp = New RefGroup
            circField = New hcHeatPump(grp)
            circField.Locked = True
            proj.Plantroom.Circuits.Add(circField)

            circField.HeatPump.CoolingSizeFraction = 1.15
            circField.HeatPump.HeatingSizeFraction = 1.25
        End If

    End Sub

    ''' <summary>
    ''' Exposes the shared circuit as a BaseCircuit; the constructor casts it back to hcHeatPump
    ''' when a later system of this type reuses it.
    ''' </summary>
    Public ReadOnly Property Circuit() As BaseCircuit
        Get
            Return circField
        End Get
    End Property

    Public Overrides ReadOnly Property IsAshrae() As Boolean
        Get
            Return True
        End Get
    End Property

    <System.ComponentModel.Browsable(False)> _
    <OurCategory("LBL_System")> _
    Public Overrides ReadOnly Property Type() As tpdxEnums.SystemType
        Get
            ' ClearSystem finds sibling systems by this value, while the constructor matches them
            ' by .NET type instead.
            Return SystemType.sysBaseline4
        End Get
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Overrides ReadOnly Property TypeStr() As String
        Get
            ' Export also uses this localised name as the prefix of each exported system name.
            Return rm.GetString("LBL_ASHRAESys4FullName")
        End Get
    End Property

    Public Overrides Property Zones() As System.Collections.ObjectModel.Collection(Of Zone)
        Get
            Return ZonesField
        End Get
        Set(ByVal value As System.Collections.ObjectModel.Collection(Of Zone))
            ' The base setter stores the new collection first. Members whose zone is no longer in
            ' it are then removed, walking backwards so that each removal does not shift the
            ' indices still to be visited.
            MyBase.Zones = value

            Dim mem As npoPSZHPMember

            For i As Integer = Me.Members.Count - 1 To 0 Step -1
                mem = CType(Me.Members(i), npoPSZHPMember)
                If Not Me.Zones.Contains(mem.Zone) Then
                    Me.Members.Remove(mem)
                End If
            Next

            Dim found As Boolean

            ' Each zone is pointed back at this system and gets a default member if it has none.
            ' Unlike AddZone, this path does not copy settings from an existing member.
            For i As Integer = Me.Zones.Count - 1 To 0 Step -1
                Dim zn As Zone = Me.Zones(i)
                zn.System = Me

                found = False
                For j As Integer = 0 To Me.Members.Count - 1
                    If Me.Members(j).Zone Is zn Then
                        found = True
                        Exit For
                    End If
                Next

                If Not found Then
                    Dim temp As New npoPSZHPMember(Me, False)
                    temp.Zone = zn
                    Me.Members.Add(temp)
                End If
            Next

            ' SetupMember runs on every member, old and new, so any member whose exchanger
            ' efficiencies or coil factors were changed is reset to the fixed values.
            For Each mi As npoPSZHPMember In Me.Members
                Call SetupMember(mi)
            Next
        End Set

    End Property

    Public Overrides Sub AddZone(ByVal _zone As Zone)

        ' A zone that is already present is ignored completely; its member is neither added again
        ' nor set up again.
        If Not Me.Zones.Contains(_zone) Then

            Me.Zones.Add(_zone)
            _zone.System = Me

            Dim found As Boolean = False
            For j As Integer = 0 To Me.Members.Count - 1
                If Me.Members(j).Zone Is _zone Then
                    found = True
                    Exit For
                End If
            Next

            If Not found Then
                Dim temp As New npoPSZHPMember(Me, False)
                temp.Zone = _zone

                ' If any member exists, the new member copies the first member's description and
                ' clones of its components, so a newly added zone starts like the first one. With
                ' no members it keeps the defaults from its constructor.
                If Me.Members.Count > 0 Then
                    ' Copy values from pre-existing system member to new one
                    Dim me0 As npoPSZHPMember = CType(Me.Members.First, npoPSZHPMember)
                    temp.Description = me0.Description

                    temp.ExtractFan = CType(me0.ExtractFan.Clone(Me, Nothing, Nothing, Nothing), compFan)
                    temp.FreshAirFan = CType(me0.FreshAirFan.Clone(Me, Nothing, Nothing, Nothing), compFan)
                    temp.HeatingCoil = CType(me0.HeatingCoil.Clone(Me, Nothing, Nothing, Nothing), compHeatCoil)
                    temp.CoolingCoil = CType(me0.CoolingCoil.Clone(Me, Nothing, Nothing, Nothing), compCoolCoil)
                    temp.Exchanger = CType(me0.Exchanger.Clone(Me, Nothing, Nothing, Nothing), compExchanger)
                    temp.PreHeatCoil = CType(me0.PreHeatCoil.Clone(Me, Nothing, Nothing, Nothing), compPreHeat)

                    ' Electrical and heating/cooling groups are copied from the first member only
                    ' when they are set, so the new member's components share those same group
                    ' objects.
                    If me0.ExtractFan.ElecGroup IsNot Nothing Then temp.ExtractFan.ElecGroup = me0.ExtractFan.ElecGroup
                    If me0.FreshAirFan.ElecGroup IsNot Nothing Then temp.FreshAirFan.ElecGroup = me0.FreshAirFan.ElecGroup
                    If me0.HeatingCoil.HeatingGroup IsNot Nothing Then temp.HeatingCoil.HeatingGroup = me0.HeatingCoil.HeatingGroup
                    If me0.CoolingCoil.CoolGroup IsNot Nothing Then temp.CoolingCoil.CoolGroup = me0.CoolingCoil.CoolGroup
                    If me0.PreHeatCoil.HeatingGroup IsNot Nothing Then temp.PreHeatCoil.HeatingGroup = me0.PreHeatCoil.HeatingGroup

                    ' Components are re-initialised after being replaced, and the coils' parent is
                    ' then set to this system.
                    temp.InitComponents()
                    temp.HeatingCoil.ParentObject = Me
                    temp.CoolingCoil.ParentObject = Me

                    temp.Zone.System = Me

                End If


                Me.Members.Add(temp)
                ' Called after the copy, so the fixed refrigerant group, size fractions, delta-Ts
                ' and exchanger values replace whatever was copied.
                Call SetupMember(temp)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Binds all three coils to the shared circuit's refrigerant group. A 20 °F design difference
    ''' converts to about 11.1 K (20 × 5/9), and the 70 °F high-limit shutoff converts to about 21.1
    ''' °C.
    ''' </summary>
    Private Sub SetupMember(ByVal _mem As npoPSZHPMember)
        _mem.CoolingCoil.RefrigerantGroup = circField.RefrigerantGroup
        _mem.HeatingCoil.RefrigerantGroup = circField.RefrigerantGroup
        _mem.PreHeatCoil.RefrigerantGroup = circField.RefrigerantGroup

        _mem.CoolingCoil.SizeFraction = 1.15
        _mem.HeatingCoil.SizeFraction = 1.25

        _mem.CoolingCoil.DeltaT = DeltaT_CfromF(20)
        _mem.HeatingCoil.DeltaT = DeltaT_CfromF(20)
        _mem.Exchanger.SensibleEfficiency = 0.5
        _mem.Exchanger.LatentEfficiency = 0.5
        _mem.Exchanger.EnthLatentExchange = True

        _mem.Optimiser.HighLimitShutoff = Temperature_CfromF(70)
    End Sub

    Public Overrides Sub ClearSystem(ByVal newType As tpdxEnums.SystemType)

        '' Check that this is the last system of this type
        Dim isLast As Boolean = True

        ' Looks for any other system whose Type is sysBaseline4. Only if none is found are the
        ' shared refrigerant group and circuit removed from the plantroom, so remaining siblings
        ' keep their circuit.
        For Each sys As HVACSystem In TheProject.Systems
            If sys IsNot Me And sys.Type = SystemType.sysBaseline4 Then
                isLast = False
                Exit For
            End If
        Next

        If isLast Then
            TheProject.Plantroom.RefrigerantGroups.Remove(circField.RefrigerantGroup)
            TheProject.Plantroom.Circuits.Remove(circField)
        End If

    End Sub


    Public Overrides Sub Export(ByVal doc As TPD.TPDDoc, ByVal plant As TPD.PlantRoom)

        For Each mem As npoPSZHPMember In Members

            ' Before export, the extract flow and the optimiser's maximum fresh air are both
            ' forced to the fresh air fan's flow rate.
            mem.ExtractFan.FlowRate = mem.FreshAirFan.FlowRate
            mem.Optimiser.MaxFreshAir = mem.FreshAirFan.FlowRate

            Dim sys As TPD.System = plant.AddSystem

            ' The member takes the GUID of the TPD system just created, which links the member to
            ' its exported system.
            mem.GUID = sys.GUID

            sys.Multiplicity = mem.Multiplicity

            '' Name all systems - Help out the poor engineers (doify for French)
            sys.GetPlantRoom().GetEnergyCentre().DataStore.SetInt("AshraeSystemType" & sys.GUID, 4)

            sys.Name = TypeStr & " - " & mem.Zone.Name

            Dim junc As TPD.Junction = sys.AddJunction
            Dim junc2 As TPD.Junction = sys.AddJunction
            Dim opt As TPD.Optimiser = CType(mem.Optimiser.Export(sys, True), TPD.Optimiser)

            Dim junc3 As TPD.Junction = sys.AddJunction

            Dim heat As TPD.DXCoil = CType(mem.HeatingCoil.ExportDXHeatingCoil(sys, True), TPD.DXCoil)

            Dim cool As TPD.DXCoil = CType(mem.CoolingCoil.ExportDXCoolingCoil(sys, True), TPD.DXCoil)

            Dim exch As TPD.Exchanger = CType(mem.Exchanger.Export(sys, True), TPD.Exchanger)

            Dim fanFA As TPD.Fan = CType(mem.FreshAirFan.Export(sys, True), TPD.Fan)

            Dim fanEx As TPD.Fan = CType(mem.ExtractFan.Export(sys, True), TPD.Fan)

            Dim zn As TPD.SystemZone = mem.Zone.Export(sys, True)

            ' Heating off-coil maximum is the zone lower limit plus the heating delta-T, and
            ' cooling off-coil minimum is the upper limit minus the cooling delta-T. For example,
            ' limits of 21 °C and 24 °C with 11.1 K give about 32.1 °C and 12.9 °C.
            heat.MaximumOffcoil.Value = mem.Zone.LowerLimit + mem.HeatingCoil.DeltaT
            cool.MinimumOffcoil.Value = mem.Zone.UpperLimit - mem.CoolingCoil.DeltaT

            Dim cont1 As TPD.Controller = sys.AddController
            Dim cont2 As TPD.Controller = sys.AddController
            Dim cont3 As TPD.Controller = sys.AddController

            ' These coordinates only place items in the drawing; they do not affect the
            ' simulation.
            junc.SetPosition(100, 110)
            junc2.SetPosition(100, 190)

            opt.SetPosition(260, 100)

            junc3.SetPosition(260, 200)

            heat.SetPosition(380, 100)
            cool.SetPosition(330, 100)
            exch.SetPosition(160, 100)
            fanFA.SetPosition(450, 100)
            fanEx.SetPosition(400, 240)
            zn.SetPosition(630, 80)
            cont1.SetPosition(590, 170)
            cont2.SetPosition(590, 210)
            cont3.SetPosition(390, 40)

            fanEx.SetDirection(TPD.tpdDirection.tpdLeft)
            junc2.SetDirection(TPD.tpdDirection.tpdLeft)
            junc3.SetDirection(TPD.tpdDirection.tpdRight)

            Dim duct1 As TPD.Duct

            ' An enabled pre-heat coil sits between the inlet junction and the exchanger. In both
            ' cases duct1 is the duct leaving the inlet junction, and cont6 later senses fresh air
            ' there.
            If mem.PreHeatCoil.Enabled Then
                Dim pre As TPD.DXCoil = CType(mem.PreHeatCoil.ExportDXHeatingCoil(sys, True), TPD.DXCoil)
                pre.SetPosition(130, 100)
                duct1 = sys.AddDuct(junc, 1, pre, 1)
                sys.AddDuct(pre, 1, exch, 1)
            Else
                duct1 = sys.AddDuct(junc, 1, exch, 1)
            End If

            ' Supply air runs exchanger, optimiser, cooling coil, heating coil, fresh air fan,
            ' zone. Extract air leaves the zone through the extract fan to junc3, which feeds
            ' exchanger port 2 and optimiser port 2, and exhaust leaves the exchanger through
            ' junc2.
            sys.AddDuct(exch, 1, opt, 1)
            sys.AddDuct(opt, 1, cool, 1)
            sys.AddDuct(cool, 1, heat, 1)
            Dim duct4 As TPD.Duct = sys.AddDuct(heat, 1, fanFA, 1)
            Dim duct5 As TPD.Duct = sys.AddDuct(fanFA, 1, zn, 1)
            Dim duct2 As TPD.Duct = sys.AddDuct(zn, 1, fanEx, 1)
            Dim duct6 As TPD.Duct = sys.AddDuct(fanEx, 1, junc3, 1)
            duct6.AddNode(270, 250)

            sys.AddDuct(junc3, 1, exch, 2)

            sys.AddDuct(junc3, 1, opt, 2)
            sys.AddDuct(exch, 2, junc2, 1)
            duct2.AddNode(730, 110)
            duct2.AddNode(730, 260)


            ' cont3 drives the exchanger from the air after the heating coil (duct4). cont1 and
            ' cont2 drive the heating and cooling coils from the zone sensor, with opposite
            ' gradients so that cooling output rises with zone temperature and heating output
            ' falls.
            Dim ct6 As TPD.ControlArc = cont3.AddControlArc(exch)
            Dim ct4 As TPD.ControlArc = cont2.AddControlArc(cool)
            Dim ct5 As TPD.ControlArc = cont1.AddControlArc(heat)
            ct5.ControlPort = 1
            Dim sensarc4 As TPD.SensorArc = cont3.AddSensorArc(duct4)
            Dim sensarc9 As TPD.SensorArc = cont1.AddSensorArcToComponent(zn, 1)

            Dim sensarc8 As TPD.SensorArc = cont2.AddSensorArcToComponent(zn, 1)
            ct6.AddNode(180, 50)
            sensarc4.AddNode(430, 50)
            ct5.AddNode(400, 180)
            sensarc9.AddNode(645, 180)
            ct4.AddNode(340, 220)
            sensarc8.AddNode(645, 220)
            cont2.Band = 0.5
            cont2.ControlType = 0
            cont2.Gradient = 1
            cont2.Max = 1
            cont2.Min = 0
            cont2.SensorArc1 = sensarc8
            cont2.SensorType = TPD.tpdSensorType.tpdSTZone
            cont2.SensorPresetType = TPD.tpdSensorPresetType.tpdInletMeas
            cont1.Band = 0.5
            cont1.ControlType = 0
            cont1.Gradient = -1
            cont1.Max = 1
            cont1.Min = 0
            cont1.SensorArc1 = sensarc9
            cont1.SensorType = TPD.tpdSensorType.tpdSTZone
            cont1.SensorPresetType = TPD.tpdSensorPresetType.tpdReturnMeas
            cont3.ControlType = TPD.tpdControlType.tpdCTPID
            cont3.Setpoint = 0
            cont3.SensorArc1 = sensarc4

            ' cont5 drives the optimiser, and cont6, cont8 and cont7 are chained into it on ports
            ' 0, 1 and 2. The result is combined by the cumulator control type set below.
            Dim cont5 As TPD.Controller = sys.AddController

            Dim cont6 As TPD.Controller = sys.AddController

            Dim cont7 As TPD.Controller = sys.AddController

            Dim cont8 As TPD.Controller = sys.AddController

            cont5.SetPosition(270, 60)

            cont6.SetPosition(200, 60)

            cont7.SetPosition(350, 60)

            cont8.SetPosition(300, 160)

            cont5.AddControlArc(opt)

            Dim ctc4 As TPD.ControlArc = cont5.AddChainArc(cont6)

            Dim ctc3 As TPD.ControlArc = cont5.AddChainArc(cont7)

            Dim ctc2 As TPD.ControlArc = cont5.AddChainArc(cont8)

            ctc4.AddNode(270, 70)

            ctc3.AddNode(270, 70)

            ctc2.AddNode(320, 80)

            Dim sensarc1 As TPD.SensorArc = cont7.AddSensorArc(duct4)

            Dim sensarc5 As TPD.SensorArc = cont6.AddSensorArc(duct1)

            sensarc1.AddNode(430, 70)

            sensarc5.AddNode(140, 70)

            cont5.ControlType = TPD.tpdControlType.tpdCTMercCumulator

            ctc4.ControlPort = 0

            ctc2.ControlPort = 1

            ctc3.ControlPort = 2

            cont6.ControlType = 0

            cont6.SensorType = TPD.tpdSensorType.tpdSTFresh

            ' cont6 compares the fresh air temperature in duct1 with the member's high-limit
            ' shutoff temperature, using a very narrow band.
            cont6.Setpoint = mem.Optimiser.HighLimitShutoff

            cont6.Band = 0.01

            cont6.Gradient = 1

            cont6.SensorArc1 = sensarc5

            ' For a mixing-box optimiser the controller minimum is raised to 1. Otherwise the
            ' setpoint and maximum are zeroed only when the shutoff holds the sentinel value
            ' -1000.
            If mem.Optimiser.Behaviour = MixingBoxType.MixingBox Then
                cont6.Min = 1
            Else
                If mem.Optimiser.HighLimitShutoff = -1000 Then
                    cont6.Setpoint = 0
                    cont6.Max = 0
                End If
            End If

            cont8.ControlType = TPD.tpdControlType.tpdCTPID

            cont8.Setpoint = 0

            cont8.SensorType = TPD.tpdSensorType.tpdSTFresh

            ' cont8 senses the extract air in duct6 after the extract fan.
            cont8.SensorArc1 = cont8.AddSensorArc(duct6)

            cont7.ControlType = TPD.tpdControlType.tpdCTPID
            cont7.Setpoint = 0

            cont7.SensorType = TPD.tpdSensorType.tpdSTFresh

            cont7.SensorArc1 = sensarc1

            Dim dt As TPD.PlantDayType
            ' The calendar's day types are indexed from 1, and each of the seven controllers is
            ' given every day type.
            For j As Integer = 1 To doc.EnergyCentre.GetCalendar().GetDayTypeCount()


                dt = doc.EnergyCentre.GetCalendar().GetDayType(j)
                cont1.AddDayType(dt)
                cont2.AddDayType(dt)
                cont3.AddDayType(dt)
                cont5.AddDayType(dt)
                cont6.AddDayType(dt)
                cont7.AddDayType(dt)
                cont8.AddDayType(dt)
            Next

            ' Sizing flags are applied only when the launch client is not UKBRStudio. When the
            ' fresh air fan is sized, the zone flow is sized from the two coil delta-Ts, and both
            ' fans and the optimiser are marked as sized.
            If LaunchClient <> LaunchClientType.UKBRStudio Then
                If mem.Optimiser.FlowType = FanType.Sized Then opt.MinFreshAirType = 3

                If mem.FreshAirFan.FanType = FanType.Sized Then

                    zn.FlowRate.SizeValue1 = mem.HeatingCoil.DeltaT
                    zn.FlowRate.SizeValue2 = mem.CoolingCoil.DeltaT

                    fanFA.DesignFlowType = TPD.tpdFlowRateType.tpdFRSized
                    fanEx.DesignFlowType = TPD.tpdFlowRateType.tpdFRSized
                    opt.DesignFlowType = TPD.tpdFlowRateType.tpdFRSized

                End If
            End If

        Next


    End Sub

    ''' <summary>
    ''' The parameterless constructor is used, so no circuit lookup or creation takes place. Each
    ''' zone is looked up in the zones map by GUID, and a GUID that is missing makes the Dictionary
    ''' lookup throw.
    ''' </summary>
    Public Overloads Overrides Function Clone(ByVal zones As System.Collections.Generic.Dictionary(Of String, Zone), ByVal grps As Dictionary(Of BaseGroup, BaseGroup), ByVal dcs As Dictionary(Of DesignCondition, DesignCondition)) As HVACSystem
        Dim newSystem As npoPSZHP = New npoPSZHP
        newSystem.Description = Me.Description
        newSystem.Multiplicity = Me.Multiplicity
        newSystem.Name = Me.Name
        newSystem.GUID = Me.GUID
        newSystem.ExcludeFromExport = Me.ExcludeFromExport

        Dim cloneZones As New System.Collections.ObjectModel.Collection(Of Zone)

        For Each z As Zone In Me.Zones
            cloneZones.Add(zones.Item(z.GUID))
        Next

        ' The circuit is found by mapping this system's refrigerant group through grps and taking
        ' that group's circuit. It has to be set before Zones, because the Zones setter runs
        ' SetupMember, which reads circField.
        newSystem.SetCirc(CType(grps(circField.RefrigerantGroup).Circuit, hcHeatPump))
        newSystem.Zones = cloneZones

        Dim toClone As npoPSZHPMember
        Dim cloneSource As npoPSZHPMember

        ' The Zones setter has already created one default member per zone. Each one now takes
        ' clones of the components from the source member that has the same zone GUID, passing dcs
        ' and grps so that those references are remapped.
        For Each memb As npoPSZHPMember In newSystem.Members
            toClone = memb
            cloneSource = CType(Me.FindMemberByGUID(toClone.Zone.GUID), npoPSZHPMember)

            toClone.Description = cloneSource.Description

            toClone.ExtractFan = CType(cloneSource.ExtractFan.Clone(newSystem, Nothing, dcs, grps), compFan)
            toClone.FreshAirFan = CType(cloneSource.FreshAirFan.Clone(newSystem, Nothing, dcs, grps), compFan)
            toClone.HeatingCoil = CType(cloneSource.HeatingCoil.Clone(newSystem, Nothing, dcs, grps), compHeatCoil)
            toClone.CoolingCoil = CType(cloneSource.CoolingCoil.Clone(newSystem, Nothing, dcs, grps), compCoolCoil)
            toClone.Exchanger = CType(cloneSource.Exchanger.Clone(newSystem, Nothing, dcs, grps), compExchanger)
            toClone.PreHeatCoil = CType(cloneSource.PreHeatCoil.Clone(newSystem, Nothing, dcs, grps), compPreHeat)

            toClone.InitComponents()
            toClone.HeatingCoil.ParentObject = newSystem
            toClone.CoolingCoil.ParentObject = newSystem

            toClone.Zone.System = newSystem
        Next

        If Me.RegsObject IsNot Nothing Then
            newSystem.RegsObject = Me.RegsObject.Clone()
        End If

        Return newSystem
    End Function

    ''' <summary>
    ''' The transfer store is simply replaced with an empty one; no system-specific properties are
    ''' stored or applied here.
    ''' </summary>
    Public Overrides Sub UpdatePropertyTransferStore()
        PropertyTransferStore = New PropertyTransferStore
    End Sub

    Public Overrides Sub ApplyPropertyTransferStore()
        PropertyTransferStore = Nothing
    End Sub
    ''' <summary>
    ''' Used as the setter callback by Serialise and called directly by Clone.
    ''' </summary>
    Public Sub SetCirc(ByVal y As hcHeatPump)
        circField = y
    End Sub
    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        MyBase.Serialise(node)

        ' SerialiseIndex is given the plantroom circuit list, circField and SetCirc, so the
        ' circuit is handled as a reference into that list instead of being written out in full.
        ' On read, components are re-initialised once the circuit is restored.
        node.SerialiseIndex(Of BaseCircuit)("circ", _
                                  TheProject.Plantroom.Circuits, circField, _
                                  AddressOf SetCirc)

        If node.Type = Read Then InitComponents()

    End Sub

End Class
