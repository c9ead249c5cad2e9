' Models one fan-coil member of a sysFancoil system. It owns an exchanger, fresh-air, extract and
' terminal fans, cooling and heating coils, a lazily created pre-heat coil, and a link to one
' zone. Init creates and names the parts, sets fan defaults, and registers the parts through
' InitComponents. When launched from UKBRStudio with a single-zone parent, it also sets fixed
' BRUKL system types. InitSpecial passes an init type to every part, and Serialise reads or writes
' each part and the zone index, then rebuilds the component list after a read.
Imports TPD
Public Class sysFancoilMember
    Inherits HVACSystemMember

    Private ExchangerField As compExchanger = Nothing
    Private FreshAirFanField As compFan = Nothing
    Private ExtractFanField As compFan = Nothing
    Private TerminalFanField As compFan = Nothing
    Private CoolingCoilField As compCoolCoil = Nothing
    Private HeatingCoilField As compHeatCoil = Nothing
    Private PreHeatCoilField As compPreHeat = Nothing

    Private ZoneField As Zone = Nothing

    Private rm As System.Resources.ResourceManager = My.Resources.ResourceManager

    ''' <summary>
    ''' Leaves every component field Nothing, so InitSpecial or ApplyOccupancySchedule must not run
    ''' until the fields have been set, for example by Serialise.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Init uses Parent only in the UKBRStudio branch, so this overload with no parent needs a
    ''' different launch client.
    ''' </summary>
    Public Sub New(ByVal bNotional As Boolean)
        Call Init(bNotional)
    End Sub

    Public Sub New(ByVal parent As sysFancoil, Optional ByVal bNotional As Boolean = False)
        MyBase.New()
        ' Set before Init because Init may read Parent.Zones.
        ParentField = parent
        Call Init(bNotional)
    End Sub

    Private ReadOnly Property MyParent() As sysFancoil
        Get
            Return Parent
        End Get
    End Property

    Private Sub Init(ByVal bNotional As Boolean)
        ExchangerField = New compExchanger
        FreshAirFanField = New compFan(Me, False, True, True)
        ExtractFanField = New compFan(Me, False, True, True)
        ' The terminal fan differs from the fresh-air and extract fans only in the last
        ' constructor flag.
        TerminalFanField = New compFan(Me, False, True, False)
        CoolingCoilField = New compCoolCoil(Me)
        HeatingCoilField = New compHeatCoil(Me)

        ExchangerField.Name = rm.GetString("LBL_Exchanger")
        FreshAirFanField.Name = rm.GetString("LBL_FreshAirFan")
        ExtractFanField.Name = rm.GetString("LBL_ExtractFan")
        TerminalFanField.Name = rm.GetString("LBL_TerminalFan")
        CoolingCoilField.Name = rm.GetString("LBL_TerminalCoolingCoil")
        HeatingCoilField.Name = rm.GetString("LBL_TerminalHeatingCoil")

        ' Default SFPs are 1.2 for fresh air, 0.9 for extract and 0.6 for the terminal fan. A
        ' notional InitSpecial lowers them to 1.0, 0.8 and 0.5.
        FreshAirFanField.SFP = 1.2
        FreshAirFanField.FanType = tpdxEnums.FanType.Sized
        ExtractFanField.SFP = 0.9
        ExtractFanField.FanType = tpdxEnums.FanType.Sized
        TerminalFanField.SFP = 0.6
        TerminalFanField.FanType = tpdxEnums.FanType.Sized

        ' Init never assigns the pre-heat coil, so InitComponents creates it here through the
        ' PreHeatCoil getter.
        InitComponents()
        If (LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio) Then
            ' With two or more zones, the BRUKL types are left unset.
            If Parent.Zones.Count = 1 Then 'only if we have only one zone...
                InitBRUKL()
            End If
        End If
    End Sub

    Public Overrides Sub InitBRUKL()
        Me.HVACType.Type = Global.TPDx.hvacType.Fcs
        Me.PumpConfigType.Type = enumPumpConfig.VSPMultipleSensorsInSystem
        Me.DemandControlType.Type = TPDx.DemandControlType.None
        Me.CoolingConfigType.Type = hvacTypeCooling.Pacsdt
        Me.DHWConfigType.Type = hvacTypeDHW.DFng
        Me.HeatingConfigType.Type = hvacTypeHeating.BNBNG
        Me.HeatSourceConfigType.Type = hvacHeatSource.LTHWb
        Me.FanType.Type = hvacTypeFan.NBcmvihchr
    End Sub

    Public Overrides Sub InitSpecial(ByVal type As tpdxEnums.InitType)
        ' Each part gets the init type first, so the notional SFP values below override whatever
        ' the fans set for themselves.
        Call Exchanger.InitSpecial(type)
        Call FreshAirFan.InitSpecial(type)
        Call ExtractFan.InitSpecial(type)
        Call TerminalFan.InitSpecial(type)
        Call CoolingCoil.InitSpecial(type)
        Call HeatingCoil.InitSpecial(type)
        'additional parameters
        Select Case type
            Case tpdxEnums.InitType.Notional
                FreshAirFan.SFP = 1.0
                ExtractFan.SFP = 0.8
                TerminalFan.SFP = 0.5
        End Select
    End Sub

    Public Overrides Sub InitComponents()
        ' Clearing first lets this run again, after Init, Serialise or a read, without adding
        ' duplicate entries.
        Components.Clear()
        Components.Add(ExchangerField)
        Components.Add(FreshAirFanField)
        Components.Add(ExtractFanField)
        Components.Add(TerminalFanField)
        Components.Add(CoolingCoilField)
        Components.Add(HeatingCoilField)
        ' Uses the property rather than the field, so a Nothing pre-heat coil is created before it
        ' is added.
        Components.Add(PreHeatCoil)
        MyBase.InitComponents()
    End Sub

    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_ExtractFan")> _
    Public Property ExtractFan() As compFan
        Get
            Return ExtractFanField
        End Get
        Set(ByVal value As compFan)
            ExtractFanField = value
        End Set
    End Property

    <OurDisplayName("LBL_FreshAirFan")> _
    <OurCategory("LBL_Components")> _
    Public Property FreshAirFan() As compFan
        Get
            Return FreshAirFanField
        End Get
        Set(ByVal value As compFan)
            FreshAirFanField = value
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

    <OurDisplayName("LBL_PreHeatCoil")> _
    <OurCategory("LBL_Components")> _
    Public Property PreHeatCoil() As compPreHeat
        Get
            ' Created on first access. A value set to Nothing is replaced on the next get.
            If PreHeatCoilField Is Nothing Then
                PreHeatCoilField = New compPreHeat
            End If
            Return PreHeatCoilField
        End Get
        Set(ByVal value As compPreHeat)
            PreHeatCoilField = value
        End Set
    End Property

    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_Exchanger")> _
    Public Property Exchanger() As compExchanger
        Get
            Return ExchangerField
        End Get
        Set(ByVal value As compExchanger)
            ExchangerField = value
        End Set
    End Property

    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_HeatingCoil")> _
    Public Property HeatingCoil() As compHeatCoil
        Get
            Return HeatingCoilField
        End Get
        Set(ByVal value As compHeatCoil)
            HeatingCoilField = value
        End Set
    End Property

    <OurDisplayName("LBL_CoolingCoil")> _
    <OurCategory("LBL_Components")> _
    Public Property CoolingCoil() As compCoolCoil
        Get
            Return CoolingCoilField
        End Get
        Set(ByVal value As compCoolCoil)
            CoolingCoilField = value
        End Set
    End Property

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

    <OurDescription("STR_ThisWillHaveNoEffectOnResultsUnlessDSM")> _
    <OurDisplayName("LBL_ECVAV")> _
    <OurCategory("LBL_System")> _
    Public Property ECVAV() As Boolean
        Get
            ' Stored on the parent sysFancoil rather than on this member, so every member of that
            ' parent shares one value, and a parent is required.
            Return MyParent.ECVAV
        End Get
        Set(ByVal value As Boolean)
            MyParent.ECVAV = value
        End Set
    End Property

    Public Overrides Sub ApplyOccupancySchedule(ByVal sched As TPD.PlantSchedule)
        ' Only the fresh-air and extract fans follow the occupancy schedule; the terminal fan and
        ' coils are left as they are.
        FreshAirFan.TPDObject.SetSchedule(sched)
        ExtractFan.TPDObject.SetSchedule(sched)
    End Sub

    ''' <summary>
    ''' Callback for SerialiseIndex, which passes in the zone it finds for the stored index.
    ''' </summary>
    Public Sub SetZone(ByVal y As Zone)
        ZoneField = y
    End Sub

    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        ' Makes sure the pre-heat coil exists and is in Components before the base class
        ' serialises the member.
        If PreHeatCoilField Is Nothing Then
            PreHeatCoilField = New compPreHeat
            InitComponents()
        End If
        Call MyBase.Serialise(node)
        node.Serialise("Exchanger", ExchangerField)
        node.Serialise("FreshAirFan", FreshAirFanField)
        node.Serialise("ExtractFan", ExtractFanField)
        node.Serialise("TerminalFan", TerminalFanField)
        node.Serialise("CoolingCoil", CoolingCoilField)
        node.Serialise("HeatingCoil", HeatingCoilField)
        node.Serialise("PreHeatCoil", PreHeatCoilField)
        ' The zone is stored as its index in TheProject.Zones rather than as an object. On read,
        ' SetZone receives the matching zone.
        node.SerialiseIndex("Zone", TheProject.Zones, ZoneField, AddressOf SetZone)
        ' A read may replace the component fields, so Components is rebuilt to hold the new
        ' instances.
        If node.Type = XmlWrapper.WRType.Read Then
            Call InitComponents()
        End If
    End Sub

End Class
