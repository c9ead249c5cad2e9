' Models a chilled beam zone component and writes it to a TPD ChilledBeam object. It holds cooling
' settings, plus heating settings used when the type is active with heating, and edits them
' through localized property-grid strings. Duties use -1 as the sized marker. The string
' properties translate between that marker and the localized Sized label, and Export compares
' against that label to choose sized or fixed values. In the UKBRStudio launch client, assigning a
' cool or heat group also updates the parent system's regulations object. Serialise writes plain
' values directly, and writes group and design-condition references with the plantroom lists they
' belong to and the Set methods as callbacks.
Imports TPD
Imports System.ComponentModel
Imports System.Xml.Serialization

Public Class compChilledBeam
    Inherits compBase

    ''' <summary>
    ''' Stored as an Integer and compared against tpdxEnums.ChilledBeamType values; both the Type
    ''' property and Export switch on it.
    ''' </summary>
    Private typeField As Integer = 0            ' Active = 1

    ' the most recent passive version has an induction ratio directy from the manufacturer data and only has cooling and no heating
    Private inductionRatioField As Double = 4.5

    Private BypassFactorField As Double = 0.1
    ''' <summary>
    ''' -1 marks the cooling duty as sized, and any other number is a fixed power value; Duty,
    ''' Export and Clone all rely on this marker.
    ''' </summary>
    Private DutyField As Double = -1
    Private sizeFractionField As Double = 1.0
    Private CoolGroupField As CoolGroup = Nothing
    Private designConditionField As DesignCondition = Nothing

    ' these are used to hold heating
    ' duty info for when active beams can also provide heating
    ' they all must be hidden because they can only be accessed
    ' through a combo edit.

    Private HeatingDutyField As Double = -1
    ''' <summary>
    ''' Used only in Export, for ActiveWithHeating beams whose heating duty is sized, and only
    ''' outside UKBRStudio.
    ''' </summary>
    Private HeatingSizeFractionField As Double = 1.0
    Private HeatingGroupField As HeatGroup = Nothing
    Private HeatingDesignConditionField As DesignCondition = Nothing

    ''' <summary>
    ''' Supplies the localized labels; the Type and Duty setters match incoming strings against
    ''' these same labels, so text in another language or spelling matches no case.
    ''' </summary>
    Private rm As System.Resources.ResourceManager = My.Resources.Resources.ResourceManager

    Public Sub New()
        MyBase.New()
        Init()
    End Sub

    ''' <summary>
    ''' ParentObject is assigned before Init runs, and the group setters read it in UKBRStudio.
    ''' </summary>
    Public Sub New(sys As HVACBase)
        MyBase.New()
        ParentObject = sys
        Init()
    End Sub

    <Browsable(False)>
    Public Overrides ReadOnly Property ComponentType As tpdxEnums.ComponentType
        Get
            Return tpdxEnums.ComponentType.ChilledBeam
        End Get
    End Property

    <OurDisplayName("LBL_Type"), Editor(GetType(ChilledBeamTypeCombo), GetType(System.Drawing.Design.UITypeEditor))>
    Public Property Type As String
        Get
            ' Returns an empty string when typeField holds a value that none of the three cases
            ' matches.
            Dim str As String = ""
            Select Case typeField
                Case tpdxEnums.ChilledBeamType.Active
                    str = rm.GetString("LBL_Active")
                Case tpdxEnums.ChilledBeamType.Passive
                    str = rm.GetString("LBL_Passive")
                Case tpdxEnums.ChilledBeamType.ActiveWithHeating
                    str = rm.GetString("LBL_ActiveWithHeating")
            End Select
            Return str
        End Get
        Set(value As String)
            ' Cases compare against the localized labels; an unmatched string leaves typeField
            ' unchanged, but Init still runs afterwards.
            Select Case value
                Case rm.GetString("LBL_Active")
                    typeField = CInt(tpdxEnums.ChilledBeamType.Active)
                Case rm.GetString("LBL_Passive")
                    typeField = CInt(tpdxEnums.ChilledBeamType.Passive)
                Case rm.GetString("LBL_ActiveWithHeating")
                    typeField = CInt(tpdxEnums.ChilledBeamType.ActiveWithHeating)
            End Select
            Me.Init()
        End Set
    End Property

    <OurDisplayName("LBL_InductionRatio")>
    Public Property InductionRatio As Double
        Get
            Return inductionRatioField
        End Get
        Set(value As Double)
            inductionRatioField = value
            ' Changing the ratio also reruns Init, as a type change does.
            Me.Init()
        End Set
    End Property

    <Browsable(False)>
    Public Property BypassFactor As Double
        Get
            Return BypassFactorField
        End Get
        Set(value As Double)
            BypassFactorField = value
        End Set
    End Property

    <OurDisplayName("LBL_BypassFactor")>
    Public Property BypassFactorConv As String
        Get
            Dim str As String = ""
            ' Formatting and parsing both go through the shared Converter, with the same converter
            ' code in the getter and the setter.
            str = Converter.GetStringByValue(BypassFactorField, 201, 0, -1)
            Return str
        End Get
        Set(value As String)
            Dim d As Double = Converter.GetValueByString(value, 201, -1, 0)
            BypassFactorField = d
        End Set
    End Property

    <OurDisplayName("LBL_Duty"), Editor(GetType(SizedCombo), GetType(System.Drawing.Design.UITypeEditor))>
    Public Property Duty As String
        Get
            Dim str As String = ""
            ' -1 is shown as the localized Sized label instead of a number; for example, DutyField
            ' 3500 is formatted as a power value.
            If DutyField = -1 Then
                str = rm.GetString("LBL_Sized")
            Else
                str = Converter.GetStringByValue(DutyField, tpdxEnums.ConvType.POWER, 0, -1)
            End If
            Return str
        End Get

        Set(value As String)
            ' Only Systems and NPOStudio accept an edited duty: Sized stores -1, Value seeds a
            ' fixed 5000, and any other text is parsed as power. UKBRStudio always forces sizing,
            ' and other launch clients leave DutyField untouched.
            Select Case LaunchClient
                Case tpdxEnums.LaunchClientType.Systems, tpdxEnums.LaunchClientType.NPOStudio
                    If value = rm.GetString("LBL_Sized") Then
                        DutyField = -1
                    ElseIf value = rm.GetString("LBL_Value") Then
                        DutyField = 5000
                    Else
                        DutyField = Converter.GetValueByString(value, tpdxEnums.ConvType.POWER, -1, 0)
                    End If
                Case tpdxEnums.LaunchClientType.UKBRStudio
                    DutyField = -1
            End Select
        End Set
    End Property

    <Browsable(False)>
    Public Property SizeFraction As Double
        Get
            Return sizeFractionField
        End Get
        Set(value As Double)
            sizeFractionField = value
        End Set
    End Property

    ''' <summary>
    ''' Text form of sizeFractionField, converted as a FACTOR; Export sends this number only for
    ''' sized cooling duties outside UKBRStudio.
    ''' </summary>
    <OurDisplayName("LBL_SizeFraction")>
    Public Property SizeFractionEx As String
        Get
            Return Converter.GetStringByValue(sizeFractionField, tpdxEnums.ConvType.FACTOR, 0, -1)
        End Get
        Set(value As String)
            sizeFractionField = Converter.GetValueByString(value, tpdxEnums.ConvType.FACTOR, -1, 0)
        End Set
    End Property

    <Browsable(False)>
    Public Property CoolGroup As CoolGroup
        Get
            Return CoolGroupField
        End Get
        Set(value As CoolGroup)
            CoolGroupField = value
            ' In UKBRStudio the parent's regulations object must be a BRUKL_System, or DirectCast
            ' throws. Its cooling circuit is cleared, or set from the group's own regulations
            ' object, so that the two stay in step.
            If LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
                If value Is Nothing Then
                    Dim reg As BRUKL_System = DirectCast(ParentObject.RegsObject, BRUKL_System)
                    reg.BRUKL_CoolCirc = Nothing
                Else
                    Dim reg As BRUKL_System = DirectCast(ParentObject.RegsObject, BRUKL_System)
                    reg.BRUKL_CoolCirc = DirectCast(value.RegsObject, BRUKL_CoolCirc)
                End If
            End If
        End Set
    End Property

    <Browsable(False)>
    Public Property DesignCondition As DesignCondition
        Get
            Return designConditionField
        End Get
        Set(value As DesignCondition)
            designConditionField = value
        End Set
    End Property

    ''' <summary>
    ''' Uses the same -1 sized marker, Value seed of 5000 and launch-client rules as Duty, applied
    ''' to HeatingDutyField.
    ''' </summary>
    <Browsable(False)>
    Public Property HeatingDuty As String
        Get
            Dim str As String = ""
            If HeatingDutyField = -1 Then
                str = rm.GetString("LBL_Sized")
            Else
                str = Converter.GetStringByValue(HeatingDutyField, tpdxEnums.ConvType.POWER, 0, -1)
            End If
            Return str
        End Get

        Set(value As String)
            Select Case LaunchClient
                Case tpdxEnums.LaunchClientType.Systems, tpdxEnums.LaunchClientType.NPOStudio
                    If value = rm.GetString("LBL_Sized") Then
                        HeatingDutyField = -1
                    ElseIf value = rm.GetString("LBL_Value") Then
                        HeatingDutyField = 5000
                    Else
                        HeatingDutyField = Converter.GetValueByString(value, tpdxEnums.ConvType.POWER, -1, 0)
                    End If
                Case tpdxEnums.LaunchClientType.UKBRStudio
                    HeatingDutyField = -1
            End Select
        End Set
    End Property

    <Browsable(False)>
    Public Property HeatingDesignCondition As DesignCondition
        Get
            Return HeatingDesignConditionField
        End Get
        Set(value As DesignCondition)
            HeatingDesignConditionField = value
        End Set
    End Property

    <Browsable(False)>
    Public Property HeatingSizeFraction As Double
        Get
            Return HeatingSizeFractionField
        End Get
        Set(value As Double)
            HeatingSizeFractionField = value
        End Set
    End Property

    <Browsable(False)>
    Public Property HeatingGroup As HeatGroup
        Get
            Return HeatingGroupField
        End Get
        Set(value As HeatGroup)
            HeatingGroupField = value
            ' Mirrors the CoolGroup setter for heating: in UKBRStudio the parent BRUKL_System's
            ' heating circuit follows the assigned group.
            If LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
                If value Is Nothing Then
                    Dim reg As BRUKL_System = DirectCast(ParentObject.RegsObject, BRUKL_System)
                    reg.BRUKL_HeatCirc = Nothing
                Else
                    Dim reg As BRUKL_System = DirectCast(ParentObject.RegsObject, BRUKL_System)
                    reg.BRUKL_HeatCirc = DirectCast(value.RegsObject, BRUKL_HeatCirc)
                End If
            End If
        End Set
    End Property

    Public Overrides Function Clone(sys As HVACBase, srcs As System.Collections.Generic.Dictionary(Of FuelSource, FuelSource),
                                        dcs As System.Collections.Generic.Dictionary(Of DesignCondition, DesignCondition),
                                        grps As System.Collections.Generic.Dictionary(Of BaseGroup, BaseGroup)) As compBase
        ' ParentObject is set in the initializer, so the CoolGroup setter below can reach sys when
        ' running in UKBRStudio.
        Dim o As New compChilledBeam With {.GroupType = GroupType, .GUID = GUID, .Name = Name, .ParentObject = sys}

        ' Type and InductionRatio go through their setters, so Init runs on the copy each time.
        ' DutyField is copied directly, which keeps the -1 marker and skips the launch-client
        ' rules in the Duty setter.
        o.Type = Type
        o.InductionRatio = InductionRatio
        o.BypassFactor = BypassFactor
        o.DutyField = DutyField
        o.SizeFraction = SizeFraction

        ' References are remapped to the clone's counterparts; a key missing from dcs or grps
        ' makes the dictionary lookup throw KeyNotFoundException.
        If Not DesignCondition Is Nothing And Not dcs Is Nothing Then
            o.DesignCondition = dcs(DesignCondition)
        End If

        If Not CoolGroup Is Nothing And Not grps Is Nothing Then
            o.CoolGroup = DirectCast(grps(CoolGroup), CoolGroup)
        End If

        Return o
    End Function

    Public Overrides Function Export(obj As Object, bAdd As Boolean) As Object
        Dim cb As TPD.ChilledBeam = Nothing
        ' With bAdd, obj is a TPD.SystemZone and a new beam is added to it; otherwise obj must
        ' already be the TPD.ChilledBeam to update.
        If bAdd = True Then
            Dim comp As TPD.SystemZone = obj
            cb = comp.AddChilledBeam
        Else
            cb = obj
        End If
        If Not CoolGroup Is Nothing Then
            cb.SetCoolingGroup(CoolGroup.TPDObject)
        End If

        ' Compares the formatted string with the Sized label, which matches exactly when DutyField
        ' is -1. For example, DutyField -1 exports a sized duty, while 4000 exports Value 4000.
        If Duty = rm.GetString("LBL_Sized") Then
            cb.CoolingDuty.Type = TPD.tpdSizedVariable.tpdSizedValue_Sized

            ' Under UKBRStudio the size fraction is not written, so the TPD object keeps whatever
            ' fraction it already holds.
            If LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then
                cb.CoolingDuty.SizeFraction = sizeFractionField
            End If

            If Not DesignCondition Is Nothing Then
                cb.CoolingDuty.AddDesignCondition(DesignCondition.TPDObject)
            End If
        Else
            cb.CoolingDuty.Type = TPD.tpdSizedVariable.tpdSizedValue_Value
            cb.CoolingDuty.Value = DutyField
        End If

        cb.BypassFactor.Value = BypassFactor

        ' Passive beams are centred in the zone and both active kinds sit on the perimeter; any
        ' other typeField value leaves ZonePosition as it was.
        Select Case CType(typeField, tpdxEnums.ChilledBeamType)
            Case tpdxEnums.ChilledBeamType.Passive
                cb.ZonePosition = TPD.tpdZoneComponentPosition.tpdCentred

            Case tpdxEnums.ChilledBeamType.Active, tpdxEnums.ChilledBeamType.ActiveWithHeating
                cb.ZonePosition = TPD.tpdZoneComponentPosition.tpdPerimeter
        End Select

        cb.DesignFlowType = TPD.tpdFlowRateType.tpdDesign_Heating
        ' The heating group and heating duty are exported only for ActiveWithHeating, with Flags
        ' set to 1; the branch follows the same sized-or-value rules as cooling.
        If typeField = CInt(tpdxEnums.ChilledBeamType.ActiveWithHeating) Then
            cb.Flags = 1
            If Not HeatingGroup Is Nothing Then
                cb.SetHeatingGroup(HeatingGroup.TPDObject)
            End If
            If HeatingDuty = rm.GetString("LBL_Sized") Then
                cb.HeatingDuty.Type = TPD.tpdSizedVariable.tpdSizedValue_Sized

                If LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then
                    cb.HeatingDuty.SizeFraction = HeatingSizeFractionField
                End If

                If Not HeatingDesignCondition Is Nothing Then
                    cb.HeatingDuty.AddDesignCondition(HeatingDesignCondition.TPDObject)
                End If
            Else
                cb.HeatingDuty.Type = TPD.tpdSizedVariable.tpdSizedValue_Value
                cb.HeatingDuty.Value = HeatingDutyField
            End If
        End If
        ' The TPD object's GUID is copied back, so this component records the identity of the
        ' object it was written to.
        GUID = cb.GUID
        Return cb
    End Function

    ''' <summary>
    ''' These Set methods assign fields directly, bypassing the property setters and their
    ''' UKBRStudio regulations updates; Serialise passes them as callbacks.
    ''' </summary>
    Public Sub SetDesignCondition(y As DesignCondition)
        designConditionField = y
    End Sub

    Public Sub SetCoolGroup(y As CoolGroup)
        CoolGroupField = y
    End Sub

    Public Sub SetHeatingGroup(y As HeatGroup)
        HeatingGroupField = y
    End Sub

    Public Sub SetHeatingDesignCondition(y As DesignCondition)
        HeatingDesignConditionField = y
    End Sub

    Public Overrides Sub Serialise(node As XmlWrapper)
        MyBase.Serialise(node)
        ' The element names here define the stored format, so renaming a key would change what is
        ' written.
        node.Serialise("type", typeField)
        node.Serialise("inductionRatio", inductionRatioField)
        node.Serialise("BypassFactor", BypassFactorField)
        node.Serialise("Duty", DutyField)
        node.Serialise("sizeFraction", sizeFractionField)
        ' Each reference is passed together with the plantroom list it belongs to and a Set method
        ' callback, so it depends on TheProject.Plantroom being available.
        node.SerialiseIndex("CoolGroup", TheProject.Plantroom.CoolGroups, CoolGroupField, AddressOf SetCoolGroup)
        node.SerialiseIndex("designCondition", TheProject.Plantroom.DesignConditions, designConditionField, AddressOf SetDesignCondition)

        node.Serialise("HeatingDuty", HeatingDutyField)
        node.Serialise("HeatingSizeFraction", HeatingSizeFractionField)
        node.SerialiseIndex("HeatingGroup", TheProject.Plantroom.HeatGroups, HeatingGroupField, AddressOf SetHeatingGroup)
        node.SerialiseIndex("HeatingDesignCondition", TheProject.Plantroom.DesignConditions, HeatingDesignConditionField, AddressOf SetHeatingDesignCondition)

    End Sub

End Class
