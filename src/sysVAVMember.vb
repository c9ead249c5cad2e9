''' <summary>
''' This basically represents a VAV Zone Unit
''' taking the settings from the parent system.
''' </summary>
Public Class sysVAVMember
    Inherits HVACSystemMember
    Private rm As Resources.ResourceManager = My.Resources.ResourceManager

    ''' <summary>
    ''' The parameterless constructor leaves ParentField unset and skips Init, so MySystem and every
    ''' property that delegates to it fail until a parent is assigned, and Damper stays Nothing
    ''' until it is set or read from a saved file.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal parent As sysVAV)
        ' The parent must be assigned before Init runs, because Init reads Parent.Zones and builds
        ' the zone heater against this member.
        Me.ParentField = parent
        Init()
    End Sub

    ''' <summary>
    ''' The pre-heat coil, fans, exchanger, optimiser and both coils below live on this sysVAV, so a
    ''' change made through one member is seen by every member of the same system.
    ''' </summary>
    Private ReadOnly Property MySystem() As sysVAV
        Get
            Return CType(ParentField, sysVAV)
        End Get
    End Property

    Private Sub Init()
        ' RadiatorField only holds this coil briefly: the Radiator access on the next lines wraps
        ' it into a compZoneHeating and clears it.
        RadiatorField = New compHeatCoil(Me)
        DamperField = New compDamper
        Radiator.Name = rm.GetString("LBL_ZoneHeating")
        DamperField.Name = rm.GetString("LBL_Damper")

        InitComponents()
        ' The fixed BRUKL settings are applied only for UKBRStudio and only when the parent system
        ' has exactly one zone.
        If LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio AndAlso Parent.Zones.Count = 1 Then
            Me.InitBRUKL()
        End If
    End Sub

    ''' <summary>
    ''' Every configuration type is set to a fixed value; none is derived from the zone or the
    ''' system.
    ''' </summary>
    Public Overrides Sub InitBRUKL()

        HVACType.Type = Global.TPDx.hvacType.SdVAV

        'Pump config - Hardcoded
        PumpConfigType.Type = enumPumpConfig.VSPMultipleSensorsInSystem

        'Demand control - Hardcoded
        Me.DemandControlType.Type = Global.TPDx.DemandControlType.None

        'Cooling 
        CoolingConfigType.Type = hvacTypeCooling.VCccac

        'DHW
        DHWConfigType.Type = hvacTypeDHW.DFng

        'Heating
        HeatingConfigType.Type = hvacTypeHeating.BNBNG
        HeatSourceConfigType.Type = hvacHeatSource.LTHWb

        'Fan Type
        FanType.Type = hvacTypeFan.NBcmvihchr 'Type of fans used for constant flow, multizone systems(defaults to this type from TPD file)
    End Sub

    Public Overrides Sub InitComponents()
        ' Clearing first lets this run both from Init and again after a read without duplicating
        ' entries; the radiator and damper come before anything the base class adds.
        Components.Clear()
        Components.Add(Radiator)
        Components.Add(DamperField)
        MyBase.InitComponents()
    End Sub

    Public Overrides Sub InitSpecial(ByVal type As tpdxEnums.InitType)
        ' Both owned components get the same init type; the system-level components are not
        ' initialised here.
        Radiator.InitSpecial(type)
        Damper.InitSpecial(type)
        Select Case type
            Case tpdxEnums.InitType.WinterDesign

            Case tpdxEnums.InitType.SummerDesign

        End Select
    End Sub

    ''' <summary>
    ''' Set directly by the property or, during a read, through SetZone.
    ''' </summary>
    Private ZoneField As Zone = Nothing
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



    Private DamperField As compDamper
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

    ''' <summary>
    ''' Holds a saved compHeatCoil only until the Radiator getter converts it; it is filled by Init
    ''' or by reading the "Radiator" node.
    ''' </summary>
    Private RadiatorField As compHeatCoil = Nothing

    Private ZoneHeatingField As compZoneHeating = Nothing
    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_ZoneHeating")> _
    Public Property Radiator() As compZoneHeating
        Get
            ' On first access the zone heater is created lazily: a loaded or newly built
            ' compHeatCoil is wrapped and RadiatorField is cleared so the conversion happens once,
            ' otherwise a fresh heater is made for this member.
            If ZoneHeatingField Is Nothing Then
                If RadiatorField IsNot Nothing Then
                    'Doing a load, recover from saved value
                    ZoneHeatingField = New compZoneHeating(RadiatorField)
                    RadiatorField = Nothing
                Else
                    ZoneHeatingField = New compZoneHeating(Me)
                End If
            End If
            Return ZoneHeatingField
        End Get
        Set(ByVal value As compZoneHeating)
            ZoneHeatingField = value
        End Set
    End Property


    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_ExtractFan")> _
    Public Property ExtractFan() As compFan
        Get
            Return MySystem.ExtractFan
        End Get
        Set(ByVal value As compFan)
            MySystem.ExtractFan = value
        End Set
    End Property

    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_FreshAirFan")> _
    Public Property FreshAirFan() As compFan
        Get
            Return MySystem.FreshAirFan
        End Get
        Set(ByVal value As compFan)
            MySystem.FreshAirFan = value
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
    <OurDisplayName("LBL_HeatingCoil")> _
    Public Property HeatingCoil() As compHeatCoil
        Get
            Return MySystem.HeatingCoil
        End Get
        Set(ByVal value As compHeatCoil)
            MySystem.HeatingCoil = value
        End Set
    End Property

    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_CoolingCoil")> _
    Public Property CoolingCoil() As compCoolCoil
        Get
            Return MySystem.CoolingCoil
        End Get
        Set(ByVal value As compCoolCoil)
            MySystem.CoolingCoil = value
        End Set
    End Property

    ''' <summary>
    ''' Outside UKBRStudio the zone heater's schedule is removed from its TPD object; under
    ''' UKBRStudio nothing changes.
    ''' </summary>
    Public Overrides Sub ApplyOccupancySchedule(ByVal sched As TPD.PlantSchedule)
        If LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then
            Radiator.TPDObject.RemoveSchedule()
        End If
    End Sub

    ''' <summary>
    ''' Used as the callback for SerialiseIndex, so a saved index is resolved to the matching zone
    ''' in TheProject.Zones.
    ''' </summary>
    Public Sub SetZone(ByVal y As Zone)
        ZoneField = y
    End Sub

    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        MyBase.Serialise(node)
        ' The field order must match between write and read; RadiatorField is usually Nothing on
        ' write, and a value read back is converted later by the Radiator getter.
        node.Serialise(Of compHeatCoil)("Radiator", RadiatorField)
        node.Serialise(Of compZoneHeating)("ZoneHeating", ZoneHeatingField)
        node.Serialise(Of compDamper)("Damper", DamperField)
        node.SerialiseIndex(Of Zone)("Zone", TheProject.Zones, ZoneField, AddressOf SetZone)

        ' After a read the component objects have been replaced, so the list is rebuilt;
        ' InitComponents reads Radiator, which triggers the conversion of a loaded coil.
        If node.Type = XmlWrapper.WRType.Read Then
            InitComponents()
        End If
    End Sub

End Class
