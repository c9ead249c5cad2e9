' Models the fuel sources and renewable components that are written into a TPD document, and
' filters the properties a property grid shows for renewables. FuelSource holds a name, CO2 factor
' and electric flag, filled from a fixed per-type table in its constructor or when Type is set.
' Its Export creates a matching entry in an energy centre and links to it through TPDObject.
' CustomFuelSource instead reads its values from a library fuel source found by GUID in
' tpdxGlobals.CustomFuelSources; on export it copies that entry into the energy centre and
' redirects reads to the copy. Renewable is a base whose Type decides how RenewableConverter trims
' the properties shown for PV and SHW panels, and FuelSource, CustomFuelSource and Renewable each
' write their fields to an XmlWrapper through Serialise.
Imports System.ComponentModel
Imports System.Runtime.InteropServices

Public Class FuelSource
    Implements TPDx.IXmlSerialise

    ''' <summary>
    ''' Resource manager used to look up the localised display names assigned in the typed
    ''' constructor.
    ''' </summary>
    Private rm As System.Resources.ResourceManager = My.Resources.Resources.ResourceManager

    <Browsable(False)> _
    Public Property TPDObject() As TPD.FuelSource
        Get
            Return _TPDObject
        End Get
        Set(ByVal value As TPD.FuelSource)
            _TPDObject = value
        End Set
    End Property

    Private NameField As String = ""
    Private GUIDField As String = ""
    Private DescriptionField As String = ""
    Private CO2FactorField As Double = 0.0
    ''' <summary>
    ''' Holds the FuelType enum value as an Integer, which is how Serialise writes it.
    ''' </summary>
    Private TypeField As Integer = 0
    Private IsElectricField As Boolean = False
    ''' <summary>
    ''' Document-side fuel source this object is linked to; Export sets it, and CustomFuelSource
    ''' also caches its GUID lookup here.
    ''' </summary>
    Private _TPDObject As TPD.FuelSource = Nothing
    Private AlreadyExportedField As Boolean = False

    Public Sub New()

    End Sub

    ''' <summary>
    ''' TypeField is set directly rather than through the Type setter, so this Select repeats the
    ''' setter's factor table and also sets Name; the two tables must be changed together. A type
    ''' not listed here, such as Imported, leaves Name empty, CO2Factor at 0.0 and IsElectric False.
    ''' </summary>
    Public Sub New(ByVal type As tpdxEnums.FuelType)
        TypeField = type
        Select Case type
            Case tpdxEnums.FuelType.Biomass
                ' Name and IsElectric are assigned through their overridable properties, so a
                ' subclass override of those setters decides whether these assignments are kept.
                Name = rm.GetString("LBL_Biomass")
                CO2FactorField = 0.013
                IsElectric = False
            Case tpdxEnums.FuelType.Biogas
                Name = rm.GetString("LBL_Biogas")
                CO2FactorField = 0.018
                IsElectric = False
            Case tpdxEnums.FuelType.WasteHeat
                Name = rm.GetString("LBL_WasteHeat")
                CO2FactorField = 0.058
                IsElectric = False
            Case tpdxEnums.FuelType.NaturalGas
                Name = rm.GetString("LBL_NaturalGas")
                CO2FactorField = 0.198
                IsElectric = False
            Case tpdxEnums.FuelType.LPG
                Name = rm.GetString("LBL_LPG")
                CO2FactorField = 0.245
                IsElectric = False
            Case tpdxEnums.FuelType.FuelOil
                Name = rm.GetString("LBL_FuelOil")
                CO2FactorField = 0.297
                IsElectric = False
            Case tpdxEnums.FuelType.Anthracite
                Name = rm.GetString("LBL_Anthracite")
                CO2FactorField = 0.318
                IsElectric = False
            Case tpdxEnums.FuelType.MineralWood
                Name = rm.GetString("LBL_DualFuelAppliancesMineralAndWood")
                CO2FactorField = 0.206
                IsElectric = False
            Case tpdxEnums.FuelType.ManufacturedSmokelessFuel
                Name = rm.GetString("LBL_ManufacturedSmokelessFuelIncCoke")
                CO2FactorField = 0.344
                IsElectric = False
            Case tpdxEnums.FuelType.Coal
                Name = rm.GetString("LBL_Coal")
                CO2FactorField = 0.35
                IsElectric = False
            Case tpdxEnums.FuelType.GridSuppliedElectricity
                Name = rm.GetString("LBL_GridSuppliedElectricity")
                CO2FactorField = 0.517
                IsElectric = True
            Case tpdxEnums.FuelType.GridDisplacedElectricity
                Name = rm.GetString("LBL_GridDisplacedElectricity")
                CO2FactorField = 0.529
                IsElectric = True
            Case tpdxEnums.FuelType.DistrictHeating
                Name = rm.GetString("LBL_DistrictHeating")
                CO2FactorField = 0.15
                IsElectric = False
        End Select
    End Sub

    <Category("Fuel Source")> _
    Public Overridable Property Name() As String
        Get
            Return NameField
        End Get
        Set(ByVal value As String)
            NameField = value
        End Set
    End Property

    <Browsable(False)> _
    Public Property AlreadyExported() As Boolean
        Get
            Return Me.AlreadyExportedField
        End Get
        Set(ByVal value As Boolean)
            Me.AlreadyExportedField = value
        End Set
    End Property

    <Browsable(False)> _
    Public Property GUID() As String
        Get
            Return GUIDField
        End Get
        Set(ByVal value As String)
            GUIDField = value
        End Set
    End Property

    <Category("Fuel Source")> _
    Public Overridable Property Description() As String
        Get
            Return DescriptionField
        End Get
        Set(ByVal value As String)
            DescriptionField = value
        End Set
    End Property

    <Category("Fuel Source")> _
    Public Overridable Property IsElectric() As Boolean
        Get
            Return IsElectricField
        End Get
        Set(ByVal value As Boolean)
            IsElectricField = value
        End Set
    End Property

    <Category("Fuel Source")> _
    Public Overridable Property CO2Factor() As Double
        Get
            Return CO2FactorField
        End Get
        Set(ByVal value As Double)
            CO2FactorField = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the constructor, the setter does not change Name, so switching the type of a named
    ''' source keeps the old label.
    ''' </summary>
    Public Overridable Property Type() As tpdxEnums.FuelType
        Get
            Return TypeField
        End Get
        Set(ByVal value As tpdxEnums.FuelType)
            TypeField = value
            ' Each listed type overwrites both CO2FactorField and IsElectric; for example, setting
            ' NaturalGas gives 0.198 and False. Setting an unlisted type keeps the previous factor
            ' and flag.
            Select Case value
                Case tpdxEnums.FuelType.Biomass
                    CO2FactorField = 0.013
                    IsElectric = False
                Case tpdxEnums.FuelType.Biogas
                    CO2FactorField = 0.018
                    IsElectric = False
                Case tpdxEnums.FuelType.WasteHeat
                    CO2FactorField = 0.058
                    IsElectric = False
                Case tpdxEnums.FuelType.NaturalGas
                    CO2FactorField = 0.198
                    IsElectric = False
                Case tpdxEnums.FuelType.LPG
                    CO2FactorField = 0.245
                    IsElectric = False
                Case tpdxEnums.FuelType.FuelOil
                    CO2FactorField = 0.297
                    IsElectric = False
                Case tpdxEnums.FuelType.Anthracite
                    CO2FactorField = 0.318
                    IsElectric = False
                Case tpdxEnums.FuelType.MineralWood
                    CO2FactorField = 0.206
                    IsElectric = False
                Case tpdxEnums.FuelType.ManufacturedSmokelessFuel
                    CO2FactorField = 0.344
                    IsElectric = False
                Case tpdxEnums.FuelType.Coal
                    CO2FactorField = 0.35
                    IsElectric = False
                Case tpdxEnums.FuelType.GridSuppliedElectricity
                    CO2FactorField = 0.517
                    IsElectric = True
                Case tpdxEnums.FuelType.GridDisplacedElectricity
                    CO2FactorField = 0.529
                    IsElectric = True
                Case tpdxEnums.FuelType.DistrictHeating
                    CO2FactorField = 0.15
                    IsElectric = False
            End Select
        End Set
    End Property

    ''' <summary>
    ''' The copy is not linked to any document object, and its AlreadyExported flag starts False
    ''' whatever the source's value.
    ''' </summary>
    Public Overridable Function Clone() As tpdx.FuelSource
        Dim result As New FuelSource
        With result
            .GUID = GUID
            .Description = Description
            .Name = Name
            ' Type must be assigned before CO2Factor and IsElectric, because the Type setter
            ' resets both from its table. If a source of type Coal has its factor edited to 0.4,
            ' the setter first writes 0.35, and the next line restores 0.4.
            .Type = Type
            .CO2Factor = CO2Factor
            .IsElectric = IsElectric
        End With
        Return result
    End Function

    ''' <summary>
    ''' The energy centre creates the new entry, and this object's own values are then copied onto
    ''' it.
    ''' </summary>
    Public Overridable Sub Export(ByVal ec As TPD.EnergyCentre)
        Dim new_fs As TPD.FuelSource = ec.AddFuelSource
        With new_fs
            .Name = Name
            .Description = Description
            .CO2Factor = CO2Factor
            .Electrical = IsElectric
        End With
        ' GUID is overwritten with the document entry's GUID, so after export this object
        ' identifies the copy in the energy centre, not any earlier value.
        GUID = new_fs.GUID
        TPDObject = new_fs
    End Sub

    ''' <summary>
    ''' The backing fields are written directly rather than the overridable properties, so a
    ''' subclass's overridden getters do not affect what is stored here.
    ''' </summary>
    Public Overridable Sub Serialise(ByVal node As tpdx.XmlWrapper) Implements tpdx.IXmlSerialise.Serialise
        node.Serialise("Name", NameField)
        node.Serialise("GUID", GUIDField)
        node.Serialise("Description", DescriptionField)
        node.Serialise("CO2Factor", CO2FactorField)
        node.Serialise("Type", TypeField)
        node.Serialise("IsElectric", IsElectricField)
        node.Serialise("AlreadyExported", AlreadyExportedField)
    End Sub
