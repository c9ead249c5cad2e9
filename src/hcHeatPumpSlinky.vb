' Models a heating circuit in which a water-source heat pump, a pump and a slinky coil form one
' water loop, and a refrigerant group hangs off the heat pump's second connection. Construction
' builds the inherited Components list through InitComponents and links the group back to this
' circuit, and Clear undoes the link and removes the group from the plant room. Export lays the
' parts out in a TPD plant room and pipes them, Clone rebuilds the circuit from the caller's group
' map, and Serialise handles the parts and the group reference.
Option Explicit On

Imports System.Resources
Imports System.ComponentModel
Imports TPDx.tpdxEnums
Public Class hcHeatPumpSlinky
	Inherits BaseCircuit

	Private PumpField As New compPump
	Private HeatPumpField As New compWaterSourceHeatPump
	''' <summary>
	''' This starts as Nothing. CircuitLength, Export and Serialise on read all use it without a
	''' check, so it must be set before any of them run.
	''' </summary>
	Private GroupField As RefGroup = Nothing
	Private SlinkyField As New compSlinky

	Private rm As ResourceManager = My.Resources.ResourceManager

	Public Sub New()
		MyBase.New()
		Init()
	End Sub

	Public Sub New(ByVal refgrp As RefGroup)
		MyBase.New()
		' The group is assigned before Init, because the InitComponents call inside Init sets the
		' group's Circuit to this instance.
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
		' Emptying the list first means a repeat call, as in Clone, replaces the entries rather
		' than appending to them.
		Components.Clear()
		Components.Add(HeatPumpField)
		Components.Add(PumpField)
		Components.Add(SlinkyField)
		If Not RefrigerantGroup Is Nothing Then
			RefrigerantGroup.Circuit = Me
		End If
	End Sub

	Public Overrides ReadOnly Property Type() As CircuitType
		Get
			Type = CircuitType.HC_HPSlinky
		End Get
	End Property

	Public Overrides Sub Clear()
		If Not GroupField Is Nothing Then
			GroupField.Circuit = Nothing
			If (TheProject.Plantroom.RefrigerantGroups.Contains(GroupField)) Then TheProject.Plantroom.RefrigerantGroups.Remove(GroupField)
		End If
		GroupField = Nothing
	End Sub

	<Browsable(False)> _
	Public Overrides ReadOnly Property GroupTypes() As Integer
		Get
			' The total is 3, with one value for each group kind this circuit can take.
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
			' This also updates the group's design pressure drop, so a length of 40 gives 17 + 40
			' / 4 = 27.
			RefrigerantGroup.DesignPressureDrop = 17 + CircuitLength / 4
		End Set
	End Property

	<OurDisplayName("LBL_CircuitLength"), OurCategory("LBL_Circuit")> Public Property CircuitLengthConv() As String
		Get
			CircuitLengthConv = ""
			CircuitLengthConv = Converter.GetStringByValue(CircuitLength, TasConv.TasQuantity.ePipeLength, 0, -1)
		End Get
		Set(ByVal Value As String)
			' Routing the parsed value through CircuitLength keeps the pressure-drop update in
			' step with edits made in converted units.
			Dim temp As Double = Converter.GetValueByString(Value, TasConv.TasQuantity.ePipeLength, -1, 0)
			CircuitLength = temp
		End Set
	End Property

	<OurDisplayName("LBL_Pump"), OurCategory("LBL_Components")> Public Property Pump() As compPump
		Get
			Return PumpField
		End Get
		Set(ByVal Value As compPump)
			PumpField = Value
		End Set
	End Property

	<OurDisplayName("LBL_WaterSourceHeatPumpNoDash"), OurCategory("LBL_Components")> Public Property HeatPump() As compWaterSourceHeatPump
		Get
			Return HeatPumpField
		End Get
		Set(ByVal Value As compWaterSourceHeatPump)
			HeatPumpField = Value
		End Set
	End Property

	<OurDisplayName("LBL_SlinkyCoil"), OurCategory("LBL_Components")> Public Property Slinky() As compSlinky
		Get
			Return SlinkyField
		End Get
		Set(ByVal Value As compSlinky)
			SlinkyField = Value
		End Set
	End Property

	<OurDisplayName("LBL_RefrigerantGroup"), OurCategory("LBL_Components")> Public Property RefrigerantGroup() As RefGroup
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


		RefrigerantGroup.Name = String.Format(rm.GetString("FMT_NameRefrigerantCollection"), Name)
		HeatPump.Name = String.Format(rm.GetString("FMT_NameHeatPump"), Name)
		Pump.Name = String.Format(rm.GetString("FMT_NamePump"), Name)


		' The slinky keeps its own name, unlike the three parts renamed above. The group is not
		' exported, and only its existing TPDObject is placed and piped.
		Dim tpdSlinky As TPD.SlinkyCoil = SlinkyField.Export(plnt, True)
		Dim tpdPump As TPD.Pump = Pump.Export(plnt, True)
		Dim tpdRefGroup As TPD.RefrigerantGroup
		tpdRefGroup = RefrigerantGroup.TPDObject
		Dim tpdHeatpump As TPD.HeatPump = HeatPump.Export(plnt, True)


		' An offset of (100, 50) would place the slinky, pump, heat pump and group at x = 100,
		' 170, 240 and 310, all at y = 50.
		tpdSlinky.SetPosition(offset.X, offset.Y)
		tpdPump.SetPosition(offset.X + 70, offset.Y)
		tpdHeatpump.SetPosition(offset.X + 140, offset.Y)
		tpdRefGroup.SetPosition(offset.X + 210, offset.Y)

		' Port 1 on each part closes the water loop from slinky to pump to heat pump and back to
		' slinky. Port 2 of the heat pump is then joined to the group in both directions.
		plnt.AddPipe(tpdSlinky, 1, tpdPump, 1)
		plnt.AddPipe(tpdPump, 1, tpdHeatpump, 1)
		plnt.AddPipe(tpdHeatpump, 1, tpdSlinky, 1)

		plnt.AddPipe(tpdHeatpump, 2, tpdRefGroup, 1)
		plnt.AddPipe(tpdRefGroup, 1, tpdHeatpump, 2)

	End Sub

	Public Overrides Function Clone(ByVal srcs As Dictionary(Of FuelSource, FuelSource), ByVal renews As Dictionary(Of Renewable, Renewable), ByVal grps As Dictionary(Of BaseGroup, BaseGroup)) As BaseCircuit
		Dim Result As New hcHeatPumpSlinky
		Result.Name = Name
		' The group is set first because the CircuitLength assignment below writes the pressure
		' drop to it, and grps must map the source group.
		Result.RefrigerantGroup = grps(RefrigerantGroup)
		Result.PumpField = Pump.Clone(Nothing, srcs, Nothing, Nothing)
		Result.HeatPump = HeatPump.Clone(Nothing, srcs, Nothing, Nothing)
		Result.Slinky = Slinky.Clone(Nothing, srcs, Nothing, Nothing)
		' This rebuilds Components around the clones, since the list still held the default parts
		' created by New.
		Result.InitComponents()
		Result.CircuitLength = CircuitLength
		Return Result

	End Function

	Public Sub SetGroup(ByVal y As RefGroup)
		GroupField = y
	End Sub

	Public Overrides Sub Serialise(node As XmlWrapper)
		MyBase.Serialise(node)
		node.Serialise(Of compPump)("Pump", PumpField)
		node.Serialise(Of compWaterSourceHeatPump)("HeatPump", HeatPumpField)
		node.Serialise(Of compSlinky)("Slinky", SlinkyField)
		' Reading back assigns the group through SetGroup, which bypasses the getter that would
		' relink it.
		node.SerialiseIndex(Of RefGroup)("Group", TheProject.Plantroom.RefrigerantGroups, GroupField, AddressOf SetGroup)
		If node.Type = XmlWrapper.WRType.Read Then
			' The Circuit link is restored here instead, and this needs a group to have been
			' found.
			GroupField.Circuit = Me
		End If
	End Sub
End Class
