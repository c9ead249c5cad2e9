' Models an air-handling system that pairs shared central plant with one member per zone. The
' central plant is a pre-heat coil, a heat exchanger, supply and extract fans, an optimiser, a
' cooling coil and a heating coil. Each zone member carries a damper and a zone heater. Zones set
' through the Zones property or AddZone keep Members in step. Components is rebuilt by
' InitComponents whenever a component field is replaced, so the constructor, Clone and Serialise
' each call it. Export reads the components and zone limits to build a TPD system with ducts,
' controllers and a per-zone component group.
Option Explicit On

Imports System.ComponentModel

Public Class sysCAVReheat
    Inherits HVACSystem

    ''' <summary>
    ''' Source of every localized label and name format used below, so exported component names come
    ''' from resources rather than fixed text.
    ''' </summary>
    Private rm As System.Resources.ResourceManager = My.Resources.Resources.ResourceManager

    ''' <summary>
    ''' Export puts this label in front of the system name in the TPD system name.
    ''' </summary>
    <Browsable(False)> Public Overrides ReadOnly Property TypeStr() As String
        Get
            Return rm.GetString("LBL_CAVWithReheat")
        End Get
    End Property

    <Browsable(False)> <OurCategory("LBL_System")> Public Overrides ReadOnly Property Type() As tpdxEnums.SystemType
        Get
            Return tpdxEnums.SystemType.sysCAVReheat
        End Get
    End Property

    ''' <summary>
    ''' Passes the init type only to each zone member; the system's own components are left as they
    ''' are.
    ''' </summary>
    Public Overrides Sub InitSpecial(ByVal type As TPDx.tpdxEnums.InitType)
        For Each mem As HVACSystemMember In Members
            mem.InitSpecial(type)
        Next
    End Sub

    ''' <summary>
    ''' Stays Nothing until PreHeatCoil is first read or Serialise runs, because the constructor
    ''' does not create it.
    ''' </summary>
    Private PreHeatCoilField As compPreHeat = Nothing

    Public Property PreHeatCoil() As compPreHeat
        Get
            ' Lazy creation means a read of PreHeatCoil never returns Nothing, so InitComponents
            ' and Export use it without a null check; assigning Nothing lasts only until the next
            ' read.
            If (PreHeatCoilField Is Nothing) Then PreHeatCoilField = New compPreHeat
            Return PreHeatCoilField
        End Get
        Set(ByVal value As compPreHeat)
            PreHeatCoilField = value
        End Set
    End Property

    Private ExtractFanField As compFan = Nothing

    Public Property ExtractFan() As compFan
        Get
            Return ExtractFanField
        End Get
        Set(ByVal value As compFan)
            ExtractFanField = value
        End Set
    End Property

    Private FreshAirFanField As compFan = Nothing

    Public Property FreshAirFan() As compFan
        Get
            Return FreshAirFanField
        End Get
        Set(ByVal value As compFan)
            FreshAirFanField = value
        End Set
    End Property

    Private ExchangerField As compExchanger = Nothing

    Public Property Exchanger() As compExchanger
        Get
            Return ExchangerField
        End Get
        Set(ByVal value As compExchanger)
            ExchangerField = value
        End Set
    End Property

    Private OptimiserField As compOptimiser = Nothing

    Public Property Optimiser() As compOptimiser
        Get
            Return OptimiserField
        End Get
        Set(ByVal value As compOptimiser)
            OptimiserField = value
        End Set
    End Property

    Private HeatingCoilField As compHeatCoil = Nothing

    Public Property HeatingCoil() As compHeatCoil
        Get
            Return HeatingCoilField
        End Get
        Set(ByVal value As compHeatCoil)
            HeatingCoilField = value
        End Set
    End Property

    Private CoolingCoilField As compCoolCoil = Nothing

    Public Property CoolingCoil() As compCoolCoil
        Get
            Return CoolingCoilField
        End Get
        Set(ByVal value As compCoolCoil)
            CoolingCoilField = value
        End Set
    End Property

    ''' <summary>
    ''' Builds default components, names them from resources, gives both fans a default SFP and the
    ''' sized fan type, then fills Components through InitComponents, which also creates the
    ''' pre-heat coil through the lazy property.
    ''' </summary>
    Public Sub New()
        MyBase.New()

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

        ' Sized fans make Export set sized design flow types and the zone flow SizeValue1 and
        ' SizeValue2, since those branches test FreshAirFan.FanType.
        FreshAirFan.FanType = tpdxEnums.FanType.Sized
        ExtractFan.FanType = tpdxEnums.FanType.Sized


        InitComponents()

    End Sub

    ''' <summary>
    ''' Rebuilds Components from the current fields in a fixed order; without a fresh call after a
    ''' component field is replaced, Components would still hold the old objects.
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

        ' Both coils are marked as having setpoints, and their parent is pointed back here, which
        ' matters after Clone or a deserialise supplies coils built elsewhere.
        HeatingCoilField.HasSetpoint = True
        CoolingCoilField.HasSetpoint = True
        If (CoolingCoil.ParentObject IsNot Me) Then CoolingCoil.ParentObject = Me
        If (HeatingCoil.ParentObject IsNot Me) Then HeatingCoil.ParentObject = Me
        ' Runs after the list is rebuilt, so the base works on the current components.
        MyBase.InitComponents()
    End Sub

    <Browsable(False)> <OurCategory("LBL_System")> _
    Public Overrides Property Zones() As System.Collections.ObjectModel.Collection(Of TPDx.Zone)
        Get
            Return ZonesField
        End Get
        Set(ByVal value As System.Collections.ObjectModel.Collection(Of TPDx.Zone))

            ' Members whose zone has left the new list are dropped, and each new zone gets one
            ' fresh member with default components; existing members keep their settings, and
            ' every zone's System is pointed here.
            MyBase.Zones = value
            Dim iMem As Integer
            ' Walks backwards so a removal does not shift indexes still to be visited; with three
            ' members, removing index 2 leaves 1 and 0 where they were.
            For iMem = Members.Count - 1 To 0 Step -1
                ' The cast assumes each member is a sysCAVReheatMember; any other member type
                ' throws InvalidCastException.
                Dim mMem As sysCAVReheatMember = CType(Members(iMem), sysCAVReheatMember)
                If Not Zones.Contains(mMem.Zone) Then
                    Me.Members.Remove(mMem)
                End If
            Next

            Dim iZone As Integer
            For iZone = Zones.Count - 1 To 0 Step -1
                Dim mZone As Zone = Zones(iZone)
                mZone.System = Me
                Dim bFound As Boolean = False
                For i2Mem As Integer = 0 To Members.Count - 1
                    ' Uses a reference comparison, so a zone counts as covered only when a member
                    ' holds that same Zone object.
                    If Members(i2Mem).Zone Is mZone Then
                        bFound = True
                        Exit For
                    End If
                Next i2Mem
                If Not bFound Then
                    Dim mZM As New sysCAVReheatMember(Me)
                    mZM.Zone = mZone
                    Me.Members.Add(mZM)
                End If
            Next
        End Set
    End Property

#Region "SYSC - Exports (except CAV - abstract class)"

    ''' <summary>
    ''' A zone already in Zones is ignored. Unlike the Zones setter, a new member copies the first
    ''' existing member's description and clones its radiator and damper with this system as parent.
    ''' Zones added later therefore start with the same per-zone equipment. With no members yet, the
    ''' new member keeps its defaults.
    ''' </summary>
    Public Overrides Sub AddZone(ByVal _zone As TPDx.Zone)
        If Zones.Contains(_zone) Then Exit Sub
        Zones.Add(_zone)
        _zone.System = Me
        Dim bFound As Boolean = False
        For i2Mem As Integer = 0 To Members.Count - 1
            If Members(i2Mem).Zone Is _zone Then
                bFound = True
                Exit For
            End If
        Next i2Mem
        If Not bFound Then
            Dim mZS As New sysCAVReheatMember(Me)
            mZS.Zone = _zone
            If Members.Count > 0 Then
                Dim mFirst As sysCAVReheatMember = CType(Members.First, sysCAVReheatMember)
                mZS.Description = mFirst.Description
                mZS.Radiator = CType(mFirst.Radiator.Clone(Me, Nothing, Nothing, Nothing), compZoneHeating)
                mZS.Damper = CType(mFirst.Damper.Clone(Me, Nothing, Nothing, Nothing), compDamper)
                ' The group is shared by reference rather than cloned, so the new radiator joins
                ' the first radiator's group.
                If mFirst.Radiator.Group IsNot Nothing Then mZS.Radiator.Group = mFirst.Radiator.Group
                ' Re-registers the replaced radiator and damper within the member.
                mZS.InitComponents()
                mZS.Zone.System = Me
            End If
            Members.Add(mZS)
        End If

    End Sub

    ''' <summary>
    ''' Builds the TPD system inside the given plant room. It creates junctions, components and
    ''' ducts, then the heating, cooling, exchanger and optimiser controllers. It then builds a
    ''' damper-and-zone group repeated once per member, and exports each member's damper, zone and
    ''' zone heater into its slot.
    ''' </summary>
    Public Overrides Sub Export(ByVal doc As TPD.TPDDoc, ByVal plant As TPD.PlantRoom)

        ' Extract flow and the optimiser's maximum fresh air follow the supply fan, so only
        ' FreshAirFan.FlowRate needs editing; these writes change the model objects themselves,
        ' not just the export.
        ExtractFan.FlowRate = FreshAirFan.FlowRate

        Optimiser.MaxFreshAir = FreshAirFan.FlowRate

        ' Setpoints use the tightest zone limits. iRad starts at 150 and falls to the lowest
        ' UpperLimit, while iDamp starts at -50 and rises to the highest LowerLimit. For example,
        ' zones limited to 21–25 and 19–23 give iRad 23 and iDamp 21. With both coil DeltaT values
        ' at 10, the heating setpoint becomes 31 and the cooling setpoint 13. With no zones, the
        ' starting values stay.
        Dim iRad As Double = 150
        Dim iDamp As Double = -50
        For Each zl As Zone In Zones
            If zl.UpperLimit < iRad Then iRad = zl.UpperLimit
            If zl.LowerLimit > iDamp Then iDamp = zl.LowerLimit
        Next

        Dim sys As TPD.System = plant.AddSystem
        ' Takes the GUID of the newly added TPD system, so each export replaces the stored GUID.
        Me.GUID = sys.GUID

        Dim cOpt As TPD.Controller = Nothing
        sys.Name = TypeStr & " - " & Name

        Dim cGroupSet As TPD.ComponentGroup

        Dim preH As TPD.HeatingCoil = Nothing

        Dim jOut As TPD.Junction = sys.AddJunction
        Dim jRecircIn As TPD.Junction = sys.AddJunction

        Dim exch As TPD.Exchanger = CType(Exchanger.Export(sys, True), TPD.Exchanger)
        Dim supplyFan As TPD.Fan = CType(FreshAirFan.Export(sys, True), TPD.Fan)
        Dim exhaustFan As TPD.Fan = CType(ExtractFan.Export(sys, True), TPD.Fan)

        Dim dmp As TPD.Damper = sys.AddDamper

        ' Zone - Extract grill
        Dim zn As TPD.SystemZone = sys.AddSystemZone

        Dim opt As TPD.Optimiser = CType(Optimiser.Export(sys, True), TPD.Optimiser)

        Dim jMix As TPD.Junction = sys.AddJunction

        Dim hc As TPD.HeatingCoil = CType(HeatingCoil.Export(sys, True), TPD.HeatingCoil)
        Dim cc As TPD.CoolingCoil = CType(CoolingCoil.Export(sys, True), TPD.CoolingCoil)

        CObj(jOut).SetPosition(100, 110)
        CObj(jRecircIn).SetPosition(100, 190)
        CObj(exch).SetPosition(160, 100)
        CObj(opt).SetPosition(240, 100)
        CObj(hc).SetPosition(350, 100)
        CObj(cc).SetPosition(310, 100)
        CObj(supplyFan).SetPosition(390, 100)
        CObj(exhaustFan).SetPosition(380, 240)
        CObj(dmp).SetPosition(530, 90)
        CObj(zn).SetPosition(630, 80)
        CObj(jMix).SetPosition(240, 200)

        CObj(exhaustFan).SetDirection(CType(1, TPD.tpdDirection))
        CObj(jRecircIn).SetDirection(CType(1, TPD.tpdDirection))
        CObj(jMix).SetDirection(CType(3, TPD.tpdDirection))

        ' The pre-heat coil is exported only when enabled, and then sits between the outside
        ' junction and exchanger port 1; otherwise the junction feeds the exchanger directly.
        If (PreHeatCoil.Enabled) Then
            preH = CType(PreHeatCoil.Export(sys, True), TPD.HeatingCoil)
            CObj(preH).SetPosition(130, 100)

            sys.AddDuct(jOut, 1, preH, 1)
            sys.AddDuct(preH, 1, exch, 1)
        Else
            sys.AddDuct(jOut, 1, exch, 1)
        End If


        ' Supply air runs from exchanger port 1 to optimiser port 1, then the cooling coil,
        ' heating coil, supply fan, damper and zone, so cooling comes before heating in the air
        ' stream. Extract air runs from the zone through the exhaust fan to jMix, which feeds
        ' exchanger port 2 and optimiser port 2, and exchanger port 2 leaves through jRecircIn.
        sys.AddDuct(exch, 1, opt, 1)
        sys.AddDuct(opt, 1, cc, 1)
        sys.AddDuct(cc, 1, hc, 1)
        ' ducSA, after the heating coil, and ducSAF, after the supply fan, are kept because
        ' controllers sense them below.
        Dim ducSA As TPD.Duct = sys.AddDuct(hc, 1, supplyFan, 1)
        Dim ducSAF As TPD.Duct = sys.AddDuct(supplyFan, 1, dmp, 1)
        sys.AddDuct(dmp, 1, zn, 1)
        Dim ducEA As TPD.Duct = sys.AddDuct(zn, 1, exhaustFan, 1)
        ducEA.AddNode(680, 110)
        ducEA.AddNode(680, 260)
        ducEA = sys.AddDuct(exhaustFan, 1, jMix, 1)
        ducEA.AddNode(250, 250)
        sys.AddDuct(jMix, 1, exch, 2)
        sys.AddDuct(jMix, 1, opt, 2)
        sys.AddDuct(exch, 2, jRecircIn, 1)

        ''  *** CONTROLS TO EXPORT ***


        Dim cMinHeat As TPD.Controller = sys.AddController
        ' Each side has four controllers. A minimum controller drives its coil and chains to a
        ' supply temperature controller and to a combiner. The combiner chains to a group
        ' controller that senses the zone. cPassThrough drives the exchanger.
        cMinHeat.Name = rm.GetString("LBL_HeatMin")
        Dim cHeat As TPD.Controller = sys.AddController
        cHeat.Name = rm.GetString("LBL_HeatTemp")
        Dim cHeatGrpComb As TPD.Controller = sys.AddController
        cHeatGrpComb.Name = rm.GetString("LBL_HeatGroupCombiner")
        Dim cHeatGrp As TPD.Controller = sys.AddController
        cHeatGrp.Name = rm.GetString("LBL_HeatGroup")
        Dim cMinCool As TPD.Controller = sys.AddController
        cMinCool.Name = rm.GetString("LBL_CoolMin")
        Dim cCool As TPD.Controller = sys.AddController
        cCool.Name = rm.GetString("LBL_CoolTemp")
        Dim cCoolGrpComb As TPD.Controller = sys.AddController
        cCoolGrpComb.Name = rm.GetString("LBL_CoolGroupCombiner")
        Dim cGrp As TPD.Controller = sys.AddController
        cGrp.Name = rm.GetString("LBL_CoolGroup")
        Dim cPassThrough As TPD.Controller = sys.AddController
        cPassThrough.Name = rm.GetString("LBL_PassThroughEx")

        cMinHeat.SetPosition(350, 150)
        cHeat.SetPosition(460, 150)
        cHeatGrpComb.SetPosition(370, 180)
        cHeatGrp.SetPosition(570, 160)
        cMinCool.SetPosition(310, 150)
        cCool.SetPosition(420, 150)
        cCoolGrpComb.SetPosition(330, 180)
        cGrp.SetPosition(540, 180)
        cPassThrough.SetPosition(320, 40)


        Dim cArc As TPD.ControlArc
        cArc = cMinHeat.AddControlArc(hc)
        cArc.AddNode(360, 160)

        ' cMinHeat chains to both cHeat and cHeatGrpComb, and cHeatGrpComb chains on to cHeatGrp;
        ' the cooling side repeats this with cMinCool, cCool, cCoolGrpComb and cGrp.
        cArc = cMinHeat.AddChainArc(cHeat)
        cArc.AddNode(360, 160)

        cArc = cMinHeat.AddChainArc(cHeatGrpComb)
        cArc.AddNode(360, 190)
        cArc.AddNode(360, 170)

        Dim gArc As TPD.ControlArc
        gArc = cHeatGrpComb.AddChainArc(cHeatGrp)
        gArc.AddNode(530, 170)
        gArc.AddNode(530, 190)
        gArc.AddNode(380, 190)

        cArc = cMinCool.AddControlArc(cc)
        cArc.AddNode(320, 160)

        Dim MinCoolCC_Cool As TPD.ControlArc
        MinCoolCC_Cool = cMinCool.AddChainArc(cCool)
        MinCoolCC_Cool.AddNode(320, 160)

        cArc = cMinCool.AddChainArc(cCoolGrpComb)
        cArc.AddNode(320, 190)
        cArc.AddNode(320, 170)

        Dim cArcExThrough As TPD.ControlArc
        cArcExThrough = cCoolGrpComb.AddChainArc(cGrp)
        cArcExThrough.AddNode(340, 190)

        ' cPassThrough is the only controller driving the exchanger, and it senses ducSA.
        cArc = cPassThrough.AddControlArc(exch)
        cArc.AddNode(180, 50)


        Dim HeatingETSensor As TPD.SensorArc
        ' The group controllers sense the zone component at port 1, while cHeat and cCool sense
        ' ducSAF; cHeatGrp and cGrp later join the component group, so each repeated zone gets its
        ' own copy.
        HeatingETSensor = cHeatGrp.AddSensorArcToComponent(zn, 1)
        HeatingETSensor.AddNode(645, 170)

        Dim hetS As TPD.SensorArc = cHeat.AddSensorArc(ducSAF)
        hetS.AddNode(490, 160)

        Dim CoolingETSensor As TPD.SensorArc
        CoolingETSensor = cGrp.AddSensorArcToComponent(zn, 1)
        CoolingETSensor.AddNode(645, 190)

        Dim cetS As TPD.SensorArc = cCool.AddSensorArc(ducSAF)
        cetS.AddNode(490, 160)


        Dim ccPTS As TPD.SensorArc = cPassThrough.AddSensorArc(ducSA)
        ccPTS.AddNode(380, 50)

        cMinHeat.ControlType = CType(3, TPD.tpdControlType)


        cHeatGrpComb.ControlType = CType(3, TPD.tpdControlType)

        ' Heating controllers use gradient -1 and cooling controllers +1, each with output from 0
        ' to 1 and band 1.0.
        cHeat.Band = 1.0
        cHeat.ControlType = CType(0, TPD.tpdControlType)
        cHeat.Gradient = -1
        cHeat.Max = 1.0
        cHeat.Min = 0
        cHeat.SensorArc1 = hetS
        cHeat.SensorType = CType(1, TPD.tpdSensorType)
        cHeat.Setpoint = iDamp + HeatingCoil.DeltaT

        cHeatGrp.Band = 1.0
        cHeatGrp.ControlType = CType(0, TPD.tpdControlType)
        cHeatGrp.Gradient = -1
        cHeatGrp.Max = 1.0
        cHeatGrp.Min = 0
        cHeatGrp.SensorArc1 = HeatingETSensor
        cHeatGrp.SensorType = CType(8, TPD.tpdSensorType)
        cHeatGrp.SensorPresetType = CType(1, TPD.tpdSensorPresetType)
        cHeatGrp.Setpoint = 0

        '' COOLING

        cMinCool.ControlType = CType(3, TPD.tpdControlType)

        cCoolGrpComb.ControlType = CType(4, TPD.tpdControlType)

        cCool.Band = 1.0
        cCool.ControlType = CType(0, TPD.tpdControlType)
        cCool.Gradient = 1
        cCool.Max = 1.0
        cCool.Min = 0
        cCool.SensorArc1 = cetS
        cCool.SensorType = CType(1, TPD.tpdSensorType)
        cCool.Setpoint = iRad - CoolingCoil.DeltaT

        cGrp.Band = 1.0
        cGrp.ControlType = CType(0, TPD.tpdControlType)
        cGrp.Gradient = 1
        cGrp.Max = 1.0
        cGrp.Min = 0
        cGrp.SensorArc1 = CoolingETSensor
        cGrp.SensorType = CType(8, TPD.tpdSensorType)
        cGrp.SensorPresetType = CType(2, TPD.tpdSensorPresetType)
        cGrp.Setpoint = 0

        cPassThrough.ControlType = CType(2, TPD.tpdControlType)
        cPassThrough.Setpoint = 0

        cPassThrough.SensorArc1 = ccPTS

        ' cOpt is left Nothing only when the client is UKBRStudio and the optimiser behaves as a
        ' mixing box. Otherwise it drives the optimiser while sensing ducSA. Its control type
        ' depends on Behaviour: the Optimiser behaviour gets the pass-through name, and any other
        ' behaviour pins Min and Max at 1.0.
        If Not (tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio And Optimiser.Behaviour = tpdxEnums.MixingBoxType.MixingBox) Then
            cOpt = sys.AddController

            cOpt.SetPosition(320, 70)
            Dim cptO As TPD.ControlArc
            cptO = cOpt.AddControlArc(opt)
            cptO.AddNode(270, 80)

            Dim ccOT As TPD.SensorArc
            ccOT = cOpt.AddSensorArc(ducSA)
            ccOT.AddNode(380, 80)

            If (Optimiser.Behaviour = tpdxEnums.MixingBoxType.Optimiser) Then
                cOpt.ControlType = CType(2, TPD.tpdControlType)
                cOpt.Name = rm.GetString("LBL_PassThroughOp")
            Else
                cOpt.ControlType = CType(0, TPD.tpdControlType)
                cOpt.Min = 1.0
                cOpt.Max = 1.0
            End If


            cOpt.Setpoint = 0
            cOpt.SensorArc1 = ccOT
        End If

        Dim dt As TPD.PlantDayType
        ' Day types are fetched by 1-based index, and every controller is enabled for every
        ' calendar day type.
        For i As Integer = 1 To doc.EnergyCentre.GetCalendar.GetDayTypeCount
            dt = doc.EnergyCentre.GetCalendar.GetDayType(i)
            cMinHeat.AddDayType(dt)
            cHeat.AddDayType(dt)
            cHeatGrpComb.AddDayType(dt)
            cHeatGrp.AddDayType(dt)
            cMinCool.AddDayType(dt)
            cCool.AddDayType(dt)
            cCoolGrpComb.AddDayType(dt)
            cGrp.AddDayType(dt)
            cPassThrough.AddDayType(dt)

            ' This must stay the same test that decided whether cOpt was created; otherwise
            ' AddDayType would be called on Nothing.
            If Not (tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio And Optimiser.Behaviour = tpdxEnums.MixingBoxType.MixingBox) Then
                cOpt.AddDayType(dt)
            End If
        Next


        ' The damper and zone form the repeated group, controlled by cHeatGrp and cGrp, and its
        ' multiplicity equals the member count.
        Dim ARRcs(1) As TPD.SystemComponent
        ARRcs(0) = dmp
        ARRcs(1) = zn

        Dim ARCes(1) As TPD.Controller
        ARCes(0) = cHeatGrp
        ARCes(1) = cGrp

        cGroupSet = sys.AddGroup(ARRcs, ARCes)

        cGroupSet.SetMultiplicity(Members.Count)


        Dim zoneMember As sysCAVReheatMember


        For Each zoneMember In Members

            ' Names are set before export so the exported damper and radiator carry the zone's
            ' name.
            zoneMember.Damper.Name = String.Format(rm.GetString("FMT_NameDamper"), zoneMember.Zone.Name)
            zoneMember.Radiator.Name = String.Format(rm.GetString("FMT_NameRadiator"), zoneMember.Zone.Name)
            ' Slots follow 2 + 2i + 1 for the damper and 2 + 2i + 2 for the zone, where i is the
            ' member's index: member 0 uses components 3 and 4, member 1 uses 5 and 6.
            Dim dPL As TPD.Damper = CType(zoneMember.Damper.Export(cGroupSet.GetComponent(2 + Members.IndexOf(zoneMember) * 2 + 1), False), TPD.Damper)
            Dim grpZone As TPD.SystemZone = zoneMember.Zone.Export(cGroupSet.GetComponent(2 + Members.IndexOf(zoneMember) * 2 + 2), False)
            Dim zcZC As TPD.ZoneComponent = CType(zoneMember.Radiator.Export(grpZone, True), TPD.ZoneComponent)

            ' When the cooling coil has a design condition, its TPD load condition is added to the
            ' zone heater's sized duty; the cast requires the exported zone component to be a
            ' TPD.Radiator.
            If CoolingCoil.DesignCondition IsNot Nothing Then
                If (zoneMember.Radiator.Type = rm.GetString("LBL_Radiator")) Then
                    CType(CType(zcZC, TPD.Radiator).Duty, TPD.SizedVariable).AddDesignCondition(CType(CoolingCoil.DesignCondition.TPDObject, TPD.DesignConditionLoad))
                Else
                    CType(CType(zcZC, TPD.Radiator).Duty, TPD.SizedVariable).AddDesignCondition(CType(CoolingCoil.DesignCondition.TPDObject, TPD.DesignConditionLoad))
                End If
            End If


            ' Apply area to the damper
            dPL.Capacity = zoneMember.Zone.GetZoneLoad(CType(sys.GetPlantRoom(), TPD.PlantRoom).GetEnergyCentre).FloorArea

            sys.Multiplicity = zoneMember.Multiplicity


            ' For sized supply fans outside UKBRStudio, each zone's sized flow takes the heating
            ' DeltaT as SizeValue1 and the cooling DeltaT as SizeValue2.
            If Not (tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio) Then
                If FreshAirFan.FanType = tpdxEnums.FanType.Sized Then
                    CType(grpZone.FlowRate, TPD.SizedFlowVariable).SizeValue1 = HeatingCoil.DeltaT
                    CType(grpZone.FlowRate, TPD.SizedFlowVariable).SizeValue2 = CoolingCoil.DeltaT
                End If
            End If
        Next


        ' Everything below is skipped for UKBRStudio, so those flow types stay as the component
        ' exports left them.
        If (tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio) Then Exit Sub

        ' The optimiser's minimum fresh air type and the design flow types of both fans and the
        ' optimiser change only when the matching flow is sized.
        If (Optimiser.FlowType = tpdxEnums.FanType.Sized) Then
            opt.MinFreshAirType = CType(3, TPD.tpdFlowRateType)
        End If

        If (FreshAirFan.FanType = tpdxEnums.FanType.Sized) Then
            supplyFan.DesignFlowType = CType(2, TPD.tpdFlowRateType)
            exhaustFan.DesignFlowType = CType(2, TPD.tpdFlowRateType)
            opt.DesignFlowType = CType(2, TPD.tpdFlowRateType)
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Reads Optimiser.TPDObject, so the optimiser must already have a TPD object. The schedule is
    ''' set, then removed again when the client is not UKBRStudio and the optimiser is a mixing box.
    ''' </summary>
    Public Overrides Sub ApplyOccupancySchedule(ByVal sched As TPD.PlantSchedule)

        Optimiser.TPDObject.SetSchedule(sched)
        Optimiser.TPDObject.ScheduleMode = CType(1, TPD.tpdOptimiserScheduleMode)
        If (Not (tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio) And Optimiser.Behaviour = tpdxEnums.MixingBoxType.MixingBox) Then
            Optimiser.TPDObject.RemoveSchedule()
        End If


    End Sub

#Region "Copy constructor"

    ''' <summary>
    ''' The copy keeps the same GUID, and each component is cloned with the copy as parent. Zones
    ''' are mapped by GUID through the zones dictionary, so a zone whose GUID is missing makes the
    ''' Dictionary indexer throw KeyNotFoundException.
    ''' </summary>
    Public Overrides Function Clone(ByVal zones As System.Collections.Generic.Dictionary(Of String, Zone), ByVal grps As System.Collections.Generic.Dictionary(Of BaseGroup, BaseGroup), ByVal dcs As System.Collections.Generic.Dictionary(Of DesignCondition, DesignCondition)) As HVACSystem

        Dim tSys As New sysCAVReheat()
        tSys.Description = Description
        tSys.Multiplicity = Multiplicity
        tSys.Name = Name
        tSys.GUID = GUID
        tSys.ExcludeFromExport = ExcludeFromExport
        tSys.ExtractFan = CType(ExtractFan.Clone(tSys, Nothing, dcs, grps), compFan)
        tSys.FreshAirFan = CType(FreshAirFan.Clone(tSys, Nothing, dcs, grps), compFan)
        tSys.Exchanger = CType(Exchanger.Clone(tSys, Nothing, dcs, grps), compExchanger)
        tSys.Optimiser = CType(Optimiser.Clone(tSys, Nothing, dcs, grps), compOptimiser)
        tSys.HeatingCoil = CType(HeatingCoil.Clone(tSys, Nothing, dcs, grps), compHeatCoil)
        tSys.CoolingCoil = CType(CoolingCoil.Clone(tSys, Nothing, dcs, grps), compCoolCoil)
        tSys.PreHeatCoil = CType(PreHeatCoil.Clone(tSys, Nothing, dcs, grps), compPreHeat)

        ' Needed because the constructor filled Components with default objects that the
        ' assignments above replaced.
        tSys.InitComponents()

        Dim zns As New System.Collections.ObjectModel.Collection(Of Zone)
        For Each z As Zone In Me.Zones
            zns.Add(zones(z.GUID))
        Next
        ' The setter creates fresh default members for the mapped zones; the loop then copies each
        ' member's description, radiator and damper from the original member that has the same
        ' zone GUID.
        tSys.Zones = zns
        For Each mem As sysCAVReheatMember In tSys.Members
            Dim omem As sysCAVReheatMember = CType(FindMemberByGUID(mem.Zone.GUID), sysCAVReheatMember)
            mem.Description = omem.Description
            mem.Radiator = CType(omem.Radiator.Clone(tSys, Nothing, dcs, grps), compZoneHeating)
            mem.Damper = CType(omem.Damper.Clone(tSys, Nothing, dcs, grps), compDamper)
            mem.Zone.System = tSys
            mem.InitComponents()
        Next

        ' RegsObject is cloned only when present; otherwise the copy keeps its own value.
        If RegsObject Is Nothing = False Then tSys.RegsObject = RegsObject.Clone

        Return tSys

    End Function

