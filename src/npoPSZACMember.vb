''' <summary>
''' Models a packaged single-zone air-conditioning member as a fixed set of plant components:
''' exchanger, fresh-air and extract fans, DX cooling coil, furnace heating coil, pre-heat coil and
''' mixing-box optimiser. Init creates and names these components, and InitComponents places them in
''' the base class's Components list. Setup calls such as InitSpecial and ApplyOccupancySchedule
''' work on the component fields directly. Serialise saves or loads each component under its own
''' key. On read it rebuilds Components so that the list holds the loaded objects and not the ones
''' made at construction.
''' </summary>
Public Class npoPSZACMember
    Inherits TPDx.HVACSystemMember

    ''' <summary>
    ''' Creates no components, so every component field stays Nothing until something sets it.
    ''' </summary>
    Public Sub New()
        MyBase.New
    End Sub
    Public Sub New(ByVal bNotional As Boolean)
        MyBase.New
        Init(bNotional)
    End Sub

    ''' <summary>
    ''' The parent is stored before Init runs, so the components built in Init can already reach it
    ''' through this member.
    ''' </summary>
    Public Sub New(ByVal parent As npoPSZAC, Optional bNotional As Boolean = False)
        MyBase.New
        Me.ParentField = parent
        Init(bNotional)
    End Sub

    Private ReadOnly Property MyParent As npoPSZAC
        Get
            ' CType throws if the stored parent is not an npoPSZAC.
            Return CType(Parent, npoPSZAC)
        End Get
    End Property


    Private ExchangerField As compExchanger = Nothing
    Private FreshAirFanField As compFan = Nothing
    Private ExtractFanField As compFan = Nothing
    Private CoolingCoilField As compCoolCoil = Nothing
    Private HeatingCoilField As compHeatCoil = Nothing
    Private PreHeatCoilField As compPreHeat = Nothing
    Private OptimiserField As compOptimiser = Nothing
    Private ZoneField As Zone = Nothing

    Dim rm As System.Resources.ResourceManager = My.Resources.ResourceManager

    ''' <summary>
    ''' The pre-heat coil is not created here. It is made on first read of PreHeatCoil, which
    ''' InitComponents does.
    ''' </summary>
    Private Sub Init(ByVal bNotional As Boolean)
        ExchangerField = New compExchanger
        FreshAirFanField = New compFan(Me, False, True, True)
        ExtractFanField = New compFan(Me, False, True, True)
        CoolingCoilField = New compCoolCoil(Me)
        HeatingCoilField = New compHeatCoil(Me)
        OptimiserField = New compOptimiser

        ExchangerField.Name = rm.GetString("LBL_Exchanger")
        FreshAirFanField.Name = rm.GetString("LBL_FreshAirFan")
        ExtractFanField.Name = rm.GetString("LBL_ExtractFan")
        CoolingCoilField.Name = rm.GetString("LBL_DXCoolingCoil")
        HeatingCoilField.Name = rm.GetString("LBL_Furnace")
        OptimiserField.Name = rm.GetString("LBL_MixingBox")

        ' Both fans are set to the Sized type after being built with the same constructor flags.
        FreshAirFanField.FanType = tpdxEnums.FanType.Sized
        ExtractFanField.FanType = tpdxEnums.FanType.Sized


        InitComponents()
    End Sub

    Public Overrides Sub InitComponents()
        ' Clearing first lets this run again after a component is replaced or loaded without
        ' adding duplicates.
        Components.Clear()

        Components.Add(ExchangerField)
        Components.Add(FreshAirFanField)
        Components.Add(ExtractFanField)
        Components.Add(CoolingCoilField)
        Components.Add(HeatingCoilField)
        ' Reading the property rather than the field creates the pre-heat coil if it is still
        ' Nothing, so the list never holds Nothing for it.
        Components.Add(PREHEATCOIL)
        Components.Add(OPTIMISER)


        ' The setpoint flags are set before the base call, so the base sees both coils as
        ' setpoint-controlled.
        CoolingCoilField.HasSetpoint = True
        HeatingCoilField.HasSetpoint = True

        MyBase.InitComponents()
    End Sub

    ''' <summary>
    ''' Passes the init type to six components. The pre-heat coil is not included.
    ''' </summary>
    Public Overrides Sub InitSpecial(ByVal type As tpdxEnums.InitType)

        Exchanger.InitSpecial(type)
        FreshAirFan.InitSpecial(type)
        ExtractFan.InitSpecial(type)
        CoolingCoil.InitSpecial(type)
        HeatingCoil.InitSpecial(type)
        Optimiser.InitSpecial(type)
    End Sub

    <OurCategory("LBL_Components"), OurDisplayName("LBL_ExtractFan")> _
    Public Property ExtractFan() As compFan
        Get
            Return ExtractFanField
        End Get
        Set(ByVal value As compFan)
            ExtractFanField = value
        End Set
    End Property
    <OurCategory("LBL_Components"), OurDisplayName("LBL_FreshAirFan")> _
    Public Property FreshAirFan() As compFan
        Get
            Return FreshAirFanField
        End Get
        Set(ByVal value As compFan)
            FreshAirFanField = value
        End Set
    End Property

    <OurCategory("LBL_Components"), OurDisplayName("LBL_PreHeatCoil")> _
    Public Property PreHeatCoil() As compPreHeat
        Get
            ' Lazy creation means the getter never returns Nothing. A coil made this way gets no
            ' name and is not given this member as its owner.
            If PreHeatCoilField Is Nothing Then
                PreHeatCoilField = New compPreHeat
            End If
            Return PreHeatCoilField
        End Get
        Set(ByVal value As compPreHeat)
            PreHeatCoilField = Value
        End Set
    End Property
    <OurCategory("LBL_Components"), OurDisplayName("LBL_Exchanger")> _
    Public Property Exchanger() As compExchanger
        Get
            Return ExchangerField
        End Get
        Set(ByVal value As compExchanger)
            ExchangerField = value
        End Set
    End Property

    <OurCategory("LBL_Components"), OurDisplayName("LBL_Furnace")> _
       Public Property HeatingCoil() As compHeatCoil
        Get
            Return HeatingCoilField
        End Get
        Set(ByVal value As compHeatCoil)
            HeatingCoilField = value
        End Set
    End Property

    <OurCategory("LBL_Components"), OurDisplayName("LBL_DXCoolingCoil")> _
    Public Property CoolingCoil() As compCoolCoil
        Get
            Return CoolingCoilField
        End Get
        Set(ByVal value As compCoolCoil)
            CoolingCoilField = value
        End Set
    End Property
    <OurCategory("LBL_Components"), OurDisplayName("LBL_MixingBox")> _
    Public Property Optimiser() As compOptimiser
        Get
            Return OptimiserField
        End Get
        Set(ByVal value As compOptimiser)
            OptimiserField = value
        End Set
    End Property
    <OurCategory("LBL_Components"), OurDisplayName("LBL_Zone")> _
    Public Overrides Property Zone() As Zone
        Get
            Return ZoneField
        End Get
        Set(ByVal value As Zone)
            ZoneField = value
        End Set
    End Property

    ''' <summary>
    ''' The plant schedule is attached only when the mixing box is set to act as an optimiser. In
    ''' every other mode any schedule is removed. The macro schedule mode is set in both cases.
    ''' </summary>
    Public Overrides Sub ApplyOccupancySchedule(ByVal sched As TPD.PlantSchedule)
        If Optimiser.Behaviour = tpdxEnums.MixingBoxType.Optimiser Then
            Optimiser.TPDObject.SetSchedule(sched)
        Else
            Optimiser.TPDObject.RemoveSchedule()
        End If
        Optimiser.TPDObject.ScheduleMode = TPD.tpdOptimiserScheduleMode.tpdOptScheduleMacro
    End Sub

    ''' <summary>
    ''' Used as the callback for SerialiseIndex, which sets the zone while reading.
    ''' </summary>
    Public Sub SetZone(ByVal z As Zone)
        Me.ZoneField = z
    End Sub

    Public Overrides Sub Serialise(node As XmlWrapper)
        ' The pre-heat coil is made before saving so it is in Components when the base class runs
        ' and always has a value to save.
        If Me.PreHeatCoilField Is Nothing AndAlso node.Type = XmlWrapper.WRType.Write Then
            PreHeatCoilField = New compPreHeat
            InitComponents()
        End If
        ' The base class runs first, so its Components handling sees the pre-heat coil created
        ' above.
        MyBase.Serialise(node)

        node.Serialise(Of compExchanger)("Exchanger", ExchangerField)
        node.Serialise(Of compFan)("FreshAirFan", FreshAirFanField)
        node.Serialise(Of compFan)("ExtractFan", ExtractFanField)
        node.Serialise(Of compCoolCoil)("CoolingCoil", CoolingCoilField)
        node.Serialise(Of compHeatCoil)("HeatingCoil", HeatingCoilField)
        node.Serialise(Of compPreHeat)("PreHeatCoil", PreHeatCoilField)
        node.Serialise(Of compOptimiser)("Optimiser", OptimiserField)
        ' Stores the zone as a position in the project's zone list rather than as a full object.
        ' The project's zones must therefore already be loaded before this member is read.
        node.SerialiseIndex(Of Zone)("Zone", tpdxGlobals.TheProject.Zones, ZoneField, New Action(Of Zone)(AddressOf SetZone))

        ' Deserialising replaces the field objects, so Components is rebuilt to point at the
        ' loaded instances.
        If node.Type = XmlWrapper.WRType.Read Then
            InitComponents()
        End If
    End Sub
End Class
