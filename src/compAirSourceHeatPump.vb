' Models an air-source heat pump whose settings are edited as text in a property grid, stored as
' doubles, copied, exported to a TPD plant room and persisted through XmlWrapper. The five duty,
' power and fan-load fields share one sized/value mode. A -1 in any of them makes Sized true, and
' every one of the five getters then shows the Sized label. Any setter that picks a value runs
' RemoveSizing to clear the other -1 markers. Init supplies the defaults from the constructor,
' Clone copies the raw fields, Export branches on Sized, and Serialise writes the raw fields,
' markers included.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Windows.Forms
Imports Microsoft.VisualBasic

Public Class compAirSourceHeatPump
    Inherits compBase

#Region "Constructor"

    ''' <summary>
    ''' Localized labels (Sized, Value, Cooling Only, Heating Only, Not Used) come from here, and
    ''' the setters compare incoming text against the same lookups, so only an exact match of the
    ''' current culture's label selects a mode; any other text is parsed as a number.
    ''' </summary>
    Private rm As Resources.ResourceManager = My.Resources.ResourceManager

    Public Sub New()
        MyBase.New()
        MyBase.Name = rm.GetString("LBL_AirSourceHeatPump")
        ' Runs after the base name is set and leaves HeatDutyField at -1, so a new heat pump
        ' starts in sized mode.
        Init()
    End Sub

#End Region

#Region "Attributes"

    ''' <summary>
    ''' Hidden from the grid; Export attaches it to the cooling capacity only in sized mode, and
    ''' Clone remaps it through the dcs dictionary.
    ''' </summary>
    <Browsable(False)> Public Property DesignCondition() As DesignCondition
        Get
            Return DesignConditionField
        End Get
        Set(ByVal value As DesignCondition)
            DesignConditionField = value
        End Set
    End Property
    Private DesignConditionField As DesignCondition = Nothing

    ''' <summary>
    ''' Hidden from the grid; Export hands this source's TPDObject to the exported heat pump, and
    ''' Clone remaps it through the srcs dictionary.
    ''' </summary>
    <Browsable(False)> Public Property FuelSource() As FuelSource
        Get
            Return FuelSourceField
        End Get
        Set(ByVal value As FuelSource)
            FuelSourceField = value
        End Set
    End Property
    Private FuelSourceField As FuelSource = Nothing

#End Region

    ''' <summary>
    ''' Uses non-short-circuit Or over all five fields, and one -1 anywhere is enough: with the Init
    ''' defaults, HeatDuty -1 and CoolDuty 10000 give True.
    ''' </summary>
    Public ReadOnly Property Sized() As Boolean
        Get
            If HeatDutyField = -1 Or CoolDutyField = -1 Or HeatPowerField = -1 _
            Or CoolPowerField = -1 Or FanLoadField = -1 Then
                Return True
            End If
            'anything on size is as size
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Called after any of the five setters switches to a value. Each remaining -1 marker gets a
    ''' default (5000 for duties, 1000 for powers, 100 for fan load), so Sized becomes False and no
    ''' field exports as -1. Fields already holding numbers are left alone.
    ''' </summary>
    Private Sub RemoveSizing()
        'Set 'Sized as Value if it is being set as a value
        If Me.HeatDutyField = -1 Then Me.HeatDutyField = 5000
        If Me.CoolDutyField = -1 Then Me.CoolDutyField = 5000
        If Me.HeatPowerField = -1 Then Me.HeatPowerField = 1000
        If Me.CoolPowerField = -1 Then Me.CoolPowerField = 1000
        If Me.FanLoadField = -1 Then Me.FanLoadField = 100
    End Sub

