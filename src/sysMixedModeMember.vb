''' <summary>
''' Models one zone's share of a mixed-mode system: a heat exchanger, fresh-air, extract and
''' terminal fans, cooling, heating and pre-heat coils, plus the zone they serve. The constructor
''' that takes a parent builds and names the components, sets default efficiency and specific fan
''' power values, then registers them in Components. InitComponents must be rerun whenever a
''' component instance is replaced, so that the list stays in step with the fields. Serialise writes
''' or reads each component under a fixed key, stores the zone as an entry of the project's zone
''' list, and rebuilds Components after a read.
''' </summary>
Public Class sysMixedModeMember
    Inherits HVACSystemMember

    ''' <summary>
    ''' Leaves the parent and every component field unset; only the pre-heat coil can appear later
    ''' without further setup, through its lazy getter.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' The parent must be set before Init, because Init reads Parent.Zones to decide whether to
    ''' apply the BRUKL presets.
    ''' </summary>
    Public Sub New(ByVal parent as sysMixedMode)
        ParentField = parent
        Init()
    End Sub

    ''' <summary>
    ''' rm is a field initialiser, so it is already available when the constructor calls this. The
    ''' order is create, then name, then set defaults, then register the components.
    ''' </summary>
    Private Sub Init()
        Me.Exchanger = New compExchanger
        Me.FreshAirFan = New compFan(Me, False, True, True)
        Me.ExtractFan = New compFan(Me, False, True, True)
        Me.TerminalFan = New compFan(Me, False, True, False)
        Me.CoolingCoil = New compCoolCoil(Me)
        Me.HeatingCoil = New compHeatCoil(Me)

        Me.Exchanger.Name = rm.GetString("LBL_Exchanger")
        Me.FreshAirFan.Name = rm.GetString("LBL_FreshAirFan")
        Me.ExtractFan.Name = rm.GetString("LBL_ExtractFan")
        Me.TerminalFan.Name = rm.GetString("LBL_TerminalFan")
        Me.CoolingCoil.Name = rm.GetString("LBL_TerminalCoolingCoil")
        Me.HeatingCoil.Name = rm.GetString("LBL_TerminalHeatingCoil")

        'Default values
        Me.Exchanger.SensibleEfficiency = 0.7
        ' Default SFPs are 1.2 for the fresh-air fan, 0.9 for the extract fan and 0.6 for the
        ' terminal fan; InitSpecial replaces them with 1.0, 0.8 and 0.5 in the Notional case.
        Me.FreshAirFan.SFP = 1.2
        Me.FreshAirFan.FanType = tpdxEnums.FanType.Sized
        Me.ExtractFan.SFP = 0.9
        Me.ExtractFan.FanType = tpdxEnums.FanType.Sized
        Me.TerminalFan.SFP = 0.6
        Me.TerminalFan.FanType = tpdxEnums.FanType.Sized

        ' This must follow component creation, because InitComponents adds whatever instances the
        ' fields hold at that moment.
        InitComponents()

        ' The presets apply only when the parent holds exactly one zone at construction time; with
        ' two or more zones, the defaults above stay.
        If LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio AndAlso Me.Parent.Zones.Count = 1 Then
            InitBRUKL()
        End If
    End Sub

    Public Overrides Sub InitBRUKL()
        Me.HVACType.Type = TPDx.hvacType.Fcs
        Me.PumpConfigType.Type = enumPumpConfig.VSPMultipleSensorsInSystem
        Me.DemandControlType.Type = TPDx.DemandControlType.None
        Me.CoolingConfigType.Type = hvacTypeCooling.Pacsdt
        Me.DHWConfigType.Type = hvacTypeDHW.DFng
        Me.HeatingConfigType.Type = hvacTypeHeating.BNBNG
        Me.HeatSourceConfigType.Type = hvacHeatSource.LTHWb
        Me.FanType.Type = hvacTypeFan.NBcmvihchr
    End Sub

    ''' <summary>
    ''' Clearing first means repeated calls never duplicate entries. PreHeatCoil is read through its
    ''' property, which creates an instance on demand, so that entry is never Nothing. The base call
    ''' runs only after the list is complete.
    ''' </summary>
    Public Overrides Sub InitComponents()
        Me.Components.Clear()
        Me.Components.Add(Me.Exchanger)
        Me.Components.Add(Me.FreshAirFan)
        Me.Components.Add(Me.ExtractFan)
        Me.Components.Add(Me.TerminalFan)
        Me.Components.Add(Me.CoolingCoil)
        Me.Components.Add(Me.HeatingCoil)
        Me.Components.Add(Me.PreHeatCoil)

        MyBase.InitComponents()
    End Sub

    ''' <summary>
    ''' Each component applies its own settings for the given type first. The Notional case then
    ''' overwrites the fan SFPs, so these values win over anything a fan's InitSpecial set.
    ''' </summary>
    Public Overrides Sub InitSpecial(ByVal type As tpdxEnums.InitType)
        Me.Exchanger.InitSpecial(type)
        Me.FreshAirFan.InitSpecial(type)
        Me.ExtractFan.InitSpecial(type)
        Me.TerminalFan.InitSpecial(type)
        Me.CoolingCoil.InitSpecial(type)
        Me.HeatingCoil.InitSpecial(type)

        Select Case type
            Case tpdxEnums.InitType.Notional
                Me.FreshAirFan.SFP = 1.0#
                Me.ExtractFan.SFP = 0.8
                Me.TerminalFan.SFP = 0.5
        End Select

    End Sub

    <OurCategory("LBL_Components"), OurDisplayName("LBL_PreHeatCoil")> _
    Public Property PreHeatCoil() As compPreHeat
        Get
            ' Lazy creation keeps this getter from returning Nothing, even on a member built with
            ' the parameterless constructor.
            If PreHeatCoilField Is Nothing Then PreHeatCoilField = New compPreHeat()
            Return PreHeatCoilField
        End Get
        Set(ByVal value As compPreHeat)
            Me.PreHeatCoilField = value
        End Set
    End Property
    Private PreHeatCoilField As compPreHeat = Nothing

    <OurCategory("LBL_Components"), OurDisplayName("LBL_ExtractFan")> _
    Public Property ExtractFan() As compFan
        Get
            Return ExtractFanField
        End Get
        Set(ByVal value As compFan)
            Me.ExtractFanField = value
        End Set
    End Property
    Private ExtractFanField As compFan = Nothing

    <OurCategory("LBL_Components"), OurDisplayName("LBL_FreshAirFan")> _
    Public Property FreshAirFan() As compFan
        Get
            Return FreshAirFanField
        End Get
        Set(ByVal value As compFan)
            Me.FreshAirFanField = value
        End Set
    End Property
    Private FreshAirFanField As compFan = Nothing

    <OurCategory("LBL_Components"), OurDisplayName("LBL_TerminalFan")> _
    Public Property TerminalFan() As compFan
        Get
            Return TerminalFanField
        End Get
        Set(ByVal value As compFan)
            Me.TerminalFanField = value
        End Set
    End Property
    Private TerminalFanField As compFan = Nothing

    <OurCategory("LBL_Components"), OurDisplayName("LBL_Exchanger")> _
    Public Property Exchanger() As compExchanger
        Get
            Return ExchangerField
        End Get
        Set(ByVal value As compExchanger)
            Me.ExchangerField = value
        End Set
    End Property
    Private ExchangerField As compExchanger = Nothing

    <OurCategory("LBL_Components"), OurDisplayName("LBL_HeatingCoil")> _
    Public Property HeatingCoil() As compHeatCoil
        Get
            Return HeatingCoilField
        End Get
        Set(ByVal value As compHeatCoil)
            Me.HeatingCoilField = value
        End Set
    End Property
    Private HeatingCoilField As compHeatCoil = Nothing

    <OurCategory("LBL_Components"), OurDisplayName("LBL_CoolingCoil")> _
    Public Property CoolingCoil() As compCoolCoil
        Get
            Return CoolingCoilField
        End Get
        Set(ByVal value As compCoolCoil)
            Me.CoolingCoilField = value
        End Set
    End Property
    Private CoolingCoilField As compCoolCoil = Nothing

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

    ''' <summary>
    ''' Only the fresh-air and extract fans follow the occupancy schedule; the terminal fan and the
    ''' coils are not given it.
    ''' </summary>
    Public Overrides Sub ApplyOccupancySchedule(ByVal sched As TPD.PlantSchedule)
        Me.FreshAirFan.TPDObject.SetSchedule(sched)
        Me.ExtractFan.TPDObject.SetSchedule(sched)
    End Sub

    ''' <summary>
    ''' Assigns the field directly; it is passed as the callback SerialiseIndex uses to hand back
    ''' the zone on a read.
    ''' </summary>
    Public Sub SetZone(ByVal y As Zone)
        ZoneField = y
    End Sub

    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        ' The lines below read the field and bypass the property's lazy creation. A missing
        ' pre-heat coil is therefore created here, and Components is rebuilt to include it before
        ' anything is written.
        If Me.PreHeatCoilField Is Nothing Then
            Me.PreHeatCoilField = New compPreHeat
            InitComponents()
        End If

        MyBase.Serialise(node)

        node.Serialise(Of compExchanger)("Exchanger", ExchangerField)
        node.Serialise(Of compFan)("FreshAirFan", FreshAirFanField)
        node.Serialise(Of compFan)("ExtractFan", ExtractFanField)
        node.Serialise(Of compFan)("TerminalFan", TerminalFanField)
        node.Serialise(Of compCoolCoil)("CoolingCoil", CoolingCoilField)
        node.Serialise(Of compHeatCoil)("HeatingCoil", HeatingCoilField)
        node.Serialise(Of compPreHeat)("PreHeatCoil", PreHeatCoilField)
        ' The zone is stored as a reference into TheProject.Zones rather than as a full object, so
        ' after a read the member points at the project's own zone instance.
        node.SerialiseIndex(Of Zone)("Zone", TheProject.Zones, ZoneField, AddressOf SetZone)
        ' After a read, the fields hold new component instances, so Components is rebuilt to match
        ' them.
        If node.Type = XmlWrapper.WRType.Read Then InitComponents()
    End Sub

    Dim rm As System.Resources.ResourceManager = My.Resources.ResourceManager
End Class