End Class

Public Class CustomFuelSource
    Inherits FuelSource
    ''' <summary>
    ''' Holds the GUID of the copy made in the energy centre, while GUID keeps identifying the
    ''' library entry.
    ''' </summary>
    Private ExportGUIDField As String = ""

    Private rm As System.Resources.ResourceManager = My.Resources.Resources.ResourceManager

    Public Sub New()

    End Sub

    ''' <summary>
    ''' The MyBase assignments call the base setters directly, bypassing this class's overrides, so
    ''' the base fields written by Serialise hold these placeholders. GUID is then taken from the
    ''' source object so COMObject can find it again by GUID.
    ''' </summary>
    Public Sub New(ByVal src As TPD.FuelSource)
        MyBase.New()
        MyBase.CO2Factor = 0.0
        MyBase.Description = "empty"
        MyBase.GUID = "empty"
        MyBase.IsElectric = False
        MyBase.Name = "empty"
        MyBase.TPDObject = src
        MyBase.GUID = src.GUID
    End Sub

    Public Property ExportGUID() As String
        Get
            Return ExportGUIDField
        End Get
        Set(ByVal value As String)
            ExportGUIDField = value
        End Set
    End Property

    ''' <summary>
    ''' Lazily resolves the linked fuel source. When nothing is linked, it scans
    ''' tpdxGlobals.CustomFuelSources and caches the first entry whose GUID matches. If no entry
    ''' matches, it returns Nothing and scans again on the next read.
    ''' </summary>
    Private ReadOnly Property COMObject() As TPD.FuelSource
        Get
            If TPDObject Is Nothing Then
                For Each fs As TPD.FuelSource In tpdxGlobals.CustomFuelSources
                    If fs.GUID = GUID Then
                        TPDObject = fs
                        Exit For
                    End If
                Next
            End If
            Return TPDObject
        End Get
    End Property

    ''' <summary>
    ''' Every overridden property reads from COMObject when it resolves and falls back to a fixed
    ''' value otherwise; assigning to these properties leaves the values unchanged, because they
    ''' always come from the linked object.
    ''' </summary>
    Public Overrides Property CO2Factor() As Double
        Get
            If COMObject IsNot Nothing Then
                Return COMObject.CO2Factor
            End If
            Return 0.0
        End Get
        Set(ByVal value As Double)

        End Set
    End Property

    Public Overrides Property Description() As String
        Get
            If COMObject IsNot Nothing Then
                Return COMObject.Description
            End If
            ' The unresolved fallbacks use two different resource keys: Description shows
            ' LBL_NotFound, while Name shows LBL_ErrorNotFound.
            Return rm.GetString("LBL_NotFound")
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Public Overrides Property IsElectric() As Boolean
        Get
            If COMObject IsNot Nothing Then
                Return COMObject.Electrical
            End If
            Return False
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    Public Overrides Property Name() As String
        Get
            If COMObject IsNot Nothing Then
                Return COMObject.Name
            End If
            Return rm.GetString("LBL_ErrorNotFound")
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    ''' <summary>
    ''' A custom source always reports Imported, whatever base TypeField holds; Serialise still
    ''' writes the base field.
    ''' </summary>
    Public Overrides Property Type() As tpdxEnums.FuelType
        Get
            Return tpdxEnums.FuelType.Imported
        End Get
        Set(ByVal value As tpdxEnums.FuelType)

        End Set
    End Property

    ''' <summary>
    ''' The clone wraps the currently linked object, so after Export it refers to the energy-centre
    ''' copy and takes that copy's GUID. When the GUID cannot be resolved, Nothing is returned and
    ''' callers must handle it.
    ''' </summary>
    Public Overrides Function Clone() As tpdx.FuelSource
        If COMObject IsNot Nothing Then
            Return New CustomFuelSource(COMObject)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' AlreadyExported is checked but never set here. The library entry is copied into the energy
    ''' centre and TPDObject is pointed at the copy, so later reads come from the document's copy.
    ''' The library entry itself is left alone, as the library list and other sources share it.
    ''' </summary>
    Public Overrides Sub Export(ByVal ec As TPD.EnergyCentre)
        If AlreadyExported Then Return
        ' COMObject is read before TPDObject is replaced, so the entry copied is the library one
        ' found by GUID.
        Dim new_fs As TPD.FuelSource = ec.AddFuelSourceFromLib(COMObject)
        ' ExportGUID records the copy's GUID while GUID keeps the library GUID; the base Export
        ' instead overwrites GUID.
        ExportGUID = new_fs.GUID
        TPDObject = new_fs
    End Sub

    Public Overrides Sub Serialise(ByVal node As tpdx.XmlWrapper)
        MyBase.Serialise(node)
        node.Serialise("ExportGUID", ExportGUIDField)
        Dim isCustom As Boolean = True
        ' An extra True flag is written after the base fields and ExportGUID, marking this node as
        ' the custom variant.
        node.Serialise("CustomFuelSource", isCustom)
    End Sub
End Class

<ComVisible(False)> _
<TypeConverter(GetType(RenewableConverter))> _
<Editor(GetType(tpdx.EmptyEditor), GetType(System.Drawing.Design.UITypeEditor))> _
Public Class Renewable
    Implements TPDx.IXmlSerialise

    Private NameField As String = ""
    Private GUIDField As String = ""
    Private TypeField As Integer = 0
    Private DescriptionField As String = ""
    ''' <summary>
    ''' Typed as Object, so it can hold whichever document component a derived renewable links to.
    ''' </summary>
    Private _TPDObject As Object = Nothing

    <Browsable(False)> _
    Public Property TPDObject() As Object
        Get
            Return Me._TPDObject
        End Get
        Set(ByVal value As Object)
            Me._TPDObject = value
        End Set
    End Property

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Returns an empty string, so the collapsed row for a renewable in a property grid shows no
    ''' text.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return ""
    End Function

    <OurCategory("LBL_Renewable")> _
    <OurDisplayName("LBL_Name")> _
    Public Property Name() As String
        Get
            Return NameField
        End Get
        Set(ByVal value As String)
            NameField = value
        End Set
    End Property

    <Browsable(False)> _
    Public Property GUID() As String
        Get
            Return GUIDField
        End Get
        Set(ByVal value As String)
            GUIDField = value
        End Set
    End Property

    <OurDisplayName("LBL_Description")> _
    <OurCategory("LBL_Renewable")> _
    Public Property Description() As String
        Get
            Return DescriptionField
        End Get
        Set(ByVal value As String)
            DescriptionField = value
        End Set
    End Property

    <Browsable(False)> _
    Public Property Type() As tpdxEnums.RenewableType
        Get
            Return TypeField
        End Get
        Set(ByVal value As tpdxEnums.RenewableType)
            TypeField = value
        End Set
    End Property

    ''' <summary>
    ''' These three overridables return Nothing in the base class, so callers get a clone, component
    ''' or result only from a type that overrides them.
    ''' </summary>
    Public Overridable Function Clone(ByVal srcs As Dictionary(Of FuelSource, FuelSource)) As Renewable
        Return Nothing
    End Function

    Public Overridable Function Export(ByVal plnt As TPD.PlantRoom, ByVal offset As Point) As TPD.PlantComponent
        Return Nothing
    End Function

    Public Overridable Function RetrieveResults(ByVal doc As TPD.TPDDoc) As ResultContainer
        Return Nothing
    End Function

    Public Overridable Sub Serialise(ByVal node As XmlWrapper) Implements IXmlSerialise.Serialise
        node.Serialise("Name", NameField)
        node.Serialise("GUID", GUIDField)
        node.Serialise("Type", TypeField)
        node.Serialise("Description", DescriptionField)
    End Sub
End Class

Public Class RenewableConverter
    Inherits ExpandableObjectConverter

    Private rm As System.Resources.ResourceManager = My.Resources.Resources.ResourceManager

    Public Overrides Function GetProperties(ByVal context As ComponentModel.ITypeDescriptorContext, _
                                            ByVal value As Object, _
                                            ByVal attributes() As Attribute) As ComponentModel.PropertyDescriptorCollection

        ' The cast throws if the grid passes an object that is not a Renewable.
        Dim ren As Renewable = CType(value, Renewable)
        Dim original_collection As PropertyDescriptorCollection = _
            MyBase.GetProperties(context, value, attributes)

        Dim collection As List(Of PropertyDescriptor) = New List(Of PropertyDescriptor)( _
                                                            original_collection.Count)

        ' The descriptors are filtered by comparing each DisplayName with a localised resource
        ' string, so matching depends on the display names equalling those texts in the current
        ' culture.
        For Each current As PropertyDescriptor In original_collection

            ' ren.Type must agree with the runtime class: a Type of PV on an object that is not a
            ' PVPanel makes the cast below throw. Any Type other than PV, SHW or Turbine adds
            ' nothing, so the grid shows no properties for it.
            Select Case ren.Type

                Case tpdxEnums.RenewableType.PV
                    Dim pv As PVPanel = CType(ren, PVPanel)

                    Select Case current.DisplayName
                        Case rm.GetString("LBL_Inclination")
                            ' Inclination, orientation, reflectance and surface area are shown
                            ' only when the panel uses SpecifyValues; with any other calculation
                            ' type these four rows are hidden, and all other rows are kept.
                            If pv.PanelCalcType = tpdxEnums.PanelCalcType.SpecifyValues Then
                                collection.Add(current)
                            End If
                        Case rm.GetString("LBL_Orientation")
                            If pv.PanelCalcType = tpdxEnums.PanelCalcType.SpecifyValues Then
                                collection.Add(current)
                            End If
                        Case rm.GetString("LBL_SolarReflectance")
                            If pv.PanelCalcType = tpdxEnums.PanelCalcType.SpecifyValues Then
                                collection.Add(current)
                            End If
                        Case rm.GetString("LBL_SurfaceArea")
                            If pv.PanelCalcType = tpdxEnums.PanelCalcType.SpecifyValues Then
                                collection.Add(current)
                            End If
                        Case Else
                            collection.Add(current)
                    End Select

                Case tpdxEnums.RenewableType.SHW
                    Dim shw As SHWPanel = CType(ren, SHWPanel)

                    Select Case current.DisplayName
                        Case rm.GetString("LBL_DesignFlowRatePerM2LS")
                            ' The design flow rate row is hidden for one launch client type and
                            ' shown for all others, independently of the panel calculation type.
                            If tpdxGlobals.LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then
                                collection.Add(current)
                            End If
                        Case rm.GetString("LBL_PanelInclination")
                            If shw.PanelCalcType = tpdxEnums.PanelCalcType.SpecifyValues Then
                                collection.Add(current)
                            End If
                        Case rm.GetString("LBL_PanelOrientation")
                            If shw.PanelCalcType = tpdxEnums.PanelCalcType.SpecifyValues Then
                                collection.Add(current)
                            End If
                        Case rm.GetString("LBL_PanelSolarReflectance")
                            If shw.PanelCalcType = tpdxEnums.PanelCalcType.SpecifyValues Then
                                collection.Add(current)
                            End If
                        Case rm.GetString("LBL_PanelSurfaceArea")
                            If shw.PanelCalcType = tpdxEnums.PanelCalcType.SpecifyValues Then
                                collection.Add(current)
                            End If
                        Case Else
                            collection.Add(current)

                    End Select
                ' Turbines keep every descriptor unfiltered.
                Case tpdxEnums.RenewableType.Turbine
                    collection.Add(current)

            End Select

        Next

        ' The collection is built read-only, so descriptors cannot be added or removed from it
        ' after it is returned.
        Return New PropertyDescriptorCollection(collection.ToArray(), True)

    End Function


End Class
