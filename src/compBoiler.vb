' Models a group of boilers: compBoiler holds group-wide settings such as setpoint, minimum
' temperature, design delta T, pressure drop, duty and control strategy, plus an ordered
' collection of compBoilerProfile items, each with a capacity share, fuel source and efficiency
' curve. Export writes the group onto a TPD.MultiBoiler, normalising the profile capacities to
' percentages and writing per-boiler fuel, efficiency tables and sequencing. It then keeps that
' object so GetResults and GetDemand can read hourly series from it afterwards. Clone and
' Serialise rebuild groups with remapped fuel sources and design conditions and restore each
' profile's Parent link, while BoilerEditor edits the profile collection in a modal form.
Imports System.ComponentModel
Imports System.Drawing.Design

Public Class compBoiler
    Inherits compBase

    Private SupplyTempResetField As Boolean = False

    Private SetpointField As Double = 0
    ''' <summary>
    ''' Holds either a duty value or -1 for a sized duty; Duty, Clone, Export and Serialise all read
    ''' this raw field rather than the string property.
    ''' </summary>
    Private DutyField As Double = 0
    Private PressureDropField As Double = 0
    Private DesignDeltaTField As Double = 0
    Private ControlStrategyField As Integer = 0
    ''' <summary>
    ''' Ordered profiles; a profile's position sets its boiler number in Export and its result index
    ''' in GetResults and GetDemand, so reordering changes both.
    ''' </summary>
    Private ProfileField As New System.Collections.ObjectModel.Collection(Of TPDx.compBoilerProfile)
    ''' <summary>
    ''' Only Serialise uses this second collection in this class, saving it and restoring its items'
    ''' Parent on read.
    ''' </summary>
    Private CustomProfileField As New System.Collections.ObjectModel.Collection(Of TPDx.compBoilerProfile)
    Private MinTempField As Double = 0
    ''' <summary>
    ''' Assigned by the property, by SetDesignCondition during a Serialise read, or by Clone's
    ''' dictionary lookup; Export links it only when the duty is sized.
    ''' </summary>
    Private DesignConditionField As DesignCondition = Nothing
    Private rm As System.Resources.ResourceManager = My.Resources.ResourceManager

    <Browsable(False)> Public Property DesignCondition As DesignCondition
        Get
            Return DesignConditionField
        End Get
        Set(ByVal value As DesignCondition)
            DesignConditionField = value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        Name = rm.GetString("LBL_BoilerGroup")
        Init()
    End Sub

    Protected Overrides Sub Init()
        SupplyTempResetField = False
        ' Setpoint is set while MinTemp is still 0, so 60 is kept; the later MinTemp of 50 is
        ' below 60 and leaves it alone.
        Setpoint = 60
        ' -1: the duty is sized.
        DutyField = -1
        PressureDropField = 25
        DesignDeltaT = 11
        ControlStrategy = TPDx.tpdxEnums.BoilerControlStrategy.Parallel
        MinTemp = 50
        ' Every new boiler starts with one default profile that points back to this group.
        ProfileField.Add(New compBoilerProfile(Me))
    End Sub

    <Browsable(False)> Public Property MinTemp As Double
        Get
            Return MinTempField
        End Get
        Set(ByVal value As Double)
            ' Raises Setpoint before storing the new minimum, e.g. setpoint 55 with a new MinTemp
            ' of 65 gives setpoint 65; lowering MinTemp never lowers Setpoint.
            If Setpoint < value Then Setpoint = value
            MinTempField = value
        End Set
    End Property

    <Browsable(False)> Public Overrides ReadOnly Property ComponentType As tpdxEnums.ComponentType
        Get
            Return tpdxEnums.ComponentType.Boiler
        End Get
    End Property

    <Browsable(False)> Public Property ControlStrategy As tpdxEnums.BoilerControlStrategy
        Get
            Return ControlStrategyField
        End Get
        Set(ByVal value As tpdxEnums.BoilerControlStrategy)
            ControlStrategyField = value
        End Set
    End Property

    <OurDisplayName("LBL_SupplyTempReset")> <Browsable(False)> Public Property SupplyTempReset As Boolean
        Get
            Return SupplyTempResetField
        End Get
        Set(ByVal value As Boolean)

            SupplyTempResetField = value
        End Set
    End Property

    <OurDisplayName("LBL_SetpointDegC")> <Browsable(False)> Public Property Setpoint As Double
        Get
            Return SetpointField
        End Get
        Set(value As Double)
            ' Clamps up to MinTemp, so with MinTemp 50 a request of 45 stores 50; higher values
            ' are stored unchanged.
            If value < MinTemp Then value = MinTemp
            SetpointField = value
        End Set
    End Property

    <Browsable(False)> _
    <OurDisplayName("LBL_DesignDeltaTDegC")> _
    Public Property DesignDeltaT As Double
        Get
            Return DesignDeltaTField
        End Get
        Set(ByVal value As Double)
            DesignDeltaTField = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only in the grid but settable from code; Init gives it 25 and Clone copies it.
    ''' </summary>
    <Browsable(False)> <[ReadOnly](True)> <OurDisplayName("LBL_DesignPressureDropKPA")> Public Property DesignPressureDrop As Double
        Get
            Return PressureDropField
        End Get
        Set(ByVal value As Double)
            PressureDropField = value
        End Set
    End Property

    ''' <summary>
    ''' Exposed as text for the SizedCombo editor: the getter maps the -1 marker to the LBL_Sized
    ''' resource string and formats any other value through Converter as a POWER quantity.
    ''' </summary>
    <OurDisplayName("LBL_Duty")> <Editor(GetType(SizedCombo), GetType(UITypeEditor))> Public Property Duty As String
        Get
            Dim d As String = ""
            If DutyField = -1 Then
                d = rm.GetString("LBL_Sized")
            Else
                d = Converter.GetStringByValue(DutyField, tpdxEnums.ConvType.POWER, 0, -1)
            End If
            Return d
        End Get
        Set(ByVal value As String)
            ' What the text means depends on the launch client; client types not listed here leave
            ' DutyField unchanged.
            Select Case tpdxGlobals.LaunchClient
                Case tpdxEnums.LaunchClientType.Systems, tpdxEnums.LaunchClientType.NPOStudio
                    If value = rm.GetString("LBL_Sized") Then
                        DutyField = -1
                    ElseIf value = rm.GetString("LBL_Value") Then
                        ' Choosing the generic value label seeds a fixed 5000, so the field leaves
                        ' the sized marker and shows a number the user can then overwrite.
                        DutyField = 5000
                    Else
                        DutyField = Converter.GetValueByString(value, tpdxEnums.ConvType.POWER, -1, 0)
                    End If
                Case tpdxEnums.LaunchClientType.UKBRStudio
                    ' For this client the duty always stays sized, whatever text is entered.
                    DutyField = -1
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Returns a fresh wrapper around the same BoilerProfiles collection on each read, so edits
    ''' made through BoilerEditor change the live profiles.
    ''' </summary>
    <Editor(GetType(BoilerEditor), GetType(UITypeEditor))> <OurDisplayName("LBL_BoilerProfile")> Public ReadOnly Property Profiles As BoilerProfilesObject
        Get
            Return New BoilerProfilesObject(BoilerProfiles)
        End Get
    End Property

    <OurDisplayName("LBL_BoilerProfile")> <Browsable(False)> <Editor(GetType(BoilerEditor), GetType(UITypeEditor))> Public Property BoilerProfiles As System.Collections.ObjectModel.Collection(Of TPDx.compBoilerProfile)
        Get
            Return ProfileField
        End Get
        Set(ByVal value As System.Collections.ObjectModel.Collection(Of TPDx.compBoilerProfile))
            ProfileField = value
        End Set
    End Property

    <Browsable(False)> <Editor(GetType(BoilerEditor), GetType(UITypeEditor))> Public Property CustomBoilerProfiles As System.Collections.ObjectModel.Collection(Of TPDx.compBoilerProfile)
        Get
            Return CustomProfileField
        End Get
        Set(ByVal value As System.Collections.ObjectModel.Collection(Of TPDx.compBoilerProfile))
            CustomProfileField = value
        End Set
    End Property

    ''' <summary>
    ''' Holder that gives the property grid click-to-edit text while exposing the shared collection
    ''' through the profiles field that BoilerEditor reads.
    ''' </summary>
    Public Class BoilerProfilesObject
        Public profiles As System.Collections.ObjectModel.Collection(Of TPDx.compBoilerProfile)
        Private rm As System.Resources.ResourceManager = My.Resources.ResourceManager

        Public Sub New(ByVal prof As System.Collections.ObjectModel.Collection(Of TPDx.compBoilerProfile))
            profiles = prof
        End Sub

        Public Overrides Function ToString() As String
            Return rm.GetString("LBL_ClickToEdit")
        End Function
    End Class

    ''' <summary>
    ''' Builds a detached copy in which each profile is cloned with its fuel source remapped through
    ''' srcs and the design condition remapped through dcs; a Dictionary lookup throws
    ''' KeyNotFoundException if the original is not a key.
    ''' </summary>
    Public Overrides Function Clone(ByVal sys As HVACBase, ByVal srcs As System.Collections.Generic.Dictionary(Of FuelSource, FuelSource), ByVal dcs As System.Collections.Generic.Dictionary(Of DesignCondition, DesignCondition), ByVal grps As System.Collections.Generic.Dictionary(Of BaseGroup, BaseGroup)) As compBase
        Dim co As New TPDx.compBoiler

        co.Name = Name
        co.GroupType = GroupType

        co.DesignDeltaT = DesignDeltaT
        co.DutyField = DutyField
        co.DesignPressureDrop = DesignPressureDrop
        co.ControlStrategy = ControlStrategy

        ' The new boiler's constructor already added a default profile; clearing it keeps the
        ' copy's profile count equal to the source's.
        co.BoilerProfiles.Clear()
        For Each profile As compBoilerProfile In BoilerProfiles
            Dim np As compBoilerProfile = profile.Clone(sys, srcs, dcs, grps)
            ' Profile cloning leaves Parent empty, so the back-link to the new group is set here.
            np.Parent = co
            co.BoilerProfiles.Add(np)
        Next

        co.GUID = GUID
        ' MinTemp must be set before Setpoint because the two setters clamp each other. With
        ' source MinTemp 40 and setpoint 45, this order gives 45; setting Setpoint first would
        ' clamp it to the default minimum of 50, and it would stay at 50.
        co.MinTemp = MinTemp
        co.Setpoint = Setpoint
        co.SupplyTempReset = SupplyTempReset

        If Me.DesignCondition IsNot Nothing And dcs IsNot Nothing Then
            co.DesignCondition = dcs.Item(Me.DesignCondition)
        End If

        Return co
    End Function

    ''' <summary>
    ''' With bAdd true, obj must be a TPD.PlantRoom and a new multi-boiler is added to it; otherwise
    ''' obj must be an existing TPD.MultiBoiler to update. CType throws InvalidCastException for any
    ''' other type.
    ''' </summary>
    Public Overrides Function Export(ByVal obj As Object, ByVal bAdd As Boolean) As Object
        Dim g As TPD.MultiBoiler
        Dim p As TPD.PlantRoom

        If bAdd Then
            p = CType(obj, TPD.PlantRoom)
            g = p.AddMultiBoiler()
        Else
            g = CType(obj, TPD.MultiBoiler)
            p = g.GetPlantRoom()
        End If

        g.Name = Name
        g.DesignDeltaT = DesignDeltaT
        g.DesignPressureDrop = DesignPressureDrop
        g.Setpoint.Value = Setpoint
        g.DesignDeltaT = DesignDeltaT
        ' A fixed duty is written as a value, while the -1 marker switches to sizing and links the
        ' design condition when one is set.
        If DutyField <> -1 Then
            g.Duty.Type = TPD.tpdSizedVariable.tpdSizedVariableValue
            g.Duty.Value = DutyField
        Else
            g.Duty.Type = TPD.tpdSizedVariable.tpdSizedVariableSize
            If Not Me.DesignCondition Is Nothing Then g.Duty.AddDesignCondition(Me.DesignCondition.TPDObject)
        End If

        Dim total As Double = 0

        ' rescale if necessary
        For Each profile As TPDx.compBoilerProfile In BoilerProfiles
            total += profile.Capacity
        Next

        For Each profile As TPDx.compBoilerProfile In BoilerProfiles
            ' Normalises capacities in place to percentages of the total, e.g. 60 and 90 (total
            ' 150) become 40 and 60. A zero total leaves them as they are, and the stored profiles
            ' keep the rescaled values after export.
            If total <> 0 Then profile.Capacity = (profile.Capacity / total) * 100
        Next

        ' A single boiler always gets 100, even when its capacity was 0 and the rescaling loop
        ' skipped it.
        If BoilerProfiles.Count = 1 Then BoilerProfiles.First.Capacity = 100

        g.Multiplicity = BoilerProfiles.Count
        For Each bfls As TPDx.compBoilerProfile In BoilerProfiles
            ' IndexOf gives the zero-based position, so boiler numbers run from 1 to Count in
            ' collection order.
            Dim num As Integer = BoilerProfiles.IndexOf(bfls) + 1

            ' assign the fuel source for the boiler profile
            ' Boiler 1 is fuel source 1, Boiler 2 is fuel source 3.
            If bfls.FuelSource IsNot Nothing Then
                ' A profile without a fuel source leaves its slot untouched, so an updated
                ' multi-boiler keeps whatever that slot held before.
                g.SetFuelSource(2 * num - 1, bfls.FuelSource.TPDObject)
            End If

            g.SetBoilerPercentage(num, bfls.Capacity)
            g.SetBoilerThreshold(num, 100)
            ' Efficiency is rebuilt on every export. The base value is set to 1 and existing
            ' modifiers are cleared so tables don't pile up over repeated exports; a single table
            ' is then filled from the profile's points in list order.
            g.GetBoilerEfficiency(num).Value = 1
            g.GetBoilerEfficiency(num).ClearModifiers()
            Dim t As TPD.ProfileDataModifierTable = g.GetBoilerEfficiency(num).AddModifierTable
            t.SetVariable(1, 24)
            t.Multiplier = 2
            t.Clear()
            For Each ep As TPDx.EfficiencyPoint In bfls.EfficiencyProfile
                t.AddPoint(ep.X, ep.Y)
            Next
        Next

        ' Only these three strategies set Sequence; any other value leaves the multi-boiler's
        ' current sequence in place.
        Select Case ControlStrategy
            Case tpdxEnums.BoilerControlStrategy.Parallel
                g.Sequence = TPD.tpdBoilerSequence.tpdSequenceParallel
            Case tpdxEnums.BoilerControlStrategy.Serial
                g.Sequence = TPD.tpdBoilerSequence.tpdSequenceSerial
            Case tpdxEnums.BoilerControlStrategy.SerialPlus
                g.Sequence = TPD.tpdBoilerSequence.tpdSequenceSerialPlus
        End Select

        ' Keeps the exported object and its GUID; GetResults and GetDemand cast TPDObject to
        ' TPD.MultiBoiler, so they only work after Export.
        Me.GUID = g.GUID
        TPDObject = g
        Return g
    End Function

    ''' <summary>
    ''' Reads one hourly series per profile for hours 1 to 8760, using result index 5 + 4 ×
    ''' position: profile 0 gives 5, profile 1 gives 9 and profile 2 gives 13. Each series is tagged
    ''' as boiler heating consumption with that profile's fuel source.
    ''' </summary>
    Public Overrides Function GetResults() As Object
        Dim results As New System.Collections.ObjectModel.Collection(Of ResultContainer)
        For Each bfls As TPDx.compBoilerProfile In BoilerProfiles
            Dim num As Integer = BoilerProfiles.IndexOf(bfls)
            Dim g As TPD.MultiBoiler = CType(TPDObject, TPD.MultiBoiler)
            Dim res As System.Array = g.GetResultsData(TPD.tpdResultsPeriod.tpdResultsPeriodHour, TPD.tpdCombinerType.tpdCombinerTypeNone, 5 + (num * 4), 1, 8760)
            results.Add(New ResultContainer(bfls, ResultCategoryType.BoilerHeatingConsumption, bfls.FuelSource, res))
        Next

        Return results
    End Function

    ''' <summary>
    ''' Same loop as GetResults but with result index 4 + 4 × position (4, 8, 12, …), tagged as
    ''' heating demand with no fuel source.
    ''' </summary>
    Public Function GetDemand() As Object
        Dim results As New System.Collections.ObjectModel.Collection(Of ResultContainer)
        For Each bfls As TPDx.compBoilerProfile In BoilerProfiles
            Dim num As Integer = BoilerProfiles.IndexOf(bfls)
            Dim g As TPD.MultiBoiler = CType(TPDObject, TPD.MultiBoiler)
            Dim res As System.Array = g.GetResultsData(TPD.tpdResultsPeriod.tpdResultsPeriodHour, TPD.tpdCombinerType.tpdCombinerTypeNone, 4 + (num * 4), 1, 8760)
            results.Add(New ResultContainer(bfls, ResultCategoryType.HeatingDemand, Nothing, res))
        Next

        Return results
    End Function

    ''' <summary>
    ''' Callback that Serialise's index lookup uses to assign the design condition when reading.
    ''' </summary>
    Public Sub SetDesignCondition(ByVal y As DesignCondition)
        DesignConditionField = y
    End Sub

#Region "Utility"
    ''' <summary>
    ''' One method both writes and reads, depending on node.Type. Fields are assigned directly, so
    ''' values read back bypass the MinTemp and Setpoint clamping in the property setters.
    ''' </summary>
    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        MyBase.Serialise(node)

        node.Serialise("SupplyTempReset", SupplyTempResetField)

        node.Serialise("Setpoint", SetpointField)
        node.Serialise("Duty", DutyField)
        node.Serialise("PressureDrop", PressureDropField)
        node.Serialise("DesignDeltaT", DesignDeltaTField)
        node.Serialise("ControlStrategy", ControlStrategyField)
        node.Serialise(Of TPDx.compBoilerProfile)("Profile", ProfileField)
        node.Serialise(Of TPDx.compBoilerProfile)("CustomProfile", CustomProfileField)
        node.Serialise("MinTemp", MinTempField)
        ' The design condition is stored as its position in the project plant room's
        ' design-condition list and restored through SetDesignCondition.
        node.SerialiseIndex(Of DesignCondition)("DesignCondition", TheProject.Plantroom.DesignConditions, DesignConditionField, AddressOf SetDesignCondition)

        ' Parent links are not written out, so after a read every loaded profile in both
        ' collections is pointed back at this boiler.
        If node.Type = XmlWrapper.WRType.Read Then
            For Each bp As TPDx.compBoilerProfile In ProfileField
                bp.Parent = Me
            Next

            For Each bp As TPDx.compBoilerProfile In CustomBoilerProfiles
                bp.Parent = Me
            Next

        End If
    End Sub
#End Region
End Class

''' <summary>
''' One boiler in a group: its capacity share, fuel source, efficiency curve of (X, Y) points,
''' heat-pump flag, and a back-link to the owning compBoiler.
''' </summary>
Public Class compBoilerProfile
    Inherits compBase

    Private FuelSourceField As FuelSource = Nothing
    Private ProfileField As New System.Collections.Generic.List(Of EfficiencyPoint)
    Private CapacityField As Double = 0
    Private ParentField As compBoiler = Nothing
    Private HeatPumpField As Boolean = False

    Private rm As System.Resources.ResourceManager = My.Resources.ResourceManager

    ''' <summary>
    ''' Leaves Parent empty; callers such as compBoiler.Clone and a Serialise read set it
    ''' afterwards.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Init()
    End Sub

    Public Sub New(ByVal par As compBoiler)
        MyBase.New()
        ParentField = par
        Init()
    End Sub

    Protected Overrides Sub Init()
        Name = rm.GetString("LBL_NewBoiler")
        ' Defaults are a capacity of 100 and a flat efficiency curve of 90 at X = 0, 25, 50, 75
        ' and 100.
        Capacity = 100
        ProfileField.Add(New EfficiencyPoint(0, 90))
        ProfileField.Add(New EfficiencyPoint(25, 90))
        ProfileField.Add(New EfficiencyPoint(50, 90))
        ProfileField.Add(New EfficiencyPoint(75, 90))
        ProfileField.Add(New EfficiencyPoint(100, 90))
    End Sub

    Public Property Parent As compBoiler
        Get
            Return ParentField
        End Get
        Set(ByVal value As compBoiler)
            ParentField = value
        End Set
    End Property

    Public Property IsHeatPump As Boolean
        Get
            Return HeatPumpField
        End Get
        Set(ByVal value As Boolean)
            HeatPumpField = value
        End Set
    End Property

    Public Property EfficiencyProfile As System.Collections.Generic.List(Of TPDx.EfficiencyPoint)
        Get
            Return ProfileField
        End Get
        Set(ByVal value As System.Collections.Generic.List(Of TPDx.EfficiencyPoint))
            ProfileField = value
        End Set
    End Property

    <OurDisplayName("LBL_FuelSource")> <Browsable(False)> Public Property FuelSource As FuelSource
        Get
            Return FuelSourceField
        End Get
        Set(ByVal value As FuelSource)
            FuelSourceField = value
        End Set
    End Property

    <Browsable(False)> Public Property Capacity As Double
        Get
            Return CapacityField
        End Get
        Set(ByVal value As Double)
            CapacityField = value
        End Set
    End Property

    ''' <summary>
    ''' Detached deep copy: efficiency points are copied into new objects and the fuel source is
    ''' mapped through srcs, throwing KeyNotFoundException if it is absent. Parent stays empty for
    ''' the caller to set.
    ''' </summary>
    Public Overrides Function Clone(ByVal sys As HVACBase, ByVal srcs As System.Collections.Generic.Dictionary(Of FuelSource, FuelSource), ByVal dcs As System.Collections.Generic.Dictionary(Of DesignCondition, DesignCondition), ByVal grps As System.Collections.Generic.Dictionary(Of BaseGroup, BaseGroup)) As compBase
        Dim cbp As New TPDx.compBoilerProfile
        cbp.Name = Name
        cbp.Capacity = Capacity
        cbp.IsHeatPump = IsHeatPump
        ' Removes the five default points added by Init, so only the source's points remain.
        cbp.EfficiencyProfile.Clear()
        For Each ep As TPDx.EfficiencyPoint In EfficiencyProfile
            Dim p As New EfficiencyPoint
            p.X = ep.X
            p.Y = ep.Y
            cbp.EfficiencyProfile.Add(p)
        Next

        If Me.FuelSource IsNot Nothing Then
            cbp.FuelSource = srcs.Item(Me.FuelSource)
        End If

        Return cbp
    End Function

    ''' <summary>
    ''' Copy for use within the same group: it keeps the same Parent and shares the same FuelSource
    ''' instance instead of remapping it. Efficiency points are still duplicated, so editing the
    ''' copy's curve leaves the original alone.
    ''' </summary>
    Public Function Copy() As compBoilerProfile
        Dim cbp As New TPDx.compBoilerProfile(Parent)
        cbp.Name = Name
        cbp.Capacity = Capacity
        cbp.IsHeatPump = IsHeatPump
        cbp.EfficiencyProfile.Clear()
        For Each ep As TPDx.EfficiencyPoint In EfficiencyProfile
            Dim p As New EfficiencyPoint
            p.X = ep.X
            p.Y = ep.Y
            cbp.EfficiencyProfile.Add(p)
        Next

        cbp.FuelSource = Me.FuelSource

        Return cbp
    End Function

    Public Overrides Function Export(ByVal obj As Object, ByVal bAdd As Boolean) As Object
        Return MyBase.Export(obj, bAdd)
    End Function

    ''' <summary>
    ''' Sorts the efficiency points by ascending X using adjacent swaps, and calls itself again
    ''' after any pass that moved something. Trace with X = 50, 0, 25: the first pass gives 0, 50,
    ''' 25 and then 0, 25, 50, and the next pass finds nothing to swap. Equal X values are never
    ''' swapped, and empty or one-point lists return at once.
    ''' </summary>
    Public Sub SortProfile()
        Dim bCompleted As Boolean = True

        For i As Integer = 0 To EfficiencyProfile.Count - 1
            If i = EfficiencyProfile.Count - 1 Then Exit For

            Dim ep1 As EfficiencyPoint = Me.EfficiencyProfile(i)
            Dim ep2 As EfficiencyPoint = Me.EfficiencyProfile(i + 1)
            ' The index of ep2 is taken before ep1 is removed; after the removal ep2 moves down
            ' one place, so inserting at the old index puts ep1 right after it.
            Dim index As Integer = Me.EfficiencyProfile.IndexOf(ep2)
            If ep1.X > ep2.X Then
                bCompleted = False

                EfficiencyProfile.Remove(ep1)
                EfficiencyProfile.Insert(index, ep1)
            End If
        Next

        If Not bCompleted Then
            SortProfile()
        End If
    End Sub

    ''' <summary>
    ''' Callback that Serialise's index lookup uses to assign the fuel source when reading.
    ''' </summary>
    Public Sub SetFuelSource(ByVal y As TPDx.FuelSource)
        FuelSourceField = y
    End Sub

#Region "Utility"
    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        MyBase.Serialise(node)

        ' The fuel source is saved as its index in the project plant room's fuel-source list and
        ' restored through SetFuelSource; Parent is not saved here, and the owning boiler resets
        ' it after reading.
        node.SerialiseIndex(Of FuelSource)("FuelSource", TheProject.Plantroom.FuelSources, FuelSourceField, AddressOf SetFuelSource)

        node.Serialise(Of EfficiencyPoint)("Profile", ProfileField)
        node.Serialise("Capacity", CapacityField)
        node.Serialise("HeatPump", HeatPumpField)
    End Sub
#End Region
End Class

''' <summary>
''' Property-grid editor for the profile collection: it shows a modal frmBoilerEditor and returns
''' the same object, so changes reach the boiler only through the collection the form edits in
''' place.
''' </summary>
Public Class BoilerEditor
    Inherits UITypeEditor

    Public Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
        Return UITypeEditorEditStyle.Modal
    End Function

    Public Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object) As Object
        Dim svc As System.Windows.Forms.Design.IWindowsFormsEditorService = CType(provider.GetService(GetType(System.Windows.Forms.Design.IWindowsFormsEditorService)), System.Windows.Forms.Design.IWindowsFormsEditorService)

        If Not svc Is Nothing Then
            ' value.profiles is resolved late-bound, so value must carry a profiles member, as
            ' BoilerProfilesObject does; without an editor service no form opens and value comes
            ' back unchanged.
            Using frm As New frmBoilerEditor(value.profiles)
                svc.ShowDialog(frm)
            End Using
        End If
        Return value
    End Function

End Class
