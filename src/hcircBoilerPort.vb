' Models a heating circuit in which one boiler, a pump and a heat group connect through a port on
' another plant component. Priority decides where the port sits in the loop. CircuitLength, hidden
' from the property grid, is edited as converted text through CircuitLengthConv. Its setter fixes
' the boiler and port drops and derives the pump's peak pressure. Clone and the write path of
' Serialise both rebuild the component list so that it holds only the boiler and the pump.
Imports Macros.Conversion
Imports System.ComponentModel
Imports TasConv
Public Class hcircBoilerPort
    Inherits hcircOneBoiler
    Private PortField As compPort = Nothing
    ''' <summary>
    ''' Priority is kept as an Integer so that Serialise can write it directly. The property casts
    ''' it to and from PriorityType.
    ''' </summary>
    Private PriorityField As Integer = 0
    Dim rm As Resources.ResourceManager = My.Resources.ResourceManager
    Sub New()
        Name = rm.GetString("LBL_NewHeatingCircuit")
    End Sub
    Public Overrides ReadOnly Property Type() As CircuitType
        Get
            Return CircuitType.H_BoilerPort
        End Get
    End Property
    <OurCategory("LBL_Circuit"), OurDisplayName("LBL_Priority")>
    Public Property Priority As PriorityType
        Get
            Return CType(PriorityField, PriorityType)
        End Get
        Set(value As PriorityType)
            PriorityField = CInt(value)
        End Set
    End Property

    Public Overrides ReadOnly Property Components As ObjectModel.Collection(Of compBase)
        Get
            ' A nested circuit shares its parent's component list.
            If Not IsNothing(Me.Parent) Then
                Return Me.Parent.Components
            Else
                Return MyBase.Components
            End If
        End Get
    End Property

    Public Overrides Sub Clear()
        ' Only a circuit without a Parent detaches its heat group and removes it from the
        ' project's list. A nested one clears through its parent.
        If Not IsNothing(Me.Parent) Then
            Me.Parent.Clear()
        Else
            ' DO A MINI-COMPLETE CLEAR
            If Not IsNothing(HeatGroup) Then
                HeatGroup.Circuit = Nothing
                If TheProject.Plantroom.HeatGroups.Contains(HeatGroup) Then
                    TheProject.Plantroom.HeatGroups.Remove(HeatGroup)
                End If
            End If
            HeatGroup = Nothing
        End If
    End Sub
    <Browsable(False)>
    Public Overrides ReadOnly Property GroupTypes As Integer
        Get
            Dim rv As Integer = 0
            rv += 1
            Return rv
        End Get
    End Property
    <Browsable(False)>
    Public Overrides Property CircuitLength As Double
        Get
            Return MyBase.CircuitLength
        End Get
        Set(value As Double)
            MyBase.CircuitLength = value
            ' For example, a length of 40 gives the group 17 + 40/4 = 27, so the pump gets (25 +
            ' 25 + 27) / 0.712 ≈ 108.15. HeatGroup, Boiler, Port and Pump must all be set before
            ' this runs.
            HeatGroup.DesignPressureDrop = 17 + CircuitLength / 4
            Boiler.DesignPressureDrop = 25
            Port.PressureDrop = 25
            Pump.PeakPressure = (Boiler.DesignPressureDrop + Port.PressureDrop + HeatGroup.DesignPressureDrop) / 0.712
        End Set
    End Property
    <OurCategory("LBL_Circuit"), OurDisplayName("LBL_CircuitLength")>
    Public Property CircuitLengthConv As String
        Get
            Dim rv As String = ""
            ' This formats the stored length for display in the HCIR_Length unit. The setter
            ' parses the text back with no rounding, and assigning CircuitLength reruns the
            ' pressure calculation.
            rv = Converter.GetStringByValue(CircuitLength, Prop.HCIR_Length, RoundTo.Default, -1)
            Return rv
        End Get
        Set(value As String)
            Dim v As Double = Converter.GetValueByString(value, Prop.HCIR_Length, RoundTo.None, 0)
            CircuitLength = v
        End Set
    End Property
    <OurCategory("LBL_Components")>
    Public Property Port As compPort
        Get
            Return PortField
        End Get
        Set(value As compPort)
            PortField = value
        End Set
    End Property
    Public Overrides Sub Export(plnt As TPD.PlantRoom, offset As Point)
        Dim hg As TPD.HeatingGroup = CType(HeatGroup.TPDObject, TPD.HeatingGroup)
        Dim p As TPD.Pump = CType(Pump.Export(plnt, True), TPD.Pump)
        Dim b As TPD.MultiBoiler = CType(Boiler.Export(plnt, True), TPD.MultiBoiler)
        ' The port's own component is not exported here, so the TPDObject of its Parent must
        ' already exist. Pipes join that object at PortNumber.
        Dim cp As TPD.PlantComponent = CType(Port.Parent.TPDObject, TPD.PlantComponent)
        b.SetPosition(offset.X, offset.Y)
        p.SetPosition(offset.X + 100, offset.Y)
        hg.SetPosition(offset.X + 100, offset.Y + 120)
        hg.SetDirection(TPD.tpdDirection.TPD_RIGHT) ' set the direction to RIGHT
        ' DHW priority puts the port straight after the pump, ahead of the heat group. Heating
        ' priority puts it after the group, on the return to the boiler. Any other value adds no
        ' pipes.
        Select Case Priority
            Case PriorityType.DHW
                plnt.AddPipe(b, 1, p, 1)
                plnt.AddPipe(p, 1, cp, Port.PortNumber)
                plnt.AddPipe(cp, Port.PortNumber, hg, 1)
                plnt.AddPipe(hg, 1, b, 1)
            Case PriorityType.Heating
                plnt.AddPipe(b, 1, p, 1)
                plnt.AddPipe(p, 1, hg, 1)
                plnt.AddPipe(hg, 1, cp, Port.PortNumber)
                plnt.AddPipe(cp, Port.PortNumber, b, 1)
        End Select
    End Sub
    Public Overrides Function Clone(srcs As Dictionary(Of FuelSource, FuelSource), renews As Dictionary(Of Renewable, Renewable), grps As Dictionary(Of BaseGroup, BaseGroup)) As BaseCircuit
        Dim rv As New hcircBoilerPort
        rv.BRUKL_HVACMonitoring = BRUKL_HVACMonitoring
        rv.Name = Name
        rv.Priority = Priority
        rv.HeatGroup = CType(grps(HeatGroup), HeatGroup)
        rv.Boiler = CType(Boiler.Clone(Nothing, srcs, Nothing, Nothing), compBoiler)
        rv.Pump = CType(Pump.Clone(Nothing, srcs, Nothing, Nothing), compPump)
        rv.Port = Port.Clone()
        ' The clone's list is refilled with its own boiler and pump. The port is left out of it,
        ' matching the write path of Serialise.
        rv.Components.Clear()
        rv.Components.Add(rv.Boiler)
        rv.Components.Add(rv.Pump)
        ' This runs after the group, boiler, port and pump are set, because the setter writes to
        ' all four.
        rv.CircuitLength = CircuitLength
        Dim srcRegs As BRUKL_HeatCirc = CType(HeatGroup.RegsObject, BRUKL_HeatCirc)
        Dim newRegs As New BRUKL_HeatCirc
        ' Only the heat-source and heating types are copied into new regulations objects, which
        ' replace the mapped group's.
        newRegs.HeatSource = New BRUKLHeatSource(srcRegs.HeatSource.Type)
        newRegs.HeatingType = New BRUKLHeatingType(srcRegs.HeatingType.Type)
        rv.HeatGroup.RegsObject = newRegs
        Return rv
    End Function
    Public Overrides Sub Serialise(node As XmlWrapper)
        If node.Type = XmlWrapper.WRType.Write Then
            ' Before writing, the base list is rebuilt from the current Boiler and Pump so that
            ' the saved components match these properties.
            MyBase.Components.Clear()
            MyBase.Components.Add(Boiler)
            MyBase.Components.Add(Pump)
        End If
        MyBase.Serialise(node)
        node.Serialise("Port", PortField)
        node.Serialise("Priority", PriorityField)
    End Sub
End Class
