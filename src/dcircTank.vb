' Models a hot-water circuit made of a tank, a pump and a DHW group, and keeps their design
' pressures in step with the circuit length. Setting CircuitLength writes pressure drops into the
' group and the tank, then derives the pump's peak pressure from them. Export then lays these
' parts out in a TPD plant room between two new junctions. Clone and Serialise both have to
' reconnect the circuit to a DHW group held in the project's plant-room list. A circuit with a
' Parent hands its component list and clearing to that parent.
Imports TasConv  
Imports System.ComponentModel
Imports Macros.Conversion
Imports Macros.Serialisation
Public Class dcircTank
    Inherits BaseCircuit
    Private TankField As compTank = Nothing
    Private PumpField As compPump = Nothing
    ''' <summary>
    ''' The constructor leaves this Nothing, so it must be set before CircuitLength is assigned or
    ''' Export is called, because both dereference it.
    ''' </summary>
    Private DHWGroupField As DHWGroup = Nothing
    Dim rm As Resources.ResourceManager = My.Resources.ResourceManager
    Sub New()
        Name = rm.GetString("LBL_NewDHWCircuit")
        Tank = New compTank
        Pump = New compPump
    End Sub
    Public Overrides ReadOnly Property Components As ObjectModel.Collection(Of compBase)
        Get
            ' A nested circuit returns its parent's list, so components added through it land in
            ' the parent.
            If Not IsNothing(Me.Parent) Then
                Return Me.Parent.Components
            Else
                Return MyBase.Components
            End If
        End Get
    End Property
    Public Overrides ReadOnly Property Type() As CircuitType
        Get
            Return CircuitType.D_Tank
        End Get
    End Property
    Public Overrides Sub Clear()
        ' A nested circuit clears through its parent; only a top-level circuit releases its own
        ' group.
        If Not IsNothing(Me.Parent) Then
            Me.Parent.Clear()
        Else
            ' DO A MINI-COMPLETE CLEAR
            If Not IsNothing(DHWGroup) Then
                ' The group's back-link to this circuit is cut before the group is dropped from
                ' the project, so the group no longer points at a removed circuit.
                DHWGroup.Circuit = Nothing
                If TheProject.Plantroom.DHWGroups.Contains(DHWGroup) Then
                    TheProject.Plantroom.DHWGroups.Remove(DHWGroup)
                End If
            End If
            DHWGroup = Nothing
        End If
    End Sub
    <ComponentModel.Browsable(False)>
    Public Overrides ReadOnly Property GroupTypes As Integer
        Get
            Dim rv As Integer = 0
            rv += 4
            Return rv
        End Get
    End Property
    <OurDisplayName("LBL_CircuitLength"), OurCategory("LBL_Circuit")>
    Public Overrides Property CircuitLength As Double
        Get
            Return MyBase.CircuitLength
        End Get
        Set(value As Double)
            MyBase.CircuitLength = value
            ' For example, a length of 40 gives the group 17 + 40/4 = 27 and fixes the tank at 25,
            ' so the pump gets (25 + 27) / 0.712 ≈ 73.03.
            DHWGroup.DesignPressureDrop = 17 + CircuitLength / 4
            Tank.DesignPressureDropTank = 25
            Pump.PeakPressure = (Tank.DesignPressureDropTank + DHWGroup.DesignPressureDrop) / 0.712
        End Set
    End Property
    <OurDisplayName("LBL_Tank"), OurCategory("LBL_Components")>
    Public Property Tank As compTank
        Get
            Return TankField
        End Get
        Set(value As compTank)
            TankField = value
        End Set
    End Property
    <OurDisplayName("LBL_Pump"), OurCategory("LBL_Components")>
    Public Property Pump As compPump
        Get
            Return PumpField
        End Get
        Set(value As compPump)
            PumpField = value
        End Set
    End Property
    <OurCategory("LBL_Components"), OurDisplayName("LBL_DHWGroup")>
    Public Property DHWGroup As DHWGroup
        Get
            Return DHWGroupField
        End Get
        Set(value As DHWGroup)
            DHWGroupField = value
        End Set
    End Property
    Public Overrides Sub Export(plnt As TPD.PlantRoom, offset As Point)
        Dim jTF As TPD.PlantJunction = plnt.AddJunction()
        Dim jFT As TPD.PlantJunction = plnt.AddJunction()
        ' The tank and pump are created in the plant room here, but the group is only fetched, so
        ' its TPDObject must already exist.
        Dim t As TPD.Tank = CType(Tank.Export(plnt, True), TPD.Tank)
        Dim dg As TPD.DHWGroup = CType(DHWGroup.TPDObject, TPD.DHWGroup)
        Dim p As TPD.Pump = CType(Pump.Export(plnt, True), TPD.Pump)
        t.SetPosition(offset.X + 200, offset.Y)
        p.SetPosition(offset.X + 300, offset.Y)
        dg.SetPosition(offset.X + 400, offset.Y)
        jTF.SetPosition(offset.X + 220, offset.Y + 120)
        jFT.SetPosition(offset.X + 360, offset.Y + 70)
        jTF.SetDirection(TPD.tpdDirection.TPD_LEFT)
        jFT.SetDirection(TPD.tpdDirection.TPD_UP)


        ' The pipes chain junction → tank → pump → group → junction, each on connection 1, forming
        ' one flow path between the two junctions.
        plnt.AddPipe(jTF, 1, t, 1)
        plnt.AddPipe(t, 1, p, 1)
        plnt.AddPipe(p, 1, dg, 1)
        plnt.AddPipe(dg, 1, jFT, 1)
    End Sub
    Public Overrides Function Clone(srcs As Dictionary(Of FuelSource, FuelSource), renews As Dictionary(Of Renewable, Renewable), grps As Dictionary(Of BaseGroup, BaseGroup)) As BaseCircuit
        Dim rv As New dcircTank
        rv.BRUKL_HVACMonitoring = BRUKL_HVACMonitoring
        rv.Name = Name
        ' grps must contain this circuit's group, or the dictionary lookup throws. The group is
        ' assigned before CircuitLength because that setter writes into it.
        rv.DHWGroup = CType(grps(DHWGroup), DHWGroup)
        rv.Tank = CType(Tank.Clone(Nothing, srcs, Nothing, Nothing), compTank)
        rv.Pump = CType(Pump.Clone(Nothing, srcs, Nothing, Nothing), compPump)
        rv.CircuitLength = CircuitLength
        ' Only the DHW type is carried into a fresh regulations object, which replaces whatever
        ' the mapped group held.
        Dim srcRegs As BRUKL_DHWCirc = CType(DHWGroup.RegsObject, BRUKL_DHWCirc)
        Dim newRegs As New BRUKL_DHWCirc
        newRegs.DHWType = New BRUKLDHWType(srcRegs.DHWType.Type)
        rv.DHWGroup.RegsObject = newRegs
        Return rv
    End Function
    Sub SetDHWGroup(y As DHWGroup)
        DHWGroup = y
    End Sub
    Public Overrides Sub Serialise(node As XmlWrapper)
        MyBase.Serialise(node)
        node.Serialise("Tank", TankField)
        node.Serialise("Pump", PumpField)
        ' The group is stored as a position in the plant-room list, so that list must be loaded
        ' first; on read, SetDHWGroup receives the match.
        node.SerialiseIndex("DHWGroup", TheProject.Plantroom.DHWGroups, DHWGroupField, AddressOf SetDHWGroup)
        If node.Type = XmlWrapper.WRType.Read Then
            ' The read path dereferences the group set through SetDHWGroup and restores its
            ' back-link to this circuit.
            DHWGroupField.Circuit = Me
        End If
    End Sub
End Class
