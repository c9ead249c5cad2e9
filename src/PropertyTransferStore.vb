''' <summary>
''' Stores fan and heat-exchanger settings. The supply, extract and terminal fans each have a Set
''' flag beside their values, and the exchanger has a flag with sensible and latent efficiencies.
''' Nothing here ties a value to its flag, so callers set and read both. AmendForUKBR rewrites some
''' of the stored values in place, and Serialise handles every field under a fixed key.
''' </summary>
Public Class PropertyTransferStore
    Implements IXmlSerialise

    Private SupplyFanSetField As Boolean
    Private SupplyFanSFPField As Double
    Private SupplyFanHeatGainField As Double

    Private ExtractFanSetField As Boolean
    Private ExtractFanSFPField As Double
    Private ExtractFanHeatGainField As Double

    Private ExchangerSetField As Boolean
    Private ExchangerSensEffField As Double
    Private ExchangerLateEffField As Double

    Private TerminalFanSetField As Boolean
    Private TerminalFanFlowSizeTypeField As Integer
    Private TerminalFanFlowRateField As Double
    Private TerminalFanFlowRateACHField As Double
    Private TerminalFanFlowRatePerAreaField As Double
    Private TerminalFanSFPField As Double
    Private TerminalFanHeatGainField As Double

    ''' <summary>
    ''' The four flags start False, the numeric fields start at 0, and the terminal fan size type
    ''' starts at enum value 0.
    ''' </summary>
    Public Sub New()
        SupplyFanSet = False
        ExtractFanSet = False
        ExchangerSet = False
        TerminalFanSet = False
    End Sub

    ''' <summary>
    ''' Setting a flag does not clear or check the values in its group, and changing a value does
    ''' not set the flag.
    ''' </summary>
    Public Property SupplyFanSet As Boolean
        Get
            Return SupplyFanSetField
        End Get
        Set(value As Boolean)
            SupplyFanSetField = value
        End Set
    End Property

    Public Property SupplyFanSFP As Double
        Get
            Return SupplyFanSFPField
        End Get
        Set(value As Double)
            SupplyFanSFPField = value
        End Set
    End Property

    Public Property SupplyFanHeatGain As Double
        Get
            Return SupplyFanHeatGainField
        End Get
        Set(value As Double)
            SupplyFanHeatGainField = value
        End Set
    End Property

    Public Property ExtractFanSet As Boolean
        Get
            Return ExtractFanSetField
        End Get
        Set(value As Boolean)
            ExtractFanSetField = value
        End Set
    End Property

    Public Property ExtractFanSFP As Double
        Get
            Return ExtractFanSFPField
        End Get
        Set(value As Double)
            ExtractFanSFPField = value
        End Set
    End Property

    Public Property ExtractFanHeatGain As Double
        Get
            Return ExtractFanHeatGainField
        End Get
        Set(value As Double)
            ExtractFanHeatGainField = value
        End Set
    End Property

    Public Property ExchangerSet As Boolean
        Get
            Return ExchangerSetField
        End Get
        Set(value As Boolean)
            ExchangerSetField = value
        End Set
    End Property

    Public Property ExchangerSensEff As Double
        Get
            Return ExchangerSensEffField
        End Get
        Set(value As Double)
            ExchangerSensEffField = value
        End Set
    End Property

    Public Property ExchangerLateEff As Double
        Get
            Return ExchangerLateEffField
        End Get
        Set(value As Double)
            ExchangerLateEffField = value
        End Set
    End Property

    Public Property TerminalFanSet As Boolean
        Get
            Return TerminalFanSetField
        End Get
        Set(value As Boolean)
            TerminalFanSetField = value
        End Set
    End Property

    Public Property TerminalFanFlowSizeType As tpdxEnums.FanType
        Get
            ' The size type is kept as an integer and cast on each read, so any stored integer
            ' comes back as that enum value, even when it names no defined member.
            Return CType(TerminalFanFlowSizeTypeField, tpdxEnums.FanType)
        End Get
        Set(value As tpdxEnums.FanType)
            TerminalFanFlowSizeTypeField = CInt(value)
        End Set
    End Property

    Public Property TerminalFanFlowRate As Double
        Get
            Return TerminalFanFlowRateField
        End Get
        Set(value As Double)
            TerminalFanFlowRateField = value
        End Set
    End Property

    Public Property TerminalFanFlowRateACH As Double
        Get
            Return TerminalFanFlowRateACHField
        End Get
        Set(value As Double)
            TerminalFanFlowRateACHField = value
        End Set
    End Property

    'm3/h per m2 (i.e. ACH * ceiling height)
    Public Property TerminalFanFlowPerArea As Double
        Get
            Return TerminalFanFlowRatePerAreaField
        End Get
        Set(value As Double)
            TerminalFanFlowRatePerAreaField = value
        End Set
    End Property

    Public Property TerminalFanSFP As Double
        Get
            Return TerminalFanSFPField
        End Get
        Set(value As Double)
            TerminalFanSFPField = value
        End Set
    End Property

    Public Property TerminalFanHeatGain As Double
        Get
            Return TerminalFanHeatGainField
        End Get
        Set(value As Double)
            TerminalFanHeatGainField = value
        End Set
    End Property

    Public Sub AmendForUKBR()
        ' All three fan heat gains and the latent exchanger efficiency are zeroed whatever the Set
        ' flags say. The sensible efficiency and the specific fan powers are left unchanged.
        SupplyFanHeatGain = 0
        ExtractFanHeatGain = 0
        TerminalFanHeatGain = 0
        ExchangerLateEff = 0

        ' Only a Sized terminal fan is switched to air-change sizing, and its ACH defaults to 8
        ' only when it is zero. Sized with ACH 0 becomes 8 ACH, Sized with ACH 4 stays at 4 ACH,
        ' and a fan already on ACH with 0 is left alone.
        If TerminalFanFlowSizeType = tpdxEnums.FanType.Sized Then
            TerminalFanFlowSizeType = tpdxEnums.FanType.AirChangesPerHour
            If TerminalFanFlowRateACH = 0 Then TerminalFanFlowRateACH = 8
        End If
    End Sub

