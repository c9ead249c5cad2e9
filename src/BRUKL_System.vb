' Holds one system's regulation settings: a heating, a cooling and a hot-water circuit, plus enum
' choices for HVAC type, fan, pump configuration, demand control, air-flow regulation, shell
' assumption and a monitoring flag. These settings can be cloned and read from or written to XML
' through XmlWrapper. Each enum choice sits in a small wrapper class that holds one value, gets
' its display text from BRUKLFuncs and serialises it as a "value" element. When a circuit is the
' same instance as a plantroom group's RegsObject, only the group's index is stored, and on
' reading the circuit is reattached to that shared object, so the plantroom groups must be loaded
' first. The combo classes build the choice lists for grid editing, mostly by walking enum values
' upward until the text conversion yields the empty literal.
Imports System.ComponentModel

''' <summary>
''' Circuit fields start as fresh objects, while the enum wrappers stay Nothing until their property
''' is first read. Serialise works on the backing fields directly, so it neither creates nor relies
''' on those lazy defaults.
''' </summary>
Public Class BRUKL_System
    Inherits RegulationObject
    ''' <summary>
    ''' On reading this may be replaced by a plantroom heat group's RegsObject, and is then shared
    ''' with that group and with any other system that stores the same index.
    ''' </summary>
    Private BRUKL_HeatCircField As BRUKL_HeatCirc = New BRUKL_HeatCirc
    Property BRUKL_HeatCirc() As BRUKL_HeatCirc
        Get
            Return BRUKL_HeatCircField
        End Get
        Set(ByVal value As BRUKL_HeatCirc)
            BRUKL_HeatCircField = value
        End Set
    End Property

    Private BRUKL_CoolCircField As BRUKL_CoolCirc = New BRUKL_CoolCirc
    Property BRUKL_CoolCirc() As BRUKL_CoolCirc
        Get
            Return BRUKL_CoolCircField
        End Get
        Set(ByVal value As BRUKL_CoolCirc)
            BRUKL_CoolCircField = value
        End Set
    End Property

    Private BRUKL_DHWCircField As BRUKL_DHWCirc = New BRUKL_DHWCirc
    Property BRUKL_DHWCirc() As BRUKL_DHWCirc
        Get
            Return BRUKL_DHWCircField
        End Get
        Set(ByVal value As BRUKL_DHWCirc)
            BRUKL_DHWCircField = value
        End Set
    End Property

    Private HVACTypeField As BRUKLHVACType = Nothing
    Property HVACType() As BRUKLHVACType
        Get
            ' The getter never returns Nothing: a missing wrapper, including one cleared through
            ' the setter, is replaced with hvacType.NHC on the next read. The wrapper properties
            ' below follow the same pattern, each with its own default.
            If HVACTypeField Is Nothing Then HVACTypeField = New BRUKLHVACType(Global.TPDx.hvacType.NHC)
            Return HVACTypeField
        End Get
        Set(ByVal value As BRUKLHVACType)
            HVACTypeField = value
        End Set
    End Property

    Private FanTypeField As BRUKLFanType = Nothing
    Property FanType() As BRUKLFanType
        Get
            If FanTypeField Is Nothing Then FanTypeField = New BRUKLFanType(hvacTypeFan.NBcmvihchr)
            Return FanTypeField
        End Get
        Set(ByVal value As BRUKLFanType)
            FanTypeField = value
        End Set
    End Property

    Private PumpConfigTypeField As BRUKLPumpConfigType = Nothing
    Property PumpConfigType() As BRUKLPumpConfigType
        Get
            If PumpConfigTypeField Is Nothing Then PumpConfigTypeField = New BRUKLPumpConfigType(enumPumpConfig.CSP)
            Return PumpConfigTypeField
        End Get
        Set(ByVal value As BRUKLPumpConfigType)
            PumpConfigTypeField = value
        End Set
    End Property

    Private DemandControlTypeField As BRUKLDemandControlType = Nothing
    Property DemandControlType() As BRUKLDemandControlType
        Get
            ' The default None is also the one entry the demand-control combo always offers,
            ' whatever the system type.
            If DemandControlTypeField Is Nothing Then DemandControlTypeField = New BRUKLDemandControlType(TPDx.DemandControlType.None)
            Return DemandControlTypeField
        End Get
        Set(ByVal value As BRUKLDemandControlType)
            DemandControlTypeField = value
        End Set
    End Property

    Private AirFlowRegulationTypeField As BRUKLAirFlowRegulationType = Nothing
    Property AirFlowRegulationType() As BRUKLAirFlowRegulationType
        Get
            ' Defaults to DamperControl when first read, as the other wrappers default to their
            ' own first choice.
            If AirFlowRegulationTypeField Is Nothing Then AirFlowRegulationTypeField = New BRUKLAirFlowRegulationType(TPDx.AirFlowRegulationType.DamperControl)
            Return AirFlowRegulationTypeField
        End Get
        Set(ByVal value As BRUKLAirFlowRegulationType)
            AirFlowRegulationTypeField = value
        End Set
    End Property


    Private ShellAssumedField As BRUKLShellAssumedType = Nothing
    Property ShellAssumed() As BRUKLShellAssumedType
        Get
            If ShellAssumedField Is Nothing Then ShellAssumedField = New BRUKLShellAssumedType(ShellAssumedType.NA)
            Return ShellAssumedField
        End Get
        Set(ByVal value As BRUKLShellAssumedType)
            ShellAssumedField = value
        End Set
    End Property

    ''' <summary>
    ''' A plain Boolean, unlike the wrapped choices; it starts True for a new system and is copied
    ''' and serialised as is.
    ''' </summary>
    Private HVACMonitoringField As Boolean = True
    Property HVACMonitoring() As Boolean
        Get
            Return HVACMonitoringField
        End Get
        Set(value As Boolean)
            HVACMonitoringField = value
        End Set
    End Property

    ''' <summary>
    ''' Circuits are cloned into new objects, so a copy never shares them with the plantroom groups;
    ''' when the copy is serialised, GetIndex finds no match and the circuits are written inline.
    ''' </summary>
    Public Overrides Function Clone() As RegulationObject
        Dim newObj As BRUKL_System = New BRUKL_System
        newObj.BRUKL_CoolCirc = Me.BRUKL_CoolCirc.Clone
        newObj.BRUKL_DHWCirc = Me.BRUKL_DHWCirc.Clone
        newObj.BRUKL_HeatCirc = Me.BRUKL_HeatCirc.Clone
        ' Enum values are copied into wrappers that the new object's getters create on demand, so
        ' the two systems never share wrapper instances.
        newObj.DemandControlType.Type = Me.DemandControlType.Type
        newObj.AirFlowRegulationType.Type = Me.AirFlowRegulationType.Type
        newObj.FanType.Type = Me.FanType.Type
        newObj.HVACType.Type = Me.HVACType.Type
        newObj.PumpConfigType.Type = Me.PumpConfigType.Type
        newObj.ShellAssumed.Type = Me.ShellAssumed.Type
        newObj.HVACMonitoring = Me.HVACMonitoring
        Return newObj
    End Function
    ''' <summary>
    ''' Performs a linear search by reference identity (Is), not by equality. It returns the
    ''' position of the first group whose RegsObject is exactly this instance, or -1 when none is,
    ''' including for an empty collection. Example: with three heat groups where the second holds
    ''' this circuit, the result is 1.
    ''' </summary>
    Private Function GetIndex(Of T As BaseGroup)(ByRef grps As Collections.ObjectModel.Collection(Of T), ByRef item As RegulationObject) As Integer
        For i = 0 To grps.Count - 1
            Dim item1 As T = grps(i)
            If item1.RegsObject Is item Then
                Return i
            End If
        Next
        Return -1
    End Function
    ''' <summary>
    ''' The same method both writes and reads, selected by node.Type. The three circuit blocks
    ''' repeat one scheme, then the six wrappers and the monitoring flag follow, and both paths must
    ''' keep the same element names and order.
    ''' </summary>
    Overrides Sub Serialise(node As XmlWrapper)
        Dim hvcIndex As Integer
        Dim coolIndex As Integer
        Dim dhwIndex As Integer
        If node.Type = XmlWrapper.WRType.Write Then
            ' Writing: a circuit owned by a plantroom group is stored only as its index so that it
            ' relinks on load; any other circuit is written in full. Exactly one of the two
            ' elements is written, never both.
            hvcIndex = GetIndex(tpdxGlobals.TheProject.Plantroom.HeatGroups, BRUKL_HeatCircField)
            If hvcIndex = -1 Then
                node.Serialise(Of BRUKL_HeatCirc)("BRUKL_HeatCirc", BRUKL_HeatCircField)
            Else
                node.Serialise("BRUKL_HeatCircIndex", hvcIndex)
            End If
        Else
            ' Reading: -1 is preset so that, if nothing overwrites it, the full circuit element is
            ' read instead of a group reference.
            hvcIndex = -1
            node.Serialise("BRUKL_HeatCircIndex", hvcIndex)
            If hvcIndex = -1 Then
                node.Serialise(Of BRUKL_HeatCirc)("BRUKL_HeatCirc", BRUKL_HeatCircField)
            Else
                ' This takes the group's object itself rather than a copy, so edits through either
                ' side show on both. The index must lie within the current HeatGroups, which
                ' therefore have to be populated before this system is read.
                BRUKL_HeatCircField = tpdxGlobals.TheProject.Plantroom.HeatGroups(hvcIndex).RegsObject
            End If
        End If
        If node.Type = XmlWrapper.WRType.Write Then
            ' The cooling circuit uses the same index-or-inline scheme, against CoolGroups.
            coolIndex = GetIndex(tpdxGlobals.TheProject.Plantroom.CoolGroups, BRUKL_CoolCircField)
            If coolIndex = -1 Then
                node.Serialise(Of BRUKL_CoolCirc)("BRUKL_CoolCirc", BRUKL_CoolCircField)
            Else
                node.Serialise("BRUKL_CoolCircIndex", coolIndex)
            End If
        Else
            coolIndex = -1
            node.Serialise("BRUKL_CoolCircIndex", coolIndex)
            If coolIndex = -1 Then
                node.Serialise(Of BRUKL_CoolCirc)("BRUKL_CoolCirc", BRUKL_CoolCircField)
            Else
                BRUKL_CoolCircField = tpdxGlobals.TheProject.Plantroom.CoolGroups(coolIndex).RegsObject
            End If
        End If
        If node.Type = XmlWrapper.WRType.Write Then
            ' The hot-water circuit uses the same index-or-inline scheme, against DHWGroups.
            dhwIndex = GetIndex(tpdxGlobals.TheProject.Plantroom.DHWGroups, BRUKL_DHWCircField)
            If dhwIndex = -1 Then
                node.Serialise(Of BRUKL_DHWCirc)("BRUKL_DHWCirc", BRUKL_DHWCircField)
            Else
                node.Serialise("BRUKL_DHWCircIndex", dhwIndex)
            End If
        Else
            dhwIndex = -1
            node.Serialise("BRUKL_DHWCircIndex", dhwIndex)
            If dhwIndex = -1 Then
                node.Serialise(Of BRUKL_DHWCirc)("BRUKL_DHWCirc", BRUKL_DHWCircField)
            Else
                BRUKL_DHWCircField = tpdxGlobals.TheProject.Plantroom.DHWGroups(dhwIndex).RegsObject
            End If
        End If
        ' The wrappers go through their backing fields, so on writing, a wrapper never read
        ' through its property is passed as Nothing rather than as its default.
        node.Serialise(Of BRUKLHVACType)("HVACType", HVACTypeField)
        node.Serialise(Of BRUKLFanType)("FanType", FanTypeField)
        node.Serialise(Of BRUKLPumpConfigType)("PumpConfigType", PumpConfigTypeField)
        node.Serialise(Of BRUKLDemandControlType)("DemandControlType", DemandControlTypeField)
        node.Serialise(Of BRUKLAirFlowRegulationType)("AirFlowRegulationType", AirFlowRegulationTypeField)
        node.Serialise(Of BRUKLShellAssumedType)("ShellAssumed", ShellAssumedField)
        node.Serialise("HVACMonitoring", HVACMonitoringField)
    End Sub
