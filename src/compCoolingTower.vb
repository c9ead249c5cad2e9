' Holds the settings of a cooling tower component, shows them in a property grid through
' string-typed wrapper properties, and copies them out to the TPD plant-room model. Each setting
' lives in a private Double field. The plain property exposes that field raw, while the matching
' Conv property formats and parses it through tpdxGlobals.Converter for display. Two fields use
' negative sentinels (-2000 and -1000) that the Conv properties turn into localized labels instead
' of numbers. Clone, Export and Serialise each read the fields directly, so a new setting must be
' added to each of them to be copied, exported and saved.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports TPD
Imports TasConv

Public Class compCoolingTower
    Inherits compBase
    ''' <summary>
    ''' Resource manager for the component's default name and for the localized labels that stand in
    ''' for sentinel values; the setters compare user input against these same strings.
    ''' </summary>
    Private rm As System.Resources.ResourceManager = My.Resources.ResourceManager


#Region "Constructor"
    Public Sub New()
        MyBase.New()
        ' The name is set from resources here rather than in Init, so calling Init again resets
        ' the settings but leaves the name alone.
        MyBase.Name = rm.GetString("LBL_CoolingTower")
        Init()
    End Sub

    ''' <summary>
    ''' Gives every field its default. Defaults written as plain numbers such as 70, 95 or 10 go
    ''' through tpdxMisc helpers first, so the stored value is whatever those helpers return, not
    ''' the literal.
    ''' </summary>
    Protected Overrides Sub Init()
        FuelSourceField = Nothing
        CoolingSetpointField = tpdxMisc.Temperature_CfromF(70)
        MinSetpointDeltaTField = tpdxMisc.DeltaT_CfromF(10)
        AirWaterFlowRatioField = 1000
        MaxAirFlowRateField = 7700
        FanModeTwoFlowRateField = 1540
        ' FanModeTwoRatio and SFP are set through their properties, which only assign the backing
        ' field, so this has the same effect as setting the fields directly.
        FanModeTwoRatio = 0
        SFP = 0.31
        DesignSupplyTempField = tpdxMisc.Temperature_CfromF(95)
        DesignDeltaTField = tpdxMisc.DeltaT_CfromF(10)
        DesignExternalWetBulbField = tpdxMisc.Temperature_CfromF(75)
        ' Starting at -1000 makes the design water flow rate show the pump design flow label until
        ' a number is entered.
        DesignWaterFlowRateField = -1000
    End Sub
#End Region

#Region "Properties"
    <Browsable(False)> _
    Public Overrides ReadOnly Property ComponentType() As tpdxEnums.ComponentType
        Get
            Return tpdxEnums.ComponentType.CoolingTower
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


    Private CoolingSetpointField As Double = 0
    Public Property CoolingSetpoint() As Double
        Get
            Return CoolingSetpointField
        End Get
        Set(ByVal value As Double)
            CoolingSetpointField = value
        End Set
    End Property
    ''' <summary>
    ''' Grid-facing wrapper that turns the field into text and parses text back through the shared
    ''' converter with the conversion kind named here; the raw CoolingSetpoint property bypasses the
    ''' converter.
    ''' </summary>
    <OurDisplayName("LBL_CoolingSetpoint")> _
                Public Property CoolingSetpointConv() As String
        Get
            Dim x As String = ""
            x = tpdxGlobals.Converter.GetStringByValue(CoolingSetpointField, Conv.DeltaTemperature)
            Return x
        End Get
        Set(ByVal value As String)
            Dim x As Double = tpdxGlobals.Converter.GetValueByString(value, Conv.DeltaTemperature)
            CoolingSetpointField = x
        End Set
    End Property

    Private MinSetpointDeltaTField As Double = 0
    Public Property MinSetpointDeltaT() As Double
        Get
            Return MinSetpointDeltaTField
        End Get
        Set(ByVal value As Double)
            MinSetpointDeltaTField = value
        End Set
    End Property
    <OurDisplayName("LBL_MinimumApproach")> _
                Public Property MinSetpointDeltaTConv() As String
        Get
            Dim x As String = ""
            ' Uses the integer delta-temperature conversion kind, unlike the cooling setpoint
            ' wrapper above.
            x = tpdxGlobals.Converter.GetStringByValue(MinSetpointDeltaTField, Conv.DeltaTemperatureInt)
            Return x
        End Get
        Set(ByVal value As String)
            Dim x As Double = tpdxGlobals.Converter.GetValueByString(value, Conv.DeltaTemperatureInt)
            MinSetpointDeltaTField = x
        End Set
    End Property

    Private AirWaterFlowRatioField As Double = 0
    Public Property AirWaterFlowRatio() As Double
        Get
            Return AirWaterFlowRatioField
        End Get
        Set(ByVal value As Double)
            AirWaterFlowRatioField = value
        End Set
    End Property
    ''' <summary>
    ''' The ValueNotUsedCombo editor supplies the choices. A field value of -2000 is shown as the
    ''' not-used label, and any other value is shown as a number.
    ''' </summary>
    <Editor(GetType(ValueNotUsedCombo), GetType(UITypeEditor)), OurDisplayName("LBL_AirFlowWaterFlowRatio")> _
    Public Property AirWaterFlowRatioConv() As String
        Get
            ' This is an exact match on -2000; a stored value such as the default 1000 falls
            ' through to the converter.
            If AirWaterFlowRatioField = -2000 Then
                Return rm.GetString("LBL_NotUsed")
            End If
            Return tpdxGlobals.Converter.GetStringByValue(AirWaterFlowRatioField, Conv.Empty, -1, 0)
        End Get
        Set(ByVal value As String)
            ' Input equal to the localized not-used label stores -2000, and any other text,
            ' including a number typed by hand, is parsed by the converter. For example, choosing
            ' the label and reading back gives the label again, while typing 1000 stores the
            ' parsed value.
            If value = rm.GetString("LBL_NotUsed") Then
                AirWaterFlowRatioField = -2000
            Else
                AirWaterFlowRatioField = tpdxGlobals.Converter.GetValueByString(value, Conv.Empty, 0, -1)
            End If
            ' The grid is redrawn so the shown text switches between the label and a number at
            ' once; nothing is refreshed when no grid is active.
            If tpdxGlobals.ActiveGrid IsNot Nothing Then
                tpdxGlobals.ActiveGrid.Refresh()
            End If
        End Set
    End Property


    Private MaxAirFlowRateField As Double
    Public Property MaxAirFlowRate() As Double
        Get
            Return MaxAirFlowRateField
        End Get
        Set(ByVal value As Double)
            MaxAirFlowRateField = value
        End Set
    End Property
    <OurDisplayName("LBL_MaxAirFlowRate")> _
                Public Property MaxAirFlowRateConv() As String
        Get
            Dim x As String = ""
            ' The maximum and fan-mode-two air flow rates both use the Flow conversion, so they
            ' display in the same units.
            x = tpdxGlobals.Converter.GetStringByValue(MaxAirFlowRateField, Conv.Flow)
            Return x
        End Get
        Set(ByVal value As String)
            Dim x As Double = tpdxGlobals.Converter.GetValueByString(value, Conv.Flow)
            MaxAirFlowRateField = x
        End Set
    End Property

    Private FanModeTwoFlowRateField As Double
    Public Property FanModeTwoFlowRate() As Double
        Get
            Return FanModeTwoFlowRateField
        End Get
        Set(ByVal value As Double)
            FanModeTwoFlowRateField = value
        End Set
    End Property
    <OurDisplayName("LBL_FanModeTwoAirFlowRate")> _
                Public Property FanModeTwoFlowRateConv() As String
        Get
            Dim x As String = ""
            x = tpdxGlobals.Converter.GetStringByValue(FanModeTwoFlowRateField, Conv.Flow)
            Return x
        End Get
        Set(ByVal value As String)
            Dim x As Double = tpdxGlobals.Converter.GetValueByString(value, Conv.Flow)
            FanModeTwoFlowRateField = x
        End Set
    End Property

    ''' <summary>
    ''' FanModeTwoRatio and SFP have no Conv wrapper, so the grid edits the raw Double under its
    ''' display name.
    ''' </summary>
    Private FanModeTwoRatioField As Double
    <OurDisplayName("LBL_FanModeTwoRatio")> _
    Public Property FanModeTwoRatio() As Double
        Get
            Return FanModeTwoRatioField
        End Get
        Set(ByVal value As Double)
            FanModeTwoRatioField = value
        End Set
    End Property

    Private SFPField As Double
    <OurDisplayName("LBL_SFP")> _
    Public Property SFP() As Double
        Get
            Return SFPField
        End Get
        Set(ByVal value As Double)
            SFPField = value
        End Set
    End Property

    Private DesignSupplyTempField As Double = 0
    Public Property DesignSupplyTemp() As Double
        Get
            Return DesignSupplyTempField
        End Get
        Set(ByVal value As Double)
            DesignSupplyTempField = value
        End Set
    End Property
    <OurDisplayName("LBL_DesignWaterTempIntoTower")> _
                Public Property DesignSupplyTempConv() As String
        Get
            Dim x As String = ""
            x = tpdxGlobals.Converter.GetStringByValue(DesignSupplyTempField, Conv.DeltaTemperature)
            Return x
        End Get
        Set(ByVal value As String)
            Dim x As Double = tpdxGlobals.Converter.GetValueByString(value, Conv.DeltaTemperature)
            DesignSupplyTempField = x
        End Set
    End Property

    Private DesignDeltaTField As Double = 0
    Public Property DesignDeltaT() As Double
        Get
            Return DesignDeltaTField
        End Get
        Set(ByVal value As Double)
            DesignDeltaTField = value
        End Set
    End Property
    <OurDisplayName("LBL_DesignRange")> _
                Public Property DesignDeltaTConv() As String
        Get
            Dim x As String = ""
            x = tpdxGlobals.Converter.GetStringByValue(DesignDeltaTField, Conv.DeltaTemperatureInt)
            Return x
        End Get
        Set(ByVal value As String)
            Dim x As Double = tpdxGlobals.Converter.GetValueByString(value, Conv.DeltaTemperatureInt)
            DesignDeltaTField = x
        End Set
    End Property

    Private DesignExternalWetBulbField As Double = 0
    Public Property DesignExternalWetbulb() As Double
        Get
            Return DesignExternalWetBulbField
        End Get
        Set(ByVal value As Double)
            DesignExternalWetBulbField = value
        End Set
    End Property
    <OurDisplayName("LBL_DesignExternalWetBulb")> _
                Public Property DesignExternalWetBulbConv() As String
        Get
            Dim x As String = ""
            x = tpdxGlobals.Converter.GetStringByValue(DesignExternalWetBulbField, Conv.DeltaTemperature)
            Return x
        End Get
        Set(ByVal value As String)
            Dim x As Double = tpdxGlobals.Converter.GetValueByString(value, Conv.DeltaTemperature)
            DesignExternalWetBulbField = x
        End Set
    End Property

    Private DesignWaterFlowRateField As Double
    Public Property DesignWaterFlowRate() As Double
        Get
            Return DesignWaterFlowRateField
        End Get
        Set(ByVal value As Double)
            DesignWaterFlowRateField = value
        End Set
    End Property
    ''' <summary>
    ''' The ValuePumpDFRCombo editor offers the pump design flow choice. The field holds -1000 for
    ''' that choice and a flow value otherwise.
    ''' </summary>
    <OurDisplayName("LBL_DesignWaterFlowRate"), System.ComponentModel.Editor(GetType(ValuePumpDFRCombo), GetType(Drawing.Design.UITypeEditor))> _
    Public Property DesignWaterFlowRateConv() As String
        Get
            If DesignWaterFlowRateField = -1000 Then
                Return rm.GetString("LBL_AsPumpDesignFlowRate")
            End If
            Return tpdxGlobals.Converter.GetStringByValue(DesignWaterFlowRateField, tasconv.Conv.Flow, -1, 0)
        End Get
        Set(ByVal value As String)
            ' Text equal to the localized pump-design label stores -1000; any other text is parsed
            ' as a flow.
            If value = rm.GetString("LBL_AsPumpDesignFlowRate") Then
                DesignWaterFlowRateField = -1000
            Else
                DesignWaterFlowRateField = tpdxGlobals.Converter.GetValueByString(value, tasconv.Conv.Flow, 0, -1)
            End If
        End Set
    End Property
