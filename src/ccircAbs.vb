' Models a cooling circuit built around an absorption chiller, with a backup chiller and a pump,
' serving one cooling group. The circuit length setter derives the group's design pressure drop
' and the pump's peak pressure, so CoolGroup, Chiller and Pump must be in place before it runs.
' Export creates the TPD chillers and pump, places them relative to an offset and pipes them with
' the already exported cooling group into one closed loop. Clone and Serialise keep the link to
' the cooling group, through a map of cloned groups or an index into the project's plantroom
' cooling groups.
Imports System.ComponentModel
Imports TPDx.tpdxEnums

Public Class ccircAbs
    Inherits BaseCircuit
    Private ChillerField As New compAbsChiller()
    Private BackupChillerField As New compChiller()
    Private PumpField As New compPump()
    Private CoolGroupField As CoolGroup = Nothing
    Dim rm As System.Resources.ResourceManager = My.Resources.ResourceManager
    Public Sub New()
        Name = rm.GetString("LBL_NewCoolCircuit")
    End Sub
    Overrides ReadOnly Property Type() As CircuitType
        Get
            Return CircuitType.C_Abs
        End Get
    End Property
    Overrides ReadOnly Property Components() As System.Collections.ObjectModel.Collection(Of compBase)
        Get
            ' A circuit nested under a parent reports the parent's component list, so both share
            ' one collection.
            If Not Parent Is Nothing Then Return Parent.Components
            Return MyBase.Components
        End Get
    End Property
    Public Overrides Sub Clear()
        ' A nested circuit hands clearing to its parent. A standalone circuit unlinks its cooling
        ' group from itself and removes the group from the project's plantroom list.
        If Not Parent Is Nothing Then
            Parent.Clear()
        Else
            If Not CoolGroup Is Nothing Then
                CoolGroup.Circuit = Nothing
                If TheProject.Plantroom.CoolGroups.Contains(CoolGroup) Then
                    TheProject.Plantroom.CoolGroups.Remove(CoolGroup)
                End If
            End If
            CoolGroup = Nothing
        End If
    End Sub
    <Browsable(False)> _
    Overrides ReadOnly Property GroupTypes() As Integer
        Get
            Dim x As Integer = 0
            x += 2
            Return x
        End Get
    End Property
    Overrides Property CircuitLength() As Double
        Get
            Return MyBase.CircuitLength
        End Get
        Set(ByVal value As Double)
            MyBase.CircuitLength = value
            ' The drop is a base of 17 plus a quarter of the length. For a length of 100 this
            ' gives 42, and with the chiller's fixed 25 the pump peak is (42 + 25) / 0.712, about
            ' 94.1.
            CoolGroup.DesignPressureDrop = 17 + CircuitLength / 4
            Chiller.RightPort.PressureDrop = 25
            Pump.PeakPressure = (CoolGroup.DesignPressureDrop + Chiller.RightPort.PressureDrop) / 0.712
        End Set
    End Property
    <OurCategoryAttribute("LBL_Circuit")> _
    <OurDisplayNameAttribute("LBL_ChillerCircuitLength")> _
    Public Property CircuitLengthConv() As String
        Get
            Dim str As String = ""
            ' Shows the length in the converter's length units with no decimal places. The setter
            ' parses the text back and goes through CircuitLength, so the pressures are
            ' recomputed.
            str = Converter.GetStringByValue(CircuitLength, TasConv.UnitTypes.l, 0)
            Return str
        End Get
        Set(ByVal value As String)
            Dim Val As Double = Converter.GetValueByString(value, TasConv.UnitTypes.l)
            CircuitLength = Val
        End Set
    End Property
    <OurDisplayNameAttribute("LBL_AbsorptionChiller")> _
    <OurCategoryAttribute("LBL_Components")> _
    Public Property Chiller() As compAbsChiller
        Get
            Return ChillerField
        End Get
        Set(ByVal value As compAbsChiller)
            ChillerField = value
        End Set
    End Property
    <OurCategoryAttribute("LBL_Components")> _
    <OurDisplayNameAttribute("LBL_BackupChiller")> _
    Public Property BackupChiller() As compChiller
        Get
            Return BackupChillerField
        End Get
        Set(ByVal value As compChiller)
            BackupChillerField = value
        End Set
    End Property
    <OurDisplayNameAttribute("LBL_Pump")> _
    <OurCategoryAttribute("LBL_Components")> _
    Public Property Pump() As compPump
        Get
            Return PumpField
        End Get
        Set(ByVal value As compPump)
            PumpField = value
        End Set
    End Property
    <OurDisplayNameAttribute("LBL_CoolingGroup")> _
    <OurCategoryAttribute("LBL_Components")> _
    Public Property CoolGroup() As CoolGroup
        Get
            Return CoolGroupField
        End Get
        Set(ByVal value As CoolGroup)
            CoolGroupField = value
        End Set
    End Property
    Public Overrides Sub Export(ByVal plnt As TPD.PlantRoom, ByVal offset As System.Drawing.Point)
        Dim ac As TPD.AbsorptionChiller = CType(Chiller.Export(plnt, True), TPD.AbsorptionChiller)
        Dim bc As TPD.MultiChiller = CType(BackupChiller.Export(plnt, True), TPD.MultiChiller)
        ' Both chillers have their duty sizing method set to flow.
        CType(CType(ac, TPD.IAbsorptionChiller).Duty, TPD.ISizedVariable).Method = TPD.tpdSizeMethod.tpdSM_Flow
        CType(CType(bc, TPD.IMultiChiller).Duty, TPD.ISizedVariable).Method = TPD.tpdSizeMethod.tpdSM_Flow

        ' The cooling group is not exported here, so its TPDObject must already hold a TPD
        ' CoolingGroup.
        Dim cg As TPD.CoolingGroup = CType(CoolGroup.TPDObject, TPD.CoolingGroup)
        Dim sp As TPD.Pump = CType(Pump.Export(plnt, True), TPD.Pump)

        ac.SetPosition(offset.X + 130, offset.Y + 310)
        bc.SetPosition(offset.X + 230, offset.Y + 310)
        sp.SetPosition(offset.X + 90, offset.Y + 370)
        cg.SetPosition(offset.X + 30, offset.Y + 460)
        ac.SetDirection(TPD.tpdDirection.tpdDirUp)
        bc.SetDirection(TPD.tpdDirection.tpdDirUp)
        cg.SetDirection(TPD.tpdDirection.tpdDirUp)
        ' The pipes form one loop: pump, absorption chiller port 2, backup chiller, cooling group,
        ' and back to the pump.
        plnt.AddPipe(sp, 1, ac, 2)
        plnt.AddPipe(ac, 2, bc, 1)
        plnt.AddPipe(bc, 1, cg, 1)
        plnt.AddPipe(cg, 1, sp, 1)
    End Sub
    Public Overrides Function Clone(ByVal srcs As Dictionary(Of FuelSource, FuelSource), ByVal renews As Dictionary(Of Renewable, Renewable), ByVal grps As Dictionary(Of BaseGroup, BaseGroup)) As BaseCircuit
        Dim retval As New ccircAbs
        retval.BRUKL_HVACMonitoring = BRUKL_HVACMonitoring
        retval.Name = Name
        ' grps maps each original group to its copy. A missing entry makes Dictionary.Item throw
        ' KeyNotFoundException.
        retval.CoolGroup = CType(grps.Item(CoolGroup), CoolGroup)
        retval.Chiller = Chiller.Clone(Nothing, srcs, Nothing, Nothing)
        retval.BackupChiller = BackupChiller.Clone(Nothing, srcs, Nothing, Nothing)
        retval.Pump = Pump.Clone(Nothing, srcs, Nothing, Nothing)
        ' This is set after the group and components are assigned, because the setter writes
        ' pressure values into them.
        retval.CircuitLength = CircuitLength
        ' The copied group gets a new BRUKL_CoolCirc that carries only the cooling type, so the
        ' clone does not share regulation data with the original.
        Dim ch As BRUKL_CoolCirc = CType(CoolGroup.RegsObject, BRUKL_CoolCirc)
        Dim newch As New BRUKL_CoolCirc
        newch.CoolingType = New BRUKLCoolingType(ch.CoolingType.Type)
        retval.CoolGroup.RegsObject = newch
        Return retval
    End Function
    ''' <summary>
    ''' Used as the callback for SerialiseIndex, which passes in the group found at the stored
    ''' index.
    ''' </summary>
    Public Sub SetCoolGroup(ByVal y As CoolGroup)
        CoolGroupField = y
    End Sub
    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        MyBase.Serialise(node)
        node.Serialise("Chiller", ChillerField)
        node.Serialise("BackupChiller", BackupChillerField)
        node.Serialise("Pump", PumpField)
        ' The group is stored as its position in the plantroom's CoolGroups, so that list must be
        ' loaded before this circuit. On read, the group's Circuit is pointed back at this
        ' circuit.
        node.SerialiseIndex("CoolGroup", TheProject.Plantroom.CoolGroups, CoolGroupField, AddressOf SetCoolGroup)
        If node.Type = XmlWrapper.WRType.Read Then CoolGroupField.Circuit = Me
    End Sub
End Class
