' Holds the inputs for a vertical borehole ground source as twelve private fields, seeded by Init.
' Each field is shown in a property grid either directly or through a string property that
' converts between the stored number and display text via converter. Export copies the raw field
' values onto a TPD GroundSource, either one newly added to a plant room or one passed in, and
' keeps that object's GUID and reference. Clone and Serialise read the same fields, so a new field
' has to be added to all three as well as to Init. The average ground temperature uses -1000 as a
' marker that is shown as a resource label instead of a number.
Imports System.ComponentModel

Public Class compVerticalBorehole
	Inherits compBase
	''' <summary>
	''' Instance field initializers, rm included, run after MyBase.New returns, so rm is set before
	''' the name lookup. The Init call comes after the zero initializers below, so its defaults are
	''' what a new instance holds.
	''' </summary>
	Sub New()
		MyBase.New()
		Name = rm.GetString("LBL_VerticalBorehole")
		Init()
	End Sub
	Private rm As Resources.ResourceManager = My.Resources.ResourceManager
	''' <summary>
	''' AverageGroundTemperature starts at -1000, so the grid first shows the
	''' LBL_AsGroundWaterTemperature text and Export sends -1000 until a value is chosen.
	''' </summary>
	Protected Overrides Sub Init()
		NumberOfBoreholesField = 1
		BoreholeLengthField = 76.2
		BoreholeDiameterField = 0.127
		GroundThermalConductivityField = 0.693
		GroundHeatCapacityField = 1000
		GroundDensityField = 2347
		GFunctionReferenceRatioField = 0.0005
		PipeInsideDiameterField = 0.0219
		PipeOutsideDiameterField = 0.0267
		PipeThermalConductivityField = 0.391
		GroutThermalConductivityField = 0.693
		AverageGroundTemperatureField = -1000
	End Sub
	<Browsable(False)> _
	Public Overrides ReadOnly Property ComponentType() As tpdxEnums.ComponentType
		Get
			Return tpdxEnums.ComponentType.VerticalBorehole
		End Get
	End Property
#Region "Properties"

	''' <summary>
	''' The Double and Integer properties read and write these fields unchanged, while the Conv
	''' string properties pass them through converter; Export, Clone and Serialise all work on the
	''' fields themselves.
	''' </summary>
	Private NumberOfBoreholesField As Integer = 0

	Private BoreholeLengthField As Double = 0


	Private BoreholeDiameterField As Double = 0


	Private GroundThermalConductivityField As Double = 0


	Private GroundHeatCapacityField As Double = 0


	Private GroundDensityField As Double = 0
	Private GFunctionReferenceRatioField As Double = 0

	Private PipeInsideDiameterField As Double = 0


	Private PipeOutsideDiameterField As Double = 0


	Private PipeThermalConductivityField As Double = 0


	Private GroutThermalConductivityField As Double = 0

	Private AverageGroundTemperatureField As Double = 0
#Region "Number of Boreholes"
	<OurDisplayName("LBL_NumberOfBoreholes")> _
	Public Property NumberBoreholes() As Integer
		Get
			Return NumberOfBoreholesField
		End Get
		Set(ByVal value As Integer)
			NumberOfBoreholesField = value
		End Set
	End Property
#End Region

#Region "Borehole Length"
	''' <summary>
	''' Raw value with no conversion, which Clone uses; the grid-labelled text form of the same
	''' field is BoreholeLengthConv.
	''' </summary>
	Public Property BoreholeLength() As Double
		Get
			Return BoreholeLengthField
		End Get
		Set(ByVal value As Double)
			BoreholeLengthField = value
		End Set
	End Property
	<OurDisplayName("LBL_BoreholeLength")> _
	Public Property BoreholeLengthConv() As String
		Get
			Dim str As String = ""
			' Conversion code 12 is shared with BoreholeDiameter and both pipe diameters, so these
			' four fields go through the same conversion. The getter passes 0, -1 and the setter
			' -1, 0; every Conv pair in this class uses that mirrored order.
			str = converter.GetStringByValue(BoreholeLengthField, 12, 0, -1)
			Return str
		End Get
		Set(ByVal value As String)
			' The converted number is stored without any check here, so a zero or negative result
			' is kept and later exported as it is.
			Dim dVal As Double = converter.GetValueByString(value, 12, -1, 0)
			BoreholeLengthField = dVal
		End Set
	End Property
