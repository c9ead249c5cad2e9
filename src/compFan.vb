' Models a fan whose design flow can be entered as an absolute flow, a flow per floor area, air
' changes per hour, or as sized. Every entry mode converts to and from one stored flow, using the
' parent's zone area or volume. Efficiency, heat gain factor, pressure (also shown as SFP) and
' sizing settings are edited as text through Converter. Init links the fan to a shared fans
' electrical group in the plant room. Export writes the values and a fixed part-load curve to a
' TPD fan, and FanTypeItem is the grid item for the flow mode.
Imports System.Drawing.Design
Imports System.ComponentModel
Imports System.Windows.Forms.Design

Public Class compFan
    Inherits compBase
    ''' <summary>
    ''' Init does not run here, so values keep their field defaults (efficiency 0, pressure 0) and
    ''' no electrical group is linked; Clone relies on this and copies every value afterwards.
    ''' </summary>
    Sub New()

    End Sub

    Private rm As System.Resources.ResourceManager = My.Resources.ResourceManager

    ''' <summary>
    ''' The three flags have no public setters: ShowFlow, IsStaticSizing and IsFreshAir expose them
    ''' read-only, and Clone copies them.
    ''' </summary>
    Sub New(ByVal sys As HVACBase, ByVal showFlow As Boolean, ByVal allowSized As Boolean, ByVal isFreshAir As Boolean)
        ParentObject = sys
        showFlowField = showFlow
        allowSizedField = allowSized
        isFreshAirField = isFreshAir
        Init()
    End Sub

    ''' <summary>
    ''' This one stored flow sits behind every entry mode; the per-area and air-change figures are
    ''' computed from it on demand and never stored.
    ''' </summary>
    Private FlowRateField As Double = 0.0
    Private EfficiencyField As Double = 0.0
    Private HeatGainFactorField As Double = 0.0
    Private PressureField As Double = 0.0
    Private ElecGroupField As ElecGroup = Nothing
    ''' <summary>
    ''' The fan type and size method are held as plain integers and converted to and from their
    ''' enums by the properties, which is also how Serialise writes them.
    ''' </summary>
    Private FanTypeField As Integer = 0
    Private SizeFractionField As Double = 1.0
    Private SizeMethodField As Integer = 0
    Private showFlowField As Boolean = False
    Private allowSizedField As Boolean = False
    Private isFreshAirField As Boolean = False
    ''' <summary>
    ''' The 8.0 default matches the DefaultValue attribute on SizingDeltaT.
    ''' </summary>
    Private SizingDeltaTField As Double = 8.0

    ''' <summary>
    ''' Sets pressure 1000 (SFP 1) and efficiency 1, then looks for a plant room electrical group
    ''' named with the localised fans label. It reuses the first match or creates and adds a new
    ''' one, so fans initialised against one project share a group while its name is unchanged.
    ''' </summary>
    Protected Overrides Sub Init()
        Dim e As ElecGroup = Nothing

        FlowRate = 0
        Efficiency = 1
        HeatGainFactor = 0
        Pressure = 1000
        Name = rm.GetString("LBL_Fan")
        ' Without a loaded project the group lookup is skipped and ElecGroup stays Nothing.
        If TheProject Is Nothing Then Return
        For Each eg As ElecGroup In TheProject.Plantroom.ElectricGroups
            If eg.Name = rm.GetString("LBL_ElectricalGroupFans") Then
                e = eg
                Exit For
            End If
        Next

        If e Is Nothing Then
            e = New ElecGroup()
            e.Name = rm.GetString("LBL_ElectricalGroupFans")
            TheProject.Plantroom.ElectricGroups.Add(e)
        End If
        ElecGroup = e
    End Sub

    ''' <summary>
    ''' Notional resets only efficiency and heat gain factor; flow, pressure and sizing settings
    ''' keep their values.
    ''' </summary>
    Public Overrides Sub InitSpecial(ByVal type As tpdxEnums.InitType)
        Select Case type
            Case tpdxEnums.InitType.Notional
                Efficiency = 1
                HeatGainFactor = 0

        End Select
    End Sub

    <Browsable(False)>
    Public Overrides ReadOnly Property ComponentType() As tpdxEnums.ComponentType
        Get
            Return tpdxEnums.ComponentType.Fan
        End Get
    End Property

    <Browsable(False)>
    Public Property SizeFraction() As Double
        Get
            Return SizeFractionField
        End Get
        Set(ByVal value As Double)
            SizeFractionField = value
        End Set
    End Property
    <OurDisplayName("LBL_SizeFraction")>
    Public Property SizeFractionEx() As String
        Get
            Return Converter.GetStringByValue(SizeFractionField, tpdxEnums.ConvType.FACTOR, 0, -1)
        End Get
        Set(ByVal value As String)
            SizeFractionField = Converter.GetValueByString(value, tpdxEnums.ConvType.FACTOR, -1, 0)
        End Set
    End Property
    <Browsable(False)>
    Public Property FanType() As tpdxEnums.FanType
        Get
            Return FanTypeField
        End Get
        Set(ByVal value As tpdxEnums.FanType)
            FanTypeField = value
        End Set
    End Property
    ''' <summary>
    ''' The custom combo editor hands back a FanTypeItem, so the setter casts to it. The grid that
    ''' the item carries is refreshed only when the mode actually changes.
    ''' </summary>
    <OurDisplayName("LBL_FlowRateUnits")>
    <Editor(GetType(FanTypeCombo), GetType(UITypeEditor))>
    Public Property FanTypeEx() As Object
        Get
            ' No grid is passed because the item is used here only for its text.
            Dim item As New FanTypeItem(FanTypeField, Nothing)
            Return item.ToString()
        End Get
        Set(ByVal value As Object)
            Dim item As FanTypeItem = CType(value, FanTypeItem)

            If FanTypeField <> item.Type Then
                FanTypeField = item.Type
                item.RefreshGrid()
            End If
        End Set
    End Property
    <Browsable(False)>
    Public Property TerminalFanSizeType() As tpdxEnums.FanSizeMethod
        Get
            Return SizeMethodField
        End Get
        Set(ByVal value As tpdxEnums.FanSizeMethod)
            SizeMethodField = value
        End Set
    End Property
    <Editor(GetType(TerminalFanSizeTypeCombo), GetType(UITypeEditor))>
    <OurDisplayName("LBL_SizeMethod")>
    Public Property TerminalFanSizeTypeEx() As String
        Get
            ' Maps the stored method to its localised label; an unrecognised method returns -1,
            ' which becomes the text "-1".
            Select Case TerminalFanSizeType
                Case tpdxEnums.FanSizeMethod.MinFreshAir
                    Return rm.GetString("LBL_MinimumFreshAir")

                Case tpdxEnums.FanSizeMethod.DeltaT
                    Return rm.GetString("LBL_DeltaT")
                Case Else
                    Return -1
            End Select
        End Get
        Set(ByVal value As String)
            ' The text is matched against the same labels the getter returns. Unmatched text
            ' leaves t at the enum's zero value. The grid refreshes only when the stored method
            ' changes.
            Dim t As tpdxEnums.FanSizeMethod
            Select Case value
                Case rm.GetString("LBL_MinimumFreshAir")
                    t = tpdxEnums.FanSizeMethod.MinFreshAir

                Case rm.GetString("LBL_DeltaT")
                    t = tpdxEnums.FanSizeMethod.DeltaT
            End Select
            If TerminalFanSizeType <> t Then
                TerminalFanSizeType = t
                If Not (ActiveGrid Is Nothing) Then
                    ActiveGrid.Refresh()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Shows the stored flow in the form chosen by FanType: the Sized label, the flow itself, flow
    ''' divided by floor area, or air changes per hour. For an HVACSystem parent, area or volume is
    ''' summed over all its zones; any other parent uses its own Zone. Example: a stored 500 with
    ''' zones totalling 600 of volume shows 500 / 1000 / 600 * 3600 = 3.
    ''' </summary>
    <Editor(GetType(SizedCombo), GetType(UITypeEditor))>
    <OurDisplayName("LBL_DesignFlowRate")>
    Public Property FlowRateConv() As String
        Get
            Dim buf As String = ""
            ' There is no Case Else, so an unlisted fan type shows the empty string.
            Select Case FanType
                Case tpdxEnums.FanType.Sized
                    buf = rm.GetString("LBL_Sized")
                Case tpdxEnums.FanType.LitrePerSecForced, tpdxEnums.FanType.LitrePerSec
                    buf = Converter.GetStringByValue(FlowRateField, tpdxEnums.ConvType.FLOW, 0, -1)
                Case tpdxEnums.FanType.LitrePerSecPerMetreSq
                    If TypeOf (ParentObject) Is HVACSystem Then
                        Dim hvac As HVACSystem = CType(ParentObject, HVACSystem)
                        Dim total As Double = 0
                        For Each z As Zone In hvac.Zones
                            total += z.Area
                        Next
                        ' If the zones total zero area, the Double division gives infinity or NaN
                        ' rather than throwing; the same holds for volume below.
                        buf = Converter.GetStringByValue(FlowRateField / total, tpdxEnums.ConvType.FLOWPERAREA, 0, -1)
                    Else
                        buf = Converter.GetStringByValue(FlowRateField / ParentObject.Zone.Area, tpdxEnums.ConvType.FLOWPERAREA, 0, -1)
                    End If
                Case tpdxEnums.FanType.AirChangesPerHour
                    If TypeOf (ParentObject) Is HVACSystem Then
                        Dim hvac As HVACSystem = CType(ParentObject, HVACSystem)
                        Dim total As Double = 0
                        For Each z As Zone In hvac.Zones
                            total += z.Volume
                        Next
                        buf = Converter.GetStringByValue(FlowRateField / 1000 / total * 3600, tpdxEnums.ConvType.CHANGERATE, 0, -1)
                    Else
                        buf = Converter.GetStringByValue(FlowRateField / 1000 / ParentObject.Zone.Volume * 3600, tpdxEnums.ConvType.CHANGERATE, 0, -1)
                    End If
            End Select
            Return buf
        End Get
        Set(ByVal value As String)
            Dim val As Double = 0
            Select Case FanType
                ' In Sized mode, any text except the Sized label only switches the mode to
                ' LitrePerSec and returns without storing a number; the flow must then be entered
                ' in the new mode.
                Case tpdxEnums.FanType.Sized
                    If value = rm.GetString("LBL_Sized") Then
                        Return
                    End If
                    If FanType <> tpdxEnums.FanType.LitrePerSec Then
                        FanType = tpdxEnums.FanType.LitrePerSec
                        If Not (ActiveGrid Is Nothing) Then
                            ActiveGrid.Refresh()
                        End If
                    End If
                    Return
                Case tpdxEnums.FanType.LitrePerSecForced, tpdxEnums.FanType.LitrePerSec
                    val = Converter.GetValueByString(value, tpdxEnums.ConvType.FLOW, -1, 0)
                Case tpdxEnums.FanType.LitrePerSecPerMetreSq
                    If TypeOf (ParentObject) Is HVACSystem Then
                        Dim hvac As HVACSystem = CType(ParentObject, HVACSystem)
                        Dim total As Double = 0
                        For Each z As Zone In hvac.Zones
                            total += z.Area
                        Next
                        val = Converter.GetValueByString(value, tpdxEnums.ConvType.FLOWPERAREA, -1, 0) * total
                    Else
                        val = Converter.GetValueByString(value, tpdxEnums.ConvType.FLOWPERAREA, -1, 0) * ParentObject.Zone.Area
                    End If
                Case tpdxEnums.FanType.AirChangesPerHour
                    If TypeOf (ParentObject) Is HVACSystem Then
                        Dim hvac As HVACSystem = CType(ParentObject, HVACSystem)
                        Dim total As Double = 0
                        For Each z As Zone In hvac.Zones
                            total += z.Volume
                        Next
                        val = Converter.GetValueByString(value, tpdxEnums.ConvType.CHANGERATE, -1, 0) * total * 1000.0 / 3600
                    Else
                        val = Converter.GetValueByString(value, tpdxEnums.ConvType.CHANGERATE, -1, 0) * ParentObject.Zone.Volume * 1000.0 / 3600
                    End If
            End Select
            ' Choosing the Sized label from a numeric mode: when IsStaticSizing is False and the
            ' launch client matches the tested value, a warning is shown while FanWarningShown is
            ' False, and nothing is changed. Otherwise the mode becomes Sized and the stored flow
            ' is kept as it was.
            If value = rm.GetString("LBL_Sized") Then
                If Not IsStaticSizing And LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
                    If Not FanWarningShown Then
                        MsgBox(rm.GetString("STR_CannotSetTerminalRecirculationFansToSized") & vbCrLf & rm.GetString("STR_IfUnsureAboutFlowRate8ACH") & vbCrLf & vbCrLf & rm.GetString("STR_ThisMessageWillOnlyAppearOnce"), MsgBoxStyle.OkOnly, rm.GetString("LBL_FanWarning"))
                        Return
                    End If
                Else
                    If FanType <> tpdxEnums.FanType.Sized Then
                        FanType = tpdxEnums.FanType.Sized
                        If Not (ActiveGrid Is Nothing) Then
                            ActiveGrid.Refresh()
                        End If
                    End If
                End If
            Else
                FlowRateField = val
            End If

        End Set
    End Property
    <Browsable(False)>
    Public Property FlowRate() As Double
        Get
            Return FlowRateField
        End Get
        Set(ByVal value As Double)
            ' A negative value is ignored and the previous flow stays.
            If value >= 0 Then
                FlowRateField = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Uses the parent's own Zone even when the parent is an HVACSystem, whereas FlowRateConv sums
    ''' all zones. The result is rounded to 6 decimals. The setter multiplies by that area, so 2
    ''' over 100 stores 200.
    ''' </summary>
    <Browsable(False)>
    Public Property FlowRatePerMetreSq() As Double
        Get
            Dim calc As Double = (FlowRateField / ParentObject.Zone.Area)
            calc = System.Math.Round(calc, 6)
            Return calc
        End Get
        Set(ByVal value As Double)
            If value >= 0 Then
                FlowRateField = value * ParentObject.Zone.Area
            End If
        End Set
    End Property
    ''' <summary>
    ''' Computes stored flow / 1000 / zone volume * 3600, rounded to 6 decimals, so 500 over 600
    ''' reads 3. The setter inverts this, so 3 over 600 stores 500; negative input is ignored.
    ''' </summary>
    <Browsable(False)>
    Public Property FlowRateACH() As Double
        Get
            Dim calc As Double = FlowRateField
            calc = calc / 1000.0
            calc = calc / ParentObject.Zone.Volume
            calc = calc * 3600
            calc = System.Math.Round(calc, 6)
            Return calc
        End Get
        Set(ByVal value As Double)
            If value >= 0 Then
                FlowRateField = ParentObject.Zone.Volume * value * 1000.0 / 3600
            End If
        End Set
    End Property
    ''' <summary>
    ''' DefaultValue only informs designers and serializers that honour it. The working start value
    ''' comes from Init, or stays 0 after the empty constructor.
    ''' </summary>
    <Browsable(False), DefaultValue(GetType(Double), "1.0")>
    Public Property Efficiency() As Double
        Get
            Return EfficiencyField
        End Get
        Set(ByVal value As Double)
            EfficiencyField = value
        End Set
    End Property
    <OurDisplayName("LBL_Efficiency")>
    Public Property EfficiencyConv() As String
        Get
            Dim buf As String = ""
            buf = Converter.GetStringByValue(EfficiencyField, tpdxEnums.ConvType.FACTOR, 0, -1)
            Return buf
        End Get
        Set(ByVal value As String)
            Dim val As Double = Converter.GetValueByString(value, tpdxEnums.ConvType.FACTOR, -1, 0)
            EfficiencyField = val
        End Set
    End Property
    <Browsable(False), DefaultValue(GetType(Double), "0.0")>
    Public Property HeatGainFactor() As Double
        Get
            Return HeatGainFactorField
        End Get
        Set(ByVal value As Double)
            HeatGainFactorField = value
        End Set
    End Property
    <OurDisplayName("LBL_HeatGainFactor"), DefaultValue(GetType(Double), "0.0")> _
    Public Property HeatGainFactorConv() As String
        Get
            Dim buf As String = ""
            ' A numeric conversion code is passed here instead of a ConvType member; getter and
            ' setter use the same code so the text round-trips.
            buf = Converter.GetStringByValue(HeatGainFactorField, 201, 0, -1)
            Return buf
        End Get
        Set(ByVal value As String)
            Dim val As Double = Converter.GetValueByString(value, 201, -1, 0)
            HeatGainFactorField = val
        End Set
    End Property
    <Browsable(False), DefaultValue(GetType(Double), "8.0")> _
    Public Property SizingDeltaT() As Double
        Get
            Return SizingDeltaTField
        End Get
        Set(ByVal value As Double)
            SizingDeltaTField = value
        End Set
    End Property
    <OurDisplayName("LBL_DeltaT")>
    Public Property SizingDeltaTConv() As String
        Get
            Dim buf As String = ""
            buf = Converter.GetStringByValue(SizingDeltaTField, tpdxEnums.ConvType.DT, 0, -1)
            Return buf
        End Get
        Set(ByVal value As String)
            Dim val As Double = Converter.GetValueByString(value, tpdxEnums.ConvType.DT, -1, 0)
            SizingDeltaTField = val
        End Set
    End Property
    ''' <summary>
    ''' Negative pressures are ignored, so SFP cannot go below zero through either property.
    ''' </summary>
    <Browsable(False)>
    Public Property Pressure() As Double
        Get
            Return PressureField
        End Get
        Set(ByVal value As Double)
            If value >= 0 Then
                PressureField = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' SFP has no field of its own: pressure 1000 reads as SFP 1, and setting 1.5 stores 1500.
    ''' </summary>
    <Browsable(False)>
    Public Property SFP() As Double
        Get
            Return Pressure / 1000
        End Get
        Set(ByVal value As Double)
            If value >= 0 Then
                Pressure = value * 1000
            End If
        End Set
    End Property
    <OurDisplayName("LBL_SFP")>
    Public Property SFPConv() As String
        Get
            Dim buf As String = ""
            ' As with the heat gain factor, the same numeric conversion code is used for display
            ' and parsing.
            buf = Converter.GetStringByValue(SFP, 151, 0, -1)
            Return buf
        End Get
        Set(ByVal value As String)
            Dim val As Double = Converter.GetValueByString(value, 151, -1, 0)
            SFP = val
        End Set
    End Property
    <Browsable(False)>
    Public Property ElecGroup() As ElecGroup
        Get
            Return ElecGroupField
        End Get
        Set(ByVal value As ElecGroup)
            ElecGroupField = value
        End Set
    End Property

    ''' <summary>
    ''' Uses the empty constructor, so Init does not run and no group lookup happens. Pressure is
    ''' copied and then set again through SFP, which gives the same value. The electrical group is
    ''' replaced by its counterpart in grps, so the copy points at the cloned group; the dictionary
    ''' indexer throws if that group has no entry.
    ''' </summary>
    Public Overrides Function Clone(ByVal sys As HVACBase, ByVal srcs As Dictionary(Of FuelSource, FuelSource), ByVal dcs As Dictionary(Of DesignCondition, DesignCondition), ByVal grps As Dictionary(Of BaseGroup, BaseGroup)) As compBase
        Dim newFan As compFan = New compFan()
        newFan.Name = Me.Name
        newFan.GroupType = Me.GroupType
        newFan.Efficiency = Me.Efficiency
        newFan.FlowRate = Me.FlowRate
        newFan.GUID = Me.GUID
        newFan.HeatGainFactor = Me.HeatGainFactor
        newFan.Pressure = Me.Pressure
        newFan.SFP = Me.SFP
        newFan.FanType = Me.FanType
        newFan.showFlowField = Me.showFlowField
        newFan.allowSizedField = Me.allowSizedField
        newFan.isFreshAirField = Me.isFreshAirField
        newFan.SizeFraction = Me.SizeFraction
        newFan.TerminalFanSizeType = Me.TerminalFanSizeType
        newFan.SizingDeltaT = Me.SizingDeltaT
        If Me.ElecGroup IsNot Nothing And Not grps Is Nothing Then
            newFan.ElecGroup = CType(grps(Me.ElecGroup), ElecGroup)
        End If
        Return newFan
    End Function

    ''' <summary>
    ''' When bAdd is True, obj is a TPD.System that gets a new fan; otherwise it is an existing
    ''' TPD.Fan to overwrite. Only the stored flow is exported, whatever mode it was entered in.
    ''' </summary>
    Public Overrides Function Export(ByVal obj As Object, ByVal bAdd As Boolean) As Object
        Dim fan As TPD.Fan
        If bAdd Then
            Dim sys As TPD.System = CType(obj, TPD.System)

            fan = sys.AddFan()
        Else
            fan = CType(obj, TPD.Fan)
        End If
        fan.Name = Name


        fan.DesignFlowRate.Value = FlowRate

        fan.OverallEfficiency.Value = Efficiency


        ' With SFP zero, the fan goes out with pressure 1000 and no heat gain, and this
        ' component's own group link is cleared, which also changes what Serialise writes later.
        ' Otherwise the group, if any, is attached and the real pressure and heat gain are sent.
        If SFP = 0 Then
            ElecGroup = Nothing
            fan.Pressure = 1000.0
            fan.HeatGainFactor = 0
        Else
            If Not (ElecGroup Is Nothing) Then
                fan.SetElectricalGroup1(ElecGroup.TPDObject)
            End If
            fan.Pressure = Pressure
            fan.HeatGainFactor = HeatGainFactor
        End If
        ' Part load is rebuilt on every export: the base value is set to 0 and existing modifiers
        ' are cleared, so repeated exports do not stack tables. A fresh table then gets eleven
        ' points from 0 to 100 in steps of 10, with output rising from 0 to 100.
        fan.PartLoad.Value = 0
        fan.PartLoad.ClearModifiers()
        Dim mt As TPD.ProfileDataModifierTable = fan.PartLoad.AddModifierTable()
        mt.Name = rm.GetString("LBL_PartLoad")
        mt.SetVariable(1, CType(24, TPD.tpdProfileDataVariableType))
        mt.Multiplier = CType(2, TPD.tpdProfileDataModifierMultiplier)
        mt.Clear()
        mt.AddPoint(0, 0)
        mt.AddPoint(10, 3)
        mt.AddPoint(20, 7)
        mt.AddPoint(30, 13)
        mt.AddPoint(40, 21)
        mt.AddPoint(50, 30)
        mt.AddPoint(60, 41)
        mt.AddPoint(70, 54)
        mt.AddPoint(80, 68)
        mt.AddPoint(90, 83)
        mt.AddPoint(100, 100)

        ' Ties this component to the exported fan, which is returned typed as a
        ' TPD.SystemComponent.
        Me.GUID = fan.GUID
        Me.TPDObject = fan
        Return CType(fan, TPD.SystemComponent)
    End Function

    <Browsable(False)>
    Public ReadOnly Property ShowFlow() As Boolean
        Get
            Return showFlowField
        End Get
    End Property
    ''' <summary>
    ''' Returns the allowSized flag from the constructor; the FlowRateConv setter uses it to decide
    ''' whether the Sized label is accepted.
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property IsStaticSizing() As Boolean
        Get
            Return allowSizedField
        End Get
    End Property
    <Browsable(False)>
    Public ReadOnly Property IsFreshAir() As Boolean
        Get
            Return isFreshAirField
        End Get
    End Property

    ''' <summary>
    ''' Writes the field directly and is handed to SerialiseIndex as the setter for the electrical
    ''' group.
    ''' </summary>
    Public Sub SetElecGroup(ByVal y As ElecGroup)
        ElecGroupField = y
    End Sub

    ''' <summary>
    ''' The electrical group is stored as its position in the plant room list, with SetElecGroup as
    ''' the way back, so TheProject is dereferenced here. The other fields are written under fixed
    ''' key names.
    ''' </summary>
    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        MyBase.Serialise(node)
        node.Serialise("FlowRate", FlowRateField)
        node.Serialise("Efficiency", EfficiencyField)
        node.Serialise("HeatGainFactor", HeatGainFactorField)
        node.Serialise("Pressure", PressureField)
        node.SerialiseIndex(Of ElecGroup)("ElecGroup", TheProject.Plantroom.ElectricGroups, ElecGroupField, AddressOf SetElecGroup)
        node.Serialise("FanType", FanTypeField)
        node.Serialise("SizeFraction", SizeFractionField)
        node.Serialise("SizeMethod", SizeMethodField)
        node.Serialise("showFlow", showFlowField)
        node.Serialise("allowSized", allowSizedField)
        node.Serialise("isFreshAir", isFreshAirField)
        node.Serialise("SizingDeltaT", SizingDeltaTField)
    End Sub

End Class
''' <summary>
''' Carries a flow-rate mode for the FanTypeEx grid property, plus an optional grid to refresh after
''' the mode changes.
''' </summary>
Public Class FanTypeItem
    Private valueField As Integer
    Private propGrid As System.Windows.Forms.PropertyGrid
    Private rm As System.Resources.ResourceManager = My.Resources.ResourceManager

    Public Sub New()

    End Sub
    Public Sub New(ByVal value As tpdxEnums.FanType, Optional ByVal grid As System.Windows.Forms.PropertyGrid = Nothing)
        valueField = value
        propGrid = grid
    End Sub

    ''' <summary>
    ''' Modes 1, 2 and 3 give a localised label that includes the unit string Converter returns for
    ''' that mode; any other value, including 0, gives the error label.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim buf As String = rm.GetString("LBL_Error")
        Select Case valueField
            Case 1
                buf = System.String.Format(rm.GetString("FMT_FlowRateNum"), Converter.GetUnitString(Converter.GetUnitMeasure(153, -1)))
            Case 2
                buf = System.String.Format(rm.GetString("FMT_FlowRatePerFloorAreaNum"), Converter.GetUnitString(Converter.GetUnitMeasure(104, -1)))
            Case 3
                buf = System.String.Format(rm.GetString("FMT_AirChangesNum"), Converter.GetUnitString(Converter.GetUnitMeasure(212, -1)))
            Case Else
                buf = rm.GetString("LBL_Error")
        End Select
        Return buf
    End Function

    Public Property Type() As tpdxEnums.FanType
        Get
            Return valueField
        End Get
        Set(ByVal value As tpdxEnums.FanType)
            valueField = value
        End Set
    End Property

    ''' <summary>
    ''' Does nothing when the item was built without a grid, as it is in the FanTypeEx getter.
    ''' </summary>
    Public Sub RefreshGrid()
        If Not propGrid Is Nothing Then
            propGrid.Refresh()
        End If
    End Sub

End Class
