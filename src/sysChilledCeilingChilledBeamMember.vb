' Holds one terminal member of a chilled ceiling or beam system: a heat-recovery exchanger, a
' fresh-air fan, an extract fan, a cooling coil, a heating coil, a lazily created preheat coil, a
' terminal flow rate and a zone. Constructors that take a flag run Init, which creates and names
' the components, sets fan SFP defaults and registers them in the inherited Components list
' through InitComponents. Components refers to the same objects as the fields, so InitComponents
' must run again whenever a field is replaced. Serialise handles each field by key and rebuilds
' Components after a read.
Imports System.ComponentModel

Public Class sysChilledCeilingChilledBeamMember
    Inherits HVACSystemMember
    ''' <summary>
    ''' The property setters only change these fields, so Components keeps the old objects until
    ''' InitComponents runs again.
    ''' </summary>
    Dim ExchangerField As compExchanger = Nothing
    Dim FreshAirFanField As compFan = Nothing
    Dim ExtractFanField As compFan = Nothing
    Dim CoolingCoilField As compCoolCoil = Nothing
    Dim HeatingCoilField As compHeatCoil = Nothing
    Dim TerminalFlowRateField As Double = 0
    Dim PreHeatCoilField As compPreHeat = Nothing

    Dim ZoneField As Zone = Nothing
    Dim rm As System.Resources.ResourceManager = My.Resources.ResourceManager

    ''' <summary>
    ''' Leaves every component Nothing and Components unfilled. Serialise later creates the preheat
    ''' coil and calls InitComponents.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(bNotional As Boolean)
        MyBase.New()
        Init(bNotional)
    End Sub

    Public Sub New(parent As sysChilledCeilingChilledBeam, Optional bNotional As Boolean = False)
        MyBase.New()
        ' Parent must be set before Init, because Init may read Parent.Zones.
        ParentField = parent
        Init(bNotional)
    End Sub

    Private Sub Init(bNotional As Boolean)
        ExchangerField = New compExchanger
        FreshAirFanField = New compFan(Me, False, True, True)
        ExtractFanField = New compFan(Me, False, True, True)

        CoolingCoilField = New compCoolCoil(Me)
        HeatingCoilField = New compHeatCoil(Me)

        ExchangerField.Name = rm.GetString("LBL_Exchanger")
        FreshAirFanField.Name = rm.GetString("LBL_FreshAirFan")
        ExtractFanField.Name = rm.GetString("LBL_ExtractFan")
        CoolingCoilField.Name = rm.GetString("LBL_TerminalCoolingCoil")
        HeatingCoilField.Name = rm.GetString("LBL_TerminalHeatingCoil")

        ' These defaults of 1.2 and 0.9 are lowered to 1.0 and 0.8 by InitSpecial for a notional
        ' build.
        FreshAirFanField.SFP = 1.2
        FreshAirFanField.FanType = tpdxEnums.FanType.Sized
        ExtractFanField.SFP = 0.9
        ExtractFanField.FanType = tpdxEnums.FanType.Sized

        ' Runs only after every field is created, so each Add receives a live object. Going
        ' through PreHeatCoil also creates the preheat coil, which makes six entries.
        InitComponents()

        ' AndAlso means Parent is read only for that launch client. A member built with
        ' New(bNotional) has no parent set, so it relies on this short-circuit.
        If LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio AndAlso Parent.Zones.Count = 1 Then
            InitBRUKL()
        End If

    End Sub

    Public Overrides Sub InitBRUKL()
        HVACType.Type = Global.TPDx.hvacType.Acb
        PumpConfigType.Type = enumPumpConfig.VSPMultipleSensorsInSystem
        DemandControlType.Type = Global.TPDx.DemandControlType.None
        CoolingConfigType.Type = hvacTypeCooling.VCccac
        DHWConfigType.Type = hvacTypeDHW.DFng
        HeatingConfigType.Type = hvacTypeHeating.BNBNG
        HeatSourceConfigType.Type = hvacHeatSource.LTHWb
        FanType.Type = hvacTypeFan.NBaocs
    End Sub

    ''' <summary>
    ''' The preheat coil does not receive the init type. The notional SFP values are assigned after
    ''' the fans' own InitSpecial calls, so they are the values left in place.
    ''' </summary>
    Public Overrides Sub InitSpecial(type As tpdxEnums.InitType)
        Exchanger.InitSpecial(type)
        FreshAirFan.InitSpecial(type)
        ExtractFan.InitSpecial(type)
        CoolingCoil.InitSpecial(type)
        HeatingCoil.InitSpecial(type)

        Select Case type
            Case tpdxEnums.InitType.Notional
                FreshAirFan.SFP = 1.0
                ExtractFan.SFP = 0.8
        End Select
    End Sub

    Public Overrides Sub InitComponents()
        ' Clearing first keeps repeated calls from adding the same components twice.
        Components.Clear()
        Components.Add(ExchangerField)
        Components.Add(FreshAirFanField)
        Components.Add(ExtractFanField)
        Components.Add(CoolingCoilField)
        Components.Add(HeatingCoilField)

        ' Uses the property rather than the field, so a Nothing preheat coil is replaced by a new
        ' one before it is added.
        Components.Add(PreHeatCoil)

        MyBase.InitComponents()
    End Sub

    <OurDisplayName("LBL_Extract")>
    <OurCategory("LBL_Components")>
    Public Property ExtractFan() As compFan
        Get
            Return ExtractFanField
        End Get
        Set(ByVal value As compFan)
            ExtractFanField = value
        End Set
    End Property

    <OurDisplayName("LBL_FreshAir")>
    <OurCategory("LBL_Components")>
    Public Property FreshAirFan() As compFan
        Get
            Return FreshAirFanField
        End Get
        Set(value As compFan)
            FreshAirFanField = value
        End Set
    End Property

    <OurCategory("LBL_Components")>
    <OurDisplayName("LBL_PreHeatCoil")>
    Public Property PreHeatCoil() As compPreHeat
        Get
            ' Lazy creation means this getter never returns Nothing.
            If PreHeatCoilField Is Nothing Then
                PreHeatCoilField = New compPreHeat
            End If
            Return PreHeatCoilField
        End Get
        Set(value As compPreHeat)
            PreHeatCoilField = value
        End Set
    End Property

    <OurDisplayName("LBL_HeatRecovery")>
    <OurCategory("LBL_Components")>
    Public Property Exchanger() As compExchanger
        Get
            Return ExchangerField
        End Get
        Set(value As compExchanger)
            ExchangerField = value
        End Set
    End Property

    <OurCategory("LBL_Components")>
    <OurDisplayName("LBL_Heating")>
    Public Property HeatingCoil() As compHeatCoil
        Get
            Return HeatingCoilField
        End Get
        Set(value As compHeatCoil)
            HeatingCoilField = value
        End Set
    End Property

    <OurDisplayName("LBL_Cooling")>
    <OurCategory("LBL_Components")>
    Public Property CoolingCoil() As compCoolCoil
        Get
            Return CoolingCoilField
        End Get
        Set(value As compCoolCoil)
            CoolingCoilField = value
        End Set
    End Property

    <OurCategory("LBL_Components")>
    <OurDisplayName("LBL_Zone")>
    Public Overrides Property Zone() As Zone
        Get
            Return ZoneField
        End Get
        Set(value As Zone)
            ZoneField = value
        End Set
    End Property

    <OurCategory("LBL_Components")>
    <OurDisplayName("LBL_TerminalFlowRate")>
    <Browsable(True)>
    Public Property TerminalFlowRate() As Double
        Get
            Return TerminalFlowRateField
        End Get
        Set(value As Double)
            TerminalFlowRateField = value
        End Set
    End Property

    ''' <summary>
    ''' Only the two fans receive the occupancy schedule. The coils and exchanger are left
    ''' unchanged.
    ''' </summary>
    Public Overrides Sub ApplyOccupancySchedule(sched As TPD.PlantSchedule)
        FreshAirFan.TPDObject.SetSchedule(sched)
        ExtractFan.TPDObject.SetSchedule(sched)
    End Sub

    ''' <summary>
    ''' Passed as the callback to SerialiseIndex, which sets the zone found from the stored index.
    ''' </summary>
    Public Sub SetZone(y As Zone)
        ZoneField = y
    End Sub

    Public Overrides Sub Serialise(node As XmlWrapper)
        ' Makes sure a preheat coil exists and is listed in Components before anything is written
        ' or read.
        If PreHeatCoilField Is Nothing Then
            PreHeatCoilField = New compPreHeat
            InitComponents()
        End If
        MyBase.Serialise(node)
        With node
            .Serialise("Exchanger", ExchangerField)
            .Serialise("FreshAirFan", FreshAirFanField)
            .Serialise("ExtractFan", ExtractFanField)
            .Serialise("CoolingCoil", CoolingCoilField)
            .Serialise("HeatingCoil", HeatingCoilField)
            .Serialise("TerminalFlowRate", TerminalFlowRateField)
            .Serialise("PreHeatCoil", PreHeatCoilField)

            ' The zone is stored as its position in TheProject.Zones rather than as a nested
            ' object.
            .SerialiseIndex("Zone", TheProject.Zones, ZoneField, AddressOf SetZone)
        End With
        ' A read may replace the component fields with new objects, so Components is rebuilt to
        ' point at them.
        If node.Type = XmlWrapper.WRType.Read Then InitComponents()
    End Sub
End Class