End Class

''' <summary>
''' Heating circuit settings: a heat source and a heating type, each created lazily with its default
''' (LTHWb and BNBNG) and serialised under its own element name.
''' </summary>
Public Class BRUKL_HeatCirc
    Inherits RegulationObject
    Private BRUKLHeatSourceField As BRUKLHeatSource = Nothing
    Property HeatSource() As BRUKLHeatSource
        Get
            If BRUKLHeatSourceField Is Nothing Then BRUKLHeatSourceField = New BRUKLHeatSource(hvacHeatSource.LTHWb)
            Return BRUKLHeatSourceField
        End Get
        Set(ByVal value As BRUKLHeatSource)
            BRUKLHeatSourceField = value
        End Set
    End Property


    Private BRUKLHeatingTypeField As BRUKLHeatingType = Nothing
    Property HeatingType() As BRUKLHeatingType
        Get
            If BRUKLHeatingTypeField Is Nothing Then BRUKLHeatingTypeField = New BRUKLHeatingType(hvacTypeHeating.BNBNG)
            Return BRUKLHeatingTypeField
        End Get
        Set(ByVal value As BRUKLHeatingType)
            BRUKLHeatingTypeField = value
        End Set
    End Property

    ''' <summary>
    ''' Builds fresh wrappers through the getters and copies only the enum values, so clone and
    ''' original stay independent.
    ''' </summary>
    Public Overrides Function Clone() As RegulationObject
        Dim newObj As BRUKL_HeatCirc = New BRUKL_HeatCirc
        newObj.HeatingType.Type = Me.HeatingType.Type
        newObj.HeatSource.Type = Me.HeatSource.Type
        Return newObj
    End Function
    Overrides Sub Serialise(node As XmlWrapper)
        node.Serialise(Of BRUKLHeatSource)("BRUKLHeatSource", BRUKLHeatSourceField)
        node.Serialise(Of BRUKLHeatingType)("BRUKLHeatingType", BRUKLHeatingTypeField)
    End Sub
