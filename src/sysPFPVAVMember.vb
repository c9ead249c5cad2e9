''' <summary>
''' Represents one zone's terminal unit within a parent sysPFPVAV system. It owns a terminal heating
''' coil, a damper, a terminal fan and the zone it serves, while the central-plant properties
''' (pre-heat coil, extract and fresh-air fans, exchanger, optimiser, heating and cooling coils)
''' read and write straight through to the parent. Constructing with a parent runs Init, which
''' creates and names the owned components, fills the Components list, and for one launch client
''' with a single-zone parent applies preset configuration types. Serialise reads or writes the
''' owned components and the zone, then rebuilds Components after a read.
''' </summary>
Public Class sysPFPVAVMember
    Inherits HVACSystemMember

    Dim RadiatorField As compHeatCoil = Nothing
    Dim DamperField As compDamper = Nothing
    Dim TerminalFanField As compFan = Nothing
    Dim ZoneField As Zone = Nothing

    Dim rm As System.Resources.ResourceManager = My.Resources.ResourceManager

    ''' <summary>
    ''' Sets no parent and runs no Init, so the owned components stay Nothing and the delegated
    ''' properties have no parent to reach until one is assigned.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal parent As sysPFPVAV)
        ParentField = parent
        Init()
    End Sub

    Private ReadOnly Property MySystem() As sysPFPVAV
        Get
            ' The cast throws if the parent is not a sysPFPVAV, so every delegated property
            ' depends on the parent-taking constructor having supplied the right type.
            Return CType(ParentField, sysPFPVAV)

        End Get

    End Property

    Private Sub Init()
        ' The heating coil and fan receive this member as their owner; the damper is built with no
        ' owner.
        RadiatorField = New compHeatCoil(Me)
        TerminalFanField = New compFan(Me, True, False, False)
        DamperField = New compDamper

        ' Display names come from the resource manager, so they follow the current UI culture.
        Radiator.Name = rm.GetString("LBL_ZoneHeating")
        Damper.Name = rm.GetString("LBL_Damper")
        TerminalFan.Name = rm.GetString("LBL_TerminalFan")

        TerminalFan.SFP = 0.6

        TerminalFan.FanType = tpdxEnums.FanType.AirChangesPerHour

        ' Must run after the three components exist, because it adds those very objects to
        ' Components.
        InitComponents()
        If LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
            ' The preset types apply only when the parent serves exactly one zone; otherwise they
            ' keep whatever values the base class holds.
            If Parent.Zones.Count = 1 Then
                InitBRUKL()
            End If
        End If
    End Sub

    Public Overrides Sub InitBRUKL()
        HVACType.Type = TPDx.hvacType.SdVAV
        PumpConfigType.Type = enumPumpConfig.VSPMultipleSensorsInSystem
        DemandControlType.Type = TPDx.DemandControlType.None
        CoolingConfigType.Type = hvacTypeCooling.VCccac
        DHWConfigType.Type = hvacTypeDHW.DFng
        HeatingConfigType.Type = hvacTypeHeating.BNBNG
        HeatSourceConfigType.Type = hvacHeatSource.LTHWb
        FanType.Type = hvacTypeFan.NBcmvihchr

    End Sub

    Public Overrides Sub InitComponents()
        ' Clearing first means repeated calls, such as the one after a Serialise read, do not
        ' duplicate entries and drop references to replaced component objects.
        Components.Clear()
        Components.Add(Radiator)
        Components.Add(DamperField)
        Components.Add(TerminalFanField)
        ' The base call runs after this member's three components are added.
        MyBase.InitComponents()

    End Sub

    Public Overrides Sub InitSpecial(ByVal type As tpdxEnums.InitType)
        Select Case type
            Case tpdxEnums.InitType.AccessType
            Case tpdxEnums.InitType.Pumps
            Case Else
        End Select

    End Sub

    <OurDisplayName("LBL_Zone"), OurCategory("LBL_Components")> Public Overrides Property Zone() As Zone
        Get
            Return ZoneField
        End Get
        Set(ByVal value As Zone)
            ZoneField = value
        End Set
    End Property

    ''' <summary>
    ''' The value lives on the parent, so a change made through one member is seen by every member
    ''' sharing that parent.
    ''' </summary>
    <OurDisplayName("LBL_PreHeatCoil"), OurCategory("LBL_Components")> Public Property PreHeatCoil() As compPreHeat
        Get
            Return MySystem.PreHeatCoil
        End Get
        Set(ByVal value As compPreHeat)
            MySystem.PreHeatCoil = value
        End Set
    End Property

    <OurDisplayName("LBL_Damper"), OurCategory("LBL_Components")> Public Property Damper() As compDamper
        Get
            Return DamperField
        End Get
        Set(ByVal value As compDamper)
            DamperField = value
        End Set
    End Property

    <OurDisplayName("LBL_TerminalHeatingCoil"), OurCategory("LBL_Components")> Public Property [Radiator]() As compHeatCoil
        Get
            Return RadiatorField
        End Get
        Set(ByVal value As compHeatCoil)
            RadiatorField = value
        End Set
    End Property

    <OurDisplayName("LBL_TerminalFan"), OurCategory("LBL_Components")> Public Property TerminalFan() As compFan
        Get
            Return TerminalFanField
        End Get
        Set(ByVal value As compFan)
            TerminalFanField = value
        End Set
    End Property

    <OurDisplayName("LBL_ExtractFan"), OurCategory("LBL_Components")> Public Property ExtractFan() As compFan
        Get
            Return MySystem.ExtractFan
        End Get
        Set(ByVal value As compFan)
            MySystem.ExtractFan = value
        End Set
    End Property

    <OurDisplayName("LBL_FreshAirFan"), OurCategory("LBL_Components")> Public Property FreshAirFan() As compFan
        Get
            Return MySystem.FreshAirFan
        End Get
        Set(ByVal value As compFan)
            MySystem.FreshAirFan = value
        End Set
    End Property

    <OurDisplayName("LBL_Exchanger"), OurCategory("LBL_Components")> Public Property Exchanger() As compExchanger
        Get
            Return MySystem.Exchanger
        End Get
        Set(ByVal value As compExchanger)
            MySystem.Exchanger = value
        End Set
    End Property

    <OurDisplayName("LBL_MixingBox"), OurCategory("LBL_Components")> Public Property Optimiser() As compOptimiser
        Get
            Return MySystem.Optimiser
        End Get
        Set(ByVal value As compOptimiser)
            MySystem.Optimiser = value
        End Set
    End Property

    <OurDisplayName("LBL_HeatingCoil"), OurCategory("LBL_Components")> Public Property HeatingCoil() As compHeatCoil
        Get
            Return MySystem.HeatingCoil
        End Get
        Set(ByVal value As compHeatCoil)
            MySystem.HeatingCoil = value
        End Set
    End Property

    <OurDisplayName("LBL_CoolingCoil"), OurCategory("LBL_Components")> Public Property CoolingCoil() As compCoolCoil
        Get
            Return MySystem.CoolingCoil
        End Get
        Set(ByVal value As compCoolCoil)
            MySystem.CoolingCoil = value
        End Set
    End Property


    ''' <summary>
    ''' Passed as the callback to SerialiseIndex so the zone can be assigned during a read without
    ''' going through the Zone property.
    ''' </summary>
    Public Sub SetZone(ByVal y As Zone)
        ZoneField = y

    End Sub

    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        MyBase.Serialise(node)
        node.Serialise(Of compHeatCoil)("Radiator", RadiatorField)
        node.Serialise(Of compDamper)("Damper", DamperField)
        node.Serialise(Of compFan)("TerminalFan", TerminalFanField)
        ' Writes the zone against the project's zone list and, on read, restores it through
        ' SetZone.
        node.SerialiseIndex(Of Zone)("Zone", TheProject.Zones, ZoneField, AddressOf SetZone)

        ' A read may replace the component fields with new objects, so Components is rebuilt to
        ' point at them.
        If node.Type = XmlWrapper.WRType.Read Then
            InitComponents()
        End If

    End Sub

End Class
