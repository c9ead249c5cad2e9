' Models a heating circuit of one boiler, one pump and one heating group, and carries it into a
' TPD plant room and back. The heating group is shared with the project's plant-room group list,
' and the circuit keeps the group's Circuit link pointing back at itself. Circuit length drives
' the design pressure drops and the pump's peak pressure. Export lays the three parts out as a
' piped loop with a pump controller. Results are later matched to components by GUID, and they
' redistribute boiler profile capacities.
Imports System.Collections.ObjectModel
Imports System.ComponentModel


Public Class hcircOneBoiler
    Inherits BaseCircuit
    ''' <summary>
    ''' Both components exist from construction, so Init can set their group type and the boiler
    ''' setpoint before any group is attached.
    ''' </summary>
    Dim BoilerField As New compBoiler
    Dim PumpField As New compPump


    Private GroupField As HeatGroup = Nothing
    Dim rm As System.Resources.ResourceManager = My.Resources.ResourceManager
    ''' <summary>
    ''' This parameterless form leaves the group unset; Clone creates instances this way and assigns
    ''' the group afterwards.
    ''' </summary>
    Sub New()
        Init()
    End Sub
    ''' <summary>
    ''' The group is stored before Init so that InitComponents can link the group's Circuit back to
    ''' this circuit. The Contains check keeps the group from being listed twice in the plant room.
    ''' </summary>
    Sub New(ByVal heatgrp As HeatGroup)
        Me.HeatGroup = heatgrp
        Init()
        If Not TheProject.Plantroom.HeatGroups.Contains(heatgrp) Then TheProject.Plantroom.HeatGroups.Add(heatgrp)
    End Sub

    Private Sub Init()
        Name = rm.GetString("LBL_NewHeatingCircuit")
        BoilerField.GroupType = tpdxEnums.GroupType.Heating
        PumpField.GroupType = tpdxEnums.GroupType.Heating
        BoilerField.Setpoint = 71
        InitComponents()
    End Sub
    ''' <summary>
    ''' Components holds references to the current boiler and pump. It must be rebuilt whenever
    ''' either property is replaced, as Clone does.
    ''' </summary>
    Overrides Sub InitComponents()
        Components.Clear()
        Components.Add(BoilerField)
        Components.Add(PumpField)
        If Me.HeatGroup IsNot Nothing Then Me.HeatGroup.Circuit = Me
    End Sub
    Public Overrides ReadOnly Property Type() As tpdxEnums.CircuitType
        Get
            Return tpdxEnums.CircuitType.H_OneBoiler
        End Get
    End Property

    ''' <summary>
    ''' Detaches the group in both directions: its Circuit link is cleared and it is dropped from
    ''' the project's group list.
    ''' </summary>
    Public Overrides Sub Clear()
        If GroupField IsNot Nothing Then
            GroupField.Circuit = Nothing
            If TheProject.Plantroom.HeatGroups.Contains(GroupField) Then TheProject.Plantroom.HeatGroups.Remove(GroupField)

        End If
        GroupField = Nothing
    End Sub

    <Browsable(False)> _
    Public Overrides ReadOnly Property GroupTypes() As Integer
        Get
            ' A bit mask of allowed group types; only bit &H1 for heating is set, so the result is
            ' 1.
            Dim ret As Integer = 0

            ' enable Heating:
            ret += &H1

            Return ret
        End Get
    End Property
    <Browsable(False)> _
    Public Overrides Property CircuitLength() As Double
        Get
            Return MyBase.CircuitLength
        End Get
        Set(ByVal value As Double)
            MyBase.CircuitLength = value
            ' HeatGroup must already be set. For example, a length of 100 gives a group drop of 17
            ' + 25 = 42 and a boiler drop of 25, so the pump peak is 67 / 0.712, about 94.1.
            HeatGroup.DesignPressureDrop = 17 + CircuitLength / 4
            Boiler.DesignPressureDrop = 25
            Pump.PeakPressure = (Boiler.DesignPressureDrop + HeatGroup.DesignPressureDrop) / 0.712
        End Set
    End Property


    <OurDisplayName("LBL_CircuitLength"), OurCategory("LBL_Circuit")> _
    Public Property CircuitLengthConv() As String
        Get

            Dim ret As String = ""
            ' The setter parses the text and goes through CircuitLength, so the pressure drops are
            ' recalculated too.
            ret = Converter.GetStringByValue(CircuitLength, TasConv.TasQuantity.ePipeLength, 0, -1)
            Return ret
        End Get
        Set(ByVal value As String)
            Dim tmp As Double
            tmp = Converter.GetValueByString(value, TasConv.TasQuantity.ePipeLength, -1, 0)
            CircuitLength = tmp
        End Set
    End Property

    <OurCategory("LBL_Components"), OurDisplayName("LBL_Boiler")> _
    Public Property Boiler() As compBoiler
        Get
            Return BoilerField
        End Get
        Set(ByVal value As compBoiler)
            BoilerField = value
        End Set
    End Property

    <OurCategory("LBL_Components"), OurDisplayName("LBL_Pump")> _
    Public Property Pump() As compPump
        Get
            Return PumpField
        End Get
        Set(ByVal value As compPump)
            PumpField = value
        End Set
    End Property


    <OurDisplayName("LBL_HeatingGroup"), OurCategory("LBL_Components")> _
    Public Property HeatGroup() As HeatGroup
        Get
            ' Every read restores the back link if the group's Circuit was changed elsewhere. The
            ' setter stores the field only.
            If GroupField IsNot Nothing AndAlso Not GroupField.Circuit Is Me Then
                GroupField.Circuit = Me
            End If
            Return GroupField
        End Get
        Set(ByVal value As HeatGroup)
            GroupField = value
        End Set
    End Property

    Public Overrides Sub Export(ByVal plnt As TPD.PlantRoom, ByVal offset As Drawing.Point)
        ' Exported names come from the circuit name. The group is not exported here, so its
        ' TPDObject must already hold a TPD.HeatingGroup or the cast fails.
        HeatGroup.Name = String.Format(rm.GetString("FMT_NameHeatingCollection"), Name)
        Pump.Name = String.Format(rm.GetString("FMT_NamePump"), Name)
        Boiler.Name = String.Format(rm.GetString("FMT_NameBoiler"), Name)

        Dim pacomp As TPD.HeatingGroup = DirectCast(HeatGroup.TPDObject, TPD.HeatingGroup)
        Dim paP As TPD.Pump = DirectCast(Pump.Export(plnt, True), TPD.Pump)
        Dim pa As TPD.MultiBoiler = DirectCast(Boiler.Export(plnt, True), TPD.MultiBoiler)

        ' Boiler, pump and group sit 100 units apart in a row. The pipes close a loop from boiler
        ' to pump to group and back, each through port 1.
        pa.SetPosition(offset.X, offset.Y)
        paP.SetPosition(offset.X + 100, offset.Y)
        pacomp.SetPosition(offset.X + 200, offset.Y)
        plnt.AddPipe(pa, 1, paP, 1)
        plnt.AddPipe(paP, 1, pacomp, 1)
        plnt.AddPipe(pacomp, 1, pa, 1)


        ' The controller acts on the pump and reads a sensor on port 1 of the heating group.
        Dim pumpController As TPD.PlantController = plnt.AddController
        Dim pcc As TPD.PlantControlArc = pumpController.AddControlArc(paP)
        Dim pasens As TPD.PlantSensorArc = pumpController.AddSensorArcToComponent(pacomp, 1)
        pumpController.SetPosition(offset.X + 180, offset.Y + 110)
        pumpController.Band = 0.1
        pumpController.ControlType = 0
        pumpController.Gradient = 1
        pumpController.Max = 1
        pumpController.Min = 0
        pumpController.SensorArc1 = pasens
        pumpController.SensorType = 10
        pumpController.Setpoint = 0.2
        Dim pdt As TPD.PlantDayType
        ' Calendar day types are numbered from 1, and every one is added, so the controller runs
        ' on all day types.
        For i As Integer = 1 To plnt.GetEnergyCentre().GetCalendar().GetDayTypeCount()
            pdt = plnt.GetEnergyCentre().GetCalendar().GetDayType(i)
            pumpController.AddDayType(pdt)
        Next

    End Sub

    Public Overrides Function Clone(ByVal srcs As Dictionary(Of FuelSource, FuelSource), ByVal renews As Dictionary(Of Renewable, Renewable), ByVal grps As Dictionary(Of BaseGroup, BaseGroup)) As BaseCircuit
        ' CreateInstance keeps the runtime type. grps must map this group, or the lookup throws.
        Dim tmp As hcircOneBoiler = CType(Activator.CreateInstance(Me.GetType), hcircOneBoiler)
        tmp.BRUKL_HVACMonitoring = BRUKL_HVACMonitoring
        tmp.Name = Name
        tmp.Locked = Locked
        tmp.HeatGroup = grps(Me.HeatGroup)
        tmp.Boiler = DirectCast(Boiler.Clone(Nothing, srcs, Nothing, Nothing), compBoiler)
        tmp.Pump = DirectCast(Pump.Clone(Nothing, srcs, Nothing, Nothing), compPump)
        ' InitComponents runs after the copies are assigned, so Components holds them.
        ' CircuitLength is set afterwards, so its setter writes to the cloned group and
        ' components.
        tmp.InitComponents()
        tmp.CircuitLength = CircuitLength
        ' The new regulations object copies only the heat source type and heating type, and it
        ' replaces the mapped group's own object.
        Dim rh As BRUKL_HeatCirc = DirectCast(Me.HeatGroup.RegsObject, BRUKL_HeatCirc)
        Dim rh_copy As New BRUKL_HeatCirc
        rh_copy.HeatSource = New BRUKLHeatSource(rh.HeatSource.Type)
        rh_copy.HeatingType = New BRUKLHeatingType(rh.HeatingType.Type)
        tmp.HeatGroup.RegsObject = rh_copy
        Return tmp
    End Function
    Public Overrides Function RetrieveResults(ByVal doc As TPD.TPDDoc) As Collections.ObjectModel.Collection(Of ResultContainer)

        ' Only the first plant room is scanned. Each component whose GUID matches the boiler, pump
        ' or group is reattached as that part's TPDObject.
        Dim plnt As TPD.PlantRoom = doc.EnergyCentre.GetPlantRoom(1)

        For ix As Integer = 1 To plnt.GetComponentCount()
            Dim pc As TPD.PlantComponent = plnt.GetComponent(ix)
            Dim GUID As String = GetComponentGUID(pc)
            If GUID = Boiler.GUID Then
                Boiler.TPDObject = pc
            End If
            If GUID = Pump.GUID Then
                Pump.TPDObject = pc
            End If
            If GUID = HeatGroup.GUID Then
                HeatGroup.TPDObject = pc
            End If


        Next


        Dim ret As New Collections.ObjectModel.Collection(Of ResultContainer)

        Dim res As Collections.ObjectModel.Collection(Of ResultContainer) = Boiler.GetResults
        Dim resbf As Collections.ObjectModel.Collection(Of ResultContainer) = Boiler.GetDemand

        Dim res1 As ResultContainer

        For Each r1 As ResultContainer In res
            ' Boiler results are rewrapped under the heating-consumption category, keeping their
            ' object, fuel source and values.
            res1 = New ResultContainer(r1.Obj, ResultCategoryType.BoilerHeatingConsumption, r1.FuelSource, r1.Values) ' use in the results
            ret.Add(res1)
        Next

        Dim total As Double = 0
        Dim dict As New Dictionary(Of compBoilerProfile, Double)
        For Each rbf As ResultContainer In resbf
            total += rbf.GetAnnualValue()
            ' Annual demand is kept per profile. A profile appearing twice would make Add throw.
            dict.Add(rbf.Obj, rbf.GetAnnualValue())
            ret.Add(rbf)
        Next


        ' Custom profiles are rebuilt as copies whose Capacity is each profile's percentage share
        ' of total demand. For example, demands of 300 and 100 give 75 and 25. A zero total
        ' converts to False, leaving every share at 0.
        Boiler.CustomBoilerProfiles.Clear()
        For Each p As compBoilerProfile In Boiler.BoilerProfiles
            Dim perc As Double = 0
            If total Then perc = dict(p) / total * 100
            Dim tmpFS As FuelType = p.FuelSource.Type
            Dim cbhp As compBoilerProfile = p.Copy()
            cbhp.Capacity = perc
            Boiler.CustomBoilerProfiles.Add(cbhp)
        Next
        ' Pump and group results are appended after all the boiler entries.
        ret.Add(Pump.GetResults())
        ret.Add(HeatGroup.GetResults())

        Return ret
    End Function
    ''' <summary>
    ''' Serialise uses this as the callback that resolves the group index on read. It sets only the
    ''' field.
    ''' </summary>
    Public Sub SetGroup(ByVal y As HeatGroup)
        GroupField = y

    End Sub


    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        MyBase.Serialise(node)


        node.Serialise(Of compBoiler)("Boiler", BoilerField)
        node.Serialise(Of compPump)("Pump", PumpField)
        ' The group is stored as an index into the project's group list. On read it is resolved
        ' through SetGroup, so the group must exist before the back link is set below.
        node.SerialiseIndex(Of HeatGroup)("Group", TheProject.Plantroom.HeatGroups, GroupField, AddressOf SetGroup)

        If node.Type = XmlWrapper.WRType.Read Then
            GroupField.Circuit = Me
        End If
    End Sub
End Class
