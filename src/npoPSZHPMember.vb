''' <summary>
''' Represents one member of a packaged HVAC system built from a set of components: a heat
''' exchanger, fresh-air and extract fans, cooling and heating coils, a pre-heat coil and an
''' optimiser mixing box, plus a zone reference. The constructors that take a flag run Init, which
''' creates and names the components and then calls InitComponents to rebuild the shared Components
''' list in a fixed order. Serialise writes or reads each component under a fixed element name and
''' stores the zone as a reference into the project's zone list, then rebuilds the component list
''' after a read. ApplyOccupancySchedule passes the occupancy schedule to the optimiser only when it
''' acts as an optimiser.
''' </summary>
Public Class npoPSZHPMember
    Inherits HVACSystemMember

#Region "Constructors"

    ''' <summary>
    ''' Leaves every component field Nothing; only a later Serialise read fills them in and rebuilds
    ''' Components.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Builds the components but does not assign ParentField.
    ''' </summary>
    Public Sub New(ByVal bNotional As Boolean)
        Init(bNotional)
    End Sub

    ''' <summary>
    ''' The parent is assigned before Init builds the components.
    ''' </summary>
    Public Sub New(ByVal parent As npoPSZHP, Optional ByVal bNotional As Boolean = False)
        MyBase.New()
        ParentField = parent
        Init(bNotional)
    End Sub

#End Region

#Region " - - - - - - - - - - PROPERTIES - - - - - - - - - - "

    Private ReadOnly Property MyParent() As npoPSZHP
        Get
            ' CType throws if Parent holds an object of another type; a Nothing parent gives
            ' Nothing.
            Return CType(Parent, npoPSZHP)
        End Get
    End Property
#Region " -Components- "

    ''' <summary>
    ''' Creates every component except the pre-heat coil, which the PreHeatCoil getter creates on
    ''' demand. InitComponents must run last because it reads the fields set here.
    ''' </summary>
    Private Sub Init(ByVal bNotional As Boolean)
        ExchangerField = New compExchanger
        FreshAirFanField = New compFan(Me, False, True, True)
        ExtractFanField = New compFan(Me, False, True, True)
        CoolingCoilField = New compCoolCoil(Me)
        HeatingCoilField = New compHeatCoil(Me)
        OptimiserField = New compOptimiser()

        ' Display names come from the resource strings, so they follow the current UI culture.
        ExchangerField.Name = rm.GetString("LBL_Exchanger")
        FreshAirFanField.Name = rm.GetString("LBL_FreshAirFan")
        ExtractFanField.Name = rm.GetString("LBL_ExtractFan")
        CoolingCoilField.Name = rm.GetString("LBL_DXCoolingCoil")
        HeatingCoilField.Name = rm.GetString("LBL_DXHeatingCoil")
        OptimiserField.Name = rm.GetString("LBL_MixingBox")


        ' Both fans are set to the Sized fan type.
        FreshAirFanField.FanType = tpdxEnums.FanType.Sized
        ExtractFanField.FanType = tpdxEnums.FanType.Sized
        InitComponents()
    End Sub

    ''' <summary>
    ''' Forwards the init type to six components; the pre-heat coil is not included.
    ''' </summary>
    Public Overrides Sub InitSpecial(ByVal type As tpdxEnums.InitType)
        Exchanger.InitSpecial(type)
        FreshAirFan.InitSpecial(type)
        ExtractFan.InitSpecial(type)
        CoolingCoil.InitSpecial(type)
        HeatingCoil.InitSpecial(type)
        Optimiser.InitSpecial(type)
    End Sub

    Public Overrides Sub InitComponents()
        ' Clearing first keeps repeated calls from Init and Serialise from adding duplicate
        ' entries.
        Components.Clear()

        Components.Add(ExchangerField)
        Components.Add(FreshAirFanField)
        Components.Add(ExtractFanField)
        Components.Add(CoolingCoilField)
        Components.Add(HeatingCoilField)
        ' Goes through the property, so a missing pre-heat coil is created here and the list
        ' always holds one.
        Components.Add(PreHeatCoil)
        Components.Add(Optimiser)

        ' These flags are set again on every rebuild, so they also hold for coil objects replaced
        ' by a read.
        CoolingCoilField.HasSetpoint = True
        HeatingCoilField.HasSetpoint = True

        ' The base call runs only after the list is complete.
        MyBase.InitComponents()
    End Sub

    Private ExchangerField As compExchanger = Nothing
    Private FreshAirFanField As compFan = Nothing
    Private ExtractFanField As compFan = Nothing
    Private CoolingCoilField As compCoolCoil = Nothing
    Private HeatingCoilField As compHeatCoil = Nothing
    Private PreHeatCoilField As compPreHeat = Nothing
    Private OptimiserField As compOptimiser = Nothing
    Private ZoneField As Zone = Nothing
    Private rm As System.Resources.ResourceManager = My.Resources.ResourceManager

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
            ' Lazy creation means this getter never returns Nothing.
            If PreHeatCoilField Is Nothing Then PreHeatCoilField = New compPreHeat
            Return PreHeatCoilField
        End Get
        Set(ByVal value As compPreHeat)
            PreHeatCoilField = value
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

    <OurCategory("LBL_Components"), OurDisplayName("LBL_DXHeatingCoil")> _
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
#End Region

