''' <summary>
''' Models one member of a mechanical ventilation system as a set of components: a heat exchanger,
''' fresh-air and extract fans, zone heating and a pre-heat coil, each shown in a property grid
''' under a components category. The constructor that takes a parent builds these components with
''' default names, specific fan power and efficiency values. It then registers them in the inherited
''' Components list through InitComponents. Two Part L settings are stored on the parent sysMechVent
''' rather than here. Serialise writes or reads each component and the zone, and rebuilds the
''' Components list after a read.
''' </summary>
Public Class sysMechVentMember
    Inherits HVACSystemMember

    Private ExchangerField As compExchanger = Nothing
    Private FreshAirFanField As compFan = Nothing
    Private ExtractFanField As compFan = Nothing
    Private ZoneHeatingField As compZoneHeating = Nothing
    ''' <summary>
    ''' Init does not create this field; the PreHeatCoil getter or Serialise creates it on first
    ''' use.
    ''' </summary>
    Private PreHeatCoilField As compPreHeat = Nothing
    Private ZoneField As Zone = Nothing
    Private rm As System.Resources.ResourceManager = My.Resources.ResourceManager

    ''' <summary>
    ''' Leaves every component field Nothing and sets no parent, because only the parent-taking
    ''' constructor calls Init.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal parent As sysMechVent)
        MyBase.New()
        Me.ParentField = parent
        Me.Init()
    End Sub

    Private Sub Init()
        ExchangerField = New compExchanger
        FreshAirFanField = New compFan(Me, False, True, True)
        ExtractFanField = New compFan(Me, False, True, True)
        ZoneHeatingField = New compZoneHeating(Me)

        ExchangerField.Name = rm.GetString("LBL_Exchanger")
        FreshAirFanField.Name = rm.GetString("LBL_FreshAirFan")
        ExtractFanField.Name = rm.GetString("LBL_ExtractFan")
        ZoneHeatingField.Name = rm.GetString("LBL_ZoneHeating")

        ' Starting fan specific power values; InitSpecial's notional case later lowers them to 1.0
        ' and 0.8.
        Me.FreshAirFanField.SFP = 1.2
        Me.FreshAirFan.FanType = tpdxEnums.FanType.Sized
        Me.ExtractFanField.SFP = 0.9
        Me.ExtractFan.FanType = tpdxEnums.FanType.Sized
        Me.Exchanger.SensibleEfficiency = 0.7

        ' InitComponents reads PreHeatCoil through its getter, so the pre-heat coil exists once
        ' Init finishes.
        Me.InitComponents()
        ' The parent must already be set, as the constructor does, because this reads its zone
        ' count; the BRUKL defaults apply only for that launch client with exactly one zone.
        If tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio AndAlso _
           Me.Parent.Zones.Count = 1 Then
            InitBRUKL()
        End If
    End Sub

    Public Overrides Sub InitBRUKL()
        Me.HVACType.Type = Global.TPDx.hvacType.Chuwr                    ' L1 Plant type
        Me.PumpConfigType.Type = enumPumpConfig.VSPMultipleSensorsInSystem '3) L4 Pump Control
        Me.DemandControlType.Type = Global.TPDx.DemandControlType.None
        Me.CoolingConfigType.Type = hvacTypeCooling.VCccac
        Me.DHWConfigType.Type = hvacTypeDHW.DFng
        Me.HeatingConfigType.Type = hvacTypeHeating.BNBNG
        Me.HeatSourceConfigType.Type = hvacHeatSource.LTHWb
        Me.FanType.Type = hvacTypeFan.NBaocs                 'L5: Off-peak cooling
    End Sub

    Public Overrides Sub InitComponents()
        ' Clearing first lets this run repeatedly, as Serialise does, without adding duplicate
        ' entries.
        Me.Components.Clear()
        Me.Components.Add(Me.ExchangerField)
        Me.Components.Add(Me.FreshAirFanField)
        Me.Components.Add(Me.ExtractFanField)
        Me.Components.Add(Me.ZoneHeatingField)
        ' Uses the property rather than the field so that a missing coil is created instead of
        ' adding Nothing to the list.
        Me.Components.Add(Me.PreHeatCoil)
        ' The base call runs only after this member's five components are in the list.
        MyBase.InitComponents()
    End Sub

    ''' <summary>
    ''' The pre-heat coil is not passed the init type here.
    ''' </summary>
    Public Overrides Sub InitSpecial(ByVal type As tpdxEnums.InitType)
        Exchanger.InitSpecial(type)
        FreshAirFan.InitSpecial(type)
        ExtractFan.InitSpecial(type)
        ZoneHeating.InitSpecial(type)
        ' The SFP overrides come after the fans' own InitSpecial calls, so they are the last
        ' values set for a notional system.
        Select Case type
            Case tpdxEnums.InitType.Notional
                FreshAirFan.SFP = 1.0
                ExtractFan.SFP = 0.8
        End Select
    End Sub

    <OurCategory("LBL_Components"), OurDisplayName("LBL_PreHeatCoil")> _
        Public Property PreHeatCoil() As compPreHeat
        Get
            ' Lazy creation: reading this property never returns Nothing.
            If PreHeatCoilField Is Nothing Then
                PreHeatCoilField = New compPreHeat
            End If
            Return PreHeatCoilField
        End Get
        Set(ByVal value As compPreHeat)
            PreHeatCoilField = value
        End Set
    End Property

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

    <OurCategory("LBL_Components"), OurDisplayName("LBL_Exchanger")> _
    Public Property Exchanger() As compExchanger
        Get
            Return ExchangerField
        End Get
        Set(ByVal value As compExchanger)
            ExchangerField = value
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

    <OurCategory("LBL_Components"), OurDisplayName("LBL_ZoneHeating")> _
    Public Property ZoneHeating() As compZoneHeating
        Get
            Return ZoneHeatingField
        End Get
        Set(ByVal value As compZoneHeating)
            ZoneHeatingField = value
        End Set
    End Property

    <ComponentModel.DisplayName("Part L: Fresh Air is Heated"), OurCategory("LBL_System"), _
     ComponentModel.Description("If this value is set to true, Extract Fan Type can be disregarded.")> _
    Public Property FreshAirIsHeated() As Boolean
        Get
            ' DirectCast fails with an exception if Parent is Nothing or is not a sysMechVent, for
            ' both the getter and the setter.
            Return DirectCast(Me.Parent, sysMechVent).FreshAirIsHeated
        End Get
        Set(ByVal Value As Boolean)
            DirectCast(Me.Parent, sysMechVent).FreshAirIsHeated = Value
        End Set
    End Property

    <OurCategory("LBL_System"), ComponentModel.DisplayName("Part L: Extract Fan Type")> _
    Public Property ExtractFanType() As tpdxEnums.ExtractFanType
        Get
            Return DirectCast(Me.Parent, sysMechVent).ExtractFanType
        End Get
        Set(ByVal Value As tpdxEnums.ExtractFanType)
            DirectCast(Me.Parent, sysMechVent).ExtractFanType = Value
        End Set
    End Property

    Public Overrides Sub ApplyOccupancySchedule(ByVal sched As TPD.PlantSchedule)
        ' Only the two fans take the occupancy schedule; the other components are left unchanged.
        Me.FreshAirFan.TPDObject.SetSchedule(sched)
        Me.ExtractFan.TPDObject.SetSchedule(sched)
    End Sub

    ''' <summary>
    ''' Passed as the callback to SerialiseIndex, which assigns the zone when reading.
    ''' </summary>
    Public Sub SetZone(ByVal y As Zone)
        Me.ZoneField = y
    End Sub

    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        ' Guarantees that a coil is written, and that the Components list includes it, before the
        ' base serialises.
        If Me.PreHeatCoilField Is Nothing Then
            Me.PreHeatCoilField = New compPreHeat
            InitComponents()
        End If

        MyBase.Serialise(node)

        node.Serialise(Of compExchanger)("Exchanger", Me.ExchangerField)
        node.Serialise(Of compFan)("FreshAirFan", Me.FreshAirFanField)
        node.Serialise(Of compFan)("ExtractFan", Me.ExtractFanField)
        node.Serialise(Of compZoneHeating)("ZoneHeating", Me.ZoneHeatingField)
        node.Serialise(Of compPreHeat)("PreHeatCoil", Me.PreHeatCoilField)
        ' The zone is stored by its position in the project's zone list rather than as a copy, and
        ' SetZone restores it on read.
        node.SerialiseIndex(Of Zone)("Zone", tpdxGlobals.TheProject.Zones, Me.ZoneField, AddressOf Me.SetZone)
        ' After a read the fields may hold newly loaded objects, so the Components list is rebuilt
        ' to refer to them.
        If node.Type = XmlWrapper.WRType.Read Then
            InitComponents()
        End If
    End Sub
End Class
