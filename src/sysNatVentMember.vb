''' <summary>
''' Represents one zone of a natural-ventilation system, holding the zone reference and a single
''' zone-heating component. The constructor that takes a parent creates and names the heating
''' component, registers it in Components, and applies the BRUKL presets when the parent has exactly
''' one zone. Serialise stores the heating component and the zone, the latter as an entry of the
''' project's zone list, then rebuilds Components after a read. Code that replaces ZoneHeating must
''' call InitComponents itself, as sysNatVent does.
''' </summary>
Public Class sysNatVentMember
    Inherits HVACSystemMember

    Public Sub New()

    End Sub

    ''' <summary>
    ''' The parent is set first because Init reads Parent.Zones.
    ''' </summary>
    Public Sub New(ByVal parent As sysNatVent)
        ParentField = parent
        Init()
    End Sub

    Private Sub Init()
        Me.ZoneHeating = New compZoneHeating(Me)
        Me.ZoneHeating.Name = rm.GetString("LBL_ZoneHeating")

        InitComponents()

        ' sysNatVent.AddZone adds the zone before building the member, so the member for the first
        ' zone sees a count of 1 and later ones see 2 or more.
        If LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio AndAlso Me.Parent.Zones.Count = 1 Then
            InitBRUKL()
        End If
    End Sub

    Public Overrides Sub InitBRUKL()
        Me.HVACType.Type = TPDx.hvacType.Chuwr
        Me.PumpConfigType.Type = enumPumpConfig.VSPMultipleSensorsInSystem
        Me.DemandControlType.Type = TPDx.DemandControlType.None
        Me.CoolingConfigType.Type = hvacTypeCooling.Pacsdt
        Me.DHWConfigType.Type = hvacTypeDHW.DFng
        Me.HeatingConfigType.Type = hvacTypeHeating.BNBNG
        Me.HeatSourceConfigType.Type = hvacHeatSource.LTHWb
        Me.FanType.Type = hvacTypeFan.NBolufcurwa
    End Sub

    Public Overrides Sub InitComponents()
        ' Clearing first stops repeated calls from adding the heating component twice.
        Me.Components.Clear()
        Me.Components.Add(Me.ZoneHeating)

        MyBase.InitComponents()
    End Sub

    Public Overrides Sub InitSpecial(ByVal type As tpdxEnums.InitType)
        Me.ZoneHeating.InitSpecial(type)

        Select Case type
        End Select
    End Sub

    <OurCategory("LBL_Components"), OurDisplayName("LBL_Zone")> _
    Public Overrides Property Zone() As Zone
        Get
            Return ZoneField
        End Get
        Set(ByVal value As Zone)
            Me.ZoneField = value
        End Set
    End Property
    Private ZoneField As Zone = Nothing


    <OurCategory("LBL_Components"), OurDisplayName("LBL_ZoneHeating")> _
    Public Property ZoneHeating() As compZoneHeating
        Get
            Return ZoneHeatingField
        End Get
        Set(ByVal value As compZoneHeating)
            Me.ZoneHeatingField = value
        End Set
    End Property
    Private ZoneHeatingField As compZoneHeating = Nothing

    ''' <summary>
    ''' Callback for SerialiseIndex; it sets the zone field without going through the property.
    ''' </summary>
    Public Sub SetZone(ByVal y As Zone)
        ZoneField = y
    End Sub

    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        MyBase.Serialise(node)

        node.Serialise(Of compZoneHeating)("ZoneHeating", ZoneHeatingField)
        node.SerialiseIndex(Of Zone)("Zone", TheProject.Zones, ZoneField, AddressOf SetZone)
        If node.Type = XmlWrapper.WRType.Read Then InitComponents()
    End Sub

    Dim rm As System.Resources.ResourceManager = My.Resources.ResourceManager
End Class
