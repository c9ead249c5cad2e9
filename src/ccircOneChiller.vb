Imports vb = Microsoft.VisualBasic
Imports System.ComponentModel
Imports System.Collections.ObjectModel

Public Class ccircOneChiller
    Inherits BaseCircuit
    Dim ChillerField As New compChiller


    Dim PumpField As New compPump

    Dim GroupField As CoolGroup = Nothing
    'Valid circuit should contain one coolgroup
    Dim rm As Resources.ResourceManager = My.Resources.ResourceManager

    Public Sub New()
        MyBase.New()
        Init()
    End Sub
    ''' <summary>
    ''' Creates new cooling circuit and initialises it
    ''' </summary>
    ''' <param name="coolgrp">Specifies cooling group to be contained in new circuit</param>
    ''' <remarks>
    ''' The circuit's cooling group is set and the cooling group's circuit is set to this newly created circuit.
    ''' if this group is not already in the project then it is added to the top level collection in the Project class.
    ''' </remarks>
    Public Sub New(ByVal coolgrp As CoolGroup)
        MyBase.New()
        Init()
        ' Both sides of the circuit-group link are set, and the group is added to the plant room
        ' only if it is not already there.
        coolgrp.Circuit = Me
        CoolGroup = coolgrp
        If Not TheProject.Plantroom.CoolGroups.Contains(coolgrp) Then
            TheProject.Plantroom.CoolGroups.Add(coolgrp)
        End If
    End Sub
    ''' <summary>
    ''' Sets default values for circuit add components to circuits
    ''' </summary>
    ''' <remarks>
    ''' Component group types are set to force circuit assigned specific group type
    ''' </remarks>
    Private Sub Init()
        Name = rm.GetString("LBL_NewCoolingCircuit")
        ChillerField.GroupType = tpdxEnums.GroupType.Cooling
        PumpField.GroupType = tpdxEnums.GroupType.Cooling
        InitComponents()
    End Sub

    Public Sub SetFlatEfficiencyProfile(ByVal X As Double, ByVal Y As Double)
        Chiller.EfficiencyProfile.Clear()
        Chiller.ChillerProfiles.Clear()
        Dim p As New compChillerProfile(Chiller, False)
        Chiller.ChillerProfiles.Add(p)
        p.EfficiencyProfile.Clear()
        Dim chp As New COPPoint
        chp.X = X
        chp.Y = Y
        p.EfficiencyProfile.Add(chp)


    End Sub
    ''' <summary>
    ''' Initialises components. Adds the two components, chiller and pump, to the circuit.
    ''' </summary>
    ''' <remarks> To be called whenever circuit is created. </remarks>
    Public Overrides Sub InitComponents()
        ' Clearing first keeps repeated calls from adding the chiller and pump twice. The Chiller
        ' and Pump setters only swap the fields, so call this afterwards to keep Components in
        ' step.
        Components.Clear()
        Components.Add(ChillerField)
        Components.Add(PumpField)
        If Not CoolGroup Is Nothing Then
            CoolGroup.Circuit = Me
        End If
    End Sub
    ''' <summary>
    ''' Indicates the type of circuit 
    ''' </summary>
    Public Overrides ReadOnly Property Type() As tpdxEnums.CircuitType
        Get
            Return tpdxEnums.CircuitType.C_OneChiller

        End Get
    End Property
    ''' <summary>
    ''' Prepares circuit for removal from project by removing references to other components. 
    ''' </summary>
    ''' <remarks>
    ''' To be called before circuit is deleted.
    ''' if reference is removed from only one of references in two-way relationship then the other reference remains and this can result in memory leaks.
    ''' </remarks>
    Public Overrides Sub Clear()

        ' Both sides of the link are broken and the group is dropped from the plant room's
        ' collection.
        If GroupField IsNot Nothing Then
            GroupField.Circuit = Nothing
            If TheProject.Plantroom.CoolGroups.Contains(GroupField) Then
                TheProject.Plantroom.CoolGroups.Remove(GroupField)
            End If

        End If
        GroupField = Nothing

    End Sub
    ''' <summary>
    ''' Indicates which group types are valid members of the circuit group
    ''' </summary>
    ''' <value>Integer value denoting binary-coded valid group types</value>
    ''' <returns>Integer value denoting binary-coded valid group types</returns>
    <Browsable(False)>
   Public Overrides ReadOnly Property GroupTypes() As Integer
        Get
            Dim val As Integer = 0
            ' Only the cooling flag is set, so no other group type is valid for this circuit.
            val += tpdxEnums.GroupType.Cooling
            Return val
        End Get

    End Property
    ''' <summary>
    ''' Specifies distance from chiller to cooling group
    ''' </summary>
    <Browsable(False)>
    Public Overrides Property CircuitLength() As Double
        Get
            Return MyBase.CircuitLength
        End Get
        Set(ByVal Value As Double)
            MyBase.CircuitLength = Value
            If Not CoolGroup Is Nothing Then
                ' Group pressure drop grows with length. A length of 40 gives 17 + 40/4 = 27, and
                ' a pump peak of (25 + 27) / 0.712 ≈ 73.03. Nothing is recalculated while no
                ' cooling group is assigned, so set the group before the length.
                CoolGroup.DesignPressureDrop = 17 + CircuitLength / 4
                Chiller.DesignPressureDrop = 25
                Pump.PeakPressure = (Chiller.DesignPressureDrop + CoolGroup.DesignPressureDrop) / 0.712

            End If

        End Set
    End Property
    ''' <summary>
    ''' Display circuit length 
    ''' </summary>
    ''' <remarks>Converts base value to pipe conversion value for display</remarks>
    <OurDisplayName("LBL_CircuitLength"), OurCategory("LBL_Circuit")> _
   Public Property CircuitLengthConv() As String
        Get
            CircuitLengthConv = ""
            CircuitLengthConv = Converter.GetStringByValue(CircuitLength, TasConv.TasQuantity.ePipeLength, 0, -1)

        End Get
        Set(ByVal Value As String)
            Dim res As Double = Converter.GetValueByString(Value, TasConv.TasQuantity.ePipeLength, -1, 0)
            ' Assigning through CircuitLength reruns the pressure-drop calculation.
            CircuitLength = res
        End Set
    End Property
    ''' <summary>
    ''' Indicates associated chiller
    ''' </summary>
    <OurCategory("LBL_Components"), OurDisplayName("LBL_Chiller")> _
    Public Property Chiller() As compChiller
        Get
            Return ChillerField
        End Get
        Set(ByVal Value As compChiller)
            ChillerField = Value


        End Set
    End Property
    ''' <summary>
    ''' Indicates pump
    ''' </summary>
    <OurCategory(("LBL_Components")), OurDisplayName("LBL_Pump")> _
    Public Property Pump() As compPump
        Get
            Return PumpField

        End Get
        Set(ByVal Value As compPump)
            PumpField = Value


        End Set
    End Property
    ''' <summary>
    ''' Indicates cooling group 
    ''' </summary>
    ''' <remarks>Cooling group is member of plant room. Setting this property only sets the circuit's reference to the group.</remarks>
    <OurCategory(("LBL_Components")), OurDisplayName("LBL_CoolingGroup")> _
    Public Property CoolGroup() As CoolGroup
        Get
            Return GroupField
        End Get
        Set(ByVal Value As CoolGroup)
            GroupField = Value
        End Set
    End Property
    ''' <summary>
    ''' Export circuit components to plantroom of energy engine file
    ''' </summary>
    ''' <param name="plnt">Plantroom to which components are exported</param>
    ''' <param name="offset">Offset specifying coordinates of circuit export within Plantroom drawing</param>
    ''' <remarks>Component properties assigned in TPD file are from values of exported component.</remarks>
    Public Overrides Sub Export(ByVal plnt As TPD.PlantRoom, ByVal offset As System.Drawing.Point)
        CoolGroup.Name = String.Format(rm.GetString("FMT_NameCoolingCollection"), Name)
        Pump.Name = String.Format(rm.GetString("FMT_NamePump"), Name)
        Chiller.Name = String.Format(rm.GetString("FMT_NameChiller"), Name)
        ' The group is not exported here and its TPDObject is used as it stands, so it must
        ' already exist in plnt before the pipes below are added.
        Dim cgroup As TPD.CoolingGroup = CoolGroup.TPDObject
        Dim P As TPD.Pump = Pump.Export(plnt, True)
        Dim C As TPD.MultiChiller = Chiller.Export(plnt, True)

        C.SetPosition(offset.X, offset.Y)
        P.SetPosition(offset.X + 100, offset.Y)
        cgroup.SetPosition(offset.X + 200, offset.Y)

        ' The three pipes close the loop from chiller to pump, to group and back to chiller.
        plnt.AddPipe(C, 1, P, 1)
        plnt.AddPipe(P, 1, cgroup, 1)
        plnt.AddPipe(cgroup, 1, C, 1)

        Dim Controller As TPD.PlantController = plnt.AddController()
        Dim Control_A As TPD.PlantControlArc
        ' The controller drives the pump from a sensor on the cooling group, with output limited
        ' to the range 0 to 1.
        Control_A = Controller.AddControlArc(P)

        Dim SS_A As TPD.PlantSensorArc = Controller.AddSensorArcToComponent(cgroup, 1)


        Controller.SetPosition(offset.X + 180, offset.Y + 110)
        Controller.Band = 0.1
        Controller.ControlType = 0
        Controller.Gradient = 1

        Controller.Max = 1
        Controller.Min = 0
        Controller.SensorArc1 = SS_A
        Controller.SensorType = CType(10, TPD.tpdSensorType)
        Controller.Setpoint = 0.2

        ' Day types are numbered from 1, and the controller is attached to every day type in the
        ' calendar.
        For i = 1 To plnt.GetEnergyCentre.GetCalendar.GetDayTypeCount
            Dim dType As TPD.PlantDayType = plnt.GetEnergyCentre.GetCalendar.GetDayType(i)
            Controller.AddDayType(dType)

        Next
    End Sub
    ''' <summary>
    ''' Creates clones of circuit and components for saving as template. Components in template will not reference project components but contain chilling requirements
    ''' </summary>
    Public Overrides Function Clone(ByVal srcs As System.Collections.Generic.Dictionary(Of FuelSource, FuelSource), ByVal renews As System.Collections.Generic.Dictionary(Of Renewable, Renewable), ByVal grps As System.Collections.Generic.Dictionary(Of BaseGroup, BaseGroup)) As BaseCircuit
        Dim NewMe As New ccircOneChiller
        NewMe.BRUKL_HVACMonitoring = Me.BRUKL_HVACMonitoring
        NewMe.Name = Me.Name
        ' grps must map this circuit's group, or the lookup throws. The group comes from the map
        ' rather than being cloned here.
        NewMe.CoolGroup = grps(Me.CoolGroup)
        NewMe.ChillerField = DirectCast(Me.Chiller.Clone(Nothing, srcs, Nothing, Nothing), compChiller)
        NewMe.PumpField = DirectCast(Me.Pump.Clone(Nothing, srcs, Nothing, Nothing), compPump)
        ' The chiller and pump fields are replaced before CircuitLength is set, so the
        ' recalculated pressures land on the clones. The group is already assigned, so the
        ' recalculation runs.
        NewMe.CircuitLength = CircuitLength
        ' Components still hold the default chiller and pump from the constructor. This call swaps
        ' in the clones and points the mapped group back at the new circuit.
        NewMe.InitComponents()
        Dim regs As BRUKL_CoolCirc = Me.CoolGroup.RegsObject
        ' Only the cooling type is carried into a fresh regulations object, which replaces the one
        ' on the mapped group.
        Dim RegsCopy As New BRUKL_CoolCirc
        RegsCopy.CoolingType = New BRUKLCoolingType(regs.CoolingType.Type)
        NewMe.CoolGroup.RegsObject = RegsCopy
        Return NewMe
    End Function

    Public Overrides Function RetrieveResults(ByVal doc As TPD.TPDDoc) As System.Collections.ObjectModel.Collection(Of ResultContainer)

        Dim Demand As System.Collections.ObjectModel.Collection(Of ResultContainer)
        Dim coolingcoil As System.Collections.ObjectModel.Collection(Of ResultContainer)
        Dim AHU As TPD.PlantRoom = doc.EnergyCentre.GetPlantRoom(1)

        ' Components are matched by GUID, and one that is not found keeps its previous TPDObject.
        ' Only the first plant room is searched.
        For i = 1 To AHU.GetComponentCount
            Dim c As TPD.PlantComponent = AHU.GetComponent(i)
            Dim ID As String = GetComponentGUID(c)
            If ID = Chiller.GUID Then
                Chiller.TPDObject = c

            End If
            If ID = Pump.GUID Then
                Pump.TPDObject = c
            End If
            If ID = CoolGroup.GUID Then
                CoolGroup.TPDObject = c
            End If


        Next

        Dim results As New Collection(Of ResultContainer)
        coolingcoil = Chiller.GetResults
        For Each res In coolingcoil
            ' Chiller results are retagged in place as cooling consumption, while demand results
            ' are added unchanged.
            res.Type = ResultCategoryType.ChillerCoolingConsumption
            results.Add(res)

        Next
        Demand = Chiller.GetDemand
        For Each res In Demand
            results.Add(res)

        Next
        results.Add(Pump.GetResults)
        results.Add(CoolGroup.GetResults)


        Return results

    End Function
    Public Sub SetGroup(ByVal y As CoolGroup)
        GroupField = y
    End Sub
    ''' <summary>
    ''' Serialises circuit and components also its cooling group
    ''' </summary>
    ''' <param name="node">File object containing circuit representation</param>
    ''' <remarks>Cooling group element only contains reference to cooling group.</remarks>
    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        MyBase.Serialise(node)
        node.Serialise("Chiller", ChillerField)
        node.Serialise("Pump", PumpField)


        ' The group is written as a reference into TheProject.Plantroom.CoolGroups, so on read
        ' that collection must already hold it. SetGroup receives the resolved group.
        node.SerialiseIndex(Of CoolGroup)("Group", TheProject.Plantroom.CoolGroups, GroupField, AddressOf SetGroup)
        ' After a read, the group's back-reference to this circuit is restored.
        If node.Type = XmlWrapper.WRType.Read Then
            GroupField.Circuit = Me
        End If
    End Sub
End Class
