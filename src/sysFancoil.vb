' Models a fan-coil HVAC system in which each zone has its own sysFancoilMember holding fans,
' coils, an exchanger and a preheat coil. The Zones setter, AddZone and Clone keep Members in step
' with Zones, one member per zone. Export picks a layout by launch client. ExportUKBR writes one
' plant system per member. ExportOther writes a single system with a replicated component group
' and one fan-coil unit per member. The property transfer store reads its settings from the first
' member and writes them back to every member. Serialise stores the ECVAV flag and reinitialises
' components when reading.
Imports HTMLssParams
Imports System.ComponentModel
Imports System.Runtime.InteropServices

Partial Public Class sysFancoil
    Inherits HVACSystem

#Region "Vars"
    ''' <summary>
    ''' Resource lookup used by TypeStr to produce the localised system label.
    ''' </summary>
    Dim rm As System.Resources.ResourceManager = My.Resources.ResourceManager
#End Region

#Region "Constructors"
#End Region

#Region "Properties"

    <OurCategory("LBL_System")> _
   <Browsable(False)> _
   Public Overrides ReadOnly Property Type() As tpdxEnums.SystemType
        Get
            Return tpdxEnums.SystemType.sysFancoil
        End Get
    End Property

    <Browsable(False)> _
Public Overrides ReadOnly Property TypeStr() As String
        Get
            ' Localised label; both export paths put it at the front of the exported system name.
            Return rm.GetString("LBL_Fancoil")
        End Get
    End Property

    ' ECVAV
    Dim ECVAVField As Boolean = False
    ''' <summary>
    ''' When set, ExportUKBR adds an extra zone-temperature controller on the terminal fan, and
    ''' ExportOther gives each fan-coil unit the HeatFlowMinimum control method instead of
    ''' Modulating. Serialise persists it.
    ''' </summary>
    <OurCategory("LBL_System")> _
    Public Overridable Property ECVAV() As Boolean
        Get
            Return ECVAVField
        End Get
        Set(value As Boolean)
            ECVAVField = value
        End Set
    End Property

#End Region

