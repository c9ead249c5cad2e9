' Models a plant-room heat exchanger with a bypass and setpoint, two ports, and copy, export and
' save routines. The exchanger owns a left and a right port and shares its efficiency with them:
' the ports read and write the exchanger's Efficiency instead of their own field. The bypass type
' controls what Setpoint and SetpointPosition report. Export copies this state onto a TPD heat
' exchanger and then takes its GUID and object back, so later calls see the exported object.
Imports TPDx.tpdxEnums
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization
Imports System.Resources
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Public Class compPlantExchanger
    Inherits compBase
    ''' <summary>
    ''' Looks up localised labels, such as the default name and the text Setpoint shows when there
    ''' is no bypass.
    ''' </summary>
    Dim rm As ResourceManager = My.Resources.ResourceManager

#Region "Members "

    Private EfficiencyField As Double = 0
    Private BypassField As Integer = 0
    Private SetpointField As Double = 0
    Private SetpointPositionField As Integer = 0
    Private LeftPortField As compPort = Nothing
    Private RightPortField As compPort = Nothing


#End Region

    ''' <summary>
    ''' Init runs here rather than through a base constructor, so every new exchanger starts with
    ''' the defaults set below.
    ''' </summary>
    Public Sub New()
        Me.Init()
    End Sub

    ''' <summary>
    ''' Initialises the member variables.
    ''' </summary>
    Protected Overrides Sub Init()
        ' The bypass and setpoint defaults go through the properties, so Me.Setpoint = 0 is turned
        ' into the string "0" and parsed back to 0.
        Me.Efficiency = 1
        Me.Bypass = HeatExchangerBypassType.None
        Me.Setpoint = 0
        Me.SetpointPosition = HeatExchangerBypassType.None
        ' The ports are created with this exchanger as parent, and that link is why the port
        ' efficiency assignments below also set the exchanger's Efficiency.
        Me.LeftPortField = New compPort(Me)
        Me.RightPortField = New compPort(Me)
        ' Because the parent reports PlantExchanger, this sets Me.Efficiency to 1 as well as the
        ' port's own field.
        Me.LeftPort.Efficiency = 1
        Me.LeftPort.PressureDrop = 25
        Me.RightPort.Efficiency = 1
        Me.RightPort.PressureDrop = 25
        Me.Name = rm.GetString("LBL_HeatExchanger")
    End Sub

    ''' <summary>
    ''' Every init type, Standard included, leaves the exchanger unchanged.
    ''' </summary>
    Public Overrides Sub InitSpecial(ByVal type As tpdxEnums.InitType)
        Select Case (type)
            Case InitType.Standard

        End Select
    End Sub

    ' Member properties

    ''' <summary>
    ''' Gets this component's type.
    ''' </summary>
    <Browsable(False)> _
    Public Overrides ReadOnly Property ComponentType() As ComponentType
        Get
            ' compPort checks for this value before casting its parent to compPlantExchanger to
            ' share efficiency.
            Return tpdxEnums.ComponentType.PlantExchanger
        End Get
    End Property


    ''' <summary>
    ''' Gets or sets the exchange efficiency.
    ''' </summary>
    <OurDisplayName("LBL_Efficiency01"), Browsable(False)> _
   Public Property Efficiency() As Double
        Get
            Return EfficiencyField
        End Get
        Set(ByVal value As Double)
            EfficiencyField = value
        End Set
    End Property

    ''' <summary>
    ''' Sets or gets the component's bypass type.
    ''' </summary>
    <Browsable(False)> _
    Public Property Bypass() As tpdxEnums.HeatExchangerBypassType
        Get
            Return BypassField
        End Get
        Set(ByVal value As tpdxEnums.HeatExchangerBypassType)
            BypassField = value
        End Set
    End Property

    <Browsable(False)> _
    Public Property Setpoint() As String
        Get
            ' With Bypass None the stored number is hidden behind the localised unused label, but
            ' it is still kept and is what Export and Serialise write.
            Dim retVal As String = ""
            If Bypass <> HeatExchangerBypassType.None Then
                retVal = SetpointField.ToString
            Else
                retVal = rm.GetString("LBL_Unused")
            End If
            Return retVal
        End Get
        Set(ByVal value As String)
            ' A failed parse, for example "abc", sets the field to 0, because TryParse writes zero
            ' to its output on failure; the result is not checked.
            Double.TryParse(value, SetpointField)
        End Set
    End Property

    <Browsable(False)> _
    Public Property SetpointPosition() As tpdxEnums.HeatExchangerBypassType
        Get
            Dim retVal As tpdxEnums.HeatExchangerBypassType
            ' The stored position is reported only when a bypass is set, so Export sends None
            ' whenever Bypass is None, whatever value is stored.
            If Bypass <> HeatExchangerBypassType.None Then
                retVal = SetpointPositionField
            Else
                retVal = tpdxEnums.HeatExchangerBypassType.None
            End If
            Return retVal
        End Get
        Set(ByVal value As tpdxEnums.HeatExchangerBypassType)
            SetpointPositionField = value
        End Set
    End Property

    ''' <summary>
    ''' Sets or gets the component's left port
    ''' </summary>
    <OurDisplayName("LBL_LeftPort"), Browsable(False), [ReadOnly](True)> _
    Public Property LeftPort() As compPort
        Get
            Return LeftPortField
        End Get
        Set(ByVal value As compPort)
            LeftPortField = value
        End Set
    End Property

    ''' <summary>
    ''' Sets or gets the component's right port
    ''' </summary>
    <OurDisplayName("LBL_RightPort"), Browsable(False), [ReadOnly](True)> _
    Public Property RightPort() As compPort
        Get
            Return RightPortField
        End Get
        Set(ByVal value As compPort)
            RightPortField = value
        End Set
    End Property

    ''' <summary>
    ''' The mapping dictionaries are not used, because the exchanger holds no fuel sources, design
    ''' conditions or groups.
    ''' </summary>
    Public Overrides Function Clone(ByVal sys As HVACBase, ByVal srcs As System.Collections.Generic.Dictionary(Of FuelSource, FuelSource), ByVal dcs As System.Collections.Generic.Dictionary(Of DesignCondition, DesignCondition), ByVal grps As System.Collections.Generic.Dictionary(Of BaseGroup, BaseGroup)) As compBase
        Dim comp As New compPlantExchanger
        ' compPort.Clone leaves Parent empty, so the copied ports stay detached until they are
        ' reattached below.
        comp.LeftPort = Me.LeftPort.Clone
        comp.GroupType = GroupType
        comp.GUID = Me.GUID
        comp.Name = Name
        comp.RightPort = Me.RightPort.Clone
        comp.Efficiency = Me.Efficiency
        comp.Bypass = Me.Bypass
        ' The backing field is copied because the getter would give None when there is no bypass
        ' and lose the stored position.
        comp.SetpointPositionField = Me.SetpointPositionField
        ' The stored setpoint is copied as is, whatever the getter would show without a bypass.
        comp.SetpointField = Me.SetpointField
        ' Reattaching the parents makes the cloned ports read and write the clone's efficiency,
        ' not the source's.
        comp.LeftPort.Parent = comp
        comp.RightPort.Parent = comp
        ' Return the clone
        Return comp
    End Function

    Public Overrides Function Export(ByVal obj As Object, ByVal bAdd As Boolean) As Object
        Dim idf As TPD.HeatExchanger
        ' If bAdd is True, obj must be a TPD PlantRoom and a new exchanger is added to it;
        ' otherwise obj must already be a TPD HeatExchanger and is updated in place.
        If bAdd = True Then
            Dim pr As TPD.PlantRoom = obj
            idf = pr.AddHeatExchanger
        Else
            idf = obj
        End If
        idf.Name = Me.Name
        Select Case Me.Bypass
            Case HeatExchangerBypassType.None
                idf.BypassPosition = TPD.tpdExchangerPosition.tpdExchangerPositionNone
            Case HeatExchangerBypassType.Left
                idf.BypassPosition = TPD.tpdExchangerPosition.tpdExchangerPositionLeft
            Case HeatExchangerBypassType.Right
                idf.BypassPosition = TPD.tpdExchangerPosition.tpdExchangerPositionRight
        End Select
        idf.BypassPosition = Me.Bypass
        ' Left port pressure drop goes to design pressure drop 1 and right to 2; this matches the
        ' port order.
        idf.DesignPressureDrop1 = Me.LeftPort.PressureDrop
        idf.DesignPressureDrop2 = Me.RightPort.PressureDrop
        idf.Efficiency.Value = Me.Efficiency
        idf.Setpoint.Value = Me.SetpointField
        Select Case Me.SetpointPosition
            Case HeatExchangerBypassType.None
                idf.SetpointPosition = TPD.tpdExchangerPosition.tpdExchangerPositionNone
            Case HeatExchangerBypassType.Left
                idf.SetpointPosition = TPD.tpdExchangerPosition.tpdExchangerPositionLeft
            Case HeatExchangerBypassType.Right
                idf.SetpointPosition = TPD.tpdExchangerPosition.tpdExchangerPositionRight
        End Select
        ' Taking the GUID and object from the exported item links this component to it for later
        ' exports and lookups.
        Me.GUID = idf.GUID
        Me.TPDObject = idf
        Return idf
    End Function

    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        ' Base data goes first, then the raw fields, so Setpoint keeps its number even when the
        ' getter would show the unused text.
        MyBase.Serialise(node)
        node.Serialise("Efficiency", Me.EfficiencyField)
        node.Serialise("Bypass", Me.BypassField)
        node.Serialise("Setpoint", Me.SetpointField)
        node.Serialise("SetpointPosition", Me.SetpointPositionField)
        ' Each port writes its own fields through compPort.Serialise; its parent link is not
        ' written.
        node.Serialise(Of compPort)("LeftPort", Me.LeftPortField)
        node.Serialise(Of compPort)("RightPort", Me.RightPortField)
    End Sub

End Class
