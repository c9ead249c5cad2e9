' Describes a plant-room pump: capacity, design flow rate, efficiency, peak pressure and an
' optional fuel source. The pump is exported onto a TPD pump and keeps that object, which
' GetResults later reads hourly demand from. So Export must run before GetResults. Clone and
' Serialise both handle the fuel source as a reference into the project's fuel sources, not as a
' copy.
Imports TPDx.tpdxEnums
Imports System.ComponentModel

Imports System.Runtime.InteropServices
Imports System.Resources

Public Class compPump
    Inherits compBase
    ''' <summary>
    ''' Supplies the localised default pump name.
    ''' </summary>
    Dim rm As ResourceManager = My.Resources.ResourceManager

#Region "Members "
    ''' <summary>
    ''' The pump's capacity.
    ''' </summary>    
    Private CapacityField As Double = 0
    ''' <summary>
    ''' The pump's design flow in l/s.
    ''' </summary>
    Private DesignFlowRateField As Double = 0
    ''' <summary>
    ''' The pump's efficiency.
    ''' </summary>
    Private EfficiencyField As Double = 0
    ''' <summary>
    ''' The pump's peak pressure.
    ''' </summary>
    Private PeakPressureField As Double = 0
    ''' <summary>
    ''' Holds the fuel source the pump's demand is charged to; it can be empty.
    ''' </summary>
    Private FuelSourceField As FuelSource = Nothing

#End Region