#End Region

#Region "Borehole Diameter"
	Public Property BoreholeDiameter() As Double
		Get
			Return BoreholeDiameterField
		End Get
		Set(ByVal value As Double)
			BoreholeDiameterField = value
		End Set
	End Property
	<OurDisplayName("LBL_BoreholeDiameter")> _
	Public Property BoreholeDiameterConv() As String
		Get
			Dim str As String = ""
			str = converter.GetStringByValue(BoreholeDiameterField, 12, 0, -1)
			Return str
		End Get
		Set(ByVal value As String)
			Dim dVal As Double = converter.GetValueByString(value, 12, -1, 0)
			BoreholeDiameterField = dVal
		End Set
	End Property
#End Region

#Region "Ground Thermal Conductivity"
	Public Property GroundThermalConductivity() As Double
		Get
			Return GroundThermalConductivityField
		End Get
		Set(ByVal value As Double)
			GroundThermalConductivityField = value
		End Set
	End Property
	<OurDisplayName("LBL_GroundThermalConductivity")> _
	Public Property GroundThermalConductivityConv() As String
		Get
			Dim str As String = ""
			' Code 132 is used for the ground, pipe and grout conductivities alike.
			str = converter.GetStringByValue(GroundThermalConductivityField, 132, 0, -1)
			Return str
		End Get
		Set(ByVal value As String)
			Dim dVal As Double = converter.GetValueByString(value, 132, -1, 0)
			GroundThermalConductivityField = dVal
		End Set
	End Property
#End Region

#Region "Ground Heat Capacity"
	Public Property GroundHeatCapacity() As Double
		Get
			Return GroundHeatCapacityField
		End Get
		Set(ByVal value As Double)
			GroundHeatCapacityField = value
		End Set
	End Property
	<OurDisplayName("LBL_GroundHeatCapacity")> _
	Public Property GroundHeatCapacityConv() As String
		Get
			Dim str As String = ""
			' Heat capacity and density use their own conversion codes, 133 and 91, which no other
			' field in this class uses.
			str = converter.GetStringByValue(GroundHeatCapacityField, 133, 0, -1)
			Return str
		End Get
		Set(ByVal value As String)
			Dim dVal As Double = converter.GetValueByString(value, 133, -1, 0)
			GroundHeatCapacityField = dVal
		End Set
	End Property
#End Region
#Region "Ground Density"
	Public Property GroundDensity() As Double
		Get
			Return GroundDensityField
		End Get
		Set(ByVal value As Double)
			GroundDensityField = value
		End Set
	End Property
	<OurDisplayName("LBL_GroundDensity")> _
	Public Property GroundDensityConv() As String
		Get
			Dim str As String = ""
			str = converter.GetStringByValue(GroundDensityField, 91, 0, -1)
			Return str
		End Get
		Set(ByVal value As String)
			Dim dVal As Double = converter.GetValueByString(value, 91, -1, 0)
			GroundDensityField = dVal
		End Set
	End Property
#End Region

#Region "Reference Ratio"
	''' <summary>
	''' Shown directly as a Double with no conversion, so the grid edits the stored ratio itself, as
	''' it does for the Integer NumberBoreholes.
	''' </summary>
	<OurDisplayName("LBL_GFunctionReferenceRatio")> _
	Public Property GFunctionReferenceRatio() As Double
		Get
			Return GFunctionReferenceRatioField
		End Get
		Set(ByVal value As Double)
			GFunctionReferenceRatioField = value
		End Set
	End Property
#End Region
#Region "Pipe Inside Diameter"
	Public Property PipeInsideDiameter() As Double
		Get
			Return PipeInsideDiameterField
		End Get
		Set(ByVal value As Double)
			PipeInsideDiameterField = value
		End Set
	End Property
	<OurDisplayName("LBL_PipeInsideDiameter")> _
	Public Property PipeInsideDiameterConv() As String
		Get
			Dim str As String = ""
			str = converter.GetStringByValue(PipeInsideDiameterField, 12, 0, -1)
			Return str
		End Get
		Set(ByVal value As String)
			Dim dVal As Double = converter.GetValueByString(value, 12, -1, 0)
			PipeInsideDiameterField = dVal
		End Set
	End Property
