' Models a variable-air-volume air system: one set of plant components (preheat coil, heat
' exchanger, supply and extract fans, optimiser or mixing box, heating and cooling coils) serves
' all attached zones, and each zone has a member that holds at least its damper and radiator. The
' Zones setter and AddZone keep Members in step with Zones. InitComponents must run again whenever
' a component field is replaced, so that Components lists the current objects. Export adds the
' system to a TPD plant room, using a fan-signal layout for UKBR Studio and a pressure-controlled
' layout for other clients. Both layouts build ducts, then controllers, then a component group
' that holds one damper and one zone per member. Clone, the property-transfer methods and
' Serialise copy or persist the component set and then rebuild Components.
Imports TPDx.tpdxEnums
Imports TPDx.tpdxMisc

''' <summary>
''' A subclass can override Type to return sysBaseline5. The Zones setter and both export methods
''' then switch to npoPackVAVReheatMember members and a DX cooling coil. CloneInto lets such a
''' subclass reuse the copying logic with its own new instance.
''' </summary>
Public Class sysVAV
    Inherits HVACSystem

    ''' <summary>
    ''' Builds every component except the preheat coil, which the PreHeatCoil getter creates on
    ''' first read inside InitComponents. The supply fan gets SFP 1.2 and the extract fan 0.9.
    ''' Display names come from the resource manager rm.
    ''' </summary>
    Public Sub New()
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
        ' Because both fans are sized, the non-UKBR export paths give the fans and optimiser a
        ' design flow taken from attached zones, and ExportTraditional sizes member zone flows
        ' from the coil DeltaT values.
        FreshAirFanField.FanType = FanType.Sized
        ExtractFanField.FanType = FanType.Sized

        ' Must run last: it adds the fields just created to Components and creates the preheat
        ' coil through the PreHeatCoil getter.
        InitComponents()
    End Sub


#Region "properties"

#Region "Components"

    ''' <summary>
    ''' Returns sysVAV here, so the sysBaseline5 branches elsewhere run only in a subclass that
    ''' overrides this property. Browsable(False) keeps it out of a property grid.
    ''' </summary>
    <OurCategory("LBL_System")> _
    <System.ComponentModel.Browsable(False)> _
    Public Overrides ReadOnly Property Type() As tpdxEnums.SystemType
        Get
            Return tpdxEnums.SystemType.sysVAV
        End Get
    End Property

    ''' <summary>
    ''' Export builds the TPD system name from this label. It also compares the label with the
    ''' ASHRAE system 5 and 7 labels to decide whether to record an ASHRAE type number.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Overrides ReadOnly Property TypeStr() As String
        Get
            Return rm.GetString("LBL_VAV")
        End Get
    End Property

    ''' <summary>
    ''' Clears Components and refills it in a fixed order: preheat coil, exchanger, supply fan,
    ''' extract fan, optimiser, heating coil, cooling coil. Clearing first means repeated calls
    ''' never duplicate entries. Run it again after replacing any component field, as CloneInto and
    ''' Serialise do.
    ''' </summary>
    Public Overrides Sub InitComponents()
        Components.Clear()

        ' Reading PreHeatCoil creates a compPreHeat if the field is still Nothing, so this entry
        ' is never a null.
        Components.Add(PreHeatCoil)
        Components.Add(ExchangerField)
        Components.Add(FreshAirFanField)
        Components.Add(ExtractFanField)
        Components.Add(OptimiserField)
        Components.Add(HeatingCoilField)
        Components.Add(CoolingCoilField)

        ' VAV should be cooled and heated. This is currently hijacked in the display code to show meaningful env names and as a way of staying on in winter for VAV. It should really be done on the basis of the zone spec though.
        HeatingCoilField.HasSetpoint = True
        CoolingCoilField.HasSetpoint = True

        ' The base class runs after the list is filled and the setpoint flags are set, so it sees
        ' the complete component set.
        MyBase.InitComponents()
    End Sub

    ''' <summary>
    ''' Forwards the same init type to the exchanger, both fans, the optimiser and both coils, in
    ''' that order, and then to the base class.
    ''' </summary>
    Public Overrides Sub InitSpecial(ByVal type As InitType)
        Exchanger.InitSpecial(type)
        FreshAirFan.InitSpecial(type)
        ExtractFan.InitSpecial(type)
        Optimiser.InitSpecial(type)
        HeatingCoil.InitSpecial(type)
        CoolingCoil.InitSpecial(type)

        MyBase.InitSpecial(type)
    End Sub

    ''' <summary>
    ''' Backing fields for the components. Serialise reads and writes them directly.
    ''' PreHeatCoilField starts as Nothing and is filled lazily.
    ''' </summary>
    Private ExchangerField As compExchanger = Nothing
    Private FreshAirFanField As compFan = Nothing
    Private ExtractFanField As compFan = Nothing
    Private OptimiserField As compOptimiser = Nothing
    Private HeatingCoilField As compHeatCoil = Nothing
    Private CoolingCoilField As compCoolCoil = Nothing
    Private PreHeatCoilField As compPreHeat = Nothing

    ''' <summary>
    ''' Plain accessors over the fields. Replacing a component through a setter does not change
    ''' Components until InitComponents runs again.
    ''' </summary>
    Public Property ExtractFan() As compFan
        Get
            Return ExtractFanField
        End Get
        Set(ByVal value As compFan)
            ExtractFanField = value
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

    ''' <summary>
    ''' Lazy getter: the first read creates a default compPreHeat, so callers never receive Nothing.
    ''' If Nothing is assigned through the setter, the next read replaces it with a new default.
    ''' </summary>
    Public Property PreHeatCoil() As compPreHeat
        Get
            If PreHeatCoilField Is Nothing Then PreHeatCoilField = New compPreHeat
            Return PreHeatCoilField
        End Get
        Set(ByVal value As compPreHeat)
            PreHeatCoilField = value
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

    ''' <summary>
    ''' The getter returns ZonesField. The setter passes the new collection to the base class and
    ''' then reconciles Members with it. Members whose zone has gone are removed, every zone is
    ''' pointed at this system, and each zone without a member gets a new one. Existing members keep
    ''' their settings.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    <OurCategory("LBL_System")> _
    Public Overrides Property Zones() As System.Collections.ObjectModel.Collection(Of Zone)
        Get
            Return ZonesField
        End Get
        Set(ByVal value As System.Collections.ObjectModel.Collection(Of Zone))

            ' Must come first: the loops below read the Zones getter, so they work on whatever the
            ' base setter stored.
            MyBase.Zones = value

            ' In baseline 5 the members are npoPackVAVReheatMember objects, otherwise
            ' sysVAVMember. Apart from the member class, the two blocks are the same.
            If Type = SystemType.sysBaseline5 Then
                ' Find the members that are no longer valid
                For i As Integer = Members.Count - 1 To 0 Step -1
                    Dim mem As npoPackVAVReheatMember = Members.Item(i)
                    If Not Zones.Contains(mem.Zone) Then Members.Remove(mem)
                Next

                ' Linear search over Members for each zone, matching Zone by reference. If the
                ' collection lists one zone twice, only one member is created, because the second
                ' pass finds the member made on the first.
                For i As Integer = Zones.Count - 1 To 0 Step -1
                    Dim z As Zone = Zones(i)
                    ' Every zone is pointed back at this system, including zones that already had
                    ' a member.
                    z.System = Me
                    Dim found As Boolean = False
                    For j As Integer = 0 To Members.Count - 1
                        If Members.Item(j).Zone Is z Then
                            found = True
                            Exit For
                        End If
                    Next

                    If Not found Then
                        ' The new member gets only its Zone. Unlike AddZone, nothing is copied
                        ' from existing members, so it starts with the member class defaults.
                        Dim mem As New npoPackVAVReheatMember(Me)
                        mem.Zone = z
                        Members.Add(mem)
                    End If
                Next
            Else
                ' Find the members that are no longer valid
                For i As Integer = Members.Count - 1 To 0 Step -1
                    ' The non-baseline branch reads each existing member as a sysVAVMember before
                    ' testing whether its zone is still listed.
                    Dim mem As sysVAVMember = Members.Item(i)
                    If Not Zones.Contains(mem.Zone) Then Members.Remove(mem)
                Next

                For i As Integer = Zones.Count - 1 To 0 Step -1
                    Dim z As Zone = Zones(i)
                    z.System = Me
                    Dim found As Boolean = False
                    For j As Integer = 0 To Members.Count - 1
                        If Members.Item(j).Zone Is z Then
                            found = True
                            Exit For
                        End If
                    Next

                    If Not found Then
                        Dim mem As New sysVAVMember(Me)
                        mem.Zone = z
                        Members.Add(mem)
                    End If
                Next
            End If
        End Set
    End Property

    ''' <summary>
    ''' Adds one zone. A zone already in Zones is ignored. Otherwise the zone is appended, pointed
    ''' at this system, and given a member unless one already exists for it. A new member copies
    ''' description, radiator and damper from the first member, so zones added later match the
    ''' existing ones. With no members it keeps its own defaults.
    ''' </summary>
    Public Overrides Sub AddZone(ByVal _zone As Zone)
        If Zones.Contains(_zone) Then Return ' already present
        Zones.Add(_zone)
        _zone.System = Me

        Dim found As Boolean = False
        For i As Integer = 0 To Members.Count - 1
            If Members.Item(i).Zone Is _zone Then
                found = True
                Exit For
            End If
        Next
        If Not found Then
            Dim member As New sysVAVMember(Me)
            member.Zone = _zone
            If Members.Count > 0 Then
                ' Enumerable.First throws on an empty sequence; the Count check above guards
                ' against that. The first HVACSystemMember is read as a sysVAVMember.
                Dim first As sysVAVMember = System.Linq.Enumerable.First(Of HVACSystemMember)(Members)
                member.Description = first.Description
                ' The radiator and damper come from Clone, with this system as the owner argument.
                ' If the first radiator has a group, that same group object is then assigned to
                ' the new radiator.
                member.Radiator = first.Radiator.Clone(Me, Nothing, Nothing, Nothing)
                member.Damper = first.Damper.Clone(Me, Nothing, Nothing, Nothing)
                If first.Radiator.Group IsNot Nothing Then
                    member.Radiator.Group = first.Radiator.Group
                End If
                ' The member's InitComponents runs only in this copy branch, after the cloned
                ' parts are in place.
                member.InitComponents()
                member.Zone.System = Me
            End If
            Members.Add(member)
        End If
    End Sub

#End Region

