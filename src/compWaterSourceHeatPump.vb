' Holds the settings for a water-source heat pump: four duty and power values that share one sized
' mode, a heating-to-cooling duty ratio with three marker values, input ratios, size fractions,
' standby power, a type, and links to a design condition and a fuel source. A -1 in any of the
' four duty or power fields puts the whole component in sized mode, which the string properties
' display and RemoveSizing clears by filling in defaults. Export writes either the sizing settings
' or the four fixed values onto a TPD HeatPump. Clone remaps the two links through the
' dictionaries it receives, and Serialise stores them against the project's plant-room lists.
Imports System.ComponentModel

Public Class compWaterSourceHeatPump
	Inherits compBase
	Private rm As Resources.ResourceManager = My.Resources.ResourceManager
	Sub New()
		MyBase.New()
		Name = rm.GetString("LBL_WaterSourceHeatPump")
		Init()
	End Sub
	''' <summary>
	''' Browsable(False) hides this from the property grid. Clone, Export and Serialise all read
	''' this link, and Export casts its TPDObject to DesignConditionLoad.
	''' </summary>
	<Browsable(False)> _
	Public Property DesignCondition() As DesignCondition
		Get
			Return DesignConditionField
		End Get
		Set(ByVal value As DesignCondition)
			DesignConditionField = value
		End Set
	End Property
	<Browsable(False)> _
	Public Property FuelSource() As FuelSource
		Get
			Return FuelSourceField
		End Get
		Set(ByVal value As FuelSource)
			FuelSourceField = value
		End Set
	End Property
	''' <summary>
	''' This is True as soon as any one of the four fields is -1, so all four duty and power getters
	''' show LBL_Sized together. For example, after Init only HeatDuty is -1, yet CoolingDuty, which
	''' holds 10000, still displays LBL_Sized.
	''' </summary>
	Public ReadOnly Property Sized() As Boolean
		Get
			If HeatDutyField = -1 Or CoolDutyField = -1 Or HeatPowerField = -1 Or CoolPowerField = -1 Then Return True
			Return False
		End Get
	End Property
	''' <summary>
	''' Replaces each remaining -1 with a default, 5000 for the duties and 1000 for the powers, and
	''' leaves fields that already hold numbers alone. After any of the four setters stores a number
	''' and calls this, Sized is False.
	''' </summary>
	Private Sub RemoveSizing()
		If HeatDutyField = -1 Then
			HeatDutyField = 5000
		End If
		If CoolDutyField = -1 Then
			CoolDutyField = 5000
		End If
		If HeatPowerField = -1 Then
			HeatPowerField = 1000
		End If
		If CoolPowerField = -1 Then
			CoolPowerField = 1000
		End If
	End Sub
	''' <summary>
	''' A new heat pump starts sized because HeatDuty is -1, while the other three fields keep
	''' numbers that show once sizing is removed. The ratio starts at -2000, which is shown as
	''' LBL_NotUsed.
	''' </summary>
	Protected Overrides Sub Init()
		HeatDutyField = -1
		CoolDutyField = 10000
		HeatPowerField = 5000

		CoolPowerField = 5000
		StandbyPowerField = 0
		TypeField = 0

		HeatCoolDutyRatioField = -2000
		CoolEnergyInputRatioField = 0.5
		HeatEnergyInputRatioField = 0.5
		CoolingSizeFractionField = 1
		HeatingSizeFractionField = 1
	End Sub
	''' <summary>
	''' The type is kept as an Integer and cast back to the enum on read, so Clone and Serialise
	''' copy the plain number.
	''' </summary>
	<OurDisplayName("LBL_Type")> _
	Public Property ASHPType() As tpdxEnums.ASHPType
		Get
			Return CType(TypeField, tpdxEnums.ASHPType)
		End Get
		Set(ByVal value As tpdxEnums.ASHPType)
			TypeField = value
		End Set
	End Property
	Private HeatDutyField As Double
	Private CoolDutyField As Double
	Private HeatPowerField As Double
	Private CoolPowerField As Double
	Private StandbyPowerField As Double
	Private HeatCoolDutyRatioField As Double
	Private CoolEnergyInputRatioField As Double
	Private HeatEnergyInputRatioField As Double
	Private CoolingSizeFractionField As Double
	Private HeatingSizeFractionField As Double
	Private TypeField As Integer
	Private DesignConditionField As DesignCondition
	Private FuelSourceField As FuelSource
#Region "TPD"
	<Browsable(False)> _
	Public Overrides ReadOnly Property ComponentType() As tpdxEnums.ComponentType
		Get
			Return tpdxEnums.ComponentType.WSHP
		End Get
	End Property
#End Region
#Region "Properties"
#Region "Typed Variables"
#Region "Sized Variables"
	<Editor(GetType(SizedCombo), GetType(Drawing.Design.UITypeEditor)), _
	OurDisplayName("LBL_HeatingDuty")> _
	Public Property HeatingDuty() As String
		Get
			Dim str As String = ""
			If Sized Then
				str = rm.GetString("LBL_Sized")
			Else
				str = converter.GetStringByValue(HeatDutyField, tpdxEnums.ConvType.POWER, 0, -1)
			End If
			Return str
		End Get
		Set(ByVal value As String)
			' Choosing LBL_Sized sets only this field to -1, which is enough to make Sized True.
			' Any other entry stores a number, and RemoveSizing then clears the other -1 values.
			' For example, with all four at -1, typing a heating duty leaves CoolDuty at 5000,
			' HeatPower at 1000 and CoolPower at 1000.
			If value = rm.GetString("LBL_Sized") Then
				HeatDutyField = -1
			ElseIf value = rm.GetString("LBL_Value") Then
				HeatDutyField = 5000
				RemoveSizing()
			Else
				HeatDutyField = converter.GetValueByString(value, tpdxEnums.ConvType.POWER, -1, 0)
				RemoveSizing()
			End If
			' A single edit can flip Sized and so change the text of all four duty and power rows,
			' so the grid is redrawn when one is attached.
			If Not ActiveGrid Is Nothing Then ActiveGrid.Refresh()
		End Set
	End Property
#End Region
#Region "Heat Pump Auto Load"
	'This value is the ratio of the heating duty divided by the cooling duty
	<Editor(GetType(HeatPumpRatioCombo), GetType(Drawing.Design.UITypeEditor)), _
	OurDisplayName("LBL_HeatingCoolingDutyRatio")> _
	Public Property HeatCoolDutyRatio() As String
		Get
			' if 0 then cooling only
			' if -1000 then heating only
			' if -2000 then not used.
			Select Case HeatCoolDutyRatioField
				Case 0
					Return rm.GetString("LBL_CoolingOnly")
				Case -1000
					Return rm.GetString("LBL_HeatingOnly")
				Case -2000
					Return rm.GetString("LBL_NotUsed")
				Case Else
					' Any value other than the three markers is shown as a number.
					Return converter.GetStringByValue(HeatCoolDutyRatioField, 0, 0, -1)
			End Select
		End Get
		Set(ByVal value As String)
			Select Case value
				Case rm.GetString("LBL_CoolingOnly")
					HeatCoolDutyRatioField = 0
				Case rm.GetString("LBL_HeatingOnly")
					HeatCoolDutyRatioField = -1000
				Case rm.GetString("LBL_NotUsed")
					HeatCoolDutyRatioField = -2000
				Case Else
					' A parsed result of zero or less is replaced by 1, so a typed number cannot
					' land on the 0, -1000 or -2000 markers. For example, entering -3 stores 1.
					HeatCoolDutyRatioField = converter.GetValueByString(value, 0, -1, 0)
					If HeatCoolDutyRatioField <= 0 Then HeatCoolDutyRatioField = 1
			End Select
		End Set
	End Property
	''' <summary>
	''' Export writes this to CoolCapPowRatio only when Sized is True. With fixed values it is still
	''' kept and saved, but it is not exported.
	''' </summary>
	<OurDisplayName("LBL_CoolingEnergyInputRatio")> _
	Public Property CoolInputRatio() As Double
		Get
			Return CoolEnergyInputRatioField
		End Get
		Set(ByVal value As Double)
			CoolEnergyInputRatioField = value
		End Set
	End Property
	<OurDisplayName("LBL_HeatingEnergyInputRatio")> _
	Public Property HeatInputRatio() As Double
		Get
			Return HeatEnergyInputRatioField
		End Get
		Set(ByVal value As Double)
			HeatEnergyInputRatioField = value
		End Set
	End Property
#End Region
#Region "Unsized Variables"
	''' <summary>
	''' Like the input ratios, the size fractions reach the TPD object only in sized mode.
	''' </summary>
	<OurDisplayName("LBL_CoolingSizeFraction")> _
	Public Property CoolingSizeFraction() As Double
		Get
			Return CoolingSizeFractionField
		End Get
		Set(ByVal value As Double)
			CoolingSizeFractionField = value
		End Set
	End Property
	<OurDisplayName("LBL_HeatingSizeFraction")> _
	Public Property HeatingSizeFraction() As Double
		Get
			Return HeatingSizeFractionField
		End Get
		Set(ByVal value As Double)
			HeatingSizeFractionField = value
		End Set
	End Property
	''' <summary>
	''' Raw standby power, hidden from the grid and used by Export. StandbyPowerEx is the grid entry
	''' for the same field, using the POWER conversion.
	''' </summary>
	<Browsable(False)> _
	Public Property StandbyPower() As Double
		Get
			Return StandbyPowerField
		End Get
		Set(ByVal value As Double)
			StandbyPowerField = value
		End Set
	End Property
	<OurDisplayName("LBL_StandbyPower")> _
	Public Property StandbyPowerEx() As String
		Get
			Return converter.GetStringByValue(StandbyPowerField, tpdxEnums.ConvType.POWER, 0, -1)
		End Get
		Set(ByVal value As String)
			StandbyPowerField = converter.GetValueByString(value, tpdxEnums.ConvType.POWER, -1, 0)
		End Set
	End Property
	<Editor(GetType(SizedCombo), GetType(Drawing.Design.UITypeEditor)), _
	OurDisplayName("LBL_CoolingDuty")> _
	Public Property CoolingDuty() As String
		Get
			Dim str As String = ""
			If Sized Then
				str = rm.GetString("LBL_Sized")
			Else
				str = converter.GetStringByValue(CoolDutyField, tpdxEnums.ConvType.POWER, 0, -1)
			End If
			Return str
		End Get
		Set(ByVal value As String)
			' Same sized handling as HeatingDuty; here LBL_Value gives 5000.
			If value = rm.GetString("LBL_Sized") Then
				CoolDutyField = -1
			ElseIf value = rm.GetString("LBL_Value") Then
				CoolDutyField = 5000
				RemoveSizing()
			Else
				CoolDutyField = converter.GetValueByString(value, tpdxEnums.ConvType.POWER, -1, 0)
				RemoveSizing()
			End If
			If Not ActiveGrid Is Nothing Then ActiveGrid.Refresh()
		End Set
	End Property

	<OurDisplayName("LBL_HeatingPower"), _
	Editor(GetType(SizedCombo), GetType(Drawing.Design.UITypeEditor))> _
	Public Property HeatingPower() As String
		Get
			Dim str As String = ""
			If Sized Then
				str = rm.GetString("LBL_Sized")
			Else
				str = converter.GetStringByValue(HeatPowerField, tpdxEnums.ConvType.POWER, 0, -1)
			End If
			Return str
		End Get
		Set(ByVal value As String)
			If value = rm.GetString("LBL_Sized") Then
				HeatPowerField = -1
			ElseIf value = rm.GetString("LBL_Value") Then
				' LBL_Value gives 1000 for the powers, which matches the RemoveSizing default.
				HeatPowerField = 1000
				RemoveSizing()
			Else
				HeatPowerField = converter.GetValueByString(value, tpdxEnums.ConvType.POWER, -1, 0)
				RemoveSizing()
			End If
			If Not ActiveGrid Is Nothing Then ActiveGrid.Refresh()
		End Set
	End Property
	<Editor(GetType(SizedCombo), GetType(Drawing.Design.UITypeEditor)), _
	OurDisplayName("LBL_CoolingPower")> _
	Public Property CoolingPower() As String
		Get
			Dim str As String = ""
			If Sized Then
				str = rm.GetString("LBL_Sized")
			Else
				str = converter.GetStringByValue(CoolPowerField, tpdxEnums.ConvType.POWER, 0, -1)
			End If
			Return str
		End Get
		Set(ByVal value As String)
			If value = rm.GetString("LBL_Sized") Then
				CoolPowerField = -1
			ElseIf value = rm.GetString("LBL_Value") Then
				CoolPowerField = 1000
				RemoveSizing()
			Else
				CoolPowerField = converter.GetValueByString(value, tpdxEnums.ConvType.POWER, -1, 0)
				RemoveSizing()
			End If
			If Not ActiveGrid Is Nothing Then ActiveGrid.Refresh()
		End Set
	End Property