#End Region
#Region "Pipe outside Diameter"
	Public Property PipeOutsideDiameter() As Double
		Get
			Return PipeOutsideDiameterField
		End Get
		Set(ByVal value As Double)
			PipeOutsideDiameterField = value
		End Set
	End Property
	<OurDisplayName("LBL_PipeOutsideDiameter")> _
	Public Property PipeOutsideDiameterConv() As String
		Get
			Dim str As String = ""
			str = converter.GetStringByValue(PipeOutsideDiameterField, 12, 0, -1)
			Return str
		End Get
		Set(ByVal value As String)
			Dim dVal As Double = converter.GetValueByString(value, 12, -1, 0)
			PipeOutsideDiameterField = dVal
		End Set
	End Property
#End Region

#Region "Pipe thermal Conductivity"
	Public Property PipeThermalConductivity() As Double
		Get
			Return PipeThermalConductivityField
		End Get
		Set(ByVal value As Double)
			PipeThermalConductivityField = value
		End Set
	End Property
	<OurDisplayName("LBL_PipeThermalConductivity")> _
	Public Property PipeThermalConductivityConv() As String
		Get
			Dim str As String = ""
			str = converter.GetStringByValue(PipeThermalConductivityField, 132, 0, -1)
			Return str
		End Get
		Set(ByVal value As String)
			Dim dVal As Double = converter.GetValueByString(value, 132, -1, 0)
			PipeThermalConductivityField = dVal
		End Set
	End Property
#End Region
#Region "Grout thermal Conductivity"
	Public Property GroutThermalConductivity() As Double
		Get
			Return GroutThermalConductivityField
		End Get
		Set(ByVal value As Double)
			GroutThermalConductivityField = value
		End Set
	End Property
	<OurDisplayName("LBL_GroutThermalConductivity")> _
	Public Property GroutThermalConductivityConv() As String
		Get
			Dim str As String = ""
			str = converter.GetStringByValue(GroutThermalConductivityField, 132, 0, -1)
			Return str
		End Get
		Set(ByVal value As String)
			Dim dVal As Double = converter.GetValueByString(value, 132, -1, 0)
			GroutThermalConductivityField = dVal
		End Set
	End Property
#End Region
#Region "Average Ground Temperature"
	Public Property AverageGroundTemperature() As Double
		Get
			Return AverageGroundTemperatureField
		End Get
		Set(ByVal value As Double)
			AverageGroundTemperatureField = value
		End Set
	End Property
	''' <summary>
	''' Text from the drop-down editor arrives in the setter below, which checks for two resource
	''' labels before it falls back to parsing a temperature.
	''' </summary>
	<OurDisplayName("LBL_AverageGroundTemperature"), _
	Editor(GetType(OutdoorAirtempCombo), GetType(Drawing.Design.UITypeEditor))> _
	Public Property AverageGroundTemperatureConv() As String
		Get
			Dim str As String = ""
			' Select Case on a Double compares exactly, so only a field holding precisely -1000
			' shows the label. Any other number, such as -999.5, is converted and shown as a
			' temperature.
			Select Case AverageGroundTemperatureField
				Case -1000
					str = rm.GetString("LBL_AsGroundWaterTemperature")
				Case Else
					str = converter.GetStringByValue(AverageGroundTemperatureField, tpdxEnums.ConvType.TEMP, 0, -1)
			End Select
			Return str
		End Get
		Set(ByVal value As String)
			' The Case expressions are evaluated in order at run time against the current resource
			' strings. A typed entry that equals a label's text is therefore taken as that label
			' and not parsed.
			Select Case value
				Case rm.GetString("LBL_AsGroundWaterTemperature")
					AverageGroundTemperatureField = -1000
				Case rm.GetString("LBL_Value")
					' Choosing LBL_Value leaves marker mode with a starting value of 10, which the
					' getter then shows through the TEMP conversion.
					AverageGroundTemperatureField = 10
				Case Else
					' A typed temperature that converts to exactly -1000 is stored as the marker
					' value, and afterwards the getter shows the label for it.
					Dim dVal As Double = converter.GetValueByString(value, tpdxEnums.ConvType.TEMP, -1, 0)
					AverageGroundTemperatureField = dVal
			End Select
		End Set
	End Property
#End Region

