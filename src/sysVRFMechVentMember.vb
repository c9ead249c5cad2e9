''' <summary>
''' Represents one zone-level member of a VRF mechanical ventilation system: a heat exchanger,
''' fresh-air and extract fans, cooling and heating coils, a pre-heat coil and, outside the
''' UKBRStudio client, a terminal fan. Init creates these with names and specific fan power
''' defaults, then InitComponents gathers them into the inherited Components list. That list holds
''' the objects themselves, so it is rebuilt after the fields change. The extract fan type lives on
''' the parent sysVRFMechVent. Serialise handles each component and the zone link, rebuilding
''' Components after a read.
''' </summary>
Public Class sysVRFMechVentMember
    Inherits HVACSystemMember

    Private ExchangerField As compExchanger = Nothing
    Private FreshAirFanField As compFan = Nothing
    Private ExtractFanField As compFan = Nothing
    Private CoolingCoilField As compCoolCoil = Nothing
    Private HeatingCoilField As compHeatCoil = Nothing
    Private TerminalFlowRateField As Double = Nothing
    Private PreHeatCoilField As compPreHeat = Nothing
    Private FanField As compFan = Nothing

    Private ZoneField As Zone = Nothing

    Private rm As Resources.ResourceManager = My.Resources.ResourceManager

    Public Sub New()

    End Sub

    Public Sub New(ByVal bNotional As Boolean)
        Init(bNotional)
    End Sub

    ''' <summary>
    ''' The parent is set before Init because, in the UKBRStudio client, Init reads Parent.Zones.
    ''' </summary>
    Public Sub New(ByVal parent As sysVRFMechVent, Optional ByVal bNotional As Boolean = False)
        MyBase.New()
        Me.ParentField = parent
        Init(bNotional)
    End Sub

    Private Sub Init(ByVal bNotional As Boolean)
        If LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
            ExchangerField = New compExchanger()
        Else
            ExchangerField = New compExchanger(True)
        End If
        FreshAirFanField = New compFan(Me, False, True, False)
        ExtractFanField = New compFan(Me, False, True, False)
        CoolingCoilField = New compCoolCoil(Me)
        HeatingCoilField = New compHeatCoil(Me)

        ExchangerField.Name = rm.GetString("LBL_Exchanger")
        FreshAirFanField.Name = rm.GetString("LBL_FreshAirFan")
        ExtractFanField.Name = rm.GetString("LBL_ExtractFan")

        ' Outside UKBRStudio, both coils get the DX coil label and a sized terminal fan with SFP
        ' 0.6 is created. In UKBRStudio the coils get terminal labels, and FanField stays Nothing
        ' until the Fan getter creates it.
        If Not LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
            CoolingCoilField.Name = rm.GetString("LBL_DXCoil")
            HeatingCoilField.Name = rm.GetString("LBL_DXCoil")
            FanField = New compFan(Me, True, True, False)
            FanField.SFP = 0.6
            FanField.FanType = tpdxEnums.FanType.Sized
        Else
            CoolingCoilField.Name = rm.GetString("LBL_TerminalCoolingCoil")
            HeatingCoilField.Name = rm.GetString("LBL_TerminalHeatingCoil")
        End If

        ' Default specific fan powers are 1.2 for fresh air and 0.9 for extract, both sized.
        FreshAirFanField.SFP = 1.2
        FreshAirFanField.FanType = tpdxEnums.FanType.Sized
        ExtractFanField.SFP = 0.9
        ExtractFanField.FanType = tpdxEnums.FanType.Sized

        InitComponents()

        ' Regulation defaults are applied only when the parent system serves exactly one zone.
        If LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio AndAlso Me.Parent.Zones.Count = 1 Then
            InitBRUKL()
        End If
    End Sub

    ''' <summary>
    ''' Sets the inherited configuration selectors to one fixed set of values for the UKBRStudio
    ''' regulations data; it only assigns types.
    ''' </summary>
    Public Overrides Sub InitBRUKL()
        HVACType.Type = Global.TPDx.hvacType.Smss
        PumpConfigType.Type = enumPumpConfig.CSP
        Me.DemandControlType.Type = TPDx.DemandControlType.None
        CoolingConfigType.Type = hvacTypeCooling.SmsaciVRF
        DHWConfigType.Type = hvacTypeDHW.DFng
        HeatingConfigType.Type = hvacTypeHeating.BNBNG
        HeatSourceConfigType.Type = hvacHeatSource.LTHWb
        FanType.Type = hvacTypeFan.NBolufcurwa
    End Sub

    Public Overrides Sub InitSpecial(ByVal type As tpdxEnums.InitType)
        ' Each component gets the same initialisation type first, so the notional fan powers below
        ' override whatever the fans' own InitSpecial set.
        Exchanger.InitSpecial(type)
        FreshAirFan.InitSpecial(type)
        ExtractFan.InitSpecial(type)
        CoolingCoil.InitSpecial(type)
        HeatingCoil.InitSpecial(type)
        Select Case type
            Case tpdxEnums.InitType.Notional
                ' A notional member uses SFP 1.0 for fresh air and 0.8 for extract instead of the
                ' 1.2 and 0.9 set in Init.
                FreshAirFan.SFP = 1.0
                ExtractFan.SFP = 0.8
                Select Case Me.ExtractFanType
                    Case tpdxEnums.ExtractFanType.Remote
                    Case tpdxEnums.ExtractFanType.Local
                    Case tpdxEnums.ExtractFanType.None
                End Select
        End Select
    End Sub


    Public Overrides Sub InitComponents()
        ' Cleared first so repeated calls, such as the one after a read, do not add components
        ' twice. PreHeatCoil goes through its getter, which creates the coil if needed, so the
        ' list never gets a Nothing pre-heat entry.
        Components.Clear()
        Components.Add(ExchangerField)
        Components.Add(FreshAirFanField)
        Components.Add(ExtractFanField)
        Components.Add(CoolingCoilField)
        Components.Add(HeatingCoilField)
        Components.Add(PreHeatCoil)
        ' FanField is added only outside UKBRStudio, where Init has created it.
        If Not LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
            Components.Add(FanField)
        End If
        MyBase.InitComponents()
    End Sub

    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_DXTerminalFan")> _
    Public Property Fan() As compFan
        Get
            ' Created on first access, so the getter never returns Nothing even where Init did not
            ' create the fan.
            If FanField Is Nothing Then
                FanField = New compFan(Me, True, True, False)
            End If
            Return FanField
        End Get
        Set(ByVal value As compFan)
            FanField = value
        End Set
    End Property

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

    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_FreshAirFan")> _
    Public Property FreshAirFan() As compFan
        Get
            Return FreshAirFanField
        End Get
        Set(ByVal Value As compFan)
            FreshAirFanField = Value
        End Set
    End Property

    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_PreHeatCoil")> _
    Public Property PreHeatCoil() As compPreHeat
        Get
            ' Lazily created for the same reason; Serialise checks the field itself.
            If PreHeatCoilField Is Nothing Then
                PreHeatCoilField = New compPreHeat
            End If
            Return PreHeatCoilField
        End Get
        Set(ByVal Value As compPreHeat)
            PreHeatCoilField = Value
        End Set
    End Property


    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_Exchanger")> _
    Public Property Exchanger() As compExchanger
        Get
            Return ExchangerField
        End Get
        Set(ByVal Value As compExchanger)
            ExchangerField = Value
        End Set
    End Property

    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_DXHeating")> _
    Public Property HeatingCoil() As compHeatCoil
        Get
            Return HeatingCoilField
        End Get
        Set(ByVal Value As compHeatCoil)
            HeatingCoilField = Value
        End Set
    End Property

    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_DXCooling")> _
    Public Property CoolingCoil() As compCoolCoil
        Get
            Return CoolingCoilField
        End Get
        Set(ByVal Value As compCoolCoil)
            CoolingCoilField = Value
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

    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_TerminalFlowRate")> _
    <System.ComponentModel.Browsable(True)> _
    Public Property TerminalFlowRate() As Double
        Get
            Return TerminalFlowRateField
        End Get
        Set(ByVal Value As Double)
            TerminalFlowRateField = Value
        End Set
    End Property

    <OurCategory("LBL_System")> _
    <System.ComponentModel.DisplayName("Part L: Extract Fan Type")> _
    Public Property ExtractFanType() As tpdxEnums.ExtractFanType
        Get
            ' The member keeps no extract fan type of its own: getter and setter pass through to
            ' the parent, which must be a sysVRFMechVent, or the cast throws InvalidCastException.
            Dim sys As sysVRFMechVent = CType(Me.Parent, sysVRFMechVent)
            Return sys.ExtractFanType
        End Get
        Set(ByVal value As tpdxEnums.ExtractFanType)
            Dim sys As sysVRFMechVent = CType(Me.Parent, sysVRFMechVent)
            sys.ExtractFanType = value
        End Set
    End Property

    ''' <summary>
    ''' Only the fresh-air and extract fans receive the occupancy schedule, and both must already
    ''' have TPD objects.
    ''' </summary>
    Public Overrides Sub ApplyOccupancySchedule(ByVal sched As TPD.PlantSchedule)
        FreshAirFan.TPDObject.SetSchedule(sched)
        ExtractFan.TPDObject.SetSchedule(sched)
    End Sub


    Public Sub SetZone(ByVal Y As Zone)
        ZoneField = Y
    End Sub

    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        ' Both statements are conditional: the coil is created and Components rebuilt so the field
        ' is never written as Nothing and the list includes the new coil.
        If PreHeatCoilField Is Nothing Then PreHeatCoilField = New compPreHeat() : InitComponents()
        MyBase.Serialise(node)

        node.Serialise(Of compExchanger)("Exchanger", ExchangerField)
        node.Serialise(Of compFan)("FreshAirFan", FreshAirFanField)
        node.Serialise(Of compFan)("ExtractFan", ExtractFanField)
        node.Serialise(Of compCoolCoil)("CoolingCoil", CoolingCoilField)
        node.Serialise(Of compHeatCoil)("HeatingCoil", HeatingCoilField)
        node.Serialise("TerminalFlowRate", TerminalFlowRateField)
        node.Serialise(Of compPreHeat)("PreHeatCoil", PreHeatCoilField)
        ' FanField is passed as it stands, so in UKBRStudio it may be Nothing.
        node.Serialise(Of compFan)("Fan", FanField)
        ' The zone link is given against TheProject.Zones, with SetZone as the field setter.
        node.SerialiseIndex(Of Zone)("Zone", TheProject.Zones, ZoneField, AddressOf SetZone)

        ' After a read the fields may hold different objects, so Components is rebuilt to match
        ' them.
        If node.Type = XmlWrapper.WRType.Read Then InitComponents()

    End Sub
End Class
