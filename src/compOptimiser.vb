Option Explicit On


Imports Karvonite40
Imports System.ComponentModel
Imports System.Drawing.Design
Imports TasConv
Imports tpdxGlobals

''' <summary>
''' Fresh-air optimiser (mixing box). The minimum and maximum fresh air are always stored in l/s.
''' FlowType only changes how the minimum is shown and entered.
''' </summary>
Public Class compOptimiser
    Inherits compBase

    Private MinFreshAirField As Double = 0
    Private MaxFreshAirField As Double = 0
    Private SetpointField As Double = 0
    Private CapacityField As Double = 0
    ''' <summary>
    ''' Behaviour and FlowType are stored as Integer so they serialise as plain numbers. Properties
    ''' cast them back to their enums.
    ''' </summary>
    Private BehaviourField As Integer = 1
    Private FlowTypeField As Integer = 4
    ''' <summary>
    ''' A high-limit shutoff of -1000 is the "not used" marker, and the grid shows it as the
    ''' not-used label.
    ''' </summary>
    Private HighLimitShutoffField As Double = -1000

    Dim rm As System.Resources.ResourceManager = Global.TPDx.My.Resources.Resources.ResourceManager

    Public Sub New()
        MyBase.New()
        Init()
    End Sub

    Protected Overrides Sub Init()
        Name = rm.GetString("LBL_MixingBox")
        MinFreshAir = 0
        MaxFreshAir = 0
        Setpoint = 150
        Capacity = 1000

    End Sub

    Public Overrides Sub InitSpecial(ByVal type As tpdxEnums.InitType)
        Select Case type

        End Select
    End Sub


    ''' <summary>
    ''' Gets the component type of this optimiser
    ''' </summary>
    <Browsable(False)> _
    Public Overrides ReadOnly Property ComponentType() As tpdxEnums.ComponentType
        Get
            Return tpdxEnums.ComponentType.Optimiser
        End Get
    End Property

    ''' <summary>
    ''' Gets or Sets min fresh air flow for this optimiser
    ''' </summary>
    ''' <value>min fresh flow as a double, always l/s</value>
    ''' <returns>min fresh air flow as a double, always l/s</returns>
    <Browsable(False)> _
    Public Property MinFreshAir() As Double
        Get
            Return MinFreshAirField
        End Get
        Set(ByVal value As Double)
            MinFreshAirField = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or Sets the type of optimiser
    ''' </summary>
    ''' <value>The type of optimiser</value>
    ''' <returns>The type of optimiser</returns>
    <Browsable(False)> _
   Public Property Behaviour() As tpdxEnums.MixingBoxType
        Get
            Return CType(BehaviourField, tpdxEnums.MixingBoxType)
        End Get
        Set(ByVal value As tpdxEnums.MixingBoxType)
            BehaviourField = CInt(value)
        End Set
    End Property

    ''' <summary>
    ''' Gets or Sets the type of optimiser (for grid view)
    ''' </summary>
    ''' <value>The type of optimiser</value>
    ''' <returns>The type of optimiser as a string</returns>
    <OurDisplayName("LBL_Behaviour")> _
  <Editor(GetType(OptimiserTypeCombo), GetType(UITypeEditor)), OptimiserDescription("thisstringisnotused")> _
    Public Property BehaviourEx() As String
        Get
            Dim t As String = ""

            ' Values other than fresh-air-only and optimiser display as an empty string.
            Select Case BehaviourField
                Case CInt(tpdxEnums.MixingBoxType.freshAir)
                    t = rm.GetString("LBL_FreshAirOnly")
                Case CInt(tpdxEnums.MixingBoxType.optimiser)

                    t = rm.GetString("LBL_Optimiser")
            End Select

            Return t
        End Get
        Set(ByVal value As String)
            ' These labels must match the strings OptimiserTypeCombo offers. Any other string
            ' leaves Behaviour unchanged.
            Select Case value
                Case rm.GetString("LBL_FreshAirOnly") : BehaviourField = CInt(tpdxEnums.MixingBoxType.freshAir)
                Case rm.GetString("LBL_Optimiser") : BehaviourField = CInt(tpdxEnums.MixingBoxType.optimiser)

            End Select
        End Set
    End Property

    ''' <summary>
    ''' Gets or Sets min fresh air flow for this optimiser
    ''' </summary>
    ''' <value>min fresh flow, using the current converter</value>
    ''' <returns>min fresh air flow as a string, as displayed using the current converter</returns>
    ''' <remarks>Units for this object are defined by the current converter</remarks>
    <OurDisplayName("LBL_MinimumFreshAir")> _
    <Editor(GetType(SizedCombo), GetType(System.Drawing.Design.UITypeEditor))> _
       Public Property MinFreshAirConv() As String
        Get
            Dim t As String = ""
            Dim areaSum As Double

            Select Case FlowType
                Case tpdxEnums.FanType.Sized
                    t = rm.GetString("LBL_Sized")
                Case tpdxEnums.FanType.LitrePerSec
                    t = Converter.GetStringByValue(MinFreshAir, tpdxEnums.ConvType.FLOW, 0, -1)
                Case tpdxEnums.FanType.LitrePerSecPerMetreSq
                    areaSum = 0
                    ' A parent with its own zone uses that zone's area. Otherwise the parent is
                    ' treated as an HVACSystem and its members' zone areas are summed.
                    If Not ParentObject.Zone Is Nothing Then
                        areaSum = ParentObject.Zone.Area

                    Else
                        With CType(ParentObject, HVACSystem)
                            Dim mem As HVACSystemMember
                            For Each mem In .Members
                                areaSum += mem.Zone.Area
                            Next
                        End With
                    End If
                    ' Example: 200 l/s over 100 m² shows as 2 l/s per m² before unit conversion.
                    t = Converter.GetStringByValue(MinFreshAir / areaSum, tpdxEnums.ConvType.FLOWPERAREA, 0, -1)
                Case tpdxEnums.FanType.AirChangesPerHour
                    Dim VolSum As Double
                    VolSum = 0
                    If Not ParentObject.Zone Is Nothing Then
                        VolSum = ParentObject.Zone.Volume

                    Else
                        With CType(ParentObject, HVACSystem)
                            Dim mem As HVACSystemMember
                            For Each mem In .Members
                                VolSum += mem.Zone.Volume
                            Next
                        End With
                    End If

                    ' l/s divided by 1000 gives m³/s, then divided by volume and multiplied by
                    ' 3600 gives changes per hour. Example: 250 l/s in a 300 m³ volume is 0.25 /
                    ' 300 × 3600 = 3 ach.
                    t = Converter.GetStringByValue(MinFreshAir / 1000 / VolSum * 3600, tpdxEnums.ConvType.CHANGERATE, 0, -1)

            End Select
            Return t
        End Get
        Set(ByVal value As String)
            Dim areaSum As Double
            Dim t As Double = 0

            Select Case FlowType
                Case tpdxEnums.FanType.Sized
                    ' While sized, re-entering the sized label changes nothing.
                    If value = rm.GetString("LBL_Sized") Then Exit Property
                    If FlowType <> tpdxEnums.FanType.LitrePerSec Then
                        ' Typing anything else while sized only switches the units to l/s. The
                        ' typed value is not stored, and the grid is refreshed so the row shows in
                        ' its new units.
                        FlowType = tpdxEnums.FanType.LitrePerSec
                        If Not ActiveGrid Is Nothing Then ActiveGrid.Refresh()
                    End If
                    Exit Property


                Case tpdxEnums.FanType.LitrePerSecForced, tpdxEnums.FanType.LitrePerSec
                    t = Converter.GetValueByString(value, tpdxEnums.ConvType.FLOW, -1, 0)

                Case tpdxEnums.FanType.LitrePerSecPerMetreSq
                    areaSum = 0
                    If Not ParentObject.Zone Is Nothing Then
                        areaSum = ParentObject.Zone.Area

                    Else
                        With CType(ParentObject, HVACSystem)
                            Dim mem As HVACSystemMember
                            For Each mem In .Members
                                areaSum += mem.Zone.Area
                            Next
                        End With
                    End If
                    ' Converts back to total l/s. Example: 2 l/s per m² over 100 m² stores 200
                    ' l/s.
                    t = Converter.GetValueByString(value, tpdxEnums.ConvType.FLOWPERAREA, -1, 0) * areaSum

                Case tpdxEnums.FanType.AirChangesPerHour
                    Dim VolSum As Double
                    VolSum = 0
                    If Not ParentObject.Zone Is Nothing Then
                        VolSum = ParentObject.Zone.Volume

                    Else
                        With CType(ParentObject, HVACSystem)
                            Dim mem As HVACSystemMember
                            For Each mem In .Members
                                VolSum += mem.Zone.Volume
                            Next
                        End With
                    End If

                    ' The inverse of the getter. Example: 3 ach × 300 m³ × 1000 / 3600 stores 250
                    ' l/s.
                    t = Converter.GetValueByString(value, tpdxEnums.ConvType.CHANGERATE, -1, 0) * VolSum * 1000 / 3600


            End Select

            ' Entering the sized label under a non-sized flow type switches FlowType to Sized. The
            ' field below still receives t from the conversion above.
            If value = rm.GetString("LBL_Sized") Then
                If FlowType <> tpdxEnums.FanType.Sized Then
                    FlowType = tpdxEnums.FanType.Sized
                    If Not ActiveGrid Is Nothing Then ActiveGrid.Refresh()
                End If
            End If

            MinFreshAirField = t


        End Set
    End Property

    ''' <summary>
    ''' Gets or Sets max fresh air flow for this group
    ''' </summary>
    ''' <value>max fresh flow as a double, always l/s</value>
    ''' <returns>max fresh air flow as a double, always l/s</returns>
    <Browsable(False)> _
    Public Property MaxFreshAir() As Double
        Get
            Return MaxFreshAirField
        End Get
        Set(ByVal value As Double)
            MaxFreshAirField = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or Sets max fresh air flow for this group
    ''' </summary>
    ''' <value>max fresh flow, using the current converter</value>
    ''' <returns>max fresh air flow as a string, using the current converter</returns>
    ''' <remarks>Units for this object are defined by the current converter</remarks>
    <OurDisplayName("LBL_MaxFreshAir")> _
    <Browsable(False)> _
    Public Property MaxFreshAirConv() As String
        Get
            Dim t As String = ""
            t = Converter.GetStringByValue(MaxFreshAirField, tpdxEnums.ConvType.FLOW, 0, -1)

            Return t
        End Get
        Set(ByVal value As String)

            Dim t As Double

            t = Converter.GetValueByString(value, tpdxEnums.ConvType.FLOW, -1, 0)
            MaxFreshAirField = t

        End Set
    End Property

    ''' <summary>
    ''' Gets or Sets the flow type for this optimiser
    ''' </summary>
    ''' <value>The flow type</value>
    ''' <returns>The flow type</returns>
    <Browsable(False)> _
    Public Property FlowType() As tpdxEnums.FanType
        Get
            Return CType(FlowTypeField, tpdxEnums.FanType)
        End Get
        Set(ByVal value As tpdxEnums.FanType)
            FlowTypeField = CInt(value)

        End Set
    End Property

    ''' <summary>
    ''' Gets or Sets the flowtype for this optimiser
    ''' </summary>
    ''' <value>The flow type item</value>
    ''' <returns>flow type as a string</returns>
    <OurDisplayName("LBL_FlowRateUnits")> _
     <Editor(GetType(FanTypeCombo), GetType(UITypeEditor))> _
    Public Property FlowTypeEx() As Object
        Get
            ' The getter returns a display string, but the setter expects the FanTypeItem chosen
            ' in FanTypeCombo.
            Dim t As New FanTypeItem(CType(FlowTypeField, tpdxEnums.FanType), Nothing)

            Return t.ToString
        End Get
        Set(ByVal value As Object)
            Dim flow As FanTypeItem = CType(value, FanTypeItem)
            ' The grid is refreshed only on a real change, since that changes how MinFreshAirConv
            ' displays.
            If FlowTypeField <> CInt(flow.Type) Then
                FlowTypeField = CInt(flow.Type)
                flow.RefreshGrid()
            End If
        End Set
    End Property


    ''' <summary>
    ''' Gets or Sets the required setpoint for this optimiser
    ''' </summary>
    ''' <value>The setpoint as a double</value>
    ''' <returns>The setpoint as a double</returns>
    ''' <remarks>Units are DegC</remarks>
    <OurDisplayName("LBL_SetpointDegC")> _
   <Browsable(False)> _
   Public Property Setpoint() As Double
        Get
            Return SetpointField
        End Get
        Set(ByVal value As Double)
            SetpointField = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or Sets the capacity for this optimiser
    ''' </summary>
    ''' <value>Capacity as a double</value>
    ''' <returns>capacity as a double.</returns>
    ''' <remarks>Units are kW</remarks>
    <OurDisplayName("LBL_Capacity")> _
   <Browsable(False)> _
   Public Property Capacity() As Double
        Get
            Return CapacityField
        End Get
        Set(ByVal value As Double)
            CapacityField = value
        End Set
    End Property


    Public Property HighLimitShutoff() As Double
        Get
            Return HighLimitShutoffField
        End Get
        Set(ByVal value As Double)
            HighLimitShutoffField = value
        End Set
    End Property


    <OurDisplayName("LBL_HighLimitShutoff")> _
    <Editor(GetType(ValueNotUsedCombo), GetType(System.Drawing.Design.UITypeEditor))> _
   Public Property HighLimitShutoffConv() As String
        Get

            If HighLimitShutoffField = -1000 Then Return rm.GetString("LBL_NotUsed")

            Dim t As String = ""
            t = Converter.GetStringByValue(HighLimitShutoffField, tpdxEnums.ConvType.TEMP, 0, -1)
            Return t
        End Get
        Set(ByVal value As String)
            ' Anything other than the not-used label is parsed as a temperature. The not-used
            ' label stores the -1000 marker.
            Dim t As Double = -1000

            If value <> rm.GetString("LBL_NotUsed") Then
                t = Converter.GetValueByString(value, tpdxEnums.ConvType.TEMP, -1, 0)
            End If

            HighLimitShutoffField = t
        End Set
    End Property

    Public Overrides Function Clone(ByVal sys As HVACBase, ByVal srcs As Dictionary(Of FuelSource, FuelSource), ByVal dcs As Dictionary(Of DesignCondition, DesignCondition), ByVal grps As Dictionary(Of BaseGroup, BaseGroup)) As compBase

        Dim y As New compOptimiser

        y.GroupType = Me.GroupType
        ' The clone keeps the same GUID until its own export overwrites it.
        y.GUID = Me.GUID
        y.MinFreshAir = Me.MinFreshAir
        y.MaxFreshAir = Me.MaxFreshAir
        y.Setpoint = Me.Setpoint
        y.Behaviour = Me.Behaviour
        y.Capacity = Me.Capacity
        y.FlowType = Me.FlowType
        y.HighLimitShutoff = Me.HighLimitShutoff


        Return y
    End Function

    ''' <summary>
    ''' When bAdd is True a new optimiser is added to the TPD.System passed in. Otherwise obj must
    ''' already be a TPD.Optimiser.
    ''' </summary>
    Public Overrides Function Export(ByVal obj As Object, ByVal bAdd As Boolean) As Object

        Dim AOC As TPD.Optimiser
        If bAdd Then
            AOC = CType(obj, TPD.System).AddOptimiser()
        Else
            AOC = CType(obj, TPD.Optimiser)
        End If
        ' The flows go to the engine in l/s whatever FlowType is shown. The maximum fresh air
        ' becomes the design flow rate.
        AOC.MinFreshAirRate.Value = MinFreshAir
        AOC.DesignFlowRate.Value = MaxFreshAir
        AOC.Setpoint.Value = 150
        AOC.Capacity = 1000

        ' The engine object's GUID and reference are kept for later links and re-exports.
        Me.GUID = AOC.guid
        Me.TPDObject = AOC
        Return AOC
    End Function

    ''' <summary>
    ''' Serialize this object to the file as XML
    ''' </summary>
    ''' <param name="node">The xml node wrapper</param>
    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        MyBase.Serialise(node)
        node.Serialise("MinFreshAir", MinFreshAirField)
        node.Serialise("MaxFreshAir", MaxFreshAirField)
        node.Serialise("Setpoint", SetpointField)
        node.Serialise("Capacity", CapacityField)
        node.Serialise("Behaviour", BehaviourField)
        node.Serialise("FlowType", FlowTypeField)
        node.Serialise("HighLimitShutoff", HighLimitShutoffField)
    End Sub

End Class

''' <summary>
''' Drop-down list for BehaviourEx. The selected item is returned as the label string, so these
''' labels must match the cases in the BehaviourEx setter.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class OptimiserTypeCombo
    Inherits GridComboBox

    Dim rm As System.Resources.ResourceManager = Global.TPDx.My.Resources.Resources.ResourceManager

    Protected Overrides Function GetDataObjectSelected(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Object
        Return ListBox.SelectedItem
    End Function

    Protected Overrides Sub RetrieveDataList(ByVal context As System.ComponentModel.ITypeDescriptorContext)
        Dim types As New List(Of String)

        types.Add(rm.GetString("LBL_FreshAirOnly"))
        types.Add(rm.GetString("LBL_Optimiser"))

        DataList = types
    End Sub

End Class
