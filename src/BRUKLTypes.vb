''' <summary>
''' Wraps single enumeration values (HVAC system type, pump configuration, demand control type and
''' air flow regulation type) in small classes. Each class holds one value that can be set through
''' its constructor or its Type property. Each turns that value into display text through BRUKLFuncs
''' and writes it to XML under the name "value" through IXmlSerialise. The HVAC wrapper maps its
''' type to a PumpPowerData pair, giving a pump power category and a variable-pump flag. That
''' category has the same enum type as the power argument of BRUKLPumpConfigType.PumpPowerDensity,
''' which turns a configuration and category into a density figure.
''' </summary>
Public Class BRUKLHVACType
    Implements IXmlSerialise

    ''' <summary>
    ''' Starts at the enum's zero value when the parameterless constructor is used, and is the value
    ''' that ToString, the pump lookups and Serialise all read.
    ''' </summary>
    Private valueField As hvacType

    Public Sub New()

    End Sub

    Public Sub New(ByVal value As hvacType)
        valueField = value
    End Sub

    Public Overrides Function ToString() As String
        Return BRUKLFuncs.hvacTypeToString(valueField)
    End Function

    Public Property Type() As hvacType
        Get
            Return valueField
        End Get
        Set(ByVal value As hvacType)
            valueField = value
        End Set
    End Property

    ''' <summary>
    ''' Reads the field straight off the lookup result, so the held type must be one of the table's
    ''' keys, 0 to 26; GetVariablePump below has the same precondition.
    ''' </summary>
    Public Function GetPumpPowerType() As enumPumpPower
        Return (PumpPowerDataLookup(valueField)).ePumpPower
    End Function

    Public Function GetVariablePump() As Boolean
        Return (PumpPowerDataLookup(valueField)).bVariablePump
    End Function

    ''' <summary>
    ''' Rebuilds the table on every call and keys it by the enum's integer value rather than by the
    ''' enum itself. For example, value 14 gives BothLTHWAndCHW with a variable pump, while 12 gives
    ''' BothLTHWAndCHW without one. The lookup uses the eType argument, not the held value, so it
    ''' can be called for any HVAC type.
    ''' </summary>
    Public Function PumpPowerDataLookup(ByVal eType As hvacType) As PumpPowerData
        Dim data As New Dictionary(Of Integer, PumpPowerData)

        data.Add(0, New PumpPowerData(enumPumpPower.None, False))
        data.Add(1, New PumpPowerData(enumPumpPower.LTHWOnly, True))
        data.Add(2, New PumpPowerData(enumPumpPower.LTHWOnly, True))
        data.Add(3, New PumpPowerData(enumPumpPower.LTHWOnly, True))
        data.Add(4, New PumpPowerData(enumPumpPower.None, False))
        data.Add(5, New PumpPowerData(enumPumpPower.None, False))
        data.Add(6, New PumpPowerData(enumPumpPower.None, False))
        data.Add(7, New PumpPowerData(enumPumpPower.None, False))
        data.Add(8, New PumpPowerData(enumPumpPower.None, False))
        data.Add(9, New PumpPowerData(enumPumpPower.None, False))
        data.Add(10, New PumpPowerData(enumPumpPower.None, False))
        data.Add(11, New PumpPowerData(enumPumpPower.None, False))
        data.Add(12, New PumpPowerData(enumPumpPower.BothLTHWAndCHW, False))
        data.Add(13, New PumpPowerData(enumPumpPower.BothLTHWAndCHW, False))
        data.Add(14, New PumpPowerData(enumPumpPower.BothLTHWAndCHW, True))
        data.Add(15, New PumpPowerData(enumPumpPower.BothLTHWAndCHW, True))
        data.Add(16, New PumpPowerData(enumPumpPower.BothLTHWAndCHW, True))
        data.Add(17, New PumpPowerData(enumPumpPower.BothLTHWAndCHW, False))
        data.Add(18, New PumpPowerData(enumPumpPower.BothLTHWAndCHW, False))
        data.Add(19, New PumpPowerData(enumPumpPower.BothLTHWAndCHW, False))
        data.Add(20, New PumpPowerData(enumPumpPower.BothLTHWAndCHW, False))
        data.Add(21, New PumpPowerData(enumPumpPower.BothLTHWAndCHW, False))
        data.Add(22, New PumpPowerData(enumPumpPower.BothLTHWAndCHW, True))
        data.Add(23, New PumpPowerData(enumPumpPower.BothLTHWAndCHW, True))
        data.Add(24, New PumpPowerData(enumPumpPower.BothLTHWAndCHW, False))
        data.Add(25, New PumpPowerData(enumPumpPower.None, False))
        data.Add(26, New PumpPowerData(enumPumpPower.None, False))

        Dim p As PumpPowerData
        ' A value with no entry returns Nothing instead of raising, which leaves the handling to
        ' the caller.
        If data.ContainsKey(CInt(eType)) Then
            p = data.Item(CInt(eType))
        Else
            p = Nothing
        End If

        Return p
    End Function

    Public Sub Serialise(ByVal node As XmlWrapper) Implements IXmlSerialise.Serialise
        node.SerialiseEnum(Of hvacType)("value", valueField)
    End Sub

End Class

Public Class BRUKLPumpConfigType
    Implements IXmlSerialise

    ''' <summary>
    ''' Used by ToString and Serialise only; PumpPowerDensity takes its configuration as an argument
    ''' and ignores this field.
    ''' </summary>
    Private valueField As enumPumpConfig

    Public Sub New()
    End Sub

    Public Sub New(ByVal value As enumPumpConfig)
        valueField = value
    End Sub

    Public Overrides Function ToString() As String
        Return BRUKLFuncs.enumPumpConfigToString(valueField)
    End Function

    Public Property Type() As enumPumpConfig
        Get
            Return valueField
        End Get
        Set(ByVal value As enumPumpConfig)
            valueField = value
        End Set
    End Property

    ''' <summary>
    ''' Picks a fixed figure from the pair of configuration and pump power category. For example,
    ''' VSPSensorInSystem with BothLTHWAndCHW returns 1.1, and CSP with LTHWOnly returns 0.6.
    ''' </summary>
    Public Function PumpPowerDensity(ByVal config As enumPumpConfig, ByVal power As enumPumpPower) As Double
        ' Stays 0 for any combination without a case, such as a power category of None or a
        ' configuration not listed below.
        Dim f As Double = 0

        Select Case config
            Case enumPumpConfig.CSP
                Select Case power
                    Case enumPumpPower.LTHWOnly
                        f = 0.6
                    Case enumPumpPower.BothLTHWAndCHW
                        f = 1.8
                End Select
            Case enumPumpConfig.VSPMultipleSensorsInSystem
                Select Case power
                    Case enumPumpPower.LTHWOnly
                        f = 0.3
                    Case enumPumpPower.BothLTHWAndCHW
                        f = 0.9
                End Select
            Case enumPumpConfig.VSPSensorAcrossPump
                Select Case power
                    Case enumPumpPower.LTHWOnly
                        f = 0.5
                    Case enumPumpPower.BothLTHWAndCHW
                        f = 1.5
                End Select
            Case enumPumpConfig.VSPSensorInSystem
                Select Case power
                    Case enumPumpPower.LTHWOnly
                        f = 0.4
                    Case enumPumpPower.BothLTHWAndCHW
                        f = 1.1
                End Select
        End Select

        Return f
    End Function

    Public Sub Serialise(ByVal node As XmlWrapper) Implements IXmlSerialise.Serialise
        node.SerialiseEnum(Of enumPumpConfig)("value", valueField)
    End Sub

End Class

Public Class BRUKLDemandControlType
    Implements IXmlSerialise

    Private valueField As DemandControlType

    Public Sub New()
    End Sub

    Public Sub New(ByVal value As DemandControlType)
        valueField = value
    End Sub

    Public Overrides Function ToString() As String
        Return BRUKLFuncs.DemandControlTypeToString(valueField)
    End Function

    Public Property Type() As DemandControlType
        Get
            Return valueField
        End Get
        Set(ByVal value As DemandControlType)
            valueField = value
        End Set
    End Property

    ''' <summary>
    ''' Delegates to BRUKLFuncs.DemandControlCoeffLookup with the current Type, so the coefficient
    ''' follows any change made through the Type setter.
    ''' </summary>
    Public ReadOnly Property Coefficient() As Double
        Get
            Return BRUKLFuncs.DemandControlCoeffLookup(Type)
        End Get
    End Property

    Public Sub Serialise(ByVal node As XmlWrapper) Implements IXmlSerialise.Serialise
        node.SerialiseEnum(Of DemandControlType)("value", valueField)
    End Sub

End Class

Public Class BRUKLAirFlowRegulationType
    Implements IXmlSerialise

    Private valueField As AirFlowRegulationType

    Public Sub New()
    End Sub

    Public Sub New(ByVal value As AirFlowRegulationType)
        valueField = value
    End Sub

    Public Overrides Function ToString() As String
        Return BRUKLFuncs.AirFlowRegulationTypeToString(valueField)
    End Function

    Public Property Type() As AirFlowRegulationType
        Get
            Return valueField
        End Get
        Set(ByVal value As AirFlowRegulationType)
            valueField = value
        End Set
    End Property

    Public Sub Serialise(ByVal node As XmlWrapper) Implements IXmlSerialise.Serialise
        ' Like the other wrappers, writes the raw enum under the name "value" through
        ' XmlWrapper.SerialiseEnum.
        node.SerialiseEnum(Of AirFlowRegulationType)("value", valueField)
    End Sub

End Class

''' <summary>
''' Holds the pump power category and variable-pump flag as public fields, set once by the
''' constructor; PumpPowerDataLookup creates one of these for each table entry.
''' </summary>
Public Class PumpPowerData
    Public ePumpPower As enumPumpPower
    Public bVariablePump As Boolean

    Public Sub New(ByVal power As enumPumpPower, ByVal bVar As Boolean)
        ePumpPower = power
        bVariablePump = bVar
    End Sub
End Class