#Region "System Methods"

    ''' <summary>
    ''' Chooses the layout by launch client: UKBR Studio gets ExportUKBR, and every other client
    ''' gets ExportTraditional. Both add a new system to plant, store its GUID on this object, and
    ''' reuse the same component and duct skeleton.
    ''' </summary>
    Public Overrides Sub Export(ByVal doc As TPD.TPDDoc, ByVal plant As TPD.PlantRoom)

        If LaunchClient = LaunchClientType.UKBRStudio Then
            ExportUKBR(doc, plant)
        Else
            ExportTraditional(doc, plant)
        End If

    End Sub

    ''' <summary>
    ''' Fan-signal layout with no return dampers. Both fans follow the zones' heating and cooling
    ''' load signals rather than duct pressure. Components, ducts, controllers and the per-zone
    ''' group are built in that order: controllers need the ducts for their sensor arcs, and the
    ''' group needs the controllers.
    ''' </summary>
    Public Sub ExportUKBR(ByVal doc As TPD.TPDDoc, ByVal plant As TPD.PlantRoom)

        ' Extract fan flow and the optimiser's maximum fresh air are both set to the supply fan
        ' flow first. These model values therefore change whenever an export runs.
        ExtractFan.FlowRate = FreshAirFan.FlowRate

        Optimiser.MaxFreshAir = FreshAirFan.FlowRate


        ' Create a system

        Dim sysup_higher As Double = 150
        ' Finds the tightest band across zones: sysup_higher ends at the lowest UpperLimit and
        ' sysdown_lower at the highest LowerLimit. Example: zones with limits 20 to 26 and 22 to
        ' 25 give 25 and 22. With no zones the values stay at 150 and -50.
        Dim sysdown_lower As Double = -50

        For Each z As Zone In Zones
            If z.UpperLimit < sysup_higher Then sysup_higher = z.UpperLimit
            If z.LowerLimit > sysdown_lower Then sysdown_lower = z.LowerLimit
        Next

        Dim sys As TPD.System = plant.AddSystem
        ' The new system's GUID is copied onto this object, so each export replaces it.
        Me.GUID = sys.GUID


        ' Only when TypeStr equals the ASHRAE system 5 or system 7 label is the number 5 or 7
        ' stored in the energy centre's additional data store, under the key "AshraeSystemType"
        ' followed by the system GUID.
        Select Case TypeStr
            Case rm.GetString("LBL_ASHRAESys5FullName")
                CType(CType(sys.GetPlantRoom.GetEnergyCentre, TPD.IEnergyCentre).DataStore, TPD.IAdditionalDataStore).SetInt("AshraeSystemType" & sys.GUID, 5)
            Case rm.GetString("LBL_ASHRAESys7FullName")
                CType(CType(sys.GetPlantRoom.GetEnergyCentre, TPD.IEnergyCentre).DataStore, TPD.IAdditionalDataStore).SetInt("AshraeSystemType" & sys.GUID, 7)
        End Select

        ' Exactly one of cc and dxcc gets a value, chosen by Type. Every later use repeats the
        ' same sysBaseline5 test, so the one left as Nothing is never touched.
        Dim cc As TPD.CoolingCoil = Nothing
        Dim dxcc As TPD.DXCoil = Nothing

        sys.Name = Me.TypeStr & " - " & Name
        ' Create components and ducts
        Dim j_fresh_air As TPD.Junction = sys.AddJunction
        ' Air enters the system at j_fresh_air and leaves at j_return_air through the exchanger's
        ' second side.
        Dim j_return_air As TPD.Junction = sys.AddJunction

        Dim he As TPD.Exchanger = Exchanger.Export(sys, True)
        Dim freshfan As TPD.Fan = FreshAirFan.Export(sys, True)
        Dim extract_fan As TPD.Fan = ExtractFan.Export(sys, True)

        ' supply_airdampers and zone_group later become the outputs of the component group, which
        ' holds one damper and one zone per member.
        Dim supply_airdampers As TPD.Damper = sys.AddDamper

        Dim zone_group As TPD.SystemZone = sys.AddSystemZone

        Dim op As TPD.Optimiser = Optimiser.Export(sys, True)
        ' j_way splits the extract air between the exchanger's second side and the optimiser's
        ' second port.
        Dim j_way As TPD.Junction = sys.AddJunction
        Dim hc As TPD.HeatingCoil = HeatingCoil.Export(sys, True)
        If Type = SystemType.sysBaseline5 Then
            dxcc = CoolingCoil.ExportDXCoolingCoil(sys, True)
        Else
            cc = CoolingCoil.Export(sys, True)
        End If

        ' Diagram coordinates. The cooling coil sits at x 310, before the heating coil at x 350,
        ' matching the duct order optimiser → cooling → heating.
        j_fresh_air.SetPosition(100, 110)
        j_return_air.SetPosition(100, 190)
        he.SetPosition(160, 100)
        op.SetPosition(240, 100)
        hc.SetPosition(350, 100)
        If Type = SystemType.sysBaseline5 Then
            dxcc.SetPosition(310, 100)
        Else
            cc.SetPosition(310, 100)
        End If

        freshfan.SetPosition(390, 100)
        extract_fan.SetPosition(380, 240)

        supply_airdampers.SetPosition(530, 90)
        zone_group.SetPosition(630, 80)

        j_way.SetPosition(240, 200)

        extract_fan.SetDirection(TPD.tpdDirection.SOUTH)
        j_return_air.SetDirection(TPD.tpdDirection.SOUTH)
        j_way.SetDirection(TPD.tpdDirection.WEST)

        ' fa is kept because the ASHRAE fresh-minimum controller senses the first fresh-air duct.
        ' With a preheat coil that duct feeds the preheat coil; otherwise it goes straight into
        ' the exchanger.
        Dim fa As TPD.Duct
        If PreHeatCoil.Enabled Then
            Dim phc As TPD.HeatingCoil = PreHeatCoil.Export(sys, True)
            phc.SetPosition(130, 100)
            fa = sys.AddDuct(j_fresh_air, 1, phc, 1)
            sys.AddDuct(phc, 1, he, 1)
        Else
            fa = sys.AddDuct(j_fresh_air, 1, he, 1)
        End If

        ' Supply path: exchanger side 1 → optimiser port 1 → cooling coil → heating coil → supply
        ' fan. Both coil types keep cooling before heating.
        sys.AddDuct(he, 1, op, 1)
        If Type = SystemType.sysBaseline5 Then
            sys.AddDuct(op, 1, dxcc, 1)
            sys.AddDuct(dxcc, 1, hc, 1)
        Else
            sys.AddDuct(op, 1, cc, 1)
            sys.AddDuct(cc, 1, hc, 1)
        End If

        ' sa, the duct leaving the heating coil, is where c_passthrough and the optimiser
        ' controllers take their supply-air reading.
        Dim sa As TPD.Duct = sys.AddDuct(hc, 1, freshfan, 1)

        ' damper_passfan, the duct after the supply fan, is where the heating and cooling
        ' supply-temperature ramps sense.
        Dim damper_passfan As TPD.Duct = sys.AddDuct(freshfan, 1, supply_airdampers, 1)
        sys.AddDuct(supply_airdampers, 1, zone_group, 1)
        ' Return air runs straight from the zone group to the extract fan. ExportTraditional
        ' places return dampers on this leg instead.
        Dim ra As TPD.Duct = sys.AddDuct(zone_group, 1, extract_fan, 1)
        ra.AddNode(680, 110)
        ra.AddNode(680, 260)

        Dim back_to_optimiser As TPD.Duct = sys.AddDuct(extract_fan, 1, j_way, 1)
        back_to_optimiser.AddNode(250, 250)

        ' Extract air leaves j_way for both the exchanger's second side and the optimiser's second
        ' port; the exchanger's second side then discharges to j_return_air.
        sys.AddDuct(j_way, 1, he, 2)

        sys.AddDuct(j_way, 1, op, 2)
        sys.AddDuct(he, 2, j_return_air, 1)

        ' Controllers
        Dim c_heat_min As TPD.Controller = sys.AddController : c_heat_min.Name = rm.GetString("LBL_HeatMin")

        ' c_heat_temp and c_cool_temp are system-wide temperature ramps. The heat, cool and fan
        ' group controllers are later handed to the component group, which holds a set of them for
        ' each member.
        Dim c_heat_temp As TPD.Controller = sys.AddController : c_heat_temp.Name = rm.GetString("LBL_HeatTemp")
        Dim c_heat_combiner As TPD.Controller = sys.AddController : c_heat_combiner.Name = rm.GetString("LBL_HeatGroupCombiner")
        Dim c_heat_group As TPD.Controller = sys.AddController : c_heat_group.Name = rm.GetString("LBL_HeatGroup")

        Dim c_cool_min As TPD.Controller = sys.AddController : c_cool_min.Name = rm.GetString("LBL_CoolMin")
        Dim c_cool_temp As TPD.Controller = sys.AddController : c_cool_temp.Name = rm.GetString("LBL_CoolTemp")

        Dim c_cool_combiner As TPD.Controller = sys.AddController : c_cool_combiner.Name = rm.GetString("LBL_CoolGroupCombiner")
        Dim c_cool_group As TPD.Controller = sys.AddController : c_cool_group.Name = rm.GetString("LBL_CoolGroup")

        ' c_fan_combiner (MAX) drives both fans from two branches: a MIN over the heating fan
        ' group and a MAX over the cooling fan group.
        Dim c_fan_combiner As TPD.Controller = sys.AddController : c_fan_combiner.Name = rm.GetString("LBL_FanCombiner")
        Dim c_fan_combiner_heat As TPD.Controller = sys.AddController : c_fan_combiner_heat.Name = rm.GetString("LBL_FanHeatCombiner")
        Dim c_fan_combiner_cool As TPD.Controller = sys.AddController : c_fan_combiner_cool.Name = rm.GetString("LBL_FanCoolCombiner")
        Dim c_fan_heat_group As TPD.Controller = sys.AddController : c_fan_heat_group.Name = rm.GetString("LBL_FanHeatGroup")
        Dim c_fan_cool_group As TPD.Controller = sys.AddController : c_fan_cool_group.Name = rm.GetString("LBL_FanCoolGroup")


        ' A passthrough controller with its control arc on the exchanger, fed from the supply-air
        ' duct sa.
        Dim c_passthrough As TPD.Controller = sys.AddController : c_passthrough.Name = rm.GetString("LBL_PassThrough")

        c_heat_min.SetPosition(350, 150)
        c_heat_temp.SetPosition(420, 150)
        c_heat_combiner.SetPosition(370, 180)
        c_heat_group.SetPosition(540, 160)
        c_cool_min.SetPosition(310, 150)
        c_cool_temp.SetPosition(460, 150)
        c_cool_combiner.SetPosition(330, 180)
        c_cool_group.SetPosition(570, 180)

        c_fan_combiner.SetPosition(430, 200)
        c_fan_combiner_heat.SetPosition(460, 200)
        c_fan_combiner_cool.SetPosition(460, 220)
        c_fan_heat_group.SetPosition(600, 200)
        c_fan_cool_group.SetPosition(570, 220)

        c_passthrough.SetPosition(320, 30)

        ' c_heat_min (MIN) controls hc and takes the smaller of c_heat_temp and c_heat_combiner.
        ' The combiner chains c_heat_group. The AddNode calls only add bends to the drawn arcs.
        Dim c_arc_heat_min As TPD.ControlArc = c_heat_min.AddControlArc(hc) : c_arc_heat_min.AddNode(360, 160)
        Dim c_arc_heat_temp As TPD.ControlArc = c_heat_min.AddChainArc(c_heat_temp) : c_arc_heat_temp.AddNode(360, 160)
        Dim c_arc_combiner_heat As TPD.ControlArc = c_heat_min.AddChainArc(c_heat_combiner) : c_arc_combiner_heat.AddNode(360, 190) : c_arc_combiner_heat.AddNode(360, 170)
        Dim c_arc_combiner_group_heat As TPD.ControlArc = c_heat_combiner.AddChainArc(c_heat_group) : c_arc_combiner_group_heat.AddNode(530, 170) : c_arc_combiner_group_heat.AddNode(530, 190) : c_arc_combiner_group_heat.AddNode(380, 190)

        ' The cooling chain aims at whichever cooling coil was created. Unlike the heating side,
        ' its combiner is MAX rather than MIN.
        Dim c_arc_cool_min As TPD.ControlArc
        If Type = SystemType.sysBaseline5 Then
            c_arc_cool_min = c_cool_min.AddControlArc(dxcc) : c_arc_cool_min.AddNode(320, 160)
        Else
            c_arc_cool_min = c_cool_min.AddControlArc(cc) : c_arc_cool_min.AddNode(320, 160)
        End If

        Dim c_arc_cool_combiner As TPD.ControlArc = c_cool_min.AddChainArc(c_cool_temp) : c_arc_cool_combiner.AddNode(320, 160)
        Dim c_arc_combiner_cool As TPD.ControlArc = c_cool_min.AddChainArc(c_cool_combiner) : c_arc_combiner_cool.AddNode(320, 190) : c_arc_combiner_cool.AddNode(320, 170)
        Dim c_arc_combiner_group_cool As TPD.ControlArc = c_cool_combiner.AddChainArc(c_cool_group) : c_arc_combiner_group_cool.AddNode(340, 190)

        ' Both fans hang off one controller, so supply and extract always receive the same signal.
        Dim c_arc_fan_combiner_fresh As TPD.ControlArc = c_fan_combiner.AddControlArc(freshfan) : c_arc_fan_combiner_fresh.AddNode(410, 210)
        Dim c_arc_fan_combiner_ex As TPD.ControlArc = c_fan_combiner.AddControlArc(extract_fan) : c_arc_fan_combiner_ex.AddNode(420, 210)
        c_fan_combiner.AddChainArc(c_fan_combiner_heat)
        c_fan_combiner.AddChainArc(c_fan_combiner_cool)
        Dim c_arc_fan_combiner_heat As TPD.ControlArc = c_fan_combiner_heat.AddChainArc(c_fan_heat_group) : c_arc_fan_combiner_heat.AddNode(470, 210)
        Dim c_arc_fan_combiner_cool As TPD.ControlArc = c_fan_combiner_cool.AddChainArc(c_fan_cool_group) : c_arc_fan_combiner_cool.AddNode(470, 230)


        Dim c_arc_pass_he As TPD.ControlArc = c_passthrough.AddControlArc(he) : c_arc_pass_he.AddNode(180, 40)

        ' Sensor Arcs
        Dim s_arc_heat As TPD.SensorArc = c_heat_group.AddSensorArcToComponent(zone_group, 1) : s_arc_heat.AddNode(645, 170)
        Dim s_arc_supply_temp As TPD.SensorArc = c_heat_temp.AddSensorArc(damper_passfan) : s_arc_supply_temp.AddNode(490, 160)
        Dim s_arc_cool As TPD.SensorArc = c_cool_group.AddSensorArcToComponent(zone_group, 1) : s_arc_cool.AddNode(645, 190)
        Dim s_arc_cool_temp As TPD.SensorArc = c_cool_temp.AddSensorArc(damper_passfan) : s_arc_cool_temp.AddNode(490, 160)
        Dim s_arc_fan_heat As TPD.SensorArc = c_fan_heat_group.AddSensorArcToComponent(zone_group, 1)
        Dim s_arc_fan_cool As TPD.SensorArc = c_fan_cool_group.AddSensorArcToComponent(zone_group, 1)
        s_arc_fan_heat.AddNode(645, 210)
        s_arc_fan_cool.AddNode(645, 230)

        Dim s_arc_supply_air_for_optimiser As TPD.SensorArc = c_passthrough.AddSensorArc(sa) : s_arc_supply_air_for_optimiser.AddNode(380, 40)

        ' Set up control algorithms
        c_heat_min.ControlType = TPD.tpdControlType.tpdCTRL_MIN
        c_heat_combiner.ControlType = TPD.tpdControlType.tpdCTRL_MIN

        ' The heating temperature ramp has gradient -1 and the cooling one +1, so the two act in
        ' opposite directions. Min 0 and Max 1 keep both outputs between 0 and 1.
        c_heat_temp.Band = 1
        c_heat_temp.ControlType = TPD.tpdControlType.tpdCTRL_RAMP
        c_heat_temp.Gradient = -1
        c_heat_temp.Max = 1
        c_heat_temp.Min = 0
        c_heat_temp.SensorArc1 = s_arc_supply_temp
        c_heat_temp.SensorType = TPD.tpdSensorType.tpdSENS_TEMPERATURE
        ' Example: a tightest lower limit of 22 and a HeatingCoil.DeltaT of 10 give a
        ' supply-temperature setpoint of 32.
        c_heat_temp.Setpoint = sysdown_lower + HeatingCoil.DeltaT

        ' Heating group: a flow sensor with the heating-load-active preset, setpoint 0.5 and band
        ' 0.5. The cooling group mirrors it with setpoint -0.5 and gradient +1.
        c_heat_group.Band = 0.5
        c_heat_group.ControlType = TPD.tpdControlType.tpdCTRL_RAMP
        c_heat_group.Gradient = -1
        c_heat_group.Max = 1
        c_heat_group.Min = 0
        c_heat_group.SensorArc1 = s_arc_heat
        c_heat_group.SensorType = TPD.tpdSensorType.tpdSENS_FLOW
        c_heat_group.SensorPresetType = TPD.tpdSensorPresetType.tpdSPT_HEATING_LOAD_ACTIVE
        c_heat_group.Setpoint = 0.5

        c_cool_min.ControlType = TPD.tpdControlType.tpdCTRL_MIN
        c_cool_combiner.ControlType = TPD.tpdControlType.tpdCTRL_MAX

        c_cool_temp.Band = 1
        c_cool_temp.ControlType = TPD.tpdControlType.tpdCTRL_RAMP
        c_cool_temp.Gradient = 1
        c_cool_temp.Max = 1
        c_cool_temp.Min = 0
        c_cool_temp.SensorArc1 = s_arc_cool_temp
        c_cool_temp.SensorType = TPD.tpdSensorType.tpdSENS_TEMPERATURE

        ' Example: a tightest upper limit of 25 and a CoolingCoil.DeltaT of 12 give a cooling
        ' supply setpoint of 13.
        c_cool_temp.Setpoint = sysup_higher - CoolingCoil.DeltaT

        c_cool_group.Band = 0.5
        c_cool_group.ControlType = TPD.tpdControlType.tpdCTRL_RAMP
        c_cool_group.Gradient = 1
        c_cool_group.Max = 1
        c_cool_group.Min = 0
        c_cool_group.SensorArc1 = s_arc_cool
        c_cool_group.SensorType = TPD.tpdSensorType.tpdSENS_FLOW
        c_cool_group.SensorPresetType = TPD.tpdSensorPresetType.tpdSPT_COOLING_LOAD_ACTIVE
        c_cool_group.Setpoint = -0.5

        c_fan_combiner.ControlType = TPD.tpdControlType.tpdCTRL_MAX
        c_fan_combiner_heat.ControlType = TPD.tpdControlType.tpdCTRL_MIN
        c_fan_combiner_cool.ControlType = TPD.tpdControlType.tpdCTRL_MAX

        ' The fan group ramps use setpoint 0 and band 0.5 on the load-active flow presets. Their
        ' Min is decided below by launch client.
        c_fan_heat_group.Band = 0.5
        c_fan_heat_group.Setpoint = 0
        c_fan_heat_group.ControlType = TPD.tpdControlType.tpdCTRL_RAMP
        c_fan_heat_group.Gradient = -1
        c_fan_heat_group.Max = 1


        c_fan_cool_group.Band = 0.5
        c_fan_cool_group.Setpoint = 0
        c_fan_cool_group.ControlType = TPD.tpdControlType.tpdCTRL_RAMP
        c_fan_cool_group.Gradient = 1
        c_fan_cool_group.Max = 1


        ' Other clients get a floor of 0 and fan minimum flow as a percentage of design. UKBR gets
        ' a floor equal to the squared ratio of minimum fresh air to supply flow. Example:
        ' MinFreshAir 0.6 and FlowRate 2.0 give 0.3 squared, which is 0.09. FlowRate must be
        ' non-zero for the floor to be finite.
        If LaunchClient <> LaunchClientType.UKBRStudio Then
            c_fan_heat_group.Min = 0
            c_fan_cool_group.Min = 0
            freshfan.MinimumFlowType = TPD.tpdFlowRateType.tpdFRT_PCDESIGN
            extract_fan.MinimumFlowType = TPD.tpdFlowRateType.tpdFRT_PCDESIGN
        Else
            c_fan_heat_group.Min = (Optimiser.MinFreshAir / FreshAirFan.FlowRate) ^ 2
            c_fan_cool_group.Min = (Optimiser.MinFreshAir / FreshAirFan.FlowRate) ^ 2
        End If

        c_fan_heat_group.SensorArc1 = s_arc_fan_heat
        c_fan_heat_group.SensorType = TPD.tpdSensorType.tpdSENS_FLOW
        c_fan_heat_group.SensorPresetType = TPD.tpdSensorPresetType.tpdSPT_HEATING_LOAD_ACTIVE
        c_fan_heat_group.Setpoint = 0

        c_fan_cool_group.SensorArc1 = s_arc_fan_cool
        c_fan_cool_group.SensorType = TPD.tpdSensorType.tpdSENS_FLOW
        c_fan_cool_group.SensorPresetType = TPD.tpdSensorPresetType.tpdSPT_COOLING_LOAD_ACTIVE
        c_fan_cool_group.Setpoint = 0

        c_passthrough.ControlType = TPD.tpdControlType.tpdCTRL_PASSTHROUGH
        c_passthrough.Setpoint = 0
        c_passthrough.SensorArc1 = s_arc_supply_air_for_optimiser

        ' These four controllers are created only when IsAshrae is true; c_optimiser may also be
        ' created without it. The day-type loop repeats the same conditions, so no controller left
        ' as Nothing is used.
        Dim c_optimiser As TPD.Controller = Nothing
        Dim c_fresh_min As TPD.Controller = Nothing ' Required as ASHRAE systems use a fresh min set point but still able to run lights etc when unoccupied
        Dim c_ashrae_min As TPD.Controller = Nothing ' Can't have it fix minimum flow as OA temperature can change so the optimiser has to alter the minimum flow.

        Dim c_high_limit_shutoff As TPD.Controller = Nothing

        ' For ASHRAE, a split controller on the optimiser feeds three chains through fixed control
        ' ports. Port 0 goes to c_fresh_min, a ramp on fresh-air temperature at the optimiser's
        ' HighLimitShutoff with band 0.01. Port 1 goes to a passthrough on return-duct
        ' temperature. Port 2 goes to a passthrough on supply air.
        If IsAshrae Then
            c_optimiser = sys.AddController
            c_fresh_min = sys.AddController
            c_ashrae_min = sys.AddController
            c_high_limit_shutoff = sys.AddController

            c_optimiser.SetPosition(270, 60)
            c_fresh_min.SetPosition(200, 60)
            c_ashrae_min.SetPosition(320, 60)
            c_high_limit_shutoff.SetPosition(280, 180)

            c_optimiser.AddControlArc(op)
            Dim c_optimiser_to_combiner As TPD.ControlArc = c_optimiser.AddChainArc(c_fresh_min)
            Dim c_optimiser_to_ashrae As TPD.ControlArc = c_optimiser.AddChainArc(c_ashrae_min)
            Dim c_optimiser_to_high_limit_shutoff As TPD.ControlArc = c_optimiser.AddChainArc(c_high_limit_shutoff)

            c_optimiser_to_combiner.AddNode(270, 70)
            c_optimiser_to_ashrae.AddNode(270, 70)
            c_optimiser_to_high_limit_shutoff.AddNode(300, 80)

            Dim s_arc_supply_for_ashrae As TPD.SensorArc = c_ashrae_min.AddSensorArc(sa)
            Dim s_arc_fa_for_ashrae As TPD.SensorArc = c_fresh_min.AddSensorArc(fa)

            s_arc_supply_for_ashrae.AddNode(380, 70)
            s_arc_fa_for_ashrae.AddNode(140, 70)

            c_optimiser.ControlType = TPD.tpdControlType.tpdCTRL_SPLIT
            c_optimiser_to_combiner.ControlPort = 0
            c_optimiser_to_high_limit_shutoff.ControlPort = 1
            c_optimiser_to_ashrae.ControlPort = 2

            c_fresh_min.ControlType = TPD.tpdControlType.tpdCTRL_RAMP
            c_fresh_min.SensorType = TPD.tpdSensorType.tpdSENS_TEMPERATURE
            c_fresh_min.Setpoint = Optimiser.HighLimitShutoff
            c_fresh_min.Band = 0.01
            c_fresh_min.Gradient = 1
            c_fresh_min.SensorArc1 = s_arc_fa_for_ashrae
            ' With a mixing box, the fresh-minimum ramp's floor is raised to 1.
            If Optimiser.Behaviour = MixingBoxType.MixingBox Then
                c_fresh_min.Min = 1
            End If


            c_high_limit_shutoff.ControlType = TPD.tpdControlType.tpdCTRL_PASSTHROUGH
            c_high_limit_shutoff.Setpoint = 0
            c_high_limit_shutoff.SensorType = TPD.tpdSensorType.tpdSENS_TEMPERATURE
            c_high_limit_shutoff.SensorArc1 = c_high_limit_shutoff.AddSensorArc(back_to_optimiser)

            c_ashrae_min.ControlType = TPD.tpdControlType.tpdCTRL_PASSTHROUGH
            c_ashrae_min.Setpoint = 0
            c_ashrae_min.SensorType = TPD.tpdSensorType.tpdSENS_TEMPERATURE
            c_ashrae_min.SensorArc1 = s_arc_supply_for_ashrae
        Else
            ' For UKBR with a plain mixing box no optimiser controller is made, and c_optimiser
            ' stays Nothing.
            If LaunchClient = LaunchClientType.UKBRStudio And Optimiser.Behaviour = MixingBoxType.MixingBox Then
                'UKBR - don't add ctrl in this case
            Else
                c_optimiser = sys.AddController
                c_optimiser.SetPosition(320, 70)
                Dim s_arc_optimiser As TPD.SensorArc = c_optimiser.AddSensorArc(sa)
                s_arc_optimiser.AddNode(380, 80)
                Dim c_arc_optimiser As TPD.ControlArc = c_optimiser.AddControlArc(op) : c_arc_optimiser.AddNode(270, 80)
                ' With Optimiser behaviour the controller is a passthrough of the supply-air
                ' reading. Otherwise it is a ramp with Min and Max both 1, so its output stays at
                ' 1 whatever the sensor reads.
                If Optimiser.Behaviour = MixingBoxType.Optimiser Then
                    c_optimiser.ControlType = TPD.tpdControlType.tpdCTRL_PASSTHROUGH
                    c_optimiser.Name = rm.GetString("LBL_PassThroughOp")
                Else

                    c_optimiser.ControlType = TPD.tpdControlType.tpdCTRL_RAMP
                    c_optimiser.Min = 1
                    c_optimiser.Max = 1
                End If

                c_optimiser.Setpoint = 0
                c_optimiser.SensorArc1 = s_arc_optimiser

            End If

        End If
        ' Calendar day types are numbered from 1. Every controller created above gets every day
        ' type, so none is left without a schedule entry.
        For i As Integer = 1 To CType(doc.EnergyCentre, TPD.IEnergyCentre).GetCalendar.GetDayTypeCount
            Dim dt As TPD.PlantDayType = CType(doc.EnergyCentre, TPD.IEnergyCentre).GetCalendar.GetDayType(i)

            ' Add the day type to all the controllers
            c_heat_min.AddDayType(dt)
            c_heat_temp.AddDayType(dt)
            c_heat_combiner.AddDayType(dt)
            c_heat_group.AddDayType(dt)

            c_cool_min.AddDayType(dt)
            c_cool_temp.AddDayType(dt)
            c_cool_combiner.AddDayType(dt)
            c_cool_group.AddDayType(dt)

            c_passthrough.AddDayType(dt)

            c_fan_combiner.AddDayType(dt)
            c_fan_combiner_heat.AddDayType(dt)
            c_fan_combiner_cool.AddDayType(dt)
            c_fan_heat_group.AddDayType(dt)
            c_fan_cool_group.AddDayType(dt)

            If IsAshrae Then
                c_fresh_min.AddDayType(dt)
                c_optimiser.AddDayType(dt)
                c_high_limit_shutoff.AddDayType(dt)
                c_ashrae_min.AddDayType(dt)
            Else
                If LaunchClient = LaunchClientType.UKBRStudio And Optimiser.Behaviour = MixingBoxType.MixingBox Then
                    'UKBR - don't add ctrl in this case
                Else
                    c_optimiser.AddDayType(dt)
                End If
            End If
        Next

        ' Now export the actual comp group


        Dim outputs(1) As TPD.SystemComponent
        ' The group's outputs are the supply dampers and zone_group. Its controllers are the
        ' heating, cooling and both fan groups. SetMultiplicity gives one copy for each member.
        outputs(0) = supply_airdampers
        outputs(1) = zone_group

        Dim ctrls(3) As TPD.Controller
        ctrls(0) = c_heat_group
        ctrls(1) = c_cool_group
        ctrls(2) = c_fan_heat_group
        ctrls(3) = c_fan_cool_group


        Dim grp As TPD.ComponentGroup = sys.AddGroup(outputs, ctrls)

        grp.SetMultiplicity(Members.Count)

        ' Now set all the real duct branches

        If Type = SystemType.sysBaseline5 Then
            For Each mem As npoPackVAVReheatMember In Members
                mem.Damper.Name = String.Format(rm.GetString("FMT_NameDamper"), mem.Zone.Name)
                ' Group components come in pairs after the first two: member index k uses
                ' component 2 + 2k + 1 for its damper and 2 + 2k + 2 for its zone. Example: k = 0
                ' uses 3 and 4, and k = 1 uses 5 and 6. Members.IndexOf is searched again on each
                ' call.
                Dim dmp As TPD.Damper = mem.Damper.Export(grp.GetComponent(2 + Members.IndexOf(mem) * 2 + 1), False)

                Dim tpd_zone As TPD.SystemZone = mem.Zone.Export(grp.GetComponent(2 + Members.IndexOf(mem) * 2 + 2), False)

                ' The radiator is exported into the member's zone. When the cooling coil has a
                ' design condition, both branches treat the result as a TPD.Radiator and add that
                ' condition to its duty.
                Dim zra As TPD.ZoneComponent = mem.Radiator.Export(tpd_zone, True)
                If CoolingCoil.DesignCondition IsNot Nothing Then
                    If mem.Radiator.Type = rm.GetString("LBL_Radiator") Then
                        Dim z_radiator As TPD.Radiator = zra
                        CType(z_radiator.Duty, TPD.ISizedVariable).AddDesignCondition(CoolingCoil.DesignCondition.TPDObject)
                    Else
                        Dim z_radiator As TPD.Radiator = zra
                        CType(z_radiator.Duty, TPD.ISizedVariable).AddDesignCondition(CoolingCoil.DesignCondition.TPDObject)
                    End If

                End If

                ' The damper's capacity is the zone floor area read from the zone load in the
                ' plant room's energy centre.
                CType(dmp, TPD.IDamper).Capacity = CType(mem.Zone.GetZoneLoad(CType(sys.GetPlantRoom, TPD.IPlantRoom).GetEnergyCentre), TPD.IZoneLoad).FloorArea
                ' Assigned on every pass, so the system ends with the last member's multiplicity.
                sys.Multiplicity = mem.Multiplicity

                ' For non-UKBR clients with a sized member fresh-air fan, the zone flow sizing
                ' takes the member's heating and cooling coil DeltaT values as SizeValue1 and
                ' SizeValue2.
                If LaunchClient <> LaunchClientType.UKBRStudio Then
                    If mem.FreshAirFan.FanType = FanType.Sized Then
                        CType(tpd_zone.FlowRate, TPD.ISizedFlowVariable).SizeValue1 = mem.HeatingCoil.DeltaT
                        CType(tpd_zone.FlowRate, TPD.ISizedFlowVariable).SizeValue2 = mem.CoolingCoil.DeltaT

                    End If
                End If

            Next
        Else
            For Each mem As sysVAVMember In Members
                mem.Damper.Name = String.Format(rm.GetString("FMT_NameDamper"), mem.Zone.Name)
                Dim dmp As TPD.Damper = mem.Damper.Export(grp.GetComponent(2 + Members.IndexOf(mem) * 2 + 1), False)

                Dim tpd_zone As TPD.SystemZone = mem.Zone.Export(grp.GetComponent(2 + Members.IndexOf(mem) * 2 + 2), False)

                Dim zra As TPD.ZoneComponent = mem.Radiator.Export(tpd_zone, True)
                If CoolingCoil.DesignCondition IsNot Nothing Then
                    If mem.Radiator.Type = rm.GetString("LBL_Radiator") Then
                        Dim z_radiator As TPD.Radiator = zra
                        CType(z_radiator.Duty, TPD.ISizedVariable).AddDesignCondition(CoolingCoil.DesignCondition.TPDObject)
                    Else
                        Dim z_radiator As TPD.Radiator = zra
                        CType(z_radiator.Duty, TPD.ISizedVariable).AddDesignCondition(CoolingCoil.DesignCondition.TPDObject)
                    End If

                End If

                CType(dmp, TPD.IDamper).Capacity = CType(mem.Zone.GetZoneLoad(CType(sys.GetPlantRoom, TPD.IPlantRoom).GetEnergyCentre), TPD.IZoneLoad).FloorArea
                sys.Multiplicity = mem.Multiplicity
                If LaunchClient <> LaunchClientType.UKBRStudio Then
                    If mem.FreshAirFan.FanType = FanType.Sized Then
                        CType(tpd_zone.FlowRate, TPD.ISizedFlowVariable).SizeValue1 = mem.HeatingCoil.DeltaT
                        CType(tpd_zone.FlowRate, TPD.ISizedFlowVariable).SizeValue2 = mem.CoolingCoil.DeltaT
                    End If
                End If
            Next
        End If

        ' UKBR exports return here; the flow-type settings below apply only to other clients.
        If LaunchClient = LaunchClientType.UKBRStudio Then Return


        ' With a sized optimiser flow, minimum fresh air and both fans' minimum flows become a
        ' percentage of design. Otherwise both fans' minimum flow values are copied from the
        ' optimiser's minimum fresh air rate.
        If Optimiser.FlowType = FanType.Sized Then
            CType(op, TPD.IOptimiser).MinFreshAirType = TPD.tpdFlowRateType.tpdFRT_PCDESIGN
            freshfan.MinimumFlowType = TPD.tpdFlowRateType.tpdFRT_PCDESIGN
            extract_fan.MinimumFlowType = TPD.tpdFlowRateType.tpdFRT_PCDESIGN
        Else
            CType(freshfan.MinimumFlowRate, TPD.ISizedFlowVariable).Value = CType(CType(op, TPD.IOptimiser).MinFreshAirRate, TPD.ISizedFlowVariable).Value
            CType(extract_fan.MinimumFlowRate, TPD.ISizedFlowVariable).Value = CType(CType(op, TPD.IOptimiser).MinFreshAirRate, TPD.ISizedFlowVariable).Value
        End If
        ' A sized supply fan makes both fans and the optimiser take their design flow from the
        ' attached zones.
        If FreshAirFan.FanType = FanType.Sized Then
            freshfan.DesignFlowType = TPD.tpdFlowRateType.tpdFRT_ATTACHED_ZONES
            extract_fan.DesignFlowType = TPD.tpdFlowRateType.tpdFRT_ATTACHED_ZONES
            CType(op, TPD.IOptimiser).DesignFlowType = TPD.tpdFlowRateType.tpdFRT_ATTACHED_ZONES
        End If

    End Sub

    ''' <summary>
    ''' Pressure-controlled layout. Return dampers sit on the extract leg. The supply fan works on
    ''' duct pressure, or on the damper signal for ASHRAE, and the extract fan on return pressure.
    ''' Per-zone damper logic combines the heating and cooling load signals with a low
    ''' supply-temperature check. Coil limits are written to the coils' off-coil values.
    ''' </summary>
    Public Sub ExportTraditional(ByVal doc As TPD.TPDDoc, ByVal plant As TPD.PlantRoom)

        ExtractFan.FlowRate = FreshAirFan.FlowRate

        Optimiser.MaxFreshAir = FreshAirFan.FlowRate


        ' Create a system

        Dim sysup_higher As Double = 150
        Dim sysdown_lower As Double = -50

        For Each z As Zone In Zones
            If z.UpperLimit < sysup_higher Then sysup_higher = z.UpperLimit
            If z.LowerLimit > sysdown_lower Then sysdown_lower = z.LowerLimit
        Next

        Dim DesignPressureDrop_supply As Double = 0
        Dim DesignPressureDrop_extract As Double = 0
        Dim DesignPressureDrop As Double = 0
        Dim PressureOffset As Double = 0

        ' The supply drop is always two thirds of supply fan pressure less 5, and the extract drop
        ' two thirds of extract pressure plus 5; only the optimiser drop and the offset vary.
        ' Example: 600 and 300 give 395 and 205, an optimiser drop of 100 and offset 0.
        If FreshAirFan.Pressure > ExtractFan.Pressure Then
            DesignPressureDrop_supply = FreshAirFan.Pressure * 2 / 3 - 5
            DesignPressureDrop_extract = ExtractFan.Pressure * 2 / 3 + 5
            DesignPressureDrop = (FreshAirFan.Pressure - ExtractFan.Pressure) / 3
            PressureOffset = 0
        ElseIf FreshAirFan.Pressure = ExtractFan.Pressure Then
            DesignPressureDrop_supply = FreshAirFan.Pressure * 2 / 3 - 5
            DesignPressureDrop_extract = ExtractFan.Pressure * 2 / 3 + 5
            DesignPressureDrop = (DesignPressureDrop_supply + 5) / 10
            PressureOffset = DesignPressureDrop
        Else
            ' Example: supply 300 and extract 450 give 195 and 305, an optimiser drop of 20 and an
            ' offset of 20 + 450 - 300 = 170. Both fan pressure setpoints rise by that offset.
            DesignPressureDrop_supply = FreshAirFan.Pressure * 2 / 3 - 5
            DesignPressureDrop_extract = ExtractFan.Pressure * 2 / 3 + 5
            DesignPressureDrop = (DesignPressureDrop_supply + 5) / 10
            PressureOffset = DesignPressureDrop + ExtractFan.Pressure - FreshAirFan.Pressure
        End If

        Dim sys As TPD.System = plant.AddSystem
        Me.GUID = sys.GUID

        Select Case TypeStr
            Case rm.GetString("LBL_ASHRAESys5FullName")
                CType(CType(sys.GetPlantRoom.GetEnergyCentre, TPD.IEnergyCentre).DataStore, TPD.IAdditionalDataStore).SetInt("AshraeSystemType" & sys.GUID, 5)
            Case rm.GetString("LBL_ASHRAESys7FullName")
                CType(CType(sys.GetPlantRoom.GetEnergyCentre, TPD.IEnergyCentre).DataStore, TPD.IAdditionalDataStore).SetInt("AshraeSystemType" & sys.GUID, 7)
        End Select

        ' Both flags come only from IsAshrae. ADT adds the cooling off-coil modifier; ADT_eng adds
        ' the minimum fresh air controller and signal-driven fan control.
        Dim ADT As Boolean = False : Dim ADT_eng As Boolean = False

        If IsAshrae Then
            ADT = True : ADT_eng = True
        End If

        Dim cc As TPD.CoolingCoil = Nothing
        Dim dxcc As TPD.DXCoil = Nothing

        sys.Name = Me.TypeStr & " - " & Name
        ' Create components and ducts
        Dim j_fresh_air As TPD.Junction = sys.AddJunction
        Dim j_return_air As TPD.Junction = sys.AddJunction

        Dim he As TPD.Exchanger = Exchanger.Export(sys, True)
        Dim freshfan As TPD.Fan = FreshAirFan.Export(sys, True)
        Dim extract_fan As TPD.Fan = ExtractFan.Export(sys, True)

        Dim supply_airdampers As TPD.Damper = sys.AddDamper
        ' ra_dampers sits between zone_group and the extract fan and, like the extract fan, is
        ' turned south.
        Dim ra_dampers As TPD.Damper = sys.AddDamper

        Dim zone_group As TPD.SystemZone = sys.AddSystemZone

        Dim op As TPD.Optimiser = Optimiser.Export(sys, True)
        Dim j_way As TPD.Junction = sys.AddJunction
        Dim hc As TPD.HeatingCoil = HeatingCoil.Export(sys, True)
        If Type = SystemType.sysBaseline5 Then
            dxcc = CoolingCoil.ExportDXCoolingCoil(sys, True)
        Else
            cc = CoolingCoil.Export(sys, True)
        End If

        j_fresh_air.SetPosition(100, 110)
        j_return_air.SetPosition(100, 190)
        he.SetPosition(160, 100)
        op.SetPosition(240, 100)
        hc.SetPosition(350, 100)
        If Type = SystemType.sysBaseline5 Then
            dxcc.SetPosition(310, 100)
        Else
            cc.SetPosition(310, 100)
        End If


        freshfan.SetPosition(390, 100)
        extract_fan.SetPosition(380, 240)

        supply_airdampers.SetPosition(530, 90)
        ra_dampers.SetPosition(530, 240)
        zone_group.SetPosition(630, 80)

        j_way.SetPosition(240, 200)

        extract_fan.SetDirection(TPD.tpdDirection.SOUTH)
        ra_dampers.SetDirection(TPD.tpdDirection.SOUTH)
        j_return_air.SetDirection(TPD.tpdDirection.SOUTH)
        j_way.SetDirection(TPD.tpdDirection.WEST)

        ' The three drops computed above go onto the supply dampers, the return dampers and the
        ' optimiser.
        supply_airdampers.DesignPressureDrop = DesignPressureDrop_supply
        ra_dampers.DesignPressureDrop = DesignPressureDrop_extract
        CType(op, TPD.IOptimiser).DesignPressureDrop = DesignPressureDrop

        If Type = SystemType.sysBaseline5 Then
            ' The minimum cooling off-coil temperature is the tightest upper limit less the
            ' cooling DeltaT. Example: 25 less 12 is 13.
            CType(dxcc.MinimumOffcoil, TPD.IProfileData).Value = sysup_higher - CoolingCoil.DeltaT
            If ADT Then
                ' Existing modifiers are cleared first, so this replacing table keyed on cooling
                ' load ratio is the only one. At ratio 0.5 it gives the base value plus
                ' DeltaT_CfromF(5), and at 0.6 the base value.
                CType(dxcc.MinimumOffcoil, TPD.IProfileData).ClearModifiers()
                Dim modifier As TPD.ProfileDataModifierTable = CType(dxcc.MinimumOffcoil, TPD.IProfileData).AddModifierTable()
                modifier.Multiplier = TPD.tpdProfileDataModifierMultiplier.tpdPDMM_REPLACE
                modifier.Clear()
                modifier.SetVariable(1, TPD.tpdProfileDataVariableType.tpdPDVT_COOLING_LOAD_RATIO)
                modifier.AddPoint(0.5, sysup_higher - CoolingCoil.DeltaT + tpdxMisc.DeltaT_CfromF(5))
                modifier.AddPoint(0.6, sysup_higher - CoolingCoil.DeltaT)
            End If
        Else
            CType(cc.MinimumOffcoil, TPD.IProfileData).Value = sysup_higher - CoolingCoil.DeltaT
            If ADT Then
                CType(cc.MinimumOffcoil, TPD.IProfileData).ClearModifiers()
                Dim modifier As TPD.ProfileDataModifierTable = CType(cc.MinimumOffcoil, TPD.IProfileData).AddModifierTable()
                modifier.Multiplier = TPD.tpdProfileDataModifierMultiplier.tpdPDMM_REPLACE
                modifier.Clear()
                modifier.SetVariable(1, TPD.tpdProfileDataVariableType.tpdPDVT_COOLING_LOAD_RATIO)
                modifier.AddPoint(0.5, sysup_higher - CoolingCoil.DeltaT + tpdxMisc.DeltaT_CfromF(5))
                modifier.AddPoint(0.6, sysup_higher - CoolingCoil.DeltaT)
            End If
        End If
        ' The maximum heating off-coil temperature is the tightest lower limit plus the heating
        ' DeltaT. Example: 22 + 10 = 32.
        CType(hc.MaximumOffcoil, TPD.IProfileData).Value = sysdown_lower + HeatingCoil.DeltaT

        Dim fa As TPD.Duct
        If PreHeatCoil.Enabled Then
            Dim phc As TPD.HeatingCoil = PreHeatCoil.Export(sys, True)
            phc.SetPosition(130, 100)
            fa = sys.AddDuct(j_fresh_air, 1, phc, 1)
            sys.AddDuct(phc, 1, he, 1)
        Else
            fa = sys.AddDuct(j_fresh_air, 1, he, 1)
        End If
        sys.AddDuct(he, 1, op, 1)
        If Type = SystemType.sysBaseline5 Then
            sys.AddDuct(op, 1, dxcc, 1)
            sys.AddDuct(dxcc, 1, hc, 1)
        Else
            sys.AddDuct(op, 1, cc, 1)


            sys.AddDuct(cc, 1, hc, 1)
        End If

        Dim sa As TPD.Duct = sys.AddDuct(hc, 1, freshfan, 1)

        Dim damper_passfan As TPD.Duct = sys.AddDuct(freshfan, 1, supply_airdampers, 1)
        sys.AddDuct(supply_airdampers, 1, zone_group, 1)

        ' to_il_damper is the return duct into the return dampers, and the extract pressure
        ' controller senses it.
        Dim to_il_damper As TPD.Duct = sys.AddDuct(zone_group, 1, ra_dampers, 1)
        to_il_damper.AddNode(680, 110)
        to_il_damper.AddNode(680, 260)


        ' Extract path: zone group → return dampers → extract fan → j_way, which then splits to
        ' the exchanger and the optimiser as in ExportUKBR.
        sys.AddDuct(ra_dampers, 1, extract_fan, 1)
        Dim back_to_optimiser As TPD.Duct = sys.AddDuct(extract_fan, 1, j_way, 1)

        back_to_optimiser.AddNode(250, 250)

        sys.AddDuct(j_way, 1, he, 2)

        sys.AddDuct(j_way, 1, op, 2)
        sys.AddDuct(he, 2, j_return_air, 1)

        ' Controllers
        Dim c_heat_min As TPD.Controller = sys.AddController : c_heat_min.Name = rm.GetString("LBL_HeatMin")
        Dim c_heat_group As TPD.Controller = sys.AddController : c_heat_group.Name = rm.GetString("LBL_HeatGroup")

        Dim c_cool_min As TPD.Controller = sys.AddController : c_cool_min.Name = rm.GetString("LBL_CoolMin")
        Dim c_cool_group As TPD.Controller = sys.AddController : c_cool_group.Name = rm.GetString("LBL_CoolGroup")
        Dim c_fan_pressure As TPD.Controller = sys.AddController : c_fan_pressure.Name = rm.GetString("LBL_FanPresure")
        Dim c_extract_pressure As TPD.Controller = sys.AddController : c_extract_pressure.Name = rm.GetString("LBL_ExtractPresure")
        Dim c_passthrough As TPD.Controller = sys.AddController : c_passthrough.Name = rm.GetString("LBL_PassThrough")

        Dim c_heating_off As TPD.Controller = sys.AddController : c_heating_off.Name = rm.GetString("LBL_Heating")
        Dim c_cooling_off As TPD.Controller = sys.AddController : c_cooling_off.Name = rm.GetString("LBL_Cooling")
        Dim c_not_cooling As TPD.Controller = sys.AddController : c_not_cooling.Name = rm.GetString("LBL_NotCooling")

        Dim c_max2HO As TPD.Controller = sys.AddController : c_max2HO.Name = rm.GetString("LBL_HeatingMin")
        Dim c_max2CO As TPD.Controller = sys.AddController : c_max2CO.Name = rm.GetString("LBL_Max")

        c_heat_min.SetPosition(370, 180)
        c_heat_group.SetPosition(540, 180)
        c_cool_min.SetPosition(330, 200)
        c_cool_group.SetPosition(570, 200)
        c_fan_pressure.SetPosition(440, 140)
        c_extract_pressure.SetPosition(460, 280)

        c_passthrough.SetPosition(320, 30)

        c_heating_off.SetPosition(600, 140)
        c_cooling_off.SetPosition(620, 160)
        c_not_cooling.SetPosition(510, 160)
        c_max2HO.SetPosition(570, 140)
        c_max2CO.SetPosition(540, 140)

        ' c_heat_min (MIN) controls hc through its single chain to c_heat_group. Below, c_cool_min
        ' gets ControlType MAX and drives the cooling coil through c_cool_group.
        Dim c_arc_heat_min As TPD.ControlArc = c_heat_min.AddControlArc(hc) : c_arc_heat_min.AddNode(360, 190)
        Dim c_arc_heat_group As TPD.ControlArc = c_heat_min.AddChainArc(c_heat_group) : c_arc_heat_group.AddNode(380, 190)

        Dim c_arc_cool_min As TPD.ControlArc
        If Type = SystemType.sysBaseline5 Then
            c_arc_cool_min = c_cool_min.AddControlArc(dxcc) : c_arc_cool_min.AddNode(320, 210)
        Else
            c_arc_cool_min = c_cool_min.AddControlArc(cc) : c_arc_cool_min.AddNode(320, 210)
        End If

        Dim c_arc_cool_group As TPD.ControlArc = c_cool_min.AddChainArc(c_cool_group) : c_arc_cool_group.AddNode(340, 210)

        Dim c_arc_pressure_fan As TPD.ControlArc = c_fan_pressure.AddControlArc(freshfan) : c_arc_pressure_fan.AddNode(410, 150)
        Dim c_arc_extract_fan As TPD.ControlArc = c_extract_pressure.AddControlArc(extract_fan) : c_arc_extract_fan.AddNode(420, 290)

        Dim c_arc_pass_he As TPD.ControlArc = c_passthrough.AddControlArc(he) : c_arc_pass_he.AddNode(180, 40)

        ' Supply dampers follow c_max2CO (MAX), which takes the larger of c_cooling_off and
        ' c_max2HO. c_max2HO (MIN) takes the smaller of c_heating_off and c_not_cooling. When
        ' ADT_eng is set, c_min_fresh_air is a third input to c_max2CO.
        Dim c_arc_heating_off As TPD.ControlArc = c_max2HO.AddChainArc(c_heating_off) : c_arc_heating_off.AddNode(580, 150)
        Dim c_arc_not_cooling As TPD.ControlArc = c_max2HO.AddChainArc(c_not_cooling) : c_arc_not_cooling.AddNode(580, 170)

        Dim c_arc_cooling_off As TPD.ControlArc = c_max2CO.AddChainArc(c_cooling_off) : c_arc_cooling_off.AddNode(550, 170)

        Dim c_arc_max2HO_max2CO As TPD.ControlArc = c_max2CO.AddChainArc(c_max2HO) : c_arc_max2HO_max2CO.AddNode(550, 150)

        Dim c_arc_max2CO_damper As TPD.ControlArc = c_max2CO.AddControlArc(supply_airdampers)

        ' Sensor Arcs
        Dim s_arc_supply_temp As TPD.SensorArc = c_heat_group.AddSensorArcToComponent(zone_group, 1) : s_arc_supply_temp.AddNode(645, 190)
        Dim s_arc_cool_temp As TPD.SensorArc = c_cool_group.AddSensorArcToComponent(zone_group, 1) : s_arc_cool_temp.AddNode(645, 210)

        Dim s_arc_fan_flow As TPD.SensorArc = c_extract_pressure.AddSensorArc(to_il_damper)
        s_arc_fan_flow.SensorPort = 778
        s_arc_fan_flow.AddNode(630, 290)

        ' s_arc_heating_hc becomes the sensor of c_cooling_off, and s_arc_cooling that of
        ' c_heating_off. Both read port 1 of zone_group.
        Dim s_arc_heating_hc As TPD.SensorArc = c_cooling_off.AddSensorArcToComponent(zone_group, 1) : s_arc_heating_hc.AddNode(645, 170)
        Dim s_arc_cooling As TPD.SensorArc = c_heating_off.AddSensorArcToComponent(zone_group, 1) : s_arc_cooling.AddNode(645, 150)
        ' c_not_cooling reads supply temperature on damper_passfan, after the fan.
        Dim s_arc_no_cooling_no_heating As TPD.SensorArc = c_not_cooling.AddSensorArc(damper_passfan)
        s_arc_no_cooling_no_heating.SensorPort = 875

        Dim s_arc_supply_air_for_optimiser As TPD.SensorArc = c_passthrough.AddSensorArc(sa) : s_arc_supply_air_for_optimiser.AddNode(380, 40)

        ' Set up control algorithms

        c_heat_min.ControlType = TPD.tpdControlType.tpdCTRL_MIN

        ' Per-zone heating ramp on the heating-load-active flow preset around 0 with band 0.5. The
        ' cooling group mirrors it with gradient +1.
        c_heat_group.ControlType = TPD.tpdControlType.tpdCTRL_RAMP
        c_heat_group.Setpoint = 0
        c_heat_group.Band = 0.5
        c_heat_group.Gradient = -1
        c_heat_group.Max = 1
        c_heat_group.Min = 0
        c_heat_group.SensorArc1 = s_arc_supply_temp
        c_heat_group.SensorType = TPD.tpdSensorType.tpdSENS_FLOW ' To avoid this going off 
        c_heat_group.SensorPresetType = TPD.tpdSensorPresetType.tpdSPT_HEATING_LOAD_ACTIVE

        c_cool_min.ControlType = TPD.tpdControlType.tpdCTRL_MAX

        c_cool_group.ControlType = TPD.tpdControlType.tpdCTRL_RAMP
        c_cool_group.Setpoint = 0
        c_cool_group.Band = 0.5
        c_cool_group.Gradient = 1
        c_cool_group.Max = 1
        c_cool_group.Min = 0
        c_cool_group.SensorArc1 = s_arc_cool_temp
        c_cool_group.SensorType = TPD.tpdSensorType.tpdSENS_FLOW 'This is for maximum heating and cooling
        c_cool_group.SensorPresetType = TPD.tpdSensorPresetType.tpdSPT_COOLING_LOAD_ACTIVE

        c_extract_pressure.ControlType = TPD.tpdControlType.tpdCTRL_RAMP
        c_extract_pressure.SensorType = TPD.tpdSensorType.tpdSENS_PRESSURE
        ' The extract setpoint is the offset plus 10. Example: offset 0 gives 10, and offset 170
        ' gives 180.
        c_extract_pressure.Setpoint = PressureOffset + 10
        c_extract_pressure.Band = 5
        c_extract_pressure.Gradient = 1
        c_extract_pressure.Min = 0
        c_extract_pressure.Max = 1
        c_extract_pressure.SensorArc1 = s_arc_fan_flow

        c_max2CO.ControlType = TPD.tpdControlType.tpdCTRL_MAX

        c_max2HO.ControlType = TPD.tpdControlType.tpdCTRL_MIN
        c_heating_off.ControlType = TPD.tpdControlType.tpdCTRL_RAMP
        c_heating_off.SensorType = TPD.tpdSensorType.tpdSENS_FLOW
        c_heating_off.SensorPresetType = TPD.tpdSensorPresetType.tpdSPT_HEATING_LOAD_ACTIVE
        c_heating_off.Setpoint = 0
        c_heating_off.Band = 0.5
        c_heating_off.Gradient = -1
        c_heating_off.Min = 0
        c_heating_off.Max = 1
        c_heating_off.SensorArc1 = s_arc_cooling

        c_cooling_off.ControlType = TPD.tpdControlType.tpdCTRL_RAMP
        c_cooling_off.SensorType = TPD.tpdSensorType.tpdSENS_FLOW
        c_cooling_off.SensorPresetType = TPD.tpdSensorPresetType.tpdSPT_COOLING_LOAD_ACTIVE
        c_cooling_off.Setpoint = 0
        c_cooling_off.Band = 0.5
        c_cooling_off.Gradient = 1
        c_cooling_off.Min = 0
        c_cooling_off.Max = 1
        c_cooling_off.SensorArc1 = s_arc_heating_hc

        c_not_cooling.ControlType = TPD.tpdControlType.tpdCTRL_RAMP
        c_not_cooling.SensorType = TPD.tpdSensorType.tpdSENS_TEMPERATURE
        ' Ramps on supply temperature one degree below the tightest lower limit. With a lower
        ' limit of 22 the setpoint is 21.
        c_not_cooling.Setpoint = sysdown_lower - 1
        c_not_cooling.Band = 0.5
        c_not_cooling.Gradient = 1
        c_not_cooling.Min = 0
        c_not_cooling.Max = 1
        c_not_cooling.SensorArc1 = s_arc_no_cooling_no_heating

        c_passthrough.ControlType = TPD.tpdControlType.tpdCTRL_PASSTHROUGH
        c_passthrough.Setpoint = 0
        c_passthrough.SensorArc1 = s_arc_supply_air_for_optimiser

        Dim c_flat_pressure As TPD.Controller = Nothing
        Dim c_min_fresh_air As TPD.Controller = Nothing


        ' For ASHRAE the supply fan stops sensing pressure. c_fan_pressure becomes a signal
        ' controller chained to c_flat_pressure (MAX), which chains c_max2CO, so fan output
        ' follows the damper signal with a floor of 0.1. c_min_fresh_air reads fresh air at
        ' zone_group.
        If ADT_eng Then
            c_min_fresh_air = sys.AddController : c_min_fresh_air.Name = rm.GetString("LBL_MinFreshAir")
            c_min_fresh_air.SetPosition(570, 140)
            c_min_fresh_air.SensorArc1 = c_min_fresh_air.AddSensorArcToComponent(zone_group, 1)

            c_max2CO.AddChainArc(c_min_fresh_air)

            c_min_fresh_air.SensorType = TPD.tpdSensorType.tpdSENS_FRESH_AIR
            c_min_fresh_air.Setpoint = 0
            c_min_fresh_air.Band = 1
            c_min_fresh_air.Gradient = -1
            c_flat_pressure = sys.AddController : c_flat_pressure.SetPosition(470, 140)
            c_flat_pressure.AddChainArc(c_max2CO)
            c_flat_pressure.ControlType = TPD.tpdControlType.tpdCTRL_MAX
            c_fan_pressure.AddChainArc(c_flat_pressure)
            c_fan_pressure.ControlType = TPD.tpdControlType.tpdCTRL_SIGNAL
            c_fan_pressure.Setpoint = 0.99
            c_fan_pressure.Band = 0.09
            c_fan_pressure.Gradient = 1
            c_fan_pressure.Min = 0.1
            c_fan_pressure.Max = 1
        Else
            ' The supply fan ramps on pressure after the fan. Example: supply drop 395 with offset
            ' 0 gives 400, and supply drop 195 with offset 170 gives 370.
            Dim s_arc_supply_pressure As TPD.SensorArc = c_fan_pressure.AddSensorArc(damper_passfan)
            s_arc_supply_pressure.AddNode(490, 150)

            c_fan_pressure.ControlType = TPD.tpdControlType.tpdCTRL_RAMP
            c_fan_pressure.SensorType = TPD.tpdSensorType.tpdSENS_PRESSURE
            c_fan_pressure.Setpoint = DesignPressureDrop_supply + PressureOffset + 5
            c_fan_pressure.Band = 5
            c_fan_pressure.Gradient = -1
            c_fan_pressure.Min = 0
            c_fan_pressure.Max = 1
            c_fan_pressure.SensorArc1 = s_arc_supply_pressure
        End If

        Dim c_optimiser As TPD.Controller = Nothing
        Dim c_fresh_min As TPD.Controller = Nothing ' Required as ASHRAE systems use a fresh min set point but still able to run lights etc when unoccupied
        Dim c_ashrae_min As TPD.Controller = Nothing ' Can't have it fix minimum flow as OA temperature can change so the optimiser has to alter the minimum flow.
        Dim c_high_limit_shutoff As TPD.Controller = Nothing
        ' The optimiser wiring is the same as in ExportUKBR; only c_ashrae_min is drawn at a
        ' different x position.
        If IsAshrae Then
            c_optimiser = sys.AddController
            c_fresh_min = sys.AddController
            c_ashrae_min = sys.AddController
            c_high_limit_shutoff = sys.AddController

            c_optimiser.SetPosition(270, 60)
            c_fresh_min.SetPosition(200, 60)
            c_ashrae_min.SetPosition(370, 60)
            c_high_limit_shutoff.SetPosition(280, 180)

            c_optimiser.AddControlArc(op)
            Dim c_optimiser_to_combiner As TPD.ControlArc = c_optimiser.AddChainArc(c_fresh_min)
            Dim c_optimiser_to_ashrae As TPD.ControlArc = c_optimiser.AddChainArc(c_ashrae_min)
            Dim c_optimiser_to_high_limit_shutoff As TPD.ControlArc = c_optimiser.AddChainArc(c_high_limit_shutoff)

            c_optimiser_to_combiner.AddNode(270, 70)
            c_optimiser_to_ashrae.AddNode(270, 70)
            c_optimiser_to_high_limit_shutoff.AddNode(300, 80)

            Dim s_arc_supply_for_ashrae As TPD.SensorArc = c_ashrae_min.AddSensorArc(sa)
            Dim s_arc_fa_for_ashrae As TPD.SensorArc = c_fresh_min.AddSensorArc(fa)

            s_arc_supply_for_ashrae.AddNode(380, 70)
            s_arc_fa_for_ashrae.AddNode(140, 70)

            c_optimiser.ControlType = TPD.tpdControlType.tpdCTRL_SPLIT
            c_optimiser_to_combiner.ControlPort = 0
            c_optimiser_to_high_limit_shutoff.ControlPort = 1
            c_optimiser_to_ashrae.ControlPort = 2

            c_fresh_min.ControlType = TPD.tpdControlType.tpdCTRL_RAMP
            c_fresh_min.SensorType = TPD.tpdSensorType.tpdSENS_TEMPERATURE
            c_fresh_min.Setpoint = Optimiser.HighLimitShutoff
            c_fresh_min.Band = 0.01
            c_fresh_min.Gradient = 1
            c_fresh_min.SensorArc1 = s_arc_fa_for_ashrae
            If Optimiser.Behaviour = MixingBoxType.MixingBox Then
                c_fresh_min.Min = 1
            End If


            c_high_limit_shutoff.ControlType = TPD.tpdControlType.tpdCTRL_PASSTHROUGH
            c_high_limit_shutoff.Setpoint = 0
            c_high_limit_shutoff.SensorType = TPD.tpdSensorType.tpdSENS_TEMPERATURE
            c_high_limit_shutoff.SensorArc1 = c_high_limit_shutoff.AddSensorArc(back_to_optimiser)

            c_ashrae_min.ControlType = TPD.tpdControlType.tpdCTRL_PASSTHROUGH
            c_ashrae_min.Setpoint = 0
            c_ashrae_min.SensorType = TPD.tpdSensorType.tpdSENS_TEMPERATURE
            c_ashrae_min.SensorArc1 = s_arc_supply_for_ashrae
        Else
            If LaunchClient = LaunchClientType.UKBRStudio And Optimiser.Behaviour = MixingBoxType.MixingBox Then
                'UKBR - don't add ctrl in this case
            Else
                c_optimiser = sys.AddController
                c_optimiser.SetPosition(320, 70)
                Dim s_arc_optimiser As TPD.SensorArc = c_optimiser.AddSensorArc(sa)
                s_arc_optimiser.AddNode(380, 80)
                Dim c_arc_optimiser As TPD.ControlArc = c_optimiser.AddControlArc(op) : c_arc_optimiser.AddNode(270, 80)
                If Optimiser.Behaviour = MixingBoxType.Optimiser Then
                    c_optimiser.ControlType = TPD.tpdControlType.tpdCTRL_PASSTHROUGH
                    c_optimiser.Name = rm.GetString("LBL_PassThroughOp")
                Else

                    c_optimiser.ControlType = TPD.tpdControlType.tpdCTRL_RAMP
                    c_optimiser.Min = 1
                    c_optimiser.Max = 1
                End If

                c_optimiser.Setpoint = 0
                c_optimiser.SensorArc1 = s_arc_optimiser

            End If
        End If
        ' Controllers that exist only under ADT_eng or IsAshrae get day types under the same
        ' flags. c_optimiser gets them under the same test that created it.
        For i As Integer = 1 To CType(doc.EnergyCentre, TPD.IEnergyCentre).GetCalendar.GetDayTypeCount
            Dim dt As TPD.PlantDayType = CType(doc.EnergyCentre, TPD.IEnergyCentre).GetCalendar.GetDayType(i)

            ' Add the day type to all the controllers
            c_heat_min.AddDayType(dt)
            c_heat_group.AddDayType(dt)
            c_cool_min.AddDayType(dt)
            c_cool_group.AddDayType(dt)
            c_passthrough.AddDayType(dt)
            c_fan_pressure.AddDayType(dt)
            c_extract_pressure.AddDayType(dt)

            c_heating_off.AddDayType(dt)
            c_cooling_off.AddDayType(dt)
            c_not_cooling.AddDayType(dt)
            c_max2HO.AddDayType(dt)
            c_max2CO.AddDayType(dt)
            If ADT_eng Then
                c_flat_pressure.AddDayType(dt)
                c_min_fresh_air.AddDayType(dt)
            End If
            If IsAshrae Then
                c_fresh_min.AddDayType(dt)
                c_optimiser.AddDayType(dt)
                c_high_limit_shutoff.AddDayType(dt)
                c_ashrae_min.AddDayType(dt)
            Else
                If Not (LaunchClient = LaunchClientType.UKBRStudio And Optimiser.Behaviour = MixingBoxType.MixingBox) Then
                    c_optimiser.AddDayType(dt)
                End If
            End If

        Next

        ' Now export the actual comp group
        Dim outputs(1) As TPD.SystemComponent
        outputs(0) = supply_airdampers
        outputs(1) = zone_group

        ' Seven per-zone controllers. When ADT_eng is set, ReDim Preserve grows the array to eight
        ' for c_min_fresh_air and keeps entries 0 to 6.
        Dim ctrls(6) As TPD.Controller
        ctrls(0) = c_heat_group
        ctrls(1) = c_cool_group

        ctrls(2) = c_cooling_off
        ctrls(3) = c_heating_off
        ctrls(4) = c_not_cooling
        ctrls(5) = c_max2HO
        ctrls(6) = c_max2CO
        If ADT_eng Then
            ReDim Preserve ctrls(7)
            ctrls(7) = c_min_fresh_air

        End If
        Dim grp As TPD.ComponentGroup = sys.AddGroup(outputs, ctrls)
        grp.SetMultiplicity(Members.Count)

        ' Now set all the real duct branches

        If Type = SystemType.sysBaseline5 Then

            For Each mem As npoPackVAVReheatMember In Members
                mem.Damper.Name = String.Format(rm.GetString("FMT_NameDamper"), mem.Zone.Name)
                ' Same damper and zone pairing as in ExportUKBR: components 2 + 2k + 1 and 2 + 2k
                ' + 2 for member index k.
                Dim dmp As TPD.Damper = mem.Damper.Export(grp.GetComponent(2 + Members.IndexOf(mem) * 2 + 1), False)

                Dim tpd_zone As TPD.SystemZone = mem.Zone.Export(grp.GetComponent(2 + Members.IndexOf(mem) * 2 + 2), False)

                Dim zra As TPD.ZoneComponent = mem.Radiator.Export(tpd_zone, True)
                If CoolingCoil.DesignCondition IsNot Nothing Then
                    If mem.Radiator.Type = rm.GetString("LBL_Radiator") Then
                        Dim z_radiator As TPD.Radiator = zra
                        CType(z_radiator.Duty, TPD.ISizedVariable).AddDesignCondition(CoolingCoil.DesignCondition.TPDObject)
                    Else
                        Dim z_radiator As TPD.Radiator = zra
                        CType(z_radiator.Duty, TPD.ISizedVariable).AddDesignCondition(CoolingCoil.DesignCondition.TPDObject)
                    End If

                End If

                CType(dmp, TPD.IDamper).Capacity = CType(mem.Zone.GetZoneLoad(CType(sys.GetPlantRoom, TPD.IPlantRoom).GetEnergyCentre), TPD.IZoneLoad).FloorArea
                ' Each member damper gets the supply damper design drop computed at the start.
                CType(dmp, TPD.IDamper).DesignPressureDrop = DesignPressureDrop_supply
                sys.Multiplicity = mem.Multiplicity
                ' Here the sized zone flow settings apply for any launch client.
                If mem.FreshAirFan.FanType = FanType.Sized Then
                    CType(tpd_zone.FlowRate, TPD.ISizedFlowVariable).SizeValue1 = mem.HeatingCoil.DeltaT
                    CType(tpd_zone.FlowRate, TPD.ISizedFlowVariable).SizeValue2 = mem.CoolingCoil.DeltaT
                End If
                If IsAshrae Then
                    ' ASHRAE zones size fresh air by the tpdDENSFLOWAREA method, using the value
                    ' FlowPerArea_LSM2fromCFMft(0.4) returns.
                    CType(tpd_zone.FreshAir, TPD.ISizedFlowVariable).Type = TPD.tpdSizedVariable.tpdSV_SIZED
                    CType(tpd_zone.FreshAir, TPD.ISizedFlowVariable).Method = TPD.tpdSizeFlowMethod.tpdDENSFLOWAREA
                    CType(tpd_zone.FreshAir, TPD.ISizedFlowVariable).SizeValue1 = tpdxMisc.FlowPerArea_LSM2fromCFMft(0.4)
                End If
            Next
        Else
            For Each mem As sysVAVMember In Members
                mem.Damper.Name = String.Format(rm.GetString("FMT_NameDamper"), mem.Zone.Name)
                Dim dmp As TPD.Damper = mem.Damper.Export(grp.GetComponent(2 + Members.IndexOf(mem) * 2 + 1), False)

                Dim tpd_zone As TPD.SystemZone = mem.Zone.Export(grp.GetComponent(2 + Members.IndexOf(mem) * 2 + 2), False)

                Dim zra As TPD.ZoneComponent = mem.Radiator.Export(tpd_zone, True)
                If CoolingCoil.DesignCondition IsNot Nothing Then
                    If mem.Radiator.Type = rm.GetString("LBL_Radiator") Then
                        Dim z_radiator As TPD.Radiator = zra
                        CType(z_radiator.Duty, TPD.ISizedVariable).AddDesignCondition(CoolingCoil.DesignCondition.TPDObject)
                    Else
                        Dim z_radiator As TPD.Radiator = zra
                        CType(z_radiator.Duty, TPD.ISizedVariable).AddDesignCondition(CoolingCoil.DesignCondition.TPDObject)
                    End If

                End If

                CType(dmp, TPD.IDamper).Capacity = CType(mem.Zone.GetZoneLoad(CType(sys.GetPlantRoom, TPD.IPlantRoom).GetEnergyCentre), TPD.IZoneLoad).FloorArea
                CType(dmp, TPD.IDamper).DesignPressureDrop = DesignPressureDrop_supply
                ' Non-baseline member dampers also get a fractional minimum flow type.
                CType(dmp, TPD.IDamper).MinimumFlowType = TPD.tpdFlowRateType.tpdFRT_FRACTION


                sys.Multiplicity = mem.Multiplicity
                If mem.FreshAirFan.FanType = FanType.Sized Then
                    CType(tpd_zone.FlowRate, TPD.ISizedFlowVariable).SizeValue1 = mem.HeatingCoil.DeltaT
                    CType(tpd_zone.FlowRate, TPD.ISizedFlowVariable).SizeValue2 = mem.CoolingCoil.DeltaT
                End If
                If IsAshrae Then
                    CType(tpd_zone.FreshAir, TPD.ISizedFlowVariable).Type = TPD.tpdSizedVariable.tpdSV_SIZED
                    CType(tpd_zone.FreshAir, TPD.ISizedFlowVariable).Method = TPD.tpdSizeFlowMethod.tpdDENSFLOWAREA
                    CType(tpd_zone.FreshAir, TPD.ISizedFlowVariable).SizeValue1 = tpdxMisc.FlowPerArea_LSM2fromCFMft(0.4)
                End If
            Next
        End If


        ' The same flow-type rules close ExportUKBR. Here a sized supply fan also gives ra_dampers
        ' a design flow from attached zones.
        If Optimiser.FlowType = FanType.Sized Then
            CType(op, TPD.IOptimiser).MinFreshAirType = TPD.tpdFlowRateType.tpdFRT_PCDESIGN
            freshfan.MinimumFlowType = TPD.tpdFlowRateType.tpdFRT_PCDESIGN
            extract_fan.MinimumFlowType = TPD.tpdFlowRateType.tpdFRT_PCDESIGN
        Else
            CType(freshfan.MinimumFlowRate, TPD.ISizedFlowVariable).Value = CType(CType(op, TPD.IOptimiser).MinFreshAirRate, TPD.ISizedFlowVariable).Value
            CType(extract_fan.MinimumFlowRate, TPD.ISizedFlowVariable).Value = CType(CType(op, TPD.IOptimiser).MinFreshAirRate, TPD.ISizedFlowVariable).Value
        End If
        If FreshAirFan.FanType = FanType.Sized Then
            freshfan.DesignFlowType = TPD.tpdFlowRateType.tpdFRT_ATTACHED_ZONES
            extract_fan.DesignFlowType = TPD.tpdFlowRateType.tpdFRT_ATTACHED_ZONES
            ra_dampers.DesignFlowType = TPD.tpdFlowRateType.tpdFRT_ATTACHED_ZONES
            CType(op, TPD.IOptimiser).DesignFlowType = TPD.tpdFlowRateType.tpdFRT_ATTACHED_ZONES
        End If

    End Sub

    ''' <summary>
    ''' Creates a new sysVAV and fills it through CloneInto. A subclass passes its own new instance,
    ''' so its Type decides which member class the Zones setter builds.
    ''' </summary>
    Public Overrides Function Clone(ByVal zoneMap As System.Collections.Generic.Dictionary(Of String, Zone), ByVal grps As System.Collections.Generic.Dictionary(Of BaseGroup, BaseGroup), ByVal dcs As System.Collections.Generic.Dictionary(Of DesignCondition, DesignCondition)) As HVACSystem
        Return CloneInto(New sysVAV, zoneMap, grps, dcs)
    End Function

    ''' <summary>
    ''' Copies this system into result, a new system of its own type. A baseline subclass gives it
    ''' with its circuits set, since its Zones setter sets the members up on them with its
    ''' defaults; the components are copied after that, so they keep this system's values.
    ''' </summary>
    Protected Function CloneInto(ByVal result As sysVAV, ByVal zoneMap As System.Collections.Generic.Dictionary(Of String, Zone), ByVal grps As System.Collections.Generic.Dictionary(Of BaseGroup, BaseGroup), ByVal dcs As System.Collections.Generic.Dictionary(Of DesignCondition, DesignCondition)) As HVACSystem
        result.Description = Me.Description
        result.Multiplicity = Me.Multiplicity
        result.Name = Me.Name
        ' The GUID is copied as well, so the original and the copy share it until the copy is
        ' exported.
        result.GUID = Me.GUID
        result.ExcludeFromExport = Me.ExcludeFromExport


        ' Now the zones
        Dim newZones As New System.Collections.ObjectModel.Collection(Of Zone)
        For Each z As Zone In Zones
            ' zoneMap must hold every current zone's GUID; indexing a Dictionary with a missing
            ' key throws KeyNotFoundException.
            newZones.Add(zoneMap(z.GUID))
        Next
        ' The copy's members point at the mapped zones, and the Zones setter points those zones at
        ' the copy.
        result.Zones = newZones

        result.ExtractFan = Me.ExtractFan.Clone(result, Nothing, dcs, grps)
        result.FreshAirFan = Me.FreshAirFan.Clone(result, Nothing, dcs, grps)
        result.Exchanger = Me.Exchanger.Clone(result, Nothing, dcs, grps)
        result.Optimiser = Me.Optimiser.Clone(result, Nothing, dcs, grps)
        result.HeatingCoil = Me.HeatingCoil.Clone(result, Nothing, dcs, grps)
        result.CoolingCoil = Me.CoolingCoil.Clone(result, Nothing, dcs, grps)
        result.PreHeatCoil = Me.PreHeatCoil.Clone(result, Nothing, dcs, grps)

        ' Rebuilds Components from the cloned fields and sets both coils' HasSetpoint back to
        ' True.
        result.InitComponents()

        ' Each copied member is matched by its zone's GUID against this system's members. This
        ' relies on each mapped zone carrying the same GUID as the zone it replaces.
        For Each smem As HVACSystemMember In result.Members
            ' Object, since baseline 5 branches are npoPackVAVReheatMember (see Zones).
            Dim mem As Object = smem
            Dim or_mem As Object = Me.FindMemberByGUID(mem.Zone.GUID)
            mem.Description = or_mem.Description
            mem.Radiator = or_mem.Radiator.Clone(result, Nothing, dcs, grps)
            mem.Damper = or_mem.Damper.Clone(result, Nothing, dcs, grps)
            mem.Zone.System = result
            mem.InitComponents()
        Next

        ' RegsObject is cloned only when present; otherwise the copy keeps whatever its
        ' constructor left.
        If Me.RegsObject IsNot Nothing Then result.RegsObject = Me.RegsObject.Clone()

        Return result
    End Function

    ''' <summary>
    ''' Optimiser.TPDObject must already exist. The schedule mode is data-driven, switched to ASHRAE
    ''' mode when IsAshrae. For non-UKBR clients with a mixing box, the schedule just set is removed
    ''' again.
    ''' </summary>
    Public Overrides Sub ApplyOccupancySchedule(ByVal sched As TPD.PlantSchedule)
        Optimiser.TPDObject.SetSchedule(sched)
        Optimiser.TPDObject.ScheduleMode = TPD.tpdOptimiserScheduleMode.tpdOSM_DATA
        If IsAshrae Then
            Optimiser.TPDObject.ScheduleMode = TPD.tpdOptimiserScheduleMode.tpdOSM_ASHRAE
        End If
        If (LaunchClient <> LaunchClientType.UKBRStudio) And Optimiser.Behaviour = MixingBoxType.MixingBox Then Optimiser.TPDObject.RemoveSchedule() 'UKBR - remove mixing box
    End Sub

    ''' <summary>
    ''' Copies fan SFP and heat gain factors and exchanger efficiencies into the store, flags each
    ''' group as set, and then applies AmendForUKBR for UKBR. An exception while reading Members(0),
    ''' or anywhere else in the block, hands the work to the base version. Values and flags already
    ''' written before the exception stay in the store.
    ''' </summary>
    Public Overrides Sub UpdatePropertyTransferStore()
        Try
            Dim mem As sysVAVMember = Members(0)

            Me.PropertyTransferStore.SupplyFanSet = True
            Me.PropertyTransferStore.SupplyFanSFP = FreshAirFan.SFP
            Me.PropertyTransferStore.SupplyFanHeatGain = FreshAirFan.HeatGainFactor

            Me.PropertyTransferStore.ExtractFanSet = True
            Me.PropertyTransferStore.ExtractFanSFP = ExtractFan.SFP
            Me.PropertyTransferStore.ExtractFanHeatGain = ExtractFan.HeatGainFactor

            Me.PropertyTransferStore.ExchangerSet = True
            Me.PropertyTransferStore.ExchangerSensEff = Exchanger.SensibleEfficiency
            Me.PropertyTransferStore.ExchangerLateEff = Exchanger.LatentEfficiency
            If LaunchClient = LaunchClientType.UKBRStudio Then
                PropertyTransferStore.AmendForUKBR()
            End If

        Catch ex As Exception
            MyBase.UpdatePropertyTransferStore()
        End Try
    End Sub

    ''' <summary>
    ''' The reverse of UpdatePropertyTransferStore: each group is applied only when its flag is set.
    ''' An exception falls back to the base version, and anything already applied stays applied.
    ''' </summary>
    Public Overrides Sub ApplyPropertyTransferStore()
        Try
            With Me.PropertyTransferStore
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
    ''' Supplies every label and name in this class. VB runs field initialisers before the
    ''' constructor body, so rm is ready when New names the components.
    ''' </summary>
    Private rm As System.Resources.ResourceManager = My.Resources.ResourceManager

