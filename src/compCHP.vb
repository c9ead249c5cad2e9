' Models a combined heat and power plant unit for a property grid and for a TPD plant room. Grid
' edits arrive through string wrappers (SizeMethodEx, Duty, SizeFractionConv), which convert
' localized text into the stored fields. Clone remaps fuel sources and design conditions through
' caller-supplied dictionaries. Export writes the fields into a TPD CHP and keeps that object in
' TPDObject, which GetResults and GetDemand later cast to read yearly results. CHPEditor edits the
' efficiency profile in a modal dialog through the CHPProfileObject wrapper. SizeCHPCombo lists
' the sizing choices and offers Cooling only when the group type has the cooling bit.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Public Class compCHP
    Inherits compBase
    ''' <summary>
    ''' Wraps the profile list so the grid shows a localized "click to edit" label instead of list
    ''' contents. The wrapper holds the component's own list reference, so points changed through
    ''' CHPEditor's dialog land directly in the component's profile.
    ''' </summary>
    Public Class CHPProfileObject
        Public profiles As List(Of EfficiencyPoint)

        Private rm As System.Resources.ResourceManager = My.Resources.ResourceManager
        Public Sub New(ByVal prof As List(Of EfficiencyPoint))
            profiles = prof
        End Sub
        Public Overrides Function ToString() As String
            Return rm.GetString("LBL_ClickToEdit")
        End Function
    End Class

    Private HeatPowerRatioField As Double = 1.2
    Private SetpointField As Double = 200
    ''' <summary>
    ''' -1 is a sentinel meaning the duty is sized rather than fixed. Duty then shows the localized
    ''' "Sized" label, and Export switches the TPD duty to size-fraction mode.
    ''' </summary>
    Private DutyField As Double = -1
    Private CapacityField As Double = 0
    Private DesignDeltaTField As Double = 11
    Private FuelSourceField As FuelSource = Nothing
    Private ElecSourceField As FuelSource = Nothing
    Private PressureDropField As Double = 25
    ''' <summary>
    ''' Used only while the duty is sized (DutyField = -1). Export passes it as the TPD size
    ''' fraction, so the default sizes to 0.7 of the chosen load.
    ''' </summary>
    Private SizeFractionField As Double = 0.7
    Private ProportionDHWField As Double = 0
    Private ProportionHeatingField As Double = 0
    ''' <summary>
    ''' Each point is an (X, Y) pair that Export writes as a point of an efficiency modifier table
    ''' keyed on the CHP operating point.
    ''' </summary>
    Private ProfileField As New List(Of EfficiencyPoint)
    Private DesignConditionField As DesignCondition = Nothing
    ''' <summary>
    ''' Holds a tpdxEnums.CHPSizeMethod value as an Integer, read and written through SizeMethod.
    ''' </summary>
    Private SizeMethodField As Integer = 0

    Dim rm As System.Resources.ResourceManager = My.Resources.ResourceManager

    <Browsable(False)> Public Property DesignCondition() As DesignCondition
        Get
            Return DesignConditionField
        End Get
        Set(ByVal Value As DesignCondition)
            DesignConditionField = Value
        End Set
    End Property

    Public Sub New()
        ' The display name comes from resources, so it follows the UI language at construction
        ' time.
        Name = rm.GetString("LBL_CHP")
        Init()
    End Sub

    ''' <summary>
    ''' Seeds a flat profile: Y is 90 at both X = 0 and X = 100. Because New calls this, every new
    ''' instance, clones included, starts with these two points.
    ''' </summary>
    Protected Overrides Sub Init()
        ProfileField.Add(New EfficiencyPoint(0, 90))
        ProfileField.Add(New EfficiencyPoint(100, 90))
    End Sub

    Public Overrides Sub InitSpecial(ByVal type As tpdxEnums.InitType)
    End Sub

    ''' <summary>
    ''' The getter maps the enum to its localized label and returns an empty string for any value
    ''' without a case. The setter matches the localized text; unknown text leaves SizeMethod
    ''' unchanged.
    ''' </summary>
    <OurDisplayName("LBL_SizeCHPBasedUpon")> _
  <Editor(GetType(SizeCHPCombo), GetType(UITypeEditor))> _
  Public Property SizeMethodEx() As String
        Get
            Dim strResult As String = ""

            Select Case SizeMethod
                Case tpdxEnums.CHPSizeMethod.All
                    strResult = rm.GetString("LBL_All")
                Case tpdxEnums.CHPSizeMethod.Cooling
                    strResult = rm.GetString("LBL_Cooling")
                Case tpdxEnums.CHPSizeMethod.DHW
                    strResult = rm.GetString("LBL_DHW")
                Case tpdxEnums.CHPSizeMethod.Heating
                    strResult = rm.GetString("LBL_Heating")
            End Select

            Return strResult
        End Get
        Set(ByVal Value As String)
            Select Case Value
                Case rm.GetString("LBL_All")
                    SizeMethod = tpdxEnums.CHPSizeMethod.All
                Case rm.GetString("LBL_Cooling")
                    ' Cooling is accepted only when GroupType has the cooling bit. Otherwise the
                    ' request is silently ignored and the previous method stays, matching the
                    ' choices SizeCHPCombo offers.
                    If (GroupType And tpdxEnums.GroupType.Cooling) Then
                        SizeMethod = tpdxEnums.CHPSizeMethod.Cooling
                    End If
                Case rm.GetString("LBL_DHW")
                    SizeMethod = tpdxEnums.CHPSizeMethod.DHW
                Case rm.GetString("LBL_Heating")
                    SizeMethod = tpdxEnums.CHPSizeMethod.Heating

            End Select
        End Set
    End Property

    <Browsable(False)> Public Property SizeMethod() As tpdxEnums.CHPSizeMethod
        Get
            Return SizeMethodField
        End Get
        Set(ByVal Value As tpdxEnums.CHPSizeMethod)
            SizeMethodField = Value
        End Set

    End Property

    <Browsable(False)> _
  Public Overrides ReadOnly Property ComponentType() As tpdxEnums.ComponentType
        Get
            Return tpdxEnums.ComponentType.CHP
        End Get
    End Property

    <Browsable(False)> Public Property FuelSource() As FuelSource
        Get
            Return FuelSourceField
        End Get
        Set(ByVal Value As FuelSource)
            FuelSourceField = Value
        End Set
    End Property


    <Browsable(False)> Public Property ElecSource() As FuelSource
        Get
            Return ElecSourceField
        End Get
        Set(ByVal Value As FuelSource)
            ElecSourceField = Value
        End Set
    End Property


    <OurDisplayName("LBL_DesignDeltaTDegC"), Browsable(False)> _
   Public Property DesignDeltaT() As Double
        Get
            Return DesignDeltaTField
        End Get
        Set(ByVal Value As Double)
            DesignDeltaTField = Value
        End Set
    End Property

    <Browsable(False)> Public Property Capacity() As Double
        Get
            Return CapacityField
        End Get
        Set(ByVal Value As Double)
            CapacityField = Value
        End Set
    End Property


    <OurDisplayName("LBL_DesignPressureDropKPA"), [ReadOnly](True), Browsable(False)> _
Public Property DesignPressureDrop() As Double
        Get
            Return PressureDropField
        End Get
        Set(ByVal Value As Double)
            PressureDropField = Value
        End Set
    End Property

    <OurDisplayName("LBL_HeatPowerRatio")> Public Property HeatPowerRatio() As Double
        Get
            Return HeatPowerRatioField
        End Get
        Set(ByVal Value As Double)
            HeatPowerRatioField = Value
        End Set
    End Property
    <OurDisplayName("LBL_SetpointDegC"), Browsable(False)> Public Property Setpoint() As Double
        Get
            Return SetpointField
        End Get
        Set(ByVal Value As Double)
            SetpointField = Value
        End Set
    End Property

    <Browsable(False)> Public Property SizeFraction() As Double
        Get
            Return SizeFractionField
        End Get
        Set(ByVal Value As Double)
            SizeFractionField = Value
        End Set
    End Property

    ''' <summary>
    ''' Grid-facing text form of SizeFraction, converted both ways with the FACTOR conversion type.
    ''' Both this and SizeFraction write the same field.
    ''' </summary>
    <OurDisplayName("LBL_SizeFraction")> _
  Public Property SizeFractionConv() As String
        Get
            Dim strResult As String = ""
            strResult = Converter.GetStringByValue(SizeFractionField, tpdxEnums.ConvType.FACTOR, 0, -1)
            Return strResult

        End Get
        Set(ByVal Value As String)

            Dim dResult As Double = Converter.GetValueByString(Value, tpdxEnums.ConvType.FACTOR, -1, 0)
            SizeFractionField = dResult
        End Set

    End Property


    <Browsable(False)> Public Property ProportionDHW() As Double
        Get
            Return ProportionDHWField
        End Get
        Set(ByVal Value As Double)
            ProportionDHWField = Value
        End Set
    End Property

    <Browsable(False)> Public Property ProportionHeating() As Double
        Get
            Return ProportionHeatingField
        End Get
        Set(ByVal Value As Double)
            ProportionHeatingField = Value
        End Set
    End Property

    <OurDisplayName("LBL_Duty"), Editor(GetType(SizedCombo), GetType(UITypeEditor))> _
    Public Property Duty() As String
        Get
            Dim strResult As String = ""

            ' The sentinel is shown as the localized "Sized" label rather than run through the
            ' power conversion.
            If (DutyField = -1) Then
                strResult = rm.GetString("LBL_Sized")
            Else
                strResult = Converter.GetStringByValue(DutyField, tpdxEnums.ConvType.POWER, 0, -1)
            End If

            Return strResult
        End Get
        Set(ByVal Value As String)
            ' How a value is applied depends on the launching client. Systems and NPOStudio accept
            ' "Sized" or a power value. UKBRStudio always forces the sized sentinel. Any other
            ' client leaves DutyField unchanged.
            Select Case LaunchClient
                Case tpdxEnums.LaunchClientType.Systems, tpdxEnums.LaunchClientType.NPOStudio
                    If (Value = rm.GetString("LBL_Sized")) Then
                        DutyField = -1
                    Else
                        DutyField = Converter.GetValueByString(Value, tpdxEnums.ConvType.POWER, -1, 0)
                    End If
                Case tpdxEnums.LaunchClientType.UKBRStudio
                    DutyField = -1
            End Select


        End Set


    End Property

    ''' <summary>
    ''' Returns a fresh wrapper on each read, but every wrapper shares the live ProfileField list.
    ''' </summary>
    <OurDisplayName("LBL_EfficiencyProfile"), Editor(GetType(CHPEditor), GetType(UITypeEditor))> _
    Public ReadOnly Property Profiles() As CHPProfileObject
        Get
            Return New CHPProfileObject(EfficiencyProfile)
        End Get
    End Property

    <OurDisplayName("LBL_EfficiencyProfile"), Browsable(False), Editor(GetType(CHPEditor), GetType(UITypeEditor))> _
    Public Property EfficiencyProfile() As List(Of EfficiencyPoint)
        Get
            Return ProfileField
        End Get
        Set(ByVal Value As List(Of EfficiencyPoint))

            ProfileField = Value
        End Set
    End Property

    ''' <summary>
    ''' Builds an independent copy. Fuel sources and the design condition are swapped for their
    ''' counterparts in the dictionaries. srcs must contain each non-null source as a key, or the
    ''' lookup throws. When dcs is Nothing, the copy keeps no design condition.
    ''' </summary>
    Public Overrides Function Clone(ByVal sys As HVACBase, ByVal srcs As System.Collections.Generic.Dictionary(Of FuelSource, FuelSource), ByVal dcs As System.Collections.Generic.Dictionary(Of DesignCondition, DesignCondition), ByVal grps As System.Collections.Generic.Dictionary(Of BaseGroup, BaseGroup)) As compBase
        Dim chp As New compCHP
        chp.Capacity = Capacity
        chp.DesignDeltaT = DesignDeltaT
        ' Copies the raw field because the Duty setter would reformat the value and could discard
        ' it depending on LaunchClient.
        chp.DutyField = DutyField
        chp.DesignPressureDrop = DesignPressureDrop
        chp.Setpoint = Setpoint
        chp.HeatPowerRatio = HeatPowerRatio
        chp.SizeFraction = SizeFraction
        chp.SizeMethod = SizeMethod

        Dim eff As EfficiencyPoint
        Dim newEff As EfficiencyPoint

        ' Removes the two default points that the new instance's constructor added through Init,
        ' so the copy holds exactly this profile.
        chp.EfficiencyProfile.Clear()

        For Each eff In EfficiencyProfile
            ' New point objects are created so that editing the copy's profile cannot change this
            ' one.
            newEff = New EfficiencyPoint
            newEff.X = eff.X
            newEff.Y = eff.Y
            chp.EfficiencyProfile.Add(newEff)
        Next

        If Not Me.FuelSource Is Nothing Then
            chp.FuelSource = srcs(Me.FuelSource)
        End If

        If Not Me.ElecSource Is Nothing Then
            chp.ElecSource = srcs(Me.ElecSource)
        End If

        If Not (Me.DesignCondition Is Nothing) And Not (dcs Is Nothing) Then
            chp.DesignCondition = dcs(Me.DesignCondition)
        End If
        Return chp

    End Function

    Public Overrides Function Export(ByVal obj As Object, ByVal bAdd As Boolean) As Object
        Dim ourCHP As TPD.CHP
        Dim ourPR As TPD.PlantRoom

        ' With bAdd, obj is a plant room and a new CHP is added to it. Otherwise obj is an
        ' existing TPD CHP that is updated in place.
        If (bAdd) Then
            ourPR = CType(obj, TPD.PlantRoom)
            ourCHP = ourPR.AddChp()
        Else
            ourCHP = CType(obj, TPD.CHP)
            ourPR = ourCHP.GetPlantRoom

        End If

        ourCHP.Capacity = Capacity
        ourCHP.DesignDeltaT = DesignDeltaT
        ourCHP.DesignPressureDrop = DesignPressureDrop
        ourCHP.Setpoint.Value = Setpoint
        ourCHP.DesignDeltaT = DesignDeltaT
        ourCHP.HeatPowerRatio.Value = HeatPowerRatio

        ' A fixed duty is written as a value. The sized sentinel instead selects size-fraction
        ' mode with SizeFraction and the optional design condition.
        If (DutyField <> -1) Then
            ourCHP.Duty.Type = TPD.tpdSizedVariable.tpdSizedVariableUseValue
            ourCHP.Duty.Value = DutyField
        Else
            ourCHP.Duty.Type = TPD.tpdSizedVariable.tpdSizedVariableUseSizeFraction
            ourCHP.Duty.SizeFraction = SizeFraction
            If Not Me.DesignCondition Is Nothing Then
                ourCHP.Duty.AddDesignCondition(Me.DesignCondition.TPDObject)
            End If
        End If

        ' Note that Heating maps to the TPD method that uses heating, cooling and DHW loads
        ' together. An unmatched value leaves Duty.Method as TPD already had it.
        Select Case SizeMethod

            Case tpdxEnums.CHPSizeMethod.All
                ourCHP.Duty.Method = TPD.tpdSizeMethod.tpdSizeMethodCHPUseAllLoads
            Case tpdxEnums.CHPSizeMethod.Heating
                ourCHP.Duty.Method = TPD.tpdSizeMethod.tpdSizeMethodCHPUseHeatingCoolingAndDHWLoads
            Case tpdxEnums.CHPSizeMethod.DHW
                ourCHP.Duty.Method = TPD.tpdSizeMethod.tpdSizeMethodCHPUseDHWLoads
            Case tpdxEnums.CHPSizeMethod.Cooling
                ourCHP.Duty.Method = TPD.tpdSizeMethod.tpdSizeMethodCHPUseCoolingLoads
        End Select

        If Not Me.FuelSource Is Nothing Then
            ' Slot 1 receives the fuel source and slot 2 the electricity source.
            ourCHP.SetFuelSource(1, Me.FuelSource.TPDObject)
        End If
        If Not Me.ElecSource Is Nothing Then
            ourCHP.SetFuelSource(2, Me.ElecSource.TPDObject)
        End If

        Dim pdmt As TPD.ProfileDataModifierTable
        ' The base efficiency is set to 1.0 and multiplied by the modifier table, so the profile's
        ' Y values become the effective efficiency. With the default profile, every operating
        ' point gets 1.0 × 90. Clearing modifiers first stops repeated exports to the same CHP
        ' from stacking tables.
        ourCHP.Efficiency.Value = 1.0
        ourCHP.Efficiency.ClearModifiers()
        pdmt = ourCHP.Efficiency.AddModifierTable()
        pdmt.Multiplier = TPD.tpdProfileDataModifierMultiplier.tpdProfileDataModifierMultiplierByModifier
        pdmt.SetVariable(1, TPD.tpdProfileDataVariableType.tpdProfileDataVariableTypeCHPOperatingPoint)
        pdmt.Clear()

        Dim eff As EfficiencyPoint

        For Each eff In EfficiencyProfile
            pdmt.AddPoint(eff.X, eff.Y)
        Next

        ' Stores the TPD object and its GUID, which GetResults and GetDemand cast and read after
        ' the simulation.
        GUID = ourCHP.GUID
        TPDObject = ourCHP

        Return ourCHP


    End Function

    ''' <summary>
    ''' Sums two yearly result series over hours 1 to 8760. Variable 5 is filed as CHP heating
    ''' consumption against FuelSource, and variable 6 as generated electricity against ElecSource.
    ''' Both go into one collection.
    ''' </summary>
    Public Overrides Function GetResults() As Object
        Dim heatingdata As Array
        Dim electricdata As Array

        Dim chp As TPD.CHP = CType(TPDObject, TPD.CHP)
        Dim results As New Collections.ObjectModel.Collection(Of ResultContainer)

        heatingdata = chp.GetResultsData(TPD.tpdResultsPeriod.tpdResultsPeriodYear, TPD.tpdCombinerType.tpdCombinerTypeSum, 5, 1, 8760)
        electricdata = chp.GetResultsData(TPD.tpdResultsPeriod.tpdResultsPeriodYear, TPD.tpdCombinerType.tpdCombinerTypeSum, 6, 1, 8760)

        results.Add(New ResultContainer(Me, ResultCategoryType.CHPHeatingConsumption, Me.FuelSource, heatingdata))
        results.Add(New ResultContainer(Me, ResultCategoryType.CHPGeneratedElec, Me.ElecSource, electricdata))
        Return results

    End Function
    ''' <summary>
    ''' Reads result variable 4 over the same yearly 8760-hour range and files it as heating demand
    ''' with no fuel source attached.
    ''' </summary>
    Public Function GetDemand() As Object
        Dim data As Array

        Dim chp As TPD.CHP = CType(TPDObject, TPD.CHP)
        data = chp.GetResultsData(TPD.tpdResultsPeriod.tpdResultsPeriodYear, TPD.tpdCombinerType.tpdCombinerTypeSum, 4, 1, 8760)

        Return New ResultContainer(Me, ResultCategoryType.HeatingDemand, Nothing, data)
    End Function


    ''' <summary>
    ''' These setters are the callbacks that Serialise hands to SerialiseIndex for the
    ''' reference-typed fields.
    ''' </summary>
    Public Sub SetDesignCondition(ByVal y As DesignCondition)
        DesignConditionField = y
    End Sub
    Public Sub SetFuelSource(ByVal y As FuelSource)
        FuelSourceField = y
    End Sub
    Public Sub SetElecSource(ByVal y As FuelSource)
        ElecSourceField = y
    End Sub

    ''' <summary>
    ''' Base fields are handled first, then each value under a fixed key. Fuel sources and the
    ''' design condition go through SerialiseIndex with the project's plant-room list and a setter,
    ''' so they are referenced rather than serialised inline. ProfileField is handled as a list of
    ''' EfficiencyPoint.
    ''' </summary>
    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        MyBase.Serialise(node)
        node.Serialise("HeatPowerRatio", HeatPowerRatioField)
        node.Serialise("Setpoint", SetpointField)
        node.Serialise("Duty", DutyField)
        node.Serialise("Capacity", CapacityField)
        node.Serialise("DesignDeltaT", DesignDeltaTField)
        node.SerialiseIndex(Of FuelSource)("FuelSource", TheProject.Plantroom.FuelSources, FuelSourceField, AddressOf SetFuelSource)
        node.SerialiseIndex(Of FuelSource)("ElecSource", TheProject.Plantroom.FuelSources, ElecSourceField, AddressOf SetElecSource)
        node.Serialise("PressureDrop", PressureDropField)
        node.Serialise("SizeFraction", SizeFractionField)
        node.Serialise("ProportionDHW", ProportionDHWField)
        node.Serialise("ProportionHeating", ProportionHeatingField)
        node.Serialise(Of EfficiencyPoint)("Profile", ProfileField)
        node.SerialiseIndex(Of DesignCondition)("DesignCondition", TheProject.Plantroom.DesignConditions, DesignConditionField, AddressOf SetDesignCondition)

        node.Serialise("SizeMethod", SizeMethodField)

    End Sub

