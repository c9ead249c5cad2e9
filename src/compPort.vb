' Describes a connection point on a component, holding a design pressure drop, an efficiency, a
' port number and a link to the owning component. When the owner is a plant exchanger, the port's
' Efficiency acts as a view of the exchanger's single value. Clone copies the values but not the
' owner, so the caller has to set Parent.
Imports TPDx.tpdxEnums
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization
Imports System.Resources
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

''' <summary>
''' The expandable converter shows the port's properties nested under the owning property in a
''' property grid.
''' </summary>
<ComVisible(False), TypeConverter(GetType(ExpandableObjectConverter)), Editor(GetType(EmptyEditor), GetType(UITypeEditor))> _
Public Class compPort
    Implements TPDx.IXmlSerialise
    Dim rm As ResourceManager = My.Resources.ResourceManager

#Region "Members "

    Private PressureDropField As Double = 0
    ''' <summary>
    ''' The port's efficiency, required for exchangers.
    ''' </summary>
    Private EfficiencyField As Double = 0
    ''' <summary>
    ''' The parent component
    ''' </summary>    
    Private ParentField As compBase = Nothing
    ''' <summary>
    ''' The port's number relative to the component.
    ''' </summary>
    Private PortNumberField As Integer = 0

#End Region

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' An empty string means the grid row for the expandable port shows no summary text.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return ""
    End Function

    ''' <summary>
    ''' This constructor must be used, or Parent set later, for efficiency to be shared with an
    ''' exchanger owner.
    ''' </summary>
    Public Sub New(ByVal parentComponent As compBase)
        ParentField = parentComponent
    End Sub

    <Browsable(False), [ReadOnly](True), OurDisplayName("LBL_DesignPressureDropKPA")> _
    Public Property PressureDrop() As Double
        Get
            Return PressureDropField
        End Get
        Set(ByVal value As Double)
            PressureDropField = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the port's exchange efficiency.
    ''' </summary>
    <Browsable(False), OurDisplayName("LBL_ExchangerEfficiency01")> _
    Public Property Efficiency() As Double
        Get
            ' With an exchanger parent, the exchanger's value wins: if the exchanger's Efficiency
            ' is 0.8 and this field is 1, the getter returns 0.8.
            Dim retVal As Double = EfficiencyField
            If Not Parent Is Nothing AndAlso Parent.ComponentType = ComponentType.PlantExchanger Then
                Dim exch As compPlantExchanger = Parent
                retVal = exch.Efficiency
            End If
            Return retVal
        End Get

        Set(ByVal value As Double)
            ' The value is written to both the exchanger and this field, so both ports of an
            ' exchanger report the latest value set on either one.
            If Not Parent Is Nothing AndAlso Parent.ComponentType = ComponentType.PlantExchanger Then
                Dim exch As compPlantExchanger = Parent
                exch.Efficiency = value
            End If
            EfficiencyField = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the port's parent.
    ''' </summary>
    <Browsable(False)> _
    Public Property Parent() As compBase
        Get
            Return ParentField
        End Get
        Set(ByVal value As compBase)
            ParentField = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the port's port number relative to the parent.
    ''' </summary>
    <Browsable(False)> _
    Public Property PortNumber() As Integer
        Get
            Return PortNumberField
        End Get
        Set(ByVal value As Integer)
            PortNumberField = value
        End Set
    End Property

    ''' <summary>
    ''' The new port has no Parent, so the efficiency read from this port, which is the exchanger's
    ''' value if it has one, is stored only in the clone's own field.
    ''' </summary>
    Public Function Clone() As compPort
        Dim port As New compPort
        port.PressureDrop = PressureDrop
        port.Efficiency = Efficiency
        port.PortNumber = PortNumber
        Return port
    End Function

    Public Sub Serialise(ByVal node As XmlWrapper) Implements IXmlSerialise.Serialise
        ' The raw efficiency field is written, not the value the getter would take from an
        ' exchanger parent.
        node.Serialise("PressureDrop", Me.PressureDropField)
        node.Serialise("Efficiency", Me.EfficiencyField)
        node.Serialise("PortNumber", Me.PortNumberField)
    End Sub

End Class