#End Region
	''' <summary>
	''' The new instance's constructor runs Init, but Name, GroupType and all twelve borehole values
	''' are then overwritten through the public properties, so no Init default survives in the copy.
	''' </summary>
	Public Overrides Function Clone(ByVal sys As HVACBase, ByVal srcs As System.Collections.Generic.Dictionary(Of FuelSource, FuelSource), ByVal dcs As System.Collections.Generic.Dictionary(Of DesignCondition, DesignCondition), ByVal grps As System.Collections.Generic.Dictionary(Of BaseGroup, BaseGroup)) As compBase
		Dim cln As New compVerticalBorehole
		cln.Name = Name
		cln.GroupType = GroupType
		cln.NumberBoreholes = Me.NumberBoreholes
		cln.BoreholeLength = Me.BoreholeLength
		cln.BoreholeDiameter = Me.BoreholeDiameter
		cln.GroundThermalConductivity = Me.GroundThermalConductivity
		cln.GroundHeatCapacity = Me.GroundHeatCapacity
		cln.GroundDensity = Me.GroundDensity
		cln.GFunctionReferenceRatio = Me.GFunctionReferenceRatio
		cln.PipeInsideDiameter = Me.PipeInsideDiameter
		cln.PipeOutsideDiameter = Me.PipeOutsideDiameter
		cln.PipeThermalConductivity = Me.PipeThermalConductivity
		cln.GroutThermalConductivity = Me.GroutThermalConductivity
		cln.AverageGroundTemperature = Me.AverageGroundTemperature
		Return cln
	End Function
	''' <summary>
	''' bAdd selects the mode. When True, obj must be a TPD PlantRoom, and a new GroundSource is
	''' added to it. When False, obj must be an existing GroundSource, which is updated in place. An
	''' obj of any other type makes CType throw InvalidCastException.
	''' </summary>
	Public Overrides Function Export(ByVal obj As Object, ByVal bAdd As Boolean) As Object
		Dim pr As TPD.PlantRoom
		Dim col As TPD.GroundSource
		If bAdd Then
			pr = CType(obj, TPD.PlantRoom)
			col = pr.AddGroundSource
		Else
			col = CType(obj, TPD.GroundSource)
			pr = col.GetPlantRoom
		End If
		' The stored numbers are written, not the converted strings, so the TPD object receives
		' the -1000 marker unchanged as GroundTemp.
		col.Name = Name
		col.Bhdiameter = BoreholeDiameterField
		col.Bhlength = BoreholeLengthField
		col.GfunctionReferenceRatio = GFunctionReferenceRatioField
		col.GroundConductivity = GroundThermalConductivityField
		col.GroundDensity = GroundDensityField
		col.GroundHeatCapacity = GroundHeatCapacityField
		col.GroutConductivity = GroutThermalConductivityField
		col.NumBoreholes = NumberOfBoreholesField
		col.PipeConductivity = PipeThermalConductivityField
		col.PipeInDiameter = PipeInsideDiameterField
		col.PipeOutDiameter = PipeOutsideDiameterField
		col.GroundTemp = AverageGroundTemperatureField
		' On each Export the component replaces its GUID with the exported GroundSource's GUID and
		' keeps that object in TPDObject.
		GUID = col.GUID
		TPDObject = col
		Return col
	End Function
	''' <summary>
	''' Base-class data is written first, then each field under a fixed key. The key strings are the
	''' saved names, so renaming one changes the stored format. AverageGroundTemperature is saved as
	''' -1000 while it is in marker mode.
	''' </summary>
	Public Overrides Sub Serialise(ByVal node As XmlWrapper)
		'Serialise base class object
		MyBase.Serialise(node)
		node.Serialise("NumberOfBoreholes", NumberOfBoreholesField)
		node.Serialise("BoreholeLength", BoreholeLengthField)
		node.Serialise("BoreholeDiameter", BoreholeDiameterField)
		node.Serialise("GroundThermalConductivity", GroundThermalConductivityField)
		node.Serialise("GroundHeatCapacity", GroundHeatCapacityField)
		node.Serialise("GroundDensity", GroundDensityField)
		node.Serialise("GFunctionReferenceRatio", GFunctionReferenceRatioField)
		node.Serialise("PipeInsideDiameter", PipeInsideDiameterField)
		node.Serialise("PipeOutsideDiameter", PipeOutsideDiameterField)
		node.Serialise("PipeThermalConductivity", PipeThermalConductivityField)
		node.Serialise("GroutThermalConductivity", GroutThermalConductivityField)
		node.Serialise("AverageGroundTemperature", AverageGroundTemperatureField)
	End Sub
End Class
