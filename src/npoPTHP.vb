' Models a heat-pump HVAC system in which each zone gets its own member with fans, a heating coil,
' a cooling coil, an exchanger and a pre-heat coil, while every npoPTHP in the project shares one
' locked hcHeatPump circuit and its refrigerant group. The constructor finds or creates that
' shared circuit; the Zones setter and AddZone keep exactly one member per zone and pass each
' through SetupMember for fixed defaults. Export writes one TPD system per member with ducts,
' controllers and calendar day types. Clone and Serialise reattach the circuit through SetCirc,
' and ClearSystem drops the circuit only when no other sysBaseline2 system remains.
Imports EDControls

Public Class npoPTHP
    Inherits HVACSystem

    ''' <summary>
    ''' Shared circuit; set by the constructor, SetCirc or Serialise. It stays Nothing after the
    ''' parameterless constructor, and SetupMember throws if it is called before the circuit is set.
    ''' </summary>
    Dim circField As hcHeatPump = Nothing
    Dim rm As System.Resources.ResourceManager = My.Resources.ResourceManager

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Reuses the Circuit and refrigerant group of the first other npoPTHP in proj.Systems, so all
    ''' such systems feed one plant circuit; a new circuit is built only when none exists.
    ''' </summary>
    Public Sub New(ByVal proj As Model)
        MyBase.New()
        Dim create As Boolean = True
        Dim refGrp As RefGroup = Nothing
        For Each sys As HVACSystem In proj.Systems
            ' GetType Is GetType(npoPTHP) matches the exact type only, so subclasses of npoPTHP
            ' are not treated as sharers.
            If Not sys Is Me And sys.GetType Is GetType(npoPTHP) Then
                create = False
                Dim pthp = DirectCast(sys, npoPTHP)
                circField = pthp.Circuit
                refGrp = circField.RefrigerantGroup
                Exit For
            End If
        Next
        ' First system in the project: a new locked circuit is added to the plantroom, with sizing
        ' fractions 1.15 and 1.25 matching the coil fractions SetupMember gives every member.
        If create Then
            refGrp = New RefGroup()
            circField = New hcHeatPump(refGrp)
            circField.Locked = True
            proj.Plantroom.Circuits.Add(circField)
            circField.HeatPump.CoolingSizeFraction = 1.15
            circField.HeatPump.HeatingSizeFraction = 1.25
        End If
    End Sub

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

    ''' <summary>
    ''' sysBaseline2 is also the value ClearSystem looks for on other systems before it removes the
    ''' shared circuit.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    <OurCategoryAttribute("LBL_System")> _
    Public Overrides ReadOnly Property Type() As tpdxEnums.SystemType
        Get
            Return tpdxEnums.SystemType.sysBaseline2
        End Get
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Overrides ReadOnly Property TypeStr() As String
        Get
            Return rm.GetString("LBL_ASHRAESys2FullName")
        End Get
    End Property

    ''' <summary>
    ''' Setting Zones rebuilds the member list and then reruns SetupMember on every member, old ones
    ''' included, so per-member edits to size fractions, DeltaT, exchanger efficiencies and
    ''' optimiser behaviour are overwritten on each assignment.
    ''' </summary>
    Public Overrides Property Zones() As System.Collections.ObjectModel.Collection(Of Zone)
        Get
            Return ZonesField
        End Get
        Set(ByVal value As System.Collections.ObjectModel.Collection(Of Zone))
            MyBase.Zones = value

            Dim i As Integer
            Dim j As Integer
            Dim zn As Zone

            ' Runs backwards because Remove shifts later items down; for example, with zones {A,B}
            ' and members for A and C, only C's member is removed.
            For i = Me.Members.Count - 1 To 0 Step -1
                Dim oldMem As npoPTHPMember = Members(i)
                If Not Zones.Contains(oldMem.Zone) Then
                    Members.Remove(oldMem)
                End If
            Next

            Dim fnd As Boolean

            ' Because this loop runs backwards, new members are appended in reverse zone order:
            ' zones {A,B,C} with no members give members C, B, A.
            For i = Zones.Count - 1 To 0 Step -1
                zn = Zones(i)
                zn.System = Me
                fnd = False
                For j = 0 To Members.Count - 1
                    If Members(j).Zone Is zn Then
                        fnd = True
                        Exit For
                    End If
                Next
                If Not fnd Then
                    Dim member As New npoPTHPMember(Me, False)
                    member.Zone = zn
                    Me.Members.Add(member)
                End If
            Next

            Dim mem As npoPTHPMember
            For Each m As HVACSystemMember In Members
                mem = DirectCast(m, npoPTHPMember)
                SetupMember(mem)
            Next
        End Set
    End Property

    ''' <summary>
    ''' Adding a zone that is already present does nothing. Otherwise a new member copies cloned
    ''' components from the first existing member, so zones added later match the first one. If
    ''' there are no members yet, the new member keeps its own default components. Either way it
    ''' then gets the SetupMember defaults.
    ''' </summary>
    Public Overrides Sub AddZone(ByVal _zone As Zone)
        If Zones.Contains(_zone) Then Return
        Zones.Add(_zone)
        _zone.System = Me
        Dim fnd As Boolean = False
        For i As Integer = 0 To Me.Members.Count - 1
            If Members(i).Zone Is _zone Then
                fnd = True
                Exit For
            End If
        Next
        If Not fnd Then
            Dim nm As New npoPTHPMember(Me, False)
            nm.Zone = _zone

            If Members.Count > 0 Then
                Dim npm = DirectCast(Me.Members.First, npoPTHPMember)
                nm.Description = nm.Description
                nm.ExtractFan = DirectCast(npm.ExtractFan.Clone(Me, Nothing, Nothing, Nothing), compFan)
                nm.FreshAirFan = DirectCast(npm.FreshAirFan.Clone(Me, Nothing, Nothing, Nothing), compFan)
                nm.HeatingCoil = DirectCast(npm.HeatingCoil.Clone(Me, Nothing, Nothing, Nothing), compHeatCoil)
                nm.CoolingCoil = DirectCast(npm.CoolingCoil.Clone(Me, Nothing, Nothing, Nothing), compCoolCoil)
                nm.Exchanger = DirectCast(npm.Exchanger.Clone(Me, Nothing, Nothing, Nothing), compExchanger)
                nm.PreHeatCoil = DirectCast(npm.PreHeatCoil.Clone(Me, Nothing, Nothing, Nothing), compPreHeat)

                ' Groups are reassigned by reference after cloning because Clone received no group
                ' map here, so the new member shares the first member's electrical, heating and
                ' cooling groups.
                If Not npm.ExtractFan.ElecGroup Is Nothing Then nm.ExtractFan.ElecGroup = npm.ExtractFan.ElecGroup
                If Not npm.FreshAirFan.ElecGroup Is Nothing Then nm.FreshAirFan.ElecGroup = npm.FreshAirFan.ElecGroup
                If Not npm.HeatingCoil.HeatingGroup Is Nothing Then nm.HeatingCoil.HeatingGroup = npm.HeatingCoil.HeatingGroup
                If Not npm.CoolingCoil.CoolGroup Is Nothing Then nm.CoolingCoil.CoolGroup = npm.CoolingCoil.CoolGroup
                If Not npm.PreHeatCoil.HeatingGroup Is Nothing Then nm.PreHeatCoil.HeatingGroup = npm.PreHeatCoil.HeatingGroup

                ' Runs only after all six components and their groups are in place; ParentObject
                ' and the zone's System are set afterwards.
                nm.InitComponents()

                nm.HeatingCoil.ParentObject = Me
                nm.CoolingCoil.ParentObject = Me
                nm.Zone.System = Me
            End If

            Members.Add(nm)
            SetupMember(nm)
        End If
    End Sub

    ''' <summary>
    ''' Ties every coil to the shared circuit's refrigerant group and applies fixed sizing:
    ''' fractions 1.15 and 1.25, a 20-degree DeltaT converted by DeltaT_CfromF, a 50% sensible and
    ''' latent exchanger, and mixing-box behaviour.
    ''' </summary>
    Private Sub SetupMember(ByVal _mem As npoPTHPMember)
        _mem.CoolingCoil.RefrigerantGroup = circField.RefrigerantGroup
        _mem.HeatingCoil.RefrigerantGroup = circField.RefrigerantGroup
        _mem.PreHeatCoil.RefrigerantGroup = circField.RefrigerantGroup

        _mem.CoolingCoil.SizeFraction = 1.15
        _mem.HeatingCoil.SizeFraction = 1.25

        ' Export reuses these DeltaT values for the off-coil limits and, when fans are sized, for
        ' the zone flow sizing.
        _mem.CoolingCoil.DeltaT = DeltaT_CfromF(20)
        _mem.HeatingCoil.DeltaT = DeltaT_CfromF(20)

        _mem.Exchanger.SensibleEfficiency = 0.5
        _mem.Exchanger.LatentEfficiency = 0.5
        _mem.Exchanger.EnthLatentExchange = True

        ' Export reads this value: MixingBox yields a proportional optimiser controller pinned at
        ' 1.
        _mem.Optimiser.Behaviour = MixingBoxType.MixingBox
    End Sub

    ''' <summary>
    ''' Any other system whose Type is sysBaseline2 keeps the shared refrigerant group and circuit
    ''' alive; only the last one removes them from the plantroom.
    ''' </summary>
    Public Overrides Sub ClearSystem(ByVal newType As SystemType)
        Dim remGrp As Boolean = True
        For Each sys As HVACSystem In theProject.Systems
            If Not sys Is Me And sys.Type = SystemType.sysBaseline2 Then
                remGrp = False
                Exit For
            End If
        Next
        If remGrp Then
            theProject.Plantroom.RefrigerantGroups.Remove(circField.RefrigerantGroup)
            theProject.Plantroom.Circuits.Remove(circField)
        End If
    End Sub

    ''' <summary>
    ''' Writes one TPD system per member. The air path runs junction 1, optional pre-heat, exchanger
    ''' port 1, optimiser, cooling coil, heating coil, fresh-air fan, zone, extract fan, then
    ''' junction 3. From junction 3 the return air splits to exchanger port 2, which exhausts to
    ''' junction 2, and to optimiser port 2.
    ''' </summary>
    Public Overrides Sub Export(ByVal doc As TPD.TPDDoc, ByVal plant As TPD.PlantRoom)
        For Each smem As HVACSystemMember In Members
            Dim mem As npoPTHPMember = DirectCast(smem, npoPTHPMember)

            ' Changes the member itself before export: extract flow and maximum fresh air both
            ' follow the fresh-air fan flow.
            mem.ExtractFan.FlowRate = mem.FreshAirFan.FlowRate
            mem.Optimiser.MaxFreshAir = mem.FreshAirFan.FlowRate

            Dim sys = plant.AddSystem
            mem.GUID = sys.GUID
            sys.Multiplicity = mem.Multiplicity
            ' Tags the exported system as ASHRAE type 2 in the energy-centre data store, keyed by
            ' the system GUID.
            sys.GetPlantRoom.GetEnergyCentre.DataStore.SetInt("AshraeSystemType" & sys.GUID, 2)
            sys.Name = Me.TypeStr & " - " & mem.Zone.Name

            Dim jnct1 = sys.AddJunction
            Dim jnct2 = sys.AddJunction

            Dim opt = mem.Optimiser.Export(sys, True)
            Dim jnct3 = sys.AddJunction()

            Dim coil = mem.HeatingCoil.ExportDXHeatingCoil(sys, True)
            Dim cool = mem.CoolingCoil.ExportDXCoolingCoil(sys, True)

            Dim heat = mem.Exchanger.Export(sys, True)
            Dim ffan = mem.FreshAirFan.Export(sys, True)
            Dim efan = mem.ExtractFan.Export(sys, True)

            Dim sysZone = mem.Zone.Export(sys, True)

            ' If LowerLimit is 20 and heating DeltaT is 10, the heating coil may supply at most
            ' 30; if UpperLimit is 24 and cooling DeltaT is 10, the cooling coil supplies at least
            ' 14.
            coil.MaximumOffcoil.Value = mem.Zone.LowerLimit + mem.HeatingCoil.DeltaT
            cool.MinimumOffcoil.Value = mem.Zone.UpperLimit - mem.CoolingCoil.DeltaT

            ' set up controllers
            Dim cntl_h = sys.AddController
            Dim cntl_c = sys.AddController
            Dim cntl_f = sys.AddController

            ' The coordinates only lay out the schematic and do not affect the air path set up by
            ' the ducts.
            jnct1.SetPosition(100, 110)
            jnct2.SetPosition(100, 190)

            opt.SetPosition(260, 100)
            jnct3.SetPosition(260, 200)

            coil.SetPosition(380, 100)
            cool.SetPosition(330, 100)
            heat.SetPosition(160, 100)
            ffan.SetPosition(450, 100)
            efan.SetPosition(400, 240)
            sysZone.SetPosition(630, 80)
            cntl_h.SetPosition(590, 170)
            cntl_c.SetPosition(590, 210)
            cntl_f.SetPosition(350, 40)

            efan.SetDirection(TPD.tpdDirection.tpdDirLeft)
            jnct2.SetDirection(TPD.tpdDirection.tpdDirLeft)
            jnct3.SetDirection(TPD.tpdDirection.tpdDirUp)

            ' pre-heat coil if required
            If mem.PreHeatCoil.Enabled Then
                Dim preheat = mem.PreHeatCoil.ExportDXHeatingCoil(sys, True)
                preheat.SetPosition(130, 100)
                sys.AddDuct(jnct1, 1, preheat, 1)
                sys.AddDuct(preheat, 1, heat, 1)
            Else
                sys.AddDuct(jnct1, 1, heat, 1)
            End If
            sys.AddDuct(heat, 1, opt, 1)
            sys.AddDuct(opt, 1, cool, 1)
            sys.AddDuct(cool, 1, coil, 1)
            Dim dhc = sys.AddDuct(coil, 1, ffan, 1)
            Dim dhf = sys.AddDuct(ffan, 1, sysZone, 1)
            Dim defx = sys.AddDuct(sysZone, 1, efan, 1)
            ' AddNode calls only add bend points so that the return duct and the controller arcs
            ' route around the components.
            sys.AddDuct(efan, 1, jnct3, 1).AddNode(270, 250)
            sys.AddDuct(jnct3, 1, heat, 2)
            sys.AddDuct(jnct3, 1, opt, 2)
            sys.AddDuct(heat, 2, jnct2, 1)
            defx.AddNode(730, 110)
            defx.AddNode(730, 260)

            ' The fresh-air controller drives the exchanger, the cooling controller drives the
            ' cooling coil, and the heating controller drives the heating coil through control
            ' port 1.
            Dim ctha = cntl_f.AddControlArc(heat)
            Dim cthc = cntl_c.AddControlArc(cool)
            Dim cthh = cntl_h.AddControlArc(coil)

            cthh.ControlPort = 1

            ' sensors
            Dim sfa = cntl_f.AddSensorArc(dhc)

            Dim shh = cntl_h.AddSensorArcToComponent(sysZone, 1)
            Dim shc = cntl_c.AddSensorArcToComponent(sysZone, 1)

            ctha.AddNode(180, 50)
            sfa.AddNode(430, 50)
            cthh.AddNode(400, 180)
            shh.AddNode(645, 180)
            cthc.AddNode(340, 220)
            shc.AddNode(645, 220)

            ' Both coil controllers are proportional on a zone sensor with band 0.5 and output 0
            ' to 1. The heating gradient is -1, so heating output rises as the sensed value falls,
            ' while cooling output rises as it climbs.
            cntl_c.Band = 0.5
            cntl_c.ControlType = TPD.tpdControlType.tpdControlTypeProportional
            cntl_c.Gradient = 1
            cntl_c.Max = 1
            cntl_c.Min = 0
            cntl_c.SensorArc1 = shc
            cntl_c.SensorType = TPD.tpdSensorType.tpdSensorPreset
            cntl_c.SensorPresetType = TPD.tpdSensorPresetType.tpdSensorPresetHeatingBoil

            cntl_h.Band = 0.5
            cntl_h.ControlType = TPD.tpdControlType.tpdControlTypeProportional
            cntl_h.Gradient = -1
            cntl_h.Max = 1
            cntl_h.Min = 0
            cntl_h.SensorArc1 = shh
            cntl_h.SensorType = TPD.tpdSensorType.tpdSensorPreset
            cntl_h.SensorPresetType = TPD.tpdSensorPresetType.tpdSensorPresetHeatingDalk

            ' The fresh-air controller is of null type with setpoint 0, so it does not modulate
            ' the exchanger by proportional control.
            cntl_f.ControlType = TPD.tpdControlType.tpdControlTypeNull
            cntl_f.Setpoint = 0
            cntl_f.SensorArc1 = sfa

            ' optimiser control
            Dim cntl_o = sys.AddController
            cntl_o.SetPosition(350, 70)
            Dim ctlo = cntl_o.AddControlArc(opt)
            ctlo.AddNode(290, 80)
            Dim slo = cntl_o.AddSensorArc(dhc)
            slo.AddNode(430, 80)
            ' With MixingBox behaviour, which SetupMember sets, Min and Max are both 1, so the
            ' optimiser output stays at 1 whatever the sensor reads.
            If mem.Optimiser.Behaviour = MixingBoxType.Optimiser Then
                cntl_o.ControlType = TPD.tpdControlType.tpdControlTypeNull
            Else
                cntl_o.ControlType = TPD.tpdControlType.tpdControlTypeProportional
                cntl_o.Min = 1
                cntl_o.Max = 1
            End If
            cntl_o.Setpoint = 0
            cntl_o.SensorArc1 = slo

            ' Day types are indexed from 1 to GetDayTypeCount inclusive, and every controller
            ' receives every day type.
            For dt As Integer = 1 To doc.EnergyCentre.GetCalendar.GetDayTypeCount
                Dim dayType = doc.EnergyCentre.GetCalendar.GetDayType(dt)
                cntl_h.AddDayType(dayType)
                cntl_c.AddDayType(dayType)
                cntl_f.AddDayType(dayType)
                cntl_o.AddDayType(dayType)
            Next

            ' Flow-sizing settings are skipped entirely when launched from UKBRStudio.
            If Not launchClient = LaunchClientType.UKBRStudio Then
                If mem.Optimiser.FlowType = FanType.Sized Then
                    opt.MinFreshAirType = TPD.tpdFlowRateType.tpdFlowRateTypeSizingFreshAir
                End If
                If mem.FreshAirFan.FanType = FanType.Sized Then
                    ' A sized fresh-air fan makes the zone flow size from the heating and cooling
                    ' DeltaT, and the fans and optimiser then take their design flow from that
                    ' sizing.
                    sysZone.FlowRate.SizeValue1 = mem.HeatingCoil.DeltaT
                    sysZone.FlowRate.SizeValue2 = mem.CoolingCoil.DeltaT

                    ffan.DesignFlowType = TPD.tpdFlowRateType.tpdFlowRateTypeSizing
                    efan.DesignFlowType = TPD.tpdFlowRateType.tpdFlowRateTypeSizing
                    opt.DesignFlowType = TPD.tpdFlowRateType.tpdFlowRateTypeSizing
                End If
            End If

        Next

    End Sub

    ''' <summary>
    ''' Clone needs zoneDict keyed by zone GUID and grps mapping the original refrigerant group to
    ''' its copy; a missing key throws KeyNotFoundException.
    ''' </summary>
    Public Overrides Function Clone(ByVal zoneDict As Dictionary(Of String, Zone), ByVal grps As Dictionary(Of BaseGroup, BaseGroup), ByVal dcs As Dictionary(Of DesignCondition, DesignCondition)) As HVACSystem
        Dim sys As New npoPTHP
        sys.Description = Description
        sys.Multiplicity = Multiplicity
        sys.Name = Name
        sys.GUID = GUID
        sys.ExcludeFromExport = ExcludeFromExport

        Dim _zones As New System.Collections.ObjectModel.Collection(Of Zone)
        For Each zn As Zone In Zones
            _zones.Add(zoneDict(zn.GUID))
        Next
        ' Must come before the Zones assignment below, because that setter calls SetupMember,
        ' which reads the circuit.
        sys.SetCirc(CType(grps(circField.RefrigerantGroup).Circuit, hcHeatPump))
        sys.Zones = _zones

        ' Each new member finds its source member by the zone GUID. The cloned components then
        ' overwrite the SetupMember defaults, so the copy keeps the source's settings, with groups
        ' and design conditions remapped through grps and dcs.
        For Each smem As HVACSystemMember In sys.Members
            Dim mem = DirectCast(smem, npoPTHPMember)
            Dim mymem = DirectCast(FindMemberByGUID(mem.Zone.GUID), npoPTHPMember)
            mem.Description = mymem.Description

            mem.ExtractFan = DirectCast(mymem.ExtractFan.Clone(sys, Nothing, dcs, grps), compFan)
            mem.FreshAirFan = DirectCast(mymem.FreshAirFan.Clone(sys, Nothing, dcs, grps), compFan)
            mem.HeatingCoil = DirectCast(mymem.HeatingCoil.Clone(sys, Nothing, dcs, grps), compHeatCoil)
            mem.CoolingCoil = DirectCast(mymem.CoolingCoil.Clone(sys, Nothing, dcs, grps), compCoolCoil)
            mem.Exchanger = DirectCast(mymem.Exchanger.Clone(sys, Nothing, dcs, grps), compExchanger)
            mem.PreHeatCoil = DirectCast(mymem.PreHeatCoil.Clone(sys, Nothing, dcs, grps), compPreHeat)

            mem.InitComponents()

            mem.HeatingCoil.ParentObject = sys
            mem.CoolingCoil.ParentObject = sys
            mem.Zone.System = sys
        Next

        If Not RegsObject Is Nothing Then sys.RegsObject = RegsObject.Clone()

        Return sys
    End Function

    ''' <summary>
    ''' Records an empty store; ApplyPropertyTransferStore simply discards it, so no properties
    ''' carry over for this system.
    ''' </summary>
    Public Overrides Sub UpdatePropertyTransferStore()
        Me.PropertyTransferStore = New PropertyTransferStore()
    End Sub

    Public Overrides Sub ApplyPropertyTransferStore()
        Me.PropertyTransferStore = Nothing
    End Sub

    ''' <summary>
    ''' Only swaps the circuit reference; members keep whatever refrigerant group SetupMember
    ''' assigned earlier.
    ''' </summary>
    Public Sub SetCirc(ByVal y As hcHeatPump)
        circField = y
    End Sub

    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        MyBase.Serialise(node)

        ' The circuit is stored as its index in the plantroom's Circuits; on reading, SetCirc
        ' receives the circuit found at that index.
        node.SerialiseIndex(Of BaseCircuit)("circ", theProject.Plantroom.Circuits, circField, AddressOf SetCirc)

        ' Only when reading, after the base data and the circuit are restored, InitComponents is
        ' called on the loaded system.
        If node.Type = XmlWrapper.WRType.Read Then InitComponents()

    End Sub

End Class