#End Region

#Region " - - - - - - - - - - LIFE CYCLE - - - - - - - - - - "

    Public Overrides Sub ApplyOccupancySchedule(ByVal sched As TPD.PlantSchedule)
        ' Only the Optimiser behaviour keeps a schedule; every other mixing box type has its
        ' schedule removed.
        If Optimiser.Behaviour = tpdxEnums.MixingBoxType.Optimiser Then
            Optimiser.TPDObject.SetSchedule(sched)
        Else
            Optimiser.TPDObject.RemoveSchedule()
        End If
        ' The schedule mode is set to constant fresh-air quantity on both branches.
        Optimiser.TPDObject.ScheduleMode = TPD.tpdOptimiserScheduleMode.ConstantFreshAirQuantity
    End Sub

#End Region

#Region " - - - - - - - - - - SPECIAL - - - - - - - - - - "
    ''' <summary>
    ''' Sets the field directly rather than through the overridable Zone property; Serialise passes
    ''' it as the callback for the zone reference.
    ''' </summary>
    Public Sub SetZone(ByVal y As Zone)
        ZoneField = y
    End Sub

#End Region

#Region " - - - - - - - - - - COMPONENTS - - - - - - - - - - "


#End Region

#Region " ------------ SERIALISATION ------------ "

    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        ' When writing, a missing pre-heat coil is created and the list rebuilt, so a PreHeatCoil
        ' element is always written.
        If PreHeatCoilField Is Nothing AndAlso node.Type = XmlWrapper.WRType.Write Then
            PreHeatCoilField = New compPreHeat
            InitComponents()
        End If
        MyBase.Serialise(node)
        node.Serialise(Of compExchanger)("Exchanger", ExchangerField)
        node.Serialise(Of compFan)("FreshAirFan", FreshAirFanField)
        node.Serialise(Of compFan)("ExtractFan", ExtractFanField)
        node.Serialise(Of compCoolCoil)("CoolingCoil", CoolingCoilField)
        node.Serialise(Of compHeatCoil)("HeatingCoil", HeatingCoilField)
        node.Serialise(Of compPreHeat)("PreHeatCoil", PreHeatCoilField)
        node.Serialise(Of compOptimiser)("Optimiser", OptimiserField)

        ' The zone is stored as a reference into the project's zone list, and SetZone is passed so
        ' the matched zone can be assigned.
        node.SerialiseIndex(Of Zone)("Zone", tpdxGlobals.TheProject.Zones, ZoneField, AddressOf SetZone)
        ' After a read, rebuilding swaps the objects created by the constructor in Components for
        ' the ones just read and sets the coil setpoint flags on them.
        If node.Type = XmlWrapper.WRType.Read Then
            'For Legacy
            InitComponents()
        End If
    End Sub

#End Region

End Class