#Region " Properties "

    ''' <summary>
    ''' HeatDutyField -1 puts the unit in sized mode, HeatCoolDutyRatioField -2000 is the Not Used
    ''' marker, and both size fractions start at 1.
    ''' </summary>
    Protected Overrides Sub Init()
        HeatDutyField = -1
        CoolDutyField = 10000
        HeatPowerField = 5000
        CoolPowerField = 5000
        FanLoadField = 0
        StandbyPowerField = 0
        TypeField = 0
        HeatCoolDutyRatioField = -2000
        CoolEnergyInputRatioField = 0.5
        HeatEnergyInputRatioField = 0.5
        DutyFanLoadRatioField = 0
        CoolingSizeFractionField = 1
        HeatingSizeFractionField = 1
    End Sub

    ''' <summary>
    ''' -1 here and in the four fields below is the sized marker read by Sized; any other value is a
    ''' fixed amount in the units of the converter's POWER conversion.
    ''' </summary>
    Private HeatDutyField As Double = 0

    'This value is used instead of the TPDObject, so as not to have to load 
    'A2K/TAS for the properties to display correctly
    Private CoolDutyField As Double = 0
    Private HeatPowerField As Double = 0
    Private CoolPowerField As Double = 0
    Private FanLoadField As Double = 0
    Private StandbyPowerField As Double = 0
    ''' <summary>
    ''' Marker values: 0 means cooling only, -1000 heating only, -2000 not used. Numeric entries are
    ''' kept above 0 so they cannot collide with these.
    ''' </summary>
    Private HeatCoolDutyRatioField As Double = 0
    Private CoolEnergyInputRatioField As Double = 0
    Private HeatEnergyInputRatioField As Double = 0
    Private DutyFanLoadRatioField As Double = 0
    Private CoolingSizeFractionField As Double = 0
    Private HeatingSizeFractionField As Double = 0
    ''' <summary>
    ''' Held as an Integer and cast to and from tpdxEnums.ASHPType by ASHPType; Serialise writes the
    ''' integer.
    ''' </summary>
    Private TypeField As Integer = 0

    <OurDisplayName("LBL_Type")> _
    Public Property ASHPType() As tpdxEnums.ASHPType
        Get
            Return CType(TypeField, tpdxEnums.ASHPType)
        End Get
        Set(ByVal value As tpdxEnums.ASHPType)
            TypeField = CInt(value)
        End Set
    End Property

    <Browsable(False)> Public Overrides ReadOnly Property ComponentType() As tpdxEnums.ComponentType
        Get
            ' Replaces the base class's Unassigned value.
            Return tpdxEnums.ComponentType.ASHP
        End Get
    End Property


    <OurDisplayName("LBL_HeatingDuty"), Editor(GetType(SizedCombo), GetType(System.Drawing.Design.UITypeEditor))> Public Property HeatingDuty() As String
        Get
            Dim retVal As String = ""
            ' Checks the shared Sized flag, not just HeatDutyField, so this shows Sized whenever
            ' any of the five fields is -1.
            If Me.Sized Then
                retVal = rm.GetString("LBL_Sized")
            Else
                retVal = converter.GetStringByValue(HeatDutyField, tpdxEnums.ConvType.POWER, 0, -1)
            End If
            Return retVal
        End Get
        Set(ByVal Value As String)
            ' Choosing Sized marks only this field with -1; the other four keep their numbers, and
            ' RemoveSizing leaves those numbers untouched when a value is chosen again.
            If Value = rm.GetString("LBL_Sized") Then
                HeatDutyField = -1
            ElseIf Value = rm.GetString("LBL_Value") Then
                ' Choosing Value resets this field to its default of 5000 before the other markers
                ' are cleared.
                HeatDutyField = 5000
                RemoveSizing()
            Else
                'This is where the default numeric entry is allowed.
                HeatDutyField = converter.GetValueByString(Value, tpdxEnums.ConvType.POWER, -1, 0)
                ' A parsed value of exactly -1 becomes 5000 here, because RemoveSizing treats it
                ' as the sized marker.
                RemoveSizing()
            End If
            ' The other four sized properties change their displayed text with this edit, so the
            ' active grid is redrawn.
            If ActiveGrid IsNot Nothing Then ActiveGrid.Refresh()
        End Set
    End Property

    <OurDisplayName("LBL_HeatingCoolingDutyRatio"), Editor(GetType(HeatPumpRatioCombo), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property HeatCoolDutyRatio() As String
        Get
            ' The three markers are checked before formatting, so a stored 0, -1000 or -2000 shows
            ' as a label rather than a number.
            Select Case HeatCoolDutyRatioField
                Case 0
                    Return rm.GetString("LBL_CoolingOnly")

                Case -1000
                    Return rm.GetString("LBL_HeatingOnly")

                Case -2000
                    Return rm.GetString("LBL_NotUsed")
            End Select
            ' Only positive ratios reach here, formatted with conversion type 0 rather than POWER.
            Return converter.GetStringByValue(HeatCoolDutyRatioField, 0, 0, -1)
        End Get
        Set(ByVal value As String)

            Select Case value
                Case rm.GetString("LBL_CoolingOnly")
                    HeatCoolDutyRatioField = 0
                Case rm.GetString("LBL_HeatingOnly")
                    HeatCoolDutyRatioField = -1000
                Case rm.GetString("LBL_NotUsed")
                    HeatCoolDutyRatioField = -2000
                Case Else
                    HeatCoolDutyRatioField = converter.GetValueByString(value, 0, -1, 0)
                    ' Keeps numeric ratios positive so they never match a marker: typing 0 or
                    ' -1000 as a number stores 1, not Cooling Only or Heating Only.
                    If HeatCoolDutyRatioField <= 0 Then HeatCoolDutyRatioField = 1
            End Select

        End Set
    End Property

    ''' <summary>
    ''' Raw ratio with no unit conversion; Export sends it only in sized mode.
    ''' </summary>
    <OurDisplayName("LBL_CoolingEnergyInputRatio")> _
    Public Property CoolInputRatio() As Double
        Get
            Return CoolEnergyInputRatioField
        End Get
        Set(ByVal Value As Double)
            CoolEnergyInputRatioField = Value
        End Set
    End Property

    ''' <summary>
    ''' Raw ratio with no unit conversion; Export sends it only in sized mode.
    ''' </summary>
    <OurDisplayName("LBL_HeatingEnergyInputRatio")> _
    Public Property HeatInputRatio() As Double
        Get
            Return HeatEnergyInputRatioField
        End Get
        Set(ByVal Value As Double)
            HeatEnergyInputRatioField = Value
        End Set
    End Property

    ''' <summary>
    ''' Raw ratio; Export sends it as the maximum demand fan ratio, in sized mode only.
    ''' </summary>
    <OurDisplayName("LBL_DutyFanLoadRatio")> _
    Public Property DutyFanLoadRatio() As Double
        Get
            Return DutyFanLoadRatioField
        End Get
        Set(ByVal Value As Double)
            DutyFanLoadRatioField = Value
        End Set
    End Property

    ''' <summary>
    ''' Export sends it to the cooling capacity's size fraction in sized mode only; Init sets 1.
    ''' </summary>
    <OurDisplayName("LBL_CoolingSizeFraction")> _
    Public Property CoolingSizeFraction() As Double
        Get
            Return CoolingSizeFractionField
        End Get
        Set(ByVal Value As Double)
            CoolingSizeFractionField = Value
        End Set
    End Property
    ''' <summary>
    ''' Export sends it as the heat size fraction in sized mode only; Init sets 1.
    ''' </summary>
    <OurDisplayName("LBL_HeatingSizeFraction")> _
    Public Property HeatingSizeFraction() As Double
        Get
            Return HeatingSizeFractionField
        End Get
        Set(ByVal Value As Double)
            HeatingSizeFractionField = Value
        End Set
    End Property


    ''' <summary>
    ''' Raw field access used by Export. It is hidden from the grid, which edits the same field
    ''' through StandbyPowerEx.
    ''' </summary>
    <Browsable(False)> _
    Public Property StandbyPower() As Double
        Get
            Return StandbyPowerField
        End Get
        Set(ByVal Value As Double)
            StandbyPowerField = Value
        End Set
    End Property

    ''' <summary>
    ''' Grid view of StandbyPowerField, shown and parsed through the POWER conversion. It is outside
    ''' sized mode, so Export sends it in both modes.
    ''' </summary>
    <OurDisplayName("LBL_StandbyPower")> _
    Public Property StandbyPowerEx() As String
        Get
            Return converter.GetStringByValue(StandbyPowerField, tpdxEnums.ConvType.POWER, 0, -1)
        End Get
        Set(ByVal Value As String)
            StandbyPowerField = converter.GetValueByString(Value, tpdxEnums.ConvType.POWER, -1, 0)
        End Set
    End Property


    ''' <summary>
    ''' Same sized/value pattern as HeatingDuty, applied to CoolDutyField with a default of 5000.
    ''' </summary>
    <Editor(GetType(SizedCombo), GetType(System.Drawing.Design.UITypeEditor))> _
    <OurDisplayName("LBL_CoolingDuty")> _
    Public Property CoolingDuty() As String
        Get
            Dim retVal As String = ""
            If Me.Sized Then
                retVal = rm.GetString("LBL_Sized")
            Else
                retVal = converter.GetStringByValue(CoolDutyField, tpdxEnums.ConvType.POWER, 0, -1)
            End If
            Return retVal
        End Get
        Set(ByVal Value As String)
            If Value = rm.GetString("LBL_Sized") Then
                CoolDutyField = -1
            ElseIf Value = rm.GetString("LBL_Value") Then
                CoolDutyField = 5000
                RemoveSizing()
            Else
                'This is where the default numeric entry is allowed.
                CoolDutyField = converter.GetValueByString(Value, tpdxEnums.ConvType.POWER, -1, 0)
                RemoveSizing()
            End If
            If ActiveGrid IsNot Nothing Then ActiveGrid.Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Same sized/value pattern, applied to HeatPowerField; choosing Value sets 1000.
    ''' </summary>
    <Editor(GetType(SizedCombo), GetType(System.Drawing.Design.UITypeEditor))> _
    <OurDisplayName("LBL_HeatingPower")> _
         Public Property HeatingPower() As String
        Get
            Dim retVal As String = ""
            If Me.Sized Then
                retVal = rm.GetString("LBL_Sized")
            Else
                retVal = converter.GetStringByValue(HeatPowerField, tpdxEnums.ConvType.POWER, 0, -1)
            End If
            Return retVal
        End Get
        Set(ByVal Value As String)
            If Value = rm.GetString("LBL_Sized") Then
                HeatPowerField = -1
            ElseIf Value = rm.GetString("LBL_Value") Then
                HeatPowerField = 1000
                RemoveSizing()
            Else
                'This is where the default numeric entry is allowed.
                HeatPowerField = converter.GetValueByString(Value, tpdxEnums.ConvType.POWER, -1, 0)
                RemoveSizing()
            End If
            If ActiveGrid IsNot Nothing Then ActiveGrid.Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Same sized/value pattern, applied to CoolPowerField; choosing Value sets 1000.
    ''' </summary>
    <Editor(GetType(SizedCombo), GetType(System.Drawing.Design.UITypeEditor))> _
    <OurDisplayName("LBL_CoolingPower")> _
    Public Property CoolingPower() As String
        Get
            Dim retVal As String = ""
            If Me.Sized Then
                retVal = rm.GetString("LBL_Sized")
            Else
                retVal = converter.GetStringByValue(CoolPowerField, tpdxEnums.ConvType.POWER, 0, -1)
            End If
            Return retVal
        End Get
        Set(ByVal Value As String)
            If Value = rm.GetString("LBL_Sized") Then
                CoolPowerField = -1
            ElseIf Value = rm.GetString("LBL_Value") Then
                CoolPowerField = 1000
                RemoveSizing()
            Else
                'This is where the default numeric entry is allowed.
                CoolPowerField = converter.GetValueByString(Value, tpdxEnums.ConvType.POWER, -1, 0)
                RemoveSizing()
            End If
            If ActiveGrid IsNot Nothing Then ActiveGrid.Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Same sized/value pattern, applied to FanLoadField; choosing Value sets 100.
    ''' </summary>
    <OurDisplayName("LBL_FanLoad")> _
    <Editor(GetType(SizedCombo), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property FanLoad() As String
        Get
            Dim retVal As String = ""
            If Me.Sized Then
                retVal = rm.GetString("LBL_Sized")
            Else
                retVal = converter.GetStringByValue(FanLoadField, tpdxEnums.ConvType.POWER, 0, -1)
            End If
            Return retVal
        End Get
        Set(ByVal Value As String)
            If Value = rm.GetString("LBL_Sized") Then
                FanLoadField = -1
            ElseIf Value = rm.GetString("LBL_Value") Then
                FanLoadField = 100
                RemoveSizing()
            Else
                'This is where the default numeric entry is allowed.
                FanLoadField = converter.GetValueByString(Value, tpdxEnums.ConvType.POWER, -1, 0)
                RemoveSizing()
            End If
            If ActiveGrid IsNot Nothing Then ActiveGrid.Refresh()
        End Set
    End Property

#End Region

#Region "Functions"

    Public Overrides Function Clone(ByVal sys As HVACBase, ByVal srcs As Dictionary(Of FuelSource, FuelSource), ByVal dcs As Dictionary(Of DesignCondition, DesignCondition), ByVal grps As Dictionary(Of BaseGroup, BaseGroup)) As compBase
        ' The new instance runs Init in its constructor, then every field is overwritten from this
        ' one, GUID included, so both share an identifier. TPDObject and ParentObject are not
        ' copied and stay Nothing.
        Dim retVal As New compAirSourceHeatPump
        'Virtual Properties
        retVal.Name = Name
        retVal.GroupType = GroupType

        'Properties
        retVal.HeatDutyField = HeatDutyField
        retVal.CoolDutyField = CoolDutyField
        retVal.HeatPowerField = HeatPowerField
        retVal.CoolPowerField = CoolPowerField
        retVal.FanLoadField = FanLoadField
        retVal.StandbyPowerField = StandbyPowerField
        retVal.TypeField = TypeField
        retVal.HeatCoolDutyRatioField = HeatCoolDutyRatioField
        retVal.CoolEnergyInputRatioField = CoolEnergyInputRatioField
        retVal.HeatEnergyInputRatioField = HeatEnergyInputRatioField
        retVal.DutyFanLoadRatioField = DutyFanLoadRatioField
        retVal.CoolingSizeFractionField = CoolingSizeFractionField
        retVal.HeatingSizeFractionField = HeatingSizeFractionField
        retVal.GUID = GUID

        ' Links are remapped so the copy points at the matching cloned object. The dictionary must
        ' contain the key or its indexer throws KeyNotFoundException, and a Nothing map leaves the
        ' link Nothing.
        If Me.DesignCondition IsNot Nothing And dcs IsNot Nothing Then
            retVal.DesignCondition = dcs(Me.DesignCondition)
        End If

        If Me.FuelSource IsNot Nothing And srcs IsNot Nothing Then
            retVal.FuelSource = srcs(Me.FuelSource)
        End If

        Return retVal
    End Function

    Public Overrides Function Export(ByVal obj As Object, ByVal bAdd As Boolean) As Object
        Dim ash As TPD.AirSourceHeatPump
        Dim prm As TPD.PlantRoom

        ' bAdd decides whether obj is a plant room that gets a new heat pump or an existing heat
        ' pump to overwrite.
        If bAdd Then
            prm = CType(obj, TPD.PlantRoom)
            ash = prm.AddAirSourceHeatPump
        Else
            ash = CType(obj, TPD.AirSourceHeatPump)
            prm = ash.GetPlantRoom()
        End If
        ash.Name = Name
        'Properties
        Select Case ASHPType
            Case tpdxEnums.ASHPType.MultiSplit
                ash.Type = TPD.tpdHeatPumpType.tpdMultiSplit
            Case tpdxEnums.ASHPType.SingleSplit
                ash.Type = TPD.tpdHeatPumpType.tpdSingleSplit
            Case tpdxEnums.ASHPType.VRF
                ash.Type = TPD.tpdHeatPumpType.tpdVRF
        End Select

        ash.StandbyPower = StandbyPower

        If FuelSource IsNot Nothing Then
            ' Uses the fuel source's TPDObject as it stands at this moment, so that object needs
            ' to exist before this export runs.
            ash.SetFuelSource(1, FuelSource.TPDObject)
        End If
        ' Sized mode marks cooling capacity as sized and sends the ratios, fractions and design
        ' condition, but not the five duty and power values. Value mode sends those five values
        ' and none of the ratios or fractions.
        If Me.Sized Then
            ash.CoolingCapacity.Type = TPD.tpdSizedVariable.tpdcvSized
            ash.HeatCoolDutyRatio = HeatCoolDutyRatioField
            ash.CoolCapPowRatio = CoolEnergyInputRatioField
            ash.HeatCapPowRatio = HeatEnergyInputRatioField
            ash.MaxDemFanRatio = DutyFanLoadRatioField
            ash.CoolingCapacity.SizeFraction = CoolingSizeFractionField
            ash.HeatSizeFraction = HeatingSizeFractionField
            If DesignCondition() IsNot Nothing Then
                ' The design condition's TPDObject must hold a DesignConditionLoad, or CType
                ' throws.
                ash.CoolingCapacity.AddDesignCondition(CType(DesignCondition.TPDObject, TPD.DesignConditionLoad))
            End If
        Else
            ash.CoolingCapacity.Type = TPD.tpdSizedVariable.tpdcvValue
            ash.CoolingCapacity.Value = CoolDutyField
            ash.CoolingPower.Value = CoolPowerField
            ash.HeatingCapacity.Value = HeatDutyField
            ash.HeatingPower.Value = HeatPowerField
            ash.CondenserFanLoad.Value = FanLoadField
        End If

        ' Reads the GUID back from the exported object and keeps the object itself, so this
        ' component carries the identity and reference of what was exported.
        GUID = CType(ash.GUID, String)
        Me.TPDObject = ash
        Return ash
    End Function

#End Region

    ''' <summary>
    ''' Callback handed to SerialiseIndex; it sets the field directly, bypassing the property.
    ''' </summary>
    Public Sub SetDesignCondition(ByVal y As DesignCondition)
        DesignConditionField = y
    End Sub

    ''' <summary>
    ''' Callback handed to SerialiseIndex for the fuel source link.
    ''' </summary>
    Public Sub SetFuelSource(ByVal y As FuelSource)
        FuelSourceField = y
    End Sub
    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        ' The base writes Name, GUID and GroupType first, then the raw fields follow. Sized
        ' markers (-1) and ratio markers (0, -1000, -2000) are stored as plain numbers, and the
        ' tag names are the stored format.
        MyBase.Serialise(node)
        node.Serialise("HeatDuty", HeatDutyField)
        node.Serialise("CoolDuty", CoolDutyField)
        node.Serialise("HeatPower", HeatPowerField)
        node.Serialise("CoolPower", CoolPowerField)
        node.Serialise("FanLoad", FanLoadField)
        node.Serialise("StandbyPower", StandbyPowerField)

        node.Serialise("HeatCoolDutyRatio", HeatCoolDutyRatioField)
        node.Serialise("CoolEnergyInputRatio", CoolEnergyInputRatioField)
        node.Serialise("HeatEnergyInputRatio", HeatEnergyInputRatioField)
        node.Serialise("DutyFanLoadRatio", DutyFanLoadRatioField)
        node.Serialise("CoolingSizeFraction", CoolingSizeFractionField)
        node.Serialise("HeatingSizeFraction", HeatingSizeFractionField)
        node.Serialise("Type", TypeField)
        ' Links are stored by position in the project's plant room lists rather than inline. The
        ' setter is passed so that SerialiseIndex has a way to assign the field.
        node.SerialiseIndex(Of DesignCondition)("DesignCondition", theProject.Plantroom.DesignConditions, DesignConditionField, AddressOf SetDesignCondition)
        node.SerialiseIndex(Of FuelSource)("FuelSource", theProject.Plantroom.FuelSources, FuelSourceField, AddressOf SetFuelSource)
    End Sub
End Class
