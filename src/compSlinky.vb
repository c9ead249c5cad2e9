' Holds the ground, pipe and trench parameters of a slinky ground coil as plain Double fields,
' exposes them for editing, and passes them to the TPD plant model and to XML. Every quantity
' except solar reflectance has two faces: a Double property that reads and writes the stored value
' directly, and a string ...Conv property that runs the same field through tpdxGlobals.Converter
' for display and entry. The constructor names the component, then Init replaces the zero field
' initialisers with working defaults. Export copies the stored fields onto a new or existing
' SlinkyCoil and records its GUID and object, while Clone and Serialise carry the same eleven
' fields.
Imports System.ComponentModel
Imports TPD

Public Class compSlinky
	Inherits compBase

	''' <summary>
	''' These zero initialisers only last until the constructor runs Init, which overwrites all
	''' eleven.
	''' </summary>
	Private GroundSolarReflectanceField As Double = 0.0#
	Private GroundThermalConductivityField As Double = 0.0#
	Private GroundHeatCapacityField As Double = 0.0#
	Private GroundDensityField As Double = 0.0#
	Private PipeInsideDiameterField As Double = 0.0#
	Private PipeOutsideDiameterField As Double = 0.0#
	Private PipeThermalConductivityField As Double = 0.0#
	Private LoopPitchField As Double = 0.0#
	Private LoopWidthField As Double = 0.0#
	Private TrenchLengthField As Double = 0.0#
	Private TrenchDepthField As Double = 0.0#

	''' <summary>
	''' Supplies the localised default name; ResourceManager.GetString returns Nothing when a key is
	''' missing.
	''' </summary>
	Private rm As System.Resources.ResourceManager = My.Resources.ResourceManager

	''' <summary>
	''' Name is set before Init because Init assigns only the eleven coil fields, so the name
	''' survives it.
	''' </summary>
	Public Sub New()
		Name = rm.GetString("LBL_SlinkyCoil")
		Init()
	End Sub

	''' <summary>
	''' Fixed to Slinky for every instance and hidden from property-grid editing by
	''' Browsable(False).
	''' </summary>
	<Browsable(False)>
	Public Overrides ReadOnly Property ComponentType() As tpdxEnums.ComponentType
		Get
			Return tpdxEnums.ComponentType.Slinky
		End Get
	End Property

	''' <summary>
	''' Working defaults for every coil field. The outside diameter has to stay above the inside one
	''' for a pipe wall to exist: with these defaults the wall is (0.034 - 0.024) / 2 = 0.005 in the
	''' stored length unit. The setters accept any value, so keeping that ordering is up to whoever
	''' edits them.
	''' </summary>
	Protected Overrides Sub Init()
		GroundSolarReflectanceField = 0.18
		GroundThermalConductivityField = 0.7
		GroundHeatCapacityField = 1840
		GroundDensityField = 1280
		PipeInsideDiameterField = 0.024
		PipeOutsideDiameterField = 0.034
		PipeThermalConductivityField = 0.35
		LoopPitchField = 0.4
		LoopWidthField = 0.8
		TrenchLengthField = 50
		TrenchDepthField = 1
	End Sub

	''' <summary>
	''' Raw accessor in the stored unit; Clone copies through these, so a copy involves no unit
	''' conversion.
	''' </summary>
	Public Property GroundThermalConductivity() As Double
		Get
			Return GroundThermalConductivityField
		End Get
		Set(ByVal value As Double)
			GroundThermalConductivityField = value
		End Set
	End Property
	''' <summary>
	''' The getter formats the stored value with the converter's thermal_conductivity quantity, and
	''' the setter parses text back with the same quantity, so a shown value retyped unchanged
	''' returns to the same field. The getter and setter pass their last two arguments in mirrored
	''' order; keep that pattern when adding a quantity.
	''' </summary>
	<OurDisplayName("LBL_GroundThermalConductivity")>
	Public Property GroundThermalConductivityConv() As String
		Get
			Dim ret As String = ""
			ret = tpdxGlobals.Converter.GetStringByValue(GroundThermalConductivityField, TasConv.Quantities.thermal_conductivity, 0, -1)
			Return ret
		End Get
		Set(ByVal value As String)
			' The converted number is stored without any range check.
			Dim ret As Double = tpdxGlobals.Converter.GetValueByString(value, TasConv.Quantities.thermal_conductivity, -1, 0)
			GroundThermalConductivityField = ret
		End Set
	End Property

	Public Property GroundHeatCapacity() As Double
		Get
			Return GroundHeatCapacityField
		End Get
		Set(ByVal value As Double)
			GroundHeatCapacityField = value
		End Set
	End Property
	''' <summary>
	''' Same format-and-parse pair as the conductivity property, using the specific_energy_K
	''' quantity.
	''' </summary>
	<OurDisplayName("LBL_GroundHeatCapacity")>
	Public Property GroundHeatCapacityConv() As String
		Get
			Dim ret As String = ""
			ret = tpdxGlobals.Converter.GetStringByValue(GroundHeatCapacityField, TasConv.Quantities.specific_energy_K, 0, -1)
			Return ret
		End Get
		Set(ByVal value As String)
			Dim ret As Double = tpdxGlobals.Converter.GetValueByString(value, TasConv.Quantities.specific_energy_K, -1, 0)
			GroundHeatCapacityField = ret
		End Set
	End Property

	Public Property GroundDensity() As Double
		Get
			Return GroundDensityField
		End Get
		Set(ByVal value As Double)
			GroundDensityField = value
		End Set
	End Property
	''' <summary>
	''' Same pair again, using the density quantity.
	''' </summary>
	<OurDisplayName("LBL_GroundDensity")>
	Public Property GroundDensityConv() As String
		Get
			Dim ret As String = ""
			ret = tpdxGlobals.Converter.GetStringByValue(GroundDensityField, TasConv.Quantities.density, 0, -1)
			Return ret
		End Get
		Set(ByVal value As String)
			Dim ret As Double = tpdxGlobals.Converter.GetValueByString(value, TasConv.Quantities.density, -1, 0)
			GroundDensityField = ret
		End Set
	End Property

	''' <summary>
	''' The only coil value with no ...Conv twin: reflectance is a dimensionless ratio, so the
	''' Double itself carries the display name and is edited without conversion.
	''' </summary>
	<OurDisplayName("LBL_GroundSolarReflectance")>
	Public Property GroundSolarReflectance() As Double
		Get
			Return GroundSolarReflectanceField
		End Get
		Set(ByVal value As Double)
			GroundSolarReflectanceField = value

		End Set
	End Property

	Public Property PipeInsideDiameter() As Double
		Get
			Return PipeInsideDiameterField
		End Get
		Set(ByVal value As Double)
			PipeInsideDiameterField = value
		End Set
	End Property
	''' <summary>
	''' All six length values (both diameters, loop pitch and width, trench length and depth) use
	''' the length quantity, so changing the display length unit rescales them together.
	''' </summary>
	<OurDisplayName("LBL_PipeInsideDiameter")>
	Public Property PipeInsideDiameterConv() As String
		Get
			Dim ret As String = ""
			ret = tpdxGlobals.Converter.GetStringByValue(PipeInsideDiameterField, TasConv.Quantities.length, 0, -1)
			Return ret
		End Get
		Set(ByVal value As String)
			Dim ret As Double = tpdxGlobals.Converter.GetValueByString(value, TasConv.Quantities.length, -1, 0)
			PipeInsideDiameterField = ret
		End Set
	End Property

	''' <summary>
	''' Sent to TPD as PipeDiamOut; see Init for how it relates to the inside diameter.
	''' </summary>
	Public Property PipeOutsideDiameter() As Double
		Get
			Return PipeOutsideDiameterField
		End Get
		Set(ByVal value As Double)
			PipeOutsideDiameterField = value
		End Set
	End Property
	<OurDisplayName("LBL_PipeOutsideDiameter")>
	Public Property PipeOutsideDiameterConv() As String
		Get
			Dim ret As String = ""
			ret = tpdxGlobals.Converter.GetStringByValue(PipeOutsideDiameterField, TasConv.Quantities.length, 0, -1)
			Return ret
		End Get
		Set(ByVal value As String)
			Dim ret As Double = tpdxGlobals.Converter.GetValueByString(value, TasConv.Quantities.length, -1, 0)
			PipeOutsideDiameterField = ret
		End Set
	End Property

	Public Property PipeThermalConductivity() As Double
		Get
			Return PipeThermalConductivityField
		End Get
		Set(ByVal value As Double)
			PipeThermalConductivityField = value
		End Set
	End Property
	''' <summary>
	''' Converted like the ground conductivity, but kept in its own field; Export sends it as
	''' PipeConductivity.
	''' </summary>
	<OurDisplayName("LBL_PipeThermalConductivity")>
	Public Property PipeThermalConductivityConv() As String
		Get
			Dim ret As String = ""
			ret = tpdxGlobals.Converter.GetStringByValue(PipeThermalConductivityField, TasConv.Quantities.thermal_conductivity, 0, -1)
			Return ret
		End Get
		Set(ByVal value As String)
			Dim ret As Double = tpdxGlobals.Converter.GetValueByString(value, TasConv.Quantities.thermal_conductivity, -1, 0)
			PipeThermalConductivityField = ret
		End Set
	End Property

	Public Property LoopPitch() As Double
		Get
			Return LoopPitchField
		End Get
		Set(ByVal value As Double)
			LoopPitchField = value
		End Set
	End Property
	''' <summary>
	''' Loop pitch and width are exported to properties of the same name on the TPD coil.
	''' </summary>
	<OurDisplayName("LBL_LoopPitch")>
	Public Property LoopPitchConv() As String
		Get
			Dim ret As String = ""
			ret = tpdxGlobals.Converter.GetStringByValue(LoopPitchField, TasConv.Quantities.length, 0, -1)
			Return ret
		End Get
		Set(ByVal value As String)
			Dim ret As Double = tpdxGlobals.Converter.GetValueByString(value, TasConv.Quantities.length, -1, 0)
			LoopPitchField = ret
		End Set
	End Property

	Public Property LoopWidth() As Double
		Get
			Return LoopWidthField
		End Get
		Set(ByVal value As Double)
			LoopWidthField = value
		End Set
	End Property
	<OurDisplayName("LBL_LoopWidth")>
	Public Property LoopWidthConv() As String
		Get
			Dim ret As String = ""
			ret = tpdxGlobals.Converter.GetStringByValue(LoopWidthField, TasConv.Quantities.length, 0, -1)
			Return ret
		End Get
		Set(ByVal value As String)
			Dim ret As Double = tpdxGlobals.Converter.GetValueByString(value, TasConv.Quantities.length, -1, 0)
			LoopWidthField = ret
		End Set
	End Property

	Public Property TrenchLength() As Double
		Get
			Return TrenchLengthField
		End Get
		Set(ByVal value As Double)
			TrenchLengthField = value
		End Set
	End Property
	''' <summary>
	''' Trench length and depth default to 50 and 1 in the stored length unit and are exported under
	''' matching names.
	''' </summary>
	<OurDisplayName("LBL_TrenchLength")>
	Public Property TrenchLengthConv() As String
		Get
			Dim ret As String = ""
			ret = tpdxGlobals.Converter.GetStringByValue(TrenchLengthField, TasConv.Quantities.length, 0, -1)
			Return ret
		End Get
		Set(ByVal value As String)
			Dim ret As Double = tpdxGlobals.Converter.GetValueByString(value, TasConv.Quantities.length, -1, 0)
			TrenchLengthField = ret
		End Set
	End Property

	Public Property TrenchDepth() As Double
		Get
			Return TrenchDepthField
		End Get
		Set(ByVal value As Double)
			TrenchDepthField = value
		End Set
	End Property
	<OurDisplayName("LBL_TrenchDepth")>
	Public Property TrenchDepthConv() As String
		Get
			Dim ret As String = ""
			ret = tpdxGlobals.Converter.GetStringByValue(TrenchDepthField, TasConv.Quantities.length, 0, -1)
			Return ret
		End Get
		Set(ByVal value As String)
			Dim ret As Double = tpdxGlobals.Converter.GetValueByString(value, TasConv.Quantities.length, -1, 0)
			TrenchDepthField = ret
		End Set
	End Property

	''' <summary>
	''' Builds a fresh coil, whose constructor runs Init, then overwrites the name, group type and
	''' all eleven fields, so no Init default survives. The system and mapping dictionaries are not
	''' read because the coil holds no source, condition or group references. Neither GUID nor
	''' TPDObject is copied from the source; Export sets them on the clone.
	''' </summary>
	Public Overrides Function Clone(ByVal sys As HVACBase, ByVal srcs As Dictionary(Of FuelSource, FuelSource), ByVal dcs As Dictionary(Of DesignCondition, DesignCondition), ByVal grps As Dictionary(Of BaseGroup, BaseGroup)) As compBase
		Dim ret As New compSlinky
		ret.Name = Name
		ret.GroupType = GroupType
		ret.GroundThermalConductivity = GroundThermalConductivity
		ret.GroundHeatCapacity = GroundHeatCapacity
		ret.GroundDensity = GroundDensity
		ret.PipeInsideDiameter = PipeInsideDiameter
		ret.PipeOutsideDiameter = PipeOutsideDiameter
		ret.PipeThermalConductivity = PipeThermalConductivity
		ret.GroundSolarReflectance = GroundSolarReflectance
		ret.LoopPitch = LoopPitch
		ret.LoopWidth = LoopWidth
		ret.TrenchLength = TrenchLength
		ret.TrenchDepth = TrenchDepth
		Return ret
	End Function

	''' <summary>
	''' With bAdd True, obj must be a TPD.PlantRoom and a new coil is added to it; otherwise obj
	''' must already be a SlinkyCoil and is updated in place. Any other type makes CType throw
	''' InvalidCastException.
	''' </summary>
	Public Overrides Function Export(obj As Object, bAdd As Boolean) As Object
		Dim plt As TPD.PlantRoom
		Dim tpd_slinky As SlinkyCoil
		If bAdd Then
			plt = CType(obj, TPD.PlantRoom)
			tpd_slinky = plt.AddSlinkyCoil()
		Else
			tpd_slinky = CType(obj, SlinkyCoil)
			plt = tpd_slinky.GetPlantRoom()
		End If

		tpd_slinky.Name = Name

		' The stored fields are written directly, bypassing the converter. Several TPD names
		' differ from the ones used here (GroundConductivity, GroundHeatCap, PipeDiamIn,
		' PipeDiamOut), so a new field needs this mapping as well as Clone and Serialise.
		tpd_slinky.GroundConductivity = GroundThermalConductivityField
		tpd_slinky.GroundDensity = GroundDensityField
		tpd_slinky.GroundHeatCap = GroundHeatCapacityField
		tpd_slinky.GroundSolarReflectance = GroundSolarReflectanceField
		tpd_slinky.LoopPitch = LoopPitchField
		tpd_slinky.LoopWidth = LoopWidthField
		tpd_slinky.PipeConductivity = PipeThermalConductivityField
		tpd_slinky.PipeDiamIn = PipeInsideDiameterField
		tpd_slinky.PipeDiamOut = PipeOutsideDiameterField
		tpd_slinky.TrenchDepth = TrenchDepthField
		tpd_slinky.TrenchLength = TrenchLengthField

		' Taking the TPD object's GUID and keeping a reference binds this component to it;
		' anything that later reads TPDObject relies on Export having run.
		GUID = tpd_slinky.GUID
		TPDObject = tpd_slinky

		Return tpd_slinky
	End Function

	''' <summary>
	''' Base fields are written first, then each coil field under a key equal to its property name.
	''' Those keys form the stored XML, so renaming one changes the file format.
	''' </summary>
	Public Overrides Sub Serialise(ByVal node As XmlWrapper)
		MyBase.Serialise(node)

		node.Serialise("GroundSolarReflectance", GroundSolarReflectanceField)
		node.Serialise("GroundThermalConductivity", GroundThermalConductivityField)
		node.Serialise("GroundHeatCapacity", GroundHeatCapacityField)
		node.Serialise("GroundDensity", GroundDensityField)
		node.Serialise("PipeInsideDiameter", PipeInsideDiameterField)
		node.Serialise("PipeOutsideDiameter", PipeOutsideDiameterField)
		node.Serialise("PipeThermalConductivity", PipeThermalConductivityField)
		node.Serialise("LoopPitch", LoopPitchField)
		node.Serialise("LoopWidth", LoopWidthField)
		node.Serialise("TrenchLength", TrenchLengthField)
		node.Serialise("TrenchDepth", TrenchDepthField)

	End Sub

End Class
