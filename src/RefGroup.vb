' Defines the refrigerant group, which adds a pipe length and a cooling-only flag to the base
' group values. Pipe length is edited as a unit-converted string through PipeLengthConv but stored
' and saved as a raw Double. Export sends the design values and pipe length to a new TPD
' RefrigerantGroup. It does not do this when the linked circuit has already been exported.
Imports tas.TPD
Imports TasConv
Imports TasShared
Imports System.Resources
Imports System.ComponentModel

''' <summary>
''' Refrigerant group. It has no RegsObject, so Clone adds only its cooling-only flag to BaseClone.
''' </summary>
Public Class RefGroup
    Inherits BaseGroup
    Private rm As ResourceManager = My.Resources.ResourceManager
    Public Sub New()
        MyBase.New()
        Name = rm.GetString("LBL_NewRefrigerantGroup")
        TypeField = 32
    End Sub
    Public Sub New(ByVal circ As BaseCircuit)
        MyBase.New(circ)
        Name = rm.GetString("LBL_NewRefrigerantGroup")
        TypeField = 32
    End Sub

    Public Overrides Function Clone() As BaseGroup
        Dim d As New RefGroup
        BaseClone(d)
        ' CoolingOnly is the only field copied beyond what BaseClone handles; PipeLength is left
        ' at 0 in the copy.
        d.CoolingOnly = CoolingOnly
        Return d
    End Function

    ''' <summary>
    ''' Holds pipe length in the converter's base units, the value both Export and Serialise use.
    ''' </summary>
    Private PipeLengthField As Double = 0
    ''' <summary>
    ''' Browsable(False) hides the raw value from property grids, so editing goes through
    ''' PipeLengthConv.
    ''' </summary>
    <Browsable(False)> _
    Public Property PipeLength() As Double
        Get
            Return PipeLengthField
        End Get
        Set(ByVal Value As Double)
            PipeLengthField = Value
        End Set
    End Property
    <Browsable(False)> _
    Public Property DistributionEfficiencyConv() As String
        Get
            Return 0
        End Get
        Set(ByVal value As String)

        End Set
    End Property
    <OurDisplayName("LBL_PipeLength")> _
    Public Property PipeLengthConv() As String
        Get
            Dim s As String = ""

            ' The converter turns the stored value into display text for the ePipeLength quantity,
            ' using the fixed arguments 0 and -1.
            s = CType(tpdxGlobals.Converter, ITasConverter).GetStringByValue(PipeLengthField, TasConv.TasQuantity.ePipeLength, 0, -1)
            Return s
        End Get
        Set(ByVal value As String)
            ' The reverse conversion parses the text back into a base-unit Double, which then
            ' replaces the stored length.
            Dim d As Double = CType(tpdxGlobals.Converter, ITasConverter).GetValueByString(value, TasConv.TasQuantity.ePipeLength, -1, 0)
            PipeLengthField = d
        End Set
    End Property

    Private IsCoolingOnly As Boolean = False
    <Browsable(False)> _
    Public Property CoolingOnly() As Boolean
        Get
            Return IsCoolingOnly
        End Get
        Set(ByVal Value As Boolean)
            IsCoolingOnly = Value
        End Set
    End Property
    Public Overrides Function Export(ByVal plnt As TPD.PlantRoom) As Object
        ' A circuit already exported makes this return the earlier TPD object without adding
        ' another group.
        If Circuit IsNot Nothing AndAlso Circuit.AlreadyExported Then
            Return TPDObject
        End If
        Dim r As TPD.RefrigerantGroup = CType(plnt, TPD.IPlantRoom).AddRefrigerantGroup
        With r
            .Capacity = Capacity
            .DesignDeltaT = DesignDeltaT
            .DesignPressureDrop = DesignPressureDrop
            .DistributionEfficiency.Value = DistributionEfficiency
            ' The pipe length is written through the IRefrigerantGroup interface.
            CType(r, TPD.IRefrigerantGroup).PipeLength.Value = PipeLength
            .Name = Name
            GUID = .GUID
        End With
        TPDObject = r
        Return r
    End Function
    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        MyBase.Serialise(node)
        ' The raw field is saved rather than the converted string, so saved files do not depend on
        ' the display units.
        node.Serialise("PipeLength", PipeLengthField)
        node.Serialise("IsCoolingOnly", IsCoolingOnly)
    End Sub
End Class
