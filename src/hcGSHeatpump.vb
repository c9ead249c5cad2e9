' Models a heating circuit in which a water-source heat pump is fed from a vertical borehole
' through a pump on one side and serves a refrigerant group on the other. The constructors run
' Init, which names the circuit and builds the component list through InitComponents. The
' RefrigerantGroup getter, InitComponents and Serialise each point the group's Circuit back at
' this instance, while Clear breaks that link and drops the group from the project. Export names
' the parts after the circuit, lays them out in a TPD plant room and pipes them into two loops. A
' group must be assigned before CircuitLength is set, because the length drives the group's design
' pressure drop.
Imports System.ComponentModel

Public Class hcGSHeatPump
    Inherits BaseCircuit

    Dim PumpField As New compPump
    Dim HeatPumpField As New compWaterSourceHeatPump
    ''' <summary>
    ''' Holds the refrigerant group, which stays Nothing until one is assigned; Export, the
    ''' CircuitLength setter and a Serialise read all dereference it.
    ''' </summary>
    Dim GroupField As RefGroup = Nothing
    Dim BoreholeField As New compVerticalBorehole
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
        ' Assigned before Init so that InitComponents, reached from Init, already sees the group
        ' and links it to this circuit. The group is then added to the project list only when it
        ' is not already there, so passing a listed group adds no duplicate.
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
        ' Clearing first lets repeated calls, such as the one from Clone after the components are
        ' swapped, rebuild the list from the current fields instead of appending duplicates. The
        ' order kept here is heat pump, pump, borehole.
        Components.Clear()
        Components.Add(HeatPumpField)
        Components.Add(PumpField)
        Components.Add(BoreholeField)
        If Not RefrigerantGroup Is Nothing Then
            RefrigerantGroup.Circuit = Me
        End If
    End Sub

    Public Overrides ReadOnly Property Type() As CircuitType
        Get
            Return CircuitType.HC_GSHP
        End Get
    End Property

    Public Overrides Sub Clear()
        ' Undoes the link in both directions: the group forgets this circuit and leaves the
        ' project's RefrigerantGroups list. The field is then emptied, so later reads of
        ' RefrigerantGroup return Nothing.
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
            ' Each length change recomputes the group's design pressure drop as 17 plus a quarter
            ' of the length; for example, 40 gives 17 + 10 = 27.
            RefrigerantGroup.DesignPressureDrop = 17 + CircuitLength / 4.0
        End Set
    End Property

    ''' <summary>
    ''' Circuit Length
    ''' </summary>
    <OurCategory("LBL_Circuit")> <OurDisplayName("LBL_CircuitLength")> Public Property CircuitLengthConv() As String
        Get
            Dim value As String = ""
            value = Converter.GetStringByValue(CircuitLength, TasConv.TasQuantity.ePipeLength, 0, -1)
            Return value
        End Get
        Set(ByVal value As String)
            ' The parsed value goes through CircuitLength, so entering a length here also updates
            ' the group's pressure drop.
            Dim newval As Double = Converter.GetValueByString(value, TasConv.TasQuantity.ePipeLength, -1, 0)
            CircuitLength = newval
        End Set
    End Property

    ''' <summary>
    ''' The field Pump.
    ''' </summary>
    ''' <value>The pump component</value>
    <OurCategory("LBL_Components")> <OurDisplayName("LBL_Pump")> Public Property Pump() As compPump
        Get
            Return PumpField
        End Get
        Set(ByVal value As compPump)
            PumpField = value
        End Set
    End Property
    ''' <summary>
    ''' The field Water Source Heat Pump.
    ''' </summary>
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
    ''' The field Borehole.
    ''' </summary>
    <OurCategory("LBL_Components")> <OurDisplayName("LBL_VerticalBorehole")> Public Property VerticalBorehole() As compVerticalBorehole
        Get
            Return BoreholeField
        End Get
        Set(ByVal value As compVerticalBorehole)
            BoreholeField = value
        End Set
    End Property

    ''' <summary>
    ''' Reference to RefrigerantGroup RefrigerantGroup.
    ''' </summary>
    ''' <value>The RefrigerantGroup group.</value>
    <OurCategory("LBL_Components")> <OurDisplayName("LBL_RefrigerantGroup")> Public Property RefrigerantGroup() As RefGroup
        Get
            ' Reading the group re-asserts ownership: if the group points at another circuit or at
            ' none, it is pointed back here.
            If Not GroupField Is Nothing Then
                If Not GroupField.Circuit Is Me Then
                    GroupField.Circuit = Me
                End If
            End If
            Return GroupField
        End Get
        Set(ByVal value As RefGroup)
            ' Only stores the reference; it neither sets the group's Circuit nor touches the
            ' project list.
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
        ' Exported names come from resource format strings filled with the circuit Name. The group
        ' itself is not exported below; its existing TPDObject is used as it is.
        HeatPump.Name = String.Format(rm.GetString("FMT_NameHeatPump"), Name)
        Pump.Name = String.Format(rm.GetString("FMT_NamePump"), Name)
        ' Export components
        Dim BoreHole As TPD.GroundSource = VerticalBorehole.Export(plnt, True)
        Dim pmp As TPD.Pump = Pump.Export(plnt, True)
        Dim rfg As TPD.RefrigerantGroup = RefrigerantGroup.TPDObject
        Dim hp As TPD.HeatPump = HeatPump.Export(plnt, True)

        ' Parts sit in a row 70 units apart at the offset's height. With an offset of (100, 50),
        ' the borehole is at x 100, the pump at 170, the heat pump at 240 and the group at 310,
        ' all at y 50.
        BoreHole.SetPosition(offset.X, offset.Y)
        pmp.SetPosition(offset.X + 70, offset.Y)
        hp.SetPosition(offset.X + 140, offset.Y)
        rfg.SetPosition(offset.X + 210, offset.Y)

        ' Connect components
        plnt.AddPipe(BoreHole, 1, pmp, 1)
        ' Port 1 of the heat pump closes the ground loop borehole, pump, heat pump, borehole. Port
        ' 2 is piped both to and from the group, forming a separate loop on the refrigerant side.
        plnt.AddPipe(pmp, 1, hp, 1)
        plnt.AddPipe(hp, 1, BoreHole, 1)
        plnt.AddPipe(hp, 2, rfg, 1)
        plnt.AddPipe(rfg, 1, hp, 2)
    End Sub

    ''' <summary>
    ''' Clone the object
    ''' </summary>
    Public Overrides Function Clone(ByVal srcs As System.Collections.Generic.Dictionary(Of FuelSource, FuelSource), ByVal renews As System.Collections.Generic.Dictionary(Of Renewable, Renewable), ByVal grps As System.Collections.Generic.Dictionary(Of BaseGroup, BaseGroup)) As BaseCircuit
        ' The default constructor gives a fresh name and a component list with no group; the
        ' components it creates are replaced below.
        Dim hcgs As New hcGSHeatPump()
        hcgs.Name = Name
        ' The group is mapped through grps; a group missing from that dictionary makes the indexer
        ' throw KeyNotFoundException.
        hcgs.RefrigerantGroup = grps(RefrigerantGroup)
        hcgs.PumpField = Pump.Clone(Nothing, srcs, Nothing, Nothing)
        hcgs.HeatPump = HeatPump.Clone(Nothing, srcs, Nothing, Nothing)
        hcgs.VerticalBorehole = VerticalBorehole.Clone(Nothing, srcs, Nothing, Nothing)
        ' This call is needed because the list still holds the constructor's components; it also
        ' links the mapped group to the clone.
        hcgs.InitComponents()
        ' The length is copied last, after the group is set, because its setter writes the group's
        ' design pressure drop.
        hcgs.CircuitLength = CircuitLength
        Return hcgs

    End Function

    ''' <summary>
    ''' Set the group field
    ''' </summary>
    Sub SetGroup(ByVal y As RefGroup)
        ' Callback that SerialiseIndex uses to store the group it resolves.
        GroupField = y
    End Sub

    ''' <summary>
    ''' Serialise this class
    ''' </summary>
    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        ' The same sequence both writes and reads: base state first, then pump, heat pump, group
        ' and borehole.
        MyBase.Serialise(node)
        node.Serialise(Of compPump)("Pump", PumpField)
        node.Serialise(Of compWaterSourceHeatPump)("HeatPump", HeatPumpField)
        ' The group is stored as a reference into the project's RefrigerantGroups rather than
        ' embedded, and it is restored through SetGroup.
        node.SerialiseIndex(Of RefGroup)("Group", TheProject.Plantroom.RefrigerantGroups, GroupField, AddressOf SetGroup)
        node.Serialise(Of compVerticalBorehole)("Borehole", BoreholeField)

        ' After a read, the group's back link to this circuit is restored; this relies on the
        ' group having been resolved.
        If Node.Type = XmlWrapper.WRType.Read Then
            GroupField.Circuit = Me
        End If
    End Sub

End Class
