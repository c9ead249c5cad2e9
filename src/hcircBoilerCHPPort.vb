' Models a heating circuit with two loops joined by a plant heat exchanger. One loop has a boiler
' and its pump serving a heating group. The other has a CHP unit and its pump, and passes through
' a port belonging to another component. Setting CircuitLength derives pressure drops for every
' part and a peak pressure for each pump, so the group and the port must be assigned first.
' Priority picks where the port sits in the CHP loop during Export. When the circuit has a Parent,
' components, clearing and results all come from it, and Serialise stores the heating group by its
' index in the project list.
Imports System.ComponentModel

Public Class hcircBoilerCHPPort
    Inherits BaseCircuit

    Private HeatGroupField As New HeatGroup
    Private BoilerField As New compBoiler
    Private BoilerPumpField As New compPump
    Private ExchangerField As New compPlantExchanger
    Private CHPField As New compCHP
    Private CHPPumpField As New compPump
    ''' <summary>
    ''' Starts empty; code that uses Port (CircuitLength, Export, Clone) needs one assigned.
    ''' </summary>
    Private PortField As compPort = Nothing

    ''' <summary>
    ''' Kept as an Integer so Serialise writes a plain number; the Priority property casts it to and
    ''' from the enum.
    ''' </summary>
    Private PriorityField As Integer = 0

#Region "Serialisation"
    Private rm As Resources.ResourceManager = My.Resources.ResourceManager

#End Region

    Public Sub New()
        Me.Init()
    End Sub

    Private Sub Init()
        Me.Name = rm.GetString("LBL_NewHeatingCircuit")
    End Sub

    Public Overrides ReadOnly Property Components() As System.Collections.ObjectModel.Collection(Of compBase)
        Get
            ' A nested circuit uses its parent's component collection.
            If Me.Parent IsNot Nothing Then Return Me.Parent.Components
            Return MyBase.Components
        End Get
    End Property

    <OurCategory("LBL_Circuit")> _
    <OurDisplayName("LBL_Priority")> _
    Public Property Priority() As tpdxEnums.PriorityType
        Get
            Return CType(PriorityField, tpdxEnums.PriorityType)
        End Get
        Set(ByVal value As tpdxEnums.PriorityType)
            PriorityField = CInt(value)
        End Set
    End Property

    Public Overrides ReadOnly Property Type() As tpdxEnums.CircuitType
        Get
            Return tpdxEnums.CircuitType.H_BoilerCHPPort
        End Get
    End Property

    Public Overrides Sub Clear()
        ' A nested circuit hands cleanup to its parent and leaves its own group alone.
        If Me.Parent IsNot Nothing Then Me.Parent.Clear() : Exit Sub

        ' Detaches the heating group and removes it from the project list so it does not remain
        ' registered without a circuit.
        If Me.HeatGroup IsNot Nothing Then
            Me.HeatGroup.Circuit = Nothing
            If TheProject.Plantroom.HeatGroups.Contains(Me.HeatGroup) Then TheProject.Plantroom.HeatGroups.Remove(Me.HeatGroup)
        End If

        Me.HeatGroup = Nothing
    End Sub

    <Browsable(False)> Public Overrides ReadOnly Property GroupTypes() As Integer
        Get
            ' Flag sum starting at zero; only the heating type is reported.
            GroupTypes = 0
            GroupTypes += tpdxEnums.GroupType.Heating
        End Get
    End Property

    ''' <summary>
    ''' Hidden from the property grid; users edit it through CircuitLengthConv, whose setter comes
    ''' back here so the drops are recomputed.
    ''' </summary>
    <Browsable(False)> Public Overrides Property CircuitLength() As Double
        Get
            Return MyBase.CircuitLength
        End Get
        Set(ByVal value As Double)
            MyBase.CircuitLength = value

            ' The two pump heads are computed separately. The boiler pump sums boiler, exchanger
            ' left port and heating group, divided by 0.712: for a length of 80 the group drop is
            ' 17 + 80 / 4 = 37 and the head is (25 + 25 + 37) / 0.712 ≈ 122.2.
            Me.HeatGroup.DesignPressureDrop = 17 + CircuitLength / 4
            Me.Boiler.DesignPressureDrop = 25
            Me.HeatExchanger.LeftPort.PressureDrop = 25
            Me.BoilerPump.PeakPressure = (Me.Boiler.DesignPressureDrop + Me.HeatExchanger.LeftPort.PressureDrop + Me.HeatGroup.DesignPressureDrop) / 0.712

            ' The CHP side does not depend on length: (25 + 25 + 25) / 0.712 ≈ 105.3. Port is
            ' dereferenced here, so it must be set.
            Me.CHP.DesignPressureDrop = 25
            Me.HeatExchanger.RightPort.PressureDrop = 25
            Me.Port.PressureDrop = 25
            Me.CHPPump.PeakPressure = (Me.CHP.DesignPressureDrop + Me.HeatExchanger.RightPort.PressureDrop + Me.Port.PressureDrop) / 0.712
        End Set
    End Property

    <OurCategory("LBL_Circuit")> _
    <OurDisplayName("LBL_BoilerCircuitLength")> _
    Public Property CircuitLengthConv() As String
        Get
            Dim value As String = ""

            ' Formats the stored length as a pipe length string through Converter, so the grid
            ' shows it in display units.
            value = Converter.GetStringByValue(CircuitLength, TasConv.TasQuantity.ePipeLength, 0, -1)

            Return value
        End Get
        Set(ByVal value As String)
            ' Parses the entered text back to a stored value and assigns through CircuitLength so
            ' all drops and pump heads follow.
            Dim lengthvalue As Double = Converter.GetValueByString(value, TasConv.TasQuantity.ePipeLength, -1, 0)
            CircuitLength = lengthvalue
        End Set
    End Property

    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_HeatingGroup")> _
    Public Property HeatGroup() As HeatGroup
        Get
            Return HeatGroupField
        End Get
        Set(ByVal value As HeatGroup)
            HeatGroupField = value
        End Set
    End Property

    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_BoilerPump")> _
    Public Property BoilerPump() As compPump
        Get
            Return BoilerPumpField
        End Get
        Set(ByVal value As compPump)
            BoilerPumpField = value
        End Set
    End Property

    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_Boiler")> _
    Public Property Boiler() As compBoiler
        Get
            Return BoilerField
        End Get
        Set(ByVal value As compBoiler)
            BoilerField = value
        End Set
    End Property

    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_HeatExchanger")> _
    Public Property HeatExchanger() As compPlantExchanger
        Get
            Return ExchangerField
        End Get
        Set(ByVal value As compPlantExchanger)
            ExchangerField = value
        End Set
    End Property

    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_CHP")> _
    Public Overridable Property CHP() As compCHP
        Get
            Return CHPField
        End Get
        Set(ByVal value As compCHP)
            CHPField = value
        End Set
    End Property

    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_CHPPump")> _
    Public Property CHPPump() As compPump
        Get
            Return CHPPumpField
        End Get
        Set(ByVal value As compPump)
            CHPPumpField = value
        End Set
    End Property

    <OurCategory("LBL_Components")> _
    Public Property Port() As compPort
        Get
            Return PortField
        End Get
        Set(ByVal value As compPort)
            PortField = value
        End Set
    End Property

    Public Overrides Sub Export(ByVal plnt As TPD.PlantRoom, ByVal offset As System.Drawing.Point)
        Dim tgrp As TPD.HeatingGroup

        Dim mPump As TPD.Pump
        Dim boilerObj As TPD.MultiBoiler
        Dim cp As TPD.Pump
        Dim chpObj As TPD.CHP
        Dim portObj As TPD.PlantComponent
        Dim exch As TPD.HeatExchanger

        ' The heating group is not exported here; its existing TPDObject is reused.
        tgrp = Me.HeatGroup.TPDObject

        mPump = Me.BoilerPump.Export(plnt, True)
        boilerObj = Me.Boiler.Export(plnt, True)
        boilerObj.Duty.Method = TPD.tpdSizeMethod.tpdSizeMethodMonitor

        exch = Me.HeatExchanger.Export(plnt, True)

        cp = Me.CHPPump.Export(plnt, True)
        chpObj = Me.CHP.Export(plnt, True)

        ' The port is not exported or positioned here; the pipe end is the TPD object of the
        ' component that owns the port.
        portObj = Me.Port.Parent.TPDObject

        tgrp.SetPosition(offset.X + 130, offset.Y)
        mPump.SetPosition(offset.X + 90, offset.Y + 70)
        boilerObj.SetPosition(offset.X, offset.Y + 80)
        exch.SetPosition(offset.X + 130, offset.Y + 160)
        cp.SetPosition(offset.X + 90, offset.Y + 220)
        chpObj.SetPosition(offset.X, offset.Y + 230)

        tgrp.SetDirection(TPD.tpdDirection.tpdDirectionRight)
        exch.SetDirection(TPD.tpdDirection.tpdDirectionUp)

        ' Boiler loop: heating group to exchanger port 1, boiler, boiler pump, and back to the
        ' group.
        plnt.AddPipe(tgrp, 1, exch, 1)
        plnt.AddPipe(exch, 1, boilerObj, 1)
        plnt.AddPipe(boilerObj, 1, mPump, 1)
        plnt.AddPipe(mPump, 1, tgrp, 1)

        ' Priority only changes where the port sits in the CHP loop on exchanger port 2. Any other
        ' priority value leaves the CHP side unpiped.
        Select Case Priority
            Case tpdxEnums.PriorityType.Heating
                ' Heating priority: exchanger, port object on its port 1, CHP, CHP pump, back to
                ' exchanger.
                plnt.AddPipe(exch, 2, portObj, 1)
                plnt.AddPipe(portObj, 1, chpObj, 1)
                plnt.AddPipe(chpObj, 1, cp, 1)
                plnt.AddPipe(cp, 1, exch, 2)

            Case tpdxEnums.PriorityType.DHW
                ' DHW priority: the port object comes after the CHP pump and uses the port's own
                ' PortNumber instead of port 1.
                plnt.AddPipe(exch, 2, chpObj, 1)
                plnt.AddPipe(chpObj, 1, cp, 1)
                plnt.AddPipe(cp, 1, portObj, Port.PortNumber)
                plnt.AddPipe(portObj, Port.PortNumber, exch, 2)

        End Select

    End Sub

    Public Overrides Function Clone(ByVal srcs As System.Collections.Generic.Dictionary(Of FuelSource, FuelSource), _
                                     ByVal renews As System.Collections.Generic.Dictionary(Of Renewable, Renewable), _
                                     ByVal grps As System.Collections.Generic.Dictionary(Of BaseGroup, BaseGroup)) As BaseCircuit

        Dim result As hcircBoilerCHPPort = New hcircBoilerCHPPort

        result.BRUKL_HVACMonitoring = Me.BRUKL_HVACMonitoring

        result.Name = Me.Name
        result.Priority = Me.Priority

        ' The Dictionary lookup throws if this circuit's group was not cloned into the map first.
        result.HeatGroup = grps(Me.HeatGroup)

        result.Boiler = Me.Boiler.Clone(Nothing, srcs, Nothing, Nothing)
        result.BoilerPump = Me.BoilerPump.Clone(Nothing, srcs, Nothing, Nothing)
        result.HeatExchanger = Me.HeatExchanger.Clone(Nothing, srcs, Nothing, Nothing)
        result.CHPPump = Me.CHPPump.Clone(Nothing, srcs, Nothing, Nothing)
        result.CHP = Me.CHP.Clone(Nothing, srcs, Nothing, Nothing)
        ' The port is copied with its own parameterless Clone, unlike the other components.
        result.Port = Me.Port.Clone

        ' Set after all components are assigned, including the port, because the setter writes
        ' into each of them.
        result.CircuitLength = Me.CircuitLength

        ' The cloned group gets a new regulations object carrying only the heat source and heating
        ' type, each rebuilt from its type value.
        Dim origBRUKLHeatCirc As BRUKL_HeatCirc = Me.HeatGroup.RegsObject
        Dim newReg As New BRUKL_HeatCirc
        newReg.HeatSource = New BRUKLHeatSource(origBRUKLHeatCirc.HeatSource.Type)
        newReg.HeatingType = New BRUKLHeatingType(origBRUKLHeatCirc.HeatingType.Type)
        result.HeatGroup.RegsObject = newReg

        Return result

    End Function

    Public Overrides Function RetrieveResults(ByVal doc As TPD.TPDDoc) As System.Collections.ObjectModel.Collection(Of ResultContainer)
        ' Results always come from the parent circuit, so this needs Parent to be set.
        Return Me.Parent.RetrieveResults(doc)
    End Function

#Region "Serialisation"

    ''' <summary>
    ''' Callback that SerialiseIndex uses to store the heating group resolved from its index.
    ''' </summary>
    Public Sub SetGroup(ByVal y As HeatGroup)
        HeatGroupField = y
    End Sub

    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        Call MyBase.Serialise(node)
        ' The group is saved as an index into the project's HeatGroups list, not as a nested
        ' object.
        node.SerialiseIndex(Of HeatGroup)("HeatGroup", TheProject.Plantroom.HeatGroups, HeatGroupField, AddressOf SetGroup)
        node.Serialise(Of compBoiler)("Boiler", BoilerField)
        node.Serialise(Of compPump)("BoilerPump", BoilerPumpField)
        node.Serialise(Of compPlantExchanger)("Exchanger", ExchangerField)
        node.Serialise(Of compCHP)("CHP", CHPField)
        node.Serialise(Of compPump)("CHPPump", CHPPumpField)
        node.Serialise(Of compPort)("Port", PortField)

        node.Serialise("Priority", PriorityField)

        ' After a read the group is pointed back at this circuit. This assumes the index resolved
        ' to a group.
        If node.Type = XmlWrapper.WRType.Read Then
            HeatGroupField.Circuit = Me
        End If
    End Sub
#End Region
End Class
