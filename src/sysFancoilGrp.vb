' Models a fan-coil system with grouped mechanical ventilation. A central air chain (optional
' preheat, heat-recovery exchanger, cooling and heating coils, fresh-air and extract fans) feeds
' one member per zone, and each member has its own damper, terminal coils and terminal fan. The
' Zones setter and AddZone keep Members matched to Zones. Export builds a TPD system with ducts,
' controllers and a component group repeated once per member, and Clone rebuilds the system
' against mapped zones. Property setters do not refresh Components, so Clone and Serialise call
' InitComponents after they replace parts.
Option Explicit On
Imports System.Xml.Serialization
Imports System.ComponentModel

''' <summary>
''' Fan-coil system whose per-zone terminal units share one central ventilation and heat-recovery
''' chain.
''' </summary>
Public Class sysFancoilGrp
    Inherits HVACSystem
    Private ExchangerField As compExchanger = Nothing
    Private FreshAirFanField As compFan = Nothing
    Private ExtractFanField As compFan = Nothing
    ''' <summary>
    ''' Starts as Nothing and is created on demand by the PreHeatCoil getter or by Serialise, so
    ''' code inside the class must not assume the field is set.
    ''' </summary>
    Private PreHeatCoilField As compPreHeat = Nothing
    Private CoolCoilField As compCoolCoil = Nothing
    Private HeatCoilField As compHeatCoil = Nothing
    ''' <summary>
    ''' Source of the localized labels used for component names, the system type string and the
    ''' exchanger controller name.
    ''' </summary>
    Private rm As System.Resources.ResourceManager = My.Resources.ResourceManager

    ''' <summary>
    ''' Creates every central part except the preheat coil. The final InitComponents call creates
    ''' that coil through the PreHeatCoil getter. Default specific fan powers are 1.2 for supply and
    ''' 0.9 for extract, and both fans start as Sized.
    ''' </summary>
    Public Sub New()
        ExchangerField = New compExchanger
        FreshAirFanField = New compFan(Me, False, True, False)
        ExtractFanField = New compFan(Me, False, True, False)
        CoolCoilField = New compCoolCoil(Me)
        HeatCoilField = New compHeatCoil(Me)
        ExchangerField.Name = rm.GetString("LBL_Exchanger")
        FreshAirFanField.SFP = 1.2
        FreshAirFanField.Name = rm.GetString("LBL_FreshAirFan")
        ExtractFanField.SFP = 0.9
        ExtractFanField.Name = rm.GetString("LBL_ExtractFan")
        ' FreshAirFan and ExtractFan return the fields set just above, so these lines change the
        ' same objects.
        FreshAirFan.FanType = tpdxEnums.FanType.Sized
        ExtractFan.FanType = tpdxEnums.FanType.Sized
        Me.InitComponents()
    End Sub
    <Browsable(False), OurCategory("LBL_System")>
    Public Overrides ReadOnly Property Type() As tpdxEnums.SystemType
        Get
            Return tpdxEnums.SystemType.sysFancoilGrp
        End Get
    End Property
    <Browsable(False)>
    Public Overrides ReadOnly Property TypeStr() As String
        Get
            Return rm.GetString("LBL_FancoilWithGroupedMechVent")
        End Get
    End Property

    ''' <summary>
    ''' Rebuilds Components from the current fields in a fixed order, with the preheat coil first.
    ''' It reads the preheat coil through the property, so a missing coil is created here. Call this
    ''' after any central part is replaced, or Components keeps the old objects.
    ''' </summary>
    Public Overrides Sub InitComponents()
        Components.Clear()
        Components.Add(Me.PreHeatCoil)
        Components.Add(ExchangerField)
        Components.Add(FreshAirFanField)
        Components.Add(ExtractFanField)
        Components.Add(CoolCoilField)
        Components.Add(HeatCoilField)
        MyBase.InitComponents()
    End Sub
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
    Public Property PreHeatCoil() As compPreHeat
        Get
            ' Lazy creation means the getter never returns Nothing, even after the setter has been
            ' given Nothing.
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
    Public Property CoolCoil() As compCoolCoil
        Get
            Return CoolCoilField
        End Get
        Set(ByVal value As compCoolCoil)
            CoolCoilField = value
        End Set
    End Property
    Public Property HeatCoil() As compHeatCoil
        Get
            Return HeatCoilField
        End Get
        Set(ByVal value As compHeatCoil)
            HeatCoilField = value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the field directly, but the setter goes through the base property and
    ''' then brings Members into line with the new zone list.
    ''' </summary>
    <Browsable(False), OurCategory("LBL_System")>
    Public Overrides Property Zones() As System.Collections.ObjectModel.Collection(Of Zone)
        Get
            Return ZonesField
        End Get
        Set(ByVal value As System.Collections.ObjectModel.Collection(Of Zone))
            ' Members are pruned and topped up only after the base has stored the new zones,
            ' because both loops below read Zones.
            MyBase.Zones = value
            Dim smem As sysFancoilGrpMember
            ' Runs backwards so that removing a member does not shift the entries still to be
            ' visited.
            For i As Integer = Members.Count - 1 To 0 Step -1
                smem = Members.Item(i)
                If Not Zones.Contains(smem.Zone) Then
                    Members.Remove(smem)
                End If
            Next
            Dim bfound As Boolean
            ' Each zone is pointed at this system. A zone without a member gets a new member with
            ' default parts, unlike AddZone, which copies the first member. Because the loop runs
            ' backwards, new members are appended in reverse zone order, and that order sets their
            ' group index in Export.
            For i As Integer = Zones.Count - 1 To 0 Step -1
                Dim z As Zone = Zones.Item(i)
                z.System = Me
                bfound = False
                For j As Integer = 0 To Members.Count - 1
                    If Me.Members.Item(j).Zone Is z Then bfound = True : Exit For
                Next
                If Not bfound Then
                    Dim m As New sysFancoilGrpMember(Me)
                    m.Zone = z
                    Members.Add(m)
                End If
            Next
        End Set
    End Property
    ''' <summary>
    ''' Adds a zone once and ignores a duplicate. A new member copies the description and cloned
    ''' damper, coils and terminal fan of the first existing member, so a zone added later matches
    ''' the others. If no members exist yet, the new member keeps its defaults.
    ''' </summary>
    Public Overrides Sub AddZone(ByVal _zone As Zone)
        If Zones.Contains(_zone) Then Return
        Zones.Add(_zone)
        _zone.System = Me
        Dim bfound As Boolean = False
        For i As Integer = 0 To Members.Count - 1
            If Members.Item(i).Zone Is _zone Then bfound = True : Exit For
        Next
        If Not bfound Then
            Dim m As New sysFancoilGrpMember(Me)
            m.Zone = _zone
            If Members.Count > 0 Then
                Dim _m As sysFancoilGrpMember = Members.First
                m.Description = _m.Description
                m.Damper = _m.Damper.Clone(Me, Nothing, Nothing, Nothing)
                m.CoolingCoil = _m.CoolingCoil.Clone(Me, Nothing, Nothing, Nothing)
                m.HeatingCoil = _m.HeatingCoil.Clone(Me, Nothing, Nothing, Nothing)
                m.TerminalFan = _m.TerminalFan.Clone(Me, Nothing, Nothing, Nothing)
                m.Zone.System = Me
                ' Heating and cooling groups are copied by reference, not cloned, so the new
                ' member joins the same plant groups as the first member.
                If _m.HeatingCoil.HeatingGroup IsNot Nothing Then
                    m.HeatingCoil.HeatingGroup = _m.HeatingCoil.HeatingGroup
                End If
                If _m.CoolingCoil.CoolGroup IsNot Nothing Then
                    m.CoolingCoil.CoolGroup = _m.CoolingCoil.CoolGroup
                End If
                ' The member's component list is rebuilt after its parts are swapped. Parent
                ' objects are then set to this system.
                m.InitComponents()
                m.HeatingCoil.ParentObject = Me
                m.CoolingCoil.ParentObject = Me
                m.TerminalFan.ParentObject = Me
            End If
            Members.Add(m)
        End If
    End Sub
    ''' <summary>
    ''' Writes the system into the TPD document. It builds the central chain and a per-zone template
    ''' of damper, zone, coils, terminal fan and junctions. It adds ducts and five controllers,
    ''' attaches every calendar day type, then groups the template so TPD repeats it once per
    ''' member. Each member's parts are then exported into its copy. The extract flow rate is first
    ''' forced to the fresh-air flow rate so both fans are balanced.
    ''' </summary>
    Public Overrides Sub Export(ByVal doc As TPD.TPDDoc, ByVal plant As TPD.PlantRoom)
        ExtractFan.FlowRate = FreshAirFan.FlowRate
        Dim ctrlarc As TPD.ControlArc
        Dim c0 As TPD.Controller
        Dim c1 As TPD.Controller
        Dim c10 As TPD.Controller
        Dim c2 As TPD.Controller
        Dim c3 As TPD.Controller
        Dim CC As TPD.CoolingCoil
        Dim dam As TPD.Damper
        Dim Duct1 As TPD.Duct
        Dim Duct2 As TPD.Duct
        Dim Ex As TPD.Exchanger
        Dim fan1 As TPD.Fan
        Dim fan2 As TPD.Fan
        Dim fan4 As TPD.Fan
        Dim HC3 As TPD.HeatingCoil
        Dim j1 As TPD.Junction
        Dim j2 As TPD.Junction
        Dim j3 As TPD.Junction
        Dim j4 As TPD.Junction
        Dim crtLowLimit As Double
        Dim sa() As TPD.SystemComponent
        Dim ca() As TPD.Controller
        Dim HC0 As TPD.HeatingCoil
        Dim sArc1 As TPD.SensorArc
        Dim sArc10 As TPD.SensorArc
        Dim sArc2 As TPD.SensorArc
        Dim sArc7 As TPD.SensorArc
        Dim sArc8 As TPD.SensorArc
        Dim CC0 As TPD.CoolingCoil
        Dim HC1 As TPD.HeatingCoil
        Dim pdt As TPD.PlantDayType
        Dim gp As TPD.ComponentGroup
        Dim sys As TPD.System
        ' The limits start wide, at 150 and -50. The loop takes the lowest upper limit and the
        ' highest lower limit of all zones. For example, zones with limits 19–26 and 21–24 give a
        ' high limit of 24 and a low limit of 21. With no zones the starting values remain. These
        ' become the setpoints of controllers c1 and c0.
        Dim crtHighLimit As Double = 150
        crtLowLimit = -50
        For Each z As Zone In Zones
            If z.UpperLimit < crtHighLimit Then crtHighLimit = z.UpperLimit
            If z.LowerLimit > crtLowLimit Then crtLowLimit = z.LowerLimit
        Next
        ' The TPD system's GUID is copied back onto this object, so repeated exports overwrite the
        ' stored GUID.
        sys = CType(plant, TPD.IPlantRoom).AddSystem
        Me.GUID = CType(sys, TPD.ISystem).GUID
        CType(sys, TPD.ISystem).Name = TypeStr & " - " & Name
        j1 = CType(sys, TPD.ISystem).AddJunction
        j2 = CType(sys, TPD.ISystem).AddJunction
        Ex = Exchanger.Export(sys, True)
        fan1 = FreshAirFan.Export(sys, True)
        fan2 = ExtractFan.Export(sys, True)
        dam = CType(sys, TPD.ISystem).AddDamper
        ' SZ1, CC0, HC1, fan4, j4, j3 and the damper form the per-zone template that is grouped
        ' further down.
        Dim SZ1 As TPD.SystemZone = CType(sys, TPD.ISystem).AddSystemZone
        CC0 = CType(sys, TPD.ISystem).AddCoolingCoil
        HC1 = CType(sys, TPD.ISystem).AddHeatingCoil
        fan4 = CType(sys, TPD.ISystem).AddFan
        j4 = CType(sys, TPD.ISystem).AddJunction
        j3 = CType(sys, TPD.ISystem).AddJunction
        CC = CoolCoil.Export(sys, True)
        HC3 = HeatCoil.Export(sys, True)
        ' These coordinates only place items on the TPD schematic and do not affect the
        ' simulation.
        j1.SetPosition(100, 110)
        j2.SetPosition(100, 190)
        Ex.SetPosition(160, 100)
        fan1.SetPosition(360, 100)
        fan2.SetPosition(340, 190)
        dam.SetPosition(520, 90)
        SZ1.SetPosition(800, 70)
        j4.SetPosition(570, 100)
        CC0.SetPosition(620, 90)
        HC1.SetPosition(660, 90)
        fan4.SetPosition(700, 90)
        j3.SetPosition(570, 200)
        CC.SetPosition(210, 100)
        HC3.SetPosition(260, 100)
        fan2.SetDirection(TPD.tpdDirection.tpdDirectionOut)
        j2.SetDirection(TPD.tpdDirection.tpdDirectionOut)
        j3.SetDirection(TPD.tpdDirection.tpdDirectionOut)
        ' When the preheat coil is enabled, it is inserted between intake junction j1 and the
        ' exchanger's first side. Otherwise j1 feeds the exchanger directly.
        If PreHeatCoil.Enabled Then
            HC0 = PreHeatCoil.Export(sys, True)
            HC0.SetPosition(130, 100)
            CType(sys, TPD.ISystem).AddDuct(j1, 1, HC0, 1)
            CType(sys, TPD.ISystem).AddDuct(HC0, 1, Ex, 1)
        Else
            CType(sys, TPD.ISystem).AddDuct(j1, 1, Ex, 1)
        End If
        ' Duct1 (heating coil to fresh-air fan) and Duct2 (fresh-air fan to damper) are kept
        ' because controllers c2, c1 and c0 sense on them.
        Duct2 = Nothing
        Duct1 = Nothing
        ' Supply path: exchanger side 1, central cooling coil, central heating coil, fresh-air
        ' fan, damper, junction j4, terminal cooling coil, terminal heating coil, terminal fan,
        ' zone. Extract path: zone, j3, extract fan, exchanger side 2, outlet junction j2.
        CType(sys, TPD.ISystem).AddDuct(Ex, 1, CC, 1)
        CType(sys, TPD.ISystem).AddDuct(CC, 1, HC3, 1)
        Duct1 = CType(sys, TPD.ISystem).AddDuct(HC3, 1, fan1, 1)
        Duct2 = CType(sys, TPD.ISystem).AddDuct(fan1, 1, dam, 1)
        CType(sys, TPD.ISystem).AddDuct(dam, 1, j4, 1)
        CType(sys, TPD.ISystem).AddDuct(j4, 1, CC0, 1)
        CType(sys, TPD.ISystem).AddDuct(CC0, 1, HC1, 1)
        CType(sys, TPD.ISystem).AddDuct(HC1, 1, fan4, 1)
        CType(sys, TPD.ISystem).AddDuct(fan4, 1, SZ1, 1)
        CType(sys, TPD.ISystem).AddDuct(SZ1, 1, j3, 1).AddNode(860, 210)
        CType(sys, TPD.ISystem).AddDuct(j3, 1, fan2, 1)
        CType(sys, TPD.ISystem).AddDuct(fan2, 1, Ex, 2)
        CType(sys, TPD.ISystem).AddDuct(Ex, 2, j2, 1)
        ' This j3 to j4 duct returns zone air to the terminal unit inlet, where it mixes with the
        ' ventilation air.
        CType(sys, TPD.ISystem).AddDuct(j3, 1, j4, 1)
        CType(Ex, TPD.IExchanger).LatentEfficiency.Value = Exchanger.LatentEfficiency
        CType(Ex, TPD.IExchanger).SensibleEfficiency.Value = Exchanger.SensibleEfficiency
        CType(Ex, TPD.IExchanger).Setpoint.Value = Exchanger.Setpoint
        ' Both central fans take their design flow from the system, and their efficiency, pressure
        ' and heat gain are copied from the model.
        CType(fan1, TPD.IFan).DesignFlowType = TPD.tpdFlowRateType.tpdFRFromSystem
        CType(fan1, TPD.IFan).HeatGainFactor = FreshAirFan.HeatGainFactor
        CType(fan1, TPD.IFan).OverallEfficiency.Value = FreshAirFan.Efficiency
        CType(fan1, TPD.IFan).Pressure = FreshAirFan.Pressure
        CType(fan2, TPD.IFan).DesignFlowType = TPD.tpdFlowRateType.tpdFRFromSystem
        CType(fan2, TPD.IFan).HeatGainFactor = ExtractFan.HeatGainFactor
        CType(fan2, TPD.IFan).OverallEfficiency.Value = ExtractFan.Efficiency
        CType(fan2, TPD.IFan).Pressure = ExtractFan.Pressure
        ' c3 drives the terminal cooling coil from a temperature sensor on the zone. c10 drives
        ' the terminal heating coil with the same settings but the opposite gradient sign. These
        ' two are the controllers placed in the per-zone group.
        c3 = CType(sys, TPD.ISystem).AddController
        CType(c3, TPD.IController).SetPosition(620, 170)
        CType(c3, TPD.IController).AddControlArc(CC0)
        sArc8 = CType(c3, TPD.IController).AddSensorArcToComponent(SZ1, 1)
        CType(sArc8, TPD.ISensorArc).AddNode(815, 180)
        CType(c3, TPD.IController).Band = 1
        CType(c3, TPD.IController).ControlType = TPD.tpdControlType.tpdCtrlMaxMin
        CType(c3, TPD.IController).Gradient = 1
        CType(c3, TPD.IController).Max = 1
        CType(c3, TPD.IController).Min = 0
        CType(c3, TPD.IController).SensorArc1 = sArc8
        CType(c3, TPD.IController).SensorType = TPD.tpdSensorType.tpdSENSORCOMPSPTEMP
        CType(c3, TPD.IController).SensorPresetType = TPD.tpdSensorPresetType.tpdSenPRSTCHWS
        c10 = CType(sys, TPD.ISystem).AddController
        CType(c10, TPD.IController).SetPosition(660, 150)
        CType(c10, TPD.IController).AddControlArc(HC1)
        sArc10 = CType(c10, TPD.IController).AddSensorArcToComponent(SZ1, 1)
        CType(sArc10, TPD.ISensorArc).AddNode(815, 160)
        CType(c10, TPD.IController).Band = 1
        CType(c10, TPD.IController).ControlType = TPD.tpdControlType.tpdCtrlMaxMin
        CType(c10, TPD.IController).Gradient = -1
        CType(c10, TPD.IController).Max = 1
        CType(c10, TPD.IController).Min = 0
        CType(c10, TPD.IController).SensorArc1 = sArc10
        CType(c10, TPD.IController).SensorType = TPD.tpdSensorType.tpdSENSORCOMPSPTEMP
        CType(c10, TPD.IController).SensorPresetType = TPD.tpdSensorPresetType.tpdSenPRSTHWS
        ' c2 controls the exchanger with a heating-lockout controller set to 0, sensing the duct
        ' after the central heating coil.
        c2 = CType(sys, TPD.ISystem).AddController
        CType(c2, TPD.IController).SetPosition(240, 60)
        ctrlarc = CType(c2, TPD.IController).AddControlArc(Ex)
        CType(ctrlarc, TPD.IControlArc).AddNode(180, 70)
        sArc7 = CType(c2, TPD.IController).AddSensorArc(Duct1)
        CType(sArc7, TPD.ISensorArc).AddNode(320, 70)
        CType(c2, TPD.IController).SensorArc1 = sArc7
        CType(c2, TPD.IController).Name = rm.GetString("LBL_PassThroughOp")
        CType(c2, TPD.IController).ControlType = TPD.tpdControlType.tpdCtrlHtgLockOut
        CType(c2, TPD.IController).Setpoint = 0
        ' c1 and c0 control the central cooling and heating coils from Duct2, with a 0.5 band
        ' around the strictest zone limits found above. c1 has a positive gradient and c0 a
        ' negative one.
        c1 = CType(sys, TPD.ISystem).AddController
        CType(c1, TPD.IController).SetPosition(210, 170)
        CType(c1, TPD.IController).AddControlArc(CC)
        sArc1 = CType(c1, TPD.IController).AddSensorArc(Duct2)
        CType(sArc1, TPD.ISensorArc).AddNode(470, 180)
        CType(c1, TPD.IController).SensorArc1 = sArc1
        CType(c1, TPD.IController).ControlType = TPD.tpdControlType.tpdCtrlMaxMin
        CType(c1, TPD.IController).SensorType = TPD.tpdSensorType.tpdSENSORZONETEMP
        CType(c1, TPD.IController).Setpoint = crtHighLimit
        CType(c1, TPD.IController).Band = 0.5
        CType(c1, TPD.IController).Gradient = 1
        c0 = CType(sys, TPD.ISystem).AddController
        CType(c0, TPD.IController).SetPosition(260, 150)
        CType(c0, TPD.IController).AddControlArc(HC3)
        sArc2 = CType(c0, TPD.IController).AddSensorArc(Duct2)
        CType(sArc2, TPD.ISensorArc).AddNode(470, 160)
        CType(c0, TPD.IController).SensorArc1 = sArc2
        CType(c0, TPD.IController).ControlType = TPD.tpdControlType.tpdCtrlMaxMin
        CType(c0, TPD.IController).SensorType = TPD.tpdSensorType.tpdSENSORZONETEMP
        CType(c0, TPD.IController).Setpoint = crtLowLimit
        CType(c0, TPD.IController).Band = 0.5
        CType(c0, TPD.IController).Gradient = -1
        ' Calendar day types are numbered from 1. Each one is attached to all five controllers so
        ' they run on every day type.
        For y As Integer = 1 To CType(CType(CType(doc, TPD.ITPD).EnergyCentre, TPD.IEnergyCentre).GetCalendar, TPD.IPlantCalendar).GetDayTypeCount
            pdt = CType(CType(CType(doc, TPD.ITPD).EnergyCentre, TPD.IEnergyCentre).GetCalendar, TPD.IPlantCalendar).GetDayType(y)
            CType(c3, TPD.IController).AddDayType(pdt)
            CType(c10, TPD.IController).AddDayType(pdt)
            CType(c2, TPD.IController).AddDayType(pdt)
            CType(c1, TPD.IController).AddDayType(pdt)
            CType(c0, TPD.IController).AddDayType(pdt)
        Next
        ' The order here sets the component indices used for each member in the loop below:
        ' damper, zone, cooling coil, heating coil, terminal fan, then the two junctions.
        ReDim sa(6)
        sa(0) = dam
        sa(1) = SZ1
        sa(2) = CC0
        sa(3) = HC1
        sa(4) = fan4
        sa(5) = j4
        sa(6) = j3
        ReDim ca(1)
        ca(0) = c3
        ca(1) = c10
        gp = CType(sys, TPD.ISystem).AddGroup(sa, ca)
        ' The group is repeated once per member. A group with no members gets multiplicity 0.
        CType(gp, TPD.IComponentGroup).SetMultiplicity(Members.Count)
        If FreshAirFan.ElecGroup IsNot Nothing Then
            fan1.SetElectricalGroup1(FreshAirFan.ElecGroup.TPDObject)
        End If
        If ExtractFan.ElecGroup IsNot Nothing Then
            fan2.SetElectricalGroup1(ExtractFan.ElecGroup.TPDObject)
        End If
        For Each sm As sysFancoilGrpMember In Members
            ' The index for a member is 2 plus seven times its position in Members, plus the
            ' item's slot from 1 to 5. Seven is the template size. For the second member (position
            ' 1), the damper is 10, zone 11, cooling coil 12, heating coil 13 and fan 14.
            Dim dmp As TPD.Damper = CType(sm.Damper.Export(CType(gp, TPD.IComponentGroup).GetComponent(2 + Me.Members.IndexOf(sm) * 7 + 1), False), TPD.Damper)
            CType(dmp, TPD.IDamper).DesignFlowType = TPD.tpdFlowRateType.tpdFRFromOthers
            Dim cc4 As TPD.CoolingCoil = CType(sm.TermCoolingCoil.Export(CType(gp, TPD.IComponentGroup).GetComponent(2 + Me.Members.IndexOf(sm) * 7 + 3), False), TPD.CoolingCoil)
            Dim HC4 As TPD.HeatingCoil = CType(sm.TermHeatingCoil.Export(CType(gp, TPD.IComponentGroup).GetComponent(2 + Me.Members.IndexOf(sm) * 7 + 4), False), TPD.HeatingCoil)
            Dim fan3 As TPD.Fan = CType(sm.TerminalFan.Export(CType(gp, TPD.IComponentGroup).GetComponent(2 + Me.Members.IndexOf(sm) * 7 + 5), False), TPD.Fan)
            ' A Sized terminal fan lets TPD size the flow. Any other type exports the model's
            ' absolute flow rate as a fixed design flow.
            If sm.TerminalFan.FanType = tpdxEnums.FanType.Sized Then
                CType(fan3, TPD.IFan).DesignFlowType = TPD.tpdFlowRateType.tpdFRSized
            Else
                CType(fan3, TPD.IFan).DesignFlowType = TPD.tpdFlowRateType.tpdFRFlowRate
                CType(CType(fan3, TPD.IFan).DesignFlowRate, TPD.ISizedFlowVariable).Value = sm.TerminalFan.FlowRate
            End If
            CType(fan3, TPD.IFan).HeatGainFactor = sm.TerminalFan.HeatGainFactor
            CType(fan3, TPD.IFan).OverallEfficiency.Value = sm.TerminalFan.Efficiency
            CType(fan3, TPD.IFan).Pressure = sm.TerminalFan.Pressure
            Dim ZE As TPD.SystemZone = sm.Zone.Export(CType(gp, TPD.IComponentGroup).GetComponent(2 + Me.Members.IndexOf(sm) * 7 + 2), False)
            ' This checks the member's FreshAirFan, not the system's. When it is Sized, the zone's
            ' flow sizing uses the terminal heating and cooling coil temperature differences.
            If sm.FreshAirFan.FanType = tpdxEnums.FanType.Sized Then
                CType(ZE, TPD.ISystemZone).FlowRate.SizeValue1 = sm.TermHeatingCoil.DeltaT
                CType(ZE, TPD.ISystemZone).FlowRate.SizeValue2 = sm.TermCoolingCoil.DeltaT
            End If
            ' This is assigned on every pass, so the TPD system ends up with the last member's
            ' multiplicity. With no members it is not assigned here at all.
            CType(sys, TPD.ISystem).Multiplicity = sm.Multiplicity
        Next
    End Sub

    ''' <summary>
    ''' Builds an independent copy. Central parts are cloned with the new system as owner. Zones are
    ''' swapped for their counterparts in the zones dictionary, keyed by GUID, so a zone missing
    ''' from the dictionary makes the lookup throw. Member parts are then copied from the matching
    ''' source members.
    ''' </summary>
    Public Overrides Function Clone(ByVal zones As System.Collections.Generic.Dictionary(Of String, Zone), ByVal grps As System.Collections.Generic.Dictionary(Of BaseGroup, BaseGroup), ByVal dcs As System.Collections.Generic.Dictionary(Of DesignCondition, DesignCondition)) As HVACSystem
        Dim sys As New sysFancoilGrp
        sys.Description = Description
        sys.Multiplicity = Multiplicity
        sys.Name = Name
        sys.GUID = GUID
        sys.ExcludeFromExport = ExcludeFromExport
        sys.ExtractFan = ExtractFan.Clone(sys, Nothing, dcs, grps)
        sys.FreshAirFan = FreshAirFan.Clone(sys, Nothing, dcs, grps)
        sys.Exchanger = Exchanger.Clone(sys, Nothing, dcs, grps)
        sys.PreHeatCoil = PreHeatCoil.Clone(sys, Nothing, dcs, grps)
        sys.CoolCoil = CoolCoil.Clone(sys, Nothing, dcs, grps)
        sys.HeatCoil = HeatCoil.Clone(sys, Nothing, dcs, grps)
        ' Without this, Components would still hold the default parts made by the constructor
        ' instead of the cloned ones.
        sys.InitComponents()
        Dim zc As New System.Collections.ObjectModel.Collection(Of Zone)
        For Each z As Zone In Me.Zones
            zc.Add(zones.Item(z.GUID))
        Next
        ' The setter creates one default member per zone. The loop below then overwrites each
        ' member's parts with clones.
        sys.Zones = zc
        Dim smem As sysFancoilGrpMember
        Dim smem0 As sysFancoilGrpMember
        For Each smem In sys.Members
            ' The member of this system is found from the new member's zone GUID, and its
            ' description and parts are copied across.
            smem0 = FindMemberByGUID(smem.Zone.GUID)
            smem.Description = smem0.Description
            smem.Damper = smem0.Damper.Clone(sys, Nothing, dcs, grps)
            smem.Zone.System = sys
            smem.TermHeatingCoil = smem0.TermHeatingCoil.Clone(sys, Nothing, dcs, grps)
            smem.TermCoolingCoil = smem0.TermCoolingCoil.Clone(sys, Nothing, dcs, grps)
            smem.TerminalFan = smem0.TerminalFan.Clone(sys, Nothing, dcs, grps)
            smem.InitComponents()
        Next
        If Me.RegsObject IsNot Nothing Then sys.RegsObject = Me.RegsObject.Clone
        Return sys
    End Function

    ''' <summary>
    ''' Only the central fresh-air and extract fans get the occupancy schedule. Terminal fans and
    ''' coils are left as they are.
    ''' </summary>
    Public Overrides Sub ApplyOccupancySchedule(ByVal sched As TPD.PlantSchedule)
        Me.FreshAirFan.TPDObject.SetSchedule(sched)
        Me.ExtractFan.TPDObject.SetSchedule(sched)
    End Sub

    ''' <summary>
    ''' Stores fan and exchanger settings in PropertyTransferStore, using the first member as
    ''' representative of all terminal fans. If there are no members, indexing Members(0) throws.
    ''' That exception, or any other in the block, falls back to the base implementation.
    ''' </summary>
    Public Overrides Sub UpdatePropertyTransferStore()
        Try
            Dim m As sysFancoilGrpMember = Members(0)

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
            ' Only the flow measure that matches the fan type is stored. A Sized fan stores none,
            ' and the fan type is saved so the value can be read back correctly.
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


        Catch
            MyBase.UpdatePropertyTransferStore()
        End Try

    End Sub
    ''' <summary>
    ''' Applies each stored section only when its Set flag is true. Terminal settings go to every
    ''' member, not just the first. Any exception falls back to the base implementation.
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
                    For Each m1 As sysFancoilGrpMember In Members
                        m1.TerminalFan.SFP = .TerminalFanSFP
                        ' A zero stored flow is treated as not stored and leaves the member's
                        ' value alone. For example, a stored ACH of 4 with the other two flows at
                        ' 0 changes only FlowRateACH. The fan type is applied last.
                        If .TerminalFanFlowRateACH <> 0 Then m1.TerminalFan.FlowRateACH = .TerminalFanFlowRateACH
                        If .TerminalFanFlowRate <> 0 Then m1.TerminalFan.FlowRate = .TerminalFanFlowRate
                        If .TerminalFanFlowPerArea <> 0 Then m1.TerminalFan.FlowRatePerMetreSq = .TerminalFanFlowPerArea
                        m1.TerminalFan.HeatGainFactor = .TerminalFanHeatGain
                        m1.TerminalFan.FanType = .TerminalFanFlowSizeType
                    Next
                End If
            End With
        Catch ex As Exception
            MyBase.ApplyPropertyTransferStore()
        End Try

    End Sub
    ''' <summary>
    ''' Before writing, the preheat coil is created and Components rebuilt, so a missing coil is
    ''' never serialised. The element names below identify each part, so reading and writing depend
    ''' on the same names.
    ''' </summary>
    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        If PreHeatCoilField Is Nothing Then
            PreHeatCoilField = New compPreHeat
            Me.InitComponents()
        End If
        MyBase.Serialise(node)
        node.Serialise(Of compExchanger)("Exchanger", ExchangerField)
        node.Serialise(Of compFan)("FreshAirFan", FreshAirFanField)

        node.Serialise(Of compFan)("ExtractFan", ExtractFanField)
        node.Serialise(Of compPreHeat)("PreHeatCoil", PreHeatCoilField)
        node.Serialise(Of compCoolCoil)("CoolCoil", CoolCoilField)
        node.Serialise(Of compHeatCoil)("HeatCoil", HeatCoilField)
        ' After a read the fields may hold newly read objects, so Components is rebuilt to refer
        ' to them.
        If node.Type = XmlWrapper.WRType.Read Then
            Me.InitComponents()
        End If
    End Sub


End Class
