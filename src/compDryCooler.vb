' Holds the settings of a dry cooler component, presents them in a property grid through
' converter-backed string properties, and writes them to the TPD plant-room model. The maximum
' flow rate uses a -1 sentinel meaning sized. In that case Export sends the size fraction and
' design condition instead of a fixed value. Clone remaps the fuel source and design condition
' references through the supplied dictionaries, and Serialise saves them as indexes into the
' project plant room's lists.
Imports TPD
Imports System.ComponentModel
Imports System.Drawing.Design
Imports TasConv

Public Class compDryCooler
    Inherits compBase
    Private rm As System.Resources.ResourceManager = My.Resources.ResourceManager


#Region "Constructor"
    Public Sub New()
        MyBase.New()
        ' The name is set before Init, and Init does not touch it, so Init restores only the
        ' settings.
        MyBase.Name = rm.GetString("LBL_DryCooler")
        Init()
    End Sub

    ''' <summary>
    ''' Efficiency and SizeFraction default to 0.7 and 1, which the grid shows through the Percent
    ''' conversion. MaxFlowRate starts at 1500, a fixed value rather than sized.
    ''' </summary>
    Protected Overrides Sub Init()
        FuelSourceField = Nothing
        MaxFlowRateField = 1500
        SFPField = 0.4
        SetpointField = 10
        EfficiencyField = 0.7
        SizeFractionField = 1
    End Sub
#End Region

