' Models a storage tank with insulation, size, ambient temperature and two heat-exchange ports,
' edited through converted string properties and passed to the TPD plant model. Init sets the
' defaults and creates both ports with this tank as their parent. Clone copies the values,
' replaces the ports with their own clones and re-points each port's parent. Export writes the
' tank and port values onto a TPD Tank and keeps that object, which the two result methods later
' cast back to read hourly results.
Imports System.ComponentModel
Imports TPD

Public Class compTank
	Inherits compBase

	''' <summary>
	''' Init replaces these initialisers in the constructor; the ports in particular stay Nothing
	''' until then.
	''' </summary>
	Private DescriptionField As String = ""
	Private InsulationConductivityField As Double = 0.0#
	Private InsulationThicknessField As Double = 0.0#
	Private DesignPressureDropTankField As Double = 0.0#
	Private VolumeField As Double = 0.0#
	Private HeightField As Double = 0.0#
	Private AmbientTemperatureOutsideTankField As Double = 0.0#
	Private TopPortField As compPort = Nothing
	Private BottomPortField As compPort = Nothing

	Private rm As System.Resources.ResourceManager = My.Resources.ResourceManager

	Public Sub New()
		Init()
	End Sub

	Protected Overrides Sub Init()
		Me.InsulationConductivity = 0.03
		' The thickness is converted as length_small, while Height uses length, so the two are
		' displayed through different unit quantities.
		Me.InsulationThickness = 80
		Me.DesignPressureDropTank = 25
		Me.Volume = 1000
		Me.Height = 2
		Me.AmbientTemperatureOutsideTank = 21


		' Both ports have to exist before the next four lines use them, and each receives this
		' tank as its parent.
		Me.TopPortField = New compPort(Me)
		Me.BottomPortField = New compPort(Me)

		Me.TopPort.Efficiency = 1
		Me.TopPort.PressureDrop = 25
		Me.BottomPort.Efficiency = 1
		Me.BottomPort.PressureDrop = 25

		Me.Name = rm.GetString("LBL_Tank")
	End Sub

	Public Overrides Sub InitSpecial(ByVal type As tpdxEnums.InitType)

		Select Case type
		End Select

	End Sub

	<Browsable(False)>
	Public Overrides ReadOnly Property ComponentType() As tpdxEnums.ComponentType
		Get
			Return tpdxEnums.ComponentType.Tank
		End Get
	End Property

	''' <summary>
	''' Hidden and without a display name; Clone and Serialise carry it, but Export does not send it
	''' to TPD.
	''' </summary>
	<Browsable(False)>
	Public Property Description() As String
		Get
			Return DescriptionField
		End Get
		Set(ByVal value As String)
			DescriptionField = value
		End Set
	End Property

	<Browsable(False)>
	Public Property InsulationConductivity() As Double
		Get
			Return InsulationConductivityField
		End Get
		Set(ByVal value As Double)
			InsulationConductivityField = value
		End Set
	End Property
	<OurDisplayName("LBL_InsulationConductivity")>
	Public Property InsulationConductivityConv() As String
		Get
			Dim ret As String = ""
			ret = tpdxGlobals.Converter.GetStringByValue(InsulationConductivityField, TasConv.Quantities.thermal_conductivity, 0, -1)
			Return ret
		End Get
		Set(ByVal value As String)
			Dim ret As Double = tpdxGlobals.Converter.GetValueByString(value, TasConv.Quantities.thermal_conductivity, -1, 0)
			InsulationConductivityField = ret
		End Set
	End Property

	''' <summary>
	''' The raw double is hidden from the grid; only the converted twin below is shown.
	''' </summary>
	<Browsable(False)>
	Public Property InsulationThickness() As Double
		Get
			Return InsulationThicknessField
		End Get
		Set(ByVal value As Double)
			InsulationThicknessField = value
		End Set
	End Property
	<OurDisplayName("LBL_InsulationThickness")>
	Public Property InsulationThicknessConv() As String
		Get
			Dim ret As String = ""
			ret = tpdxGlobals.Converter.GetStringByValue(InsulationThicknessField, TasConv.Quantities.length_small, 0, -1)
			Return ret
		End Get
		Set(ByVal value As String)
			Dim ret As Double = tpdxGlobals.Converter.GetValueByString(value, TasConv.Quantities.length_small, -1, 0)
			InsulationThicknessField = ret
		End Set
	End Property

	''' <summary>
	''' Hidden and read-only in the grid and without a Conv twin, so only code sets it; Export sends
	''' it as DesignPressureDrop3.
	''' </summary>
	<OurDisplayName("LBL_DesignPressureDopTankKPA"), Browsable(False), [ReadOnly](True)>
	Public Property DesignPressureDropTank() As Double
		Get
			Return DesignPressureDropTankField
		End Get
		Set(ByVal value As Double)
			DesignPressureDropTankField = value
		End Set
	End Property

	<Browsable(False)>
	Public Property Volume() As Double
		Get
			Return VolumeField
		End Get
		Set(ByVal value As Double)
			VolumeField = value
		End Set
	End Property
	<OurDisplayName("LBL_Volume")>
	Public Property VolumeConv() As String
		Get
			Dim ret As String = ""
			ret = tpdxGlobals.Converter.GetStringByValue(VolumeField, TasConv.Quantities.vol, 0, -1)
			Return ret
		End Get
		Set(ByVal value As String)
			Dim ret As Double = tpdxGlobals.Converter.GetValueByString(value, TasConv.Quantities.vol, -1, 0)
			VolumeField = ret
		End Set
	End Property

	<Browsable(False)>
	Public Property Height() As Double
		Get
			Return HeightField
		End Get
		Set(ByVal value As Double)
			HeightField = value
		End Set
	End Property
	<OurDisplayName("LBL_Height")>
	Public Property HeightConv() As String
		Get
			Dim ret As String = ""
			ret = tpdxGlobals.Converter.GetStringByValue(HeightField, TasConv.Quantities.length, 0, -1)
			Return ret
		End Get
		Set(ByVal value As String)
			Dim ret As Double = tpdxGlobals.Converter.GetValueByString(value, TasConv.Quantities.length, -1, 0)
			HeightField = ret
		End Set
	End Property

	''' <summary>
	''' No Conv twin and hidden, so only code changes it; Export writes it into AmbTemp.Value.
	''' </summary>
	<OurDisplayName("LBL_AmbientTemperatureOutsideTankdegC")>
	<Browsable(False)>
	Public Property AmbientTemperatureOutsideTank() As Double
		Get
			Return AmbientTemperatureOutsideTankField
		End Get
		Set(ByVal value As Double)
			AmbientTemperatureOutsideTankField = value
		End Set
	End Property

	''' <summary>
	''' The setter stores the given port as it is and does not change its parent; Clone resets that
	''' itself.
	''' </summary>
	<Browsable(False)>
	<[ReadOnly](True)>
	<OurDisplayName("LBL_TopPort")>
	Public Property TopPort() As compPort
		Get
			Return TopPortField
		End Get
		Set(ByVal value As compPort)
			TopPortField = value
		End Set
	End Property

	<Browsable(False)>
	<OurDisplayName("LBL_BottomPort")>
	<[ReadOnly](True)>
	Public Property BottomPort() As compPort
		Get
			Return BottomPortField
		End Get
		Set(ByVal value As compPort)
			BottomPortField = value
		End Set
	End Property

	''' <summary>
	''' The new tank's constructor has already built default ports, which are replaced here by
	''' clones of this tank's ports. Unlike the coil's Clone, this copies GUID, so the copy shares
	''' the source's GUID until Export overwrites it.
	''' </summary>
	Public Overrides Function Clone(ByVal sys As HVACBase, ByVal srcs As Dictionary(Of FuelSource, FuelSource), ByVal dcs As Dictionary(Of DesignCondition, DesignCondition), ByVal grps As Dictionary(Of BaseGroup, BaseGroup)) As compBase
		Dim ret As New compTank
		ret.AmbientTemperatureOutsideTank = AmbientTemperatureOutsideTank
		ret.BottomPort = BottomPort.Clone()
		ret.Description = Description
		ret.DesignPressureDropTank = DesignPressureDropTank
		ret.GroupType = GroupType
		ret.GUID = GUID
		ret.Height = Height
		ret.InsulationConductivity = InsulationConductivity
		ret.InsulationThickness = InsulationThickness
		ret.Name = Name
		ret.TopPort = TopPort.Clone()
		ret.Volume = Volume

		' Re-pointing the parent makes the copied ports belong to the new tank, whatever their own
		' Clone assigned.
		ret.TopPort.Parent = ret
		ret.BottomPort.Parent = ret

		Return ret
	End Function

	''' <summary>
	''' bAdd chooses between adding a Tank to a PlantRoom and updating an existing Tank; an object
	''' of the wrong type makes CType throw InvalidCastException.
	''' </summary>
	Public Overrides Function Export(obj As Object, bAdd As Boolean) As Object
		Dim tpd_tank As Tank
		If bAdd Then
			Dim plt = CType(obj, TPD.PlantRoom)
			tpd_tank = plt.AddTank()
		Else
			tpd_tank = CType(obj, Tank)
		End If

		tpd_tank.Name = Name
		tpd_tank.AmbTemp.Value = AmbientTemperatureOutsideTank
		tpd_tank.Height = Height
		tpd_tank.InsConductivity = InsulationConductivity
		tpd_tank.InsThickness = InsulationThickness
		tpd_tank.Volume = Volume

		' Pressure drops map top to 1, bottom to 2 and tank to 3, while efficiencies map bottom to
		' 1 and top to 2. Keep these pairings as they are when editing.
		tpd_tank.DesignPressureDrop1 = TopPort.PressureDrop
		tpd_tank.DesignPressureDrop2 = BottomPort.PressureDrop
		tpd_tank.DesignPressureDrop3 = DesignPressureDropTank
		tpd_tank.HeatExEff1 = BottomPort.Efficiency
		tpd_tank.HeatExEff2 = TopPort.Efficiency
		' The setpoint is always written as 60.0 and does not depend on any field of this
		' component.
		tpd_tank.Setpoint.Value = 60.0#

		' Keeping the TPD object here is what the result methods below cast back to.
		GUID = tpd_tank.GUID
		TPDObject = tpd_tank


		Return tpd_tank
	End Function

	'TANK_TEMPERATURES 4 on the tank
	Public Function GetResultTemperatures()
		' TPDObject must hold the Tank set by Export. If it is Nothing, the call below throws
		' NullReferenceException, and a non-Tank object makes the cast throw InvalidCastException.
		Dim tpd_tank = CType(TPDObject, TPD.Tank)

		' Requests hours 1 to 8760, one 365-day year of hourly values, for this component alone.
		' The function declares no return type, so callers receive Object.
		Dim ret = CType(tpd_tank.GetResultsData(tpdResultsPeriod.tpdEntireRange, tpdCombinerType.tpdComponentOnly, 4, 1, 8760), Array)
		Return New ResultContainer(Me, ResultCategoryType.TankTemperature, Nothing, ret)
	End Function

	'TANK_HEAT_LOSSES 5 on the tank
	Public Function GetResultStorageLoss()
		' The same precondition and 8760-hour range apply as in GetResultTemperatures; only
		' the result variable and its category differ.
		Dim tpd_tank = CType(TPDObject, TPD.Tank)

		Dim ret = CType(tpd_tank.GetResultsData(tpdResultsPeriod.tpdEntireRange, tpdCombinerType.tpdComponentOnly, 5, 1, 8760), Array)
		Return New ResultContainer(Me, ResultCategoryType.TankStorageLoss, Nothing, ret)
	End Function

	''' <summary>
	''' The ports use the generic overload so each is written as a compPort under its own key. All
	''' keys mirror the property names and define the stored layout.
	''' </summary>
	Public Overrides Sub Serialise(ByVal node As XmlWrapper)
		MyBase.Serialise(node)
		node.Serialise("Description", DescriptionField)
		node.Serialise("InsulationConductivity", InsulationConductivityField)
		node.Serialise("InsulationThickness", InsulationThicknessField)
		node.Serialise("DesignPressureDropTank", DesignPressureDropTankField)
		node.Serialise("Volume", VolumeField)
		node.Serialise("Height", HeightField)
		node.Serialise("AmbientTemperatureOutsideTank", AmbientTemperatureOutsideTankField)
		node.Serialise(Of compPort)("TopPort", TopPortField)
		node.Serialise(Of compPort)("BottomPort", BottomPortField)

	End Sub

End Class
