''' <summary>
''' Models one zone's terminal within a constant-volume terminal system. It owns its own heating
''' coil, damper and terminal fan. The properties for the pre-heat coil, extract and fresh-air fans,
''' exchanger, mixing box and main heating and cooling coils read and write straight through to the
''' parent system, so members under the same parent see the same objects. Constructing with a parent
''' runs Init, which creates and names the three owned parts and then fills the Components list.
''' Serialise writes or reads the owned parts and the zone, and after a read it rebuilds Components
''' so the list matches the objects just read.
''' </summary>
Public Class sysCAVTerminalMember
	Inherits HVACSystemMember

	Private RadiatorField As compHeatCoil = Nothing
	Private DamperField As compDamper = Nothing
	Private TerminalFanField As compFan = Nothing
	Private ZoneField As Zone = Nothing
	Private rm As System.Resources.ResourceManager = My.Resources.ResourceManager

	''' <summary>
	''' This constructor sets no parent and creates no parts, so ParentField must be assigned before
	''' the delegated properties or MySystem are used.
	''' </summary>
	Public Sub New()
	End Sub

	Public Sub New(parentSystem As sysCAVTerminal)
		' The parent is stored before Init runs, because Init checks the parent's zone count.
		ParentField = parentSystem
		Init()
	End Sub

	Private ReadOnly Property MySystem As sysCAVTerminal
		Get
			' CType throws InvalidCastException if the parent is not a sysCAVTerminal.
			Dim d As sysCAVTerminal = CType(ParentField, sysCAVTerminal)
			Return d
		End Get
	End Property

	Private Sub Init()
		RadiatorField = New compHeatCoil(Me)
		TerminalFanField = New compFan(Me, True, False, False)
		DamperField = New compDamper()

		Radiator.Name = rm.GetString("LBL_ZoneHeating")
		DamperField.Name = rm.GetString("LBL_Damper")
		TerminalFanField.Name = rm.GetString("LBL_TerminalFan")
		TerminalFanField.SFP = 0.6
		TerminalFanField.FanType = tpdxEnums.FanType.AirChangesPerHour

		' This runs after the three fields are created, so Components holds the new objects rather
		' than Nothing.
		InitComponents()

		' The BRUKL defaults apply only when LaunchClient is UKBRStudio and the parent system
		' serves exactly one zone.
		If LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio AndAlso Parent.Zones.Count = 1 Then
			InitBRUKL()
		End If

	End Sub

	Public Overrides Sub InitBRUKL()
		HVACType.Type = TPDx.hvacType.Trcv 'Terminal reheat fan coil
		PumpConfigType.Type = enumPumpConfig.CSP
		Me.DemandControlType.Type = TPDx.DemandControlType.None
		CoolingConfigType.Type = hvacTypeCooling.Pacsdt
		DHWConfigType.Type = hvacTypeDHW.DFng
		HeatingConfigType.Type = hvacTypeHeating.BNBNG
		HeatSourceConfigType.Type = hvacHeatSource.LTHWb
		FanType.Type = hvacTypeFan.NBcmvihchr 'Centrifugal, multivane inlet vanes, inefficient housing, constant speed
	End Sub

	Public Overrides Sub InitComponents()
		' Clearing first stops repeated calls, such as the one after a read in Serialise, from
		' adding duplicates. Only the three owned parts are listed, not those delegated to the
		' parent.
		Components.Clear()
		Components.Add(Radiator)
		Components.Add(DamperField)
		Components.Add(TerminalFanField)

		MyBase.InitComponents()
	End Sub

	''' <summary>
	''' No InitType needs any special setup for this member.
	''' </summary>
	Public Overrides Sub InitSpecial(type As tpdxEnums.InitType)
	End Sub

	<OurCategory("LBL_Components")> _
	<OurDisplayName("LBL_Zone")> _
	Public Overrides Property Zone As Zone
		Get
			Return ZoneField
		End Get
		Set(value As Zone)
			ZoneField = value
		End Set
	End Property

	<OurDisplayName("LBL_Damper")> _
	<OurCategory("LBL_Components")> _
	Public Property Damper As compDamper
		Get
			Return DamperField
		End Get
		Set(value As compDamper)
			DamperField = value
		End Set
	End Property

	<OurCategory("LBL_Components")> _
	<OurDisplayName("LBL_PreHeatCoil")> _
	Public Property PreHeatCoil As compPreHeat
		Get
			' This reads and writes the parent's coil, so a change here changes it for the whole
			' system.
			Return MySystem.PreHeatCoil
		End Get
		Set(value As compPreHeat)
			MySystem.PreHeatCoil = value
		End Set
	End Property

	<OurCategory("LBL_Components")> _
	<OurDisplayName("LBL_TerminalHeatingCoil")> _
	Public Property Radiator As compHeatCoil
		Get
			Return RadiatorField
		End Get
		Set(value As compHeatCoil)
			RadiatorField = value
		End Set
	End Property

	<OurCategory("LBL_Components")> _
	<OurDisplayName("LBL_TerminalFan")> _
	Public Property TerminalFan As compFan
		Get
			Return TerminalFanField
		End Get
		Set(value As compFan)
			TerminalFanField = value
		End Set
	End Property


	<OurCategory("LBL_Components")> _
	<OurDisplayName("LBL_ExtractFan")> _
	Public Property ExtractFan As compFan
		Get
			Return MySystem.ExtractFan
		End Get
		Set(value As compFan)
			MySystem.ExtractFan = value
		End Set
	End Property


	<OurCategory("LBL_Components")> _
		<OurDisplayName("LBL_FreshAirFan")> _
		Public Property FreshAirFan As compFan
		Get
			Return MySystem.FreshAirFan
		End Get
		Set(value As compFan)
			MySystem.FreshAirFan = value
		End Set
	End Property

	<OurCategory("LBL_Components")> _
		<OurDisplayName("LBL_Exchanger")> _
		Public Property Exchanger As compExchanger
		Get
			Return MySystem.Exchanger
		End Get
		Set(value As compExchanger)
			MySystem.Exchanger = value
		End Set
	End Property

	<OurCategory("LBL_Components")> _
	<OurDisplayName("LBL_MixingBox")> _
	Public Property Optimiser As compOptimiser
		Get
			Return MySystem.Optimiser
		End Get
		Set(value As compOptimiser)
			MySystem.Optimiser = value
		End Set
	End Property

	<OurDisplayName("LBL_HeatingCoil")> _
	<OurCategory("LBL_Components")> _
	Public Property HeatingCoil As compHeatCoil
		Get
			Return MySystem.HeatingCoil
		End Get
		Set(ByVal value As compHeatCoil)
			MySystem.HeatingCoil = value
		End Set
	End Property


	<OurDisplayName("LBL_CoolingCoil")> _
	<OurCategory("LBL_Components")> _
	Public Property CoolingCoil As compCoolCoil
		Get
			Return MySystem.CoolingCoil
		End Get
		Set(ByVal value As compCoolCoil)
			MySystem.CoolingCoil = value
		End Set
	End Property

	''' <summary>
	''' Passed to SerialiseIndex as the setter for the zone when reading.
	''' </summary>
	Public Sub SetZone(y As Zone)
		ZoneField = y
	End Sub

	Public Overrides Sub Serialise(node As XmlWrapper)
		MyBase.Serialise(node)
		node.Serialise(Of compHeatCoil)("Radiator", RadiatorField)
		node.Serialise(Of compDamper)("Damper", DamperField)
		node.Serialise(Of compFan)("TerminalFan", TerminalFanField)
		' The zone goes through SerialiseIndex with the project's zone list and SetZone as its
		' setter, so it is matched against zones held by the project.
		node.SerialiseIndex(Of Zone)("Zone", TheProject.Zones, ZoneField, AddressOf SetZone)
		' After a read the three fields hold newly read objects, so Components is rebuilt to point
		' at them.
		If node.Type = XmlWrapper.WRType.Read Then
			InitComponents()
		End If
	End Sub

End Class
