Imports TPD
Public Class sysCAVRooftopMember
    Inherits HVACSystemMember
    ''' <summary>
    ''' Each component field is created in Init and registered in the Components list by
    ''' InitComponents, so replacing one through its property only changes the list after
    ''' InitComponents runs again.
    ''' </summary>
    Private ExchangerField As compExchanger
    Private OptimiserField As compOptimiser
    Private FreshAirFanField As compFan
    Private ExtractFanField As compFan
    ''' <summary>
    ''' Creates no components: every component field and the zone stay Nothing until they are
    ''' assigned, for example by reading through Serialise, so InitComponents should not run before
    ''' then.
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' ParentField must be set before Init, because Init reads Parent.Zones.Count to decide on the
    ''' BRUKL preset.
    ''' </summary>
    Public Sub New(ByVal parent As sysCAVRooftop)
        ParentField = parent
        Init()
    End Sub
    Private rm As System.Resources.ResourceManager = _
        My.Resources.ResourceManager

    ''' <summary>
    ''' Builds each component, names it from the resource strings, applies the default values, and
    ''' then registers everything through InitComponents, so the component list exists before any
    ''' BRUKL preset is applied.
    ''' </summary>
    Private Sub Init()
        ExchangerField = New compExchanger
        OptimiserField = New compOptimiser
        FreshAirFanField = New compFan(Me, False, True, False)
        ExtractFanField = New compFan(Me, False, True, False)
        CoolingCoilField = New compCoolCoil(Me)
        HeatingCoilField = New compHeatCoil(Me)
        ExchangerField.Name = rm.GetString("LBL_Exchanger")
        OptimiserField.Name = rm.GetString("LBL_MixingBox")
        FreshAirFanField.Name = rm.GetString("LBL_FreshAirFan")
        ExtractFanField.Name = rm.GetString("LBL_ExtractFan")
        CoolingCoilField.Name = rm.GetString("LBL_TerminalCoolingCoil")
        HeatingCoilField.Name = rm.GetString("LBL_TerminalHeatingCoil")

        ' These defaults apply only to newly built members: a sensible efficiency of 0.7 and sized
        ' fans, with an SFP of 1.2 on the fresh-air fan and 0.9 on the extract fan.
        Exchanger.SensibleEfficiency = 0.7
        FreshAirFanField.SFP = 1.2
        FreshAirFan.FanType = tpdxEnums.FanType.Sized
        ExtractFanField.SFP = 0.9
        ExtractFan.FanType = tpdxEnums.FanType.Sized

        InitComponents()

        ' pre-set attributes all the same for BRUKL studio
        If LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio AndAlso Parent.Zones.Count = 1 Then InitBRUKL()

    End Sub
    ''' <summary>
    ''' Sets every configuration type to one fixed combination, overwriting any earlier choices;
    ''' Init calls it only for the UKBRStudio client when the parent has exactly one zone.
    ''' </summary>
    Public Overrides Sub InitBRUKL()
        HVACType.Type = Global.TPDx.hvacType.Cvsffar
        PumpConfigType.Type = enumPumpConfig.CSP
        Me.DemandControlType.Type = Global.TPDx.DemandControlType.None
        CoolingConfigType.Type = hvacTypeCooling.Pacsdt
        DHWConfigType.Type = hvacTypeDHW.DFng
        HeatingConfigType.Type = hvacTypeHeating.BNBNG
        HeatSourceConfigType.Type = hvacHeatSource.LTHWb
        FanType.Type = hvacTypeFan.NBcmvihchr
    End Sub

    ''' <summary>
    ''' Clear comes first because this runs from Init, from Serialise on write and again after a
    ''' read, and without it each call would append duplicates; the order of the Add calls sets the
    ''' order of the list.
    ''' </summary>
    Public Overrides Sub InitComponents()
        Components.Clear()
        Components.Add(ExchangerField)
        Components.Add(OptimiserField)
        Components.Add(FreshAirFanField)
        Components.Add(ExtractFanField)
        Components.Add(CoolingCoilField)
        Components.Add(HeatingCoilField)
        ' The PreHeatCoil getter creates the coil when the field is Nothing, so the list always
        ' gets a pre-heat coil, even for members that never had one.
        Components.Add(PreHeatCoil)

        ' Both coils must exist at this point, otherwise these assignments fail on Nothing; after
        ' the parameterless constructor they exist only once they have been assigned.
        CoolingCoil.HasSetpoint = True
        HeatingCoil.HasSetpoint = True

        MyBase.InitComponents()
    End Sub

    Public Overrides Sub InitSpecial(ByVal type As tpdxEnums.InitType)


    End Sub


    <OurCategory("LBL_Components"), _
        OurDisplayName("LBL_ExtractFan")> _
        Public Property ExtractFan() As compFan
        Get
            Return ExtractFanField
        End Get
        Set(ByVal value As compFan)
            ExtractFanField = value
        End Set
    End Property


    <OurCategory("LBL_Components"), _
        OurDisplayName("LBL_FreshAirFan")> _
    Public Property FreshAirFan() As compFan
        Get
            Return FreshAirFanField
        End Get
        Set(ByVal value As compFan)
            FreshAirFanField = value
        End Set
    End Property
    <OurDisplayName("LBL_Exchanger"), _
    OurCategory("LBL_Components")> _
    Public Property Exchanger() As compExchanger
        Get
            Return ExchangerField
        End Get
        Set(ByVal value As compExchanger)
            ExchangerField = value
        End Set
    End Property

    <OurCategory("LBL_Components"), _
        OurDisplayName("LBL_MixingBox")> _
    Public Property Optimiser() As compOptimiser
        Get
            Return OptimiserField
        End Get
        Set(ByVal value As compOptimiser)
            OptimiserField = value
        End Set
    End Property
    Private PreHeatCoilField As compPreHeat

    <OurDisplayName("LBL_PreHeatCoil"), _
   OurCategory("LBL_Components")> _
    Public Property PreHeatCoil() As compPreHeat
        Get
            ' The coil is created on first access and kept, so the getter never returns Nothing
            ' unless Nothing was explicitly assigned through the setter.
            If PreHeatCoilField Is Nothing Then PreHeatCoilField = New compPreHeat
            Return PreHeatCoilField
        End Get
        Set(ByVal value As compPreHeat)
            PreHeatCoilField = value
        End Set
    End Property

    Private HeatingCoilField As compHeatCoil
    <OurDisplayName("LBL_HeatingCoil"), _
   OurCategory("LBL_Components")> _
    Public Property HeatingCoil() As compHeatCoil
        Get
            Return HeatingCoilField
        End Get
        Set(ByVal value As compHeatCoil)
            HeatingCoilField = value
        End Set
    End Property

    Private CoolingCoilField As compCoolCoil

    <OurDisplayName("LBL_CoolingCoil"), _
    OurCategory("LBL_Components")> _
    Public Property CoolingCoil() As compCoolCoil
        Get
            Return CoolingCoilField
        End Get
        Set(ByVal value As compCoolCoil)
            CoolingCoilField = value
        End Set
    End Property

    Private ZoneField As Zone

    <OurDisplayName("LBL_Zone"), _
    OurCategory("LBL_Components")> _
        Public Overrides Property Zone() As Zone
        Get
            Return ZoneField
        End Get
        Set(ByVal value As Zone)
            ZoneField = value
        End Set
    End Property

    ''' <summary>
    ''' The schedule is always applied in fixed-schedule mode first; for clients other than
    ''' UKBRStudio with mixing-box behaviour it is removed again, so the optimiser then runs without
    ''' it.
    ''' </summary>
    Public Overrides Sub ApplyOccupancySchedule(ByVal sched As TPD.PlantSchedule)
        Optimiser.TPDObject.SetSchedule(sched)
        Optimiser.TPDObject.ScheduleMode = tpdOptimiserScheduleMode.smFixedSchedule
        'remove schedule from the optimiser if not BRUKL &  mixed mode shut-down
        If LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio And Optimiser.Behaviour = tpdxEnums.MixingBoxType.MixingBox Then Optimiser.TPDObject.RemoveSchedule()
    End Sub

    ''' <summary>
    ''' Serves as the setter callback that SerialiseIndex uses to restore the zone found in the
    ''' project's zone list.
    ''' </summary>
    Public Sub SetZone(ByVal y As Zone)
        ZoneField = y
    End Sub
    Public Overrides Sub Serialise(ByVal node As XmlWrapper)

        ' Must run before MyBase.Serialise so the component list written already contains the
        ' pre-heat coil.
        If PreHeatCoilField Is Nothing AndAlso node.Type = XmlWrapper.WRType.Write Then
            'handle objects previously created which do not have a PreHeat
            PreHeatCoilField = New compPreHeat
            InitComponents()
        End If

        MyBase.Serialise(node)
        node.Serialise(Of compExchanger)("Exchanger", ExchangerField)
        node.Serialise(Of compOptimiser)("Optimiser", OptimiserField)
        node.Serialise(Of compFan)("FreshAirFan", FreshAirFanField)
        node.Serialise(Of compFan)("ExtractFan", ExtractFanField)
        node.Serialise(Of compCoolCoil)("CoolingCoil", CoolingCoilField)
        node.Serialise(Of compHeatCoil)("HeatingCoil", HeatingCoilField)
        node.Serialise(Of compPreHeat)("PreHeatCoil", PreHeatCoilField)
        ' The zone is written as its position in TheProject.Zones rather than as a nested object,
        ' so on read it resolves to the project's own Zone instance through SetZone.
        node.SerialiseIndex(Of Zone)("Zone", TheProject.Zones, ZoneField, AddressOf SetZone)

        ' After reading, the component list is rebuilt so that it holds the component objects just
        ' read rather than any set up earlier.
        If node.Type = XmlWrapper.WRType.Read Then InitComponents()
    End Sub
End Class