#End Region

#End Region

    ''' <summary>
    ''' Makes sure a preheat coil exists and is listed in Components before the base class
    ''' serialises. It then reads or writes each component under its own element name.
    ''' </summary>
    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        If PreHeatCoilField Is Nothing Then
            PreHeatCoilField = New compPreHeat
            InitComponents()
        End If

        MyBase.Serialise(node)

        ' These element names are the keys in the stored XML; changing one changes where that
        ' component is read and written.
        node.Serialise(Of compExchanger)("Exchanger", ExchangerField)
        node.Serialise(Of compFan)("FreshAirFan", FreshAirFanField)
        node.Serialise(Of compFan)("ExtractFan", ExtractFanField)
        node.Serialise(Of compOptimiser)("Optimiser", OptimiserField)
        node.Serialise(Of compHeatCoil)("HeatingCoil", HeatingCoilField)
        node.Serialise(Of compCoolCoil)("CoolingCoil", CoolingCoilField)
        node.Serialise(Of compPreHeat)("PreHeatCoil", PreHeatCoilField)

        ' After a read, Components is rebuilt from the current fields, and both coils' HasSetpoint
        ' is set to True whatever was loaded.
        If node.Type = XmlWrapper.WRType.Read Then InitComponents()
    End Sub
End Class