#End Region

    ''' <summary>
    ''' Copies supply and extract fan SFP and heat gain, and the exchanger efficiencies, into the
    ''' shared store and flags each group as set. On any exception it falls back to the base
    ''' version, and values written before the failure stay in the store.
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
            ' Error on the update
            MyBase.UpdatePropertyTransferStore()
        End Try

    End Sub

    ''' <summary>
    ''' Reverses UpdatePropertyTransferStore. Each group is applied only when its flag is set, so
    ''' unflagged values keep their current settings. Any exception hands over to the base version.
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
            ' Error on the apply
            MyBase.ApplyPropertyTransferStore()
        End Try
    End Sub

    ''' <summary>
    ''' One routine both reads and writes, depending on node.Type. The pre-heat coil is created
    ''' first so Components includes it before base serialisation. After a read, the fields hold
    ''' newly read objects, so InitComponents rebuilds Components and reattaches the coil parents.
    ''' </summary>
    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        If PreHeatCoilField Is Nothing Then
            PreHeatCoilField = New compPreHeat
            InitComponents()
        End If
        MyBase.Serialise(node)
        node.Serialise(Of compExchanger)("Exchanger", ExchangerField)
        node.Serialise(Of compFan)("FreshAirFan", FreshAirFanField)
        node.Serialise(Of compFan)("ExtractFan", ExtractFanField)
        node.Serialise(Of compOptimiser)("Optimiser", OptimiserField)
        node.Serialise(Of compHeatCoil)("HeatingCoil", HeatingCoilField)
        node.Serialise(Of compCoolCoil)("CoolingCoil", CoolingCoilField)
        node.Serialise(Of compPreHeat)("PreHeatCoil", PreHeatCoilField)
        If node.Type = XmlWrapper.WRType.Read Then
            InitComponents()
        End If
    End Sub

End Class
