' Models one zone's share of a parent sysFATVAV system, shown as a single property grid. It
' creates, names and serialises its own heat coil, damper and terminal fan, and lists them in the
' base class's Components collection. The pre-heat coil, extract and fresh-air fans, exchanger,
' optimiser and central coils are passed through to the parent, so members with the same parent
' read and replace the same objects. Components must be rebuilt through InitComponents whenever
' the three owned fields are replaced wholesale, as Init and Serialise do.
Imports CYDAFEN.Graphics
Public Class sysFATVAVMember
       Inherits TPDx.HVACSystemMember

       Private RadiatorField As compHeatCoil = Nothing
       Private DamperField As compDamper = Nothing
       Private TerminalFanField As compFan = Nothing
       Private ZoneField As Zone = Nothing
       ''' <summary>
       ''' Supplies the localised display names given to the owned components in Init.
       ''' </summary>
       Private rm As Resources.ResourceManager = My.Resources.ResourceManager

       ''' <summary>
       ''' Leaves the owned components and the parent unset; Serialise can fill the components in
       ''' later.
       ''' </summary>
       Public Sub New()
           MyBase.New()
       End Sub

       Public Sub New(ByVal parent As sysFATVAV)
           MyBase.New()
           Me.ParentField = parent
           Me.Init()
       End Sub

       ''' <summary>
       ''' Every pass-through property below goes through this cast, so the parent must be a
       ''' sysFATVAV for them to work.
       ''' </summary>
       Private ReadOnly Property MySystem() As sysFATVAV
           Get
               Return CType(Me.ParentField, sysFATVAV)
           End Get
       End Property

	''' <summary>
	''' Builds the owned components, then fills Components from them; InitComponents has to come
	''' after the fields are assigned or it would add Nothing entries.
	''' </summary>
	Private Sub Init()
           Me.RadiatorField = New compHeatCoil(Me)
           Me.TerminalFanField = New compFan(Me, True, False, False)
           Me.DamperField = New compDamper()

		Me.Radiator.Name = rm.GetString("LBL_ZoneHeating")
		Me.DamperField.Name = rm.GetString("LBL_Damper")
           Me.TerminalFanField.Name = rm.GetString("LBL_TerminalFan")
           Me.TerminalFanField.SFP = 0.6
           Me.TerminalFanField.FanType = tpdxEnums.FanType.AirChangesPerHour

           Me.InitComponents()

           ' The fixed preset in InitBRUKL is applied only for this launch client and only when
           ' the parent holds exactly one zone.
           If tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio AndAlso Parent.Zones.Count = 1 Then
               Me.InitBRUKL()
           End If
       End Sub

       Public Overrides Sub InitBRUKL()
           Me.HVACType.Type = Global.TPDx.hvacType.SdVAV
           Me.PumpConfigType.Type = enumPumpConfig.VSPMultipleSensorsInSystem
           Me.DemandControlType.Type = TPDx.DemandControlType.None
           Me.CoolingConfigType.Type = hvacTypeCooling.VCccac
           Me.DHWConfigType.Type = hvacTypeDHW.DFng
           Me.HeatingConfigType.Type = hvacTypeHeating.BNBNG
           Me.HeatSourceConfigType.Type = hvacHeatSource.LTHWb
           Me.FanType.Type = hvacTypeFan.NBcmvihchr
       End Sub

	''' <summary>
	''' Clearing first means repeated calls leave one entry per owned component, in the order
	''' radiator, damper, terminal fan, before the base class adds its own.
	''' </summary>
	Public Overrides Sub InitComponents()
           Me.Components.Clear()
           Me.Components.Add(Me.Radiator)
           Me.Components.Add(Me.DamperField)
           Me.Components.Add(Me.TerminalFanField)

           MyBase.InitComponents()
       End Sub

	Public Overrides Sub InitSpecial(ByVal type As tpdxEnums.InitType)

       End Sub

	<OurCategory("LBL_Components"), OurDisplayName("LBL_Zone")> _
	Public Overrides Property Zone() As Zone
		Get
			Return ZoneField
		End Get
		Set(ByVal Value As Zone)
			ZoneField = Value
		End Set
	End Property

	<OurCategory("LBL_Components"), OurDisplayName("LBL_PreHeatCoil")> _
	Public Property PreHeatCoil() As compPreHeat
		Get
			Return MySystem.PreHeatCoil
		End Get
		Set(ByVal Value As compPreHeat)
			MySystem.PreHeatCoil = Value
		End Set
	End Property

       <OurCategory("LBL_Components"), OurDisplayName("LBL_Damper")> _
       Public Property Damper() As compDamper
           Get
               Return DamperField
           End Get
           Set(ByVal Value As compDamper)
               DamperField = Value
           End Set
       End Property

       <OurCategory("LBL_Components"), OurDisplayName("LBL_TerminalHeatingCoil")> _
       Public Property Radiator() As compHeatCoil
           Get
               Return RadiatorField
           End Get
           Set(ByVal Value As compHeatCoil)
               RadiatorField = Value
           End Set
       End Property

       <OurCategory("LBL_Components"), OurDisplayName("LBL_TerminalFan")> _
       Public Property TerminalFan() As compFan
           Get
               Return TerminalFanField
           End Get
           Set(ByVal Value As compFan)
               TerminalFanField = Value
           End Set
       End Property

       <OurCategory("LBL_Components"), OurDisplayName("LBL_ExtractFan")> _
       Public Property ExtractFan() As compFan
           Get
               Return MySystem.ExtractFan
           End Get
           Set(ByVal Value As compFan)
               MySystem.ExtractFan = Value
           End Set
       End Property

       <OurCategory("LBL_Components"), OurDisplayName("LBL_FreshAirFan")> _
       Public Property FreshAirFan() As compFan
           Get
               Return MySystem.FreshAirFan
           End Get
           Set(ByVal Value As compFan)
               MySystem.FreshAirFan = Value
           End Set
       End Property

       <OurCategory("LBL_Components"), OurDisplayName("LBL_Exchanger")> _
       Public Property Exchanger() As compExchanger
           Get
               Return MySystem.Exchanger
           End Get
           Set(ByVal Value As compExchanger)
               MySystem.Exchanger = Value
           End Set
       End Property

       <OurCategory("LBL_Components"), OurDisplayName("LBL_MixingBox")> _
       Public Property Optimiser() As compOptimiser
           Get
               Return MySystem.Optimiser
           End Get
           Set(ByVal Value As compOptimiser)
               MySystem.Optimiser = Value
           End Set
       End Property

       <OurCategory("LBL_Components"), OurDisplayName("LBL_HeatingCoil")> _
       Public Property HeatingCoil() As compHeatCoil
           Get
               Return MySystem.HeatingCoil
           End Get
           Set(ByVal Value As compHeatCoil)
               MySystem.HeatingCoil = Value
           End Set
       End Property

	<OurCategory("LBL_Components"), OurDisplayName("LBL_CoolingCoil")> _
	Public Property CoolingCoil() As compCoolCoil
		Get
			Return MySystem.CoolingCoil
		End Get
		Set(ByVal Value As compCoolCoil)
			MySystem.CoolingCoil = Value
		End Set
	End Property

	''' <summary>
	''' Used as the assignment callback for SerialiseIndex, which needs a Sub rather than a property
	''' setter.
	''' </summary>
	Public Sub SetZone(ByVal y As Zone)
		Me.ZoneField = y
	End Sub

	''' <summary>
	''' Order matters: the base data, then the three components, then the zone.
	''' </summary>
	Public Overrides Sub Serialise(ByVal node As XmlWrapper)
		MyBase.Serialise(node)
           node.Serialise("Radiator", RadiatorField)
           node.Serialise("Damper", DamperField)
           node.Serialise("TerminalFan", TerminalFanField)

           ' The zone is stored as its position in the project's zone list and passed back through
           ' SetZone when reading, so the member points to the project's own Zone object and not
           ' to a copy.
           node.SerialiseIndex("Zone", tpdxGlobals.TheProject.Zones, ZoneField, AddressOf Me.SetZone)

           ' After reading, the component fields hold newly read objects, so Components is rebuilt
           ' to refer to them rather than to any objects that were there before.
           If node.Type = XmlWrapper.WRType.Read Then
               Me.InitComponents()
           End If
	End Sub

   End Class
