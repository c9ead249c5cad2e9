Imports System.ComponentModel
Imports System.Drawing.Design
Imports TPD
Imports TasConv

''' <summary>
''' Photovoltaic renewable that keeps its settings as raw Double fields behind hidden properties.
''' Each has a grid-visible Conv string property that formats and parses through Converter, or maps
''' localized labels to sentinel values. Export builds a TPD.PVPanel and records its GUID, which
''' RetrieveResults uses to find that component again and read its hourly output.
''' </summary>
Public Class PVPanel
    Inherits Renewable

    Dim SolarConversionEfficiencyField As Double = 1.0
    ''' <summary>
    ''' -1 marks an inverter that is sized rather than given a fixed power; ACInverterSizeConv and
    ''' Export both test for it.
    ''' </summary>
    Dim ACInverterSizeField As Double = -1
    ''' <summary>
    ''' Efficiency curve as X/Y points, exported as a modifier table on the panel efficiency; the
    ''' list is shared with the Profiles wrapper and PVEditor.
    ''' </summary>
    Dim EfficiencyField As New List(Of PVPoint)
    Dim FuelSourceField As FuelSource = Nothing
    Dim MultiplicityField As Double = 1.0
    Dim designConditionField As DesignCondition = Nothing
    Dim PanelCalcTypeField As Integer
    ''' <summary>
    ''' -1000 in this field and in InclinationField stands for sun tracking, shown and set through
    ''' the matching Conv property.
    ''' </summary>
    Dim OrientationField As Double
    Dim InclinationField As Double
    Dim SurfaceAreaField As Double
    Dim SolarReflectanceField As Double
    ''' <summary>
    ''' Label strings come from here both for display and for recognising input in setters, so
    ''' getter output matches setter input in the same language.
    ''' </summary>
    Dim rm As Resources.ResourceManager = My.Resources.Resources.ResourceManager
 
    ''' <summary>
    ''' Defaults: uses a zone surface, orientation 180, and a flat efficiency curve.
    ''' </summary>
    Public Sub New()
        MyBase.new()

        Me.Type = RenewableType.PV
        Me.Name = rm.GetString("LBL_NewPVPanel")

        ' This goes through the property setter, so it also scans TheProject surfaces and
        ' refreshes ActiveGrid when those exist.
        Me.PanelCalcType = PanelCalcType.UseZoneSurface
        Me.Orientation = 180

        ' Three points at X = 0, 500 and 1000, each with Y = 20; tempPoint3 is added second so the
        ' list stays in ascending X.
        Dim tempPoint As New PVPoint
        Dim tempPoint2 As PVPoint
        Dim tempPoint3 As New PVPoint
        tempPoint2 = New PVPoint
        tempPoint.X = 0.0
        tempPoint.Y = 20.0
        tempPoint3.X = 500.0
        tempPoint3.Y = 20.0
        tempPoint2.X = 1000.0
        tempPoint2.Y = 20.0
        Me.EfficiencyField.Add(tempPoint)
        Me.EfficiencyField.Add(tempPoint3)
        Me.EfficiencyField.Add(tempPoint2)

    End Sub

    <Browsable(False)> _
    Public Property FuelSource() As FuelSource
        Get
            Return Me.FuelSourceField
        End Get
        Set(ByVal Value As FuelSource)
            Me.FuelSourceField = Value
        End Set
    End Property

    <Browsable(False)> _
    Public Property SolarConversionEfficiency() As Double
        Get
            Return SolarConversionEfficiencyField
        End Get
        Set(ByVal value As Double)
            SolarConversionEfficiencyField = value
        End Set
    End Property
    ''' <summary>
    ''' Passed unchanged to tpdPanel.Multiplicity on export.
    ''' </summary>
    <OurDisplayName("LBL_MultiplicationFactor"), OurCategory("LBL_Renewable")> _
    Public Property Multiplicity() As Double
        Get
            Return MultiplicityField
        End Get
        Set(ByVal value As Double)
            MultiplicityField = value
        End Set
    End Property
 
    ''' <summary>
    ''' Grid text for the conversion efficiency; SolarConversionEfficiency itself is hidden, so this
    ''' is the visible route to the value.
    ''' </summary>
    <OurCategory("LBL_Renewable"), OurDisplayName("LBL_SolarConversionFactor")> _
    Public Property SolarConversionEfficiencyConv() As String
        Get
            Dim rtval As String = ""
            rtval = Converter.GetStringByValue(SolarConversionEfficiencyField, tpdxEnums.ConvType.FACTOR, 0, -1)
            Return rtval
        End Get
        Set(ByVal value As String)
            Dim nv As Double
            nv = Converter.GetValueByString(value, tpdxEnums.ConvType.FACTOR, -1, 0)
            SolarConversionEfficiencyField = nv
        End Set
    End Property
    <Browsable(False)> _
    Public Property ACInverterSize() As Double
        Get
            Return ACInverterSizeField
        End Get
        Set(ByVal value As Double)
            ACInverterSizeField = value
        End Set
    End Property
    <OurCategory("LBL_Renewable"), Editor(GetType(SizedCombo), GetType(System.Drawing.Design.UITypeEditor)), OurDisplayName("LBL_ACInverterSize")> _
    Public Property ACInverterSizeConv() As String
        Get
            Dim rtval As String = ""
            ' UKBRStudio always shows the sized label whatever number is stored, matching Export,
            ' which always sizes there.
            If ACInverterSizeField = -1 Or LaunchClient = LaunchClientType.UKBRStudio Then
                rtval = rm.GetString("LBL_Sized")
            Else
                rtval = Converter.GetStringByValue(ACInverterSizeField, tpdxEnums.ConvType.POWER, 0, -1)
            End If
            Return rtval
        End Get
        Set(ByVal value As String)
            ' Under UKBRStudio any input forces -1. Elsewhere the sized label gives -1, the value
            ' label seeds a fixed 5000 to edit, and other text is parsed as power.
            Select Case LaunchClient
                Case LaunchClientType.UKBRStudio
                    ACInverterSizeField = -1
                Case Else
                    If value = rm.GetString("LBL_Sized") Then
                        ACInverterSizeField = -1
                    ElseIf value = rm.GetString("LBL_Value") Then
                        ACInverterSizeField = 5000
                    Else
                        ACInverterSizeField = Converter.GetValueByString(value, tpdxEnums.ConvType.POWER, -1, 0)
                    End If
            End Select
        End Set
    End Property
    ''' <summary>
    ''' Each read builds a new wrapper around the same EfficiencyField list; its ToString gives the
    ''' grid a click-to-edit prompt, and PVEditor opens the dialog on the list.
    ''' </summary>
    <OurDisplayName("LBL_EfficiencyProfile"), OurCategory("LBL_Renewable"), Editor(GetType(PVEditor), GetType(UITypeEditor))> _
    Public ReadOnly Property Profiles() As PVProfileObject
        Get
            Dim testobj As New PVProfileObject(Me.EfficiencyProfile)
            Return testobj
        End Get
    End Property

    <OurDisplayName("LBL_EfficiencyProfile"), Browsable(False), Editor(GetType(PVEditor), GetType(UITypeEditor)), OurCategory("LBL_Renewable")> _
    Public Property EfficiencyProfile() As List(Of PVPoint)
        Get
            Return Me.EfficiencyField
        End Get
        Set(ByVal value As List(Of PVPoint))
            ' Replacing the list leaves wrappers already handed out pointing at the old list.
            EfficiencyField = value
        End Set
    End Property
    'Add design condition
    <Browsable(False)> _
    Public Property DesignCondition() As DesignCondition
        Get
            Return Me.designConditionField
        End Get
        Set(ByVal value As DesignCondition)
            Me.designConditionField = value
        End Set
    End Property
    <Browsable(False)> _
    Public Property PanelCalcType() As PanelCalcType
        Get
            Return PanelCalcTypeField
        End Get
        Set(ByVal value As PanelCalcType)
            ' The requested value is stored first, then overridden to UseZoneSurface if any
            ' project surface holds this panel as its Renewable, so a surface-attached panel
            ' cannot switch to specified values; the jump leaves the loop at the first match.
            PanelCalcTypeField = value
            If Not TheProject Is Nothing Then
                For Each ZoneSurfaceObject As Surface In TheProject.Surfaces
                    If ZoneSurfaceObject.Renewable Is Me Then
                        PanelCalcTypeField = PanelCalcType.UseZoneSurface
                        GoTo l1
                    End If
                Next
            End If