End Class

''' <summary>
''' Opens the efficiency profile in a modal dialog from the property grid.
''' </summary>
Public Class CHPEditor
    Inherits UITypeEditor

    Public Overloads Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
        Return UITypeEditorEditStyle.Modal
    End Function

    Public Overloads Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object) As Object
        ' Without the editor service, no dialog is shown and the value is returned untouched.
        Dim wfes As IWindowsFormsEditorService = provider.GetService(GetType(IWindowsFormsEditorService))

        If Not wfes Is Nothing Then
            ' value is reached late-bound through its profiles member, so it must be a
            ' CHPProfileObject. The dialog edits that list in place, which is why the same value
            ' object is returned.
            Using frm As New frmCHPEditor(value.profiles)
                wfes.ShowDialog(frm)
            End Using
        End If
        Return value
    End Function

End Class


<System.Runtime.InteropServices.ComVisibleAttribute( _
  False)> _
Public Class SizeCHPCombo
    Inherits GridComboBox

    Private rm As System.Resources.ResourceManager = My.Resources.ResourceManager

    ''' <summary>
    ''' Returns the chosen localized label string, the same text that SizeMethodEx's setter matches
    ''' against.
    ''' </summary>
    Protected Overrides Function GetDataObjectSelected(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Object

        Return ListBox.SelectedItem

    End Function
    ''' <summary>
    ''' Builds the drop-down from the same resource labels SizeMethodEx uses. Cooling appears only
    ''' when the instance's GroupType has the cooling bit, mirroring the setter's check.
    ''' </summary>
    Protected Overrides Sub RetrieveDataList(ByVal context As System.ComponentModel.ITypeDescriptorContext)
        Dim sl As New List(Of String)
        Dim chp As compCHP
        chp = CType(context.Instance, compCHP)


        sl.Add(rm.GetString("LBL_All"))
        sl.Add(rm.GetString("LBL_Heating"))
        sl.Add(rm.GetString("LBL_DHW"))
        If (chp.GroupType And tpdxEnums.GroupType.Cooling) Then
            sl.Add(rm.GetString("LBL_Cooling"))
        End If
        DataList = sl
    End Sub
End Class