End Class

''' <summary>
''' Cooling circuit settings, holding only a cooling type that defaults to Pacsdt on first read.
''' </summary>
Public Class BRUKL_CoolCirc
    Inherits RegulationObject
    Private BRUKLCoolingTypeField As BRUKLCoolingType = Nothing
    Property CoolingType() As BRUKLCoolingType
        Get
            If BRUKLCoolingTypeField Is Nothing Then BRUKLCoolingTypeField = New BRUKLCoolingType(hvacTypeCooling.Pacsdt)
            Return BRUKLCoolingTypeField
        End Get
        Set(ByVal value As BRUKLCoolingType)
            BRUKLCoolingTypeField = value
        End Set
    End Property

    Public Overrides Function Clone() As RegulationObject
        Dim newObj As BRUKL_CoolCirc = New BRUKL_CoolCirc
        newObj.CoolingType.Type = Me.CoolingType.Type
        Return newObj
    End Function
    Overrides Sub Serialise(node As XmlWrapper)
        node.Serialise(Of BRUKLCoolingType)("BRUKLCoolingType", BRUKLCoolingTypeField)
    End Sub
End Class

''' <summary>
''' Hot-water circuit settings, holding only a DHW type that defaults to DFng on first read.
''' </summary>
Public Class BRUKL_DHWCirc
    Inherits RegulationObject
    Private BRUKLDHWTypeField As BRUKLDHWType = Nothing
    Property DHWType() As BRUKLDHWType
        Get
            If BRUKLDHWTypeField Is Nothing Then BRUKLDHWTypeField = New BRUKLDHWType(hvacTypeDHW.DFng)
            Return BRUKLDHWTypeField
        End Get
        Set(ByVal value As BRUKLDHWType)
            BRUKLDHWTypeField = value
        End Set
    End Property
    Public Overrides Function Clone() As RegulationObject
        Dim newObj As BRUKL_DHWCirc = New BRUKL_DHWCirc
        newObj.DHWType.Type = Me.DHWType.Type
        Return newObj
    End Function
    Overrides Sub Serialise(node As XmlWrapper)
        node.Serialise(Of BRUKLDHWType)("BRUKLDHWType", BRUKLDHWTypeField)
    End Sub
