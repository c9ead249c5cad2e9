' Models one zone's share of a constant-volume reheat system. It owns the zone heating unit, the
' damper and the zone link, while the central plant parts are passed through to the parent system.
' Constructing with a parent builds and names the local parts, fills the component list and, under
' the UK BR studio client with a single parent zone, applies fixed system type codes. The Radiator
' getter creates the zone heating object on demand or converts an older heat coil into one.
' Serialise reads or writes the local parts and, after a read, rebuilds the component list from
' them.
Option Explicit On
Imports EDSL.Controls

Public Class sysCAVReheatMember
    Inherits HVACSystemMember

    Private RadiatorField As compHeatCoil
    Private ZoneHeatingField As compZoneHeating = Nothing
    Private DamperField As compDamper = Nothing
    Private ZoneField As Zone = Nothing
    Private rm As System.Resources.ResourceManager = My.Resources.ResourceManager

    'Backward compatibility
    Public Sub New()

    End Sub

    Public Sub New(parent As sysCAVReheat)
        MyBase.New()
        ParentField = parent
        ' Init runs after ParentField is set because its single-zone check and the pass-through
        ' properties both go through the parent.
        Init()
    End Sub

    Private ReadOnly Property MySystem() As sysCAVReheat
        Get
            Return CType(ParentField, sysCAVReheat)
        End Get
    End Property

    Private Sub Init()
        ZoneHeatingField = New compZoneHeating(Me)
        DamperField = New compDamper
        ZoneHeatingField.Name = rm.GetString("LBL_ZoneHeating")
        DamperField.Name = rm.GetString("LBL_Damper")
        ' Radiator already holds the object created just above, so InitComponents neither creates
        ' nor converts anything here.
        InitComponents()
        If LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio AndAlso Parent.Zones.Count = 1 Then
            InitBRUKL()
        End If
    End Sub

    Public Overrides Sub InitBRUKL()
        HVACType.Type = TPDx.hvacType.Trcv
        PumpConfigType.Type = enumPumpConfig.CSP
        Me.DemandControlType.Type = TPDx.DemandControlType.None
        CoolingConfigType.Type = hvacTypeCooling.Pacot
        DHWConfigType.Type = hvacTypeDHW.DFng
        HeatingConfigType.Type = hvacTypeHeating.BNBNG
        HeatSourceConfigType.Type = hvacHeatSource.LTHWb
        FanType.Type = hvacTypeFan.NBcmvihchr
    End Sub

    Public Overrides Sub InitComponents()
        ' The list is cleared before adding so repeated calls, such as one after each Serialise
        ' read, don't duplicate entries.
        Components.Clear()
        Components.Add(Radiator)
        Components.Add(DamperField)
        ' Re-points the zone heating at this member when it came from a setter, a file or an old
        ' heat coil rather than from New compZoneHeating(Me).
        If Radiator.ParentObject IsNot Me Then
            Radiator.ParentObject = Me
        End If
        MyBase.InitComponents()
    End Sub

    Public Overrides Sub InitSpecial(type As tpdxEnums.InitType)

    End Sub

    <OurDisplayName("LBL_Zone")> _
    <OurCategory("LBL_Components")> _
    Public Overrides Property Zone() As Zone
        Get
            Return ZoneField
        End Get
        Set(value As Zone)
            ZoneField = value
        End Set
    End Property

    ''' <summary>
    ''' Replacing the damper doesn't update Components; InitComponents must run again for the list
    ''' to hold the new one.
    ''' </summary>
    <OurDisplayName("LBL_Damper")> _
    <OurCategory("LBL_Components")> _
    Public Property Damper() As compDamper
        Get
            Return DamperField
        End Get
        Set(value As compDamper)
            DamperField = value
        End Set
    End Property

    ''' <summary>
    ''' Stored on the parent system, so all members of one system see the same coil and setting it
    ''' here changes it for all of them.
    ''' </summary>
    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_PreHeatCoil")> _
    Public Property PreHeatCoil() As compPreHeat
        Get
            Return MySystem.PreHeatCoil
        End Get
        Set(value As compPreHeat)
            MySystem.PreHeatCoil = value
        End Set
    End Property

    <OurDisplayName("LBL_ZoneHeating")> _
    <OurCategory("LBL_Components")> _
    Public Property Radiator() As compZoneHeating
        Get
            ' An existing zone heating object takes precedence; otherwise an old heat coil is
            ' converted once and dropped, otherwise a new one is created.
            If ZoneHeatingField Is Nothing Then
                If RadiatorField IsNot Nothing Then
                    'Coming from old file version
                    ZoneHeatingField = New compZoneHeating(RadiatorField)
                    RadiatorField = Nothing
                Else
                    ZoneHeatingField = New compZoneHeating(Me)
                End If
            End If
            Return ZoneHeatingField
        End Get
        Set(value As compZoneHeating)
            ZoneHeatingField = value
        End Set
    End Property

    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_ExtractFan")> _
    Public Property ExtractFan() As compFan
        Get
            Return MySystem.ExtractFan
        End Get
        Set(value As compFan)
            MySystem.ExtractFan = value
        End Set
    End Property

    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_FreshAirFan")> _
    Public Property FreshAirFan() As compFan
        Get
            Return MySystem.FreshAirFan
        End Get
        Set(value As compFan)
            MySystem.FreshAirFan = value
        End Set
    End Property

    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_Exchanger")> _
    Public Property Exchanger() As compExchanger
        Get
            Return MySystem.Exchanger
        End Get
        Set(value As compExchanger)
            MySystem.Exchanger = value
        End Set
    End Property

    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_MixingBox")> _
    Public Property Optimiser() As compOptimiser
        Get
            Return MySystem.Optimiser
        End Get
        Set(value As compOptimiser)
            MySystem.Optimiser = value
        End Set
    End Property

    <OurDisplayName("LBL_HeatingCoil")> _
    <OurCategory("LBL_Components")> _
    Public Property HeatingCoil() As compHeatCoil
        Get
            Return MySystem.HeatingCoil
        End Get
        Set(value As compHeatCoil)
            MySystem.HeatingCoil = value
        End Set
    End Property

    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_CoolingCoil")> _
    Public Property CoolingCoil() As compCoolCoil
        Get
            Return MySystem.CoolingCoil
        End Get
        Set(value As compCoolCoil)
            MySystem.CoolingCoil = value
        End Set
    End Property

    Public Overrides Sub ApplyOccupancySchedule(sched As TPD.PlantSchedule)
        'remove these because internal gains are scheduled
        If LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then
            Radiator.TPDObject.RemoveSchedule()
        End If
    End Sub

    ''' <summary>
    ''' Passed to SerialiseIndex as the callback that turns a stored index into a Zone from
    ''' TheProject.Zones on read.
    ''' </summary>
    Public Sub SetZone(y As Zone)
        ZoneField = y
    End Sub

    Public Overrides Sub Serialise(node As XmlWrapper)
        MyBase.Serialise(node)
        ' Keeps older files loading into RadiatorField; the InitComponents call after a read
        ' converts it through Radiator, so a later save writes the field as Nothing.
        node.Serialise(Of compHeatCoil)("Radiator", RadiatorField)
        node.Serialise(Of compZoneHeating)("ZoneHeating", ZoneHeatingField)
        node.Serialise(Of compDamper)("Damper", DamperField)
        node.SerialiseIndex(Of Zone)("Zone", TheProject.Zones, ZoneField, AddressOf SetZone)
        If node.Type = XmlWrapper.WRType.Read Then
            ' A read replaces the local fields, so the component list and the zone heating's
            ' parent link must be rebuilt from the new objects.
            InitComponents()
        End If
    End Sub
End Class
