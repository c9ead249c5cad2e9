''' <summary>
''' Base data model for a plant circuit: a name, a length, a lock flag, export and monitoring flags,
''' an optional parent circuit and a live collection of components. Most members are Overridable and
''' have empty or placeholder bodies, so each derived circuit type supplies its own Type, Clone,
''' Export, RetrieveResults and Size. The property grid sees the circuit through CircuitConverter,
''' which keeps only a fixed set of display names. CircuitLengthConv routes the length through the
''' global unit converter. Serialise writes only the scalar fields; Parent and Components are not
''' written here.
''' </summary>
<System.ComponentModel.TypeConverter(GetType(CircuitConverter))> _
Public Class BaseCircuit
    Implements IXmlSerialise
#Region "Properties"
    Private NameField As String = ""

    Private ParentField As BaseCircuit = Nothing
    Private CircuitLengthField As Double = 0
    Private ComponentsField As New System.Collections.ObjectModel.Collection(Of compBase)
    Private LockedField As Boolean = False

    'This property should be set to true when exported to TPD.
    Private AlreadyExportedField As Boolean = False
    Private BRUKL_HVACMonitoringField As Boolean = False

    ''' <summary>
    ''' CoolGroup.Export reads this flag on its circuit: when it is set, the group returns its
    ''' stored TPD object instead of adding a new one, so one group is not added to the plant room
    ''' twice.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Property AlreadyExported() As Boolean
        Get
            Return AlreadyExportedField
        End Get
        Set(ByVal value As Boolean)
            AlreadyExportedField = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property BRUKL_HVACMonitoring() As Boolean
        Get
            Return BRUKL_HVACMonitoringField
        End Get
        Set(ByVal value As Boolean)
            BRUKL_HVACMonitoringField = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the collection itself, not a copy, so callers add and remove components on it
    ''' directly; no shown code replaces the reference.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Overridable ReadOnly Property Components() As System.Collections.ObjectModel.Collection(Of compBase)
        Get
            Return ComponentsField
        End Get
    End Property

    Dim rm As System.Resources.ResourceManager = My.Resources.ResourceManager


    Public Sub New()
        Try
            ' Every new circuit starts at a length of 100 m; CircuitLengthConv turns this into
            ' display text.
            CircuitLengthField = 100 'm
        Catch ex As Exception

        End Try
    End Sub

    <System.ComponentModel.Browsable(False)> _
    Public Property Parent() As BaseCircuit
        Get
            Return ParentField
        End Get
        Set(ByVal value As BaseCircuit)
            ' Setting a parent also resets that parent's length to 100 m. With Nothing the next
            ' line throws a NullReferenceException that the Catch swallows, so clearing the parent
            ' only stores Nothing.
            ParentField = value
            Try
                ParentField.CircuitLength = 100 'm
            Catch ex As Exception

            End Try
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
        Public Overridable Property CircuitLength() As Double
        Get
            Return CircuitLengthField
        End Get
        Set(ByVal value As Double)
            CircuitLengthField = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    <OurCategory("LBL_Circuit")> _
    <OurDisplayName("LBL_CircuitLength")> _
    Public Property CircuitLengthConv() As String
        Get
            Dim s As String = ""

            ' The shared converter formats the stored length as a pipe length, and the setter runs
            ' the reverse conversion, so the text and CircuitLength are two views of one stored
            ' number.
            s = tpdxGlobals.Converter.GetStringByValue(Me.CircuitLength, TasConv.TasQuantity.ePipeLength, 0, -1)
            Return s
        End Get
        Set(ByVal value As String)
            Dim d As Double
            d = tpdxGlobals.Converter.GetValueByString(value, TasConv.TasQuantity.ePipeLength, -1, 0)
            Me.CircuitLength = d
        End Set
    End Property

    ''' <summary>
    ''' The base circuit reports Unassigned. TypeStr reads Type through the override, so the grid
    ''' shows the derived circuit's own label.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Overridable ReadOnly Property Type() As tpdxEnums.CircuitType
        Get
            Return tpdxEnums.CircuitType.Unassigned
        End Get
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Overridable Property Locked() As Boolean
        Get
            Return LockedField
        End Get
        Set(ByVal value As Boolean)
            LockedField = value
        End Set
    End Property

    <OurCategory("LBL_Circuit")> _
    <OurDisplayName("LBL_Type")> _
    Public ReadOnly Property TypeStr() As String
        Get
            Return tpdxEnums.CircuitTypeToString(Type)
        End Get
    End Property
#End Region

    Public Overridable Sub Clear()

    End Sub

    <OurCategory("LBL_Circuit")> _
    <OurDisplayName("LBL_Name")> _
    Public Property Name() As String
        Get
            Return NameField
        End Get
        Set(ByVal value As String)
            NameField = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Overridable ReadOnly Property GroupTypes() As Integer
        Get
            Return 0
        End Get
    End Property

    ''srcs = ( New Source, Original Source)
    Public Overridable Function Clone(ByVal srcs As System.Collections.Generic.Dictionary(Of FuelSource, FuelSource), _
                            ByVal renews As System.Collections.Generic.Dictionary(Of Renewable, Renewable), _
                            ByVal grps As System.Collections.Generic.Dictionary(Of BaseGroup, BaseGroup)) As BaseCircuit
        ' Returns Nothing unless a derived circuit overrides it, so callers holding a plain
        ' BaseCircuit must expect Nothing.
        Return Nothing
    End Function

    Public Overridable Sub Export(ByVal plnt As TPD.PlantRoom, ByVal offset As System.Drawing.Point)

    End Sub

    'Retrieves any results for this circuit/steals results from
    '*child* circuits.
    Public Overridable Function RetrieveResults(ByVal doc As TPD.TPDDoc) As ObjectModel.Collection(Of ResultContainer)
        ' Reaching this base version means a circuit type did not override it: the user sees a
        ' localized error box and the caller gets Nothing, so callers must cope with a missing
        ' collection.
        MsgBox(rm.GetString("STR_ErrorIncorrectAssignmentOfCircuit"), , rm.GetString("LBL_Error"))  'Something wrong, this should be overridden
        Return Nothing
    End Function


    ''' <summary>
    ''' Finds the GUID of a plant component whose concrete TPD type is unknown by trying ten
    ''' interfaces in turn. A failed conversion throws and is swallowed, so only a matching cast
    ''' sets g, and if several casts succeed the last one wins. Nothing, or a component of none of
    ''' these types, yields the empty string, because reading GUID on a Nothing reference also
    ''' throws and is caught.
    ''' </summary>
    Public Function GetComponentGUID(ByVal comp As TPD.PlantComponent) As String
        Dim g As String = ""


        Try
            Dim boil As TPD.MultiBoiler
            boil = comp
            g = boil.GUID
        Catch ex As Exception

        End Try

        Try
            Dim pmp As TPD.Pump
            pmp = comp
            g = pmp.GUID
        Catch ex As Exception

        End Try

        Try
            Dim hg As TPD.HeatingGroup
            hg = comp
            g = hg.GUID
        Catch ex As Exception

        End Try


        Try
            Dim dhw As TPD.DHWGroup
            dhw = comp
            g = dhw.GUID
        Catch ex As Exception

        End Try

        Try
            Dim h As TPD.MultiChiller
            h = comp
            g = h.GUID
        Catch ex As Exception

        End Try


        Try
            Dim h As TPD.CoolingGroup
            h = comp
            g = h.GUID
        Catch ex As Exception

        End Try

        Try
            Dim h As TPD.CHP
            h = comp
            g = h.GUID
        Catch ex As Exception

        End Try


        Try
            Dim t As TPD.Tank
            t = comp
            g = t.GUID
        Catch ex As Exception

        End Try

        Try
            Dim h As TPD.HeatExchanger
            h = comp
            g = h.GUID
        Catch ex As Exception

        End Try


        Try
            Dim h As TPD.AbsorptionChiller
            h = comp
            g = h.GUID
        Catch ex As Exception

        End Try

        Return g
    End Function

    Public Overridable Sub InitComponents()

    End Sub

    <System.ComponentModel.Browsable(False)> _
            Public Overridable ReadOnly Property Size() As System.Drawing.Point
        Get

            ' Default size, 300 by 170, which derived circuits may override.
            Return New System.Drawing.Point(300, 170)

        End Get
    End Property

    ''' <summary>
    ''' Writes the five scalar fields under fixed keys; Parent, Components and the resource manager
    ''' are not written.
    ''' </summary>
    Public Overridable Sub Serialise(ByVal node As XmlWrapper) Implements IXmlSerialise.Serialise
        node.Serialise("Name", NameField)
        node.Serialise("CircuitLength", CircuitLengthField)
        node.Serialise("Locked", LockedField)
        node.Serialise("AlreadyExported", AlreadyExportedField)
        node.Serialise("BRUKL_HVACMonitoring", BRUKL_HVACMonitoringField)
    End Sub
End Class
