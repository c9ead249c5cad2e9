' Models one member of a heating-only fan-coil system: it owns an exchanger, fresh-air, extract
' and terminal fans, a terminal heating coil, a pre-heat coil and a zone. Init builds and names
' the parts, sets the fans' SFPs, and collects the parts into the inherited Components list.
' InitComponents must run again whenever a component field is replaced, and Serialise does this
' after a read. ECVAV is kept on the parent system, not here. Init reads the parent's zones, so
' the parent should be set before Init runs.
Imports TPDx.tpdxEnums
Imports EnumTypes = TPDx.tpdxEnums
Public Class sysFancoilHeatingOnlyMember
    Inherits HVACSystemMember

    Private ExchangerField As compExchanger = Nothing
    Private FreshAirFanField As compFan = Nothing
    Private ExtractFanField As compFan = Nothing
    Private TerminalFanField As compFan = Nothing
    Private HeatingCoilField As compHeatCoil = Nothing
    Private PreHeatCoilField As compPreHeat = Nothing
    Private ZoneField As Zone = Nothing

    Private ReadOnly Property MyParent() As sysFancoilHeatingOnly
        Get
            Return CType(Parent, sysFancoilHeatingOnly)
        End Get
    End Property

    Private rm As System.Resources.ResourceManager = My.Resources.ResourceManager

    ''' <summary>
    ''' Creates no components, so every component field stays Nothing until something assigns it;
    ''' only PreHeatCoil creates itself when first read.
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Leaves the parent unset, yet Init reads Parent.Zones when launched from UKBRStudio; the
    ''' constructor that takes a parent assigns it before calling Init.
    ''' </summary>
    Public Sub New(ByVal bNotional As Boolean)
        Init(bNotional)
    End Sub
    Public Sub New(ByVal parent As sysFancoilHeatingOnly, Optional ByVal bNotional As Boolean = False)
        Me.ParentField = parent
        Init(bNotional)
    End Sub

    ''' <summary>
    ''' The pre-heat coil is not built here; InitComponents reads the PreHeatCoil property, which
    ''' creates it.
    ''' </summary>
    Private Sub Init(ByVal bNotional As Boolean)
        ExchangerField = New compExchanger
        FreshAirFanField = New compFan(Me, False, True, True)
        ExtractFanField = New compFan(Me, False, True, True)
        TerminalFanField = New compFan(Me, False, True, False)
        HeatingCoilField = New compHeatCoil(Me)

        ExchangerField.Name = rm.GetString("LBL_Exchanger")
        FreshAirFanField.Name = rm.GetString("LBL_FreshAirFan")
        ExtractFanField.Name = rm.GetString("LBL_ExtractFan")
        TerminalFanField.Name = rm.GetString("LBL_TerminalFan")
        HeatingCoilField.Name = rm.GetString("LBL_TerminalHeatingCoil")

        'SFP's
        FreshAirFanField.SFP = 1.2
        ' These design SFPs stay in force unless InitSpecial is called with Notional, which lowers
        ' them to 1, 0.8 and 0.5.
        FreshAirFanField.FanType = EnumTypes.FanType.Sized

        ExtractFanField.SFP = 0.9
        ExtractFanField.FanType = EnumTypes.FanType.Sized

        TerminalFanField.SFP = 0.6
        TerminalFanField.FanType = EnumTypes.FanType.Sized

        InitComponents()

        ' BRUKL defaults are applied only when this launch client is active and the parent system
        ' serves exactly one zone; with two or more zones the member keeps its base-class types.
        If LaunchClient = EnumTypes.LaunchClientType.UKBRStudio Then
            If Me.Parent.Zones.Count = 1 Then
                Me.InitBRUKL()
            End If
        End If

    End Sub

    Public Overrides Sub InitBRUKL()
        Me.HVACType.Type = Global.TPDx.hvacType.Fcs
        Me.PumpConfigType.Type = enumPumpConfig.VSPMultipleSensorsInSystem
        Me.DemandControlType.Type = TPDx.DemandControlType.None
        Me.DHWConfigType.Type = hvacTypeDHW.DFng
        Me.HeatingConfigType.Type = hvacTypeHeating.BNBNG
        Me.HeatSourceConfigType.Type = hvacHeatSource.LTHWb
        Me.FanType.Type = hvacTypeFan.NBcmvihchr
    End Sub

    ''' <summary>
    ''' Each component runs its own special initialisation first, so the notional SFPs set below
    ''' override whatever the fans chose for themselves.
    ''' </summary>
    Public Overrides Sub InitSpecial(ByVal type As EnumTypes.InitType)
        Exchanger.InitSpecial(type)
        FreshAirFan.InitSpecial(type)
        ExtractFan.InitSpecial(type)
        TerminalFan.InitSpecial(type)
        HeatingCoil.InitSpecial(type)

        'Special cases for Notional System Init SFP values.
        Select Case type
            Case EnumTypes.InitType.Notional
                FreshAirFan.SFP = 1
                ExtractFan.SFP = 0.8
                TerminalFan.SFP = 0.5
        End Select

    End Sub

    Public Overrides Sub InitComponents()
        ' Clearing first makes the method safe to repeat; without it every call after a load or
        ' serialise would append duplicate components.
        Components.Clear()
        Components.Add(ExchangerField)
        Components.Add(FreshAirFanField)
        Components.Add(ExtractFanField)
        Components.Add(TerminalFanField)
        Components.Add(HeatingCoilField)
        ' Uses the property rather than the field, so a missing pre-heat coil is created here and
        ' is never added as Nothing.
        Components.Add(PreHeatCoil)
        MyBase.InitComponents()
    End Sub

    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_ExtractFan")> _
    Public Property ExtractFan() As compFan
        Get
            Return ExtractFanField
        End Get
        Set(ByVal Value As compFan)
            ExtractFanField = Value
        End Set
    End Property

    <OurDisplayName("LBL_FreshAirFan")> _
    <OurCategory("LBL_Components")> _
    Public Property FreshAirFan() As compFan
        Get
            Return FreshAirFanField
        End Get
        Set(ByVal Value As compFan)
            FreshAirFanField = Value
        End Set
    End Property

    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_TerminalFan")> _
    Public Property TerminalFan() As compFan
        Get
            Return TerminalFanField
        End Get
        Set(ByVal Value As compFan)
            TerminalFanField = Value
        End Set
    End Property

    <OurDisplayName("LBL_PreHeatCoil")> _
    <OurCategory("LBL_Components")> _
    Public Property PreHeatCoil() As compPreHeat
        Get
            ' Lazy creation means reading this property never returns Nothing, even on a member
            ' made with the parameterless constructor.
            If PreHeatCoilField Is Nothing Then
                PreHeatCoilField = New compPreHeat
            End If
            Return PreHeatCoilField
        End Get
        Set(ByVal Value As compPreHeat)
            PreHeatCoilField = Value
        End Set
    End Property

    <OurDisplayName("LBL_Exchanger")> _
    <OurCategory("LBL_Components")> _
    Public Property Exchanger() As compExchanger
        Get
            Return ExchangerField
        End Get
        Set(ByVal Value As compExchanger)
            ExchangerField = Value
        End Set
    End Property

    <OurDisplayName("LBL_HeatingCoil")> _
    <OurCategory("LBL_Components")> _
    Public Property HeatingCoil() As compHeatCoil
        Get
            Return HeatingCoilField
        End Get
        Set(ByVal Value As compHeatCoil)
            HeatingCoilField = Value
        End Set
    End Property

    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_Zone")> _
    Public Overrides Property Zone() As Zone
        Get
            Return ZoneField
        End Get
        Set(ByVal Value As Zone)
            ZoneField = Value
        End Set
    End Property

    <OurDisplayName("LBL_ECVAV")> _
    <OurCategory("LBL_System")> _
    <OurDescription("STR_ThisWillHaveNoEffectOnResultsUnlessDSM")> _
    Public Property ECVAV() As Boolean
        Get
            ' There is no local storage: the value lives on the parent system, so every member of
            ' the same parent reads and writes one shared flag.
            Return MyParent.ECVAV
        End Get
        Set(ByVal Value As Boolean)
            MyParent.ECVAV = Value
        End Set
    End Property

    ''' <summary>
    ''' Only the fresh-air and extract fans follow the occupancy schedule; the terminal fan and the
    ''' coils keep their own schedules.
    ''' </summary>
    Public Overrides Sub ApplyOccupancySchedule(ByVal sched As TPD.PlantSchedule)
        Me.FreshAirFan.TPDObject.SetSchedule(sched)
        Me.ExtractFan.TPDObject.SetSchedule(sched)
    End Sub

    ''' <summary>
    ''' Passed as the callback to SerialiseIndex so the zone can be assigned from the project's zone
    ''' list.
    ''' </summary>
    Public Sub SetZone(ByVal y As Zone)
        ZoneField = y
    End Sub

    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        ' Ensures a pre-heat coil exists before writing, so the PreHeatCoil element is always
        ' emitted, and rebuilds Components to include it.
        If PreHeatCoilField Is Nothing Then
            PreHeatCoilField = New compPreHeat()
            InitComponents()
        End If
        MyBase.Serialise(node)
        node.Serialise("Exchanger", ExchangerField)
        node.Serialise("FreshAirFan", FreshAirFanField)
        node.Serialise("ExtractFan", ExtractFanField)
        node.Serialise("TerminalFan", TerminalFanField)
        node.Serialise("HeatingCoil", HeatingCoilField)
        node.Serialise("PreHeatCoil", PreHeatCoilField)
        ' The zone is stored as its index in the project's zone list, not as a nested object.
        node.SerialiseIndex("Zone", tpdxGlobals.TheProject.Zones, ZoneField, AddressOf SetZone)
        ' After a read the fields can hold newly read components, so Components is rebuilt to
        ' match them.
        If node.Type = XmlWrapper.WRType.Read Then
            InitComponents()
        End If
    End Sub
End Class
