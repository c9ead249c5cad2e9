' Models one zone's share of a displacement ventilation system as a set of plant components: a
' heat exchanger, fresh-air and extract fans, terminal cooling and heating coils, a pre-heat coil
' and zone heating. The constructors that take a flag create the default components through Init,
' which fills the Components list via InitComponents. That list is rebuilt whenever components are
' loaded, and ZoneHeating can also add to it when read. InitSpecial and InitBRUKL overwrite
' defaults for particular initialisation modes. Serialise writes or reads every component plus the
' zone, which is stored as an index into the project's zone list.
Option Explicit On
Imports EDSL.Controls.PropertyGridEx.Design
Imports System.ComponentModel

Public Class sysDisplacementVentMember
    Inherits HVACSystemMember

    ''' <summary>
    ''' Leaves every component field Nothing. Only PreHeatCoil and ZoneHeating create themselves on
    ''' first read, and Serialise creates a missing pre-heat coil.
    ''' </summary>
    Public Sub New()
        rm = My.Resources.ResourceManager
    End Sub

    Public Sub New(ByVal bNotional As Boolean)
        rm = My.Resources.ResourceManager
        Init(bNotional)
    End Sub

    ''' <summary>
    ''' The parent is set before Init runs because Init reads the parent's zone count when launched
    ''' from the UKBRStudio client.
    ''' </summary>
    Public Sub New(ByVal parent As sysDisplacementVent, Optional ByVal bNotional As Boolean = False)
        rm = My.Resources.ResourceManager
        Me.ParentField = parent
        Init(bNotional)
    End Sub

    Private ReadOnly Property MyParent() As sysDisplacementVent
        Get
            Return CType(Parent, sysDisplacementVent)
        End Get
    End Property

    ''' <summary>
    ''' Creates each component with this member as owner and gives it its display name from
    ''' resources. Both fans are set to sized, with specific fan powers of 1.2 for fresh air and 0.9
    ''' for extract. The UKBRStudio presets apply only when the parent serves exactly one zone.
    ''' </summary>
    Private Sub Init(ByVal bNotional As Boolean)
        ExchangerField = New compExchanger

        FreshAirFanField = New compFan(Me, False, True, True)
        ExtractFanField = New compFan(Me, False, True, True)

        CoolingCoilField = New compCoolCoil(Me)
        HeatingCoilField = New compHeatCoil(Me)

        ZoneHeatingField = New compZoneHeating(Me)

        ExchangerField.Name = rm.GetString("LBL_Exchanger")
        FreshAirFanField.Name = rm.GetString("LBL_FreshAirFan")
        ExtractFanField.Name = rm.GetString("LBL_ExtractFan")
        CoolingCoilField.Name = rm.GetString("LBL_TerminalCoolingCoil")
        HeatingCoilField.Name = rm.GetString("LBL_TerminalHeatingCoil")
        ZoneHeatingField.Name = rm.GetString("LBL_ZoneHeating")

        FreshAirFanField.SFP = 1.2
        FreshAirFan.FanType = tpdxEnums.FanType.Sized
        ExtractFanField.SFP = 0.9
        ExtractFan.FanType = tpdxEnums.FanType.Sized
        ' Must follow the component creation above, because InitComponents adds these same field
        ' objects to Components.
        InitComponents()

        If (LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio AndAlso Me.Parent.Zones.Count = 1) Then
            InitBRUKL()
        End If
    End Sub

    Public Overrides Sub InitBRUKL()
        Me.HVACType.Type = Global.TPDx.hvacType.Ccpcbdv
        Me.PumpConfigType.Type = enumPumpConfig.VSPMultipleSensorsInSystem
        Me.DemandControlType.Type = TPDx.DemandControlType.None
        Me.CoolingConfigType.Type = hvacTypeCooling.VCccwc
        Me.DHWConfigType.Type = hvacTypeDHW.DFng
        Me.HeatingConfigType.Type = hvacTypeHeating.BNBNG
        Me.HeatSourceConfigType.Type = hvacHeatSource.LTHWb
        Me.FanType.Type = hvacTypeFan.NBaocs
    End Sub

    ''' <summary>
    ''' Each component resets itself first. The notional case then sets the fan SFPs to 1.0 and 0.8,
    ''' so these member values replace whatever the fans' own InitSpecial set. Other init types
    ''' leave the components' values as they are.
    ''' </summary>
    Public Overrides Sub InitSpecial(ByVal type As tpdxEnums.InitType)
        Me.Exchanger.InitSpecial(type)
        Me.FreshAirFan.InitSpecial(type)
        Me.ExtractFan.InitSpecial(type)
        Me.CoolingCoil.InitSpecial(type)
        Me.HeatingCoil.InitSpecial(type)
        Me.ZoneHeating.InitSpecial(type)

        Select Case type
            Case tpdxEnums.InitType.Notional
                Me.FreshAirFan.SFP = 1.0
                Me.ExtractFan.SFP = 0.8
        End Select

    End Sub

    ''' <summary>
    ''' Rebuilds Components from scratch in a fixed order. The pre-heat coil is read through its
    ''' property, so a missing one is created rather than Nothing being added.
    ''' </summary>
    Public Overrides Sub InitComponents()
        Components.Clear()
        Components.Add(ExchangerField)

        Components.Add(FreshAirFanField)
        Components.Add(ExtractFanField)
        Components.Add(CoolingCoilField)
        Components.Add(HeatingCoilField)
        Components.Add(PreHeatCoil)
        Components.Add(ZoneHeatingField)

        MyBase.InitComponents()

    End Sub

    <OurDisplayName("LBL_ExtractFan"), OurCategory("LBL_Components")> _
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

    <OurDisplayName("LBL_PreHeatCoil"), OurCategory("LBL_Components")> _
    Public Property PreHeatCoil() As compPreHeat
        Get
            If PreHeatCoilField Is Nothing Then
                PreHeatCoilField = New compPreHeat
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

    ''' <summary>
    ''' Reading this property can change state. It creates a missing component, fills an empty name
    ''' from resources, and appends the component to Components if it is absent, for example after
    ''' the setter assigned a new object that InitComponents has not yet picked up.
    ''' </summary>
    <OurDisplayName("LBL_ZoneHeating"), OurCategory("LBL_Components")> _
    Public Property ZoneHeating() As compZoneHeating
        Get
            If ZoneHeatingField Is Nothing Then
                ZoneHeatingField = New compZoneHeating(Me)
            End If
            If ZoneHeatingField.Name = "" Then
                ZoneHeatingField.Name = rm.GetString("LBL_ZoneHeating")
            End If
            If Not Components.Contains(ZoneHeatingField) Then
                Components.Add(ZoneHeatingField)
            End If
            Return ZoneHeatingField
        End Get
        Set(ByVal value As compZoneHeating)
            ZoneHeatingField = value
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

    <OurDisplayName("LBL_CoolingCoil"), OurCategory("LBL_Components")> _
    Public Property CoolingCoil() As compCoolCoil
        Get
            Return CoolingCoilField
        End Get
        Set(ByVal value As compCoolCoil)
            CoolingCoilField = value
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
    ''' Only the two fans receive the occupancy schedule here. The coils, exchanger and zone heating
    ''' are not touched.
    ''' </summary>
    Public Overrides Sub ApplyOccupancySchedule(ByVal sched As TPD.PlantSchedule)
        Me.FreshAirFan.TPDObject.SetSchedule(sched)
        Me.ExtractFan.TPDObject.SetSchedule(sched)
    End Sub

    ''' <summary>
    ''' Callback that SerialiseIndex uses to assign the zone resolved from its stored index.
    ''' </summary>
    Public Sub SetZone(ByVal y As Zone)
        ZoneField = y
    End Sub

    ''' <summary>
    ''' A missing pre-heat coil is created and the component list rebuilt before anything is
    ''' written, so data without one gains one. Each component is stored under a fixed key. On read
    ''' the list is rebuilt so it refers to the field objects as they stand after loading.
    ''' </summary>
    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        If PreHeatCoilField Is Nothing Then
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

        node.Serialise(Of compZoneHeating)("ZoneHeating", ZoneHeatingField)

        ' The zone is stored as its position in the project's zone list and restored through
        ' SetZone.
        node.SerialiseIndex(Of Zone)("Zone", tpdxGlobals.TheProject.Zones, ZoneField, AddressOf SetZone)
        If node.Type = XmlWrapper.WRType.Read Then
            InitComponents()
        End If

    End Sub


    Private ExchangerField As compExchanger = Nothing

    Private FreshAirFanField As compFan = Nothing
    Private ExtractFanField As compFan = Nothing

    Private CoolingCoilField As compCoolCoil = Nothing
    Private HeatingCoilField As compHeatCoil = Nothing
    Private PreHeatCoilField As compPreHeat = Nothing

    Private ZoneHeatingField As compZoneHeating = Nothing

    Private ZoneField As Zone = Nothing
    Private rm As Resources.ResourceManager
End Class
