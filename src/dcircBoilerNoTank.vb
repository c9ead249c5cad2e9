Imports System.ComponentModel
Imports System.Collections.ObjectModel

''' <summary>
''' A DHW circuit containing a boiler 
''' </summary>
Public Class dcircBoilerNoTank
    Inherits BaseCircuit
    Dim BoilerField As New compBoiler

    Dim PumpField As New compPump

    Dim GroupField As DHWGroup = Nothing
    'Valid circuit should contain one DHW group
    Dim rm As Resources.ResourceManager = My.Resources.ResourceManager

    Public Sub New()
        MyBase.New()
        Init()
    End Sub
    ''' <summary>
    ''' Creates new DHW circuit and initialises it
    ''' </summary>
    ''' <param name="dhwgrp">Specifies DHW group to be contained in new circuit</param>
    ''' <remarks>
    ''' The circuit's DHW group is set and the DHW group's circuit is set to this newly created circuit.
    ''' if this group is not already in the project then it is added to the top level collection in the Project class.
    ''' </remarks>
    Public Sub New(ByVal dhwgrp As DHWGroup)
        MyBase.New()
        ' The group is set before Init, so InitComponents already sees it and links it back. It is
        ' added to the plant room only once.
        dhwgrp.Circuit = Me
        GroupField = dhwgrp
        Init()
        If Not TheProject.Plantroom.DHWGroups.Contains(dhwgrp) Then
            TheProject.Plantroom.DHWGroups.Add(dhwgrp)
        End If
    End Sub
    ''' <summary>
    ''' Sets default values for circuit add components to circuits
    ''' </summary>
    ''' <remarks>
    ''' Component group types are set to force circuit assigned specific group type
    ''' </remarks>
    Private Sub Init()
        Name = rm.GetString("LBL_NewDHWCircuit")
        ' Group types are reset to 0 and then only the DHW flag is added, so each component ends
        ' with exactly that flag.
        BoilerField.GroupType = 0
        PumpField.GroupType = 0
        Boiler.DesignDeltaT = 0
        Boiler.MinTemp = 60
        BoilerField.GroupType += tpdxEnums.GroupType.DHW
        PumpField.GroupType += tpdxEnums.GroupType.DHW
        InitComponents()
    End Sub
    ''' <summary>
    ''' Initialises components. Adds the two components, Boiler and pump, to the circuit.
    ''' </summary>
    ''' <remarks> To be called whenever circuit is created. </remarks>
    Public Overrides Sub InitComponents()
        ' Clearing first keeps repeated calls from adding duplicates. The Boiler and Pump setters
        ' only swap the fields, so call this afterwards to keep Components in step.
        Components.Clear()
        Components.Add(BoilerField)
        Components.Add(PumpField)
        If Not DHWGroup Is Nothing Then
            DHWGroup.Circuit = Me
        End If
    End Sub
    ''' <summary>
    ''' Indicates the type of circuit 
    ''' </summary>
    Public Overrides ReadOnly Property Type() As tpdxEnums.CircuitType
        Get
            Return tpdxEnums.CircuitType.D_OneBoiler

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
            If TheProject.Plantroom.DHWGroups.Contains(GroupField) Then
                TheProject.Plantroom.DHWGroups.Remove(GroupField)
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
            val += tpdxEnums.GroupType.DHW
            Return val
        End Get

    End Property
    ''' <summary>
    ''' Specifies distance from Boiler to DHW group
    ''' </summary>
    <Browsable(False)>
    Public Overrides Property CircuitLength() As Double
        Get
            Return MyBase.CircuitLength
        End Get
        Set(ByVal Value As Double)
            MyBase.CircuitLength = Value
            ' There is no group check here, unlike the cooling circuit, so a DHW group must be
            ' assigned before CircuitLength is set. A length of 100 gives 17 + 100/4 = 42, and a
            ' pump peak of (25 + 42) / 0.712 ≈ 94.10.
            DHWGroup.DesignPressureDrop = 17 + CircuitLength / 4
            Boiler.DesignPressureDrop = 25
            Pump.PeakPressure = (Boiler.DesignPressureDrop + DHWGroup.DesignPressureDrop) / 0.712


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
            CircuitLength = res
        End Set
    End Property
    ''' <summary>
    ''' Indicates associated Boiler
    ''' </summary>
    <OurCategory("LBL_Components"), OurDisplayName("LBL_Boiler")> _
    Public Property Boiler() As compBoiler
        Get
            Return BoilerField
        End Get
        Set(ByVal Value As compBoiler)
            BoilerField = Value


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
    ''' Indicates DHW group 
    ''' </summary>
    ''' <remarks>DHW group is member of plant room. Setting this property only sets the circuit's reference to the group.</remarks>
    <OurCategory(("LBL_Components")), OurDisplayName("LBL_DHWGroup")> _
    Public Property DHWGroup() As DHWGroup
        Get
            Return GroupField
        End Get
        Set(ByVal Value As DHWGroup)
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
        DHWGroup.Name = String.Format(rm.GetString("FMT_NameDHWCollection"), Name)
        Pump.Name = String.Format(rm.GetString("FMT_NamePump"), Name)
        Boiler.Name = String.Format(rm.GetString("FMT_NameBoiler"), Name)
        Dim group As TPD.DHWGroup = DHWGroup.TPDObject
        Dim P As TPD.Pump = Pump.Export(plnt, True)
        Dim B As TPD.MultiBoiler = Boiler.Export(plnt, True)

        Dim X As TPD.PlantJunction = plnt.AddJunction
        Dim Y As TPD.PlantJunction = plnt.AddJunction

        B.SetPosition(offset.X, offset.Y)
        P.SetPosition(offset.X + 100, offset.Y)
        group.SetPosition(offset.X + 200, offset.Y)

        X.SetPosition(offset.X + 100, offset.Y + 70)
        Y.SetPosition(offset.X + 140, offset.Y + 70)

        X.SetDirection(CType(1, TPD.tpdDirection))
        Y.SetDirection(CType(1, TPD.tpdDirection))

        ' The pipes run from junction X through boiler, pump and group to junction Y. There is no
        ' direct pipe from the group back to the boiler.
        plnt.AddPipe(X, 1, B, 1)
        plnt.AddPipe(B, 1, P, 1)
        plnt.AddPipe(P, 1, group, 1)
        ' The group-to-Y pipe is kept because the return controller senses it.
        Dim L_PIPE As TPD.Pipe = plnt.AddPipe(group, 1, Y, 1)

        Dim Controller As TPD.PlantController = plnt.AddController()
        Dim DemContr As TPD.PlantController = plnt.AddController()
        Dim ReturnContr As TPD.PlantController = plnt.AddController()
        Dim Control_A As TPD.PlantControlArc
        ' The master controller drives the pump and chains the demand and return controllers, each
        ' of which has its own sensor.
        Control_A = Controller.AddControlArc(P)
        Dim chain_A As TPD.PlantControlArc = Controller.AddChainArc(DemContr)
        Dim chain_D As TPD.PlantControlArc = Controller.AddChainArc(ReturnContr)

        ' The demand controller senses the DHW group, as in the cooling circuit. The return
        ' controller senses the return pipe, with zero band and a setpoint of 10.
        Dim SS_A As TPD.PlantSensorArc = DemContr.AddSensorArcToComponent(group, 1)
        Dim RS_A As TPD.PlantSensorArc = ReturnContr.AddSensorArc(L_PIPE)


        Controller.SetPosition(offset.X + 140, offset.Y + 110)
        Controller.ControlType = CType(3, TPD.tpdControlType)
        DemContr.SetPosition(offset.X + 180, offset.Y + 110)
        DemContr.Band = 0.1
        DemContr.ControlType = CType(0, TPD.tpdControlType)
        DemContr.Gradient = 1
        DemContr.Max = 1
        DemContr.Min = 0
        DemContr.SensorArc1 = SS_A
        DemContr.SensorType = CType(10, TPD.tpdSensorType)
        DemContr.Setpoint = 0.2

        ReturnContr.SetPosition(offset.X + 170, offset.Y + 140)
        ReturnContr.Band = 0
        ReturnContr.ControlType = CType(0, TPD.tpdControlType)
        ReturnContr.Gradient = 1
        ReturnContr.Max = 1
        ReturnContr.Min = 0
        ReturnContr.SensorArc1 = RS_A
        ReturnContr.SensorType = CType(1, TPD.tpdSensorType)
        ReturnContr.Setpoint = 10

        ' All three controllers are attached to every day type, numbered from 1.
        For i = 1 To plnt.GetEnergyCentre.GetCalendar.GetDayTypeCount
            Dim dType As TPD.PlantDayType = plnt.GetEnergyCentre.GetCalendar.GetDayType(i)
            Controller.AddDayType(dType)
            DemContr.AddDayType(dType)
            ReturnContr.AddDayType(dType)
        Next
    End Sub
    ''' <summary>
    ''' Creates clones of circuit and components for saving as template. Components in template will not reference project components.
    ''' </summary>
    Public Overrides Function Clone(ByVal srcs As System.Collections.Generic.Dictionary(Of FuelSource, FuelSource), ByVal renews As System.Collections.Generic.Dictionary(Of Renewable, Renewable), ByVal grps As System.Collections.Generic.Dictionary(Of BaseGroup, BaseGroup)) As BaseCircuit
        Dim NewMe As New dcircBoilerNoTank
        NewMe.BRUKL_HVACMonitoring = Me.BRUKL_HVACMonitoring
        NewMe.Name = Me.Name
        ' grps must map this circuit's group, or the lookup throws. The group comes from the map
        ' rather than being cloned here.
        NewMe.DHWGroup = grps(Me.DHWGroup)
        NewMe.Boiler = Me.Boiler.Clone(Nothing, srcs, Nothing, Nothing)
        NewMe.Pump = Me.Pump.Clone(Nothing, srcs, Nothing, Nothing)
        NewMe.InitComponents()
        ' The clones are already in place, so the pressure recalculation lands on them. The group
        ' assigned above keeps the setter from failing.
        NewMe.CircuitLength = CircuitLength

        Dim regs As BRUKL_DHWCirc = Me.DHWGroup.RegsObject
        ' Only the DHW type is carried into a fresh regulations object, which replaces the one on
        ' the mapped group.
        Dim RegsCopy As New BRUKL_DHWCirc
        RegsCopy.DHWType = New BRUKLDHWType(regs.DHWType.Type)
        NewMe.DHWGroup.RegsObject = RegsCopy
        Return NewMe
    End Function

    Public Overrides Function RetrieveResults(ByVal doc As TPD.TPDDoc) As System.Collections.ObjectModel.Collection(Of ResultContainer)

        Dim Demand As System.Collections.ObjectModel.Collection(Of ResultContainer)
        Dim Boilercoil As System.Collections.ObjectModel.Collection(Of ResultContainer)
        ' Only the first plant room is searched, and components are matched by GUID. One that is
        ' not found keeps its previous TPDObject.
        Dim AHU As TPD.PlantRoom = doc.EnergyCentre.GetPlantRoom(1)

        For i = 1 To AHU.GetComponentCount
            Dim c As TPD.PlantComponent = AHU.GetComponent(i)
            Dim ID As String = GetComponentGUID(c)
            If ID = Boiler.GUID Then
                Boiler.TPDObject = c
            End If
            If ID = Pump.GUID Then
                Pump.TPDObject = c
            End If
            If ID = DHWGroup.GUID Then
                DHWGroup.TPDObject = c
            End If


        Next

        Dim results As New Collection(Of ResultContainer)
        Boilercoil = Boiler.GetResults


        Demand = Boiler.GetDemand

        Dim resCon As ResultContainer
        For Each res In Boilercoil
            ' A new container is built with the DHW consumption category, so the boiler's own
            ' result objects are left untouched.
            resCon = New ResultContainer(res.Obj, ResultCategoryType.BoilerDHWConsumption, res.FuelSource, res.Values)
            results.Add(resCon)
        Next
        'demand contains for each custom boiler profile result container whose obj is 
        'the custom profile and values are the annual consumption met by this profile
        'results add to the list of results for this circuit

        Dim annDHWDemand As Double
        annDHWDemand = 0
        Dim profDemMap As New Dictionary(Of compBoilerProfile, Double)
        For Each res In Demand
            annDHWDemand += res.GetAnnualValue
            ' Add throws if the same profile appears twice in the demand results.
            profDemMap.Add(DirectCast(res.Obj, compBoilerProfile), res.GetAnnualValue)
        Next

        ' recalculate annual consumption values met by each profile and assign to 
        ' custom profile with  entry in map
        Boiler.CustomBoilerProfiles.Clear()

        Dim percent As Double
        Dim bt As tpdxEnums.FuelType
        For Each prof In Boiler.BoilerProfiles

            percent = 0
            If annDHWDemand <> 0 Then
                ' Each profile's share of annual demand is given as a percentage, so demands of
                ' 300 and 100 give 75 and 25. With zero total demand every share is 0. When the
                ' total is not zero, every boiler profile must have a demand entry or the lookup
                ' throws.
                percent = profDemMap(prof) / annDHWDemand * 100
            End If
            bt = prof.FuelSource.Type

            Dim newprof As compBoilerProfile = prof.Copy
            ' Capacity on the copy is set to the percentage share.
            newprof.Capacity = percent
            Boiler.CustomBoilerProfiles.Add(newprof)

        Next

        results.Add(Pump.GetResults)
        results.Add(DHWGroup.GetResults)

        Return results

    End Function
    Public Sub SetGroup(ByVal y As DHWGroup)
        GroupField = y
    End Sub
    ''' <summary>
    ''' Serialises circuit and components also its DHW group
    ''' </summary>
    ''' <param name="node">File object containing circuit representation</param>
    ''' <remarks>DHW group element only contains reference to DHW group.</remarks>
    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        MyBase.Serialise(node)
        node.Serialise("Boiler", BoilerField)
        node.Serialise("Pump", PumpField)


        ' The group is stored as a reference into TheProject.Plantroom.DHWGroups, so on read that
        ' collection must already hold it. The back-reference is restored after reading.
        node.SerialiseIndex(Of DHWGroup)("Group", TheProject.Plantroom.DHWGroups, GroupField, AddressOf SetGroup)
        If node.Type = XmlWrapper.WRType.Read Then
            GroupField.Circuit = Me
        End If

    End Sub

  
End Class

 
