' Represents a damper component with a single Capacity setting that is hidden from the property
' grid, cloned and saved, and exported to a TPD system only when the launch client is UKBRStudio.
Imports TPD

Public Class compDamper
    Inherits compBase

    Private rm As System.Resources.ResourceManager = My.Resources.ResourceManager

#Region "Constructor"
    Public Sub New()
        MyBase.New()
        Init()
    End Sub

    ''' <summary>
    ''' Init only sets the localized name; Capacity gets its default of 100 from the field
    ''' initializer.
    ''' </summary>
    Protected Overrides Sub Init()
        MyBase.Name = rm.GetString("LBL_Damper")
    End Sub

    Public Overrides Sub InitSpecial(ByVal type As tpdxEnums.InitType)

    End Sub
#End Region

#Region "Properties"
#Region " Damper Properties "
    <System.ComponentModel.Browsable(False)> _
    Public Overrides ReadOnly Property ComponentType() As tpdxEnums.ComponentType
        Get
            Return tpdxEnums.ComponentType.Damper
        End Get
    End Property

    Private CapacityField As Double = 100
    <System.ComponentModel.Browsable(False)> _
    Public Property Capacity() As Double
        Get
            Return CapacityField
        End Get
        Set(ByVal value As Double)
            ' Negative values are ignored, so setting -5 keeps the previous capacity, while zero
            ' is accepted.
            If value >= 0.0 Then CapacityField = value
        End Set
    End Property

#End Region
#End Region

    ''' <summary>
    ''' The clone's name comes from its own constructor, not from this damper.
    ''' </summary>
    Public Overrides Function Clone(ByVal sys As TPDx.HVACBase, ByVal srcs As System.Collections.Generic.Dictionary(Of TPDx.FuelSource, TPDx.FuelSource), ByVal dcs As System.Collections.Generic.Dictionary(Of TPDx.DesignCondition, TPDx.DesignCondition), ByVal grps As System.Collections.Generic.Dictionary(Of TPDx.BaseGroup, TPDx.BaseGroup)) As TPDx.compBase
        Dim x As New compDamper
        x.GroupType = GroupType
        x.Capacity = Capacity

        Return x
    End Function

    Public Overrides Function Export(ByVal schematic As Object, ByVal bAdd As Boolean) As Object
        Dim v As TPD.Damper
        If bAdd Then
            Dim sys As TPD.System = CType(schematic, TPD.System)
            v = sys.AddDamper
        Else
            v = CType(schematic, TPD.Damper)
        End If
        ' For UKBRStudio the capacity is written and the flow type is set to a value. For every
        ' other client only the pump design flow type is set and Capacity is not exported.
        If tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
            v.Capacity = Capacity
            v.DesignFlowType = tpdFlowRateType.tpdFlowRateTypeValue
        Else
            v.DesignFlowType = tpdFlowRateType.tpdFlowRateTypePumpDesign
        End If

        GUID = v.GUID
        TPDObject = v

        Return v
    End Function

    Public Overrides Sub Serialise(ByVal node As TPDx.XmlWrapper)
        MyBase.Serialise(node)
        ' Writes the field directly, bypassing the non-negative check in the setter.
        node.Serialise("Capacity", CapacityField)
    End Sub
End Class
