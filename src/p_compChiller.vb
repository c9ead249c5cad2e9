' Models a chiller plant item made of one or more chiller units, each with its own capacity share,
' fuel source and COP curve. Export writes the chiller and its units into a TPD MultiChiller, one
' numbered slot per unit, and keeps that object in TPDObject. GetResults and GetDemand later read
' hourly arrays back from that same object, so Export must run before them. Serialise saves and
' loads the fields and then relinks every unit to its parent chiller. Clone copies the units and
' remaps fuel sources and design conditions through the caller's dictionaries. Two modal
' UITypeEditor classes let the property grid open forms over the profile data.
Option Explicit On
Imports TPD

Imports TasConv
Imports Karvonite
Imports System.ComponentModel
Imports System.Resources
Imports System.Drawing.Design
Imports System.Windows.Forms.Design
Public Class compChiller
    Inherits compBase

    ''' <summary>
    ''' Stands in for the raw profile collection in the property grid; ToString returns a localized
    ''' "click to edit" label so the grid shows that text instead of a type name, and
    ''' ChillerProfileEditor reads its profiles member.
    ''' </summary>
    Public Class ChillerProfilesObject

        Public profiles As Collection(Of compChillerProfile)
        Private rm As ResourceManager = My.Resources.ResourceManager
        Public Sub New(ByVal prof As Collection(Of compChillerProfile))
            profiles = prof
        End Sub
        Public Overrides Function ToString() As String
            Return rm.GetString("LBL_ClickToEdit")
        End Function
    End Class
    Public Sub New()
        Name = rm.GetString("LBL_Chiller")
        Init()
    End Sub

    Protected Overrides Sub Init()

    End Sub

    Public Overrides Sub InitSpecial(ByVal type As tpdxEnums.InitType)

    End Sub
#Region "Nested types"

#End Region

    Dim SupplyTempResetField As Boolean = False
    Private SetpointField As Double = 10

    ''' <summary>
    ''' -1 is a sentinel meaning the duty is sized; Duty shows it as the localized "Sized" label and
    ''' Export sends it as a design-condition-sized duty. Any other value is a fixed power.
    ''' </summary>
    Private DutyField As Double = -1


    Private CapacityField As Double = 0

    'Chiller Design Delta T
    Private DesignDeltaTField As Double = 6

    'chiller fuel Source
    Private FuelSourceField As FuelSource


    Private PressureDropField As Double = 25
    ''' <summary>
    ''' Chiller-level curve; it seeds the first unit's curve when ChillerProfiles builds its default
    ''' entry. Export itself uses each unit's own curve.
    ''' </summary>
    Private ProfileField As New List(Of COPPoint)

    Private DesignConditionField As DesignCondition = Nothing

    <Browsable(False)> _
    Public Property DesignCondition() As DesignCondition
        Get
            Return DesignConditionField
        End Get
        Set(ByVal value As DesignCondition)
            DesignConditionField = value
        End Set
    End Property

    ' profiles of this chiller - internal use only
    Private ChillerProfilesField As Collection(Of compChillerProfile) = Nothing


    ''' <summary>
    ''' Kept as an Integer and exposed through Sequence as a BoilerControlStrategy, so it is
    ''' serialised as a plain number.
    ''' </summary>
    Private SequenceField As Integer = 0

    Dim rm As ResourceManager = My.Resources.ResourceManager

    <Browsable(False)> _
    Public Property Sequence() As tpdxEnums.BoilerControlStrategy
        Get
            Return CType(SequenceField, tpdxEnums.BoilerControlStrategy)
        End Get
        Set(ByVal value As tpdxEnums.BoilerControlStrategy)
            SequenceField = value
        End Set
    End Property
    <Editor(GetType(ChillerProfileEditor), GetType(UITypeEditor)), OurDisplayName("LBL_ChillerProfile"), Browsable(False)> _
    Public ReadOnly Property ChillerProfiles() As Collection(Of compChillerProfile)
        Get
            ' Created on first read. A chiller with no profiles gets one unit built with evolve
            ' True, which copies the chiller's name and curve and takes 100% capacity.
            If (ChillerProfilesField Is Nothing) Then
                ChillerProfilesField = New Collection(Of compChillerProfile)
                Me.ChillerProfilesField.Add(New compChillerProfile(Me, True))
            End If
            Return Me.ChillerProfilesField

        End Get
    End Property

    <Browsable(False)> _
    Public Overrides ReadOnly Property ComponentType() As tpdxEnums.ComponentType
        Get
            Return tpdxEnums.ComponentType.Chiller
        End Get
    End Property
    'Chiller Fuel Source
    <Browsable(False)> _
    Public Property FuelSource() As FuelSource
        Get
            Return FuelSourceField
        End Get
        Set(ByVal value As FuelSource)
            FuelSourceField = value
        End Set
    End Property
    'Chiller Design Delta T
    <Browsable(False), OurDisplayName("LBL_DesignDeltaTDegC")>
    Public Property DesignDeltaT() As Double
        Get
            Return Me.DesignDeltaTField
        End Get
        Set(ByVal value As Double)
            Me.DesignDeltaTField = value
        End Set
    End Property
    'Chiller Capacity
    <Browsable(False)> _
    Public Property Capacity() As Double
        Get
            Return Me.CapacityField
        End Get
        Set(ByVal value As Double)
            Me.CapacityField = value
        End Set
    End Property

    <OurDisplayName("LBL_DesignPressureDropKPA"), [ReadOnly](True), Browsable(False)> _
    Public Property DesignPressureDrop() As Double
        Get
            Return PressureDropField
        End Get
        Set(ByVal value As Double)
            PressureDropField = value
        End Set
    End Property


    <OurDisplayName("LBL_SupplyTempReset"), Browsable(False)> Public Property SupplyTempReset() As Boolean
        Get
            Return SupplyTempResetField
        End Get
        Set(ByVal value As Boolean)
            SupplyTempResetField = value
        End Set
    End Property

    <DefaultValue(GetType(Double), "12.0"), Browsable(False), OurDisplayName("LBL_SetpointDegC")> _
    Public Property Setpoint() As Double
        Get
            Return SetpointField
        End Get
        Set(ByVal value As Double)
            SetpointField = value
        End Set
    End Property
    'Chiller Duty
    <OurDisplayName("LBL_Duty"), Editor(GetType(SizedCombo), GetType(UITypeEditor))> _
    Public Property Duty() As String
        Get
            Dim strDuty As String = ""
            If DutyField = -1 Then
                strDuty = rm.GetString("LBL_Sized")
            Else
                ' Fixed duties are formatted through Converter as a POWER quantity.
                strDuty = Converter.GetStringByValue(DutyField, tpdxEnums.ConvType.POWER, 0, -1)
            End If
            Return strDuty
        End Get
        Set(ByVal value As String)
            ' The setter's behaviour depends on the launching client. For UKBRStudio any input is
            ' ignored and the duty is forced back to sized. Clients not listed leave DutyField
            ' unchanged.
            Select Case LaunchClient
                Case tpdxEnums.LaunchClientType.Systems, tpdxEnums.LaunchClientType.NPOStudio
                    If value = rm.GetString("LBL_Sized") Then
                        DutyField = -1
                    ElseIf value = rm.GetString("LBL_Value") Then
                        ' Picking the "Value" item from the SizedCombo switches to a fixed duty
                        ' with a starting value of 5000, which the user then edits.
                        DutyField = 5000
                    Else
                        ' Any other text is parsed as a POWER quantity.
                        DutyField = Converter.GetValueByString(value, tpdxEnums.ConvType.POWER, -1, 0)
                    End If
                Case tpdxEnums.LaunchClientType.UKBRStudio
                    DutyField = -1
            End Select

        End Set
    End Property


    '' End Duty

    <Browsable(False)> Public Property EfficiencyProfile() As List(Of COPPoint)
        Get
            Return Me.ProfileField
        End Get
        Set(ByVal value As List(Of COPPoint))
            Me.ProfileField = value
        End Set
    End Property

    Public Overrides Function Clone(ByVal sys As HVACBase, ByVal srcs As System.Collections.Generic.Dictionary(Of FuelSource, FuelSource), ByVal dcs As System.Collections.Generic.Dictionary(Of DesignCondition, DesignCondition), ByVal grps As System.Collections.Generic.Dictionary(Of BaseGroup, BaseGroup)) As compBase
        Dim ch As New compChiller
        ch.Name = Name
        ch.Capacity = Capacity
        ch.DesignDeltaT = Me.DesignDeltaT
        ' The field is copied directly rather than through Duty. This avoids a format/parse round
        ' trip and the LaunchClient switch, and it keeps the -1 sentinel intact.
        ch.DutyField = Me.DutyField
        ch.DesignPressureDrop = Me.DesignPressureDrop
        ch.Setpoint = Me.Setpoint
        ch.SupplyTempReset = Me.SupplyTempReset


        ch.EfficiencyProfile.Clear()
        ' Reading ChillerProfiles on the new chiller creates its default unit, so the list is
        ' cleared here to leave only the cloned units.
        ch.ChillerProfiles.Clear()
        ch.Sequence = Me.Sequence
        For Each tmpChillerProfile As compChillerProfile In Me.ChillerProfiles
            Dim chillerProf As compChillerProfile = DirectCast(tmpChillerProfile.Clone(sys, srcs, dcs, grps), compChillerProfile)
            ' The unit clone still points at this chiller, so its parent is moved to the new one.
            chillerProf.Parent = ch
            ch.ChillerProfiles.Add(chillerProf)
        Next
        ' dcs must contain this design condition as a key, otherwise the dictionary lookup throws.
        If Me.DesignCondition IsNot Nothing And dcs IsNot Nothing Then ch.DesignCondition = dcs(Me.DesignCondition)
        Return ch
    End Function

    Public Overrides Function Export(ByVal obj As Object, ByVal bAdd As Boolean) As Object
        Dim ch As MultiChiller
        Dim plantroom As TPD.PlantRoom

        ' With bAdd, obj is a PlantRoom and a new MultiChiller is added to it. Otherwise obj is an
        ' existing MultiChiller that is updated in place.
        If bAdd Then
            plantroom = DirectCast(obj, TPD.PlantRoom)
            ch = plantroom.AddMultiChiller()
        Else
            ch = DirectCast(obj, MultiChiller)
            plantroom = ch.GetPlantRoom
        End If
        With ch
            .Name = Name
            .DesignDeltaT = Me.DesignDeltaT
            .DesignPressureDrop = Me.DesignPressureDrop
            .Setpoint.Value = Me.Setpoint
            .DesignDeltaT = Me.DesignDeltaT
            ' Sequence values other than these three leave the TPD sequence as it was.
            Select Case Me.Sequence
                Case tpdxEnums.BoilerControlStrategy.Parallel
                    .Sequence = tpdBoilerSequence.BoilerSequenceParallel
                Case tpdxEnums.BoilerControlStrategy.Serial
                    .Sequence = tpdBoilerSequence.BoilerSequenceSerial
                Case tpdxEnums.BoilerControlStrategy.SerialPlus
                    .Sequence = tpdBoilerSequence.BoilerSequenceSerialPlus
            End Select
            ' Export the Duty
            If DutyField <> -1 Then
                .Duty.Type = tpdSizedVariable.SizedValue
                .Duty.Value = DutyField
            Else
                .Duty.Type = tpdSizedVariable.SizedDesignCondition
                If DesignCondition IsNot Nothing Then .Duty.AddDesignCondition(DesignCondition.TPDObject)
            End If
            ' TPD chiller slots are numbered from 1, so count starts at 1 and matches the unit's
            ' position plus one.
            .Multiplicity = Me.ChillerProfiles.Count
            Dim count As Integer = 1
            Dim profiles As compChillerProfile

            For Each profiles In Me.ChillerProfiles
                .SetChillerPercentage(count, profiles.Capacity)

                'add the threshold
                .SetChillerThreshold(count, 100)


                'set the constant efficiency
                .GetChillerEfficiency(count).Value = 1

                'remove all modifiers
                .GetChillerEfficiency(count).ClearModifiers()

                ' add a modifier
                Dim newtable As ProfileDataModifierTable
                newtable = .GetChillerEfficiency(count).AddModifierTable

                newtable.Multiplier = tpdProfileDataModifierMultiplier.ProfileMultiplierProduct
                newtable.SetVariable(1, tpdProfileDataVariableType.PROF_TYPE_CHILLER_COP)

                ' Emptied so that only this unit's curve points end up in the table.
                newtable.Clear()

                For Each pt As COPPoint In profiles.EfficiencyProfile

                    newtable.AddPoint(pt.X, pt.Y)
                Next pt
                If Not profiles.FuelSource Is Nothing Then
                    ' Fuel sources go to odd indices: unit 1 uses 1, unit 2 uses 3, unit 3 uses 5.
                    ' Units without a fuel source leave their index untouched.
                    ch.SetFuelSource((2 * count - 1), profiles.FuelSource.TPDObject)
                End If

                count += 1
            Next
        End With

        ' Kept so that GetResults and GetDemand can read results from this MultiChiller later.
        GUID = ch.GUID
        TPDObject = ch
        Return ch
    End Function

    Public Overrides Function GetResults() As Object
        Dim rc As New Collection(Of ResultContainer)
        Dim profiles As compChillerProfile
        For Each profiles In ChillerProfiles
            Dim data As System.Array
            Dim idx As Integer = ChillerProfiles.IndexOf(profiles)
            Dim ch As MultiChiller = DirectCast(Me.TPDObject, MultiChiller)
            ' Consumption for the unit at zero-based position idx is read from variable 5 + 4·idx
            ' (unit 0 → 5, unit 1 → 9) over hours 1 to 8760, uncombined. TPDObject must hold the
            ' exported MultiChiller.
            data = DirectCast(ch.GetResultsData(tpdResultsPeriod.ResultsPeriodNone, tpdCombinerType.CombineNone, 5 + idx * 4, 1, 8760), Array)
            ' Tagged with the unit's fuel source so consumption can be grouped by fuel.
            rc.Add(New ResultContainer(profiles, ResultCategoryType.ChillerCoolingConsumption, profiles.FuelSource, data))
        Next
        Return rc
    End Function

    Public Function GetDemand() As Object
        Dim rc As New Collection(Of ResultContainer)
        Dim profiles As compChillerProfile
        For Each profiles In ChillerProfiles
            Dim data As System.Array
            Dim idx As Integer = ChillerProfiles.IndexOf(profiles)
            Dim ch As MultiChiller = DirectCast(Me.TPDObject, MultiChiller)
            ' Demand uses the variable just below consumption, 4 + 4·idx (unit 0 → 4, unit 1 → 8).
            ' It is tagged with no fuel source.
            data = DirectCast(ch.GetResultsData(tpdResultsPeriod.ResultsPeriodNone, tpdCombinerType.CombineNone, 4 + idx * 4, 1, 8760), Array)
            rc.Add(New ResultContainer(profiles, ResultCategoryType.CoolingDemand, Nothing, data))
        Next
        Return rc
    End Function
    <Editor(GetType(ChillerProfileEditor), GetType(UITypeEditor)), OurDisplayName("LBL_ChillerProfile")> _
    Public ReadOnly Property Profiles() As ChillerProfilesObject
        Get
            ' A new wrapper is made on each read, but it wraps the same collection, so editor
            ' changes alter this chiller's units directly.
            Return New ChillerProfilesObject(Me.ChillerProfiles)
        End Get
    End Property
    ''' <summary>
    ''' Used as the callback that SerialiseIndex calls to assign the resolved design condition.
    ''' </summary>
    Public Sub SetDesignCondition(ByVal y As DesignCondition)
        DesignConditionField = y
    End Sub
    Public Sub SetFuelSource(ByVal y As FuelSource)
        FuelSourceField = y
    End Sub
    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        'first set the parents 

        If node.Type = XmlWrapper.WRType.Write Then
            Dim prof As compChillerProfile
            For Each prof In Me.ChillerProfiles
                prof.Parent = Me
            Next
        End If
        MyBase.Serialise(node)
        node.Serialise("SupplyTempReset", SupplyTempResetField)
        node.Serialise("Setpoint", SetpointField)
        node.Serialise("Duty", DutyField)
        node.Serialise("Capacity", CapacityField)
        node.Serialise("DesignDeltaT", DesignDeltaTField)
        ' Fuel sources are serialised against the project's plantroom list with SetFuelSource as
        ' the callback, not as the object itself.
        node.SerialiseIndex(Of FuelSource)("FuelSource", TheProject.Plantroom.FuelSources, FuelSourceField, AddressOf SetFuelSource)
        node.Serialise("PressureDrop", PressureDropField)
        node.Serialise(Of COPPoint)("Profile", ProfileField)
        node.SerialiseIndex(Of DesignCondition)("DesignCondition", TheProject.Plantroom.DesignConditions, DesignConditionField, AddressOf SetDesignCondition)
        ' The backing field is used here rather than the lazy property. On write, the loop above
        ' has already created the field through ChillerProfiles.
        node.Serialise(Of compChillerProfile)("ChillerProfile", ChillerProfilesField)
        node.Serialise("Sequence", SequenceField)
        If node.Type = XmlWrapper.WRType.Read Then
            Dim prof As compChillerProfile
            ' Units do not store their parent, so the links are restored after reading.
            For Each prof In Me.ChillerProfilesField
                prof.Parent = Me
            Next
        End If
    End Sub




