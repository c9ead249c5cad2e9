' Models a domestic hot water circuit where one pump drives a loop through a plant heat exchanger,
' a boiler and a DHW group, and writes that loop into a plant room document. The boiler, exchanger
' and pump are created with the circuit, while the DHW group is assigned later and is also held in
' the project's DHWGroups list. Setting CircuitLength writes derived pressure drops into all four
' parts, so the group must be assigned first. When the circuit has a Parent, Components and Clear
' defer to it. Serialise stores the group by its index in the project list and restores the
' group's back-reference on read.
Imports System.ComponentModel

Public Class dcircBoilerExch
    Inherits BaseCircuit

    Private BoilerField As New compBoiler
    Private ExchangerField As New compPlantExchanger
    Private PumpField As New compPump
    Private DHWGroupField As DHWGroup = Nothing

#Region "Serialisation"

    Private rm As Resources.ResourceManager = My.Resources.ResourceManager

#End Region

    Public Sub New()
        Name = rm.GetString("LBL_NewDHWCircuit")
    End Sub

    Public Overrides ReadOnly Property Type() As tpdxEnums.CircuitType
        Get
            Return tpdxEnums.CircuitType.D_BoilerExch
        End Get
    End Property

    Public Overrides ReadOnly Property Components() As System.Collections.ObjectModel.Collection(Of compBase)
        Get
            ' A circuit nested under a Parent shares the parent's component collection instead of
            ' keeping its own.
            If Me.Parent IsNot Nothing Then Return Me.Parent.Components
            Return MyBase.Components
        End Get
    End Property

    Public Overrides Sub Clear()
        ' A nested circuit leaves cleanup to its parent and does not touch its own group.
        If Me.Parent IsNot Nothing Then Me.Parent.Clear() : Exit Sub

        ' Unlinks the group from this circuit and drops it from the project list, so the group
        ' does not stay registered without a circuit.
        If Me.DHWGroup IsNot Nothing Then
            Me.DHWGroup.Circuit = Nothing
            If TheProject.Plantroom.DHWGroups.Contains(Me.DHWGroup) Then TheProject.Plantroom.DHWGroups.Remove(Me.DHWGroup)
        End If

        Me.DHWGroup = Nothing
    End Sub

    <Browsable(False)> Public Overrides ReadOnly Property GroupTypes() As Integer
        Get
            ' Group types add up as flags starting from zero; this circuit reports only the DHW
            ' type.
            GroupTypes = 0
            GroupTypes += tpdxEnums.GroupType.DHW
        End Get
    End Property

    <OurCategory("LBL_Circuit")> _
    <OurDisplayName("LBL_CircuitLength")> _
    Public Overrides Property CircuitLength() As Double
        Get
            Return MyBase.CircuitLength
        End Get
        Set(ByVal value As Double)
            MyBase.CircuitLength = value
            ' Dereferences DHWGroup, so a group must be assigned before a length is set. The group
            ' drop grows with length and the pump head is the sum of the three drops divided by
            ' 0.712: for a length of 100, the group gets 17 + 100 / 4 = 42, and the pump gets (42
            ' + 25 + 25) / 0.712 ≈ 129.2.
            Me.DHWGroup.DesignPressureDrop = 17 + CircuitLength / 4
            Me.Boiler.DesignPressureDrop = 25
            Me.Exchanger.RightPort.PressureDrop = 25
            Me.Pump.PeakPressure = (Me.DHWGroup.DesignPressureDrop + Me.Boiler.DesignPressureDrop + Me.Exchanger.RightPort.PressureDrop) / 0.712

        End Set
    End Property

    <OurCategory("LBL_Components")> _
    Public Property Exchanger() As compPlantExchanger
        Get
            Return ExchangerField
        End Get
        Set(ByVal value As compPlantExchanger)
            ExchangerField = value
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
    <OurDisplayName("LBL_Pump")> _
    Public Property Pump() As compPump
        Get
            Return PumpField
        End Get
        Set(ByVal value As compPump)
            PumpField = value
        End Set
    End Property

    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_DHWGroup")> _
    Public Property DHWGroup() As DHWGroup
        Get
            Return DHWGroupField
        End Get
        Set(ByVal value As DHWGroup)
            DHWGroupField = value
        End Set
    End Property

    Public Overrides Sub Export(ByVal plnt As TPD.PlantRoom, ByVal offset As System.Drawing.Point)
        Dim mBoiler As TPD.MultiBoiler

        Dim junc1 As TPD.PlantJunction = plnt.AddJunction
        Dim junc2 As TPD.PlantJunction = plnt.AddJunction
        Dim pumpObj As TPD.Pump
        Dim bgrp As TPD.DHWGroup
        Dim exch As TPD.HeatExchanger

        exch = Exchanger.Export(plnt, True)
        ' The group is not exported here; its existing TPDObject is placed and piped like the
        ' exported parts.
        bgrp = DHWGroup.TPDObject
        pumpObj = Me.Pump.Export(plnt, True)
        mBoiler = Me.Boiler.Export(plnt, True)
        ' The boiler duty is set to the monitor sizing method after export.
        mBoiler.Duty.Method = TPD.tpdSizeMethod.tpdSizeMethodMonitor


        ' All positions are offsets from the given origin, so the whole circuit moves as one
        ' block.
        mBoiler.SetPosition(offset.X + 130, offset.Y + 460)
        exch.SetPosition(offset.X + 130, offset.Y + 310)
        pumpObj.SetPosition(offset.X + 90, offset.Y + 370)
        bgrp.SetPosition(offset.X + 30, offset.Y + 460)
        junc1.SetPosition(offset.X + 10, offset.Y + 390)
        junc2.SetPosition(offset.X + 10, offset.Y + 430)

        exch.SetDirection(TPD.tpdDirection.tpdDirectionUp)
        bgrp.SetDirection(TPD.tpdDirection.tpdDirectionUp)
        mBoiler.SetDirection(TPD.tpdDirection.tpdDirectionRight)
        junc2.SetDirection(TPD.tpdDirection.tpdDirectionDown)

        ' Pipes form one chain: junction 1, pump, exchanger port 2, boiler, DHW group, junction 2.
        ' Port 2 of the exchanger is used both on entry and exit.
        plnt.AddPipe(junc1, 1, pumpObj, 1)
        plnt.AddPipe(pumpObj, 1, exch, 2)
        plnt.AddPipe(exch, 2, mBoiler, 1)

        plnt.AddPipe(mBoiler, 1, bgrp, 1)
        plnt.AddPipe(bgrp, 1, junc2, 1)

    End Sub

    Public Overrides Function Clone(ByVal srcs As System.Collections.Generic.Dictionary(Of FuelSource, FuelSource), _
                                     ByVal renews As System.Collections.Generic.Dictionary(Of Renewable, Renewable), _
                                     ByVal grps As System.Collections.Generic.Dictionary(Of BaseGroup, BaseGroup)) As BaseCircuit

        Dim result As dcircBoilerExch = New dcircBoilerExch

        result.BRUKL_HVACMonitoring = Me.BRUKL_HVACMonitoring

        result.Name = Me.Name

        ' Looks the group up in the map of already cloned groups; the Dictionary indexer throws if
        ' this circuit's group has no entry.
        result.DHWGroup = grps(Me.DHWGroup)

        result.Boiler = Me.Boiler.Clone(Nothing, srcs, Nothing, Nothing)
        result.Exchanger = Me.Exchanger.Clone(Nothing, srcs, Nothing, Nothing)
        result.Pump = Me.Pump.Clone(Nothing, srcs, Nothing, Nothing)

        ' Set after the components are assigned because the setter writes pressure drops into the
        ' clone's group, boiler, exchanger and pump.
        result.CircuitLength = Me.CircuitLength

        ' The cloned group gets a fresh regulations object that keeps only the DHW type, rebuilt
        ' from the original's type value.
        Dim origBRUKLDHWCirc As BRUKL_DHWCirc = Me.DHWGroup.RegsObject
        Dim newReg As New BRUKL_DHWCirc
        newReg.DHWType = New BRUKLDHWType(origBRUKLDHWCirc.DHWType.Type)
        result.DHWGroup.RegsObject = newReg

        Return result
    End Function

#Region "Serialisation"

    ''' <summary>
    ''' Callback that SerialiseIndex uses to store the group it resolves from the index.
    ''' </summary>
    Public Sub SetDHWGroup(ByVal y As DHWGroup)
        DHWGroupField = y
    End Sub


    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        Call MyBase.Serialise(node)
        node.Serialise(Of compBoiler)("Boiler", BoilerField)
        node.Serialise(Of compPlantExchanger)("Exchanger", ExchangerField)
        node.Serialise(Of compPump)("Pump", PumpField)
        node.SerialiseIndex(Of DHWGroup)("DHWGroup", TheProject.Plantroom.DHWGroups, DHWGroupField, AddressOf SetDHWGroup)

        ' After a read the group must point back to this circuit. This line assumes the index
        ' resolved to a group.
        If node.Type = XmlWrapper.WRType.Read Then
            DHWGroupField.Circuit = Me
        End If
    End Sub
#End Region
End Class
