' Models a central air-handling system that serves several zones, each through its own terminal
' damper, terminal fan and radiator. The constructor builds the central components, and
' InitComponents registers them in the inherited Components list. The Zones setter and AddZone
' keep Members matched one-to-one with Zones, and Export reads that member count. Export draws the
' plant into a TPD plant room as components, ducts, controllers and one replicated zone group,
' using one of two layouts chosen by launch client. Clone, the property-transfer pair and
' Serialise copy the same fields; Serialise re-registers components after a read.
Imports System.ComponentModel

Public Class sysPFPVAV
    Inherits HVACSystem


    ''' <summary>
    ''' Every display label, and the strings that TypeStr is matched against during export, come
    ''' from this resource manager.
    ''' </summary>
    Private rm As Resources.ResourceManager = My.Resources.ResourceManager

    Public Sub New()
        MyBase.New()
        ' Each central component is created here, before InitComponents runs, so its Add calls
        ' never see Nothing. The pre-heat coil is the one exception and is created lazily by the
        ' PreHeatCoil getter.
        Me.ExchangerField = New compExchanger()
        Me.FreshAirFanField = New compFan(Me, False, True, False)
        Me.ExtractFanField = New compFan(Me, False, True, False)
        Me.OptimiserField = New compOptimiser()
        Me.HeatingCoilField = New compHeatCoil(Me)
        Me.CoolingCoilField = New compCoolCoil(Me)

        Me.ExchangerField.Name = rm.GetString("LBL_Exchanger")
        ' Default SFP values for a new system: 1.2 on the supply (fresh air) fan and 0.9 on the
        ' extract fan. UpdatePropertyTransferStore and ApplyPropertyTransferStore later read and
        ' overwrite them.
        Me.FreshAirFanField.SFP = 1.2
        Me.FreshAirFanField.Name = rm.GetString("LBL_FreshAirFan")
        Me.ExtractFanField.SFP = 0.9
        Me.ExtractFanField.Name = rm.GetString("LBL_ExtractFan")

        Me.OptimiserField.Name = rm.GetString("LBL_MixingBox")
        Me.HeatingCoilField.Name = rm.GetString("LBL_HeatingCoil")
        Me.CoolingCoilField.Name = rm.GetString("LBL_CoolingCoil")

        ' Both central fans start as Sized. The non-UKBR export paths test this value when they
        ' set the fans' design flow type.
        Me.FreshAirFanField.FanType = tpdxEnums.FanType.Sized
        Me.ExtractFanField.FanType = tpdxEnums.FanType.Sized

        ' The call is overridable but runs last, after every field it reads has been assigned.
        InitComponents()
    End Sub

    ''' <summary>
    ''' Always returns sysPFPVAV. The export branches that test for sysBaseline6 are therefore taken
    ''' only when an override of this property returns that value.
    ''' </summary>
    <Browsable(False), OurCategory("LBL_System")> Public Overrides ReadOnly Property Type() As tpdxEnums.SystemType
        Get
            Return tpdxEnums.SystemType.sysPFPVAV
        End Get
    End Property

    ''' <summary>
    ''' Both export methods use this value for the exported system's name. They also compare it with
    ''' the ASHRAE system resource strings to decide whether to record an ASHRAE type number.
    ''' </summary>
    <Browsable(False)> Public Overrides ReadOnly Property TypeStr() As String
        Get
            Return rm.GetString("LBL_PFPVAV")
        End Get
    End Property

    ''' <summary>
    ''' Clears and rebuilds the component list in a fixed order, with pre-heat first and cooling
    ''' last, so repeated calls never duplicate entries. Reading PreHeatCoil here creates that coil
    ''' if it is still Nothing. Both main coils are marked as having setpoints before the base
    ''' implementation runs.
    ''' </summary>
    Public Overrides Sub InitComponents()
        Me.Components.Clear()
        Me.Components.Add(Me.PreHeatCoil)
        Me.Components.Add(Me.ExchangerField)
        Me.Components.Add(Me.FreshAirFanField)
        Me.Components.Add(Me.ExtractFanField)
        Me.Components.Add(Me.OptimiserField)
        Me.Components.Add(Me.HeatingCoilField)
        Me.Components.Add(Me.CoolingCoilField)
        Me.HeatingCoilField.HasSetpoint = True
        Me.CoolingCoilField.HasSetpoint = True
        MyBase.InitComponents()
    End Sub

    ''' <summary>
    ''' The Select has no cases, so every init type is passed straight to the base class.
    ''' </summary>
    Public Overrides Sub InitSpecial(ByVal type As tpdxEnums.InitType)
        Select Case (type)

        End Select
        MyBase.InitSpecial(type)
    End Sub
    ''' <summary>
    ''' These fields back the public properties. The Clone methods replace them, and Serialise
    ''' writes and reads them by the same names.
    ''' </summary>
    Private ExchangerField As compExchanger = Nothing
    Private FreshAirFanField As compFan = Nothing
    Private ExtractFanField As compFan = Nothing
    Private OptimiserField As compOptimiser = Nothing
    Private HeatingCoilField As compHeatCoil = Nothing
    Private CoolingCoilField As compCoolCoil = Nothing
    ''' <summary>
    ''' Unlike the other fields, this one is not set in the constructor. It stays Nothing until the
    ''' PreHeatCoil getter or Serialise creates it.
    ''' </summary>
    Private PreHeatCoilField As compPreHeat = Nothing

    Public Property ExtractFan() As compFan
        Get
            Return Me.ExtractFanField
        End Get
        Set(ByVal value As compFan)
            Me.ExtractFanField = value
        End Set
    End Property
    Public Property FreshAirFan() As compFan
        Get
            Return Me.FreshAirFanField
        End Get
        Set(ByVal value As compFan)
            Me.FreshAirFanField = value
        End Set
    End Property
    ''' <summary>
    ''' The getter never returns Nothing: the first read creates a default compPreHeat. The setter,
    ''' however, accepts Nothing, which the next read replaces.
    ''' </summary>
    Public Property PreHeatCoil() As compPreHeat
        Get
            If Me.PreHeatCoilField Is Nothing Then Me.PreHeatCoilField = New compPreHeat()
            Return Me.PreHeatCoilField
        End Get
        Set(ByVal value As compPreHeat)
            Me.PreHeatCoilField = value
        End Set
    End Property
    Public Property Exchanger() As compExchanger
        Get
            Return Me.ExchangerField
        End Get
        Set(ByVal value As compExchanger)
            Me.ExchangerField = value
        End Set
    End Property
    Public Property Optimiser() As compOptimiser
        Get
            Return Me.OptimiserField
        End Get
        Set(ByVal value As compOptimiser)
            Me.OptimiserField = value
        End Set
    End Property
    Public Property HeatingCoil() As compHeatCoil
        Get
            Return Me.HeatingCoilField
        End Get
        Set(ByVal value As compHeatCoil)
            Me.HeatingCoilField = value
        End Set
    End Property
    Public Property CoolingCoil() As compCoolCoil
        Get
            Return Me.CoolingCoilField
        End Get
        Set(ByVal value As compCoolCoil)
            Me.CoolingCoilField = value
        End Set
    End Property

    ''' <summary>
    ''' The setter reconciles Members with the new zone list. It first drops members whose zone is
    ''' absent, then adds a default member for each zone that has none. Example: members exist for
    ''' zones A and B, and the new list is {B, C}. A's member is removed, B's is kept unchanged, and
    ''' C gets a new member with an 8 ACH terminal fan.
    ''' </summary>
    <OurCategory("LBL_System"), Browsable(False)> Public Overrides Property Zones() As System.Collections.ObjectModel.Collection(Of Zone)
        Get
            Return Me.ZonesField
        End Get
        Set(ByVal value As Collections.ObjectModel.Collection(Of Zone))
            MyBase.Zones = value

            Dim mbr As sysPFPVAVMember
            ' The loop runs backwards, so removing a member does not shift the indexes of members
            ' not yet visited.
            For i As Integer = Me.Members.Count - 1 To 0 Step -1
                mbr = CType(Me.Members(i), sysPFPVAVMember)
                If Not Me.Zones.Contains(mbr.Zone) Then
                    Me.Members.Remove(mbr)
                End If
            Next

            Dim found As Boolean
            Dim zoneItem As Zone
            Dim mem As sysPFPVAVMember
            ' Every zone in the list is pointed back at this system, including zones that already
            ' had a member.
            For i As Integer = Me.Zones.Count - 1 To 0 Step -1
                zoneItem = Me.Zones(i)
                zoneItem.System = Me

                found = False
                For j As Integer = 0 To Me.Members.Count - 1
                    ' Members are matched by object identity (Is), not by GUID. A different Zone
                    ' instance with the same GUID therefore gets its own new member.
                    If Me.Members(j).Zone Is zoneItem Then
                        found = True
                        Exit For
                    End If
                Next

                If Not found Then
                    ' Members added here use only the default flow. AddZone, by contrast, copies
                    ' settings from an existing member.
                    mem = New sysPFPVAVMember(Me)
                    mem.Zone = zoneItem
                    mem.TerminalFan.FlowRateACH = 8.0
                    Me.Members.Add(mem)
                End If
            Next
        End Set
    End Property

    ''' <summary>
    ''' Adding a zone that is already present does nothing. Otherwise the zone is linked to this
    ''' system, and it gets a member unless a member already references that exact Zone object.
    ''' </summary>
    Public Overrides Sub AddZone(ByVal _zone As Zone)
        If Me.Zones.Contains(_zone) Then Return

        Me.Zones.Add(_zone)
        _zone.System = Me

        Dim found As Boolean = False
        For i As Integer = 0 To Me.Members.Count - 1
            If Me.Members(i).Zone Is _zone Then
                found = True
                Exit For
            End If
        Next

        If Not found Then
            Dim mem As New sysPFPVAVMember(Me)
            mem.Zone = _zone
            ' When members exist, the first member serves as the template. Its radiator, damper
            ' and terminal fan are cloned with this system as owner, so every member has its own
            ' component instances. Only the first member with no template falls back to the 8 ACH
            ' default.
            If Me.Members.Count > 0 Then
                Dim mem2 As sysPFPVAVMember = CType(Me.Members.First(), sysPFPVAVMember)
                mem.Description = mem2.Description
                mem.Radiator = CType(mem2.Radiator.Clone(Me, Nothing, Nothing, Nothing), compHeatCoil)
                mem.Damper = CType(mem2.Damper.Clone(Me, Nothing, Nothing, Nothing), compDamper)
                mem.TerminalFan = CType(mem2.TerminalFan.Clone(Me, Nothing, Nothing, Nothing), compFan)
                ' Heating and electrical groups are shared by reference rather than cloned, so the
                ' new member joins the same groups as the template.
                If mem2.Radiator.HeatingGroup IsNot Nothing Then mem.Radiator.HeatingGroup = mem2.Radiator.HeatingGroup
                If mem2.TerminalFan.ElecGroup IsNot Nothing Then mem.TerminalFan.ElecGroup = mem2.TerminalFan.ElecGroup
                ' The member's components were replaced, so it re-registers them, just as this
                ' system does after its own fields change.
                mem.InitComponents()
                mem.Zone.System = Me
            Else
                mem.TerminalFan.FlowRateACH = 8.0
            End If
            Me.Members.Add(mem)
        End If
    End Sub

    ''' <summary>
    ''' Only the UKBRStudio client gets the ExportUKBR layout. Every other client gets the layout
    ''' with pressure-controlled dampers.
    ''' </summary>
    Public Overrides Sub Export(ByVal doc As TPD.TPDDoc, ByVal plant As TPD.PlantRoom)
        If tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
            ExportUKBR(doc, plant)
        Else
            ExportTraditional(doc, plant)
        End If
    End Sub

    ''' <summary>
    ''' Builds the UKBR layout. There are no system-level dampers on the return path: a single fan
    ''' controller drives both fans, and zone-level heating, cooling and fan controllers sit in the
    ''' group that is copied for each member. Because Export calls this method only for UKBRStudio,
    ''' the tests below for other clients take their non-UKBR branches only when it is called
    ''' directly.
    ''' </summary>
    Public Sub ExportUKBR(ByVal doc As TPD.TPDDoc, ByVal plant As TPD.PlantRoom)
        ' This writes to the model before exporting it. The extract fan and the optimiser's
        ' maximum fresh air are both set to the supply fan flow, so those three values match in
        ' the export and stay matched afterwards.
        ExtractFan.FlowRate = FreshAirFan.FlowRate
        Optimiser.MaxFreshAir = FreshAirFan.FlowRate

        Dim ca As TPD.ControlArc

        Dim c1 As TPD.Controller, c2 As TPD.Controller, c3 As TPD.Controller
        Dim c4 As TPD.Controller, c5 As TPD.Controller, c8 As TPD.Controller
        Dim c9 As TPD.Controller, cnc As TPD.Controller, c10 As TPD.Controller
        Dim c11 As TPD.Controller, cnh As TPD.Controller, c12 As TPD.Controller
        Dim c7 As TPD.Controller, c6 As TPD.Controller, cpt As TPD.Controller

        Dim cc As TPD.CoolingCoil, d2 As TPD.Damper
        Dim duc As TPD.Duct, d3 As TPD.Duct, d4 As TPD.Duct
        Dim d5 As TPD.Duct, d6 As TPD.Duct, dxc As TPD.DXCoil
        Dim exch As TPD.Exchanger, f1 As TPD.Fan, f2 As TPD.Fan
        Dim hc As TPD.HeatingCoil, j1 As TPD.Junction
        Dim j2 As TPD.Junction, j3 As TPD.Junction
        Dim m_db_fahr_heat As Double
        Dim comps() As TPD.SystemComponent, ctrls() As TPD.Controller
        Dim opt As TPD.Optimiser
        Dim si1 As TPD.SensorArc
        Dim si2 As TPD.SensorArc
        Dim si3 As TPD.SensorArc
        Dim si4 As TPD.SensorArc
        Dim si5 As TPD.SensorArc
        Dim si6 As TPD.SensorArc
        Dim si8 As TPD.SensorArc
        Dim dt As TPD.PlantDayType
        Dim grp As TPD.ComponentGroup
        Dim sys As TPD.System

        ' indMax ends as the lowest zone upper limit, and m_db_fahr_heat as the highest zone lower
        ' limit. Example: zones with limits 20–24 and 21–26 give indMax 24 and m_db_fahr_heat 21.
        ' With no zones, the starting values 150 and -50 remain.
        Dim indMax As Double = 150.0
        m_db_fahr_heat = -50

        For Each z As Zone In Me.Zones
            If z.UpperLimit < indMax Then indMax = z.UpperLimit
            If z.LowerLimit > m_db_fahr_heat Then m_db_fahr_heat = z.LowerLimit
        Next

        sys = plant.AddSystem()
        ' The model takes the exported system's GUID, so the model and the plant object can later
        ' be matched.
        Me.GUID = sys.GUID
        ' Records an ASHRAE system number (6 or 8) in the energy centre data store, keyed by the
        ' new system's GUID, but only when TypeStr equals one of those resource strings. Any other
        ' type string records nothing.
        Select Case Me.TypeStr
            Case rm.GetString("LBL_ASHRAESys6FullName")
                sys.GetPlantRoom().GetEnergyCentre().DataStore.SetInt("AshraeSystemType" + sys.GUID, 6)
            Case rm.GetString("LBL_ASHRAESys8FullName")
                sys.GetPlantRoom().GetEnergyCentre().DataStore.SetInt("AshraeSystemType" + sys.GUID, 8)
        End Select
        ' Exactly one of these two coils is created, depending on Type. Every later use tests the
        ' same condition, so the other variable is never dereferenced.
        cc = Nothing
        dxc = Nothing
        sys.Name = Me.TypeStr & " - " & Me.Name

        j1 = sys.AddJunction()
        j2 = sys.AddJunction()
        exch = DirectCast(Me.Exchanger.Export(sys, True), TPD.Exchanger)
        f2 = DirectCast(Me.FreshAirFan.Export(sys, True), TPD.Fan)
        f1 = DirectCast(Me.ExtractFan.Export(sys, True), TPD.Fan)
        d2 = sys.AddDamper()
        Dim ss = sys.AddSystemZone()
        opt = DirectCast(Me.Optimiser.Export(sys, True), TPD.Optimiser)
        j3 = sys.AddJunction()
        hc = DirectCast(Me.HeatingCoil.Export(sys, True), TPD.HeatingCoil)
        If Me.Type = tpdxEnums.SystemType.sysBaseline6 Then
            dxc = DirectCast(Me.CoolingCoil.ExportDXCoolingCoil(sys, True), TPD.DXCoil)
        Else
            cc = DirectCast(Me.CoolingCoil.Export(sys, True), TPD.CoolingCoil)
        End If

        ' The positions and duct nodes below only lay out the drawing; they do not change how air
        ' flows.
        j1.SetPosition(100, 110)
        j2.SetPosition(100, 190)
        exch.SetPosition(160, 100)
        opt.SetPosition(240, 100)
        hc.SetPosition(350, 100)
        If Me.Type = tpdxEnums.SystemType.sysBaseline6 Then
            dxc.SetPosition(310, 100)
        Else
            cc.SetPosition(310, 100)
        End If
        f2.SetPosition(390, 100)
        f1.SetPosition(380, 240)
        d2.SetPosition(530, 90)
        ss.SetPosition(630, 80)
        j3.SetPosition(240, 200)

        f1.SetDirection(TPD.tpdDirection.tpdDirectionLeft)
        j2.SetDirection(TPD.tpdDirection.tpdDirectionLeft)
        j3.SetDirection(TPD.tpdDirection.tpdDirectionRight)

        Dim hc3 As TPD.HeatingCoil
        ' When enabled, the pre-heat coil sits between the inlet junction and the exchanger.
        ' Either way, duc holds the first duct after the inlet, and the ASHRAE high-limit
        ' controller later senses that duct.
        If Me.PreHeatCoil.Enabled Then
            hc3 = DirectCast(Me.PreHeatCoil.Export(sys, True), TPD.HeatingCoil)
            hc3.SetPosition(130, 100)
            duc = sys.AddDuct(j1, 1, hc3, 1)
            sys.AddDuct(hc3, 1, exch, 1)
        Else
            duc = sys.AddDuct(j1, 1, exch, 1)
        End If
        ' Supply path: exchanger, optimiser, cooling coil, heating coil, supply fan, damper d2,
        ' then the zone. Return path: zone, extract fan, j3.
        sys.AddDuct(exch, 1, opt, 1)

        If Me.Type = tpdxEnums.SystemType.sysBaseline6 Then
            sys.AddDuct(opt, 1, dxc, 1)
            sys.AddDuct(dxc, 1, hc, 1)

        Else
            sys.AddDuct(opt, 1, cc, 1)
            sys.AddDuct(cc, 1, hc, 1)

        End If

        ' d3 (off the heating coil) and d4 (after the supply fan) are kept because several
        ' controllers below attach sensors to them.
        d3 = sys.AddDuct(hc, 1, f2, 1)
        d4 = sys.AddDuct(f2, 1, d2, 1)
        sys.AddDuct(d2, 1, ss, 1)
        d5 = sys.AddDuct(ss, 1, f1, 1)

        d5.AddNode(680, 110)
        d5.AddNode(680, 260)

        d6 = sys.AddDuct(f1, 1, j3, 1)
        d6.AddNode(250, 250)
        ' j3 splits the return air: one branch goes to the exchanger's second side, then on to the
        ' exhaust junction j2. The other goes to the optimiser's second port to be recirculated.
        sys.AddDuct(j3, 1, exch, 2)
        sys.AddDuct(j3, 1, opt, 2)
        sys.AddDuct(exch, 2, j2, 1)

        ' The heating, cooling and fan chains are each built in the same pattern: a controller
        ' drives a component, and chain arcs combine it with temperature and zone-level
        ' controllers. Each controller's name comes from resources.
        c1 = sys.AddController()
        c1.Name = rm.GetString("LBL_HeatMin")
        c2 = sys.AddController()
        c2.Name = rm.GetString("LBL_HeatTemp")
        c3 = sys.AddController()
        c3.Name = rm.GetString("LBL_HeatGroupCombiner")
        c4 = sys.AddController()
        c4.Name = rm.GetString("LBL_HeatGroup")
        c5 = sys.AddController()
        c5.Name = rm.GetString("LBL_CoolMin")
        c8 = sys.AddController()
        c8.Name = rm.GetString("LBL_CoolTemp")
        c9 = sys.AddController()
        c9.Name = rm.GetString("LBL_CoolGroupCombiner")
        cnc = sys.AddController()
        cnc.Name = rm.GetString("LBL_CoolGroup")
        c10 = sys.AddController()
        c10.Name = rm.GetString("LBL_FanCombiner")
        c11 = sys.AddController()
        c11.Name = rm.GetString("LBL_FanHeatCombiner")
        c12 = sys.AddController()
        c12.Name = rm.GetString("LBL_FanCoolCombiner")
        cnh = sys.AddController()
        cnh.Name = rm.GetString("LBL_FanHeatGroup")
        c7 = sys.AddController()
        c7.Name = rm.GetString("LBL_FanCoolGroup")
        cpt = sys.AddController()
        cpt.Name = rm.GetString("LBL_PassThrough")
        c1.SetPosition(350, 150)
        c2.SetPosition(420, 150)
        c3.SetPosition(370, 180)
        c4.SetPosition(540, 160)
        c5.SetPosition(310, 150)
        c8.SetPosition(460, 150)
        c9.SetPosition(330, 180)
        cnc.SetPosition(570, 180)
        c10.SetPosition(430, 200)
        c11.SetPosition(460, 200)
        c12.SetPosition(460, 220)
        cnh.SetPosition(600, 200)
        c7.SetPosition(570, 220)
        cpt.SetPosition(320, 30)

        ' c1 drives the heating coil and chains to c2 (supply temperature) and c3. c3 in turn
        ' chains to c4, the zone heating controller.
        ca = c1.AddControlArc(hc)
        ca.AddNode(360, 160)
        ca = c1.AddChainArc(c2)
        ca.AddNode(360, 160)
        ca = c1.AddChainArc(c3)
        ca.AddNode(360, 190)
        ca.AddNode(360, 170)
        Dim ca1321 As TPD.ControlArc = c3.AddChainArc(c4)
        ca1321.AddNode(530, 170)
        ca1321.AddNode(530, 190)
        ca1321.AddNode(380, 190)

        ' The cooling chain mirrors the heating chain: c5 drives whichever cooling coil was
        ' created, then chains to c8 and to c9, and c9 chains to cnc.
        If Me.Type = tpdxEnums.SystemType.sysBaseline6 Then
            ca = c5.AddControlArc(dxc)
        Else
            ca = c5.AddControlArc(cc)
        End If

        ca.AddNode(320, 160)
        ca = c5.AddChainArc(c8)
        ca.AddNode(320, 160)
        ca = c5.AddChainArc(c9)
        ca.AddNode(320, 190)
        ca.AddNode(320, 170)
        Dim ca124 As TPD.ControlArc = c9.AddChainArc(cnc)
        ca124.AddNode(340, 190)
        ' A single controller, c10, drives both the supply and the extract fan, so the two fans
        ' move together. It combines c11 and c12, which in turn take the zone-level cnh and c7.
        ca = c10.AddControlArc(f2)
        ca.AddNode(410, 210)
        ca = c10.AddControlArc(f1)
        ca.AddNode(420, 210)
        c10.AddChainArc(c11)
        c10.AddChainArc(c12)
        ca = c11.AddChainArc(cnh)
        ca.AddNode(470, 210)
        ca = c12.AddChainArc(c7)
        ca.AddNode(470, 230)
        ' cpt drives the exchanger from a sensor on d3, the duct after the heating coil.
        Dim ca132 As TPD.ControlArc = cpt.AddControlArc(exch)
        ca132.AddNode(180, 40)

        ' The zone-level controllers (c4, cnc, cnh, c7) sense the system zone placeholder. Those
        ' are the controllers that go into the replicated group.
        si4 = c4.AddSensorArcToComponent(ss, 1)
        si4.AddNode(645, 170)

        si3 = c2.AddSensorArc(d4)
        si3.AddNode(490, 160)

        si2 = cnc.AddSensorArcToComponent(ss, 1)
        si2.AddNode(645, 190)

        si1 = c8.AddSensorArc(d4)
        si1.AddNode(490, 160)

        si5 = cnh.AddSensorArcToComponent(ss, 1)
        si6 = c7.AddSensorArcToComponent(ss, 1)
        si5.AddNode(645, 210)
        si6.AddNode(645, 230)

        si8 = cpt.AddSensorArc(d3)
        si8.AddNode(380, 40)

        c1.ControlType = TPD.tpdControlType.tpdSchedOptimFollowController
        c3.ControlType = 3

        c2.Band = 1.0
        c2.ControlType = TPD.tpdControlType.tpdSchedPI
        c2.Gradient = -1.0
        c2.Max = 1.0
        c2.Min = 0.0
        c2.SensorArc1 = si3
        c2.SensorType = 1
        ' The setpoint is the warmest zone lower limit plus the heating coil DeltaT. Example: 21 +
        ' 12 = 33 at the d4 sensor. Its gradient is negative, the opposite sign to the cooling
        ' temperature controller c8.
        c2.Setpoint = m_db_fahr_heat + HeatingCoil.DeltaT

        ' c4 and cnc are a matched pair on the same zone sensor type with different preset types.
        ' Heating has setpoint 0.5 and gradient -1; cooling has setpoint -0.5 and gradient +1.
        c4.Band = 0.5
        c4.ControlType = TPD.tpdControlType.tpdSchedPI
        c4.Gradient = -1.0
        c4.Max = 1.0
        c4.Min = 0.0
        c4.SensorArc1 = si4
        c4.SensorType = 8
        c4.SensorPresetType = 1
        c4.Setpoint = 0.5

        'Min Chilled Water controller
        c5.ControlType = TPD.tpdControlType.tpdSchedOptimFollowController
        'Combining controller for Min and Temp controllers
        c9.ControlType = TPD.tpdControlType.tpdSchedOptimPrecedenceController

        'Temp Chilled Water controller
        c8.Band = 1.0
        c8.ControlType = TPD.tpdControlType.tpdSchedPI
        c8.Gradient = 1.0
        c8.Max = 1.0
        c8.Min = 0.0
        c8.SensorArc1 = si1
        c8.SensorType = 1
        ' The setpoint is the coolest zone upper limit minus the cooling coil DeltaT. Example: 24
        ' - 10 = 14.
        c8.Setpoint = indMax - Me.CoolingCoil.DeltaT

        cnc.Band = 0.5
        cnc.ControlType = TPD.tpdControlType.tpdSchedPI
        cnc.Gradient = 1.0
        cnc.Max = 1.0
        cnc.Min = 0.0
        cnc.SensorArc1 = si2
        cnc.SensorType = 8
        cnc.SensorPresetType = 2
        cnc.Setpoint = -0.5
        c10.ControlType = TPD.tpdControlType.tpdSchedOptimPrecedenceController
        c11.ControlType = 3
        c12.ControlType = TPD.tpdControlType.tpdSchedOptimPrecedenceController
        'Combining Controllers
        cnh.Band = 0.5
        cnh.Setpoint = 0.0
        cnh.ControlType = TPD.tpdControlType.tpdSchedPI
        cnh.Gradient = -1.0
        cnh.Max = 1.0
        c7.Band = 0.5
        c7.Setpoint = 0.0
        c7.ControlType = TPD.tpdControlType.tpdSchedPI
        c7.Gradient = 1.0
        c7.Max = 1.0
        ' For other clients, the zone fan controllers may reach zero and the fans' minimum flow is
        ' custom sized. For UKBR, the controllers' minimum comes from the fresh-air fraction
        ' below.
        If tpdxGlobals.LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then
            cnh.Min = 0.0
            c7.Min = 0.0
            f2.MinimumFlowType = TPD.tpdFlowRateType.tpdFlowRateCustomSized
            f1.MinimumFlowType = TPD.tpdFlowRateType.tpdFlowRateCustomSized
        Else
            ' The minimum is the squared ratio of minimum fresh air to supply flow. Example: 0.2 /
            ' 0.8 = 0.25, so the minimum is 0.0625. The same value is used for cnh and for c7.
            cnh.Min = (Me.Optimiser.MinFreshAir / Me.FreshAirFan.FlowRate) ^ 2
            c7.Min = (Me.Optimiser.MinFreshAir / Me.FreshAirFan.FlowRate) ^ 2
        End If

        cnh.SensorArc1 = si5
        cnh.SensorType = 8
        cnh.SensorPresetType = TPD.tpdSensorPresetType.tpdPresetDamperPosition
        cnh.Setpoint = 0.0

        c7.SensorArc1 = si6
        c7.SensorType = 8
        c7.SensorPresetType = TPD.tpdSensorPresetType.tpdPresetValvePosition
        c7.Setpoint = 0.0

        cpt.ControlType = TPD.tpdControlType.tpdPI
        cpt.Setpoint = 0.0
        cpt.SensorArc1 = si8
        ' These controllers exist only in the branches below. The day-type loop repeats the same
        ' tests, so it never calls a method on one that stays Nothing.
        c6 = Nothing
        Dim c13 As TPD.Controller = Nothing
        Dim c131 As TPD.Controller = Nothing
        Dim c14 As TPD.Controller = Nothing
        ' ASHRAE branch: c6 drives the optimiser and combines three inputs through control ports
        ' 0, 1 and 2. c13 is the high-limit shutoff, sensing the inlet duct. c14 senses the return
        ' duct d6, and c131 senses d3.
        If Me.IsAshrae Then
            c6 = sys.AddController()
            c13 = sys.AddController()
            c131 = sys.AddController()
            c14 = sys.AddController()
            c6.SetPosition(270, 60)
            c13.SetPosition(200, 60)
            c131.SetPosition(320, 60)
            c14.SetPosition(280, 180)

            c6.AddControlArc(opt)
            Dim ca1201 As TPD.ControlArc = c6.AddChainArc(c13)
            Dim ca1241 As TPD.ControlArc = c6.AddChainArc(c131)
            Dim ca1231 As TPD.ControlArc = c6.AddChainArc(c14)
            ca1201.AddNode(270, 70)
            ca1241.AddNode(270, 70)
            ca1231.AddNode(300, 80)

            Dim sis3 As TPD.SensorArc = c131.AddSensorArc(d3)
            Dim sis2 As TPD.SensorArc = c13.AddSensorArc(duc)
            sis3.AddNode(380, 70)
            sis2.AddNode(140, 70)

            c6.ControlType = 5
            ca1201.ControlPort = 0
            ca1231.ControlPort = 1
            ca1241.ControlPort = 2
            c13.ControlType = TPD.tpdControlType.tpdSchedPI
            c13.SensorType = 1
            c13.Setpoint = Me.Optimiser.HighLimitShutoff ''' define high limit shutoff setpoint. 
            c13.Band = 0.01
            c13.Gradient = 1.0
            c13.SensorArc1 = sis2
            ' For a plain mixing box, the high-limit controller's minimum is pinned at 1.0.
            If (Me.Optimiser.Behaviour = tpdxEnums.MixingBoxType.MixingBox) Then c13.Min = 1.0

            c14.ControlType = TPD.tpdControlType.tpdPI
            c14.Setpoint = 0.0
            c14.SensorType = TPD.tpdSensorType.tpdCoolingCoilDamper
            c14.SensorArc1 = c14.AddSensorArc(d6)

            c131.ControlType = TPD.tpdControlType.tpdPI
            c131.Setpoint = 0.0
            c131.SensorType = TPD.tpdSensorType.tpdCoolingCoilDamper
            c131.SensorArc1 = sis3


        ElseIf Not (tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio And _
                        Me.Optimiser.Behaviour = tpdxEnums.MixingBoxType.MixingBox) Then
            ' Non-ASHRAE branch: one controller on the optimiser, sensing d3. It is skipped only
            ' for UKBR with a plain mixing box, which gets no optimiser controller at all. An
            ' optimiser gets a PI pass-through; any other behaviour gets a scheduled PI with Min
            ' and Max both at 1, which fixes its output at 1.
            c13 = sys.AddController()
            c13.SetPosition(320, 70)
            Dim sis2 As TPD.SensorArc = c13.AddSensorArc(d3)
            sis2.AddNode(380, 80)
            ca = c13.AddControlArc(opt)
            ca.AddNode(270, 80)
            If Me.Optimiser.Behaviour = tpdxEnums.MixingBoxType.Optimiser Then
                c13.ControlType = TPD.tpdControlType.tpdPI

                c13.Name = rm.GetString("LBL_PassThroughOp")

            Else
                c13.ControlType = TPD.tpdControlType.tpdSchedPI
                c13.Min = 1.0
                c13.Max = 1.0
            End If
            c13.Setpoint = 0.0
            c13.SensorArc1 = sis2
        End If

        ' Calendar day types are numbered from 1. Every controller receives every day type. The
        ' conditional controllers are tested exactly as when they were created, so only existing
        ' ones are reached.
        For i As Integer = 1 To doc.EnergyCentre.GetCalendar().GetDayTypeCount()
            dt = doc.EnergyCentre.GetCalendar().GetDayType(i)
            c1.AddDayType(dt)
            c2.AddDayType(dt)
            c3.AddDayType(dt)
            c4.AddDayType(dt)
            c5.AddDayType(dt)
            c8.AddDayType(dt)
            c9.AddDayType(dt)
            cnc.AddDayType(dt)
            cpt.AddDayType(dt)
            c10.AddDayType(dt)
            c11.AddDayType(dt)
            c12.AddDayType(dt)
            cnh.AddDayType(dt)
            c7.AddDayType(dt)

            If Me.IsAshrae Then
                c13.AddDayType(dt)
                c6.AddDayType(dt)
                c14.AddDayType(dt)
                c131.AddDayType(dt)
            ElseIf Not (tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio And _
                                Me.Optimiser.Behaviour = tpdxEnums.MixingBoxType.MixingBox) Then
                c13.AddDayType(dt)
            End If
        Next

        ' The group holds the supply damper and the zone placeholder, together with the four
        ' zone-sensing controllers. The group is then given one copy per member.
        ReDim comps(1)
        comps(0) = d2
        comps(1) = ss
        ReDim ctrls(3)
        ctrls(0) = c4
        ctrls(1) = cnc
        ctrls(2) = cnh
        ctrls(3) = c7
        grp = sys.AddGroup(comps, ctrls)

        ' The multiplicity must equal the member count, because the loop below addresses a damper
        ' and a zone component for each member index.
        grp.SetMultiplicity(Me.Members.Count)

        Dim m As sysPFPVAVMember
        For Each m In Me.Members
            m.Damper.Name = String.Format(rm.GetString("FMT_NameDamper"), m.Zone.Name)
            ' A member at index i uses group components 2i+3 (damper) and 2i+4 (zone). Example:
            ' index 0 uses components 3 and 4, and index 1 uses 5 and 6. IndexOf depends on
            ' Members not changing while the loop runs.
            Dim dmp As TPD.Damper = DirectCast(m.Damper.Export(grp.GetComponent(((2 + (Me.Members.IndexOf(m) * 2)) + 1)), False), TPD.Damper)
            Dim zn As TPD.SystemZone = DirectCast(m.Zone.Export(grp.GetComponent((2 + (Me.Members.IndexOf(m) * 2)) + 2), False), TPD.SystemZone)
            ' The member's terminal fan and radiator are exported together into the zone as one
            ' fan coil unit in the parallel-terminal position.
            Dim dfcu2 As New compFanCoilUnit(m, m.TerminalFan, m.Radiator, Nothing, tpdxEnums.ZoneCompPositionType.ParrallelTerminal)
            Dim dfcu As TPD.FanCoilUnit = DirectCast(dfcu2.Export(zn, True), TPD.FanCoilUnit)

            If (Me.CoolingCoil.DesignCondition IsNot Nothing) Then
                DirectCast(dfcu.HeatingDuty, TPD.ISizedVariable).AddDesignCondition(DirectCast(Me.CoolingCoil.DesignCondition.TPDObject, TPD.DesignConditionLoad))
            End If
            ' The damper capacity is set to the zone's floor area, taken from the zone load in
            ' this energy centre.
            dmp.Capacity = m.Zone.GetZoneLoad(sys.GetPlantRoom().GetEnergyCentre()).FloorArea
            ' Every pass overwrites this, so the system keeps the last member's multiplicity.
            sys.Multiplicity = m.Multiplicity

            ' Only non-UKBR clients size zone flow from the member's coil DeltaT values. For
            ' ASHRAE, they also add every design condition to the fan coil unit's design and
            ' minimum flows, both sized from the central coils' DeltaT.
            If tpdxGlobals.LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then
                If m.FreshAirFan.FanType = tpdxEnums.FanType.Sized Then
                    DirectCast(zn.FlowRate, TPD.SizedFlowVariable).SizeValue1 = m.HeatingCoil.DeltaT
                    DirectCast(zn.FlowRate, TPD.SizedFlowVariable).SizeValue2 = m.CoolingCoil.DeltaT
                End If

                If Me.IsAshrae Then
                    Dim ec As TPD.EnergyCentre = sys.GetPlantRoom().GetEnergyCentre()
                    For i As Integer = 1 To ec.GetDesignConditionCount()
                        DirectCast(dfcu.DesignFlowRate, TPD.SizedFlowVariable).AddDesignCondition(ec.GetDesignCondition(i))
                        DirectCast(dfcu.MinimumFlowRate, TPD.SizedFlowVariable).AddDesignCondition(ec.GetDesignCondition(i))
                    Next
                    DirectCast(dfcu.DesignFlowRate, TPD.SizedFlowVariable).SizeValue1 = Me.HeatingCoilField.DeltaT
                    DirectCast(dfcu.DesignFlowRate, TPD.SizedFlowVariable).SizeValue2 = Me.CoolingCoilField.DeltaT
                    DirectCast(dfcu.MinimumFlowRate, TPD.SizedFlowVariable).SizeValue1 = Me.HeatingCoilField.DeltaT
                    DirectCast(dfcu.MinimumFlowRate, TPD.SizedFlowVariable).SizeValue2 = Me.CoolingCoilField.DeltaT
                End If
            End If
        Next

        ' Only non-UKBR clients reach this block. A sized optimiser flow makes the optimiser and
        ' both fans custom sized; otherwise both fans copy the optimiser's minimum fresh-air
        ' value.
        If Not tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then

            If Me.Optimiser.FlowType = tpdxEnums.FanType.Sized Then
                opt.MinFreshAirType = TPD.tpdFlowRateType.tpdFlowRateCustomSized
                f2.MinimumFlowType = TPD.tpdFlowRateType.tpdFlowRateCustomSized
                f1.MinimumFlowType = TPD.tpdFlowRateType.tpdFlowRateCustomSized
            Else
                DirectCast(f2.MinimumFlowRate, TPD.SizedFlowVariable).Value = DirectCast(opt.MinFreshAirRate, TPD.SizedFlowVariable).Value
                DirectCast(f1.MinimumFlowRate, TPD.SizedFlowVariable).Value = opt.MinFreshAirRate.Value
            End If

            If Me.FreshAirFan.FanType = tpdxEnums.FanType.Sized Then
                f2.DesignFlowType = 2
                f1.DesignFlowType = 2
                opt.DesignFlowType = 2
            End If
        End If

    End Sub
    ''' <summary>
    ''' Builds the layout that includes dampers d2 (supply) and d1 (extract). Fan controllers track
    ''' duct pressure, with targets derived from the two fan pressures. The zone-level heating,
    ''' cooling and damper controllers sit in the per-member group.
    ''' </summary>
    Public Sub ExportTraditional(ByVal doc As TPD.TPDDoc, ByVal plant As TPD.PlantRoom)
        ExtractFan.FlowRate = FreshAirFan.FlowRate
        Optimiser.MaxFreshAir = FreshAirFan.FlowRate

        Dim ca As TPD.ControlArc

        Dim c1 As TPD.Controller, c2 As TPD.Controller, c3 As TPD.Controller
        Dim c4 As TPD.Controller, c5 As TPD.Controller, c8 As TPD.Controller
        Dim c9 As TPD.Controller, cnc As TPD.Controller, c10 As TPD.Controller
        Dim c11 As TPD.Controller, c12 As TPD.Controller
        Dim c7 As TPD.Controller, c6 As TPD.Controller, cpt As TPD.Controller

        Dim cc As TPD.CoolingCoil, d2 As TPD.Damper, d1 As TPD.Damper
        Dim duc As TPD.Duct, d3 As TPD.Duct, d4 As TPD.Duct
        Dim d5 As TPD.Duct, d6 As TPD.Duct, dxc As TPD.DXCoil
        Dim exch As TPD.Exchanger, f1 As TPD.Fan, f2 As TPD.Fan
        Dim hP As Double, lP As Double, hc As TPD.HeatingCoil, j1 As TPD.Junction
        Dim pmEx As Double, j2 As TPD.Junction, j3 As TPD.Junction
        Dim pm As Double, pmInOP As Double, presOffset As Double
        Dim m_db_fahr_heat As Double
        Dim comps() As TPD.SystemComponent, ctrls() As TPD.Controller
        Dim opt As TPD.Optimiser
        Dim si1 As TPD.SensorArc
        Dim si2 As TPD.SensorArc
        Dim si3 As TPD.SensorArc
        Dim si4 As TPD.SensorArc
        Dim si6 As TPD.SensorArc
        Dim si7 As TPD.SensorArc
        Dim si8 As TPD.SensorArc
        Dim dt As TPD.PlantDayType
        Dim grp As TPD.ComponentGroup
        Dim sys As TPD.System

        Dim indMax As Double = 150.0
        m_db_fahr_heat = -50

        ' Same zone scan as in ExportUKBR: indMax is the lowest upper limit and m_db_fahr_heat the
        ' highest lower limit, with 150 and -50 kept when there are no zones.
        For Each z As Zone In Me.Zones
            If z.UpperLimit < indMax Then indMax = z.UpperLimit
            If z.LowerLimit > m_db_fahr_heat Then m_db_fahr_heat = z.LowerLimit
        Next

        ' This splits the fan pressures into damper and optimiser drops. Example: supply 600 and
        ' extract 300 give pm 395, pmEx 205, pmInOP 100 and offset 0. Equal 300/300 gives pm 195,
        ' pmEx 205, pmInOP 20 and offset 20. Supply 300 with extract 600 gives pm 195, pmEx 405,
        ' pmInOP 20 and offset 320.
        hP = Me.FreshAirFan.Pressure
        lP = Me.ExtractFan.Pressure
        If hP > lP Then
            pm = (hP * 2.0 / 3.0) - (5)
            pmEx = (lP * 2.0 / 3.0) + (5)
            pmInOP = (hP - lP) / 3
            presOffset = 0.0
        ElseIf hP = lP Then
            pm = (hP * 2.0 / 3.0) - (5)
            pmEx = (lP * 2.0 / 3.0) + (5)
            pmInOP = (pm + 5.0) / 10.0
            presOffset = pmInOP
        Else
            pm = (hP * 2.0 / 3.0) - (5)
            pmEx = (lP * 2.0 / 3.0) + (5)
            pmInOP = (pm + 5.0) / 10.0
            presOffset = pmInOP + lP - hP
        End If

        sys = plant.AddSystem()
        Select Case Me.TypeStr
            Case rm.GetString("LBL_ASHRAESys6FullName")
                sys.GetPlantRoom().GetEnergyCentre().DataStore.SetInt("AshraeSystemType" + sys.GUID, 6)
            Case rm.GetString("LBL_ASHRAESys8FullName")
                sys.GetPlantRoom().GetEnergyCentre().DataStore.SetInt("AshraeSystemType" + sys.GUID, 8)
        End Select
        Me.GUID = sys.GUID
        ' Both flags simply mirror IsAshrae. isASHRAE later decides whether c1 and c6 exist and
        ' whether c1 is added to the group.
        Dim isASHRAE As Boolean = False
        Dim isASHRAEmoc As Boolean = False

        If Me.IsAshrae Then
            isASHRAE = True
            isASHRAEmoc = True
        End If
        cc = Nothing
        dxc = Nothing
        sys.Name = Me.TypeStr & " - " & Me.Name

        j1 = sys.AddJunction()
        j2 = sys.AddJunction()
        exch = DirectCast(Me.Exchanger.Export(sys, True), TPD.Exchanger)
        f2 = DirectCast(Me.FreshAirFan.Export(sys, True), TPD.Fan)
        f1 = DirectCast(Me.ExtractFan.Export(sys, True), TPD.Fan)
        d2 = sys.AddDamper()
        d1 = sys.AddDamper()
        Dim ss = sys.AddSystemZone()
        opt = DirectCast(Me.Optimiser.Export(sys, True), TPD.Optimiser)
        j3 = sys.AddJunction()
        hc = DirectCast(Me.HeatingCoil.Export(sys, True), TPD.HeatingCoil)
        If Me.Type = tpdxEnums.SystemType.sysBaseline6 Then
            dxc = DirectCast(Me.CoolingCoil.ExportDXCoolingCoil(sys, True), TPD.DXCoil)
        Else
            cc = DirectCast(Me.CoolingCoil.Export(sys, True), TPD.CoolingCoil)
        End If

        j1.SetPosition(100, 110)
        j2.SetPosition(100, 190)
        exch.SetPosition(160, 100)
        opt.SetPosition(240, 100)
        hc.SetPosition(350, 100)
        If Me.Type = tpdxEnums.SystemType.sysBaseline6 Then
            dxc.SetPosition(310, 100)
        Else
            cc.SetPosition(310, 100)
        End If
        f2.SetPosition(390, 100)
        f1.SetPosition(380, 240)
        d2.SetPosition(530, 90)
        d1.SetPosition(530, 240)
        ss.SetPosition(630, 80)
        j3.SetPosition(240, 200)

        f1.SetDirection(TPD.tpdDirection.tpdDirectionLeft)
        d1.SetDirection(TPD.tpdDirection.tpdDirectionLeft)
        j2.SetDirection(TPD.tpdDirection.tpdDirectionLeft)
        j3.SetDirection(TPD.tpdDirection.tpdDirectionRight)
        ' The pressure split above becomes the design pressure drops of the supply damper, the
        ' extract damper and the optimiser.
        d2.DesignPressureDrop = pm
        d1.DesignPressureDrop = pmEx
        opt.DesignPressureDrop = pmInOP
        If Me.Type = tpdxEnums.SystemType.sysBaseline6 Then
            ' Minimum off-coil temperature is the coolest zone upper limit minus the cooling
            ' DeltaT. For ASHRAE, existing modifiers are cleared, then an outside-air-temperature
            ' table is added with two points: x = 0.5 gives the value raised by
            ' tpdxMisc.DeltaT_CfromF(5.0), and x = 0.6 gives the unraised value.
            dxc.MinimumOffcoil.Value = indMax - Me.CoolingCoil.DeltaT
            If isASHRAEmoc Then
                dxc.MinimumOffcoil.ClearModifiers()
                Dim ptn5 As TPD.ProfileDataModifierTable = dxc.MinimumOffcoil.AddModifierTable()
                With ptn5
                    .Multiplier = TPD.tpdProfileDataModifierMultiplier.tpdProfileDataModifierValue1

                    .Clear()
                    .SetVariable(1, TPD.tpdProfileDataVariableType.tpdPDVariableOAT)
                    .AddPoint(0.5, indMax - Me.CoolingCoil.DeltaT + tpdxMisc.DeltaT_CfromF(5.0))
                    .AddPoint(0.6, indMax - Me.CoolingCoil.DeltaT)
                End With
            End If
        Else
            cc.MinimumOffcoil.Value = indMax - Me.CoolingCoil.DeltaT
            If isASHRAEmoc Then
                cc.MinimumOffcoil.ClearModifiers()
                Dim ptn5 As TPD.ProfileDataModifierTable = cc.MinimumOffcoil.AddModifierTable()
                With ptn5
                    .Multiplier = TPD.tpdProfileDataModifierMultiplier.tpdProfileDataModifierValue1

                    .Clear()
                    .SetVariable(1, TPD.tpdProfileDataVariableType.tpdPDVariableOAT)
                    .AddPoint(0.5, indMax - Me.CoolingCoil.DeltaT + tpdxMisc.DeltaT_CfromF(5.0))
                    .AddPoint(0.6, indMax - Me.CoolingCoil.DeltaT)
                End With
            End If
        End If
        ' Maximum off-coil temperature is the warmest zone lower limit plus the heating DeltaT.
        ' Example: 21 + 12 = 33.
        hc.MaximumOffcoil.Value = m_db_fahr_heat + Me.HeatingCoil.DeltaT
        Dim hc3 As TPD.HeatingCoil
        If Me.PreHeatCoil.Enabled Then
            hc3 = DirectCast(Me.PreHeatCoil.Export(sys, True), TPD.HeatingCoil)
            hc3.SetPosition(130, 100)
            duc = sys.AddDuct(j1, 1, hc3, 1)
            sys.AddDuct(hc3, 1, exch, 1)
        Else
            duc = sys.AddDuct(j1, 1, exch, 1)
        End If
        sys.AddDuct(exch, 1, opt, 1)

        If Me.Type = tpdxEnums.SystemType.sysBaseline6 Then
            sys.AddDuct(opt, 1, dxc, 1)
            sys.AddDuct(dxc, 1, hc, 1)

        Else
            sys.AddDuct(opt, 1, cc, 1)
            sys.AddDuct(cc, 1, hc, 1)

        End If

        d3 = sys.AddDuct(hc, 1, f2, 1)
        d4 = sys.AddDuct(f2, 1, d2, 1)
        sys.AddDuct(d2, 1, ss, 1)
        ' Unlike the UKBR layout, return air passes through the extract damper d1 before reaching
        ' the extract fan.
        d5 = sys.AddDuct(ss, 1, d1, 1)

        d5.AddNode(680, 110)
        d5.AddNode(680, 260)
        sys.AddDuct(d1, 1, f1, 1)

        d6 = sys.AddDuct(f1, 1, j3, 1)
        d6.AddNode(250, 250)
        sys.AddDuct(j3, 1, exch, 2)
        sys.AddDuct(j3, 1, opt, 2)
        sys.AddDuct(exch, 2, j2, 1)

        ' Here the names pair up differently from ExportUKBR. c5/c4 form the heating chain and
        ' c2/c3 the cooling chain, while c9 and c8 are the supply and extract fan controllers.
        c5 = sys.AddController()
        c5.Name = rm.GetString("LBL_HeatMin")
        c4 = sys.AddController()
        c4.Name = rm.GetString("LBL_HeatGroup")
        c2 = sys.AddController()
        c2.Name = rm.GetString("LBL_CoolMin")
        c3 = sys.AddController()
        c3.Name = rm.GetString("LBL_CoolGroup")
        c9 = sys.AddController()
        c9.Name = rm.GetString("LBL_FanPresure")
        c8 = sys.AddController()
        c8.Name = rm.GetString("LBL_ExtractPresure")
        cpt = sys.AddController()
        cpt.Name = rm.GetString("LBL_PassThrough")
        c11 = sys.AddController()
        c11.Name = rm.GetString("LBL_Heating")
        c10 = sys.AddController()
        c10.Name = rm.GetString("LBL_Cooling")
        cnc = sys.AddController()
        cnc.Name = rm.GetString("LBL_NotCooling")
        c12 = sys.AddController()
        c12.Name = rm.GetString("LBL_HeatingMin")
        c7 = sys.AddController()
        c7.Name = rm.GetString("LBL_Max")
        c5.SetPosition(370, 180)
        c4.SetPosition(540, 180)
        c2.SetPosition(330, 200)
        c3.SetPosition(570, 200)
        c9.SetPosition(440, 140)
        c8.SetPosition(460, 280)
        cpt.SetPosition(320, 30)
        c11.SetPosition(600, 140)
        c10.SetPosition(620, 160)
        cnc.SetPosition(510, 160)
        c12.SetPosition(570, 140)
        c7.SetPosition(540, 140)
        ca = c5.AddControlArc(hc)
        ca.AddNode(360, 190)

        ca = c5.AddChainArc(c4)
        ca.AddNode(380, 190)

        If Me.Type = tpdxEnums.SystemType.sysBaseline6 Then
            ca = c2.AddControlArc(dxc)
        Else
            ca = c2.AddControlArc(cc)
        End If

        ca.AddNode(320, 210)

        ca = c2.AddChainArc(c3)
        ca.AddNode(340, 210)

        ca = c9.AddControlArc(f2)
        ca.AddNode(410, 150)
        ca = c8.AddControlArc(f1)
        ca.AddNode(420, 290)
        Dim ca132 As TPD.ControlArc = cpt.AddControlArc(exch)
        ca132.AddNode(180, 40)

        ' c7 drives the supply damper d2 and combines c10 with c12. c12 combines c11 and cnc, and
        ' c1 joins c7 in the ASHRAE branch.
        ca132 = c12.AddChainArc(c11)
        ca132.AddNode(580, 150)

        ca132 = c12.AddChainArc(cnc)
        ca132.AddNode(580, 170)


        ca132 = c7.AddChainArc(c10)
        ca132.AddNode(550, 170)

        ca132 = c7.AddChainArc(c12)
        ca132.AddNode(550, 150)

        ca132 = c7.AddControlArc(d2)

        si4 = c4.AddSensorArcToComponent(ss, 1)
        si4.AddNode(645, 190)

        si2 = c3.AddSensorArcToComponent(ss, 1)
        si2.AddNode(645, 210)

        si7 = c8.AddSensorArc(d5)
        si7.SensorPort = 778
        si7.AddNode(630, 290)

        si1 = c10.AddSensorArcToComponent(ss, 1)
        si1.AddNode(645, 170)

        si3 = c11.AddSensorArcToComponent(ss, 1)
        si3.AddNode(645, 150)
        si6 = cnc.AddSensorArc(d4)
        si6.SensorPort = 875
        si8 = cpt.AddSensorArc(d3)
        si8.AddNode(380, 40)

        ' c4 and c3 are the zone heating and cooling controllers. They use the same zone sensor
        ' type with different preset types and opposite gradients.
        c5.ControlType = TPD.tpdControlType.tpdSchedOptimFollowController
        c4.ControlType = TPD.tpdControlType.tpdSchedPI
        c4.Setpoint = 0.0
        c4.Band = 0.5
        c4.Gradient = -1.0
        c4.Max = 1.0
        c4.Min = 0.0
        c4.SensorArc1 = si4
        c4.SensorType = 8
        c4.SensorPresetType = 1

        c2.ControlType = TPD.tpdControlType.tpdSchedOptimPrecedenceController
        c3.ControlType = TPD.tpdControlType.tpdSchedPI
        c3.Setpoint = 0.0
        c3.Band = 0.5
        c3.Gradient = 1.0
        c3.Max = 1.0
        c3.Min = 0.0
        c3.SensorArc1 = si2
        c3.SensorType = 8
        c3.SensorPresetType = 2

        c8.ControlType = TPD.tpdControlType.tpdSchedPI
        c8.SensorType = TPD.tpdSensorType.tpdMixedAirDamper
        ' The extract fan controller senses the return duct d5, with setpoint presOffset + 10.
        ' Example: 300/300 gives 20 + 10 = 30.
        c8.Setpoint = presOffset + 10.0
        c8.Band = 5.0
        c8.Gradient = 1.0
        c8.Min = 0.0
        c8.Max = 1.0
        c8.SensorArc1 = si7

        c7.ControlType = TPD.tpdControlType.tpdSchedOptimPrecedenceController
        c12.ControlType = TPD.tpdControlType.tpdSchedOptimFollowController
        c11.ControlType = TPD.tpdControlType.tpdSchedPI
        c11.Min = 0
        c11.Max = 1
        c11.SensorArc1 = si3
        c11.SensorType = 8
        c11.SensorPresetType = 1
        c11.Setpoint = 0
        c11.Band = 0.5
        c11.Gradient = -1
        c10.ControlType = TPD.tpdControlType.tpdSchedPI

        c10.SensorArc1 = si1
        c10.SensorType = 8
        c10.SensorPresetType = 2
        c10.Setpoint = 0
        c10.Band = 0.5
        c10.Gradient = 1
        c10.Min = 0.0
        c10.Max = 1.0

        cnc.ControlType = TPD.tpdControlType.tpdSchedPI
        cnc.SensorArc1 = si6
        cnc.SensorType = 1
        ' cnc senses d4, after the supply fan, with a setpoint 1 below the warmest zone lower
        ' limit. Example: 21 gives 20.
        cnc.Setpoint = m_db_fahr_heat - 1.0
        cnc.Band = 0.5
        cnc.Gradient = 1.0
        cnc.Min = 0.0
        cnc.Max = 1.0

        cpt.ControlType = TPD.tpdControlType.tpdPI
        cpt.Setpoint = 0.0
        cpt.SensorArc1 = si8
        c6 = Nothing

        ' c1 stays Nothing outside ASHRAE mode. Both the day-type loop and the group controller
        ' list guard it with isASHRAE.
        c1 = Nothing
        ' In ASHRAE mode, the supply fan controller c9 becomes a volume reset chained through c6
        ' to c7, which gains a minimum-fresh-air controller c1. Otherwise c9 is a PI on d4 with
        ' setpoint pm + presOffset + 5. Example: supply 600 and extract 300 give 395 + 0 + 5 =
        ' 400.
        If isASHRAE Then
            c1 = sys.AddController()
            c1.Name = rm.GetString("LBL_MinFreshAir")

            c1.SetPosition(570, 140)
            c1.SensorArc1 = c1.AddSensorArcToComponent(ss, 1)
            c7.AddChainArc(c1)
            c1.SensorType = TPD.tpdSensorType.tpdMinimumFreshAir
            c1.Setpoint = 0.0
            c1.Band = 1.0
            c1.Gradient = -1.0
            c6 = sys.AddController()
            c6.AddChainArc(c7)
            c6.ControlType = TPD.tpdControlType.tpdSchedOptimPrecedenceController
            c6.SetPosition(470, 140)
            c9.AddChainArc(c6)
            c9.ControlType = TPD.tpdControlType.tpdVolReset

            c9.Setpoint = 0.99
            c9.Band = 0.09
            c9.Gradient = 1.0
            c9.Min = 0.1
            c9.Max = 1.0
        Else
            si1 = c9.AddSensorArc(d4)
            si1.AddNode(490, 150)

            c9.ControlType = TPD.tpdControlType.tpdSchedPI
            c9.SensorType = TPD.tpdSensorType.tpdMixedAirDamper
            c9.Setpoint = pm + presOffset + 5.0
            c9.Band = 5.0
            c9.Gradient = -1.0
            c9.Min = 0.0
            c9.Max = 1.0
            c9.SensorArc1 = si1

        End If

        Dim c15 As TPD.Controller = Nothing
        Dim c14 As TPD.Controller = Nothing
        Dim c6a As TPD.Controller = Nothing
        Dim c13 As TPD.Controller = Nothing
        Dim cOpt As TPD.Controller = Nothing
        ' Same optimiser economiser arrangement as in ExportUKBR, under different variable names.
        ' c15 drives the optimiser through ports 0, 1 and 2 from c14 (high limit on the inlet
        ' duct), c13 (on d6) and c6a (on d3). Non-ASHRAE systems get a single cOpt, except UKBR
        ' with a plain mixing box.
        If Me.IsAshrae Then
            c15 = sys.AddController()
            c14 = sys.AddController()
            c6a = sys.AddController()
            c13 = sys.AddController()

            c15.SetPosition(270, 60)
            c14.SetPosition(200, 60)
            c6a.SetPosition(370, 60)
            c13.SetPosition(280, 180)
            c15.AddControlArc(opt)
            Dim ca1201 As TPD.ControlArc = c15.AddChainArc(c14)
            Dim ca1241 As TPD.ControlArc = c15.AddChainArc(c6a)
            Dim ca1231 As TPD.ControlArc = c15.AddChainArc(c13)

            ca1201.AddNode(270, 70)
            ca1241.AddNode(270, 70)
            ca1231.AddNode(300, 80)

            Dim sis3 As TPD.SensorArc = c6a.AddSensorArc(d3)
            Dim sis2 As TPD.SensorArc = c14.AddSensorArc(duc)
            sis3.AddNode(380, 70)
            sis2.AddNode(140, 70)

            c15.ControlType = 5
            ca1201.ControlPort = 0
            ca1231.ControlPort = 1
            ca1241.ControlPort = 2

            c14.ControlType = TPD.tpdControlType.tpdSchedPI
            c14.SensorType = 1
            c14.Setpoint = Me.Optimiser.HighLimitShutoff ''' define high limit shutoff setpoint. 
            c14.Band = 0.01
            c14.Gradient = 1.0
            c14.SensorArc1 = sis2
            If (Me.Optimiser.Behaviour = tpdxEnums.MixingBoxType.MixingBox) Then c14.Min = 1.0

            c13.ControlType = TPD.tpdControlType.tpdPI
            c13.Setpoint = 0.0
            c13.SensorType = TPD.tpdSensorType.tpdCoolingCoilDamper
            c13.SensorArc1 = c13.AddSensorArc(d6)

            c6a.ControlType = TPD.tpdControlType.tpdPI
            c6a.Setpoint = 0.0
            c6a.SensorType = TPD.tpdSensorType.tpdCoolingCoilDamper
            c6a.SensorArc1 = sis3


        ElseIf Not (tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio And _
                       Me.Optimiser.Behaviour = tpdxEnums.MixingBoxType.MixingBox) Then
            cOpt = sys.AddController()
            cOpt.SetPosition(320, 70)
            Dim sis2 As TPD.SensorArc = cOpt.AddSensorArc(d3)
            sis2.AddNode(380, 80)
            ca = cOpt.AddControlArc(opt)
            ca.AddNode(270, 80)
            If Me.Optimiser.Behaviour = tpdxEnums.MixingBoxType.Optimiser Then
                cOpt.ControlType = TPD.tpdControlType.tpdPI

                cOpt.Name = rm.GetString("LBL_PassThroughOp")

            Else
                cOpt.ControlType = TPD.tpdControlType.tpdSchedPI
                cOpt.Min = 1.0
                cOpt.Max = 1.0
            End If
            cOpt.Setpoint = 0.0
            cOpt.SensorArc1 = sis2
        End If

        ' Each controller gets every calendar day type. Those created under conditions are visited
        ' only under the same conditions, so none that is Nothing is called.
        For i As Integer = 1 To doc.EnergyCentre.GetCalendar().GetDayTypeCount()
            dt = doc.EnergyCentre.GetCalendar().GetDayType(i)
            c5.AddDayType(dt)
            c4.AddDayType(dt)
            c2.AddDayType(dt)
            c3.AddDayType(dt)
            cpt.AddDayType(dt)
            c9.AddDayType(dt)
            c8.AddDayType(dt)
            c11.AddDayType(dt)
            c10.AddDayType(dt)
            cnc.AddDayType(dt)
            c12.AddDayType(dt)
            c7.AddDayType(dt)
            If (isASHRAE = True) Then
                c6.AddDayType(dt)
                c1.AddDayType(dt)
            End If
            ' The ASHRAE controllers exist only when IsAshrae is set. cOpt gets day types under
            ' the same test that created it.
            If Me.IsAshrae Then
                c14.AddDayType(dt)
                c15.AddDayType(dt)
                c13.AddDayType(dt)
                c6a.AddDayType(dt)
            ElseIf Not (tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio And _
                                Me.Optimiser.Behaviour = tpdxEnums.MixingBoxType.MixingBox) Then
                cOpt.AddDayType(dt)
            End If
        Next

        ReDim comps(1)
        comps(0) = d2
        comps(1) = ss
        ' There are seven zone-level controllers. In ASHRAE mode the array is grown by one with
        ' its existing entries kept, and c1 is appended, so the group also replicates the
        ' minimum-fresh-air controller.
        ReDim ctrls(6)
        ctrls(0) = c4
        ctrls(1) = c3
        ctrls(2) = c10
        ctrls(3) = c11
        ctrls(4) = cnc
        ctrls(5) = c12
        ctrls(6) = c7
        If isASHRAE Then
            ReDim Preserve ctrls(7)
            ctrls(7) = c1
        End If
        grp = sys.AddGroup(comps, ctrls)

        grp.SetMultiplicity(Me.Members.Count)

        Dim m As sysPFPVAVMember
        For Each m In Me.Members
            m.Damper.Name = String.Format(rm.GetString("FMT_NameDamper"), m.Zone.Name)
            ' Same per-member index arithmetic as in ExportUKBR: the member at index i uses
            ' component 2i+3 (damper) and component 2i+4 (zone).
            Dim dmp As TPD.Damper = DirectCast(m.Damper.Export(grp.GetComponent(((2 + (Me.Members.IndexOf(m) * 2)) + 1)), False), TPD.Damper)
            Dim zn As TPD.SystemZone = DirectCast(m.Zone.Export(grp.GetComponent((2 + (Me.Members.IndexOf(m) * 2)) + 2), False), TPD.SystemZone)
            Dim dfcu2 As New compFanCoilUnit(m, m.TerminalFan, m.Radiator, Nothing, tpdxEnums.ZoneCompPositionType.ParrallelTerminal)
            Dim dfcu As TPD.FanCoilUnit = DirectCast(dfcu2.Export(zn, True), TPD.FanCoilUnit)

            If (Me.CoolingCoil.DesignCondition IsNot Nothing) Then
                DirectCast(dfcu.HeatingDuty, TPD.ISizedVariable).AddDesignCondition(DirectCast(Me.CoolingCoil.DesignCondition.TPDObject, TPD.DesignConditionLoad))
            End If

            dmp.Capacity = m.Zone.GetZoneLoad(sys.GetPlantRoom().GetEnergyCentre()).FloorArea
            ' Here each member damper also receives the supply pressure share pm and a
            ' minimum-ventilation flow type.
            dmp.DesignPressureDrop = pm
            dmp.MinimumFlowType = TPD.tpdFlowRateType.tpdFlowRateMinVentilation
            ' Every pass overwrites this, so the last member's multiplicity remains.
            sys.Multiplicity = m.Multiplicity

            If m.FreshAirFan.FanType = tpdxEnums.FanType.Sized Then
                DirectCast(zn.FlowRate, TPD.SizedFlowVariable).SizeValue1 = m.HeatingCoil.DeltaT
                DirectCast(zn.FlowRate, TPD.SizedFlowVariable).SizeValue2 = m.CoolingCoil.DeltaT
            End If

            If Me.IsAshrae Then
                Dim ec As TPD.EnergyCentre = sys.GetPlantRoom().GetEnergyCentre()
                For i As Integer = 1 To ec.GetDesignConditionCount()
                    DirectCast(dfcu.DesignFlowRate, TPD.SizedFlowVariable).AddDesignCondition(ec.GetDesignCondition(i))
                    DirectCast(dfcu.MinimumFlowRate, TPD.SizedFlowVariable).AddDesignCondition(ec.GetDesignCondition(i))
                Next
                DirectCast(dfcu.DesignFlowRate, TPD.SizedFlowVariable).SizeValue1 = Me.HeatingCoilField.DeltaT
                DirectCast(dfcu.DesignFlowRate, TPD.SizedFlowVariable).SizeValue2 = Me.CoolingCoilField.DeltaT
                DirectCast(dfcu.MinimumFlowRate, TPD.SizedFlowVariable).SizeValue1 = Me.HeatingCoilField.DeltaT
                DirectCast(dfcu.MinimumFlowRate, TPD.SizedFlowVariable).SizeValue2 = Me.CoolingCoilField.DeltaT
            End If
        Next
        ' Unlike ExportUKBR, these flow settings run for every client that reaches this method.
        If Me.Optimiser.FlowType = tpdxEnums.FanType.Sized Then
            opt.MinFreshAirType = TPD.tpdFlowRateType.tpdFlowRateCustomSized
            f2.MinimumFlowType = TPD.tpdFlowRateType.tpdFlowRateCustomSized
            f1.MinimumFlowType = TPD.tpdFlowRateType.tpdFlowRateCustomSized
        Else
            DirectCast(f2.MinimumFlowRate, TPD.SizedFlowVariable).Value = DirectCast(opt.MinFreshAirRate, TPD.SizedFlowVariable).Value
            DirectCast(f1.MinimumFlowRate, TPD.SizedFlowVariable).Value = DirectCast(opt.MinFreshAirRate, TPD.SizedFlowVariable).Value
        End If

        If Me.FreshAirFan.FanType = tpdxEnums.FanType.Sized Then
            f2.DesignFlowType = 2
            f1.DesignFlowType = 2
            d1.DesignFlowType = 2
            opt.DesignFlowType = 2
        End If

    End Sub

    ''' <summary>
    ''' This acts on the optimiser's TPD object rather than on the model. The minimum-fresh-air mode
    ''' is replaced by mechanical cooling for ASHRAE. For non-UKBR clients with a plain mixing box,
    ''' the schedule is removed again after being set.
    ''' </summary>
    Public Overrides Sub ApplyOccupancySchedule(ByVal sched As TPD.PlantSchedule)
        Me.Optimiser.TPDObject.SetSchedule(sched)
        Me.Optimiser.TPDObject.ScheduleMode = TPD.tpdOptimiserScheduleMode.tpdScheduledMinimumFreshAir
        If Me.IsAshrae Then
            Me.Optimiser.TPDObject.ScheduleMode = TPD.tpdOptimiserScheduleMode.tpdScheduledMechanicalCooling
        End If
        ' Not binds tighter than And, so the test reads: client is not UKBRStudio, and behaviour
        ' is MixingBox.
        If Not tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio And _
                Me.Optimiser.Behaviour = tpdxEnums.MixingBoxType.MixingBox Then
            Me.Optimiser.TPDObject.RemoveSchedule()
        End If
    End Sub

    Public Overrides Function Clone(ByVal zones As Dictionary(Of String, Zone), ByVal grps As Dictionary(Of BaseGroup, BaseGroup), ByVal dcs As Dictionary(Of DesignCondition, DesignCondition)) As HVACSystem
        ' A new instance goes through the constructor and gets default components; CloneInto then
        ' replaces all of them.
        Return CloneInto(New sysPFPVAV(), zones, grps, dcs)
    End Function

    ''' <summary>
    ''' Copies this system into sys, a new system of its own type. A baseline subclass gives it
    ''' with its circuits set, since its Zones setter sets the members up on them with its
    ''' defaults; the components are copied after that, so they keep this system's values.
    ''' </summary>
    Protected Function CloneInto(ByVal sys As sysPFPVAV, ByVal zones As Dictionary(Of String, Zone), ByVal grps As Dictionary(Of BaseGroup, BaseGroup), ByVal dcs As Dictionary(Of DesignCondition, DesignCondition)) As HVACSystem
        sys.Description = Me.Description
        sys.Multiplicity = Me.Multiplicity
        sys.Name = Me.Name
        sys.GUID = Me.GUID
        sys.ExcludeFromExport = Me.ExcludeFromExport
        Dim newZones As New Collections.ObjectModel.Collection(Of Zone)
        For Each z As Zone In Me.Zones
            ' The dictionary indexer throws KeyNotFoundException if any zone's GUID was not
            ' mapped, so every zone must be cloned before the system.
            newZones.Add(zones(z.GUID))
        Next
        ' Assigning Zones creates a default member for each mapped zone. This must happen before
        ' the member loop, which fills those members in.
        sys.Zones = newZones

        ' Components are cloned with the new system as owner, so the copy shares no component
        ' objects with the source.
        sys.ExtractFan = DirectCast(Me.ExtractFan.Clone(sys, Nothing, dcs, grps), compFan)
        sys.FreshAirFan = DirectCast(Me.FreshAirFan.Clone(sys, Nothing, dcs, grps), compFan)
        sys.Exchanger = DirectCast(Me.Exchanger.Clone(sys, Nothing, dcs, grps), compExchanger)
        sys.Optimiser = DirectCast(Me.Optimiser.Clone(sys, Nothing, dcs, grps), compOptimiser)
        sys.HeatingCoil = DirectCast(Me.HeatingCoil.Clone(sys, Nothing, dcs, grps), compHeatCoil)
        sys.CoolingCoil = DirectCast(Me.CoolingCoil.Clone(sys, Nothing, dcs, grps), compCoolCoil)
        sys.PreHeatCoil = DirectCast(Me.PreHeatCoil.Clone(sys, Nothing, dcs, grps), compPreHeat)
        ' The fields were replaced after construction, so the component list is rebuilt to hold
        ' the clones rather than the defaults.
        sys.InitComponents()

        Dim m As sysPFPVAVMember
        For Each m In sys.Members
            ' The source member is found by the zone's GUID. Cloned zones keep their GUIDs, which
            ' the lookup through zones(z.GUID) above also relies on.
            Dim tm As sysPFPVAVMember = DirectCast(Me.FindMemberByGUID(m.Zone.GUID), sysPFPVAVMember)
            m.Description = tm.Description
            m.Radiator = DirectCast(tm.Radiator.Clone(sys, Nothing, dcs, grps), compHeatCoil)
            m.Damper = DirectCast(tm.Damper.Clone(sys, Nothing, dcs, grps), compDamper)
            m.TerminalFan = DirectCast(tm.TerminalFan.Clone(sys, Nothing, dcs, grps), compFan)
            m.Zone.System = sys
            m.InitComponents()
        Next

        If Me.RegsObject IsNot Nothing Then
            sys.RegsObject = Me.RegsObject.Clone()
        End If

        Return sys
    End Function


    ''' <summary>
    ''' The first member serves as the template for the terminal fan values. With no members,
    ''' Members(0) throws, and the catch falls back to the base implementation; so does any other
    ''' failure, even after some fields have been written.
    ''' </summary>
    Public Overrides Sub UpdatePropertyTransferStore()
        Try
            Dim m As sysPFPVAVMember = DirectCast(Members(0), sysPFPVAVMember)

            'Supply Fan
            PropertyTransferStore.SupplyFanSet = True
            PropertyTransferStore.SupplyFanSFP = Me.FreshAirFan.SFP
            PropertyTransferStore.SupplyFanHeatGain = Me.FreshAirFan.HeatGainFactor

            'Extract Fan
            PropertyTransferStore.ExtractFanSet = True
            PropertyTransferStore.ExtractFanSFP = Me.ExtractFan.SFP
            PropertyTransferStore.ExtractFanHeatGain = Me.ExtractFan.HeatGainFactor

            'Exchanger
            PropertyTransferStore.ExchangerSet = True
            PropertyTransferStore.ExchangerSensEff = Me.Exchanger.SensibleEfficiency
            PropertyTransferStore.ExchangerLateEff = Me.Exchanger.LatentEfficiency


            'Terminal Fan
            PropertyTransferStore.TerminalFanSet = True
            ' Only the flow value that matches the fan type is stored, and a sized fan stores no
            ' flow. The type itself is always stored so it can be restored.
            If m.TerminalFan.FanType = tpdxEnums.FanType.AirChangesPerHour Then
                PropertyTransferStore.TerminalFanFlowRateACH = m.TerminalFan.FlowRateACH
            ElseIf m.TerminalFan.FanType = tpdxEnums.FanType.LitrePerSecPerMetreSq Then
                PropertyTransferStore.TerminalFanFlowPerArea = m.TerminalFan.FlowRatePerMetreSq
            ElseIf m.TerminalFan.FanType <> tpdxEnums.FanType.Sized Then
                PropertyTransferStore.TerminalFanFlowRate = m.TerminalFan.FlowRate
            End If
            PropertyTransferStore.TerminalFanSFP = m.TerminalFan.SFP
            PropertyTransferStore.TerminalFanHeatGain = m.TerminalFan.HeatGainFactor
            PropertyTransferStore.TerminalFanFlowSizeType = m.TerminalFan.FanType
            If tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
                PropertyTransferStore.AmendForUKBR()
            End If

        Catch ex As Exception
            MyBase.UpdatePropertyTransferStore()
        End Try
    End Sub

    ''' <summary>
    ''' Fans and exchanger are updated only when their Set flag is true. Terminal settings go to
    ''' every member. A flow value of zero counts as unset and is skipped, so zero cannot be
    ''' transferred. Any exception falls back to the base implementation.
    ''' </summary>
    Public Overrides Sub ApplyPropertyTransferStore()
        Try
            With PropertyTransferStore
                'Supp fan
                If .SupplyFanSet Then
                    Me.FreshAirFan.SFP = .SupplyFanSFP
                    Me.FreshAirFan.HeatGainFactor = .SupplyFanHeatGain
                End If

                'Extract fan
                If .ExtractFanSet Then
                    Me.ExtractFan.SFP = .ExtractFanSFP
                    Me.ExtractFan.HeatGainFactor = .ExtractFanHeatGain
                End If
                'Exchanger
                If .ExchangerSet Then
                    Me.Exchanger.SensibleEfficiency = .ExchangerSensEff
                    Me.Exchanger.LatentEfficiency = .ExchangerLateEff
                End If

                'Terminal Fan
                If .TerminalFanSet Then
                    For Each m As sysPFPVAVMember In Me.Members
                        m.TerminalFan.SFP = .TerminalFanSFP
                        If .TerminalFanFlowRateACH <> 0.0 Then
                            m.TerminalFan.FlowRateACH = .TerminalFanFlowRateACH
                        End If

                        If .TerminalFanFlowRate <> 0.0 Then
                            m.TerminalFan.FlowRate = .TerminalFanFlowRate
                        End If
                        If .TerminalFanFlowPerArea <> 0 Then
                            m.TerminalFan.FlowRatePerMetreSq = .TerminalFanFlowPerArea
                        End If

                        m.TerminalFan.HeatGainFactor = .TerminalFanHeatGain
                        ' The fan type is assigned after the flow values, so the member ends with
                        ' the stored type whichever flow fields were written.
                        m.TerminalFan.FanType = .TerminalFanFlowSizeType

                    Next
                End If

            End With
        Catch ex As Exception
            MyBase.ApplyPropertyTransferStore()
        End Try
    End Sub

    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        ' The pre-heat coil is created and registered before writing, so the file always holds a
        ' PreHeatCoil node.
        If Me.PreHeatCoilField Is Nothing Then
            Me.PreHeatCoilField = New compPreHeat()
            InitComponents()
        End If

        ' The base state is written or read first, then each component under a fixed element name.
        ' Renaming one of these names changes which saved data it reads.
        MyBase.Serialise(node)
        node.Serialise(Of compExchanger)("Exchanger", ExchangerField)
        node.Serialise(Of compFan)("FreshAirFan", FreshAirFanField)
        node.Serialise(Of compFan)("ExtractFan", ExtractFanField)
        node.Serialise(Of compOptimiser)("Optimiser", OptimiserField)
        node.Serialise(Of compHeatCoil)("HeatingCoil", HeatingCoilField)
        node.Serialise(Of compCoolCoil)("CoolingCoil", CoolingCoilField)
        node.Serialise(Of compPreHeat)("PreHeatCoil", PreHeatCoilField)

        ' After a read, the fields hold newly deserialised objects, so the component list is
        ' rebuilt from them.
        If node.Type = XmlWrapper.WRType.Read Then InitComponents()
    End Sub


End Class