End Class

''' <summary>
''' A thin wrapper holding one hvacHeatSource value; the parameterless constructor leaves it at the
''' enum's default. The wrapper classes below repeat this shape for other enums.
''' </summary>
Public Class BRUKLHeatSource
    Implements IXmlSerialise

    Private valueField As hvacHeatSource
    Sub New()

    End Sub
    Sub New(ByVal value As hvacHeatSource)
        valueField = value
    End Sub

    ''' <summary>
    ''' The text comes from BRUKLFuncs, and the combos use that same function to decide where their
    ''' lists end, so a value whose text is the empty literal is never offered.
    ''' </summary>
    Overrides Function ToString() As String
        Return BRUKLFuncs.hvacHeatSourceToString(valueField)
    End Function

    Public Property Type() As hvacHeatSource
        Get
            Return valueField
        End Get
        Set(ByVal value As hvacHeatSource)
            valueField = value
        End Set
    End Property

    ''' <summary>
    ''' Stores the enum under a child element named value. Every wrapper uses that same name, so the
    ''' enclosing element name chosen by the caller is what tells the wrappers apart.
    ''' </summary>
    Public Sub Serialise(node As XmlWrapper) Implements IXmlSerialise.Serialise
        node.SerialiseEnum(Of hvacHeatSource)("value", valueField)
    End Sub
