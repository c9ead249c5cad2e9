' Models one member of a packaged terminal air unit: a heat exchanger, fresh-air and extract fans,
' a DX cooling coil, a heating coil, a pre-heat coil and a mixing box. Init creates and names
' these parts, and InitComponents rebuilds the inherited Components list from the fields in a
' fixed order. Replacing a component field leaves that list stale until InitComponents runs again.
' Serialise reads or writes every part plus a zone reference, then rebuilds the list after a read.
Imports System.Resources

Public Partial Class npoPTACMember
    Inherits HVACSystemMember

    Private ExchangerField As compExchanger = Nothing
    Private FreshAirFanField As compFan = Nothing
    Private ExtractFanField As compFan = Nothing
    Private CoolingCoilField As compCoolCoil = Nothing
    Private HeatingCoilField As compHeatCoil = Nothing
    ''' <summary>
    ''' Init never creates this coil; it stays Nothing until the PreHeatCoil getter or a write in
    ''' Serialise creates it.
    ''' </summary>
    Private PreHeatCoilField As compPreHeat = Nothing
    Private OptimiserField As compOptimiser = Nothing
    Private ZoneField As Zone = Nothing
    Private rm As ResourceManager = My.Resources.ResourceManager

    ''' <summary>
    ''' Creates no components, unlike the other constructors, which call Init.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByVal bNotional As Boolean)
        Init(bNotional)
    End Sub

    ''' <summary>
    ''' Parent is assigned before Init, so it is already set while the components are being built.
    ''' </summary>
    Public Sub New(ByVal parent As npoPTAC, Optional ByVal bNotional As Boolean = False)
        ParentField = parent
        Init(bNotional)
    End Sub

    Private ReadOnly Property MyParent() As npoPTAC
        Get
            Return CType(Parent, npoPTAC)
        End Get
    End Property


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
        HeatingCoilField.Name = rm.GetString("LBL_HeatingCoil")
        OptimiserField.Name = rm.GetString("LBL_MixingBox")

        ' Both fans are set to the sized fan type.
        FreshAirFanField.FanType = tpdxEnums.FanType.Sized
        ExtractFanField.FanType = tpdxEnums.FanType.Sized

        InitComponents()

    End Sub

    ''' <summary>
    ''' Forwards to six components; the pre-heat coil is not included. Reading Optimiser here also
    ''' resets its HighLimitShutoff.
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
        ' Clearing first means repeated calls rebuild the list instead of appending duplicates.
        Components.Clear()

        Components.Add(ExchangerField)
        Components.Add(FreshAirFanField)
        Components.Add(ExtractFanField)
        Components.Add(CoolingCoilField)
        Components.Add(HeatingCoilField)
        ' Goes through the property, so a missing pre-heat coil is created rather than adding
        ' Nothing.
        Components.Add(Me.PreHeatCoil)
        Components.Add(Optimiser)

        ' Both coils are flagged as having setpoints each time the list is rebuilt.
        CoolingCoilField.HasSetpoint = True
        HeatingCoilField.HasSetpoint = True

        ' The base runs only after the list and the setpoint flags are in place.
        MyBase.InitComponents()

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
            ' The coil is created lazily on first read, so this getter never returns Nothing.
            If PreHeatCoilField Is Nothing Then
                PreHeatCoilField = New compPreHeat()
            End If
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

    <OurCategory("LBL_Components"), OurDisplayName("LBL_HeatingCoil")> _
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
            ' Every read forces HighLimitShutoff to -1000, overwriting any value set directly on
            ' the object.
            OptimiserField.HighLimitShutoff = -1000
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
    ''' The occupancy schedule is attached only when the mixing box behaves as an optimiser and is
    ''' removed otherwise. In both cases, the schedule mode ends up off.
    ''' </summary>
    Public Overrides Sub ApplyOccupancySchedule(ByVal sched As TPD.PlantSchedule)
        If Optimiser.Behaviour = tpdxEnums.MixingBoxType.Optimiser Then
            Optimiser.TPDObject.SetSchedule(sched)
        Else
            Optimiser.TPDObject.RemoveSchedule()
        End If
        Optimiser.TPDObject.ScheduleMode = TPD.tpdOptimiserScheduleMode.tpdOptimiserScheduleModeOff
    End Sub


    ''' <summary>
    ''' Used as the callback that SerialiseIndex passes the zone to.
    ''' </summary>
    Public Sub SetZone(ByVal y As Zone)
        Me.ZoneField = y
    End Sub

    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        ' On write, a missing pre-heat coil is created and the list is rebuilt, so the written
        ' output always contains a pre-heat coil.
        If PreHeatCoilField Is Nothing AndAlso node.Type = XmlWrapper.WRType.Write Then
            PreHeatCoilField = New compPreHeat

            InitComponents()
        End If

        ' Base data is handled before the component entries, in the same order for reading and
        ' writing.
        MyBase.Serialise(node)

        node.Serialise(Of compExchanger)("Exchanger", ExchangerField)
        node.Serialise(Of compFan)("FreshAirFan", FreshAirFanField)
        node.Serialise(Of compFan)("ExtractFan", ExtractFanField)
        node.Serialise(Of compCoolCoil)("CoolingCoil", CoolingCoilField)
        node.Serialise(Of compHeatCoil)("HeatingCoil", HeatingCoilField)
        node.Serialise(Of compPreHeat)("PreHeatCoil", PreHeatCoilField)
        node.Serialise(Of compOptimiser)("Optimiser", OptimiserField)
        ' The zone is handled through its place in the project's zone list and is assigned back
        ' through SetZone.
        node.SerialiseIndex(Of Zone)("Zone", tpdxGlobals.TheProject.Zones, ZoneField, AddressOf SetZone)

        ' Reading may replace the component fields, so the list is rebuilt to point at the loaded
        ' objects.
        If node.Type = XmlWrapper.WRType.Read Then
            InitComponents()
        End If

    End Sub


End Class
