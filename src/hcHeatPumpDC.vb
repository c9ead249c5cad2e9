' Models a heating circuit in which a water-source heat pump, a pump and a dry cooler share one
' water loop, with a refrigerant group on the heat pump's second connection. The constructors and
' InitComponents fill the inherited Components list and point the group's Circuit back at this
' instance, while Clear breaks that link and drops the group from the plant room. Export places
' and pipes the parts in a TPD plant room, Clone copies the circuit through the caller's group
' map, and Serialise stores the group by reference.
Option Explicit On

Imports System.Resources
Imports System.ComponentModel
Imports TPDx.tpdxEnums
Public Class hcHeatPumpDC
	Inherits BaseCircuit

	Private DryCoolerField As New compDryCooler
	Private PumpField As New compPump
	Private HeatPumpField As New compWaterSourceHeatPump

	Private GroupField As RefGroup = Nothing

	Private rm As ResourceManager = My.Resources.ResourceManager

	Public Sub New()
		MyBase.New()
		Init()
	End Sub

	Public Sub New(ByVal refgrp As RefGroup)
		MyBase.New()
		' The group is set before Init so that InitComponents can link the group back to this
		' circuit, and the Contains check keeps the plant room list free of duplicates.
		RefrigerantGroup = refgrp
		Init()
		If Not (TheProject.Plantroom.RefrigerantGroups.Contains(refgrp)) Then
			TheProject.Plantroom.RefrigerantGroups.Add(refgrp)
		End If
	End Sub

	Private Sub Init()
		Name = rm.GetString("LBL_NewRefrigerantCircuit")
		HeatPumpField.GroupType = tpdxEnums.GroupType.Refrigerant
		Call InitComponents()
	End Sub

	Public Overrides Sub InitComponents()
		' Clearing first lets Clone call this again after swapping in copied parts, so the default
		' parts do not stay in the list.
		Components.Clear()
		Components.Add(HeatPumpField)
		Components.Add(PumpField)
		Components.Add(DryCoolerField)
		If Not RefrigerantGroup Is Nothing Then
			RefrigerantGroup.Circuit = Me
		End If
	End Sub

	Public Overrides ReadOnly Property Type() As CircuitType
		Get
			Type = CircuitType.HC_HPDryCooler
		End Get
	End Property

	Public Overrides Sub Clear()
		If Not GroupField Is Nothing Then
			GroupField.Circuit = Nothing
			' Removing the group here means a cleared circuit leaves no unowned group in the plant
			' room.
			If (TheProject.Plantroom.RefrigerantGroups.Contains(GroupField)) Then TheProject.Plantroom.RefrigerantGroups.Remove(GroupField)
		End If
		GroupField = Nothing
	End Sub

	<Browsable(False)> _
	Public Overrides ReadOnly Property GroupTypes() As Integer
		Get
			' The result is 2 + 1 = 3, and each group kind the circuit accepts adds its own value.
			Dim result As Integer = 0
			result += 2 '2=CHW, 4=HW
			result += 1 '1=REF - 3 gpes in heat pump circuuit
			Return result
		End Get
	End Property

	<Browsable(False)> _
	Public Overrides Property CircuitLength() As Double
		Get
			Return MyBase.CircuitLength
		End Get
		Set(value As Double)
			MyBase.CircuitLength = value
			' Each new length resets the group's design pressure drop, so a length of 100 gives 17
			' + 100 / 4 = 42. A group must be assigned first, because it is used without a check.
			RefrigerantGroup.DesignPressureDrop = 17 + CircuitLength / 4
		End Set
	End Property

	<OurDisplayName("LBL_CircuitLength"), OurCategory("LBL_Circuit")> Public Property CircuitLengthConv() As String
		Get
			CircuitLengthConv = ""
			CircuitLengthConv = Converter.GetStringByValue(CircuitLength, TasConv.TasQuantity.ePipeLength, 0, -1)
		End Get
		Set(ByVal Value As String)
			Dim temp As Double = Converter.GetValueByString(Value, TasConv.TasQuantity.ePipeLength, -1, 0)
			CircuitLength = temp
		End Set
	End Property

	<OurCategory("LBL_Components")> _
	Public Property Pump() As compPump
		Get
			Return PumpField
		End Get
		Set(ByVal Value As compPump)
			PumpField = Value
		End Set
	End Property

	<OurDisplayName("LBL_DryCooler"), OurCategory("LBL_Components")> _
	Public Property DryCooler() As compDryCooler
		Get
			Return DryCoolerField
		End Get
		Set(value As compDryCooler)
			DryCoolerField = value
		End Set
	End Property

	<OurDisplayName("LBL_WaterSourceHeatPumpNoDash")> _
	<OurCategory("LBL_Components")> _
	Public Property HeatPump() As compWaterSourceHeatPump
		Get
			Return HeatPumpField
		End Get
		Set(ByVal Value As compWaterSourceHeatPump)
			HeatPumpField = Value
		End Set
	End Property

	<OurDisplayName("LBL_RefrigerantGroup")> _
	<OurCategory("LBL_Components")> _
	Public Property RefrigerantGroup() As RefGroup
		Get
			'V4.0 Fix: if group is not associated due to copy paste, do it now.
			If (Not (GroupField Is Nothing)) Then
				If (GroupField.Circuit IsNot Me) Then
					GroupField.Circuit = Me
				End If
			End If
			Return GroupField
		End Get
		Set(ByVal Value As RefGroup)
			GroupField = Value
		End Set
	End Property

	Public Overrides Sub Export(ByVal plnt As TPD.PlantRoom, ByVal offset As Point)

		DryCooler.Name = String.Format(rm.GetString("FMT_NameDryCooler"), Name)
		RefrigerantGroup.Name = String.Format(rm.GetString("FMT_NameRefrigerantCollection"), Name)

		HeatPump.Name = String.Format(rm.GetString("FMT_NameHeatPump"), Name)
		Pump.Name = String.Format(rm.GetString("FMT_NamePump"), Name)

		Dim tpdDryCooler As TPD.DryCooler = DryCooler.Export(plnt, True)
		Dim tpdRefGroup As TPD.RefrigerantGroup
		Dim tpdPump As TPD.Pump = Pump.Export(plnt, True)
		' The group is not exported here. Its existing TPDObject is reused and must already exist
		' for the SetPosition call below.
		tpdRefGroup = RefrigerantGroup.TPDObject
		Dim tpdHeatPump As TPD.HeatPump = HeatPump.Export(plnt, True)

		' Parts sit in a row 70 units apart, so an offset of (0, 0) puts the dry cooler at 0, the
		' pump at 70, the heat pump at 140 and the group at 210.
		tpdDryCooler.SetPosition(offset.X, offset.Y)
		tpdPump.SetPosition(offset.X + 70, offset.Y)
		tpdHeatPump.SetPosition(offset.X + 140, offset.Y)
		tpdRefGroup.SetPosition(offset.X + 210, offset.Y)

		' Connection 1 of the three parts forms one closed loop, running from the dry cooler to
		' the pump to the heat pump and back to the dry cooler.
		plnt.AddPipe(tpdDryCooler, 1, tpdPump, 1)
		plnt.AddPipe(tpdPump, 1, tpdHeatPump, 1)
		plnt.AddPipe(tpdHeatPump, 1, tpdDryCooler, 1)

		plnt.AddPipe(tpdHeatPump, 2, tpdRefGroup, 1)
		plnt.AddPipe(tpdRefGroup, 1, tpdHeatPump, 2)

	End Sub

	Public Overrides Function Clone(srcs As Dictionary(Of FuelSource, FuelSource), _
	renews As Dictionary(Of Renewable, Renewable), _
	grps As Dictionary(Of BaseGroup, BaseGroup)) As BaseCircuit
		Dim Result As New hcHeatPumpDC
		Result.Name = Name
		Result.DryCooler = DryCooler.Clone(Nothing, srcs, Nothing, Nothing)
		' grps must contain this circuit's group or the indexer throws. It is set before
		' CircuitLength because that setter writes to the group.
		Result.RefrigerantGroup = grps(RefrigerantGroup)
		Result.PumpField = Pump.Clone(Nothing, srcs, Nothing, Nothing)
		Result.HeatPump = HeatPump.Clone(Nothing, srcs, Nothing, Nothing)
		' New built Components from default parts, so the list is rebuilt here to hold the clones.
		Result.InitComponents()
		Result.CircuitLength = CircuitLength
		Return Result

	End Function

	Public Sub SetGroup(ByVal y As RefGroup)
		GroupField = y
	End Sub

	Public Overrides Sub Serialise(node As XmlWrapper)
		MyBase.Serialise(node)
		node.Serialise(Of compDryCooler)("DryCooler", DryCoolerField)
		node.Serialise(Of compPump)("Pump", PumpField)
		node.Serialise(Of compWaterSourceHeatPump)("HeatPump", HeatPumpField)
		' When the group is read back from the plant room list, SetGroup assigns the field
		' directly and bypasses the getter's relinking.
		node.SerialiseIndex(Of RefGroup)("Group", TheProject.Plantroom.RefrigerantGroups, GroupField, AddressOf SetGroup)
		If node.Type = XmlWrapper.WRType.Read Then
			' This relinks the loaded group to this circuit, and a group must have been read
			' because GroupField is used without a check.
			GroupField.Circuit = Me
		End If
	End Sub

End Class