End Class
Public Class BRUKLHeatingType
    Implements IXmlSerialise

    Private valueField As hvacTypeHeating
    Sub New()

    End Sub
    Sub New(ByVal value As hvacTypeHeating)
        valueField = value
    End Sub

    Overrides Function ToString() As String
        Return BRUKLFuncs.hvacTypeHeatingToString(valueField)
    End Function

    Public Property Type() As hvacTypeHeating
        Get
            Return valueField
        End Get
        Set(ByVal value As hvacTypeHeating)
            valueField = value
        End Set
    End Property

    Public Sub Serialise(node As XmlWrapper) Implements IXmlSerialise.Serialise
        node.SerialiseEnum(Of hvacTypeHeating)("value", valueField)
    End Sub
End Class
Public Class BRUKLFanType
    Implements IXmlSerialise

    Private valueField As hvacTypeFan
    Sub New()

    End Sub
    Sub New(ByVal value As hvacTypeFan)
        valueField = value
    End Sub

    Overrides Function ToString() As String
        Return BRUKLFuncs.hvacTypeFanToString(valueField)
    End Function

    Public Property Type() As hvacTypeFan
        Get
            Return valueField
        End Get
        Set(ByVal value As hvacTypeFan)
            valueField = value
        End Set
    End Property

    Public Sub Serialise(node As XmlWrapper) Implements IXmlSerialise.Serialise
        node.SerialiseEnum(Of hvacTypeFan)("value", valueField)
    End Sub
End Class

Public Class BRUKLCoolingType
    Implements IXmlSerialise

    Private valueField As hvacTypeCooling
    Sub New()

    End Sub
    Sub New(ByVal value As hvacTypeCooling)
        valueField = value
    End Sub

    Overrides Function ToString() As String
        Return BRUKLFuncs.hvacTypeCoolingToString(valueField)
    End Function

    Public Property Type() As hvacTypeCooling
        Get
            Return valueField
        End Get
        Set(ByVal value As hvacTypeCooling)
            valueField = value
        End Set
    End Property

    Public Sub Serialise(node As XmlWrapper) Implements IXmlSerialise.Serialise
        node.SerialiseEnum(Of hvacTypeCooling)("value", valueField)
    End Sub
End Class
Public Class BRUKLDHWType
    Implements IXmlSerialise

    Private valueField As hvacTypeDHW
    Sub New()

    End Sub
    Sub New(ByVal value As hvacTypeDHW)
        valueField = value
    End Sub

    Overrides Function ToString() As String
        Return BRUKLFuncs.hvacTypeDHWToString(valueField)
    End Function

    Public Property Type() As hvacTypeDHW
        Get
            Return valueField
        End Get
        Set(ByVal value As hvacTypeDHW)
            valueField = value
        End Set
    End Property

    Public Sub Serialise(node As XmlWrapper) Implements IXmlSerialise.Serialise
        node.SerialiseEnum(Of hvacTypeDHW)("value", valueField)
    End Sub
End Class
''' <summary>
''' Same wrapper shape, but its display text comes from ShellOrCoreToString rather than a function
''' named after the enum.
''' </summary>
Public Class BRUKLShellAssumedType
    Implements IXmlSerialise

    Private valueField As ShellAssumedType
    Sub New()

    End Sub
    Sub New(ByVal value As ShellAssumedType)
        valueField = value
    End Sub

    Overrides Function ToString() As String
        Return BRUKLFuncs.ShellOrCoreToString(valueField)
    End Function

    Public Property Type() As ShellAssumedType
        Get
            Return valueField
        End Get
        Set(ByVal value As ShellAssumedType)
            valueField = value
        End Set
    End Property

    Public Sub Serialise(node As XmlWrapper) Implements IXmlSerialise.Serialise
        node.SerialiseEnum(Of ShellAssumedType)("value", valueField)
    End Sub
