''' <summary>
''' Models one member of a fan-coil group, which owns a terminal damper, a terminal heating coil, a
''' terminal cooling coil and a terminal fan. The pre-heat coil, extract fan, fresh-air fan,
''' exchanger and main heating and cooling coils belong to the parent group and are reached through
''' MySystem. Constructing with a parent runs Init, which creates and sets up the owned components
''' and then registers them through InitComponents. Serialise writes or reads the owned components
''' and the zone. After a read it rebuilds the component list so the list holds the deserialised
''' objects.
''' </summary>
Public Class sysFancoilGrpMember
    Inherits HVACSystemMember

    'Components now referenced by system, but still serialised here for backwards compatibility

    Dim DamperField As compDamper = Nothing
    Dim HeatingCoilField As compHeatCoil = Nothing
    Dim CoolingCoilField As compCoolCoil = Nothing
    Dim TerminalFanField As compFan = Nothing

    Dim ZoneField As Zone = Nothing

    Dim rm As Resources.ResourceManager = My.Resources.ResourceManager
    ''' <summary>
    ''' Sets no parent and creates no components, so the owned fields stay Nothing and the
    ''' properties that forward to MySystem have no group to use.
    ''' </summary>
    Public Sub New()
    End Sub
    Public Sub New(ByVal parent As sysFancoilGrp)
        MyBase.New()
        ' The parent must be assigned before Init, because Init reads Parent.Zones to decide
        ' whether to apply the BRUKL defaults.
        ParentField = parent
        Init()
    End Sub

    Private ReadOnly Property MySystem As sysFancoilGrp
        Get
            Return ParentField
        End Get
    End Property
    Private Sub Init()
        DamperField = New compDamper

        HeatingCoilField = New compHeatCoil(Me)

        CoolingCoilField = New compCoolCoil(Me)

        ' Sets the terminal fan's default SFP to 0.6, gives it a localised name and marks it as
        ' sized; FanType is set through TerminalFan, which returns this same object.
        TerminalFanField = New compFan(Me, False, True, False)
        TerminalFanField.SFP = 0.6
        TerminalFanField.Name = rm.GetString("LBL_TerminalFan")
        TerminalFan.FanType = tpdxEnums.FanType.Sized

        HeatingCoilField.HasSetpoint = True
        CoolingCoilField.HasSetpoint = True

        ' Must run after all four owned components exist, otherwise Components would receive
        ' Nothing entries.
        InitComponents()

        ' The BRUKL defaults apply only under the UKBRStudio client and only when the parent group
        ' has exactly one zone.
        If LaunchClient = LaunchClientType.UKBRStudio AndAlso Parent.Zones.Count = 1 Then
            InitBRUKL()
        End If
    End Sub

    Public Overrides Sub InitBRUKL() ' FCS 
        HVACType.Type = Global.TPDx.hvacType.Fcs
        PumpConfigType.Type = enumPumpConfig.VSPMultipleSensorsInSystem
        DemandControlType.Type = TPDx.DemandControlType.None
        CoolingConfigType.Type = hvacTypeCooling.Pacsdt
        DHWConfigType.Type = hvacTypeDHW.DFng
        HeatingConfigType.Type = hvacTypeHeating.BNBNG
        HeatSourceConfigType.Type = hvacHeatSource.LTHWb
        FanType.Type = hvacTypeFan.NBcmvihchr
    End Sub

    Public Overrides Sub InitComponents()

        ' Clearing first lets this run more than once (from Init and again after a read) without
        ' adding the same components twice.
        Components.Clear()

        Components.Add(DamperField)
        Components.Add(HeatingCoilField)
        Components.Add(CoolingCoilField)
        Components.Add(TerminalFanField)

        ' The base version runs after the member's own components are in the list.
        MyBase.InitComponents()

    End Sub

    Public Overrides Sub InitSpecial(ByVal type As tpdxEnums.InitType)

        Select Case type

        End Select

    End Sub
    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_Zone")> _
    Public Overrides Property Zone() As Zone
        Get
            Return ZoneField
        End Get
        Set(ByVal value As Zone)
            ZoneField = value
        End Set
    End Property
    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_PreHeatCoil")> _
    Public Property PreHeatCoil() As compPreHeat
      
        Get
            ' Reads and writes go to the parent group, so setting this through one member changes
            ' it for every member that shares that parent.
            Return MySystem.PreHeatCoil
        End Get
        Set(ByVal value As compPreHeat)
            MySystem.PreHeatCoil = value
        End Set
    End Property

    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_Damper")> _
    Public Property Damper() As compDamper
        Get
            Return DamperField
        End Get
        Set(ByVal value As compDamper)
            DamperField = value
        End Set
    End Property
    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_ExtractFan")> _
    Public Property ExtractFan() As compFan
        Get
            Return MySystem.ExtractFan
        End Get
        Set(ByVal value As compFan)
            MySystem.ExtractFan = value
        End Set

    End Property
    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_FreshAirFan")> _
    Public Property FreshAirFan() As compFan
        Get
            Return MySystem.FreshAirFan
        End Get
        Set(ByVal value As compFan)
            MySystem.FreshAirFan = value
        End Set
    End Property
    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_TerminalFan")> _
    Public Property TerminalFan() As compFan
        Get 
            Return TerminalFanField
        End Get
        Set(ByVal value As compFan) 
            TerminalFanField = value
        End Set
    End Property

    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_Exchanger")> _
    Public Property Exchanger() As compExchanger
        Get
            Return MySystem.Exchanger
        End Get
        Set(ByVal value As compExchanger)
            MySystem.Exchanger = value
        End Set
    End Property

   
    ''' <summary>
    ''' This is the member's own terminal coil, separate from HeatingCoil, which forwards to the
    ''' group's main coil.
    ''' </summary>
    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_TerminalHeatingCoil")> _
    Public Property TermHeatingCoil() As compHeatCoil
      
        Get
            Return HeatingCoilField
        End Get
        Set(ByVal value As compHeatCoil)
          
            HeatingCoilField = value
        End Set
    End Property
    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_TerminalCoolingCoil")> _
    Public Property TermCoolingCoil() As compCoolCoil
        Get
            Return CoolingCoilField
        End Get
        Set(ByVal value As compCoolCoil)
            CoolingCoilField = value
        End Set
    End Property

    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_HeatingCoil")> _
    Public Property HeatingCoil() As compHeatCoil

        Get
            Return MySystem.HeatCoil
        End Get
        Set(ByVal value As compHeatCoil)
            MySystem.HeatCoil =  value
        End Set
    End Property
    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_CoolingCoil")> _
    Public Property CoolingCoil() As compCoolCoil
        Get
            Return MySystem.CoolCoil
        End Get
        Set(ByVal value As compCoolCoil)
             MySystem.CoolCoil = value
        End Set
    End Property

    Public Overrides Sub ApplyOccupancySchedule(ByVal sched As TPD.PlantSchedule)
        ' The schedule goes only to the terminal fan's TPD object, so TPDObject must exist before
        ' this is called.
        TerminalFan.TPDObject.SetSchedule(sched)

    End Sub

    ''' <summary>
    ''' Passed to SerialiseIndex as a callback, so a read can hand back the zone resolved from its
    ''' stored index.
    ''' </summary>
    Public Sub SetZone(ByVal y As Zone)
        ZoneField = y
    End Sub
    Public Overrides Sub Serialise(ByVal node As XmlWrapper)

        MyBase.Serialise(node)

        ' The string keys name the stored entries, so renaming one stops existing files from
        ' loading that component.
        node.Serialise(Of compDamper)("Damper", DamperField)


        node.Serialise(Of compHeatCoil)("HeatingCoil", HeatingCoilField)
        node.Serialise(Of compCoolCoil)("CoolingCoil", CoolingCoilField)
        node.Serialise(Of compFan)("TerminalFan", TerminalFanField)
       
        ' The zone is stored as its index in TheProject.Zones rather than as a full object.
        node.SerialiseIndex(Of Zone)("Zone", TheProject.Zones, ZoneField, AddressOf SetZone)

        If node.Type = XmlWrapper.WRType.Read Then
            ' A read replaces the component fields with new objects, so Components must be rebuilt
            ' to point at them.
            InitComponents()
        End If

    End Sub
End Class