#Region "Properties"

    Public Sub New()
        Init()
    End Sub

    Protected Overrides Sub Init()
        Me.Name = rm.GetString("LBL_Pump")
        Me.Capacity = 0
        Me.DesignFlowRate = 0
        ' Efficiency starts at 1 and peak pressure at 100, so a new pump has usable export values
        ' before any editing.
        Me.Efficiency = 1
        Me.PeakPressure = 100
    End Sub

    ''' <summary>
    ''' Every init type, Standard included, leaves the pump unchanged.
    ''' </summary>
    Public Overrides Sub InitSpecial(ByVal type As tpdxEnums.InitType)
        Select Case (type)
            Case InitType.Standard

        End Select
    End Sub

    ''' <summary>
    ''' Gets this component's type.
    ''' </summary>
    <Browsable(False)> _
    Public Overrides ReadOnly Property ComponentType() As ComponentType
        Get
            Return tpdxEnums.ComponentType.Pump
        End Get
    End Property

    <Browsable(False)> _
    Public Property FuelSource() As FuelSource
        Get
            Return FuelSourceField
        End Get
        Set(ByVal value As FuelSource)
            FuelSourceField = value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the pump's capacity.
    ''' </summary>
    <Browsable(False)> _
    Public Property Capacity() As Double
        Get
            Return CapacityField
        End Get
        Set(ByVal value As Double)
            CapacityField = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the pump's design flow rate, l/s.
    ''' </summary>
    <Browsable(False), DefaultValue(GetType(Double), "1.0"), OurDisplayName("LBL_DesignFlowRateLS")> _
    Public Property DesignFlowRate() As Double
        Get
            Return DesignFlowRateField
        End Get
        Set(ByVal value As Double)
            DesignFlowRateField = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the pump's efficiency.
    ''' </summary>
    <Browsable(False), DefaultValue(GetType(Double), "1.0"), OurDisplayName("LBL_Efficiency01")> _
    Public Property Efficiency() As Double
        Get
            Return EfficiencyField
        End Get
        Set(ByVal value As Double)
            EfficiencyField = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the pump's efficiency as a converted display string.
    ''' </summary>
    <OurDisplayName("LBL_Efficiency")> _
    Public Property EfficiencyConv() As String
        Get
            Dim retVal As String = ""
            ' Efficiency is shown and edited through the project's converter as a FACTOR value;
            ' the setter parses the text back the same way and stores the result directly.
            retVal = tpdxGlobals.Converter.GetStringByValue(EfficiencyField, tpdxEnums.ConvType.FACTOR, 0, -1)
            Return retVal
        End Get
        Set(ByVal value As String)
            Dim valData As Double = tpdxGlobals.Converter.GetValueByString(value, tpdxEnums.ConvType.FACTOR, -1, 0)
            EfficiencyField = valData
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the pump's peak pressure, kPa.
    ''' </summary>
    <Browsable(False), [ReadOnly](True), OurDisplayName("LBL_PeakPressureKPA")> _
    Public Property PeakPressure() As Double
        Get
            Return PeakPressureField
        End Get
        Set(ByVal value As Double)
            PeakPressureField = value
        End Set
    End Property

#End Region

#Region " Methods "

    Public Overrides Function Clone(ByVal sys As HVACBase, ByVal srcs As System.Collections.Generic.Dictionary(Of FuelSource, FuelSource), ByVal dcs As System.Collections.Generic.Dictionary(Of DesignCondition, DesignCondition), ByVal grps As System.Collections.Generic.Dictionary(Of BaseGroup, BaseGroup)) As compBase
        Dim pump As New compPump
        pump.Name = Me.Name
        pump.Capacity = Me.Capacity
        pump.GroupType = GroupType
        pump.DesignFlowRate = Me.DesignFlowRate
        pump.Efficiency = Me.Efficiency
        pump.GUID = Me.GUID
        pump.PeakPressure = Me.PeakPressure
        ' The fuel source is mapped to its counterpart in the copied project; a source missing
        ' from srcs makes the indexer throw KeyNotFoundException.
        If Not Me.FuelSource Is Nothing Then
             pump.FuelSource = srcs(Me.FuelSource)
        End If
        ' Return the clone
        Return pump
    End Function

    Public Overrides Function Export(ByVal obj As Object, ByVal bAdd As Boolean) As Object
        Dim idf As TPD.Pump
        ' If bAdd is True, obj must be a TPD PlantRoom and a new pump is added to it; otherwise
        ' obj must be an existing TPD pump.
        If bAdd = True Then
            Dim pr As TPD.PlantRoom = obj
            idf = pr.AddPump
        Else
            idf = obj
        End If
        idf.DesignFlowRate = Me.DesignFlowRate
        idf.Capacity = Me.Capacity
        idf.OverallEfficiency.Value = Me.Efficiency
        idf.Pressure = Me.PeakPressure
        If Not Me.FuelSource Is Nothing Then
            ' The fuel source goes into slot 1 by its own TPDObject, so that source needs
            ' exporting before the pump.
            idf.SetFuelSource(1, Me.FuelSource.TPDObject)
        End If
        Me.GUID = idf.GUID
        Me.TPDObject = idf
        Return idf
    End Function

    Public Overrides Function GetResults() As Object
        ' TPDObject must be a TPD pump from an earlier Export, or this cast gives Nothing or
        ' fails.
        Dim idfComp As TPD.Pump = TPDObject
        ' Asks for hourly data over 24 × 365 = 8760 hours, which is one non-leap year.
        Dim dat As Array = idfComp.GetResultsData(TPD.tpdResultsPeriod.tpdResultsPeriodHours, TPD.tpdCombinerType.tpdCombinerTypeSimple, 4, 1, 24 * 365)
        ' Results are wrapped as pump demand and tied to the pump's fuel source, which may be
        ' empty.
        Dim ret As New ResultContainer(Me, ResultCategoryType.PumpDemand, Me.FuelSource, dat)
        Return ret
    End Function

    ''' <summary>
    ''' Used as the setter callback when the fuel source link is read back during serialisation.
    ''' </summary>
    Public Sub SetFuelSource(ByVal y As FuelSource)
        FuelSourceField = y
    End Sub

    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        MyBase.Serialise(node)
        node.Serialise("Capacity", Me.CapacityField)
        node.Serialise("DesignFlowRate", Me.DesignFlowRateField)
        node.Serialise("Efficiency", Me.EfficiencyField)
        node.Serialise("PeakPressure", Me.PeakPressureField)
        ' The fuel source is written against the project's plant-room fuel-source list, with
        ' SetFuelSource passed so the link can be restored from that list.
        node.SerialiseIndex("FuelSource", tpdxGlobals.TheProject.Plantroom.FuelSources, Me.FuelSourceField, New System.Action(Of FuelSource)(AddressOf Me.SetFuelSource))
    End Sub

#End Region
End Class
