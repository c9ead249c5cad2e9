' Models a ventilation system with a heat exchanger, fresh-air optimiser, central cooling and
' heating coils, supply and extract fans and an optional pre-heat coil, serving zones that each
' get a member with its own damper, terminal fan and radiator. The constructor and InitComponents
' build the component list, and the Zones setter and AddZone keep exactly one member per zone.
' Export picks one of two builders. Each builder adds a TPD system, lays ducts along the air path,
' wires controllers through sensor and control arcs, registers every controller for each calendar
' day type, then exports the members into a repeated component group. Clone, the property-transfer
' pair and Serialise copy, carry or persist the same component fields and then rebuild the
' component list.
Imports TPDx.tpdxEnums
Public Class sysFATVAV
    Inherits HVACSystem

#Region " Fields "
    ''' <summary>
    ''' The constructor creates these fields, and the public setters or Clone can replace them.
    ''' InitComponents must run after any replacement so that Components holds the current
    ''' instances.
    ''' </summary>
    Private ExchangerField As compExchanger = Nothing
    Private FreshAirFanField As compFan = Nothing
    Private ExtractFanField As compFan = Nothing
    Private OptimiserField As compOptimiser = Nothing
    Private HeatingCoilField As compHeatCoil = Nothing
    Private CoolingCoilField As compCoolCoil = Nothing
#End Region

    ''' <summary>
    ''' Builds the default parts and labels them from the resource table. The supply fan gets an SFP
    ''' of 1.2 and the extract fan 0.9, both fans are marked as sized, and then Components is
    ''' filled. rm can be read here because field initialisers run before the constructor body.
    ''' </summary>
    Sub New()
        ExchangerField = New compExchanger
        FreshAirFanField = New compFan(Me, False, True, False)
        ExtractFanField = New compFan(Me, False, True, False)
        OptimiserField = New compOptimiser
        HeatingCoilField = New compHeatCoil(Me)
        CoolingCoilField = New compCoolCoil(Me)

        ' Every display name comes from the resource table, so the text follows the resources
        ' rather than being fixed in code.
        ExchangerField.Name = rm.GetString("LBL_Exchanger")
        FreshAirFanField.SFP = 1.2
        FreshAirFanField.Name = rm.GetString("LBL_FreshAirFan")
        ExtractFanField.SFP = 0.9
        ExtractFanField.Name = rm.GetString("LBL_ExtractFan")
        OptimiserField.Name = rm.GetString("LBL_MixingBox")
        HeatingCoilField.Name = rm.GetString("LBL_HeatingCoil")
        CoolingCoilField.Name = rm.GetString("LBL_CoolingCoil")

        FreshAirFanField.FanType = FanType.Sized
        ExtractFanField.FanType = FanType.Sized
        InitComponents()
    End Sub

#Region " Properties "

    ''' <summary>
    ''' A fixed value for every instance, so code that switches on system type always routes this
    ''' class the same way.
    ''' </summary>
    <System.ComponentModel.Browsable(False), OurCategory("LBL_System")> _
    Public Overrides ReadOnly Property Type() As tpdxEnums.SystemType
        Get
            Return tpdxEnums.SystemType.sysFATVAV
        End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public Overrides ReadOnly Property TypeStr() As String
        Get
            Return rm.GetString("LBL_FATVAV")
        End Get
    End Property

    ''' <summary>
    ''' Rebuilds Components from scratch in a fixed order: pre-heat, exchanger, supply fan, extract
    ''' fan, optimiser, heating coil, cooling coil. Clearing first means repeated calls never
    ''' duplicate entries. Reading PreHeatCoil through the property creates the pre-heat coil if it
    ''' is missing.
    ''' </summary>
    Public Overrides Sub InitComponents()
        Components.Clear()
        Components.Add(PreHeatCoil)
        Components.Add(ExchangerField)
        Components.Add(FreshAirFanField)
        Components.Add(ExtractFanField)
        Components.Add(OptimiserField)
        Components.Add(HeatingCoilField)
        Components.Add(CoolingCoilField)
        ' Both central coils are flagged before the base initialisation runs, so that
        ' initialisation already sees them as having setpoints.
        HeatingCoilField.HasSetpoint = True
        CoolingCoilField.HasSetpoint = True
        MyBase.InitComponents()
    End Sub
    ''' <summary>
    ''' No kind of initialisation needs extra work for this system, so every kind goes straight to
    ''' the base class.
    ''' </summary>
    Public Overrides Sub InitSpecial(ByVal initKind As InitType)
        Select Case initKind
            Case tpdxEnums.InitType.ZoneMember

            Case tpdxEnums.InitType.Special

            Case tpdxEnums.InitType.UpdateProps

        End Select
        MyBase.InitSpecial(initKind)
    End Sub

    ''' <summary>
    ''' The getter creates the coil on first read, so a read never returns Nothing. A setter can
    ''' still store Nothing until the next read or until Serialise replaces it.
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
    Private PreHeatCoilField As compPreHeat = Nothing
    ''' <summary>
    ''' Resource table for every label and name format used in this class. It is initialised before
    ''' the constructor body uses it.
    ''' </summary>
    Private rm As System.Resources.ResourceManager = My.Resources.ResourceManager

    ''' <summary>
    ''' These setters replace a component without touching Components, so callers must follow them
    ''' with InitComponents, as Clone does.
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
    ''' The getter returns the stored collection directly. The setter reconciles Members with the
    ''' new collection: members whose zone is gone are dropped, every zone is pointed at this
    ''' system, and a zone with no member gets a new member whose terminal fan runs at 8 air changes
    ''' per hour.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    <OurCategory("LBL_System")> _
    Public Overrides Property Zones() As System.Collections.ObjectModel.Collection(Of Zone)
        Get
            Return ZonesField
        End Get
        Set(ByVal value As System.Collections.ObjectModel.Collection(Of Zone))
            ' The loops below read Zones rather than value, so they depend on the base setter
            ' making value the current collection.
            MyBase.Zones = value
            Dim m As sysFATVAVMember
            ' Walks backwards so that removing a member does not shift the indices still to be
            ' visited.
            For i As Integer = Members.Count - 1 To 0 Step -1
                m = CType(Members(i), sysFATVAVMember)
                If Not Zones.Contains(m.Zone) Then
                    Members.Remove(m)
                End If
            Next
            Dim found As Boolean
            Dim z As Zone
            ' Zones are visited from last to first, so new members are appended in reverse zone
            ' order while existing members keep their place.
            For i As Integer = Zones.Count - 1 To 0 Step -1
                z = Zones(i)
                z.System = Me
                found = False
                ' Matching is by reference. A member holding a different Zone object with equal
                ' data does not count.
                For j As Integer = 0 To Members.Count - 1
                    If Members(j).Zone Is z Then
                        found = True
                        Exit For
                    End If
                Next
                If Not found Then
                    Dim mem As New sysFATVAVMember(Me)
                    mem.Zone = z
                    mem.TerminalFan.FlowRateACH = 8
                    Members.Add(mem)
                End If
            Next
        End Set
    End Property
    ''' <summary>
    ''' Adds a zone once and ignores a zone already in Zones. A new member copies its description
    ''' and clones of the radiator, damper and terminal fan from the first existing member, so that
    ''' member acts as the template for all later ones. A member created when no other member exists
    ''' starts with 8 air changes per hour instead.
    ''' </summary>
    Public Overrides Sub AddZone(ByVal _zone As Zone)
        If Zones.Contains(_zone) Then Exit Sub

        Zones.Add(_zone)
        _zone.System = Me
        Dim found As Boolean = False
        Dim mem As sysFATVAVMember
        ' A member may already refer to this zone even though the zone was not in Zones. In that
        ' case no second member is made.
        For j As Integer = 0 To Members.Count - 1
            If Members(j).Zone Is _zone Then
                found = True
                Exit For
            End If
        Next

        If Not found Then
            mem = New sysFATVAVMember(Me)
            mem.Zone = _zone
            If Members.Count > 0 Then
                Dim std As sysFATVAVMember = CType(Members.First, sysFATVAVMember)
                mem.Description = std.Description
                ' The clones get no group or design-condition maps. The heating and electrical
                ' group links are then set from the template by reference, so the new member
                ' shares the template's groups.
                mem.Radiator = CType(std.Radiator.Clone(Me, Nothing, Nothing, Nothing), compHeatCoil)
                mem.Damper = CType(std.Damper.Clone(Me, Nothing, Nothing, Nothing), compDamper)
                mem.TerminalFan = CType(std.TerminalFan.Clone(Me, Nothing, Nothing, Nothing), compFan)
                If Not std.Radiator.HeatingGroup Is Nothing Then
                    mem.Radiator.HeatingGroup = std.Radiator.HeatingGroup
                End If
                If Not std.TerminalFan.ElecGroup Is Nothing Then
                    mem.TerminalFan.ElecGroup = std.TerminalFan.ElecGroup
                End If

                ' Runs after the parts are swapped in, matching the order Clone uses for members.
                mem.InitComponents()
                mem.Zone.System = Me
            Else
                ' Reached only when Members is empty, so only that member gets the fixed 8 air
                ' changes per hour default.
                mem.TerminalFan.FlowRateACH = 8
            End If
            Members.Add(mem)
        End If
    End Sub