End Class
''' <summary>
''' Offers each hvacType from 0 upward until hvacTypeToString yields the empty literal; values after
''' that first stop are never listed.
''' </summary>
<System.Runtime.InteropServices.ComVisibleAttribute(False)> _
Public Class BRUKLHVACTypeCombo
    Inherits GridComboBox

    ''' <summary>
    ''' Returns the selected list entry, which is itself a new wrapper object built in
    ''' RetrieveDataList, as the chosen value.
    ''' </summary>
    Protected Overrides Function GetDataObjectSelected(ByVal context As ITypeDescriptorContext) As Object
        Return Me.ListBox.SelectedItem
    End Function

    Protected Overrides Sub RetrieveDataList(ByVal context As System.ComponentModel.ITypeDescriptorContext)
        Dim result As List(Of BRUKLHVACType) = New List(Of BRUKLHVACType)
        Dim i As Integer = 0
        ' Example: if values 0 to 4 have text and 5 does not, the list holds five wrappers, for 0
        ' through 4.
        While BRUKLFuncs.hvacTypeToString(CType(i, hvacType)) IsNot ""
            result.Add(New BRUKLHVACType(CType(i, hvacType)))
            i += 1
        End While
        Me.DataList = result
    End Sub
End Class
<System.Runtime.InteropServices.ComVisibleAttribute(False)> _
Public Class BRUKLHVACCoolingTypeCombo
    Inherits GridComboBox

    Protected Overrides Function GetDataObjectSelected(ByVal context As ITypeDescriptorContext) As Object
        Return Me.ListBox.SelectedItem
    End Function

    Protected Overrides Sub RetrieveDataList(ByVal context As System.ComponentModel.ITypeDescriptorContext)
        Dim result As List(Of BRUKLCoolingType) = New List(Of BRUKLCoolingType)
        ' Starts at 28, so lower hvacTypeCooling values are never offered, whatever their text.
        Dim i As Integer = 28
        While BRUKLFuncs.hvacTypeCoolingToString(CType(i, hvacTypeCooling)) IsNot ""
            result.Add(New BRUKLCoolingType(CType(i, hvacTypeCooling)))
            i += 1
        End While
        Me.DataList = result
    End Sub
End Class
<System.Runtime.InteropServices.ComVisibleAttribute(False)> _
Public Class BRUKLHVACDHWTypeCombo
    Inherits GridComboBox

    Protected Overrides Function GetDataObjectSelected(ByVal context As ITypeDescriptorContext) As Object
        Return Me.ListBox.SelectedItem
    End Function

    Protected Overrides Sub RetrieveDataList(ByVal context As System.ComponentModel.ITypeDescriptorContext)
        Dim result As List(Of BRUKLDHWType) = New List(Of BRUKLDHWType)
        ' Starts at 21, so lower hvacTypeDHW values are never offered.
        Dim i As Integer = 21
        While BRUKLFuncs.hvacTypeDHWToString(CType(i, hvacTypeDHW)) IsNot ""
            result.Add(New BRUKLDHWType(CType(i, hvacTypeDHW)))
            i += 1
        End While
        Me.DataList = result
    End Sub
End Class
<System.Runtime.InteropServices.ComVisibleAttribute(False)> _
Public Class BRUKLPumpConfigCombo
    Inherits GridComboBox

    Protected Overrides Function GetDataObjectSelected(ByVal context As ITypeDescriptorContext) As Object
        Return Me.ListBox.SelectedItem
    End Function

    Protected Overrides Sub RetrieveDataList(ByVal context As System.ComponentModel.ITypeDescriptorContext)
        ' Walks enumPumpConfig from 0 until its text conversion yields the empty literal.
        Dim result As List(Of BRUKLPumpConfigType) = New List(Of BRUKLPumpConfigType)
        Dim i As Integer = 0
        While BRUKLFuncs.enumPumpConfigToString(CType(i, enumPumpConfig)) IsNot ""
            result.Add(New BRUKLPumpConfigType(CType(i, enumPumpConfig)))
            i += 1
        End While
        Me.DataList = result
    End Sub
