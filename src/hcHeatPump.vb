' Models a heating circuit made of a single air-source heat pump serving a refrigerant group, with
' no pump or ground or tower loop. Init names the circuit and builds a one-item component list.
' The RefrigerantGroup getter, InitComponents and Serialise keep the group's Circuit pointing
' here, while Clear unlinks the group and removes it from the project. Export names and places the
' heat pump and the group and pipes them together. A group must be assigned before CircuitLength
' is set, since the length drives the group's design pressure drop.
Imports System.ComponentModel

Public Class hcHeatPump
    Inherits BaseCircuit

    Dim HeatPumpField As New compAirSourceHeatPump
    ''' <summary>
    ''' Holds the refrigerant group, which stays Nothing until assigned; Export, the CircuitLength
    ''' setter and a Serialise read dereference it.
    ''' </summary>
    Dim GroupField As RefGroup = Nothing
    Dim rm As Resources.ResourceManager = My.Resources.Resources.ResourceManager

    ''' <summary>
    ''' Constructor for circuit
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Init()
    End Sub

    Public Sub New(ByVal refgrp As RefGroup)
        MyBase.New()
        ' Set before Init so that InitComponents links the group to this circuit. The group is
        ' added to the project list only when it is absent.
        RefrigerantGroup = refgrp
        Init()
        If Not TheProject.Plantroom.RefrigerantGroups.Contains(refgrp) Then
            TheProject.Plantroom.RefrigerantGroups.Add(refgrp)
        End If
    End Sub


    Private Sub Init()
        Name = rm.GetString("LBL_NewRefrigerantCircuit")
        HeatPumpField.GroupType = GroupType.Refrigerant
        ' Setup Components
        InitComponents()
    End Sub


    ''' <summary>
    ''' Initialises the components and populates components list
    ''' </summary>
    Public Overrides Sub InitComponents()
        ' Rebuilt from scratch on every call, so the list ends up holding only the current heat
        ' pump.
        Components.Clear()
        Components.Add(HeatPumpField)
        If Not RefrigerantGroup Is Nothing Then
            RefrigerantGroup.Circuit = Me
        End If
    End Sub

    Public Overrides ReadOnly Property Type() As CircuitType
        Get
            Return CircuitType.HC_HP
        End Get
    End Property

    Public Overrides Sub Clear()
        ' Breaks the link both ways and removes the group from the project, then empties the
        ' field.
        If Not GroupField Is Nothing Then
            GroupField.Circuit = Nothing
            If TheProject.Plantroom.RefrigerantGroups.Contains(GroupField) Then
                TheProject.Plantroom.RefrigerantGroups.Remove(GroupField)
            End If
        End If
        GroupField = Nothing
    End Sub

    ''' <summary>
    ''' Gets the group types valid
    ''' </summary>
    <Browsable(False)> Public Overrides ReadOnly Property GroupTypes() As Integer
        Get
            Dim values As Integer = 0
            values += GroupType.Refrigerant
            values += GroupType.Watercooled
            Return values
        End Get
    End Property

    <Browsable(False)> Public Overrides Property CircuitLength() As Double
        Get
            Return MyBase.CircuitLength
        End Get
        Set(ByVal value As Double)
            MyBase.CircuitLength = value
            ' The design pressure drop is 17 plus a quarter of the length; for example, 100 gives
            ' 17 + 25 = 42.
            RefrigerantGroup.DesignPressureDrop = 17 + CircuitLength / 4.0
        End Set
    End Property

    ''' <summary>
    ''' Circuit Length
    ''' </summary>
    <OurDisplayName("LBL_CircuitLength")> <OurCategory("LBL_Circuit")> Public Property CircuitLengthConv() As String
        Get
            Dim value As String = ""
            value = Converter.GetStringByValue(CircuitLength, TasConv.TasQuantity.ePipeLength, 0, -1)
            Return value
        End Get
        Set(ByVal value As String)
            ' The parsed value is routed through CircuitLength, which also updates the group's
            ' pressure drop.
            Dim newval As Double = Converter.GetValueByString(value, TasConv.TasQuantity.ePipeLength, -1, 0)
            CircuitLength = newval
        End Set
    End Property

    ''' <summary>
    ''' The field Air Source Heat Pump.
    ''' </summary>
    ''' <value>The heat pump component</value>
    <OurDisplayName("LBL_AirSourceHeatPumpNoDash")> <OurCategory("LBL_Components")> Public Property HeatPump() As compAirSourceHeatPump
        Get
            Return HeatPumpField
        End Get
        Set(ByVal value As compAirSourceHeatPump)
            HeatPumpField = value
        End Set
    End Property
    ''' <summary>
    ''' Reference to RefrigerantGroup RefrigerantGroup.
    ''' </summary>
    ''' <value>The RefrigerantGroup group.</value>
    <OurCategory("LBL_Components")> <OurDisplayName("LBL_RefrigerantGroup")> Public Property RefrigerantGroup() As RefGroup
        Get
            ' Any read repairs the group's back link to this circuit, so it need not be set
            ' elsewhere first.
            If Not GroupField Is Nothing Then
                If Not GroupField.Circuit Is Me Then
                    GroupField.Circuit = Me
                End If
            End If
            Return GroupField
        End Get
        Set(ByVal value As RefGroup)
            GroupField = value
        End Set
    End Property


    ''' <summary>
    ''' Exports the plant
    ''' </summary>
    ''' <param name="plnt">The TPD pantroom</param>
    Public Overrides Sub Export(ByVal plnt As TPD.PlantRoom, ByVal offset As System.Drawing.Point)


        ' Set names
        RefrigerantGroup.Name = String.Format(rm.GetString("FMT_NameRefrigerantCollection"), Name)
        ' The group is not exported here; its existing TPDObject is used as it is.
        HeatPump.Name = String.Format(rm.GetString("FMT_NameHeatPump"), Name)
        ' Export components
        Dim rfg As TPD.RefrigerantGroup = RefrigerantGroup.TPDObject
        Dim ahp As TPD.AirSourceHeatPump = HeatPump.Export(plnt, True)

        ' The heat pump sits at the offset and the group 210 units to its right; an offset of
        ' (100, 50) places them at x 100 and x 310.
        ahp.SetPosition(offset.X, offset.Y)
        rfg.SetPosition(offset.X + 210, offset.Y)

        ' Connect components
        plnt.AddPipe(ahp, 1, rfg, 1)
        plnt.AddPipe(rfg, 1, ahp, 1)
    End Sub

    ''' <summary>
    ''' Clone the object
    ''' </summary>
    Public Overrides Function Clone(ByVal srcs As System.Collections.Generic.Dictionary(Of FuelSource, FuelSource), ByVal renews As System.Collections.Generic.Dictionary(Of Renewable, Renewable), ByVal grps As System.Collections.Generic.Dictionary(Of BaseGroup, BaseGroup)) As BaseCircuit
        Dim hcahp As New hcHeatPump()
        hcahp.Name = Name
        ' The Locked state is carried over along with the name.
        hcahp.Locked = Locked
        ' The group is mapped through grps; a group absent from it makes the indexer throw
        ' KeyNotFoundException.
        hcahp.RefrigerantGroup = grps(RefrigerantGroup)
        hcahp.HeatPump = HeatPump.Clone(Nothing, srcs, Nothing, Nothing)
        ' This call replaces the constructor's heat pump in the list and links the mapped group to
        ' the clone.
        hcahp.InitComponents()
        ' The length is set only after the group is in place, because the setter writes to the
        ' group.
        hcahp.CircuitLength = CircuitLength
        Return hcahp

    End Function

    ''' <summary>
    ''' Set the group field
    ''' </summary>
    Sub SetGroup(ByVal y As RefGroup)
        GroupField = y
    End Sub

    ''' <summary>
    ''' Serialise this class
    ''' </summary>
    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        ' Handles both writing and reading: base state, then the heat pump, then the group as a
        ' reference into the project's RefrigerantGroups, restored through SetGroup.
        MyBase.Serialise(node)
        node.Serialise(Of compAirSourceHeatPump)("HeatPump", HeatPumpField)
        node.SerialiseIndex(Of RefGroup)("Group", TheProject.Plantroom.RefrigerantGroups, GroupField, AddressOf SetGroup)
        ' On read, the group's back link is restored; this needs the group to have been resolved.
        If Node.Type = XmlWrapper.WRType.Read Then
            GroupField.Circuit = Me
        End If
    End Sub

End Class