#End Region

#Region " Export "
    ''' <summary>
    ''' UKBR Studio and ASHRAE runs use ExportUKBR, which is controller-based. All other launch
    ''' clients use ExportTraditional, which balances fan pressures against damper and optimiser
    ''' pressure drops.
    ''' </summary>
    Public Overrides Sub Export(ByVal doc As TPD.TPDDoc, ByVal plant As TPD.PlantRoom)

        If (LaunchClient = LaunchClientType.UKBRStudio Or IsAshrae) Then
            Me.ExportUKBR(doc, plant)
        Else
            Me.ExportTraditional(doc, plant)
        End If

    End Sub
    ''' <summary>
    ''' Writes this system into the plant room. Air runs from the inlet junction through the
    ''' optional pre-heat coil, exchanger, optimiser, cooling coil, heating coil, supply fan, damper
    ''' and zone group. It returns through the extract fan to a mid junction that feeds both the
    ''' exchanger's second port and the optimiser's second port, and leaves through the exchanger to
    ''' the outlet junction.
    ''' </summary>
    Public Sub ExportUKBR(ByVal doc As TPD.TPDDoc, ByVal plant As TPD.PlantRoom)

        ' The supply fan flow drives both the extract flow and the optimiser's maximum fresh air,
        ' so supply and extract stay balanced in the export.
        ExtractFan.FlowRate = FreshAirFan.FlowRate
        Optimiser.MaxFreshAir = FreshAirFan.FlowRate
        ' a ends as the lowest zone upper limit and b as the highest zone lower limit, since any
        ' real limit replaces the starting values 150 and -50. Upper limits 26 and 24 with lower
        ' limits 19 and 21 give a = 24 and b = 21. With no zones, a and b stay at 150 and -50.
        Dim a As Double = 150
        Dim b As Double = -50
        For Each z As Zone In Zones
            If z.UpperLimit < a Then a = z.UpperLimit
            If z.LowerLimit > b Then b = z.LowerLimit
        Next

        Dim sys As TPD.System = plant.AddSystem
        ' This object takes the GUID of the system just added, replacing any GUID from an earlier
        ' export.
        GUID = sys.GUID
        sys.Name = Me.TypeStr & " - " & Name

        Dim jIn As TPD.Junction = sys.AddJunction
        Dim jOut As TPD.Junction = sys.AddJunction
        ' Each component's Export adds its TPD counterpart to sys. The casts assume those exports
        ' return the matching TPD types.
        Dim exch As TPD.Exchanger = CType(Me.Exchanger.Export(sys, True), TPD.Exchanger)
        Dim fresh As TPD.Fan = CType(Me.FreshAirFan.Export(sys, True), TPD.Fan)
        Dim extract As TPD.Fan = CType(Me.ExtractFan.Export(sys, True), TPD.Fan)
        Dim d2 As TPD.Damper = sys.AddDamper
        Dim sysZone As TPD.SystemZone = sys.AddSystemZone
        Dim opt As TPD.Optimiser = CType(Me.Optimiser.Export(sys, True), TPD.Optimiser)
        Dim jMid As TPD.Junction = sys.AddJunction
        Dim hCoil As TPD.HeatingCoil = CType(Me.HeatingCoil.Export(sys, True), TPD.HeatingCoil)
        Dim cCoil As TPD.CoolingCoil = CType(Me.CoolingCoil.Export(sys, True), TPD.CoolingCoil)

        'Assign positions for skeleton
        jIn.SetPosition(100, 110)
        ' Fixed canvas coordinates. The cooling coil sits left of the heating coil (310 against
        ' 350), matching the duct order below, where air reaches the cooling coil first.
        jOut.SetPosition(100, 190)
        exch.SetPosition(160, 100)
        opt.SetPosition(240, 100)
        hCoil.SetPosition(350, 100)
        cCoil.SetPosition(310, 100)
        fresh.SetPosition(390, 100)
        extract.SetPosition(380, 240)
        d2.SetPosition(530, 90)
        sysZone.SetPosition(630, 80)
        jMid.SetPosition(240, 200)

        ' The return-side parts face west so the return path can be drawn right to left back to
        ' the exchanger.
        extract.SetDirection(TPD.tpdDirection.West)
        jOut.SetDirection(TPD.tpdDirection.West)
        jMid.SetDirection(TPD.tpdDirection.East)

        ' dOut2 (the supply fan outlet) and dFresh (the duct from the heating coil into the supply
        ' fan) are the duct sensor points for the temperature-limit and pass-through controllers.
        Dim dIn, dOut, dOut2, dFresh, dZone As TPD.Duct

        'Exchanger
        If PreHeatCoil.Enabled Then
            ' With pre-heat enabled, the coil sits between the inlet junction and the exchanger.
            ' Otherwise the inlet feeds the exchanger directly.
            Dim pheat As TPD.HeatingCoil = CType(PreHeatCoil.Export(sys, True), TPD.HeatingCoil)
            pheat.SetPosition(130, 100)
            dIn = sys.AddDuct(jIn, 1, pheat, 1)
            sys.AddDuct(pheat, 1, exch, 1)
        Else
            dIn = sys.AddDuct(jIn, 1, exch, 1)
        End If
        'Optimiser
        sys.AddDuct(exch, 1, opt, 1)
        'Cool Coil
        sys.AddDuct(opt, 1, cCoil, 1)
        'Heat Coil
        sys.AddDuct(cCoil, 1, hCoil, 1)
        'Damper to Fan
        dFresh = sys.AddDuct(hCoil, 1, fresh, 1)
        'Fan to Damper
        dOut2 = sys.AddDuct(fresh, 1, d2, 1)
        'Damper to Zone group
        sys.AddDuct(d2, 1, sysZone, 1)
        'Zone group to Fan
        dZone = sys.AddDuct(sysZone, 1, extract, 1)
        ' These bend points route the return duct around the right of the zone group and down to
        ' the extract fan.
        dZone.AddNode(680, 110)
        dZone.AddNode(680, 260)
        'Fan to join
        dOut = sys.AddDuct(extract, 1, jMid, 1)
        ' The mid junction then splits the return air: port 2 of the exchanger takes exhaust for
        ' heat recovery, and port 2 of the optimiser takes air for recirculation.
        dOut.AddNode(250, 250)
        'Mid to Exchanger
        sys.AddDuct(jMid, 1, exch, 2)
        'Mid to Optimiser
        sys.AddDuct(jMid, 1, opt, 2)

        'Exchanger to JUnction
        sys.AddDuct(exch, 2, jOut, 1)
        'HeatMin Limit
        Dim cHeatLimit As TPD.Controller = sys.AddController
        ' Fourteen controllers are always created here. Their names alone give them no role; the
        ' arcs and settings further down define what each does.
        cHeatLimit.Name = rm.GetString("LBL_HeatMin")
        'HeatTemp Limit
        Dim cHeatTLimit As TPD.Controller = sys.AddController
        cHeatTLimit.Name = rm.GetString("LBL_HeatTemp")
        'HeatGroupCombiner
        Dim cHeatGC As TPD.Controller = sys.AddController
        cHeatGC.Name = rm.GetString("LBL_HeatGroupCombiner")
        'Heat Group
        Dim cHeatGrp As TPD.Controller = sys.AddController
        cHeatGrp.Name = rm.GetString("LBL_HeatGroup")
        'MinLimit
        Dim cCoolLimit As TPD.Controller = sys.AddController
        cCoolLimit.Name = rm.GetString("LBL_CoolMin")
        'CoolTemp Limit
        Dim cCoolTLimit As TPD.Controller = sys.AddController
        cCoolTLimit.Name = rm.GetString("LBL_CoolTemp")
        'GroupCombiner
        Dim cCoolGC As TPD.Controller = sys.AddController
        cCoolGC.Name = rm.GetString("LBL_CoolGroupCombiner")
        'CoolGroup
        Dim cCoolGrp As TPD.Controller = sys.AddController
        cCoolGrp.Name = rm.GetString("LBL_CoolGroup")
        'Pressure Combiner
        Dim cPressure As TPD.Controller = sys.AddController
        cPressure.Name = rm.GetString("LBL_FanCombiner")
        'FanHeat Combiner
        Dim cFanHCombi As TPD.Controller = sys.AddController
        cFanHCombi.Name = rm.GetString("LBL_FanHeatCombiner")
        'FanCool Combiner
        Dim cFanHeat As TPD.Controller = sys.AddController
        ' cFanHeat carries the fan cooling combiner label and cFanHInv the fan heating group
        ' label. The settings below follow the labels, not the variable names.
        cFanHeat.Name = rm.GetString("LBL_FanCoolCombiner")
        'Fan Heat Group
        Dim cFanHInv As TPD.Controller = sys.AddController
        cFanHInv.Name = rm.GetString("LBL_FanHeatGroup")
        'Fan Cool Group
        Dim cFanCool As TPD.Controller = sys.AddController
        cFanCool.Name = rm.GetString("LBL_FanCoolGroup")
        'Pass through
        Dim cPassMin As TPD.Controller = sys.AddController
        cPassMin.Name = rm.GetString("LBL_PassThrough")

        'Set positions
        cHeatLimit.SetPosition(350, 150)
        cHeatTLimit.SetPosition(420, 150)
        cHeatGC.SetPosition(370, 180)
        cHeatGrp.SetPosition(540, 160)
        cCoolLimit.SetPosition(310, 150)
        cCoolTLimit.SetPosition(460, 150)
        cCoolGC.SetPosition(330, 180)
        cCoolGrp.SetPosition(570, 180)
        cPressure.SetPosition(430, 200)
        cFanHCombi.SetPosition(460, 200)
        cFanHeat.SetPosition(460, 220)
        cFanHInv.SetPosition(600, 200)
        cFanCool.SetPosition(570, 220)
        cPassMin.SetPosition(320, 30)

        'Heating/cooling/pressure
        Dim ca As TPD.ControlArc = cHeatLimit.AddControlArc(hCoil)
        ca.AddNode(360, 160)
        ' cHeatLimit drives the heating coil and chains to cHeatTLimit and to cHeatGC, which in
        ' turn chains to the zone heating group cHeatGrp. Both cHeatLimit and cHeatGC are set to
        ' Min further down.
        Dim haHeat As TPD.ControlArc = cHeatLimit.AddChainArc(cHeatTLimit)
        haHeat.AddNode(360, 160)
        ca = cHeatLimit.AddChainArc(cHeatGC)
        ca.AddNode(360, 190)
        ca.AddNode(360, 170)
        Dim ca4 As TPD.ControlArc = cHeatGC.AddChainArc(cHeatGrp)
        ca4.AddNode(530, 170)
        ca4.AddNode(530, 190)
        ca4.AddNode(380, 190)

        ' Cooling mirrors heating: cCoolLimit drives the cooling coil and chains to cCoolTLimit
        ' and to cCoolGC, which chains to cCoolGrp. cCoolLimit is set to Min but cCoolGC to Max.
        ca = cCoolLimit.AddControlArc(cCoil)
        ca.AddNode(320, 160)
        Dim ca5 As TPD.ControlArc = cCoolLimit.AddChainArc(cCoolTLimit)
        ca5.AddNode(320, 160)
        ca = cCoolLimit.AddChainArc(cCoolGC)
        ca.AddNode(320, 190)
        ca.AddNode(320, 170)
        Dim ca8 As TPD.ControlArc = cCoolGC.AddChainArc(cCoolGrp)
        ca8.AddNode(340, 190)

        ' cPressure drives both fans with one signal and chains to two combiners. Each combiner
        ' leads to a fan group controller that senses the zones, one labelled for heating and one
        ' for cooling.
        Dim ca9 As TPD.ControlArc = cPressure.AddControlArc(fresh)
        ca9.AddNode(410, 210)
        Dim ca10 As TPD.ControlArc = cPressure.AddControlArc(extract)
        ca10.AddNode(420, 210)
        cPressure.AddChainArc(cFanHCombi)
        cPressure.AddChainArc(cFanHeat)
        Dim ca11 As TPD.ControlArc = cFanHCombi.AddChainArc(cFanHInv)
        ca11.AddNode(470, 210)
        Dim ca12 As TPD.ControlArc = cFanHeat.AddChainArc(cFanCool)
        ca12.AddNode(470, 230)
        ' cPassMin drives the exchanger and senses dFresh, the duct just upstream of the supply
        ' fan.
        Dim ca3 As TPD.ControlArc = cPassMin.AddControlArc(exch)
        ca3.AddNode(180, 40)


        ' The four zone-group controllers sense the zone group at port 1. The two temperature
        ' limits share the supply fan outlet duct dOut2.
        Dim sa As TPD.SensorArc = cHeatGrp.AddSensorArcToComponent(sysZone, 1)
        sa.AddNode(645, 170)
        Dim sa4 As TPD.SensorArc = cHeatTLimit.AddSensorArc(dOut2)
        sa4.AddNode(490, 160)
        Dim sa7 As TPD.SensorArc = cCoolGrp.AddSensorArcToComponent(sysZone, 1)
        sa7.AddNode(645, 190)
        Dim sa6 As TPD.SensorArc = cCoolTLimit.AddSensorArc(dOut2)
        sa6.AddNode(490, 160)
        Dim sa9 As TPD.SensorArc = cFanHInv.AddSensorArcToComponent(sysZone, 1)
        Dim sa10 As TPD.SensorArc = cFanCool.AddSensorArcToComponent(sysZone, 1)
        sa9.AddNode(645, 210)
        sa10.AddNode(645, 230)
        Dim sa11 As TPD.SensorArc = cPassMin.AddSensorArc(dFresh)
        sa11.AddNode(380, 40)

        'Set controllers
        cHeatLimit.ControlType = TPD.tpdControlType.Min
        cHeatGC.ControlType = TPD.tpdControlType.Min

        cHeatTLimit.Band = 1
        cHeatTLimit.ControlType = TPD.tpdControlType.GroupValueProportional
        cHeatTLimit.Gradient = -1
        cHeatTLimit.Max = 1
        cHeatTLimit.Min = 0
        cHeatTLimit.SensorArc1 = sa4
        cHeatTLimit.SensorType = TPD.tpdSensorType.Temperature
        ' Setpoint is the highest zone lower limit plus the heating coil DeltaT: b = 21 with
        ' DeltaT = 10 gives 31. Its gradient of -1 is opposite in sign to the cooling limit.
        cHeatTLimit.Setpoint = b + HeatingCoil.DeltaT

        cHeatGrp.Band = 0.5
        cHeatGrp.ControlType = TPD.tpdControlType.GroupValueProportional
        cHeatGrp.Gradient = -1
        cHeatGrp.Max = 1
        cHeatGrp.Min = 0
        cHeatGrp.SensorArc1 = sa
        cHeatGrp.SensorType = TPD.tpdSensorType.Preset
        cHeatGrp.SensorPresetType = TPD.tpdSensorPresetType.PeakDayTypeValue
        ' The heating group reads the peak day-type preset value with setpoint 0.5 and gradient
        ' -1. The cooling group below mirrors it with -0.5, gradient 1 and the mid day-type
        ' preset.
        cHeatGrp.Setpoint = 0.5

        cCoolLimit.ControlType = TPD.tpdControlType.Min
        cCoolGC.ControlType = TPD.tpdControlType.Max

        cCoolTLimit.Band = 1
        cCoolTLimit.ControlType = TPD.tpdControlType.GroupValueProportional
        cCoolTLimit.Gradient = 1
        cCoolTLimit.Max = 1
        cCoolTLimit.Min = 0
        cCoolTLimit.SensorArc1 = sa6
        cCoolTLimit.SensorType = TPD.tpdSensorType.Temperature
        ' Setpoint is the lowest zone upper limit minus the cooling coil DeltaT: a = 24 with
        ' DeltaT = 8 gives 16.
        cCoolTLimit.Setpoint = a - CoolingCoil.DeltaT

        cCoolGrp.Band = 0.5
        cCoolGrp.ControlType = TPD.tpdControlType.GroupValueProportional
        cCoolGrp.Gradient = 1
        cCoolGrp.Max = 1
        cCoolGrp.Min = 0
        cCoolGrp.SensorArc1 = sa7
        cCoolGrp.SensorType = TPD.tpdSensorType.Preset
        cCoolGrp.SensorPresetType = TPD.tpdSensorPresetType.MidDayTypeValue
        cCoolGrp.Setpoint = -0.5

        cPressure.ControlType = TPD.tpdControlType.Max
        cFanHCombi.ControlType = TPD.tpdControlType.Min
        cFanHeat.ControlType = TPD.tpdControlType.Max

        cFanHInv.Band = 0.5
        cFanHInv.Setpoint = 0
        cFanHInv.ControlType = TPD.tpdControlType.GroupValueProportional
        cFanHInv.Gradient = -1
        cFanHInv.Max = 1
        cFanCool.Band = 0.5
        cFanCool.Setpoint = 0
        cFanCool.ControlType = TPD.tpdControlType.GroupValueProportional
        cFanCool.Gradient = 1
        cFanCool.Max = 1
        ' Under UKBR Studio, both fan group minimums are the square of the minimum-to-design
        ' fresh-air ratio: MinFreshAir 0.5 over FlowRate 2 gives 0.25, squared to 0.0625. Other
        ' clients keep a zero minimum and let both TPD fans use their sized minimum flow instead.
        If LaunchClient = LaunchClientType.UKBRStudio Then
            cFanHInv.Min = (Optimiser.MinFreshAir / FreshAirFan.FlowRate) ^ 2
            cFanCool.Min = (Optimiser.MinFreshAir / FreshAirFan.FlowRate) ^ 2
        Else
            cFanHInv.Min = 0
            cFanCool.Min = 0
            CType(fresh, TPD.IFan).MinimumFlowType = TPD.tpdFlowRateType.ftSizedMinimum
            CType(extract, TPD.IFan).MinimumFlowType = TPD.tpdFlowRateType.ftSizedMinimum
        End If
        cFanHInv.SensorArc1 = sa9
        cFanHInv.SensorType = TPD.tpdSensorType.Preset
        cFanHInv.SensorPresetType = TPD.tpdSensorPresetType.PeakDayTypeValue
        cFanHInv.Setpoint = 0
        cFanCool.SensorArc1 = sa10
        cFanCool.SensorType = TPD.tpdSensorType.Preset
        cFanCool.SensorPresetType = TPD.tpdSensorPresetType.MidDayTypeValue
        cFanCool.Setpoint = 0

        ' A Specified controller with setpoint 0 on the exchanger, sensing dFresh.
        cPassMin.ControlType = TPD.tpdControlType.Specified
        cPassMin.Setpoint = 0
        cPassMin.SensorArc1 = sa11

        'Optimiser
        Dim cPass As TPD.Controller = Nothing

        ' The optimiser pass-through controller is skipped only for a plain mixing box under UKBR
        ' Studio. An optimiser gets a Specified controller with its own label. Any other behaviour
        ' gets a proportional controller pinned at 1 by equal Min and Max.
        If Not (LaunchClient = LaunchClientType.UKBRStudio And _
            Optimiser.Behaviour = MixingBoxType.MixingBox) Then
            cPass = sys.AddController
            cPass.SetPosition(320, 70)
            Dim sa12 As TPD.SensorArc = cPass.AddSensorArc(dFresh)
            sa12.AddNode(380, 80)
            Dim ca13 As TPD.ControlArc = cPass.AddControlArc(opt)
            ca13.AddNode(270, 80)
            If Optimiser.Behaviour = MixingBoxType.Optimiser Then
                cPass.ControlType = TPD.tpdControlType.Specified
                cPass.Name = rm.GetString("LBL_PassThroughOp")
            Else
                cPass.ControlType = TPD.tpdControlType.GroupValueProportional
                cPass.Min = 1
                cPass.Max = 1
            End If
            cPass.Setpoint = 0
            cPass.SensorArc1 = sa12
        End If

        'Day Types
        For j As Integer = 1 To doc.EnergyCentre.GetCalendar.GetDayTypeCount
            Dim dt As TPD.PlantDayType = doc.EnergyCentre.GetCalendar.GetDayType(j)
            cHeatLimit.AddDayType(dt)
            cHeatTLimit.AddDayType(dt)
            cHeatGC.AddDayType(dt)
            cHeatGrp.AddDayType(dt)
            cCoolLimit.AddDayType(dt)
            cCoolTLimit.AddDayType(dt)
            cCoolGC.AddDayType(dt)
            cCoolGrp.AddDayType(dt)
            cPassMin.AddDayType(dt)
            cPressure.AddDayType(dt)
            cFanHCombi.AddDayType(dt)
            cFanHeat.AddDayType(dt)
            cFanHInv.AddDayType(dt)
            cFanCool.AddDayType(dt)
            If Not (LaunchClient = LaunchClientType.UKBRStudio And _
                Optimiser.Behaviour = MixingBoxType.MixingBox) Then
                cPass.AddDayType(dt)
            End If
        Next

        'Add Damper to group
        Dim children(1) As TPD.SystemComponent
        ' The supply damper and zone group form the pair that the component group repeats. The
        ' four zone-sensing controllers go into the group with them.
        children(0) = d2
        children(1) = sysZone
        Dim controllers(3) As TPD.Controller
        controllers(0) = cHeatGrp
        controllers(1) = cCoolGrp
        controllers(2) = cFanHInv
        controllers(3) = cFanCool

        Dim grp As TPD.ComponentGroup = sys.AddGroup(children, controllers)
        ' Sets one repetition per member, so an empty Members list gives a multiplicity of 0.
        grp.SetMultiplicity(Members.Count)
        Dim mem As sysFATVAVMember
        For Each mem In Members
            mem.Damper.Name = String.Format(rm.GetString("FMT_NameDamper"), mem.Zone.Name)
            ' Member i (counting from 0) exports its damper into group component 2i+3 and its zone
            ' into 2i+4. The first member uses components 3 and 4, the second uses 5 and 6.
            Dim d3 As TPD.Damper = CType(mem.Damper.Export(grp.GetComponent(2 + Members.IndexOf(mem) * 2 + 1), False), TPD.Damper)
            Dim zone2 As TPD.SystemZone = mem.Zone.Export(grp.GetComponent(2 + Members.IndexOf(mem) * 2 + 2), False)
            ' The member's terminal fan and radiator are exported together as a terminal fan-coil
            ' unit inside that member's exported zone.
            Dim old As New compFanCoilUnit(mem, mem.TerminalFan, mem.Radiator, Nothing, ZoneCompPositionType.Terminal)
            Dim fc As TPD.FanCoilUnit = CType(old.Export(zone2, True), TPD.FanCoilUnit)

            If Not CoolingCoil.DesignCondition Is Nothing Then
                fc.HeatingDuty.AddDesignCondition(CoolingCoil.DesignCondition.TPDObject)
            End If
            ' The damper capacity is the zone's floor area, read from the zone load in this plant
            ' room's energy centre.
            d3.Capacity = mem.Zone.GetZoneLoad(sys.GetPlantRoom.GetEnergyCentre).FloorArea
            ' This is overwritten on every pass, so the system ends up with the last member's
            ' multiplicity. With no members it stays unchanged.
            sys.Multiplicity = mem.Multiplicity
            ' Outside UKBR Studio, a member whose fresh-air fan is sized passes its heating and
            ' cooling coil DeltaT values as the zone's two flow sizing values.
            If Not LaunchClient = LaunchClientType.UKBRStudio Then
                If mem.FreshAirFan.FanType = FanType.Sized Then
                    zone2.FlowRate.SizeValue1 = mem.HeatingCoil.DeltaT
                    zone2.FlowRate.SizeValue2 = mem.CoolingCoil.DeltaT
                End If
            End If
        Next

        ' UKBR Studio stops here, so the flow-type settings below apply only to the other clients
        ' that reach this method, such as ASHRAE runs.
        If LaunchClient = LaunchClientType.UKBRStudio Then Return

        'min flow type
        If Optimiser.FlowType = FanType.Sized Then
            ' A sized optimiser makes the optimiser and both fans use sized minimums. Otherwise
            ' both fans copy the optimiser's minimum fresh-air rate as a fixed minimum flow.
            CType(opt, TPD.IOptimiser).MinFreshAirType = TPD.tpdFlowRateType.ftSizedMinimum
            CType(fresh, TPD.IFan).MinimumFlowType = TPD.tpdFlowRateType.ftSizedMinimum
            CType(extract, TPD.IFan).MinimumFlowType = TPD.tpdFlowRateType.ftSizedMinimum
        Else
            CType(fresh, TPD.IFan).MinimumFlowRate.Value = CType(opt, TPD.IOptimiser).MinFreshAirRate.Value
            CType(extract, TPD.IFan).MinimumFlowRate.Value = CType(opt, TPD.IOptimiser).MinFreshAirRate.Value
        End If

        'design flow type
        If FreshAirFan.FanType = FanType.Sized Then
            ' Design flow is switched to sized for both fans and the optimiser only when the
            ' supply fan is sized. Otherwise these stay as the component exports left them.
            CType(fresh, TPD.IFan).DesignFlowType = TPD.tpdFlowRateType.ftSized
            CType(extract, TPD.IFan).DesignFlowType = TPD.tpdFlowRateType.ftSized
            CType(opt, TPD.IOptimiser).DesignFlowType = TPD.tpdFlowRateType.ftSized
        End If
    End Sub

    ''' <summary>
    ''' Writes the pressure-balanced variant. It adds a second damper before the extract fan, uses
    ''' pressure-difference controllers on both fans, takes the damper and optimiser pressure drops
    ''' from the two fan pressures, and puts off-coil limits on the coils instead of
    ''' temperature-limit controllers. The zone-limit search and the air path through the central
    ''' plant match ExportUKBR.
    ''' </summary>
    Public Sub ExportTraditional(ByVal doc As TPD.TPDDoc, ByVal plant As TPD.PlantRoom)


        ExtractFan.FlowRate = FreshAirFan.FlowRate
        Optimiser.MaxFreshAir = FreshAirFan.FlowRate
        Dim a As Double = 150
        Dim b As Double = -50
        For Each z As Zone In Zones
            If z.UpperLimit < a Then a = z.UpperLimit
            If z.LowerLimit > b Then b = z.LowerLimit
        Next

        ' These locals hold fan pressures, not TPD fans. The exported supply fan is therefore
        ' named fresh2 below.
        Dim fresh, extr As Double
        fresh = FreshAirFan.Pressure
        extr = ExtractFan.Pressure

        ' Derives pressure targets from the fan pressures: max for the supply dampers, min for the
        ' return damper, inc for the optimiser, and grp as an offset added to both fan setpoints.
        ' Supply 150 with extract 120 gives max 95, min 85, inc 10, grp 0. Equal pressures of 150
        ' give max 95, min 105, inc 10, grp 10. Supply 120 with extract 150 gives max 75, min 105,
        ' inc 8, grp 38.
        Dim max, min, inc, grp As Double
        If fresh > extr Then
            max = fresh * 2 / 3 - 5
            min = extr * 2 / 3 + 5
            inc = (fresh - extr) / 3
            grp = 0
        ElseIf fresh = extr Then
            max = fresh * 2 / 3 - 5
            min = extr * 2 / 3 + 5
            inc = (max + 5) / 10
            grp = inc
        Else
            max = fresh * 2 / 3 - 5
            min = extr * 2 / 3 + 5
            inc = (max + 5) / 10
            grp = inc + extr - fresh
        End If

        Dim sys As TPD.System = plant.AddSystem
        GUID = sys.GUID
        sys.Name = Me.TypeStr & " - " & Name

        Dim jIn As TPD.Junction = sys.AddJunction
        Dim jOut As TPD.Junction = sys.AddJunction
        Dim exch As TPD.Exchanger = CType(Me.Exchanger.Export(sys, True), TPD.Exchanger)
        Dim fresh2 As TPD.Fan = CType(Me.FreshAirFan.Export(sys, True), TPD.Fan)
        Dim extract As TPD.Fan = CType(Me.ExtractFan.Export(sys, True), TPD.Fan)
        Dim d1 As TPD.Damper = sys.AddDamper
        Dim d2 As TPD.Damper = sys.AddDamper
        Dim sysZone As TPD.SystemZone = sys.AddSystemZone
        Dim opt As TPD.Optimiser = CType(Me.Optimiser.Export(sys, True), TPD.Optimiser)
        Dim jMid As TPD.Junction = sys.AddJunction
        Dim hCoil As TPD.HeatingCoil = CType(Me.HeatingCoil.Export(sys, True), TPD.HeatingCoil)
        Dim cCoil As TPD.CoolingCoil = CType(Me.CoolingCoil.Export(sys, True), TPD.CoolingCoil)

        'Assign positions for skeleton
        jIn.SetPosition(100, 110)
        jOut.SetPosition(100, 190)
        exch.SetPosition(160, 100)
        opt.SetPosition(240, 100)
        hCoil.SetPosition(350, 100)
        cCoil.SetPosition(310, 100)
        fresh2.SetPosition(390, 100)
        extract.SetPosition(380, 240)
        ' d1 sits on the supply side before the zones and d2 on the return side before the extract
        ' fan. d2 faces west like the extract fan.
        d1.SetPosition(530, 90)
        d2.SetPosition(530, 240)
        sysZone.SetPosition(630, 80)
        jMid.SetPosition(240, 200)

        extract.SetDirection(TPD.tpdDirection.West)
        d2.SetDirection(TPD.tpdDirection.West)
        jOut.SetDirection(TPD.tpdDirection.West)
        jMid.SetDirection(TPD.tpdDirection.East)

        'set pressure drops on the dampers
        d1.DesignPressureDrop = max
        d2.DesignPressureDrop = min
        ' These drops come from the fan-pressure split above, so they change whenever either fan
        ' pressure changes.
        opt.DesignPressureDrop = inc
        ' The coil limits take the place of the temperature controllers in ExportUKBR. The cooling
        ' coil minimum off-coil value is a minus its DeltaT, and the heating coil maximum is b
        ' plus its DeltaT: 24 - 8 = 16 and 21 + 10 = 31.
        cCoil.MinimumOffcoil.Value = a - CoolingCoil.DeltaT
        hCoil.MaximumOffcoil.Value = b + HeatingCoil.DeltaT

        Dim dIn, dOut, dOut2, dFresh, dZone As TPD.Duct

        'Exchanger
        If PreHeatCoil.Enabled Then
            Dim pheat As TPD.HeatingCoil = CType(PreHeatCoil.Export(sys, True), TPD.HeatingCoil)
            pheat.SetPosition(130, 100)
            dIn = sys.AddDuct(jIn, 1, pheat, 1)
            sys.AddDuct(pheat, 1, exch, 1)
        Else
            dIn = sys.AddDuct(jIn, 1, exch, 1)
        End If
        'Optimiser
        sys.AddDuct(exch, 1, opt, 1)
        'Cool Coil
        sys.AddDuct(opt, 1, cCoil, 1)
        'Heat Coil
        sys.AddDuct(cCoil, 1, hCoil, 1)
        'Damper to Fan
        dFresh = sys.AddDuct(hCoil, 1, fresh2, 1)
        'Fan to Damper
        dOut2 = sys.AddDuct(fresh2, 1, d1, 1)
        'Damper to Zone group
        sys.AddDuct(d1, 1, sysZone, 1)
        'Zone group to Fan
        dZone = sys.AddDuct(sysZone, 1, d2, 1)
        ' These bend points carry the return duct around the zone group and down to the return
        ' damper d2.
        dZone.AddNode(680, 110)
        dZone.AddNode(680, 260)
        'Damper to fan
        sys.AddDuct(d2, 1, extract, 1)
        'Fan to join
        dOut = sys.AddDuct(extract, 1, jMid, 1)
        dOut.AddNode(250, 250)
        'Mid to Exchanger
        sys.AddDuct(jMid, 1, exch, 2)
        'Mid to Optimiser
        sys.AddDuct(jMid, 1, opt, 2)

        'Exchanger to JUnction
        sys.AddDuct(exch, 2, jOut, 1)
        'HeatMin Limit
        Dim cHeatLimit As TPD.Controller = sys.AddController
        ' Twelve controllers are always created here. The optimiser pass-through controller comes
        ' later and only under a condition.
        cHeatLimit.Name = rm.GetString("LBL_HeatMin")
        'Heat Group
        Dim cHeatGrp As TPD.Controller = sys.AddController
        cHeatGrp.Name = rm.GetString("LBL_HeatGroup")
        'MinLimit
        Dim cCoolLimit As TPD.Controller = sys.AddController
        cCoolLimit.Name = rm.GetString("LBL_CoolMin")
        'CoolGroup
        Dim cCoolGrp As TPD.Controller = sys.AddController
        cCoolGrp.Name = rm.GetString("LBL_CoolGroup")
        'Pressure Fan
        Dim cFanP As TPD.Controller = sys.AddController
        cFanP.Name = rm.GetString("LBL_FanPresure")
        'Fan Exhault
        Dim cDon As TPD.Controller = sys.AddController
        cDon.Name = rm.GetString("LBL_ExtractPresure")
        'Pass through
        Dim cPass As TPD.Controller = sys.AddController
        cPass.Name = rm.GetString("LBL_PassThrough")

        'Heating
        Dim cHeat As TPD.Controller = sys.AddController
        cHeat.Name = rm.GetString("LBL_Heating")
        'Cooling
        Dim cCool As TPD.Controller = sys.AddController
        cCool.Name = rm.GetString("LBL_Cooling")
        'Not Cooling
        Dim cNotCool As TPD.Controller = sys.AddController
        cNotCool.Name = rm.GetString("LBL_NotCooling")
        'Min heating
        Dim cMinHeat As TPD.Controller = sys.AddController
        cMinHeat.Name = rm.GetString("LBL_HeatingMin")
        'Max
        Dim cMax As TPD.Controller = sys.AddController
        cMax.Name = rm.GetString("LBL_Max")

        'Set positions
        cHeatLimit.SetPosition(370, 180)
        cHeatGrp.SetPosition(540, 180)
        cCoolLimit.SetPosition(330, 200)
        cCoolGrp.SetPosition(570, 200)
        cFanP.SetPosition(440, 140)
        cDon.SetPosition(460, 280)
        cPass.SetPosition(320, 30)
        cHeat.SetPosition(600, 140)
        cCool.SetPosition(620, 160)
        cNotCool.SetPosition(510, 160)
        cMinHeat.SetPosition(570, 140)
        cMax.SetPosition(540, 140)

        'Pressure Controllers and their control arcs

        'Heating Limit
        Dim ca As TPD.ControlArc = cHeatLimit.AddControlArc(hCoil)
        ca.AddNode(360, 190)
        'Heating Limit to Heat Group
        ca = cHeatLimit.AddChainArc(cHeatGrp)
        ' Unlike ExportUKBR, each limit chains straight to its zone group controller, with no
        ' temperature limit or combiner in between.
        ca.AddNode(380, 190)

        'Cooling Limit
        ca = cCoolLimit.AddControlArc(cCoil)
        ca.AddNode(320, 210)
        'Cool Limit to Cool Group
        ca = cCoolLimit.AddChainArc(cCoolGrp)
        ca.AddNode(340, 210)

        'Pressure
        Dim ca4 As TPD.ControlArc = cFanP.AddControlArc(fresh2)
        ca4.AddNode(410, 150)

        'Exhaust
        Dim ca5 As TPD.ControlArc = cDon.AddControlArc(extract)
        ca5.AddNode(420, 290)

        'Pass through and exhaust
        ca = cPass.AddControlArc(exch)
        ca.AddNode(180, 40)

        ' cMax drives the supply damper d1 and chains to cCool and to cMinHeat. cMinHeat chains on
        ' to cHeat and cNotCool. cMax is set to Max and cMinHeat to Min.
        Dim ca2 As TPD.ControlArc = cMinHeat.AddChainArc(cHeat)
        ca2.AddNode(580, 150)
        Dim ca3 As TPD.ControlArc = cMinHeat.AddChainArc(cNotCool)
        ca3.AddNode(580, 170)

        Dim ca6 As TPD.ControlArc = cMax.AddChainArc(cCool)
        ca6.AddNode(550, 170)
        Dim ca7 As TPD.ControlArc = cMax.AddChainArc(cMinHeat)
        ca7.AddNode(550, 150)

        'max arc
        ca2 = cMax.AddControlArc(d1)


        'Heating
        Dim sa4 As TPD.SensorArc = cHeatGrp.AddSensorArcToComponent(sysZone, 1)
        sa4.AddNode(645, 190)
        Dim sa6 As TPD.SensorArc = cCoolGrp.AddSensorArcToComponent(sysZone, 1)
        sa6.AddNode(645, 210)
        Dim sa7 As TPD.SensorArc = cFanP.AddSensorArc(dOut2)
        sa7.AddNode(490, 150)
        Dim sa8 As TPD.SensorArc = cDon.AddSensorArc(dZone)
        ' cDon senses the return duct from the zone group at an explicitly given sensor port.
        sa8.SensorPort = 778
        sa8.AddNode(630, 290)

        Dim sa9 As TPD.SensorArc = cCool.AddSensorArcToComponent(sysZone, 1)
        sa9.AddNode(645, 170)
        Dim sa2 As TPD.SensorArc = cHeat.AddSensorArcToComponent(sysZone, 1)
        sa2.AddNode(645, 150)
        Dim sa3 As TPD.SensorArc = cNotCool.AddSensorArc(dOut2)
        ' cNotCool senses the supply fan outlet at an explicitly given sensor port and has no
        ' layout nodes.
        sa3.SensorPort = 875

        Dim sa10 As TPD.SensorArc = cPass.AddSensorArc(dFresh)
        sa10.AddNode(380, 40)

        'Set controllers
        cHeatLimit.ControlType = TPD.tpdControlType.Min

        cHeatGrp.ControlType = TPD.tpdControlType.GroupValueProportional
        cHeatGrp.Setpoint = 0
        cHeatGrp.Band = 0.5
        cHeatGrp.Gradient = -1
        cHeatGrp.Max = 1
        cHeatGrp.Min = 0
        cHeatGrp.SensorArc1 = sa4
        cHeatGrp.SensorType = TPD.tpdSensorType.Preset
        cHeatGrp.SensorPresetType = TPD.tpdSensorPresetType.PeakDayTypeValue

        ' This is Max here, whereas the matching controller in ExportUKBR is Min.
        cCoolLimit.ControlType = TPD.tpdControlType.Max

        cCoolGrp.ControlType = TPD.tpdControlType.GroupValueProportional
        cCoolGrp.Setpoint = 0
        cCoolGrp.Band = 0.5
        cCoolGrp.Gradient = 1
        cCoolGrp.Max = 1
        cCoolGrp.Min = 0
        cCoolGrp.SensorArc1 = sa6
        cCoolGrp.SensorType = TPD.tpdSensorType.Preset
        cCoolGrp.SensorPresetType = TPD.tpdSensorPresetType.MidDayTypeValue

        'Add 5 for the margin
        cFanP.ControlType = TPD.tpdControlType.GroupValueProportional
        cFanP.SensorType = TPD.tpdSensorType.PressureDifference
        ' The setpoint is the supply damper drop plus the grp offset plus a margin of 5. Supply
        ' 150 with extract 120 gives 95 + 0 + 5 = 100.
        cFanP.Setpoint = max + grp + 5
        cFanP.Band = 5
        cFanP.Gradient = -1
        cFanP.Min = 0
        cFanP.Max = 1
        cFanP.SensorArc1 = sa7

        cDon.ControlType = TPD.tpdControlType.GroupValueProportional
        cDon.SensorType = TPD.tpdSensorType.PressureDifference
        ' The setpoint is grp plus 10, so equal fan pressures of 150 give 10 + 10 = 20. Its
        ' gradient of 1 is opposite in sign to the supply fan controller.
        cDon.Setpoint = grp + 10
        cDon.Band = 5
        cDon.Gradient = 1
        cDon.Min = 0
        cDon.Max = 1
        cDon.SensorArc1 = sa8

        cMax.ControlType = TPD.tpdControlType.Max
        cMinHeat.ControlType = TPD.tpdControlType.Min
        cHeat.ControlType = TPD.tpdControlType.GroupValueProportional
        cHeat.SensorType = TPD.tpdSensorType.Preset
        cHeat.SensorPresetType = TPD.tpdSensorPresetType.PeakDayTypeValue
        cHeat.Setpoint = 0
        cHeat.Band = 0.5
        cHeat.Gradient = -1
        cHeat.Min = 0
        cHeat.Max = 1
        cHeat.SensorArc1 = sa2
        cCool.ControlType = TPD.tpdControlType.GroupValueProportional
        cCool.SensorType = TPD.tpdSensorType.Preset
        cCool.SensorPresetType = TPD.tpdSensorPresetType.MidDayTypeValue
        cCool.Setpoint = 0
        cCool.Band = 0.5
        cCool.Gradient = 1
        cCool.Min = 0
        cCool.Max = 1
        cCool.SensorArc1 = sa9
        cNotCool.ControlType = TPD.tpdControlType.GroupValueProportional
        cNotCool.SensorType = TPD.tpdSensorType.Temperature
        ' The setpoint is one below the highest zone lower limit, so b = 21 gives 20.
        cNotCool.Setpoint = b - 1
        cNotCool.Band = 0.5
        cNotCool.Gradient = 1
        cNotCool.Min = 0
        cNotCool.Max = 1
        cNotCool.SensorArc1 = sa3

        ' In this variant cPass always exists and drives the exchanger. The optional optimiser
        ' controller is the separate cPassThrough.
        cPass.ControlType = TPD.tpdControlType.Specified
        cPass.Setpoint = 0
        cPass.SensorArc1 = sa10

        Dim cPassThrough As TPD.Controller = Nothing

        ' This is the same creation test as in ExportUKBR, with the same Specified and
        ' pinned-proportional split.
        If Not (LaunchClient = LaunchClientType.UKBRStudio And _
            Optimiser.Behaviour = MixingBoxType.MixingBox) Then

            cPassThrough = sys.AddController
            cPassThrough.SetPosition(320, 70)
            Dim sa11 As TPD.SensorArc = cPassThrough.AddSensorArc(dFresh)
            sa11.AddNode(380, 80)
            Dim ca14 As TPD.ControlArc = cPassThrough.AddControlArc(opt)
            ca14.AddNode(270, 80)
            If Optimiser.Behaviour = MixingBoxType.Optimiser Then
                cPassThrough.ControlType = TPD.tpdControlType.Specified
                cPassThrough.Name = rm.GetString("LBL_PassThroughOp")
            Else
                cPassThrough.ControlType = TPD.tpdControlType.GroupValueProportional
                cPassThrough.Min = 1
                cPassThrough.Max = 1
            End If
            cPassThrough.Setpoint = 0
            cPassThrough.SensorArc1 = sa11
        End If

        'Day Types
        For j As Integer = 1 To doc.EnergyCentre.GetCalendar.GetDayTypeCount
            Dim dt As TPD.PlantDayType = doc.EnergyCentre.GetCalendar.GetDayType(j)
            cHeatLimit.AddDayType(dt)
            cHeatGrp.AddDayType(dt)
            cCoolLimit.AddDayType(dt)
            cCoolGrp.AddDayType(dt)
            cPass.AddDayType(dt)
            cFanP.AddDayType(dt)
            cDon.AddDayType(dt)
            cHeat.AddDayType(dt)
            cCool.AddDayType(dt)
            cNotCool.AddDayType(dt)
            cMinHeat.AddDayType(dt)
            cMax.AddDayType(dt)
            If Not (LaunchClient = LaunchClientType.UKBRStudio And _
                Optimiser.Behaviour = MixingBoxType.MixingBox) Then
                ' Only cPassThrough needs the creation test, because every other controller here
                ' always exists.
                cPassThrough.AddDayType(dt)
            End If
        Next


        'Add Damper to group
        Dim children(1) As TPD.SystemComponent
        children(0) = d1
        children(1) = sysZone
        ' Seven controllers go into the component group with the damper and zone pair, three more
        ' than in ExportUKBR.
        Dim controllers(6) As TPD.Controller
        controllers(0) = cHeatGrp
        controllers(1) = cCoolGrp
        controllers(2) = cCool
        controllers(3) = cHeat
        controllers(4) = cNotCool
        controllers(5) = cMinHeat
        controllers(6) = cMax

        Dim grp2 As TPD.ComponentGroup = sys.AddGroup(children, controllers)
        ' Sets one repetition per member. Member i then exports into group components 2i+3 and
        ' 2i+4, as in ExportUKBR.
        grp2.SetMultiplicity(Members.Count)
        Dim mem As sysFATVAVMember
        For Each mem In Members
            mem.Damper.Name = String.Format(rm.GetString("FMT_NameDamper"), mem.Zone.Name)
            Dim d3 As TPD.Damper = CType(mem.Damper.Export(grp2.GetComponent(2 + Members.IndexOf(mem) * 2 + 1), False), TPD.Damper)
            Dim zone2 As TPD.SystemZone = mem.Zone.Export(grp2.GetComponent(2 + Members.IndexOf(mem) * 2 + 2), False)
            Dim old As New compFanCoilUnit(mem, mem.TerminalFan, mem.Radiator, Nothing, ZoneCompPositionType.Terminal)
            Dim fc As TPD.FanCoilUnit = CType(old.Export(zone2, True), TPD.FanCoilUnit)

            If Not CoolingCoil.DesignCondition Is Nothing Then
                fc.HeatingDuty.AddDesignCondition(CoolingCoil.DesignCondition.TPDObject)
            End If
            d3.Capacity = mem.Zone.GetZoneLoad(sys.GetPlantRoom.GetEnergyCentre).FloorArea
            ' Every member damper takes the same design drop, max, as d1, and uses the
            ' minimum-open flow type.
            d3.DesignPressureDrop = max
            d3.MinimumFlowType = TPD.tpdFlowRateType.ftMinOpen
            sys.Multiplicity = mem.Multiplicity
            ' Applied without any launch-client test: a sized member fresh-air fan passes its coil
            ' DeltaT values as the zone's flow sizing values.
            If mem.FreshAirFan.FanType = FanType.Sized Then
                zone2.FlowRate.SizeValue1 = mem.HeatingCoil.DeltaT
                zone2.FlowRate.SizeValue2 = mem.CoolingCoil.DeltaT
            End If
        Next

        ' There is no early return in this variant, so the minimum and design flow settings always
        ' run.
        If Optimiser.FlowType = FanType.Sized Then
            opt.MinFreshAirType = TPD.tpdFlowRateType.ftSizedMinimum
            CType(fresh2, TPD.IFan).MinimumFlowType = TPD.tpdFlowRateType.ftSizedMinimum
            CType(extract, TPD.IFan).MinimumFlowType = TPD.tpdFlowRateType.ftSizedMinimum
        Else
            CType(fresh2, TPD.IFan).MinimumFlowRate.Value = opt.MinFreshAirRate.Value
            CType(extract, TPD.IFan).MinimumFlowRate.Value = opt.MinFreshAirRate.Value
        End If

        'design flow type
        If FreshAirFan.FanType = FanType.Sized Then
            CType(fresh2, TPD.IFan).DesignFlowType = TPD.tpdFlowRateType.ftSized
            CType(extract, TPD.IFan).DesignFlowType = TPD.tpdFlowRateType.ftSized
            ' The return damper d2 also gets a sized design flow here. It has no counterpart in
            ' ExportUKBR.
            CType(d2, TPD.IDamper).DesignFlowType = TPD.tpdFlowRateType.ftSized
            CType(opt, TPD.IOptimiser).DesignFlowType = TPD.tpdFlowRateType.ftSized

        End If

    End Sub
#End Region

    ''' <summary>
    ''' Attaches the schedule to the optimiser's TPD object in optimised mode. It detaches the
    ''' schedule again when the client is not UKBR Studio and the optimiser behaves as a plain
    ''' mixing box. In VB, Not binds tighter than And, so the test reads (not UKBR Studio) and
    ''' (mixing box), which differs from the Not(... And ...) form used in the export methods.
    ''' </summary>
    Public Overrides Sub ApplyOccupancySchedule(ByVal sched As TPD.PlantSchedule)
        Optimiser.TPDObject.SetSchedule(sched)
        Optimiser.TPDObject.ScheduleMode = TPD.tpdOptimiserScheduleMode.osmOptimised
        If Not LaunchClient = LaunchClientType.UKBRStudio And _
            Optimiser.Behaviour = MixingBoxType.MixingBox Then
            Optimiser.TPDObject.RemoveSchedule()
        End If
    End Sub

    ''' <summary>
    ''' Builds a copy for another model. Components are cloned with the copy as owner, using the
    ''' design-condition and group maps. Zones are looked up by GUID in zonesByGuid, and a zone
    ''' missing from it raises KeyNotFoundException. Assigning Zones creates one default member per
    ''' zone and points each zone at the copy. Each member's parts are then replaced with clones
    ''' from the matching original member.
    ''' </summary>
    Public Overrides Function Clone(ByVal zonesByGuid As System.Collections.Generic.Dictionary(Of String, Zone), ByVal grps As System.Collections.Generic.Dictionary(Of BaseGroup, BaseGroup), ByVal dcs As System.Collections.Generic.Dictionary(Of DesignCondition, DesignCondition)) As HVACSystem
        Dim copy As New sysFATVAV
        copy.Description = Description
        copy.Multiplicity = Multiplicity
        copy.Name = Name
        copy.GUID = GUID
        copy.ExcludeFromExport = ExcludeFromExport
        copy.ExtractFan = CType(ExtractFan.Clone(copy, Nothing, dcs, grps), compFan)
        copy.FreshAirFan = CType(FreshAirFan.Clone(copy, Nothing, dcs, grps), compFan)
        copy.Exchanger = CType(Exchanger.Clone(copy, Nothing, dcs, grps), compExchanger)
        copy.Optimiser = CType(Optimiser.Clone(copy, Nothing, dcs, grps), compOptimiser)
        copy.HeatingCoil = CType(HeatingCoil.Clone(copy, Nothing, dcs, grps), compHeatCoil)
        copy.CoolingCoil = CType(CoolingCoil.Clone(copy, Nothing, dcs, grps), compCoolCoil)
        copy.PreHeatCoil = CType(PreHeatCoil.Clone(copy, Nothing, dcs, grps), compPreHeat)
        ' Needed because the constructor filled Components with its own default parts, which the
        ' clones above have now replaced.
        copy.InitComponents()

        Dim newZones As New System.Collections.ObjectModel.Collection(Of Zone)
        For Each z As Zone In Zones
            newZones.Add(zonesByGuid(z.GUID))
        Next
        copy.Zones = newZones

        For Each mem As sysFATVAVMember In copy.Members
            ' This lookup relies on each mapped zone carrying the same GUID as the original zone
            ' it was keyed by.
            Dim omem As sysFATVAVMember = CType(FindMemberByGUID(mem.Zone.GUID), sysFATVAVMember)
            mem.Description = omem.Description
            mem.Radiator = CType(omem.Radiator.Clone(copy, Nothing, dcs, grps), compHeatCoil)
            mem.Damper = CType(omem.Damper.Clone(copy, Nothing, dcs, grps), compDamper)
            ' Member parts are cloned with the copy as owner and with the maps, unlike AddZone,
            ' which passes no maps.
            mem.TerminalFan = CType(omem.TerminalFan.Clone(copy, Nothing, dcs, grps), compFan)
            mem.Zone.System = copy
            mem.InitComponents()
        Next

        ' Regulation data is copied only when present, so a system without it gives a copy without
        ' it.
        If Not Me.RegsObject Is Nothing Then
            copy.RegsObject = Me.RegsObject.Clone
        End If
        Return copy
    End Function

    ''' <summary>
    ''' Captures supply, extract, exchanger and terminal-fan settings, using the first member's
    ''' terminal fan to stand for all members. If reading the first member or any later step throws,
    ''' the base implementation runs instead.
    ''' </summary>
    Public Overrides Sub UpdatePropertyTransferStore()
        Try
            Dim mem As sysFATVAVMember = CType(Members(0), sysFATVAVMember)
            Dim p As PropertyTransferStore = Me.PropertyTransferStore
            p.SupplyFanSet = True
            p.SupplyFanSFP = FreshAirFan.SFP
            p.SupplyFanHeatGain = FreshAirFan.HeatGainFactor
            p.ExtractFanSet = True
            p.ExtractFanSFP = ExtractFan.SFP
            p.ExtractFanHeatGain = ExtractFan.HeatGainFactor
            p.ExchangerSet = True
            p.ExchangerSensEff = Exchanger.SensibleEfficiency
            p.ExchangerLateEff = Exchanger.LatentEfficiency
            p.TerminalFanSet = True

            ' Only the flow figure that matches the fan's sizing type is stored. A sized fan
            ' stores none, and the type itself is saved below.
            If mem.TerminalFan.FanType = FanType.AirChangesPerHour Then
                p.TerminalFanFlowRateACH = mem.TerminalFan.FlowRateACH
            ElseIf mem.TerminalFan.FanType = FanType.LitrePerSecPerMetreSq Then
                p.TerminalFanFlowPerArea = mem.TerminalFan.FlowRatePerMetreSq
            ElseIf mem.TerminalFan.FanType <> FanType.Sized Then
                p.TerminalFanFlowRate = mem.TerminalFan.FlowRate
            End If
            p.TerminalFanSFP = mem.TerminalFan.SFP
            p.TerminalFanHeatGain = mem.TerminalFan.HeatGainFactor
            p.TerminalFanFlowSizeType = mem.TerminalFan.FanType

            'Correct any settings made outside a ukbr based launchclient, if necessary
            If LaunchClient = LaunchClientType.UKBRStudio Then
                ' Under UKBR Studio, the store is then adjusted by AmendForUKBR after the values
                ' are written.
                p.AmendForUKBR()
            End If

        Catch ex As Exception

            MyBase.UpdatePropertyTransferStore()

        End Try

    End Sub

    ''' <summary>
    ''' Pushes stored settings back onto the components, each group only when its Set flag is on. If
    ''' any step throws, the base implementation runs, and the values already applied stay in place.
    ''' </summary>
    Public Overrides Sub ApplyPropertyTransferStore()

        Try
            Dim p As PropertyTransferStore = Me.PropertyTransferStore
            If p.SupplyFanSet Then
                FreshAirFan.SFP = p.SupplyFanSFP
                FreshAirFan.HeatGainFactor = p.SupplyFanHeatGain
            End If
            If p.ExtractFanSet Then
                ExtractFan.SFP = p.ExtractFanSFP
                ExtractFan.HeatGainFactor = p.ExtractFanHeatGain
            End If
            If p.ExchangerSet Then
                Exchanger.SensibleEfficiency = p.ExchangerSensEff
                Exchanger.LatentEfficiency = p.ExchangerLateEff
            End If
            If p.TerminalFanSet Then
                For Each mem As sysFATVAVMember In Me.Members
                    mem.TerminalFan.SFP = p.TerminalFanSFP

                    ' A zero flow value means leave the member's value unchanged. A stored sized
                    ' fan with all flows at zero therefore changes only the SFP, heat gain and
                    ' sizing type.
                    If p.TerminalFanFlowRateACH <> 0 Then
                        mem.TerminalFan.FlowRateACH = p.TerminalFanFlowRateACH
                    End If
                    If p.TerminalFanFlowRate <> 0 Then
                        mem.TerminalFan.FlowRate = p.TerminalFanFlowRate
                    End If
                    If p.TerminalFanFlowPerArea <> 0 Then
                        mem.TerminalFan.FlowRatePerMetreSq = p.TerminalFanFlowPerArea
                    End If
                    mem.TerminalFan.HeatGainFactor = p.TerminalFanHeatGain
                    mem.TerminalFan.FanType = p.TerminalFanFlowSizeType

                Next
            End If

        Catch ex As Exception

            MyBase.ApplyPropertyTransferStore()

        End Try
    End Sub

#Region " Serialise/Deserialise "
    ''' <summary>
    ''' Serialise runs for both reading and writing. A null pre-heat field is first replaced by a
    ''' default coil and the component list is rebuilt, so both directions always see a pre-heat
    ''' coil.
    ''' </summary>
    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        'Handle old files
        If PreHeatCoilField Is Nothing Then
            PreHeatCoilField = New compPreHeat
            InitComponents()
        End If

        MyBase.Serialise(node)
        ' These string keys tie each field to its stored entry, so they must stay the same between
        ' writing and reading.
        node.Serialise("Exchanger", ExchangerField)
        node.Serialise("FreshAirFan", FreshAirFanField)
        node.Serialise("ExtractFan", ExtractFanField)
        node.Serialise("Optimiser", OptimiserField)
        node.Serialise("HeatingCoil", HeatingCoilField)
        node.Serialise("CoolingCoil", CoolingCoilField)
        node.Serialise("PreHeatCoil", PreHeatCoilField)
        ' After a read, Components is rebuilt from whatever the fields now hold.
        If node.Type = XmlWrapper.WRType.Read Then
            InitComponents()
        End If
    End Sub

#End Region

End Class