End Class
<System.Runtime.InteropServices.ComVisibleAttribute(False)> _
Public Class BRUKLHeatSourceCombo
    Inherits GridComboBox

    Protected Overrides Function GetDataObjectSelected(ByVal context As ITypeDescriptorContext) As Object
        Return Me.ListBox.SelectedItem
    End Function

    Protected Overrides Sub RetrieveDataList(ByVal context As System.ComponentModel.ITypeDescriptorContext)
        Dim result As List(Of BRUKLHeatSource) = New List(Of BRUKLHeatSource)
        ' Walks hvacHeatSource from 0, as the HVAC type combo does.
        Dim i As Integer = 0
        While BRUKLFuncs.hvacHeatSourceToString(CType(i, hvacHeatSource)) IsNot ""
            result.Add(New BRUKLHeatSource(CType(i, hvacHeatSource)))
            i += 1
        End While
        Me.DataList = result
    End Sub
End Class
<System.Runtime.InteropServices.ComVisibleAttribute(False)> _
Public Class BRUKLHeatingTypeCombo
    Inherits GridComboBox

    Protected Overrides Function GetDataObjectSelected(ByVal context As ITypeDescriptorContext) As Object
        Return Me.ListBox.SelectedItem
    End Function

    Protected Overrides Sub RetrieveDataList(ByVal context As System.ComponentModel.ITypeDescriptorContext)
        Dim result As List(Of BRUKLHeatingType) = New List(Of BRUKLHeatingType)
        ' Starts at 1, so hvacTypeHeating value 0 is never offered.
        Dim i As Integer = 1
        While BRUKLFuncs.hvacTypeHeatingToString(CType(i, hvacTypeHeating)) IsNot ""
            result.Add(New BRUKLHeatingType(CType(i, hvacTypeHeating)))
            i += 1
        End While
        Me.DataList = result
    End Sub
End Class
''' <summary>
''' Unlike the other combos, its choices depend on the Parent.Type of the object or objects being
''' edited, read through late binding.
''' </summary>
<System.Runtime.InteropServices.ComVisibleAttribute(False)> _
Public Class BRUKLDemandControlTypeCombo
    Inherits GridComboBox

    Protected Overrides Function GetDataObjectSelected(ByVal context As ITypeDescriptorContext) As Object
        Return Me.ListBox.SelectedItem
    End Function

    Protected Overrides Sub RetrieveDataList(ByVal context As System.ComponentModel.ITypeDescriptorContext)
        Dim result As List(Of BRUKLDemandControlType) = New List(Of BRUKLDemandControlType)
        Dim i As Integer = 0
        ' -1 matches none of the cases below, so if it were never replaced, only None would be
        ' offered.
        Dim st As SystemType = -1
        Dim ok As Boolean = True
        Try
            ' A multi-selection arrives as an Array, and every element's Parent.Type must equal
            ' the first element's for the list to be built.
            Dim arr As Array = CType(context.Instance, Array)
            st = arr.GetValue(0).Parent.Type ' for multiple selection
            For Each s As Object In arr
                If s.Parent.Type <> st Then
                    ok = False
                    Exit For
                End If
            Next
        Catch ex As Exception
            ' Any exception from the array path, including the cast failing for a single selected
            ' object, lands here, and the type is read straight from the instance.
            st = context.Instance.Parent.Type ' it's a single not array...
        End Try

        ' For mixed types the user is told, and an empty list is assigned so that nothing can be
        ' chosen. Example: selecting one sysVAV and one sysNatVent gives ok = False.
        If ok = False Then
            MsgBox("Cannot set this value while different system types are selected.", MsgBoxStyle.OkOnly, "Error")
            DataList = result
            Return
        End If

        Dim ct As Integer = 0
        ' Maps the system type to an option set: 1 for the first group of types, 2 for
        ' sysExtractOnly, sysNatVent and sysVRF, and 0 for the rest. Types not listed keep 0.
        Select Case st
            Case SystemType.sysCAVTerminal,
                 SystemType.sysCAVReheat,
                 SystemType.sysCAVRooftop,
                 SystemType.sysChilledCeilingChilledBeam,
                 SystemType.sysDisplacementVent,
                 SystemType.sysFancoil,
                 SystemType.sysFATVAV,
                 SystemType.sysMechVent,
                 SystemType.sysMechVentRecirc,
                 SystemType.sysMixedMode,
                 SystemType.sysVAV,
                 SystemType.sysVRFMechVent,
                 SystemType.sysFancoilHeatingOnly,
                 SystemType.sysPFPVAV
                ct = 1

            Case SystemType.sysExtractOnly,
                 SystemType.sysNatVent,
                 SystemType.sysVRF
                ct = 2

            Case SystemType.sysUnassigned,
                 SystemType.sysOccupiedAndUnheated
                ct = 0

        End Select

        ' None is always the first entry. Example: two sysVAV systems give ct = 1 and the list
        ' None, ControlOccupancySensor, ControlGasSensor; sysNatVent gives None and
        ' EnhancedNaturalVentilation; sysUnassigned gives None alone.
        result.Add(New BRUKLDemandControlType(DemandControlType.None))
        Select Case ct
            Case 1

                result.Add(New BRUKLDemandControlType(DemandControlType.ControlOccupancySensor))
                result.Add(New BRUKLDemandControlType(DemandControlType.ControlGasSensor))
            Case 2

                result.Add(New BRUKLDemandControlType(DemandControlType.EnhancedNaturalVentilation))
        End Select

        Me.DataList = result
    End Sub
