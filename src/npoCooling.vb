' Models a cooling plant circuit serving one CoolGroup, made of a water-source chiller, a chiller
' pump, a cooling tower and a tower pump, and writes it into a TPD plant room. The constructors
' and Init create the four components and register them in Components. The group-taking
' constructor also links the group back to the circuit and adds it to the project's CoolGroups
' list, which Serialise later indexes into. Setting CircuitLength recalculates pressure figures on
' the group, chiller and chiller pump. Export lays out, pipes and controls the components, and
' RetrieveResults later rebinds them to a simulated document by GUID and gathers their results.
Imports TPD
Imports TBD
Imports TasConv
Imports System.Resources
Imports System.ComponentModel

Public Class npoCooling
    Inherits BaseCircuit

    Private ChillerField As New compWSChiller
    Private ChillerPumpField As New compPump
    Private CoolingTowerField As New compCoolingTower
    Private TowerPumpField As New compPump
    ''' <summary>
    ''' Stays Nothing until a group is given. Export, RetrieveResults and Clone dereference it
    ''' directly, so a group must be set before they run.
    ''' </summary>
    Private GroupField As CoolGroup = Nothing
    ''' <summary>
    ''' The default of -1 matches no case in Export, so an untyped circuit keeps the exported
    ''' defaults.
    ''' </summary>
    Private SystemTypeField As Integer = -1
    Private rm As ResourceManager = My.Resources.ResourceManager

    Sub New()
        Init()
        Return
    End Sub

    Sub New(ByVal coolgrp As CoolGroup, ByVal type As Integer)
        ' Chains to the group constructor, so the group is registered before SystemType is stored.
        MyClass.New(coolgrp)
        SystemTypeField = type
    End Sub

    Sub New(ByVal coolgrp As CoolGroup)
        Init()
        coolgrp.Circuit = Me
        CoolGroup = coolgrp
        If Not TheProject.Plantroom.CoolGroups.Contains(coolgrp) Then TheProject.Plantroom.CoolGroups.Add(coolgrp)
        Return
    End Sub

    Private Sub Init()
        ' Takes the default name from resources and marks all four components as Cooling before
        ' filling Components.
        Name = rm.GetString("LBL_NewCoolingCircuit")
        ChillerField.GroupType = tpdxEnums.GroupType.Cooling
        ChillerPumpField.GroupType = tpdxEnums.GroupType.Cooling
        CoolingTowerField.GroupType = tpdxEnums.GroupType.Cooling
        TowerPumpField.GroupType = tpdxEnums.GroupType.Cooling
        InitComponents()
        Return
    End Sub

    Public Sub SetFlatEfficiencyProfile(ByVal X As Double, ByVal Y As Double)
        ' Replaces the whole profile with a single COP point. For example, (1, 3) leaves the
        ' profile holding only that one point.
        Chiller.EfficiencyProfile.Clear()
        Dim cpt As New COPPoint
        cpt.X = X
        cpt.Y = Y
        Chiller.EfficiencyProfile.Add(cpt)
        Return
    End Sub

    Public Overrides Sub InitComponents()
        ' Rebuilds the list from the current fields, so it must run again whenever a component
        ' field is replaced, as Clone does; otherwise the list keeps references to the old
        ' objects. It also restores the group back-link.
        Components.Clear()
        Components.Add(ChillerField)
        Components.Add(ChillerPumpField)
        Components.Add(CoolingTowerField)
        Components.Add(TowerPumpField)
        If CoolGroup IsNot Nothing Then
            CoolGroup.Circuit = Me
        End If
        Return
    End Sub

    Public Overrides ReadOnly Property Type() As tpdxEnums.CircuitType
        Get
            Return tpdxEnums.CircuitType.C_NPOWSChiller
        End Get
    End Property

    Public Overrides Sub Clear()
        ' Unlinks the group in both directions and drops it from the project list. The components
        ' are left in place.
        If GroupField IsNot Nothing Then
            GroupField.Circuit = Nothing
            If TheProject.Plantroom.CoolGroups.Contains(GroupField) Then TheProject.Plantroom.CoolGroups.Remove(GroupField)
        End If
        GroupField = Nothing
        Return
    End Sub

    <Browsable(False)> _
    Public Overrides ReadOnly Property GroupTypes() As Integer
        Get
            Dim g As Integer = 0
            ' Always returns 2 for this circuit.
            g += 2
            Return g
        End Get
    End Property

    <Browsable(False)> _
    Public Overrides Property CircuitLength() As Double
        Get
            Return MyBase.CircuitLength
        End Get
        Set(ByVal value As Double)
            MyBase.CircuitLength = value
            ' The recalculation runs only when a group exists. For example, a length of 100 gives
            ' a group drop of 17 + 100/4 = 42, a fixed chiller right-side drop of 25, and a pump
            ' peak of (25 + 42) / 0.712 ≈ 94.1.
            If CoolGroup IsNot Nothing Then
                CoolGroup.DesignPressureDrop = 17 + CircuitLength / 4
                Chiller.DesignPressureDropRight = 25
                ChillerPump.PeakPressure = (Chiller.DesignPressureDropRight + CoolGroup.DesignPressureDrop) / 0.712
            End If
            Return
        End Set
    End Property

    <OurDisplayName("LBL_CircuitLength")> _
    <OurCategory("LBL_Circuit")> _
    Public Property CircuitLengthConv() As String
        Get
            Dim tmpLen As String = ""
            ' Formats the length in the user's units through Converter. The setter parses the text
            ' back and assigns through CircuitLength, so the pressure recalculation still runs.
            tmpLen = Converter.GetStringByValue(CircuitLength, TasConv.TasQuantity.ePipeLength, 0, -1)
            Return tmpLen
        End Get
        Set(ByVal value As String)
            Dim tmpLen As Double = Converter.GetValueByString(value, TasConv.TasQuantity.ePipeLength, -1, 0)
            CircuitLength = tmpLen
            Return
        End Set
    End Property

    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_Chiller")> _
    Public Property Chiller() As compWSChiller
        Get
            Return ChillerField
        End Get
        Set(ByVal value As compWSChiller)
            ChillerField = value
        End Set
    End Property

    Public Property ChillerPump() As compPump
        Get
            Return ChillerPumpField
        End Get
        Set(ByVal value As compPump)
            ChillerPumpField = value
        End Set
    End Property

    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_CoolingTower")> _
    Public Property CoolingTower() As compCoolingTower
        Get
            Return CoolingTowerField
        End Get
        Set(ByVal value As compCoolingTower)
            CoolingTowerField = value
        End Set
    End Property

    Public Property TowerPump() As compPump
        Get
            Return TowerPumpField
        End Get
        Set(ByVal value As compPump)
            TowerPumpField = value
        End Set
    End Property

    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_CoolingGroup")> _
    Public Property CoolGroup() As CoolGroup
        Get
            Return GroupField
        End Get
        Set(ByVal value As CoolGroup)
            GroupField = value
        End Set
    End Property

    Public Property SystemType() As Integer
        Get
            Return SystemTypeField
        End Get
        Set(ByVal value As Integer)
            SystemTypeField = value
        End Set
    End Property

    Public Overrides Sub Export(ByVal plnt As TPD.PlantRoom, ByVal offset As Point)
        ' Every name is built from the circuit's Name through a resource format string, and all
        ' are assigned before any component is exported.
        CoolGroup.Name = String.Format(rm.GetString("FMT_NameCoolingCollection"), Me.Name)
        ChillerPump.Name = String.Format(rm.GetString("FMT_NameChillerPump"), Me.Name)
        Chiller.Name = String.Format(rm.GetString("FMT_NameChiller"), Me.Name)
        CoolingTower.Name = String.Format(rm.GetString("FMT_NameCoolingTower"), Me.Name)
        TowerPump.Name = String.Format(rm.GetString("FMT_NameCoolingTowerPump"), Me.Name)

        ' The group is not exported here; its existing TPDObject is reused, so that object must
        ' already be a TPD.CoolingGroup.
        Dim grp1 As TPD.CoolingGroup = CType(CoolGroup.TPDObject, TPD.CoolingGroup)
        Dim chlrpmp As TPD.Pump = CType(ChillerPump.Export(plnt, True), TPD.Pump)
        Dim chlr1 As TPD.WaterSourceChiller = CType(Chiller.Export(plnt, True), TPD.WaterSourceChiller)

        Dim ctpump As TPD.Pump = CType(TowerPump.Export(plnt, True), TPD.Pump)
        Dim cltwr As TPD.CoolingTower = CType(CoolingTower.Export(plnt, True), TPD.CoolingTower)

        ' Only codes 7 and 8 override the exported values; codes 1 to 6 and any other value keep
        ' the defaults.
        Select Case SystemType
            Case 1, 2, 3, 4, 5, 6
            Case 7, 8
                CType(chlr1.Setpoint, TPD.IProfileData).Value = Temperature_CfromF(44.0)
                chlr1.DesignDeltaT1 = DeltaT_CfromF(10.0)
                chlr1.DesignDeltaT2 = DeltaT_CfromF(12.0)
                CType(chlr1.Duty, TPD.ISizedVariable).SizeFraction = 1.15
                'VAV mods
                Dim varSP As TPD.ProfileDataModifierTable = CType(chlr1.Setpoint, TPD.IProfileData).AddModifierTable() 'add setpoint varying modifier
                varSP.Multiplier = TPD.tpdProfileDataModifierMultiplier.PDMMUL_BY_ARRAY_VALUE
                varSP.Clear()
                varSP.SetVariable(1, TPD.tpdProfileDataVariableType.PDVAR_AMBIENT_DRY_BULB)
                varSP.AddPoint(Temperature_CfromF(60.0), Temperature_CfromF(54.0))
                varSP.AddPoint(Temperature_CfromF(80.0), Temperature_CfromF(44.0))
                grp1.DesignDeltaT = DeltaT_CfromF(12.0)
                grp1.MaximumReturnTemp = 100.0
                chlr1.DesignPressureDrop2 = 100.0
                grp1.DesignPressureDrop = 248.7
                chlrpmp.Pressure = 500.0
                chlr1.DesignPressureDrop1 = 100.0
                cltwr.DesignPressureDrop = 201.1
                ctpump.Pressure = 500.0
                ' Clears the existing modifiers first, so the line curve (parameters 0 and 1000,
                ' driven by day type) is the only modifier on the tower's maximum air flow.
                CType(cltwr.MaxAirFlowRate, TPD.IProfileData).ClearModifiers()
                Dim varFR As TPD.ProfileDataModifierCurve = CType(cltwr.MaxAirFlowRate, TPD.IProfileData).AddModifierCurve
                varFR.Multiplier = TPD.tpdProfileDataModifierMultiplier.PDMMUL_BY_ARRAY_VALUE
                varFR.CurveType = TPD.tpdProfileDataCurveType.PDCURVE_LINE
                varFR.SetParameter(1, 0)
                varFR.SetParameter(2, 1000)
                varFR.SetVariable(1, TPD.tpdProfileDataVariableType.PDVAR_DAY_TYPE)

        End Select

        ' Lays the components in a row at 100-unit steps: tower at the offset, tower pump +100,
        ' chiller +200, chiller pump +300, group +400. The controller sits at +380, +110, which
        ' stays inside Size.
        cltwr.SetPosition(offset.X, offset.Y)
        ctpump.SetPosition(offset.X + 100, offset.Y)
        chlr1.SetPosition(offset.X + 200, offset.Y)
        chlrpmp.SetPosition(offset.X + 300, offset.Y)
        grp1.SetPosition(offset.X + 400, offset.Y)

        'pipes
        plnt.AddPipe(CType(chlr1, TPD.PlantComponent), 1, CType(cltwr, TPD.PlantComponent), 1)
        plnt.AddPipe(CType(cltwr, TPD.PlantComponent), 1, CType(ctpump, TPD.PlantComponent), 1)
        plnt.AddPipe(CType(ctpump, TPD.PlantComponent), 1, CType(chlr1, TPD.PlantComponent), 1)

        plnt.AddPipe(CType(chlr1, TPD.PlantComponent), 2, CType(chlrpmp, TPD.PlantComponent), 1)
        plnt.AddPipe(CType(chlrpmp, TPD.PlantComponent), 1, CType(grp1, TPD.PlantComponent), 1)
        plnt.AddPipe(CType(grp1, TPD.PlantComponent), 1, CType(chlr1, TPD.PlantComponent), 2)

        Dim clr1, cltr As TPD.PlantControlArc
        Dim cntrl As TPD.PlantSensorArc
        Dim newcont As TPD.PlantController
        ' A single controller drives both pumps from a sensor on group port 1. It uses static
        ' control over a 0 to 1 range, with setpoint 0.2 and band 0.1.
        newcont = plnt.AddController()
        clr1 = newcont.AddControlArc(CType(chlrpmp, TPD.PlantComponent))
        cltr = newcont.AddControlArc(CType(ctpump, TPD.PlantComponent))

        cntrl = newcont.AddSensorArcToComponent(CType(grp1, TPD.PlantComponent), 1)
        newcont.SetPosition(offset.X + 380, offset.Y + 110)
        newcont.Band = 0.1
        newcont.ControlType = TPD.tpdControlType.CTYPE_STATIC
        newcont.Gradient = 1.0#
        newcont.Max = 1.0#
        newcont.Min = 0.0#
        newcont.SensorArc1 = cntrl
        newcont.SensorType = TPD.tpdSensorType.SENSOR_CONTROL
        newcont.Setpoint = 0.2
        ' Calendar day types are indexed from 1, and every one of them is attached to the
        ' controller.
        For i As Integer = 1 To plnt.GetEnergyCentre().GetCalendar().GetDayTypeCount()
            Dim dt As TPD.PlantDayType = plnt.GetEnergyCentre().GetCalendar().GetDayType(i)
            newcont.AddDayType(dt)
        Next

        Return
    End Sub

    Public Overrides Function Clone(ByVal srcs As Dictionary(Of FuelSource, FuelSource), ByVal renews As Dictionary(Of Renewable, Renewable), ByVal grps As Dictionary(Of BaseGroup, BaseGroup)) As BaseCircuit
        ' Create a new object, copy data to be cloned from the current instance to the new instance, and return the new instance
        Dim new_ref As npoCooling = New npoCooling
        new_ref.BRUKL_HVACMonitoring = Me.BRUKL_HVACMonitoring
        new_ref.Name = Me.Name
        new_ref.SystemType = Me.SystemType
        new_ref.Locked = Me.Locked
        new_ref.CoolGroup = CType(grps(Me.CoolGroup), CoolGroup)
        new_ref.ChillerField = CType(Me.Chiller.Clone(Nothing, srcs, Nothing, Nothing), compWSChiller)
        new_ref.ChillerPumpField = CType(Me.ChillerPump.Clone(Nothing, srcs, Nothing, Nothing), compPump)
        new_ref.CoolingTowerField = CType(Me.CoolingTower.Clone(Nothing, srcs, Nothing, Nothing), compCoolingTower)
        new_ref.TowerPumpField = CType(Me.TowerPump.Clone(Nothing, srcs, Nothing, Nothing), compPump)

        ' Runs after the group and components are replaced, so the setter recalculates pressures
        ' on the cloned objects.
        new_ref.CircuitLength = Me.CircuitLength
        ' Components still holds the defaults that Init created, so it is rebuilt from the cloned
        ' fields.
        new_ref.InitComponents()

        Dim cpgrp As BRUKL_CoolCirc
        ' Builds a fresh regulation object instead of sharing one, copying only the cooling type.
        ' The existing RegsObject must be a BRUKL_CoolCirc.
        cpgrp = CType(Me.CoolGroup.RegsObject, BRUKL_CoolCirc)
        Dim ncpgrp As New BRUKL_CoolCirc
        ncpgrp.CoolingType = New BRUKLCoolingType(cpgrp.CoolingType.Type)
        new_ref.CoolGroup.RegsObject = ncpgrp

        Return new_ref
    End Function

    Public Overrides Function RetrieveResults(ByVal doc As TPD.TPDDoc) As System.Collections.ObjectModel.Collection(Of ResultContainer)
        ' Scans only the first plant room. A GUID match rebinds TPDObject to this document, and
        ' any component with no match keeps its previous TPDObject.
        Dim plnt As TPD.PlantRoom = CType(doc.EnergyCentre.GetPlantRoom(1), TPD.PlantRoom)
        For c As Integer = 1 To plnt.GetComponentCount
            Dim pc As PlantComponent = plnt.GetComponent(c)
            Dim guid As String = GetComponentGUID(pc)
            If guid = Chiller.GUID Then Chiller.TPDObject = pc
            If guid = ChillerPump.GUID Then ChillerPump.TPDObject = pc
            If guid = CoolGroup.GUID Then CoolGroup.TPDObject = pc
            If guid = CoolingTower.GUID Then CoolingTower.TPDObject = pc
            If guid = TowerPump.GUID Then TowerPump.TPDObject = pc
        Next

        Dim resCont As New System.Collections.ObjectModel.Collection(Of ResultContainer)
        ' Chiller results are retagged as cooling consumption and chiller demand is appended
        ' unchanged. One container then follows for each of the chiller pump, group, tower and
        ' tower pump, in that order.
        Dim res As System.Collections.ObjectModel.Collection(Of ResultContainer) = CType(Chiller.GetResults, System.Collections.ObjectModel.Collection(Of ResultContainer))
        For Each rc As ResultContainer In res
            rc.Type = ResultCategoryType.ChillerCoolingConsumption
            resCont.Add(rc)
        Next
        Dim dds As System.Collections.ObjectModel.Collection(Of ResultContainer) = CType(Chiller.GetDemand(), System.Collections.ObjectModel.Collection(Of ResultContainer))
        For Each rc As ResultContainer In dds
            resCont.Add(rc)
        Next
        resCont.Add(CType(ChillerPump.GetResults, ResultContainer))
        resCont.Add(CType(CoolGroup.GetResults, ResultContainer))
        resCont.Add(CType(CoolingTower.GetResults, ResultContainer))
        resCont.Add(CType(TowerPump.GetResults, ResultContainer))
        Return resCont
    End Function

    <Browsable(False)> _
    Public Overrides ReadOnly Property Size() As Point
        Get
            ' Fixed footprint that contains the layout Export draws.
            Return New Point(500, 170)
        End Get
    End Property

    ''' <summary>
    ''' Setter callback that SerialiseIndex uses to restore the group when reading.
    ''' </summary>
    Public Sub SetGroup(ByVal y As CoolGroup)
        GroupField = y
        Return
    End Sub

    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        MyBase.Serialise(node)
        node.Serialise("Chiller", ChillerField)
        node.Serialise("ChillerPump", ChillerPumpField)
        node.Serialise("CoolingTower", CoolingTowerField)
        node.Serialise("TowerPump", TowerPumpField)
        ' Stores the group as an index into the project's CoolGroups, so the group must be in that
        ' list; the group constructor ensures this.
        node.SerialiseIndex(Of CoolGroup)("Group", TheProject.Plantroom.CoolGroups, GroupField, AddressOf SetGroup)
        node.Serialise("SystemType", SystemTypeField)
        ' The back-link is not stored, so it is rebuilt after reading.
        If node.Type = XmlWrapper.WRType.Read Then
            GroupField.Circuit = Me
        End If
        Return
    End Sub

End Class