#End Region
#End Region
#End Region

	''' <summary>
	''' The clone's constructor runs Init, but every field that Init sets is overwritten below. GUID
	''' is copied too, so the clone carries the same GUID until it is exported.
	''' </summary>
	Public Overrides Function Clone(ByVal sys As HVACBase, ByVal srcs As System.Collections.Generic.Dictionary(Of FuelSource, FuelSource), ByVal dcs As System.Collections.Generic.Dictionary(Of DesignCondition, DesignCondition), ByVal grps As System.Collections.Generic.Dictionary(Of BaseGroup, BaseGroup)) As compBase
		Dim cln As New compWaterSourceHeatPump
		cln.Name = Name
		cln.GroupType = GroupType

		cln.HeatDutyField = HeatDutyField
		cln.CoolDutyField = CoolDutyField
		cln.HeatPowerField = HeatPowerField
		cln.CoolPowerField = CoolPowerField

		cln.StandbyPowerField = StandbyPowerField
		cln.TypeField = TypeField

		cln.HeatCoolDutyRatioField = HeatCoolDutyRatioField
		cln.CoolEnergyInputRatioField = CoolEnergyInputRatioField
		cln.HeatEnergyInputRatioField = HeatEnergyInputRatioField

		cln.CoolingSizeFractionField = CoolingSizeFractionField
		cln.HeatingSizeFractionField = HeatingSizeFractionField

		cln.GUID = GUID
		' Each link is remapped to its counterpart in the copy. A non-null link must be a key in
		' its dictionary, or the indexer throws KeyNotFoundException. If the dictionary is
		' Nothing, the clone's link stays Nothing. And evaluates both null tests.
		If (Not DesignCondition Is Nothing) And (Not dcs Is Nothing) Then cln.DesignCondition = dcs(DesignCondition)
		If (Not FuelSource Is Nothing) And (Not srcs Is Nothing) Then cln.FuelSource = srcs(FuelSource)
		Return cln
	End Function
	''' <summary>
	''' bAdd selects the mode. When True, obj must be a TPD PlantRoom, and a new HeatPump is added
	''' to it. When False, obj must be an existing HeatPump, which is updated in place.
	''' </summary>
	Public Overrides Function Export(ByVal obj As Object, ByVal bAdd As Boolean) As Object
		Dim xc As TPD.PlantRoom
		Dim hp As TPD.HeatPump
		If bAdd Then
			xc = CType(obj, TPD.PlantRoom)
			hp = xc.AddHeatPump
		Else
			hp = CType(obj, TPD.HeatPump)
			xc = hp.GetPlantRoom
		End If
		hp.Name = Name
		' Only the three listed types set hp.Type; any other enum value leaves it untouched.
		Select Case ASHPType
			Case tpdxEnums.ASHPType.MultiSplit
				hp.Type = TPD.tpdHeatPumpType.etpdHeatPumpMultiSplit
			Case tpdxEnums.ASHPType.SingleSplit
				hp.Type = TPD.tpdHeatPumpType.etpdHeatPumpSingleSplit
			Case tpdxEnums.ASHPType.VRF
				hp.Type = TPD.tpdHeatPumpType.etpdHeatPumpVRF
		End Select

		hp.StandbyPower = StandbyPower
		If Not FuelSource Is Nothing Then
			hp.SetFuelSource(1, FuelSource.TPDObject)
		End If
		' In sized mode the cooling capacity is marked sized, and the ratio, the input ratios, the
		' size fractions and the design condition are supplied, while the four duty and power
		' fields are not written. Otherwise the four numbers are written, and the sizing settings
		' are left out.
		If Sized Then
			hp.CoolingCapacity.Type = TPD.tpdSizedVariable.etpdSizedTypeSized
			hp.HeatCoolDutyRatio = HeatCoolDutyRatioField
			hp.CoolCapPowRatio = CoolEnergyInputRatioField
			hp.HeatCapPowRatio = HeatEnergyInputRatioField
			hp.CoolingCapacity.SizeFraction = CoolingSizeFractionField
			hp.HeatSizeFraction = HeatingSizeFractionField
			If Not DesignCondition Is Nothing Then
				' CType throws InvalidCastException if the design condition's TPDObject is not a
				' DesignConditionLoad.
				hp.CoolingCapacity.AddDesignCondition(CType(DesignCondition.TPDObject, TPD.DesignConditionLoad))
			End If
		Else
			hp.CoolingCapacity.Type = TPD.tpdSizedVariable.etpdSizedTypeValue
			hp.CoolingCapacity.Value = CoolDutyField
			hp.CoolingPower.Value = CoolPowerField
			hp.HeatingCapacity.Value = HeatDutyField
			hp.HeatingPower.Value = HeatPowerField
		End If
		' The same constant is written in both modes and is held in no field, so it is never
		' cloned or saved.
		hp.DesignDeltaT = 11
		GUID = hp.GUID
		TPDObject = hp
		Return hp
	End Function
	''' <summary>
	''' Assigns the field directly. Serialise passes this and SetFuelSource to SerialiseIndex
	''' through AddressOf so that it can set the links itself.
	''' </summary>
	Sub SetDesignCondition(ByVal y As DesignCondition)
		DesignConditionField = y
	End Sub
	Sub SetFuelSource(ByVal y As FuelSource)
		FuelSourceField = y
	End Sub
	Public Overrides Sub Serialise(ByVal node As XmlWrapper)
		'Serialise base class object
		MyBase.Serialise(node)
		'Serialise fields
		'group 1, sized variables
		node.Serialise("HeatDuty", HeatDutyField)
		' The key strings are the saved names, so renaming one changes the stored format.
		node.Serialise("CoolDuty", CoolDutyField)
		node.Serialise("HeatPower", HeatPowerField)
		node.Serialise("CoolPower", CoolPowerField)

		node.Serialise("StandbyPower", StandbyPowerField)
		node.Serialise("HeatCoolDutyRatio", HeatCoolDutyRatioField)

		node.Serialise("CoolEnergyInputRatio", CoolEnergyInputRatioField)
		node.Serialise("HeatEnergyInputRatio", HeatEnergyInputRatioField)

		node.Serialise("CoolingSizeFraction", CoolingSizeFractionField)
		node.Serialise("HeatingSizeFraction", HeatingSizeFractionField)

		node.Serialise("Type", TypeField)
		' The two links are written through SerialiseIndex together with the DesignConditions and
		' FuelSources lists of TheProject's plant room, so they are saved relative to those lists
		' and not as values.
		node.SerialiseIndex(Of DesignCondition)("DesignCondition", TheProject.Plantroom.DesignConditions, DesignConditionField, AddressOf SetDesignCondition)
		node.SerialiseIndex(Of FuelSource)("FuelSource", TheProject.Plantroom.FuelSources, FuelSourceField, AddressOf SetFuelSource)
	End Sub
End Class
