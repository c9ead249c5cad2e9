''' <summary>
''' Holds the components one zone needs inside an npoPTHP system: a heat exchanger, fresh-air and
''' extract fans, cooling and heating coils, a pre-heat coil, an optimiser and the zone it serves.
''' The constructors that take bNotional build and label the components through Init. Init then
''' calls InitComponents, which loads them into the inherited Components list in a fixed order.
''' Serialise saves or loads each component under a fixed name and stores the zone as an index into
''' the project's zones. After a read it rebuilds the component list. ApplyOccupancySchedule passes
''' the occupancy schedule to the optimiser's underlying object.
''' </summary>
Public Class npoPTHPMember
    Inherits HVACSystemMember

    ''' <summary>
    ''' All backing fields start as Nothing, and the parameterless constructor leaves them that way.
    ''' </summary>
    Private ExchangerField As compExchanger = Nothing
    Private FreshAirFanField As compFan = Nothing
    Private ExtractFanField As compFan = Nothing
    Private CoolingCoilField As compCoolCoil = Nothing
    Private HeatingCoilField As compHeatCoil = Nothing
    ''' <summary>
    ''' Init never creates the pre-heat coil. The PreHeatCoil getter creates it, and so does
    ''' Serialise when writing.
    ''' </summary>
    Private PreHeatCoilField As compPreHeat = Nothing
    Private OptimiserField As compOptimiser = Nothing
    Private ZoneField As Zone = Nothing

    ''' <summary>
    ''' Supplies the localised display names given to the components in Init.
    ''' </summary>
    Private rm As Resources.ResourceManager = My.Resources.ResourceManager

    Public Sub New()
    End Sub
    Public Sub New(bNotional As Boolean)
        Init(bNotional)
    End Sub
    ''' <summary>
    ''' The parent is stored before Init runs, so MyParent is already valid while the components are
    ''' built.
    ''' </summary>
    Public Sub New(parentSystem As npoPTHP, Optional bNotional As Boolean = False)
        ParentField = parentSystem
        Init(bNotional)
    End Sub

    ''' <summary>
    ''' Converts the inherited Parent to npoPTHP implicitly.
    ''' </summary>
    Private ReadOnly Property MyParent As npoPTHP
        Get
            Return Me.Parent
        End Get
    End Property

    ''' <summary>
    ''' Builds every component except the pre-heat coil, names each from resources and makes both
    ''' fans sized. It only registers them through InitComponents once they all exist.
    ''' </summary>
    Private Sub Init(bNotional As Boolean)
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
        HeatingCoilField.Name = rm.GetString("LBL_DXHeatingCoil")
        OptimiserField.Name = rm.GetString("LBL_MixingBox")


        FreshAirFanField.FanType = tpdxEnums.FanType.Sized
        ExtractFanField.FanType = tpdxEnums.FanType.Sized

        InitComponents()
    End Sub
    ''' <summary>
    ''' Forwards the init type to every component except the pre-heat coil. Reading Optimiser here
    ''' also resets its HighLimitShutoff.
    ''' </summary>
    Public Overrides Sub InitSpecial(type As tpdxEnums.InitType)
        Me.Exchanger.InitSpecial(type)
        Me.FreshAirFan.InitSpecial(type)
        Me.ExtractFan.InitSpecial(type)
        Me.CoolingCoil.InitSpecial(type)
        Me.HeatingCoil.InitSpecial(type)
        Me.Optimiser.InitSpecial(type)
    End Sub

    ''' <summary>
    ''' Components is cleared first, so repeated calls never add duplicates. PreHeatCoil and
    ''' Optimiser are read through their getters. As a result a missing pre-heat coil gets created
    ''' and the optimiser's HighLimitShutoff becomes -1000.
    ''' </summary>
    Public Overrides Sub InitComponents()
        Components.Clear()
        Components.Add(ExchangerField)
        Components.Add(FreshAirFanField)
        Components.Add(ExtractFanField)
        Components.Add(CoolingCoilField)
        Components.Add(HeatingCoilField)
        Components.Add(PreHeatCoil)
        Components.Add(Optimiser)
        CoolingCoilField.HasSetpoint = True
        HeatingCoilField.HasSetpoint = True
        ' Runs after both coils are flagged as having setpoints.
        MyBase.InitComponents()

    End Sub

    <OurDisplayName("LBL_ExtractFan")>
    <OurCategory("LBL_Components")>
    Public Property ExtractFan As compFan
        Get
            Return ExtractFanField
        End Get
        Set(value As compFan)
            ExtractFanField = value
        End Set
    End Property
    <OurCategory("LBL_Components")>
    <OurDisplayName("LBL_FreshAirFan")>
    Public Property FreshAirFan As compFan
        Get
            Return FreshAirFanField
        End Get
        Set(value As compFan)
            FreshAirFanField = value
        End Set
    End Property
    <OurDisplayName("LBL_PreHeatCoil")>
    <OurCategory("LBL_Components")>
    Public Property PreHeatCoil As compPreHeat
        Get
            ' Created lazily on first read, so callers never receive Nothing.
            If PreHeatCoilField Is Nothing Then PreHeatCoilField = New compPreHeat
            Return PreHeatCoilField
        End Get
        Set(value As compPreHeat)
            PreHeatCoilField = value
        End Set
    End Property
    <OurCategory("LBL_Components")>
    <OurDisplayName("LBL_Exchanger")>
    Public Property Exchanger As compExchanger
        Get
            Return ExchangerField
        End Get
        Set(value As compExchanger)
            ExchangerField = value
        End Set
    End Property

    <OurDisplayName("LBL_DXHeatingCoil")>
    <OurCategory("LBL_Components")>
    Public Property HeatingCoil As compHeatCoil
        Get
            Return HeatingCoilField
        End Get
        Set(value As compHeatCoil)
            HeatingCoilField = value
        End Set
    End Property

    <OurDisplayName("LBL_DXCoolingCoil")>
    <OurCategory("LBL_Components")>
    Public Property CoolingCoil As compCoolCoil
        Get
            Return CoolingCoilField
        End Get
        Set(value As compCoolCoil)
            CoolingCoilField = value
        End Set
    End Property


    <OurDisplayName("LBL_MixingBox")>
    <OurCategory("LBL_Components")>
    Public Property Optimiser As compOptimiser
        Get
            ' Every read forces HighLimitShutoff back to -1000, so any value assigned to the
            ' returned object is overwritten on the next read.
            OptimiserField.HighLimitShutoff = -1000
            Return OptimiserField
        End Get
        Set(value As compOptimiser)
            OptimiserField = value
        End Set
    End Property

    <OurCategory("LBL_Components")>
    <OurDisplayName("LBL_Zone")>
    Public Overrides Property Zone As Zone
        Get
            Return ZoneField
        End Get
        Set(value As Zone)
            ZoneField = value
        End Set
    End Property


    ''' <summary>
    ''' An optimiser whose behaviour is Optimiser takes the schedule. Any other behaviour has its
    ''' schedule removed. In both cases the schedule mode is then set to value 2.
    ''' </summary>
    Public Overrides Sub ApplyOccupancySchedule(sched As TPD.PlantSchedule)

        If Optimiser.Behaviour = tpdxEnums.MixingBoxType.Optimiser Then
            Optimiser.TPDObject.SetSchedule(sched)
        Else
            Optimiser.TPDObject.RemoveSchedule()
        End If

        Optimiser.TPDObject.ScheduleMode = CType(2, TPD.tpdOptimiserScheduleMode)
    End Sub

    ''' <summary>
    ''' Passed to SerialiseIndex as the callback that assigns the zone resolved from its stored
    ''' index.
    ''' </summary>
    Public Sub SetZone(y As Zone)
        ZoneField = y
    End Sub
    ''' <summary>
    ''' When writing, a missing pre-heat coil is created and the list rebuilt first, so every saved
    ''' member has a PreHeatCoil entry. The base data goes first, then the components under fixed
    ''' names.
    ''' </summary>
    Public Overrides Sub Serialise(node As XmlWrapper)
        If PreHeatCoilField Is Nothing AndAlso node.Type = XmlWrapper.WRType.Write Then
            PreHeatCoilField = New compPreHeat
            InitComponents()
        End If
        MyBase.Serialise(node)

        node.Serialise("Exchanger", ExchangerField)
        node.Serialise("FreshAirFan", FreshAirFanField)
        node.Serialise("ExtractFan", ExtractFanField)
        node.Serialise("CoolingCoil", CoolingCoilField)
        node.Serialise("HeatingCoil", HeatingCoilField)
        node.Serialise("PreHeatCoil", PreHeatCoilField)
        node.Serialise("Optimiser", OptimiserField)
        ' The zone is stored as its position in the project's zone list, not as a copy.
        node.SerialiseIndex(Of Zone)("Zone", TPDx.tpdxGlobals.TheProject.Zones, ZoneField, AddressOf Me.SetZone)
        ' After a read the fields hold the loaded objects, so the component list is rebuilt from
        ' them.
        If node.Type = XmlWrapper.WRType.Read Then
            Me.InitComponents()
        End If
    End Sub
End Class