#Region "Properties"
    <Browsable(False)> _
    Public Overrides ReadOnly Property ComponentType() As tpdxEnums.ComponentType
        Get
            Return tpdxEnums.ComponentType.DryCooler
        End Get
    End Property

    Private FuelSourceField As FuelSource = Nothing
    Public Property FuelSource() As FuelSource
        Get
            Return FuelSourceField
        End Get
        Set(ByVal value As FuelSource)
            FuelSourceField = value
        End Set
    End Property

    ''' <summary>
    ''' Export uses this only when the maximum flow rate is sized.
    ''' </summary>
    Private DesignConditionField As DesignCondition = Nothing
    Public Property DesignCondition() As DesignCondition
        Get
            Return DesignConditionField
        End Get
        Set(ByVal value As DesignCondition)
            DesignConditionField = value
        End Set
    End Property

    Private SetpointField As Double = 0
    Public Property Setpoint() As Double
        Get
            Return SetpointField
        End Get
        Set(ByVal value As Double)
            SetpointField = value
        End Set
    End Property
    <OurDisplayName("LBL_DesignSupplyTemperature")> _
                Public Property SetpointConv() As String
        Get
            Dim x As String = ""
            x = tpdxGlobals.Converter.GetStringByValue(SetpointField, Conv.DeltaTemperature)
            Return x
        End Get
        Set(ByVal value As String)
            Dim x As Double = tpdxGlobals.Converter.GetValueByString(value, Conv.DeltaTemperature)
            SetpointField = x
        End Set
    End Property

    Private MaxFlowRateField As Double = 0
    Public Property MaxFlowRate() As Double
        Get
            Return MaxFlowRateField
        End Get
        Set(ByVal value As Double)
            MaxFlowRateField = value
        End Set
    End Property
    ''' <summary>
    ''' The SizedCombo editor supplies the choices; -1 is the sized state, and every other number is
    ''' a fixed flow.
    ''' </summary>
    <Editor(GetType(SizedCombo), GetType(UITypeEditor)), OurDisplayName("LBL_MaxAirFlowRate")> _
    Public Property MaxFlowRateConv() As String
        Get
            Dim x As String = ""
            If MaxFlowRateField = -1 Then
                x = rm.GetString("LBL_Sized")
            Else
                x = tpdxGlobals.Converter.GetStringByValue(MaxFlowRateField, Conv.Flow)
            End If
            Return x
        End Get
        Set(ByVal value As String)
            ' There are three cases. The sized label stores -1. The value label stores 0, so the
            ' field leaves the sized state and shows a number ready to edit; for example, picking
            ' it after sized changes -1 to 0. Any other text is parsed as a flow.
            If value = rm.GetString("LBL_Sized") Then
                MaxFlowRateField = -1
            ElseIf value = rm.GetString("LBL_Value") Then
                MaxFlowRateField = 0
            Else
                Dim x As Double = tpdxGlobals.Converter.GetValueByString(value, Conv.Flow)
                MaxFlowRateField = x
            End If
            ' The grid is refreshed so the text switches between the sized label and a number;
            ' nothing happens without an active grid.
            If tpdxGlobals.ActiveGrid IsNot Nothing Then
                tpdxGlobals.ActiveGrid.Refresh()
            End If
        End Set
    End Property

    Private SizeFractionField As Double
    Public Property SizeFraction() As Double
        Get
            Return SizeFractionField
        End Get
        Set(ByVal value As Double)
            SizeFractionField = value
        End Set
    End Property
    <OurDisplayName("LBL_MaxAirFlowRateSizeFraction")> _
                Public Property FanModeOneSizeFractionConv() As String
        Get
            Dim x As String = ""
            x = tpdxGlobals.Converter.GetStringByValue(SizeFractionField, Conv.Percent)
            Return x
        End Get
        Set(ByVal value As String)
            Dim x As Double = tpdxGlobals.Converter.GetValueByString(value, Conv.Percent)
            SizeFractionField = x
        End Set
    End Property

    Private EfficiencyField As Double = 0
    ''' <summary>
    ''' Efficiency and SFP are hidden raw values that the grid edits through the Conv wrappers
    ''' below.
    ''' </summary>
    <Browsable(False)> _
    Public Property Efficiency() As Double
        Get
            Return EfficiencyField
        End Get
        Set(ByVal value As Double)
            EfficiencyField = value
        End Set
    End Property
    <OurDisplayName("LBL_Efficiency")> _
                Public Property EfficiencyConv() As String
        Get
            Return tpdxGlobals.Converter.GetStringByValue(EfficiencyField, Conv.Percent)
        End Get
        Set(ByVal value As String)
            EfficiencyField = tpdxGlobals.Converter.GetValueByString(value, Conv.Percent)
        End Set
    End Property

    Private SFPField As Double = 0
    <Browsable(False)> _
    Public Property SFP() As Double
        Get
            Return SFPField
        End Get
        Set(ByVal value As Double)
            SFPField = value
        End Set
    End Property
    <OurDisplayName("LBL_SFP")> _
                Public Property SFPConv() As String
        Get
            Return tpdxGlobals.Converter.GetStringByValue(SFPField, Conv.FlowPerArea)
        End Get
        Set(ByVal value As String)
            SFPField = tpdxGlobals.Converter.GetValueByString(value, Conv.FlowPerArea)
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Builds a fresh cooler and copies each field. The fuel source and design condition are
    ''' swapped for their counterparts in srcs and dcs, which must contain them as keys because the
    ''' dictionary indexer throws otherwise; null references stay null.
    ''' </summary>
    Public Overrides Function Clone(ByVal sys As TPDx.HVACBase, ByVal srcs As System.Collections.Generic.Dictionary(Of TPDx.FuelSource, TPDx.FuelSource), ByVal dcs As System.Collections.Generic.Dictionary(Of TPDx.DesignCondition, TPDx.DesignCondition), ByVal grps As System.Collections.Generic.Dictionary(Of TPDx.BaseGroup, TPDx.BaseGroup)) As TPDx.compBase
        Dim x As New compDryCooler

        x.Name = Name
        x.GroupType = GroupType
        If FuelSourceField IsNot Nothing Then
            x.FuelSourceField = srcs(FuelSourceField)
        End If
        If DesignConditionField IsNot Nothing Then
            x.DesignConditionField = dcs(DesignConditionField)
        End If
        x.EfficiencyField = EfficiencyField
        x.SetpointField = SetpointField
        x.MaxFlowRateField = MaxFlowRateField
        x.SizeFractionField = SizeFractionField
        x.SFPField = SFPField

        Return x
    End Function

    ''' <summary>
    ''' With bAdd true, obj must be a TPD.PlantRoom and a new dry cooler is added. With bAdd false,
    ''' obj must be the existing TPD.DryCooler to overwrite.
    ''' </summary>
    Public Overrides Function Export(ByVal obj As Object, ByVal bAdd As Boolean) As Object
        Dim v As TPD.DryCooler
        Dim p As TPD.PlantRoom
        If bAdd Then
            p = CType(obj, TPD.PlantRoom)
            v = p.AddDryCooler
        Else
            v = CType(obj, TPD.DryCooler)
            p = v.GetPlantRoom
        End If
        With v
            .Name = Name
            v.Efficiency.Value = EfficiencyField
            v.FanSFP.Value = SFPField
            ' In the sized case the type is set to sized with the size fraction, and the design
            ' condition's TPDObject, cast to DesignConditionLoad, is attached only if one is set.
            ' Otherwise the stored number, including a 0 from the value label, is written as a
            ' fixed value.
            If MaxFlowRateField = -1 Then
                .MaxFlowRate.Type = TPD.tpdSizedVariable.tpdSizedVariableSized
                .MaxFlowRate.SizeFraction = SizeFractionField
                If Me.DesignCondition IsNot Nothing Then
                    .MaxFlowRate.AddDesignCondition(DirectCast(Me.DesignCondition.TPDObject, TPD.DesignConditionLoad))
                End If
            Else
                .MaxFlowRate.Type = TPD.tpdSizedVariable.tpdSizedVariableValue
                .MaxFlowRate.Value = MaxFlowRateField
            End If
            If Me.FuelSource IsNot Nothing Then
                v.SetFuelSource(1, Me.FuelSource.TPDObject)
            End If

            ' Recording the GUID and TPD object links this component to the exported cooler on
            ' both paths.
            GUID = .GUID
            TPDObject = v

        End With
        Return v
    End Function
    ''' <summary>
    ''' SetDesignCondition and SetFuelSource are the callbacks Serialise hands to the wrapper for
    ''' the two referenced objects.
    ''' </summary>
    Public Sub SetDesignCondition(ByVal y As DesignCondition)
        DesignConditionField = y
    End Sub
    Public Sub SetFuelSource(ByVal y As FuelSource)
        FuelSourceField = y
    End Sub

    Public Overrides Sub Serialise(ByVal node As TPDx.XmlWrapper)
        MyBase.Serialise(node)
        ' Both references are saved as indexes into the project plant room's lists, each with its
        ' setter passed so the wrapper can assign the object back.
        node.SerialiseIndex(Of FuelSource)("FuelSource", tpdxGlobals.TheProject.Plantroom.FuelSources, FuelSourceField, AddressOf SetFuelSource)
        node.SerialiseIndex(Of DesignCondition)("DesignCondition", tpdxGlobals.TheProject.Plantroom.DesignConditions, DesignConditionField, AddressOf SetDesignCondition)
        node.Serialise("Efficiency", EfficiencyField)
        node.Serialise("Setpoint", SetpointField)
        node.Serialise("MaxFlowRate", MaxFlowRateField)
        node.Serialise("SizeFraction", SizeFractionField)
        node.Serialise("SFP", SFPField)
    End Sub
End Class
