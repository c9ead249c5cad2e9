''' <summary>
''' Models a zone-side component with a duty (where -1 means sized), a size fraction, a design
''' condition and one linked group. That group may be a heat, electric or fuel group. Duty and
''' SizeFractionEx present the numbers to the property grid as converter-formatted strings, while
''' DutyValue gives callers a plain number. Serialise stores the group under a key that names its
''' kind, and linked objects as indices into the project's plant room lists.
''' </summary>
Public Class compZoneObj
    Inherits compBase

    Private DutyField As Double = -1
    Private GroupField As BaseGroup = Nothing
    Private SizeFractionField As Double = 1
    Private designConditionField As DesignCondition = Nothing
    Private rm As Resources.ResourceManager = My.Resources.ResourceManager
    Public Sub New()
        MyBase.new()
        Init()
    End Sub
    Public Sub New(ByVal sys As HVACBase)
        MyBase.new()
        ' ParentObject is set before Init, so anything Init does can already see the owning
        ' system.
        ParentObject = sys
        Init()
    End Sub
    Protected Overrides Sub Init()
    End Sub
    <OurDisplayName("LBL_Duty"), System.ComponentModel.Editor(GetType(SizedCombo), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property Duty() As String
        Get
            Dim tmp As String = ""
            If DutyField = -1 Then
                tmp = rm.GetString("LBL_Sized")
            Else
                tmp = tPDxGlobals.Converter.GetStringByValue(DutyField, tpdxEnums.ConvType.POWER, 0, -1)
            End If
            Return tmp
        End Get
        Set(ByVal value As String)
            ' The rules match the chiller's duty: Systems and NPOStudio take the Sized label, the
            ' Value label (which stores 5000) or a power string. UKBRStudio forces sized, and
            ' other clients change nothing.
            Select Case tpdxGlobals.LaunchClient
                Case tpdxEnums.LaunchClientType.Systems, tpdxEnums.LaunchClientType.NPOStudio
                    If value = rm.GetString("LBL_Sized") = True Then
                        DutyField = -1
                    ElseIf value = rm.GetString("LBL_Value") = True Then
                        'just set it to some value
                        DutyField = 5000
                    Else
                        DutyField = tPDxGlobals.Converter.GetValueByString(value, tpdxEnums.ConvType.POWER, -1, 0)
                    End If
                Case tpdxEnums.LaunchClientType.UKBRStudio
                    DutyField = -1
            End Select

        End Set
    End Property
    <System.ComponentModel.Browsable(False)> _
Public ReadOnly Property DutyValue() As Double
        Get
            ' A sized duty counts as zero. DutyField -1 returns 0, and 2500 returns 2500.
            If DutyField = -1 Then Return 0
            Return DutyField
        End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public Overridable Property Group() As BaseGroup
        Get
            Return GroupField
        End Get
        Set(ByVal value As BaseGroup)
            GroupField = value
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public Property DesignCondition() As DesignCondition
        Get
            Return designConditionField
        End Get
        Set(ByVal value As DesignCondition)
            designConditionField = value
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public Property SizeFraction() As Double
        Get
            Return SizeFractionField
        End Get
        Set(ByVal value As Double)
            SizeFractionField = value
        End Set
    End Property
    <OurDisplayName("LBL_SizeFraction")> _
    Public Property SizeFractionEx() As String
        Get
            ' The size fraction is shown as a factor and defaults to 1.
            Return tpdxGlobals.Converter.GetStringByValue(SizeFractionField, tpdxEnums.ConvType.FACTOR, 0, -1)
        End Get
        Set(ByVal value As String)
            SizeFractionField = tpdxGlobals.Converter.GetValueByString(value, tpdxEnums.ConvType.FACTOR, -1, 0)
        End Set
    End Property
    Public Sub SetDesignCondition(ByVal y As DesignCondition)
        designConditionField = y
    End Sub
    ''' <summary>
    ''' This setter, like SetDesignCondition, is passed to SerialiseIndex so reading can assign the
    ''' resolved object.
    ''' </summary>
    Public Sub SetGroup(ByVal y As BaseGroup)
        GroupField = y
    End Sub

    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        MyBase.Serialise(node)
        ' The raw field is stored, so -1 round-trips as sized without going through the localised
        ' label.
        node.Serialise("Duty", DutyField)
        If node.Type = XmlWrapper.WRType.Write Then
            ' On writing, the key comes from the group's runtime type. A group of none of these
            ' three types, or no group, writes no group key at all.
            If TypeOf (GroupField) Is HeatGroup Then
                node.SerialiseIndex(Of HeatGroup)("HeatGroup", tpdxGlobals.TheProject.Plantroom.HeatGroups, GroupField, AddressOf SetGroup)
            ElseIf TypeOf (GroupField) Is ElecGroup Then
                node.SerialiseIndex(Of ElecGroup)("ElecGroup", tpdxGlobals.TheProject.Plantroom.ElectricGroups, GroupField, AddressOf SetGroup)
            ElseIf TypeOf (GroupField) Is FuelGroup Then
                node.SerialiseIndex(Of FuelGroup)("FuelGroup", tpdxGlobals.TheProject.Plantroom.FuelGroups, GroupField, AddressOf SetGroup)
            End If
        Else
            ' On reading, the heat group is tried first, then the electric and the fuel key, each
            ' only if no group was resolved, so GroupField must be Nothing when loading starts.
            node.SerialiseIndex(Of HeatGroup)("HeatGroup", tpdxGlobals.TheProject.Plantroom.HeatGroups, GroupField, AddressOf SetGroup)
            If GroupField Is Nothing Then
                node.SerialiseIndex(Of ElecGroup)("ElecGroup", tpdxGlobals.TheProject.Plantroom.ElectricGroups, GroupField, AddressOf SetGroup)
            End If
            If GroupField Is Nothing Then
                node.SerialiseIndex(Of FuelGroup)("FuelGroup", tpdxGlobals.TheProject.Plantroom.FuelGroups, GroupField, AddressOf SetGroup)
            End If
        End If
        node.Serialise("SizeFraction", SizeFractionField)
        ' This key is spelt with a lower-case d, unlike the chiller's, and reading uses the same
        ' spelling.
        node.SerialiseIndex(Of DesignCondition)("designCondition", tpdxGlobals.TheProject.Plantroom.DesignConditions, designConditionField, AddressOf SetDesignCondition)

    End Sub

End Class