End Class
<System.Runtime.InteropServices.ComVisibleAttribute(False)> _
Public Class BRUKLAirFlowRegulationTypeCombo
    Inherits GridComboBox

    Protected Overrides Function GetDataObjectSelected(ByVal context As ITypeDescriptorContext) As Object
        Return Me.ListBox.SelectedItem
    End Function

    Protected Overrides Sub RetrieveDataList(ByVal context As System.ComponentModel.ITypeDescriptorContext)
        Dim result As List(Of BRUKLAirFlowRegulationType) = New List(Of BRUKLAirFlowRegulationType)
        Dim i As Integer = 0
        ' Walks AirFlowRegulationType from 0 until its text conversion yields the empty literal.
        While BRUKLFuncs.AirFlowRegulationTypeToString(CType(i, AirFlowRegulationType)) IsNot ""
            result.Add(New BRUKLAirFlowRegulationType(CType(i, AirFlowRegulationType)))
            i += 1
        End While
        Me.DataList = result
    End Sub
End Class
<System.Runtime.InteropServices.ComVisibleAttribute(False)> _
Public Class BRUKLFanTypeCombo
    Inherits GridComboBox

    Protected Overrides Function GetDataObjectSelected(ByVal context As ITypeDescriptorContext) As Object
        Return Me.ListBox.SelectedItem
    End Function

    Protected Overrides Sub RetrieveDataList(ByVal context As System.ComponentModel.ITypeDescriptorContext)
        Dim result As List(Of BRUKLFanType) = New List(Of BRUKLFanType)
        ' Starts at 36, so lower hvacTypeFan values are never offered.
        Dim i As Integer = 36
        While BRUKLFuncs.hvacTypeFanToString(CType(i, hvacTypeFan)) IsNot ""
            result.Add(New BRUKLFanType(CType(i, hvacTypeFan)))
            i += 1
        End While
        Me.DataList = result
    End Sub
End Class
<System.Runtime.InteropServices.ComVisibleAttribute(False)> _
Public Class BRUKLShellAssumedTypeCombo
    Inherits GridComboBox

    Protected Overrides Function GetDataObjectSelected(ByVal context As ITypeDescriptorContext) As Object
        Return Me.ListBox.SelectedItem
    End Function

    Protected Overrides Sub RetrieveDataList(ByVal context As System.ComponentModel.ITypeDescriptorContext)
        Dim result As List(Of BRUKLShellAssumedType) = New List(Of BRUKLShellAssumedType)
        Dim i As Integer = 0
        ' Walks ShellAssumedType from 0, stopping by the same ShellOrCoreToString text that
        ' BRUKLShellAssumedType.ToString shows.
        While BRUKLFuncs.ShellOrCoreToString(CType(i, ShellAssumedType)) IsNot ""
            result.Add(New BRUKLShellAssumedType(CType(i, ShellAssumedType)))
            i += 1
        End While
        Me.DataList = result
    End Sub
End Class
