''' <summary>
''' Models one zone's part of a heating-and-ventilation system. It owns a damper, a zone heater and
''' a zone reference, and passes the pre-heat coil, supply fan, exchanger, optimiser and heating
''' coil through to the parent system, so every member shares those components. The parent
''' constructor sets ParentField first; Init then builds the owned components and InitComponents
''' lists them. Serialise writes the owned components and the zone index, and leaves the component
''' list for the system to rebuild.
''' </summary>
Public Class npoHeatingVentilationMember
    Inherits HVACSystemMember
#Region "Basic Fields"
    Private DamperField As compDamper = Nothing
    Private ZoneHeatingField As compZoneHeating = Nothing
    Private ZoneField As Zone = Nothing
#End Region
    ''' <summary>
    ''' Resource lookup for the component names and for the zone heater's type label.
    ''' </summary>
    Private rm As System.Resources.ResourceManager = My.Resources.ResourceManager
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal bNotional As Boolean)
        Init(bNotional)
    End Sub
    ''' <summary>
    ''' ParentField must be set before Init, because Init calls InitComponents, which reads
    ''' ZoneHeating, and that getter reads Parent.Type.
    ''' </summary>
    Public Sub New(ByVal parent As npoHeatingVentilation, Optional ByVal bNotional As Boolean = False)
        ParentField = parent
        Init(bNotional)
    End Sub

#Region "Basic Properties"
    Private ReadOnly Property MyParent() As npoHeatingVentilation
        Get
            Return Parent
        End Get
    End Property
#End Region

#Region "Basic Methods"
    Private Sub Init(ByVal bNotional As Boolean)
        ' Both owned components are created fresh here, so the lazy constructor in the ZoneHeating
        ' getter runs only when ZoneHeatingField is Nothing.
        DamperField = New compDamper
        ZoneHeatingField = New compZoneHeating
        DamperField.Name = rm.GetString("LBL_Damper")
        ZoneHeatingField.Name = rm.GetString("LBL_ZoneHeating")
        InitComponents()
    End Sub
    Public Overrides Sub InitSpecial(ByVal type As tpdxEnums.InitType)
    End Sub
    Public Overrides Sub InitComponents()
        Components.Clear()
        Components.Add(DamperField)
        ' Goes through the ZoneHeating property rather than the field, so the heater's Type label
        ' is refreshed from the parent's system type each time the list is rebuilt.
        Components.Add(ZoneHeating)
        MyBase.InitComponents()
    End Sub
#End Region

#Region "Project Tree"
    ''' <summary>
    ''' Properties below that go through MySystem read and write the parent's own components, so a
    ''' change made through one member is seen by every member of that system.
    ''' </summary>
    Private ReadOnly Property MySystem() As npoHeatingVentilation
        Get
            Return CType(ParentField, npoHeatingVentilation)
        End Get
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
    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_PreHeatCoil")> _
    Public Property PreHeatCoil() As compPreHeat
        Get
            Return MySystem.PreHeatCoil
        End Get
        Set(ByVal value As compPreHeat)
            MySystem.PreHeatCoil = value
        End Set
    End Property
    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_Damper")> _
    Public Property Damper() As compDamper
        Get
            Return DamperField
        End Get
        Set(ByVal value As compDamper)
            DamperField = value
        End Set
    End Property
    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_SupplyFan")> _
    Public Property SupplyFan() As compFan
        Get
            Return MySystem.SupplyFan
        End Get
        Set(ByVal value As compFan)
            MySystem.SupplyFan = value
        End Set
    End Property
    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_Exchanger")> _
    Public Property Exchanger() As compExchanger
        Get
            Return MySystem.Exchanger
        End Get
        Set(ByVal value As compExchanger)
            MySystem.Exchanger = value
        End Set
    End Property
    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_MixingBox")> _
    Public Property Optimiser() As compOptimiser
        Get
            Return MySystem.Optimiser
        End Get
        Set(ByVal value As compOptimiser)
            MySystem.Optimiser = value
        End Set
    End Property
    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_ZoneHeating")> _
    Public Property ZoneHeating() As compZoneHeating
        Get
            ' Type is overwritten on every read: a sysBaseline9 parent gets the LBL_Furnace label
            ' and any other parent gets LBL_DirectElectric, so a value assigned to Type directly
            ' lasts only until the next read.
            If ZoneHeatingField Is Nothing Then ZoneHeatingField = New compZoneHeating(Me)
            If Parent.Type = tpdxEnums.SystemType.sysBaseline9 Then
                ZoneHeatingField.Type = rm.GetString("LBL_Furnace")
            Else
                ZoneHeatingField.Type = rm.GetString("LBL_DirectElectric")
            End If
            Return ZoneHeatingField
        End Get
        Set(ByVal value As compZoneHeating)
            ZoneHeatingField = value
        End Set
    End Property
    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_HeatingCoil")> _
    Public Property HeatingCoil() As compHeatCoil
        Get
            Return MySystem.HeatingCoil
        End Get
        Set(ByVal value As compHeatCoil)
            MySystem.HeatingCoil = value
        End Set
    End Property
#End Region

#Region "TPD Stuff"
    ''' <summary>
    ''' The schedule argument is not used. Outside UKBRStudio the zone heater's plant object has its
    ''' schedule removed, and under UKBRStudio it is left untouched.
    ''' </summary>
    Public Overrides Sub ApplyOccupancySchedule(ByVal sched As TPD.PlantSchedule)
        If tpdxGlobals.LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then
            ZoneHeating.TPDObject.RemoveSchedule()
        End If
    End Sub
#End Region

#Region "Serialisation"
    Public Sub SetZone(ByVal y As Zone)
        ZoneField = y
    End Sub
    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        MyBase.Serialise(node)
        node.Serialise("Damper", DamperField)
        node.Serialise("ZoneHeating", ZoneHeatingField)
        ' The zone is stored as its position in the project's zone collection and, on read, is
        ' handed back through SetZone.
        node.SerialiseIndex("Zone", tpdxGlobals.TheProject.Zones, ZoneField, AddressOf SetZone)
        ' The system rebuilds the component list after reading, once it has set Parent, which
        ' ZoneHeating reads.
    End Sub
#End Region
End Class