#End Region


    ''' <summary>
    ''' Builds a fresh tower, whose constructor sets defaults, then overwrites every field with this
    ''' tower's values. The fuel source is replaced by its counterpart from srcs, so srcs must hold
    ''' this tower's source as a key, because the dictionary indexer throws otherwise; a null source
    ''' stays null.
    ''' </summary>
    Public Overrides Function Clone(ByVal sys As TPDx.HVACBase, ByVal srcs As System.Collections.Generic.Dictionary(Of TPDx.FuelSource, TPDx.FuelSource), ByVal dcs As System.Collections.Generic.Dictionary(Of TPDx.DesignCondition, TPDx.DesignCondition), ByVal grps As System.Collections.Generic.Dictionary(Of TPDx.BaseGroup, TPDx.BaseGroup)) As TPDx.compBase
        Dim x As New compCoolingTower

        x.Name = Name
        x.GroupType = GroupType
        If FuelSourceField IsNot Nothing Then
            x.FuelSourceField = srcs(FuelSourceField)
        End If
        x.AirWaterFlowRatioField = AirWaterFlowRatioField
        x.CoolingSetpointField = CoolingSetpointField
        x.DesignDeltaTField = DesignDeltaTField
        x.DesignExternalWetBulbField = DesignExternalWetBulbField
        x.DesignSupplyTempField = DesignSupplyTempField
        x.DesignWaterFlowRateField = DesignWaterFlowRateField
        x.FanModeTwoFlowRateField = FanModeTwoFlowRateField
        x.FanModeTwoRatioField = FanModeTwoRatioField
        x.MaxAirFlowRateField = MaxAirFlowRateField
        x.MinSetpointDeltaTField = MinSetpointDeltaTField
        x.SFPField = SFPField

        Return x
    End Function

    ''' <summary>
    ''' With bAdd true, obj must be a TPD.PlantRoom and a new cooling tower is added to it. With
    ''' bAdd false, obj must be the existing TPD.CoolingTower to overwrite, and the CType calls
    ''' throw if obj is the other type.
    ''' </summary>
    Public Overrides Function Export(ByVal obj As Object, ByVal bAdd As Boolean) As Object
        Dim v As TPD.CoolingTower
        Dim p As TPD.PlantRoom
        If bAdd Then
            p = CType(obj, TPD.PlantRoom)
            v = p.AddCoolingTower
        Else
            v = CType(obj, TPD.CoolingTower)
            p = v.GetPlantRoom
        End If
        With v
            .Name = Name
            ' The design condition is marked fixed, and the maximum air flow rate is always
            ' written as a value, never as a sized quantity.
            .FixedDesignCondition = True
            v.Setpoint.Value = CoolingSetpointField
            .MinSetPDeltaT = MinSetpointDeltaTField
            ' Sentinels are passed through unchanged: -2000 reaches AirWaterFlowRatio and -1000
            ' reaches DesignWaterFlowRate, the same numbers the grid shows as labels.
            v.AirWaterFlowRatio = AirWaterFlowRatioField
            v.MaxAirFlowRate.Type = TPD.tpdSizedVariable.tpdSizedVariableValue
            v.MaxAirFlowRate.Value = MaxAirFlowRateField
            ' The fan-mode-two flow rate is written to MinAirFlowRate.
            v.MinAirFlowRate = FanModeTwoFlowRateField
            v.FanMode2Ratio = FanModeTwoRatioField
            v.FanSFP.Value = SFPField
            .DesignSupplyTemp = DesignSupplyTempField
            .DesignDeltaT = DesignDeltaTField
            v.DesignExternalWetbulb = DesignExternalWetBulbField
            v.DesignWaterFlowRate = DesignWaterFlowRateField

            ' The fuel source is linked through its TPDObject, and only when one is set.
            If FuelSource IsNot Nothing Then
                v.SetFuelSource(1, FuelSource.TPDObject)
            End If

            ' Recording the TPD GUID and object ties this component to what was just written, on
            ' both the add path and the update path.
            GUID = .GUID
            TPDObject = v

        End With
        Return v
    End Function

    Public Sub SetFuelSource(ByVal y As FuelSource)
        FuelSourceField = y
    End Sub

    ''' <summary>
    ''' Writes the base fields first, then this tower's settings under fixed element names; renaming
    ''' a key changes what is written.
    ''' </summary>
    Public Overrides Sub Serialise(ByVal node As TPDx.XmlWrapper)
        MyBase.Serialise(node)
        ' The fuel source is stored as an index into the project plant room's FuelSources list
        ' rather than as an object. SetFuelSource is passed so the wrapper can assign a source
        ' back to the field.
        node.SerialiseIndex(Of FuelSource)("FuelSource", tpdxGlobals.TheProject.Plantroom.FuelSources, FuelSourceField, AddressOf SetFuelSource)
        node.Serialise("DesignSupplyTemp", DesignSupplyTempField)
        node.Serialise("CoolingSetpoint", CoolingSetpointField)
        node.Serialise("FanModeTwoFlowRate", FanModeTwoFlowRateField)
        node.Serialise("DesignExternalWetBulb", DesignExternalWetBulbField)
        node.Serialise("MinSetpointDeltaT", MinSetpointDeltaTField)
        node.Serialise("AirWaterFlowRatio", AirWaterFlowRatioField)
        node.Serialise("MaxAirFlowRate", MaxAirFlowRateField)
        node.Serialise("FanModeTwoRatio", FanModeTwoRatioField)
        node.Serialise("SFP", SFPField)
        node.Serialise("DesignDeltaT", DesignDeltaTField)
        node.Serialise("DesignWaterFlowRate", DesignWaterFlowRateField)
    End Sub
End Class