End Class

Public Class ChillerEditor
    Inherits System.Drawing.Design.UITypeEditor


    Public Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
        Return UITypeEditorEditStyle.Modal
    End Function
    Public Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object) As Object
        Dim svc As IWindowsFormsEditorService = DirectCast(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)
        If svc IsNot Nothing Then
            ' Reads the edited value's profiles member by late binding and shows frmChillerEditor
            ' modally. The same value object is returned.
            Using frm As New frmChillerEditor(DirectCast(value.profiles, List(Of COPPoint)))
                svc.ShowDialog(frm)
            End Using
        End If
        Return value
    End Function

End Class

''' <summary>
''' A single unit inside a chiller, holding its capacity share, fuel source and COP curve. Its
''' parent link is set by code rather than serialised.
''' </summary>
Public Class compChillerProfile
    Inherits compBase

    Public Sub New()
        Name = rm.GetString("LBL_NewChiller")
        ' The default curve is a flat COP of 2 from 0 to 100.
        ProfileField.Add(New COPPoint(0, 2)) ' initialize the plf-temp transform to a single point
        ProfileField.Add(New COPPoint(100, 2))
    End Sub

    ''' <summary>
    ''' With evolve True, the unit copies the parent's name and takes 100% capacity. It also takes
    ''' new copies of the parent's curve points, or the flat default if the parent has none. With
    ''' evolve False, it behaves like the parameterless constructor but with the parent set.
    ''' </summary>
    Public Sub New(ByVal par As compChiller, Optional ByVal evolve As Boolean = False)
        ParField = par
        If evolve Then
            Name = par.Name
            Me.Capacity = 100
            If par.EfficiencyProfile.Count = 0 Then
                EfficiencyProfile.Add(New COPPoint(0, 2)) ' initialize the plf-temp transform to a single point
                EfficiencyProfile.Add(New COPPoint(100, 2))
            Else
                For Each pt As COPPoint In par.EfficiencyProfile
                    EfficiencyProfile.Add(New COPPoint(pt.X, pt.Y))
                Next
            End If
        Else
            Name = rm.GetString("LBL_NewChiller")
            ProfileField.Add(New COPPoint(0, 2)) ' initialize the plf-temp transform to a single point
            ProfileField.Add(New COPPoint(100, 2))
        End If

    End Sub

    Private FuelSourceField As FuelSource = Nothing
    Private ParField As compChiller = Nothing
    Private ProfileField As New List(Of COPPoint) 'plf letter
    Private CapacityField As Double = 100
    Dim rm As ResourceManager = My.Resources.ResourceManager

    Public Property Parent() As compChiller
        Get
            Return ParField
        End Get
        Set(ByVal value As compChiller)
            ParField = value
        End Set
    End Property

    Public Property Capacity() As Double
        Get
            Return Me.CapacityField
        End Get
        Set(ByVal value As Double)
            Me.CapacityField = value
        End Set
    End Property

    Public Property EfficiencyProfile() As List(Of COPPoint)
        Get
            Return ProfileField
        End Get
        Set(ByVal value As List(Of COPPoint))
            ProfileField = value
        End Set
    End Property

    <OurDisplayName("LBL_FuelSource"), Browsable(False)> _
    Public Property FuelSource() As FuelSource
        Get
            Return FuelSourceField
        End Get
        Set(ByVal value As FuelSource)
            FuelSourceField = value
        End Set
    End Property

    Public Overrides Function Clone(ByVal sys As HVACBase, ByVal srcs As System.Collections.Generic.Dictionary(Of FuelSource, FuelSource), ByVal dcs As System.Collections.Generic.Dictionary(Of DesignCondition, DesignCondition), ByVal grps As System.Collections.Generic.Dictionary(Of BaseGroup, BaseGroup)) As compBase
        ' The constructor adds the two default points, so these are cleared and the source's
        ' points are copied in as new objects. The parent is still the source's parent until
        ' compChiller.Clone reassigns it.
        Dim prof As New compChillerProfile(Me.Parent, False)
        prof.EfficiencyProfile.Clear()
        ' the parent of the clone will map to the chiller in the plantroom
        ' hence clear the efficiency profile
        prof.Name = Name
        prof.Capacity = Capacity
        For Each pt As COPPoint In EfficiencyProfile
            prof.EfficiencyProfile.Add(New COPPoint(pt.X, pt.Y))
        Next
        ' srcs must contain this fuel source as a key, otherwise the lookup throws.
        If Me.FuelSource IsNot Nothing Then prof.FuelSource = srcs(Me.FuelSource)
        Return prof
    End Function


    ''' <summary>
    ''' Orders the curve by ascending X. Each pass swaps any neighbouring pair that is out of order,
    ''' and the method calls itself again until a pass makes no swap. For X values [50, 0, 100], the
    ''' first pass swaps 50 and 0, and the second pass finds nothing to swap. Equal X values are
    ''' never swapped, so the recursion ends.
    ''' </summary>
    Public Sub SortProfile()
        Dim bFlg As Boolean = True
        For idx As Integer = 0 To EfficiencyProfile.Count - 1
            If idx = EfficiencyProfile.Count - 1 Then
                Exit For
            End If
            Dim it1 As COPPoint = EfficiencyProfile.Item(idx)
            Dim it2 As COPPoint = EfficiencyProfile.Item(idx + 1)
            Dim idx2 As Integer = EfficiencyProfile.IndexOf(it2)
            If it1.X > it2.X Then
                bFlg = False
                ' The point has moved ahead of another point, switch them
                EfficiencyProfile.Remove(it1)
                EfficiencyProfile.Insert(idx2, it1)
            End If
        Next
        If Not bFlg Then SortProfile()
    End Sub
    Public Sub SetFuelSource(ByVal y As FuelSource)
        FuelSourceField = y
    End Sub

    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        MyBase.Serialise(node)
        node.SerialiseIndex(Of FuelSource)("FuelSource", TheProject.Plantroom.FuelSources, FuelSourceField, AddressOf SetFuelSource)
        ' The parent is not written; compChiller.Serialise restores it after reading.
        node.Serialise(Of COPPoint)("Profile", ProfileField)
        node.Serialise("Capacity", CapacityField)
    End Sub

End Class

Public Class ChillerProfileEditor
    Inherits System.Drawing.Design.UITypeEditor


    Public Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
        Return UITypeEditorEditStyle.Modal
    End Function
    Public Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object) As Object
        Dim svc As IWindowsFormsEditorService = DirectCast(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)
        If svc IsNot Nothing Then
            ' value is the ChillerProfilesObject from Profiles, and its collection is handed to
            ' frmChillerProfileEditor. Edits act on that collection, and the same wrapper is
            ' returned.
            Using frm As New frmChillerProfileEditor(DirectCast(value.profiles, Collection(Of compChillerProfile)))
                svc.ShowDialog(frm)
            End Using
        End If
        Return value
    End Function

End Class