#Region "Methods"
    ''' <summary>
    ''' This gets overridden because members are no longer one-to-one with zones
    ''' </summary>
    <Browsable(False)> _
    <OurCategory("LBL_System")> _
    Public Overrides Property Zones() As Collections.ObjectModel.Collection(Of Zone)
        Get
            ' The getter returns the backing field directly, while the setter goes through the
            ' base and then reconciles Members with the new zones.
            Return ZonesField
        End Get
        Set(value As Collections.ObjectModel.Collection(Of Zone))
            ' The base setter stores the collection first, so both loops below see the new Zones
            ' rather than the old ones.
            MyBase.Zones = value

            'try to strip redundant members. correct cloned system from here
            For i As Integer = Members.Count - 1 To 0 Step -1
                Dim sysMem As sysFancoilMember = Members(i)
                If Zones.Contains(sysMem.Zone) = False Then Members.Remove(sysMem)
            Next

            'add uncorrelated zones
            For i As Integer = Zones.Count - 1 To 0 Step -1
                Dim z As Zone = Zones(i)
                z.System = Me
                Dim zone_exists As Boolean = False

                ' Matches by reference identity (Is), so a different Zone object with the same
                ' data counts as a different zone.
                For j As Integer = 0 To Members.Count - 1
                    If Members(j).Zone Is z Then
                        zone_exists = True
                        Exit For
                    End If
                Next

                If zone_exists = False Then
                    Dim m As New sysFancoilMember(Me, False)
                    m.Zone = z
                    Members.Add(m)
                End If
            Next


        End Set
    End Property


    Public Overrides Sub AddZone(_zone As Zone)
        ' Adding a zone that is already present does nothing, which keeps exactly one member per
        ' zone.
        If Zones.Contains(_zone) Then Exit Sub

        Zones.Add(_zone)
        _zone.System = Me

        Dim zone_exists As Boolean = False
        For j As Integer = 0 To Members.Count - 1
            If Members(j).Zone Is _zone Then
                zone_exists = True
                Exit For
            End If
        Next

        ' A member already tied to this zone is reused unchanged; otherwise a new one is built.
        If zone_exists = False Then
            Dim m As New sysFancoilMember(Me, False)
            m.Zone = _zone

            ' With at least one member, the first member acts as a template for the new one. With
            ' no members, the new member keeps its default components.
            If Members.Count > 0 Then
                ' Each component is cloned with this system as owner and no design-condition or
                ' group maps, unlike Clone, which passes dcs and grps. Group links are copied
                ' separately below.
                Dim proto As sysFancoilMember = Members.First()

                m.Description = m.Description

                'clones
                m.ExtractFan = proto.ExtractFan.Clone(Me, Nothing, Nothing, Nothing)
                m.FreshAirFan = proto.FreshAirFan.Clone(Me, Nothing, Nothing, Nothing)
                m.TerminalFan = proto.TerminalFan.Clone(Me, Nothing, Nothing, Nothing)
                m.HeatingCoil = proto.HeatingCoil.Clone(Me, Nothing, Nothing, Nothing)
                m.CoolingCoil = proto.CoolingCoil.Clone(Me, Nothing, Nothing, Nothing)
                m.Exchanger = proto.Exchanger.Clone(Me, Nothing, Nothing, Nothing)
                m.PreHeatCoil = proto.PreHeatCoil.Clone(Me, Nothing, Nothing, Nothing)

                'elec groups
                If Not proto.ExtractFan.ElecGroup Is Nothing Then
                    ' Groups are shared rather than cloned: a new component joins the same
                    ' electrical, heating or cooling group as the template's, and only when the
                    ' template has one.
                    m.ExtractFan.ElecGroup = proto.ExtractFan.ElecGroup
                End If
                If Not proto.FreshAirFan.ElecGroup Is Nothing Then
                    m.FreshAirFan.ElecGroup = proto.FreshAirFan.ElecGroup
                End If
                If Not proto.TerminalFan.ElecGroup Is Nothing Then
                    m.TerminalFan.ElecGroup = proto.TerminalFan.ElecGroup
                End If
                'heating groups
                If Not proto.HeatingCoil.HeatingGroup Is Nothing Then
                    m.HeatingCoil.HeatingGroup = proto.HeatingCoil.HeatingGroup
                End If
                'cooling groups
                If Not proto.CoolingCoil.CoolGroup Is Nothing Then
                    m.CoolingCoil.CoolGroup = proto.CoolingCoil.CoolGroup
                End If
                If Not proto.PreHeatCoil.HeatingGroup Is Nothing Then
                    m.PreHeatCoil.HeatingGroup = proto.PreHeatCoil.HeatingGroup
                End If

                ' Coil parents and the zone's system are set after InitComponents, so these
                ' assignments are the ones that stand afterwards.
                m.InitComponents()
                'set objects
                m.HeatingCoil.ParentObject = Me
                m.CoolingCoil.ParentObject = Me

                'set member zone system again
                m.Zone.System = Me

            End If


            ' The member is added only after setup, and new members go at the end, so
            ' Members.First stays the template for later additions.
            Members.Add(m)
        End If

    End Sub

    Public Overrides Sub Export(doc As TPD.TPDDoc, plant As TPD.PlantRoom)
        ' Only the UKBR Studio client gets one plant system per zone. Every other client gets the
        ' grouped export.
        If tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
            ExportUKBR(doc, plant)
        Else
            ExportOther(doc, plant)
        End If

    End Sub

    ''' <summary>
    ''' Writes a separate plant system for each member, with that member's multiplicity, named after
    ''' its zone. The member's GUID is replaced by the new system's GUID, linking the two.
    ''' </summary>
    Public Sub ExportUKBR(doc As TPD.TPDDoc, plant As TPD.PlantRoom)
        Dim sm As sysFancoilMember
        Dim ft As TPD.Duct, fton As TPD.Duct, fheat As TPD.Duct, fret As TPD.Duct, fext As TPD.Duct
        Dim c1 As TPD.ControlArc
        Dim s_ch As TPD.SensorArc, s_chh As TPD.SensorArc
        Dim ph As TPD.HeatingCoil

        Dim dt As TPD.PlantDayType, s As TPD.System
        For Each sm In Members
            'do some initialisation
            sm.ExtractFan.FlowRate = sm.FreshAirFan.FlowRate
            'add a system to the plant
            s = plant.AddSystem()
            sm.GUID = s.GUID
            s.Multiplicity = sm.Multiplicity
            s.Name = TypeStr & " - " & sm.Zone.Name

            'first add the junctions. This will not overlap with other system objects
            Dim j1 As TPD.Junction = s.AddJunction()
            ' Judged by the ducts below: j1 is the fresh-air inlet, j2 the exhaust outlet, j3
            ' mixes fresh air with recirculated air, and j4 splits the zone return.
            Dim j2 As TPD.Junction = s.AddJunction()
            Dim j3 As TPD.Junction = s.AddJunction()
            Dim j4 As TPD.Junction = s.AddJunction()

            'add the ECCs
            Dim he As TPD.HeatingCoil = sm.HeatingCoil.Export(s, True)
            Dim ce As TPD.CoolingCoil = sm.CoolingCoil.Export(s, True)
            Dim ex As TPD.Exchanger = sm.Exchanger.Export(s, True)
            Dim ff As TPD.Fan = sm.FreshAirFan.Export(s, True)
            Dim ef As TPD.Fan = sm.ExtractFan.Export(s, True)
            Dim faa As TPD.Fan = sm.TerminalFan.Export(s, True)

            'add the zone connections
            Dim mzone As TPD.SystemZone = sm.Zone.Export(s, True)

            'add the controllers
            Dim co As TPD.Controller = s.AddController()
            ' co drives the heating coil and c2 the cooling coil, both from zone temperature. ca
            ' is a VAV controller on the exchanger that chains mcon (fresh versus extract duct
            ' flow) and m1 (flow after the cooling coil versus into it).
            Dim c2 As TPD.Controller = s.AddController()
            Dim mcon As TPD.Controller = s.AddController()
            Dim m1 As TPD.Controller = s.AddController()
            Dim ca As TPD.Controller = s.AddController()

            'set position of added objects
            j1.SetPosition(100, 110)
            ' Drawing coordinates only. The heating coil (x 480) sits right of the cooling coil (x
            ' 440), matching the supply order ce then he.
            j2.SetPosition(100, 190)
            j3.SetPosition(360, 100)
            j4.SetPosition(360, 200)
            he.SetPosition(480, 90)
            ce.SetPosition(440, 90)
            ex.SetPosition(160, 100)
            ff.SetPosition(240, 100)
            ef.SetPosition(240, 190)
            faa.SetPosition(520, 90)
            mzone.SetPosition(630, 70)

            co.SetPosition(590, 130)
            c2.SetPosition(560, 150)
            mcon.SetPosition(150, 280)
            m1.SetPosition(380, 280)
            ca.SetPosition(265, 250)

            'set direction of appropriate components
            ef.SetDirection(TPD.tpdDirection.tpdDirection_E)
            j2.SetDirection(TPD.tpdDirection.tpdDirection_E)
            j4.SetDirection(TPD.tpdDirection.tpdDirection_E)

            ' With preheat, ft is the duct from the preheat coil into exchanger port 1; without
            ' it, ft runs straight from j1. Either way mcon senses the flow entering the
            ' exchanger.
            If sm.PreHeatCoil.Enabled Then
                'add it and connect it.
                ph = sm.PreHeatCoil.Export(s, True)
                ph.SetPosition(130, 100)
                s.AddDuct(j1, 1, ph, 1)
                ft = s.AddDuct(ph, 1, ex, 1)
            Else
                'connect the input junction to the exchanger
                ft = s.AddDuct(j1, 1, ex, 1)
            End If

            'connect the components and zone with ducts
            s.AddDuct(ex, 1, ff, 1)
            ' Supply runs ex → ff → j3 → ce → he → faa → zone. The return from the zone reaches
            ' j4, which feeds both the recirculation duct back to j3 and the extract fan, which
            ' goes through exchanger port 2 to exhaust at j2.
            s.AddDuct(ff, 1, j3, 1)
            fton = s.AddDuct(j3, 1, ce, 1)
            fheat = s.AddDuct(ce, 1, he, 1)
            s.AddDuct(he, 1, faa, 1)
            s.AddDuct(faa, 1, mzone, 1)
            fret = s.AddDuct(mzone, 1, j4, 1)
            s.AddDuct(j4, 1, j3, 1)

            'connect fan to junctions
            s.AddDuct(j4, 1, ef, 1)
            fext = s.AddDuct(ef, 1, ex, 2)
            s.AddDuct(ex, 2, j2, 1)

            'some ducting nodes
            fret.AddNode(730, 100)
            ' Routes the return duct around the right side of the zone, at x 730 against the
            ' zone's x 630.
            fret.AddNode(730, 210)

            'add the control arcs
            Dim cca As TPD.ControlArc = co.AddControlArc(he)
            ' ca gets the exchanger as its controlled component and the two ratio controllers as
            ' chain arcs.
            Dim ccaa As TPD.ControlArc = c2.AddControlArc(ce)
            Dim cc As TPD.ControlArc = ca.AddControlArc(ex)
            Dim cc1 As TPD.ControlArc = ca.AddChainArc(mcon)
            Dim cc2 As TPD.ControlArc = ca.AddChainArc(m1)

            'sort out the sensors
            Dim sar As TPD.SensorArc = co.AddSensorArcToComponent(mzone, 1)
            ' Both coil controllers sense zone port 1; the extra nodes on these arcs only shape
            ' how they are drawn.
            s_ch = c2.AddSensorArcToComponent(mzone, 1)
            Dim scar1 As TPD.SensorArc = mcon.AddSensorArc(ft)
            Dim scas As TPD.SensorArc = mcon.AddSensorArc(fext)
            Dim scas1 As TPD.SensorArc = m1.AddSensorArc(fheat)
            Dim scas2 As TPD.SensorArc = m1.AddSensorArc(fton)

            'add some control arc nodes
            cca.AddNode(490, 140)
            ccaa.AddNode(450, 160)
            s_ch.AddNode(645, 160)
            sar.AddNode(645, 140)

            'now set the parameters of the controllers 
            With c2
                ' c2 uses gradient +1 and co uses -1 on the same zone sensor, so their outputs
                ' move in opposite directions as zone temperature changes. Both are clamped to
                ' 0..1.
                .Band = 1
                .ControlType = TPD.tpdControlType.tpdControlType_Split
                .Gradient = 1
                .Max = 1
                .Min = 0
                .SensorArc1 = s_ch
                .SensorType = TPD.tpdSensorType.tpdSensorType_ZoneTemperature
                .SensorPresetType = TPD.tpdSensorPresetType.tpdSensorPresetType_ZoneSetpointTemperature
            End With

            With co
                .Band = 1
                .ControlType = TPD.tpdControlType.tpdControlType_Split
                .Gradient = -1
                .Max = 1
                .Min = 0
                .SensorArc1 = sar
                .SensorType = TPD.tpdSensorType.tpdSensorType_ZoneTemperature
                .SensorPresetType = TPD.tpdSensorPresetType.tpdSensorPresetType_ReturnZoneTemperature
            End With

            With ca
                .ControlType = TPD.tpdControlType.tpdControlType_VAV
            End With

            With mcon
                ' Fixed-ratio controller over the fresh-air inlet duct (ft) and the extract duct
                ' (fext), with setpoint 1.
                .ControlType = TPD.tpdControlType.tpdControlType_FixedRatio
                .Setpoint = 1
                .Band = 1
                .Gradient = 1
                .Max = 1
                .Min = 0
                .SensorArc1 = scar1
                .SensorArc2 = scas
                .SensorType = TPD.tpdSensorType.tpdSensorType_DuctFlowrate
            End With

            With m1
                ' Fixed-ratio controller over the heating-coil inlet duct and the cooling-coil
                ' inlet duct, with setpoint 0.
                .ControlType = TPD.tpdControlType.tpdControlType_FixedRatio
                .Setpoint = 0
                .Band = 1
                .Gradient = 1
                .Max = 1
                .Min = 0
                .SensorArc1 = scas1
                .SensorArc2 = scas2
                .SensorType = TPD.tpdSensorType.tpdSensorType_DuctFlowrate
            End With

            'size the setpoints for control
            For a As Integer = 1 To doc.EnergyCentre.GetCalendar().GetDayTypeCount()
                dt = doc.EnergyCentre.GetCalendar().GetDayType(a)
                c2.AddDayType(dt)
                co.AddDayType(dt)
                mcon.AddDayType(dt)
                m1.AddDayType(dt)
                ca.AddDayType(dt)
            Next

            'now, if we are ECVAV, connect another controller to the terminal fan and the zone
            Dim e11 As TPD.Controller = Nothing
            ' The extra controller acts on the terminal fan from zone temperature, using the
            ' DeltaReturnSupplyLT preset. With Min 0.6 and Max 1, its output never falls below
            ' 0.6.
            If ECVAV Then
                e11 = s.AddController()
                c1 = e11.AddControlArc(faa)
                s_chh = e11.AddSensorArcToComponent(mzone, 1)

                'parametrise
                With e11
                    .Band = 1
                    .ControlType = TPD.tpdControlType.tpdControlType_Split
                    .Gradient = -1
                    .Max = 1
                    .Min = 0.6
                    .SensorArc1 = s_chh
                    .SensorType = TPD.tpdSensorType.tpdSensorType_ZoneTemperature
                    .SensorPresetType = TPD.tpdSensorPresetType.tpdSensorPresetType_DeltaReturnSupplyLT
                End With

                For a As Integer = 1 To doc.EnergyCentre.GetCalendar().GetDayTypeCount()
                    dt = doc.EnergyCentre.GetCalendar().GetDayType(a)
                    e11.AddDayType(dt)
                Next

                e11.SetPosition(620, 150)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Writes the whole fan-coil system as one plant system named after this system, whose GUID it
    ''' takes. A single set of components and controllers is built from Members(0), grouped, and
    ''' replicated Members.Count times. Each copy is then filled from its own member. An empty
    ''' Members list fails at Members(0).
    ''' </summary>
    Public Sub ExportOther(doc As TPD.TPDDoc, plant As TPD.PlantRoom)
        Dim sys As TPD.System, sm As sysFancoilMember, gjun As TPD.Junction
        Dim grp As TPD.ComponentGroup
        Dim fan As TPD.Fan, fa As TPD.Fan
        Dim jun1 As TPD.Junction
        Dim zon As TPD.SystemZone, ft As TPD.Duct, fton As TPD.Duct, fex As TPD.Duct
        Dim ce1 As TPD.Controller, ce2 As TPD.Controller
        Dim ch As TPD.ControlArc, c1 As TPD.ControlArc, aa As TPD.Exchanger
        Dim sa2 As TPD.SensorArc, s_chh As TPD.SensorArc
        Dim dt As TPD.PlantDayType

        'first add the junctions. This will not overlap with other system objects
        sys = plant.AddSystem()
        Me.GUID = sys.GUID
        sys.Name = Me.TypeStr & " - " & Me.Name

        'now, for exporting to a TPD
        'We have two systems which we export as one
        'We will need new controllers, junctions and controlArcs
        Dim ct1 As TPD.Controller
        Dim ph As TPD.HeatingCoil = Nothing
        Dim s_chhh As TPD.SensorArc

        'start by adding components.
        'Since we treat the fresh air fan as a terminal fan, all we do here is export them with new ids
        sm = Members(0)

        'add the junctions
        gjun = sys.AddJunction()
        jun1 = sys.AddJunction()

        'add the components that are not in the group
        'The terminal fans are put in the group and added with the zones, whilst the fresh air fans which
        'is the multiplier need to be added as single instances
        aa = sm.Exchanger.Export(sys, True)
        ' These fans start blank. They are filled later, when each member's fans are exported into
        ' the matching group copy.
        fa = sys.AddFan()
        fan = sys.AddFan()
        zon = sys.AddSystemZone()

        'add the controllers
        ce1 = sys.AddController()
        ce2 = sys.AddController()
        ct1 = sys.AddController()

        'set position of added objects
        gjun.SetPosition(100, 110)
        jun1.SetPosition(100, 190)
        aa.SetPosition(160, 100)
        fa.SetPosition(240, 100)
        fan.SetPosition(240, 190)
        zon.SetPosition(380, 80)

        ce1.SetPosition(150, 280)
        ce2.SetPosition(380, 280)
        ct1.SetPosition(265, 250)

        'set direction of appropriate components
        fan.SetDirection(TPD.tpdDirection.tpdDirection_E)
        jun1.SetDirection(TPD.tpdDirection.tpdDirection_E)


        ' Whether preheat exists is decided by the first member alone, so every group copy either
        ' has it or does not.
        If sm.PreHeatCoil.Enabled Then
            'add it and connect it.
            ph = sm.PreHeatCoil.Export(sys, True)
            ph.SetPosition(130, 100)
            sys.AddDuct(gjun, 1, ph, 1)
            ft = sys.AddDuct(ph, 1, aa, 1)
        Else
            'connect the input junction to the exchanger
            ft = sys.AddDuct(gjun, 1, aa, 1)
        End If

        'connect the components and zone with ducts
        sys.AddDuct(aa, 1, fa, 1)
        ' Path is gjun → (preheat) → aa → fa → zon → fan → aa port 2 → jun1. There is no
        ' recirculation junction and no coils here; heating and cooling go into the fan-coil unit
        ' placed in each zone.
        sys.AddDuct(fa, 1, zon, 1)
        fton = sys.AddDuct(zon, 1, fan, 1)
        fex = sys.AddDuct(fan, 1, aa, 2)
        sys.AddDuct(aa, 2, jun1, 1)

        'some ducting nodes
        fton.AddNode(470, 110)
        fton.AddNode(470, 210)

        'an exchanger as a control point for our conroller
        'add the control arcs
        ch = ct1.AddControlArc(aa)
        c1 = ct1.AddChainArc(ce1)
        c1 = ct1.AddChainArc(ce2)

        'sort out the sensors
        s_chh = ce1.AddSensorArc(ft)
        sa2 = ce1.AddSensorArc(fex)

        s_chhh = ce2.AddSensorArcToComponent(zon, 1)

        With ct1
            .ControlType = TPD.tpdControlType.tpdControlType_VAV
        End With

        With ce1
            .ControlType = TPD.tpdControlType.tpdControlType_FixedRatio
            .Setpoint = 1
            .Band = 1
            .Gradient = 1
            .Max = 1
            .Min = 0
            .SensorArc1 = s_chh
            .SensorArc2 = sa2
            .SensorType = TPD.tpdSensorType.tpdSensorType_DuctFlowrate
        End With

        With ce2
            .Band = 1
            .ControlType = TPD.tpdControlType.tpdControlType_Split
            .Gradient = -1
            .Max = 1
            .Min = 0
            .SensorArc1 = s_chhh
            .SensorType = TPD.tpdSensorType.tpdSensorType_ZoneTemperature
            .SensorPresetType = TPD.tpdSensorPresetType.tpdSensorPresetType_ZoneSetpointTemperature
            .Setpoint = -1
        End With

        'size the setpoints for control
        For a As Integer = 1 To doc.EnergyCentre.GetCalendar().GetDayTypeCount()
            dt = doc.EnergyCentre.GetCalendar().GetDayType(a)
            ce1.AddDayType(dt)
            ce2.AddDayType(dt)
            ct1.AddDayType(dt)
        Next

        'now create the group, add it and set the multiplicity
        'First get the arrary of components
        Dim compz(5) As TPD.SystemComponent
        ' The order of this array fixes each component's position within a group copy, which the
        ' GetComponent indices below depend on.
        compz(0) = gjun
        compz(1) = jun1
        compz(2) = aa
        compz(3) = fa
        compz(4) = fan
        compz(5) = zon
        Dim cou As Int16 = 6

        'if preheat is present, add it
        If sm.PreHeatCoil.Enabled Then
            ' Preheat is appended last, so the positions of fa, fan and zon within a copy stay the
            ' same, and the copy size cou grows from 6 to 7.
            ReDim Preserve compz(6)
            compz(6) = ph
            cou = 7
        End If

        'parametrise the controllers
        'Get the array of controllers
        Dim contz(2) As TPD.Controller
        contz(0) = ce1
        contz(1) = ce2
        contz(2) = ct1

        ' The group takes the components and all three controllers, and its multiplicity is the
        ' member count, giving one copy per member.
        grp = sys.AddGroup(compz, contz)
        grp.SetMultiplicity(Members.Count)


        'now add the terminal fans and fresh air fans
        'In this case, the index from the sys.addgroup object is used to retrieve the objects
        For Each smem As sysFancoilMember In Members
            'do some initialisation
            smem.ExtractFan.FlowRate = smem.FreshAirFan.FlowRate

            'add the objects. They always start from group 1 in group method
            'they are added as indivisual components otherwise
            fa = smem.FreshAirFan.Export(grp.GetComponent(Members.IndexOf(smem) * cou + 4), False)
            fan = smem.ExtractFan.Export(grp.GetComponent(Members.IndexOf(smem) * cou + 5), False)
            Dim mzon As TPD.SystemZone = smem.Zone.Export(grp.GetComponent(Members.IndexOf(smem) * cou + 6), False)
            'we use a fresh compfancoilunit object here to avoid assignment passing like we experienced
            Dim compfcu As New compFanCoilUnit(smem, smem.TerminalFan, smem.HeatingCoil, smem.CoolingCoil, tpdxEnums.ZoneCompPositionType.Terminal, False)
            Dim fcu As TPD.FanCoilUnit = compfcu.Export(mzon, True)

            If ECVAV Then
                fcu.ControlMethod = TPD.tpdFancoilControlMethod.tpdFancoilControlMethod_HeatFlowMinimum
            Else
                fcu.ControlMethod = TPD.tpdFancoilControlMethod.tpdFancoilControlMethod_Modulating
            End If

            'set heating flow rates
            If smem.TerminalFan.FanType = tpdxEnums.FanType.Sized Then
                mzon.FlowRate.Method = TPD.tpdSizeFlowMethod.tpdSizeFlowMethod_SizedFlowrate
                mzon.FlowRate.SizeValue1 = smem.TerminalFan.SizingDeltaT
                mzon.FlowRate.SizeValue2 = smem.TerminalFan.SizingDeltaT
                If smem.HeatingCoil.DesignCondition IsNot Nothing Then
                    fcu.DesignFlowRate.AddDesignCondition(smem.HeatingCoil.DesignCondition.TPDObject)
                End If
                If smem.CoolingCoil.DesignCondition IsNot Nothing Then
                    fcu.DesignFlowRate.AddDesignCondition(smem.CoolingCoil.DesignCondition.TPDObject)
                End If
            Else
                fcu.DesignFlowType = TPD.tpdFlowRateType.tpdFlowRateType_AbsoluteFlowRate
                fcu.DesignFlowRate.Value = smem.TerminalFan.FlowRate
            End If

            'if we are declaring minimum flowrate by sizing, dont export the primary minimum rate
            If smem.FreshAirFan.FanType = tpdxEnums.FanType.Sized Then
                fa.DesignFlowType = TPD.tpdFlowRateType.tpdFlowRateType_SizedFlowRate
                fan.DesignFlowType = TPD.tpdFlowRateType.tpdFlowRateType_SizedFlowRate
                fcu.MinimumFlowType = TPD.tpdFlowRateType.tpdFlowRateType_MinimumSizedFlowRate
            Else
                fcu.MinimumFlowType = TPD.tpdFlowRateType.tpdFlowRateType_AbsoluteFlowRate
                fcu.MinimumFlowRate.Value = smem.FreshAirFan.FlowRate
            End If

            'add the system multiplier based on the multiplicty of the zone in the group
            sys.Multiplicity = smem.Multiplicity
        Next
    End Sub

    ''' <summary>
    ''' Builds a copy whose zones are looked up by GUID in the zones map. Assigning them runs the
    ''' Zones setter, which creates one default member per zone. Each member's components are then
    ''' cloned from this system's member for the same zone, with dcs and grps remapping design
    ''' conditions and groups.
    ''' </summary>
    Public Overrides Function Clone(zones As Dictionary(Of String, Zone), grps As Dictionary(Of BaseGroup, BaseGroup), dcs As Dictionary(Of DesignCondition, DesignCondition)) As HVACSystem
        Dim res As New sysFancoil

        'transfer some stuff
        res.Description = Me.Description
        res.Multiplicity = Me.Multiplicity
        res.Name = Me.Name
        res.GUID = Me.GUID
        res.ExcludeFromExport = Me.ExcludeFromExport
        res.ECVAV = Me.ECVAV

        Dim zonez As New Collections.ObjectModel.Collection(Of Zone)
        For Each zz As Zone In Me.Zones
            ' The dictionary indexer throws KeyNotFoundException if a zone GUID is missing from
            ' the map.
            zonez.Add(zones(zz.GUID))
        Next
        ' Goes through the overridden setter, so res.Members exists after this line.
        res.Zones = zonez

        'make the pairs
        For Each smem As sysFancoilMember In res.Members
            ' The source member is looked up on this system by zone GUID, because the new members
            ' are fresh objects that only share the zone.
            Dim lu As sysFancoilMember = FindMemberByGUID(smem.Zone.GUID)
            smem.Description = lu.Description

            'clones
            smem.ExtractFan = lu.ExtractFan.Clone(res, Nothing, dcs, grps)
            smem.FreshAirFan = lu.FreshAirFan.Clone(res, Nothing, dcs, grps)
            smem.TerminalFan = lu.TerminalFan.Clone(res, Nothing, dcs, grps)
            smem.HeatingCoil = lu.HeatingCoil.Clone(res, Nothing, dcs, grps)
            smem.CoolingCoil = lu.CoolingCoil.Clone(res, Nothing, dcs, grps)
            smem.Exchanger = lu.Exchanger.Clone(res, Nothing, dcs, grps)
            smem.PreHeatCoil = lu.PreHeatCoil.Clone(res, Nothing, dcs, grps)
            ' InitComponents runs after all seven components are replaced, and the parent and zone
            ' links are set after it.
            smem.InitComponents()

            'set objects
            smem.HeatingCoil.ParentObject = res
            smem.CoolingCoil.ParentObject = res
            'set member zone system again
            smem.Zone.System = res
        Next


        ' Regulation data is cloned only when present; otherwise the copy keeps its default.
        If Me.RegsObject IsNot Nothing Then res.RegsObject = Me.RegsObject.Clone()

        Return res
    End Function
#Region "Commands"

    ''' <summary>
    ''' Reads settings from the first member only. Any exception, such as from an empty Members
    ''' list, falls back to the base behaviour.
    ''' </summary>
    Public Overrides Sub UpdatePropertyTransferStore()
        Try
            Dim ob As sysFancoilMember = Members(0)

            'assign the transfer store to the object
            PropertyTransferStore.SupplyFanSet = True
            PropertyTransferStore.SupplyFanSFP = ob.FreshAirFan.SFP
            PropertyTransferStore.SupplyFanHeatGain = ob.FreshAirFan.HeatGainFactor

            'extract fan
            PropertyTransferStore.ExtractFanSet = True
            PropertyTransferStore.ExtractFanSFP = ob.ExtractFan.SFP
            PropertyTransferStore.ExtractFanHeatGain = ob.ExtractFan.HeatGainFactor

            'exchanger
            PropertyTransferStore.ExchangerSet = True
            PropertyTransferStore.ExchangerSensEff = ob.Exchanger.SensibleEfficiency
            PropertyTransferStore.ExchangerLateEff = ob.Exchanger.LatentEfficiency

            'terminal fan
            PropertyTransferStore.TerminalFanSet = True
            ' Only the flow field matching the terminal fan's type is stored, and a sized fan
            ' stores none. The type itself is always stored, so Apply can restore it.
            If ob.TerminalFan.FanType = tpdxEnums.FanType.AirChangesPerHour Then
                PropertyTransferStore.TerminalFanFlowRateACH = ob.TerminalFan.FlowRateACH
            ElseIf ob.TerminalFan.FanType = tpdxEnums.FanType.LitrePerSecPerMetreSq Then
                PropertyTransferStore.TerminalFanFlowPerArea = ob.TerminalFan.FlowRatePerMetreSq
            ElseIf ob.TerminalFan.FanType <> tpdxEnums.FanType.Sized Then
                PropertyTransferStore.TerminalFanFlowRate = ob.TerminalFan.FlowRate
            End If
            PropertyTransferStore.TerminalFanSFP = ob.TerminalFan.SFP
            PropertyTransferStore.TerminalFanHeatGain = ob.TerminalFan.HeatGainFactor
            PropertyTransferStore.TerminalFanFlowSizeType = ob.TerminalFan.FanType

            If tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
                ' For UKBR Studio the store is adjusted after it is filled.
                PropertyTransferStore.AmendForUKBR()
            End If

        Catch
            MyBase.UpdatePropertyTransferStore()
        End Try
    End Sub

    ''' <summary>
    ''' Each section runs only if its Set flag is true and then writes to every member. If an
    ''' exception stops the loop partway, the members already changed keep their new values before
    ''' the base fallback runs.
    ''' </summary>
    Public Overrides Sub ApplyPropertyTransferStore()
        Try
            With PropertyTransferStore
                If .SupplyFanSet Then
                    For Each ob As sysFancoilMember In Members
                        ob.FreshAirFan.SFP = .SupplyFanSFP
                        ob.FreshAirFan.HeatGainFactor = .SupplyFanHeatGain
                    Next
                End If

                If .ExtractFanSet Then
                    For Each ob As sysFancoilMember In Members
                        ob.ExtractFan.SFP = .ExtractFanSFP
                        ob.ExtractFan.HeatGainFactor = .ExtractFanHeatGain
                    Next
                End If

                If .ExchangerSet Then
                    For Each ob As sysFancoilMember In Members
                        ob.Exchanger.SensibleEfficiency = .ExchangerSensEff
                        ob.Exchanger.LatentEfficiency = .ExchangerLateEff
                    Next
                End If

                If .TerminalFanSet Then
                    For Each ob As sysFancoilMember In Members
                        ob.TerminalFan.SFP = .TerminalFanSFP
                        ' Zero flow values are skipped. Example: a store with 4 ACH and the other
                        ' two flows at 0 changes only FlowRateACH, while FanType below is always
                        ' overwritten.
                        If Not .TerminalFanFlowRateACH = 0 Then ob.TerminalFan.FlowRateACH = .TerminalFanFlowRateACH
                        If Not .TerminalFanFlowRate = 0 Then ob.TerminalFan.FlowRate = .TerminalFanFlowRate
                        If Not .TerminalFanFlowPerArea = 0 Then ob.TerminalFan.FlowRatePerMetreSq = .TerminalFanFlowPerArea
                        ob.TerminalFan.HeatGainFactor = .TerminalFanHeatGain
                        ob.TerminalFan.FanType = .TerminalFanFlowSizeType
                    Next
                End If
            End With
        Catch ex As Exception
            MyBase.ApplyPropertyTransferStore()
        End Try
    End Sub

    Public Overrides Sub Serialise(node As XmlWrapper)
        ' The base fields are handled first, then ECVAV, on both write and read.
        MyBase.Serialise(node)
        node.Serialise("ECVAV", ECVAVField)

        'If we are READING from disk, then add the default zone and eq member
        If node.Type = XmlWrapper.WRType.Read Then
            ' After a read, components are initialised from the loaded state. A write leaves them
            ' untouched.
            Call InitComponents()
        End If
    End Sub
#End Region


#End Region

End Class
