''' <summary>
''' Models one zone's share of a recirculating mechanical ventilation system. Each member owns its
''' own zone heating and damper components. The preheat coil, fans, exchanger, optimiser and heating
''' coil are read from and written to the parent system, so all members under one parent share them.
''' The constructor sets the parent and then builds and lists the owned components, applying fixed
''' defaults in one launch client when the parent has a single zone. Serialise saves or loads the
''' owned components and the zone reference, and rebuilds the component list after loading.
''' </summary>
Public Class sysMechVentRecircMember
    Inherits HVACSystemMember

    ''' <summary>
    ''' The owned components are held here rather than on the parent, and InitComponents places them
    ''' in Components.
    ''' </summary>
    Private ZoneHeatingField As compZoneHeating = Nothing
    Private DamperField As compDamper = Nothing
    Private ZoneField As Zone = Nothing
    Dim rm As Resources.ResourceManager = My.Resources.ResourceManager

    ''' <summary>
    ''' Sets no parent and creates no components, so the parent-backed properties need ParentField
    ''' assigned before use.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByVal parent As sysMechVentRecirc)
        MyBase.new()
        ' The parent must be set before Init, because Init reads Parent.Zones.
        Me.ParentField = parent
        Init()
    End Sub

    Private ReadOnly Property MySystem() As sysMechVentRecirc
        Get
            ' CType throws InvalidCastException if the parent is another system type.
            Return CType(ParentField, sysMechVentRecirc)
        End Get
    End Property

    Private Sub Init()
        ' Both components must exist before InitComponents adds them to the list.
        ZoneHeatingField = New compZoneHeating(Me)
        DamperField = New compDamper()
        ZoneHeatingField.Name = rm.GetString("LBL_ZoneHeating")

        InitComponents()


        ' The defaults apply only in this launch client and only when the parent has exactly one
        ' zone. With two or more zones, the member keeps its base settings.
        If LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then         'BR Version
            If (Parent.Zones.Count = 1) Then
                InitBRUKL()
            End If
        End If

    End Sub

    Public Overrides Sub InitBRUKL()
        With Me
            .HVACType.Type = TPDx.hvacType.Chuad
            .PumpConfigType.Type = enumPumpConfig.VSPMultipleSensorsInSystem
            .DemandControlType.Type = TPDx.DemandControlType.None
            .CoolingConfigType.Type = hvacTypeCooling.VCccac
            .DHWConfigType.Type = hvacTypeDHW.DFng
            .HeatingConfigType.Type = hvacTypeHeating.BNBNG
            .HeatSourceConfigType.Type = hvacHeatSource.LTHWb
            .FanType.Type = hvacTypeFan.NBaocs
        End With
    End Sub

    Public Overrides Sub InitComponents()
        ' Clearing first lets this run again, for example after Serialise reads, without adding
        ' the components twice.
        Components.Clear()
        Components.Add(ZoneHeatingField)
        Components.Add(DamperField)
        MyBase.InitComponents()
    End Sub

    Public Overrides Sub InitSpecial(ByVal type As tpdxEnums.InitType)

    End Sub

    <OurCategory("LBL_Components"), OurDisplayName("LBL_Zone")> Public Overrides Property Zone() As Zone
        Get
            Return ZoneField
        End Get
        Set(ByVal value As Zone)
            ZoneField = value
        End Set
    End Property

    ''' <summary>
    ''' The property reads and writes the parent's coil, so assigning it through one member changes
    ''' it for every member under the same parent.
    ''' </summary>
    <OurCategory("LBL_Components"), OurDisplayName("LBL_PreHeatCoil")> Public Property PreHeatCoil() As compPreHeat
        Get
            Return MySystem.PreHeatCoil
        End Get
        Set(ByVal value As compPreHeat)
            MySystem.PreHeatCoil = value
        End Set
    End Property

    <OurCategory("LBL_Components"), OurDisplayName("LBL_Damper")> Public Property Damper() As compDamper
        Get
            Return DamperField
        End Get
        Set(ByVal value As compDamper)
            DamperField = value
        End Set
    End Property

    <OurCategory("LBL_Components"), OurDisplayName("LBL_ZoneHeating")> Public Property ZoneHeating() As compZoneHeating
        Get
            Return ZoneHeatingField
        End Get
        Set(ByVal value As compZoneHeating)
            ZoneHeatingField = value
        End Set
    End Property

    <OurCategory("LBL_Components"), OurDisplayName("LBL_ExtractFan")> Public Property ExtractFan() As compFan
        Get
            Return MySystem.ExtractFan
        End Get
        Set(ByVal value As compFan)
            MySystem.ExtractFan = value
        End Set
    End Property

    <OurCategory("LBL_Components"), OurDisplayName("LBL_FreshAirFan")> Public Property FreshAirFan() As compFan
        Get
            Return MySystem.FreshAirFan
        End Get
        Set(ByVal value As compFan)
            MySystem.FreshAirFan = value
        End Set
    End Property

    <OurCategory("LBL_Components"), OurDisplayName("LBL_Exchanger")> Public Property Exchanger() As compExchanger
        Get
            Return MySystem.Exchanger
        End Get
        Set(ByVal value As compExchanger)
            MySystem.Exchanger = value
        End Set
    End Property


    <OurCategory("LBL_Components"), OurDisplayName("LBL_MixingBox")> Public Property Optimiser() As compOptimiser
        Get
            Return MySystem.Optimiser
        End Get
        Set(ByVal value As compOptimiser)
            MySystem.Optimiser = value
        End Set
    End Property

    <OurCategory("LBL_Components"), OurDisplayName("LBL_HeatingCoil")> Public Property HeatingCoil() As compHeatCoil
        Get
            Return MySystem.HeatingCoil
        End Get
        Set(ByVal value As compHeatCoil)
            MySystem.HeatingCoil = value
        End Set
    End Property


    Public Overrides Sub ApplyOccupancySchedule(ByVal sched As TPD.PlantSchedule)
        ' Outside the BR client this removes the zone heating schedule, and the given schedule is
        ' not applied.
        If LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then          'not used in BR
            ZoneHeating.TPDObject.RemoveSchedule()
        End If
    End Sub

    ''' <summary>
    ''' SetZone is the callback that SerialiseIndex uses to assign the zone it resolves when
    ''' reading.
    ''' </summary>
    Public Sub SetZone(ByVal y As Zone)
        ZoneField = y
    End Sub

    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        MyBase.Serialise(node)
        node.Serialise("ZoneHeating", ZoneHeatingField)

        node.Serialise("Damper", DamperField)

        ' The zone is stored as its position in TheProject.Zones, not as an object.
        node.SerialiseIndex(Of Zone)("Zone", TheProject.Zones, ZoneField, AddressOf SetZone)

        ' Reading may replace the component objects, so the list is rebuilt to refer to the loaded
        ' ones.
        If node.Type = XmlWrapper.WRType.Read Then
            InitComponents()
        End If
    End Sub

End Class
