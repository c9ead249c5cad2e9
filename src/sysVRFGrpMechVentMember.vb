' Models one zone's share of a VRF group mechanical ventilation system. The member owns its own
' cooling coil, heating coil, damper and fan. The pre-heat coil, extract fan, fresh air fan and
' exchanger are read and written through the parent system, so every member of that parent sees
' the same objects. The parent constructor sets the parent, then Init builds the owned parts,
' registers them in Components and, in BRUKL mode with one zone, applies preset types. Serialise
' saves or loads the owned parts and the zone, and after a read it rebuilds Components.
Imports System.Resources

Public Class sysVRFGrpMechVentMember
    Inherits HVACSystemMember
    ''' <summary>
    ''' Components holds references to these fields, so swapping one through its setter leaves the
    ''' old object in Components until InitComponents runs again.
    ''' </summary>
    Private CoolingCoilField As compCoolCoil = Nothing
    Private HeatingCoilField As compHeatCoil = Nothing
    Private FanField As compFan = Nothing
    Private DamperField As compDamper = Nothing
    Private ZoneField As Zone = Nothing
    Private rm As ResourceManager = My.Resources.Resources.ResourceManager

    ''' <summary>
    ''' Sets no parent and calls no Init, so every field stays Nothing until assigned, for example
    ''' by a Serialise read.
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Properties that reach the parent's shared parts need a parent. If ParentField is Nothing
    ''' they fail, and if it is another system type the cast throws.
    ''' </summary>
    Private ReadOnly Property MySystem As sysVRFGrpMechVent
        Get
            Return CType(ParentField, sysVRFGrpMechVent)
        End Get
    End Property
    Public Sub New(parent As sysVRFGrpMechVent)

        ' Must come before Init, because Init reads Parent.Zones for the BRUKL check.
        ParentField = parent
        Init()

    End Sub
    Private Sub Init()
        CoolingCoilField = New compCoolCoil(Me)
        HeatingCoilField = New compHeatCoil(Me)
        DamperField = New compDamper
        FanField = New compFan(Me, True, True, False)

        ' Both coils take the same DX coil label, so the label alone does not tell them apart.
        CoolingCoilField.Name = rm.GetString("LBL_DXCoil")
        HeatingCoilField.Name = rm.GetString("LBL_DXCoil")
        FanField.SFP = 0.6

        FanField.FanType = tpdxEnums.FanType.Sized

        ' Runs before the BRUKL check, so Components is filled whether or not the presets apply.
        InitComponents()

        'Only do this init when in BRUKL mode and there is only one zone in this hvacSys
        If LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio AndAlso Parent.Zones.Count() = 1 Then
            InitBRUKL()
        End If

    End Sub
    ''' <summary>
    ''' Sets fixed classification values only and does not read or change any component.
    ''' </summary>
    Public Overrides Sub InitBRUKL()
        HVACType.Type = Global.TPDx.hvacType.Chuad 'Other
        PumpConfigType.Type = enumPumpConfig.VSPMultipleSensorsInSystem

        DemandControlType.Type = Global.TPDx.DemandControlType.None

        CoolingConfigType.Type = hvacTypeCooling.VCccac
        DHWConfigType.Type = hvacTypeDHW.DFng
        HeatingConfigType.Type = hvacTypeHeating.BNBNG
        HeatSourceConfigType.Type = hvacHeatSource.LTHWb
        FanType.Type = hvacTypeFan.NBaocs 'Assume Constant speed
    End Sub
    Public Overrides Sub InitComponents()
        ' Clearing first lets repeated calls, such as the one after a Serialise read, avoid adding
        ' each part twice.
        Components.Clear()
        Components.Add(CoolingCoilField)
        Components.Add(HeatingCoilField)
        Components.Add(DamperField)
        Components.Add(FanField)
        MyBase.InitComponents()
    End Sub
    Public Overrides Sub InitSpecial(ByVal type As tpdxEnums.InitType)
    End Sub
    <OurDisplayName("LBL_Zone"), OurCategory("LBL_Components")>
    Public Overrides Property Zone As Zone
        Get
            Return ZoneField
        End Get
        Set
            ZoneField = Value
        End Set
    End Property
    <OurDisplayName("LBL_DXTerminalFan"), OurCategory("LBL_Components")>
    Public Property Fan As compFan
        Get
            ' Only the fan is recreated on demand, with the same arguments as Init. The other
            ' getters can return Nothing.
            If FanField Is Nothing Then
                FanField = New compFan(Me, True, True, False)
            End If
            Return FanField
        End Get
        Set
            FanField = Value
        End Set
    End Property
    <OurDisplayName("LBL_DXHeating"), OurCategory("LBL_Components")>
    Public Property HeatingCoil As compHeatCoil
        Get
            Return HeatingCoilField
        End Get
        Set
            HeatingCoilField = Value
        End Set
    End Property
    <OurDisplayName("LBL_DXCooling"), OurCategory("LBL_Components")>
    Public Property CoolingCoil As compCoolCoil
        Get
            Return CoolingCoilField
        End Get
        Set
            CoolingCoilField = Value
        End Set
    End Property
    <OurDisplayName("LBL_PreHeatCoil"), OurCategory("LBL_Components")>
    Public Property PreHeatCoil As compPreHeat
        Get
            Return MySystem.PreHeatCoil
        End Get
        Set
            MySystem.PreHeatCoil = Value
        End Set
    End Property
    <OurDisplayName("LBL_Damper"), OurCategory("LBL_Components")>
    Public Property Damper As compDamper
        Get
            Return DamperField
        End Get
        Set
            DamperField = Value
        End Set
    End Property

    <OurDisplayName("LBL_ExtractFan"), OurCategory("LBL_Components")>
    Public Property ExtractFan As compFan
        Get
            Return MySystem.ExtractFan
        End Get
        Set
            MySystem.ExtractFan = Value
        End Set
    End Property
    <OurDisplayName("LBL_FreshAirFan"), OurCategory("LBL_Components")>
    Public Property FreshAirFan As compFan
        Get
            Return MySystem.FreshAirFan
        End Get
        Set
            MySystem.FreshAirFan = Value
        End Set
    End Property

    <OurDisplayName("LBL_Exchanger"), OurCategory("LBL_Components")>
    Public Property Exchanger As compExchanger
        Get
            Return MySystem.Exchanger
        End Get
        Set
            MySystem.Exchanger = Value
        End Set
    End Property
    ''' <summary>
    ''' Passed to SerialiseIndex as the callback that sets the zone found on read.
    ''' </summary>
    Public Sub SetZone(ByVal y As Zone)
        ZoneField = y
    End Sub
    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        MyBase.Serialise(node)
        ' These tag names must stay the same for saved files to read back into the same fields.
        node.Serialise(Of compCoolCoil)("CoolingCoil", CoolingCoilField)
        node.Serialise(Of compHeatCoil)("HeatingCoil", HeatingCoilField)
        node.Serialise(Of compFan)("Fan", FanField)
        node.Serialise(Of compDamper)("Damper", DamperField)
        ' The zone is stored as its position in TheProject.Zones rather than as a copy.
        node.SerialiseIndex(Of Zone)("Zone", TheProject.Zones, ZoneField, AddressOf SetZone)
        If node.Type = XmlWrapper.WRType.Read Then
            ' Rebuilds Components so the list refers to the fields as they stand after reading.
            InitComponents()
        End If
    End Sub
End Class
