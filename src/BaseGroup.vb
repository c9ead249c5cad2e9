' Shared state for plant groups such as CoolGroup: design capacity, distribution efficiency,
' pressure drop, design delta T, a design condition and a regulations object, plus links to the
' owning circuit and to the TPD object made on export. Each instance gets a fresh TPDxID from a
' new GUID, while GUID starts empty and CoolGroup.Export fills it from the TPD object. Derived
' classes set TypeField and RegsObject in their constructors, override Clone, Export and
' GetResults, and call BaseClone to copy the common fields. CoolGroup.GetResults reads TPDObject,
' so Export must run before it.
Imports TPD

<System.Runtime.InteropServices.ComVisible(False)> _
<System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
<System.ComponentModel.Editor(GetType(EmptyEditor), GetType(System.Drawing.Design.UITypeEditor))> _
Public Class BaseGroup
    Implements IXmlSerialise

#Region "Properties"
    Private NameField As String = ""
    Private GUIDField As String = ""
    Protected TPDxIDField As String = ""
    Private RegulationsObjectField As RegulationObject = Nothing
    Private CapacityField As Double = 0
    ''' <summary>
    ''' Held as a percent, 100 by default; DistributionEfficiencyConv and CoolGroup.Export both
    ''' treat it as a percent.
    ''' </summary>
    Private DistributionEfficiencyField As Double = 100
    ''' <summary>
    ''' Default design pressure drop of 25 kPa.
    ''' </summary>
    Private PressureDropField As Double = 25   'kPa
    Private DesignDeltaTField As Double = 0
    Private DesignConditionField As DesignCondition = Nothing
    ''' <summary>
    ''' Integer code that Type exposes as tpdxEnums.GroupType; CoolGroup sets it to 2 in both of its
    ''' constructors.
    ''' </summary>
    Protected TypeField As Integer = 0
    Protected CircuitField As BaseCircuit = Nothing
    ''' <summary>
    ''' A derived Export sets this to the object it adds to the plant room. CoolGroup.GetResults
    ''' reads results from it, and CoolGroup.Export returns it again once the circuit is flagged as
    ''' exported.
    ''' </summary>
    Private TPDObjectField As Object = Nothing
    Dim rm As System.Resources.ResourceManager = My.Resources.ResourceManager


    <System.ComponentModel.Browsable(False)> _
    Public Property TPDObject() As Object
        Get
            Return TPDObjectField
        End Get
        Set(ByVal value As Object)
            TPDObjectField = value
        End Set
    End Property

    ''' <summary>
    ''' An empty string, so text conversion of the group, as in its collapsed property grid row,
    ''' shows nothing.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return ""
    End Function

    Public Sub New()
        ' Every new group gets a unique TPDxID; BaseClone overwrites it on copies.
        TPDxIDField = System.Guid.NewGuid.ToString
    End Sub

    Public Sub New(ByVal circ As BaseCircuit)
        TPDxIDField = System.Guid.NewGuid.ToString
        CircuitField = circ
    End Sub

    <System.ComponentModel.Browsable(False)> _
    Public Property DesignCondition() As DesignCondition
        Get
            Return DesignConditionField
        End Get
        Set(ByVal value As DesignCondition)
            DesignConditionField = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property Circuit() As BaseCircuit
        Get
            Return CircuitField
        End Get
        Set(ByVal value As BaseCircuit)
            CircuitField = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property RegsObject() As RegulationObject
        Get
            Return RegulationsObjectField
        End Get
        Set(ByVal value As RegulationObject)
            RegulationsObjectField = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property Capacity() As Double
        Get
            Return CapacityField
        End Get
        Set(ByVal value As Double)
            CapacityField = value
        End Set
    End Property

    <System.ComponentModel.ReadOnly(True)> _
    <System.ComponentModel.Browsable(False)> _
    <OurDisplayName("LBL_DesignPressureDropKPA")> _
    Public Property DesignPressureDrop() As Double
        Get
            Return PressureDropField
        End Get
        Set(ByVal value As Double)
            PressureDropField = value
        End Set
    End Property

    <OurDisplayName("LBL_DesignDeltaTDegC")> _
    <System.ComponentModel.Browsable(False)> _
    Public Property DesignDeltaT() As Double
        Get
            Return DesignDeltaTField
        End Get
        Set(ByVal value As Double)
            DesignDeltaTField = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property DistributionEfficiency() As Double
        Get
            Return DistributionEfficiencyField
        End Get
        Set(ByVal value As Double)
            DistributionEfficiencyField = value
        End Set
    End Property


    <OurDisplayName("LBL_DistributionEfficiency")> _
    Public Property DistributionEfficiencyConv() As String
        Get
            Dim s As String = ""

            ' Formats the stored percent through the shared converter. The setter parses the text
            ' back and writes the field directly, not through the DistributionEfficiency property.
            s = tpdxGlobals.Converter.GetStringByValue(DistributionEfficiencyField, TasConv.TasQuantity.ePercent, 0, -1) ' no decimal places please.
            Return s
        End Get
        Set(ByVal value As String)
            Dim d As Double
            d = tpdxGlobals.Converter.GetValueByString(value, TasConv.TasQuantity.ePercent, -1, 0)
            DistributionEfficiencyField = d
        End Set
    End Property

    <OurCategory("LBL_Circuit")> _
    <System.ComponentModel.Browsable(False)> _
    Public Property Name() As String
        Get
            Return NameField
        End Get
        Set(ByVal value As String)
            NameField = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property GUID() As String
        Get
            Return GUIDField
        End Get
        Set(ByVal value As String)
            GUIDField = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property TPDxID() As String
        Get
            Return TPDxIDField
        End Get
        Set(ByVal value As String)
            TPDxIDField = value
        End Set
    End Property
#End Region

    'Clones this object.
    Public Overridable Function Clone() As BaseGroup
        ' Returns Nothing unless a derived group overrides it.
        Return Nothing
    End Function

    ''' <summary>
    ''' Copies the common scalars and both identifiers, so a clone keeps the original's GUID and
    ''' TPDxID. DesignCondition, RegsObject, Circuit and TPDObject are not copied; CoolGroup.Clone
    ''' rebuilds its regs object itself.
    ''' </summary>
    Protected Sub BaseClone(ByRef grp As BaseGroup)

        'Now set all properties on the base object.
        grp.Capacity = Capacity
        grp.DesignDeltaT = DesignDeltaT
        grp.DesignPressureDrop = DesignPressureDrop
        grp.DistributionEfficiency = DistributionEfficiency
        grp.GUID = GUID
        grp.Name = Name
        grp.TPDxID = TPDxID

    End Sub

    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property Type() As tpdxEnums.GroupType
        Get
            Return TypeField
        End Get
    End Property

    'Exports the group to TPD, adding components etc.
    'ADD ONLY components to the TPD.
    'Don't set connections.
    Public Overridable Function Export(ByVal plnt As TPD.PlantRoom) As Object
        Return Nothing
    End Function

    'Gets the results for this group (as an array of results).
    Public Overridable Function GetResults() As Object
        Return Nothing
    End Function

    ''' <summary>
    ''' Public so it can be passed as the setter callback to SerialiseIndex.
    ''' </summary>
    Public Sub SetDesignCondition(ByVal y As DesignCondition)
        DesignConditionField = y
    End Sub

    Public Overridable Sub Serialise(ByVal node As XmlWrapper) Implements IXmlSerialise.Serialise
        node.Serialise("Name", NameField)
        node.Serialise("GUID", GUIDField)
        node.Serialise("TPDxID", TPDxIDField)
        node.Serialise(Of RegulationObject)("RegulationsObject", RegulationsObjectField)
        node.Serialise("Capacity", CapacityField)
        node.Serialise("DistributionEfficiency", DistributionEfficiencyField)
        node.Serialise("PressureDrop", PressureDropField)
        node.Serialise("DesignDeltaT", DesignDeltaTField)
        ' Written against the project's plant room design condition list, with SetDesignCondition
        ' as the setter callback, so tpdxGlobals.TheProject and its Plantroom must be set before
        ' Serialise runs.
        node.SerialiseIndex(Of DesignCondition)("DesignCondition", tpdxGlobals.TheProject.Plantroom.DesignConditions, DesignConditionField, New Action(Of DesignCondition)(AddressOf SetDesignCondition))
        ' The group type is written as its integer code.
        node.Serialise("Type", TypeField)
    End Sub
End Class