l1:
            ' Refresh lets the grid redraw PanelCalcTypeConv, which may now differ from what the
            ' user picked.
            If Not ActiveGrid Is Nothing Then
                ActiveGrid.Refresh()
            End If
        End Set
    End Property
    <OurCategory("LBL_Renewable"), Editor(GetType(PanelCalcTypeCombo), GetType(UITypeEditor)), OurDisplayName("LBL_CalculationMethod")> _
    Public Property PanelCalcTypeConv() As String
        Get
            Dim rtval As String = ""
            ' Any other enum value yields an empty string.
            Select Case PanelCalcType
                Case PanelCalcType.SpecifyValues
                    rtval = rm.GetString("LBL_SpecifyValues")
                Case PanelCalcType.UseZoneSurface
                    rtval = rm.GetString("LBL_UseZoneSurface")
            End Select
            Return rtval
        End Get
        Set(ByVal value As String)
            ' Text matching neither label is ignored and the current method is kept.
            If value = rm.GetString("LBL_SpecifyValues") Then
                PanelCalcType = PanelCalcType.SpecifyValues
            ElseIf value = rm.GetString("LBL_UseZoneSurface") Then
                PanelCalcType = PanelCalcType.UseZoneSurface
            End If
        End Set
    End Property
    <Browsable(False)> _
    Public Property Orientation() As Double
        Get
            Return OrientationField
        End Get
        Set(ByVal value As Double)
            OrientationField = value
        End Set
    End Property
    <OurDisplayName("LBL_Orientation"), Editor(GetType(PanelTrackingValueCombo), GetType(UITypeEditor)), OurCategory("LBL_PanelProperties")> _
    Public Property OrientationConv() As String
        Get
            ' Outside UKBRStudio, -1000 is shown as sun tracking; under UKBRStudio it is formatted
            ' like any other number.
            If OrientationField = -1000 And LaunchClient <> LaunchClientType.UKBRStudio Then
                Return rm.GetString("LBL_SunTracking")
            Else
                Return Converter.GetStringByValue(OrientationField, 221, 0, -1)
            End If
        End Get
        Set(ByVal value As String)
            ' The sun-tracking label is ignored under UKBRStudio. The value label only replaces
            ' the -1000 sentinel with 0 and keeps an existing angle, so 45 stays 45. Other text is
            ' parsed.
            If value = rm.GetString("LBL_SunTracking") Then
                If LaunchClient <> LaunchClientType.UKBRStudio Then
                    OrientationField = -1000
                End If
            ElseIf value = rm.GetString("LBL_Value") Then
                If OrientationField = -1000 Then
                    OrientationField = 0.0
                End If
            Else
                OrientationField = Converter.GetValueByString(value, 221, -1, 0)
            End If
        End Set
    End Property
    <Browsable(False)> _
    Public Property Inclination() As Double
        Get
            Return InclinationField
        End Get
        Set(ByVal value As Double)
            InclinationField = value
        End Set
    End Property
    <OurCategory("LBL_PanelProperties"), OurDisplayName("LBL_Inclination"), Editor(GetType(PanelTrackingValueCombo), GetType(UITypeEditor))> _
    Public Property InclinationConv() As String
        Get
            ' Same sentinel rules as OrientationConv, applied to InclinationField.
            If InclinationField = -1000 And LaunchClient <> LaunchClientType.UKBRStudio Then
                Return rm.GetString("LBL_SunTracking")
            Else
                Return Converter.GetStringByValue(InclinationField, 221, 0, -1)
            End If
        End Get
        Set(ByVal value As String)
            If value = rm.GetString("LBL_SunTracking") Then
                If LaunchClient <> LaunchClientType.UKBRStudio Then
                    InclinationField = -1000
                End If
            ElseIf value = rm.GetString("LBL_Value") Then
                If InclinationField = -1000 Then
                    InclinationField = 0.0
                End If
            Else
                InclinationField = Converter.GetValueByString(value, 221, -1, 0)
            End If
        End Set
    End Property
    <Browsable(False)> _
    Public Property SurfaceArea() As Double
        Get
            Return SurfaceAreaField
        End Get
        Set(ByVal value As Double)
            SurfaceAreaField = value
        End Set
    End Property
    <OurCategory("LBL_PanelProperties"), OurDisplayName("LBL_SurfaceArea")> _
    Public Property SurfaceAreaConv() As String
        Get
            Return Converter.GetStringByValue(SurfaceAreaField, 81, 0, -1)
        End Get
        Set(ByVal value As String)
            SurfaceAreaField = Converter.GetValueByString(value, 81, -1, 0)
        End Set
    End Property

    <Browsable(False)> _
    Public Property SolarReflectance() As Double
        Get
            Return SolarReflectanceField
        End Get
        Set(ByVal value As Double)
            SolarReflectanceField = value
        End Set
    End Property
    <OurDisplayName("LBL_SolarReflectance"), OurCategory("LBL_PanelProperties")> _
    Public Property SolarReflectanceConv() As String
        Get
            Return Converter.GetStringByValue(SolarReflectanceField, 201, 0, -1)
        End Get
        Set(ByVal value As String)
            SolarReflectanceField = Converter.GetValueByString(value, 201, -1, 0)
        End Set
    End Property

    ''' <summary>
    ''' Copies the scalar settings, GUID included, into a fresh panel. PanelCalcType goes through
    ''' its setter, but the new panel is not yet any surface's Renewable, so the copied value
    ''' survives.
    ''' </summary>
    Public Overrides Function Clone(ByVal srcs As Dictionary(Of FuelSource, FuelSource)) As Renewable

        Dim newPV As New PVPanel
        newPV.Name = Name
        newPV.GUID = GUID
        newPV.SolarConversionEfficiency = SolarConversionEfficiency
        newPV.ACInverterSize = ACInverterSize
        newPV.Multiplicity = Multiplicity
        newPV.PanelCalcType = PanelCalcType
        newPV.Orientation = Orientation
        newPV.Inclination = Inclination
        newPV.SurfaceArea = SurfaceArea
        newPV.SolarReflectance = SolarReflectance

        ' The fuel source is mapped through srcs to its counterpart; a source missing from the map
        ' leaves the copy with none.
        Dim f1 As FuelSource = Nothing
        If Not FuelSource Is Nothing Then
            If srcs.ContainsKey(FuelSource) Then
                f1 = srcs(FuelSource)
            End If
        End If
        newPV.FuelSource = f1
        ' Clear removes the three default points added by the constructor before the
        ' point-by-point copy, so the clone owns a separate list.
        newPV.EfficiencyProfile.Clear()
        For Each Profile In EfficiencyProfile
            Dim newProfile As New PVPoint
            newProfile.X = Profile.X
            newProfile.Y = Profile.Y
            newPV.EfficiencyProfile.Add(newProfile)
        Next

        Return newPV

    End Function

    ''' <summary>
    ''' Adds a TPD panel to plnt at offset and writes this panel's settings to it; afterwards GUID
    ''' and TPDObject refer to the new TPD component.
    ''' </summary>
    Public Overrides Function Export(ByVal plnt As TPD.PlantRoom, ByVal offset As System.Drawing.Point) As TPD.PlantComponent
        Dim tpdPanel As TPD.PVPanel = plnt.AddPVPanel
        tpdPanel.SetPosition(offset.X, offset.Y)

        ' export data
        tpdPanel.PanelEfficiency.Value = SolarConversionEfficiency
        ' UKBRStudio always exports a sized inverter. Elsewhere, ACInverterSizeConv returning the
        ' sized label (field -1) chooses sizing; otherwise the stored power is written as a fixed
        ' value. Sizing attaches the design condition only when one is set.
        If LaunchClient = LaunchClientType.UKBRStudio Then
            tpdPanel.InverterSize.Type = TPD.tpdSizedVariable.tpdSizedVariableSize
            If Not Me.DesignCondition Is Nothing Then
                tpdPanel.InverterSize.AddDesignCondition(Me.DesignCondition.TPDObject)
            End If
        Else
            If ACInverterSizeConv = rm.GetString("LBL_Sized") Then
                tpdPanel.InverterSize.Type = TPD.tpdSizedVariable.tpdSizedVariableSize
                If Not Me.DesignCondition Is Nothing Then
                    tpdPanel.InverterSize.AddDesignCondition(Me.DesignCondition.TPDObject)
                End If
            Else
                tpdPanel.InverterSize.Type = TPD.tpdSizedVariable.tpdSizedVariableValue
                tpdPanel.InverterSize.Value = ACInverterSize
            End If
        End If
        tpdPanel.Name = Name
        tpdPanel.Description = Description
        If Not Me.FuelSource Is Nothing Then
            tpdPanel.SetFuelSource(1, Me.FuelSource.TPDObject)
        End If
        tpdPanel.Multiplicity = Multiplicity
        ' Taking the TPD GUID is what lets RetrieveResults match this panel to its component
        ' later.
        GUID = tpdPanel.GUID
        TPDObject = tpdPanel
        ' Existing modifiers are cleared before one table is added with no multiplier and hour as
        ' variable 1; each efficiency point becomes one (X, Y) entry.
        tpdPanel.PanelEfficiency.ClearModifiers()
        Dim mEff As TPD.ProfileDataModifierTable = tpdPanel.PanelEfficiency.AddModifierTable()
        mEff.Multiplier = TPD.tpdProfileDataModifierMultiplier.tpdProfileDataModifierMultiplierNone
        mEff.SetVariable(1, TPD.tpdProfileDataVariableType.tpdProfileDataVariableHour)
        mEff.Clear()
        For Each Profile In EfficiencyProfile
            mEff.AddPoint(Profile.X, Profile.Y)
        Next

        ' Orientation, inclination, area and reflectance are written only for SpecifyValues, and
        ' the -1000 sun-tracking sentinel is passed through as a raw number.
        If PanelCalcType = TPDx.PanelCalcType.SpecifyValues Then
            tpdPanel.UseZoneSurface = 0
            tpdPanel.Orientation.Value = Orientation
            tpdPanel.Inclination.Value = Inclination
            tpdPanel.Area = SurfaceArea
            tpdPanel.Reflectance = SolarReflectance
        End If


        tpdPanel.MinIrradiance = 0.0
        tpdPanel.PowerTempCoeff = 0.0


        Return tpdPanel

    End Function

    ''' <summary>
    ''' Scans the components of plant room 1 for the one whose GUID equals this panel's, stores it
    ''' in TPDObject, and reads its hourly results, summed, for periods 1 to 8760.
    ''' </summary>
    Public Overrides Function RetrieveResults(ByVal doc As TPD.TPDDoc) As ResultContainer
        Dim results As Array

        Dim plnt As TPD.PlantRoom = doc.EnergyCentre.GetPlantRoom(1)
        Dim pvpan As TPD.PVPanel = Nothing
        For compind = 1 To plnt.GetComponentCount
            Dim comp As TPD.PlantComponent = plnt.GetComponent(compind)
            Dim PVguid As String = ""
            ' A component that fails the conversion throws; the empty catch keeps PVguid at its
            ' initial value and the scan continues.
            Try
                Dim pv1 As TPD.PVPanel = comp
                PVguid = pv1.GUID
            Catch ex As Exception

            End Try
            If PVguid = Me.GUID Then
                TPDObject = comp
                Exit For
            End If
        Next
        ' With no match, TPDObject keeps whatever it held before the scan.
        pvpan = TPDObject
        results = pvpan.GetResultsData(TPD.tpdResultsPeriod.tpdResultsPeriodHourly, TPD.tpdCombinerType.tpdCombinerSum, 1, 1, 8760)
        Return New ResultContainer(Me, ResultCategoryType.PVGenerated, FuelSource, results)
    End Function

    ''' <summary>
    ''' Plain field setters with no grid refresh or surface check, passed to SerialiseIndex below.
    ''' </summary>
    Public Sub SetDesignCondition(ByVal y As DesignCondition)
        designConditionField = y
    End Sub

    Public Sub SetFuelSource(ByVal y As FuelSource)
        FuelSourceField = y
    End Sub

    ''' <summary>
    ''' Base fields are written first, then each of this class's fields under its own key; renaming
    ''' a key changes the stored XML.
    ''' </summary>
    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        MyBase.Serialise(node)
        node.Serialise("SolarConversionEfficiency", SolarConversionEfficiencyField)
        node.Serialise("ACInverterSize", ACInverterSizeField)
        node.Serialise(Of PVPoint)("Efficiency", Me.EfficiencyField)
        ' Fuel source and design condition are handled by index into the project's plant-room
        ' lists, with SetFuelSource and SetDesignCondition as assignment callbacks.
        node.SerialiseIndex(Of FuelSource)("FuelSource", TheProject.Plantroom.FuelSources, Me.FuelSourceField, AddressOf Me.SetFuelSource)
        node.Serialise("Multiplicity", MultiplicityField)
        node.SerialiseIndex(Of DesignCondition)("designCondition", TheProject.Plantroom.DesignConditions, designConditionField, AddressOf SetDesignCondition)
        ' The raw field is used, so the surface check in the PanelCalcType setter does not run
        ' here.
        node.Serialise("PanelCalcType", PanelCalcTypeField)
        node.Serialise("Orientation", OrientationField)
        node.Serialise("Inclination", InclinationField)
        node.Serialise("SurfaceArea", SurfaceAreaField)
        node.Serialise("SolarReflectance", SolarReflectanceField)
    End Sub

    ''' <summary>
    ''' Display wrapper for the efficiency list: the grid shows its ToString text and PVEditor edits
    ''' its profiles list.
    ''' </summary>
    Public Class PVProfileObject

        ''' <summary>
        ''' PVEditor reads this through a late-bound call on Object, so renaming it breaks the
        ''' editor only at run time.
        ''' </summary>
        Public profiles As List(Of PVPoint)
        Private rm As Resources.ResourceManager = My.Resources.Resources.ResourceManager

        Public Sub New(ByVal prof As List(Of PVPoint))
            profiles = prof
        End Sub
        Public Overrides Function ToString() As String
            Return rm.GetString("LBL_ClickToEdit")
        End Function

    End Class
  
End Class
