' Models a heating circuit in which a water-source heat pump rejects or draws heat through a
' cooling tower loop driven by a pump, and serves a refrigerant group on its other side. Init
' names the circuit and fills the component list. The RefrigerantGroup getter, InitComponents and
' Serialise keep the group's Circuit pointing at this instance, and Clear detaches the group and
' removes it from the project. Export names the parts after the circuit, places them in a TPD
' plant room and pipes a tower loop and a refrigerant loop. The group must be assigned before
' CircuitLength is set, because the length sets the group's design pressure drop.
Imports System.ComponentModel

Public Class hcHeatPumpCT
    Inherits BaseCircuit

    Dim PumpField As New compPump
    Dim HeatPumpField As New compWaterSourceHeatPump
    Dim CoolingTowerField As New compCoolingTower
    ''' <summary>
    ''' Holds the refrigerant group, which stays Nothing until assigned; Export, the CircuitLength
    ''' setter and a Serialise read all dereference it.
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
        ' Set before Init so that InitComponents links the group back to this circuit. The group
        ' is then registered with the project only when it is not already listed.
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
        ' Clearing first keeps repeated calls, such as the one from Clone, free of duplicates. The
        ' order kept here is pump, heat pump, cooling tower.
        Components.Clear()
        Components.Add(PumpField)
        Components.Add(HeatPumpField)
        Components.Add(CoolingTowerField)
        If Not RefrigerantGroup Is Nothing Then
            RefrigerantGroup.Circuit = Me
        End If
    End Sub

    Public Overrides ReadOnly Property Type() As CircuitType
        Get
            Return CircuitType.HC_HPCoolTower
        End Get
    End Property

    Public Overrides Sub Clear()
        ' Unlinks the group from this circuit, drops it from the project's RefrigerantGroups list
        ' and empties the field, so later reads return Nothing.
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
            ' The group's design pressure drop becomes 17 plus a quarter of the length; for
            ' example, 60 gives 17 + 15 = 32.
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
            ' The parsed value goes through CircuitLength, so entering a length here also updates
            ' the pressure drop.
            Dim newval As Double = Converter.GetValueByString(value, TasConv.TasQuantity.ePipeLength, -1, 0)
            CircuitLength = newval
        End Set
    End Property

    ''' <summary>
    ''' The field Pump.
    ''' </summary>
    ''' <value>The pump component</value>
    <OurCategory("LBL_Components")> Public Property Pump() As compPump
        Get
            Return PumpField
        End Get
        Set(ByVal value As compPump)
            PumpField = value
        End Set
    End Property
    ''' <value>The heat pump component</value>
    <OurDisplayName("LBL_WaterSourceHeatPumpNoDash")> <OurCategory("LBL_Components")> Public Property HeatPump() As compWaterSourceHeatPump
        Get
            Return HeatPumpField
        End Get
        Set(ByVal value As compWaterSourceHeatPump)
            HeatPumpField = value
        End Set
    End Property

    ''' <summary>
    ''' The field cooling tower.
    ''' </summary>
    ''' <value>The cooling tower component</value>
    <OurDisplayName("LBL_CoolingTower")> <OurCategory("LBL_Components")> Public Property CoolingTower() As compCoolingTower
        Get
            Return CoolingTowerField
        End Get
        Set(ByVal value As compCoolingTower)
            CoolingTowerField = value
        End Set
    End Property
    ''' <summary>
    ''' Reference to RefrigerantGroup RefrigerantGroup.
    ''' </summary>
    ''' <value>The RefrigerantGroup group.</value>
    <OurDisplayName("LBL_RefrigerantGroup")> <OurCategory("LBL_Components")> Public Property RefrigerantGroup() As RefGroup
        Get
            ' Reading the group points its Circuit back here if it points elsewhere or at nothing.
            If Not GroupField Is Nothing Then
                If Not GroupField.Circuit Is Me Then
                    GroupField.Circuit = Me
                End If
            End If
            Return GroupField
        End Get
        Set(ByVal value As RefGroup)
            ' Only stores the reference, leaving the group's Circuit and the project list
            ' untouched.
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
        ' Names come from resource format strings filled with the circuit Name. The group is not
        ' exported here; its existing TPDObject is used as it is.
        HeatPump.Name = String.Format(rm.GetString("FMT_NameHeatPump"), Name)
        Pump.Name = String.Format(rm.GetString("FMT_NamePump"), Name)
        ' Export components
        Dim ct As TPD.CoolingTower = CoolingTower.Export(plnt, True)
        Dim pmp As TPD.Pump = Pump.Export(plnt, True)
        Dim rfg As TPD.RefrigerantGroup = RefrigerantGroup.TPDObject
        Dim hp As TPD.HeatPump = HeatPump.Export(plnt, True)

        ' Parts are laid in a row 70 units apart. An offset of (100, 50) puts the tower at x 100,
        ' the pump at 170, the heat pump at 240 and the group at 310, all at y 50.
        ct.SetPosition(offset.X, offset.Y)
        pmp.SetPosition(offset.X + 70, offset.Y)
        hp.SetPosition(offset.X + 140, offset.Y)
        rfg.SetPosition(offset.X + 210, offset.Y)

        ' Connect components
        plnt.AddPipe(ct, 1, pmp, 1)
        ' Port 1 of the heat pump closes the tower loop tower, pump, heat pump, tower. Port 2 is
        ' piped to and from the group as the refrigerant-side loop.
        plnt.AddPipe(pmp, 1, hp, 1)
        plnt.AddPipe(hp, 1, ct, 1)
        plnt.AddPipe(hp, 2, rfg, 1)
        plnt.AddPipe(rfg, 1, hp, 2)
    End Sub

    ''' <summary>
    ''' Clone the object
    ''' </summary>
    Public Overrides Function Clone(ByVal srcs As System.Collections.Generic.Dictionary(Of FuelSource, FuelSource), ByVal renews As System.Collections.Generic.Dictionary(Of Renewable, Renewable), ByVal grps As System.Collections.Generic.Dictionary(Of BaseGroup, BaseGroup)) As BaseCircuit
        ' The default constructor supplies a fresh name and components, which are overwritten
        ' below.
        Dim hcahp As New hcHeatPumpCT()
        hcahp.Name = Name
        ' The group is mapped through grps; a group that is not a key there makes the indexer
        ' throw KeyNotFoundException.
        hcahp.RefrigerantGroup = grps(RefrigerantGroup)
        hcahp.PumpField = Pump.Clone(Nothing, srcs, Nothing, Nothing)
        hcahp.HeatPump = HeatPump.Clone(Nothing, srcs, Nothing, Nothing)
        hcahp.CoolingTower = CoolingTower.Clone(Nothing, srcs, Nothing, Nothing)
        ' This call is required because the list still holds the constructor's components; it also
        ' ties the mapped group to the clone.
        hcahp.InitComponents()
        ' The length is copied last, since its setter writes to the group set above.
        hcahp.CircuitLength = CircuitLength
        Return hcahp

    End Function

    ''' <summary>
    ''' Set the group field
    ''' </summary>
    Sub SetGroup(ByVal y As RefGroup)
        ' Callback that SerialiseIndex uses to store the resolved group.
        GroupField = y
    End Sub

    ''' <summary>
    ''' Serialise this class
    ''' </summary>
    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        ' The same sequence both writes and reads: base state, then pump, heat pump, cooling tower
        ' and group.
        MyBase.Serialise(node)
        node.Serialise(Of compPump)("Pump", PumpField)
        node.Serialise(Of compWaterSourceHeatPump)("HeatPump", HeatPumpField)
        node.Serialise(Of compCoolingTower)("CoolingTower", CoolingTowerField)
        ' The group is saved as a reference into the project's RefrigerantGroups and restored
        ' through SetGroup.
        node.SerialiseIndex(Of RefGroup)("Group", TheProject.Plantroom.RefrigerantGroups, GroupField, AddressOf SetGroup)
        ' After a read, the group's back link is restored; this relies on the group having been
        ' resolved.
        If Node.Type = XmlWrapper.WRType.Read Then
            GroupField.Circuit = Me
        End If
    End Sub

End Class