#Region "XML serialisation"

    Public Sub Serialise(node As XmlWrapper) Implements IXmlSerialise.Serialise
        ' The same method serves reading and writing through node, and each string is the stored
        ' key for its field.
        node.Serialise("SupplyFanSet", SupplyFanSetField)
        node.Serialise("SupplyFanSFP", SupplyFanSFPField)
        node.Serialise("SupplyFanHeatGain", SupplyFanHeatGainField)
        node.Serialise("ExtractFanSet", ExtractFanSetField)
        node.Serialise("ExtractFanSFP", ExtractFanSFPField)
        node.Serialise("ExtractFanHeatGain", ExtractFanHeatGainField)
        node.Serialise("ExchangerSet", ExchangerSetField)
        node.Serialise("ExchangerSensEff", ExchangerSensEffField)
        node.Serialise("ExchangerLateEff", ExchangerLateEffField)
        node.Serialise("TerminalFanSet", TerminalFanSetField)
        ' The size type is written as its integer field, not as the enum name.
        node.Serialise("TerminalFanFlowSizeType", TerminalFanFlowSizeTypeField)
        node.Serialise("TerminalFanFlowRate", TerminalFanFlowRateField)
        node.Serialise("TerminalFanFlowRateACH", TerminalFanFlowRateACHField)
        ' The key and the field both say TerminalFanFlowRatePerArea, while the public property is
        ' TerminalFanFlowPerArea.
        node.Serialise("TerminalFanFlowRatePerArea", TerminalFanFlowRatePerAreaField)
        node.Serialise("TerminalFanSFP", TerminalFanSFPField)
        node.Serialise("TerminalFanHeatGain", TerminalFanHeatGainField)
    End Sub
#End Region 'XML serialisation
End Class
