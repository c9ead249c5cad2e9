' Models a solar hot water collector as a renewable, holding its efficiency coefficients, flow
' rate, multiplicity and panel geometry, and exposing them to a property grid through string
' properties that convert each stored Double with Converter. Export creates a solar panel in a
' plant room, copies the values across and adopts that panel's GUID. RetrieveResults later finds
' the panel again by that GUID to read its yearly results, so Export must run first. Geometry is
' sent only when the calculation method is SpecifyValues, and Serialise writes the raw fields
' after the base class data.
Imports System.ComponentModel
Imports CYDAFEN.Expressions
Imports CYDAFEN.Examples
Imports TPD

Public Class SHWPanel
	Inherits Renewable


	''' <summary>
	''' VB runs field initializers right after MyBase.New(), so rm is ready here even though it is
	''' declared further down. PanelCalcType is set through its property, so the surface scan runs.
	''' A new object is not yet referenced by any surface, so UseZoneSurface is kept.
	''' </summary>
	Public Sub New()
		MyBase.New()
        Type = tpdxEnums.RenewableType.SHW
		Name = rm.GetString("LBL_NewSHWPanel")
		PanelCalcType = TPDx.tpdxEnums.PanelCalcType.UseZoneSurface
		Orientation = 180
	End Sub

    ''' <summary>
    ''' These defaults are what a new panel exports. Serialise stores them under these field-style
    ''' tags, such as FirstOrder, rather than under the property names, such as AlphaOne.
    ''' </summary>
    Private CapacityField As Double = 0                 'Peak collector output watts
    Private MaxEfficiencyField As Double = 0.76         'Eta Zero
    Private FirstOrderField As Double = 1.2             'Alpha One
    Private SecondOrderField As Double = 0.01           'Alpha Two
    Private DesignPressureDropField As Double = 25      'Design Pressure drop kpa

    ''' <summary>
    ''' Held in memory only; Clone, Export and Serialise do not read it.
    ''' </summary>
    Private CircuitField As BaseCircuit = Nothing
    <Browsable(False)> _
    Public Property Circuit() As BaseCircuit
            Get
                Return CircuitField
            End Get
            Set(ByVal value As BaseCircuit)
                CircuitField = value
            End Set
        End Property
    <Browsable(False)> _
    Public Property Capacity() As Double
            Get
                Return CapacityField
            End Get
            Set(ByVal Value As Double)
                CapacityField = Value
            End Set
        End Property
    <Browsable(False)> _
    Public Property MaximumEfficiency() As Double
            Get
                Return MaxEfficiencyField
            End Get
            Set(ByVal Value As Double)
                MaxEfficiencyField = Value
            End Set
        End Property

    ''' <summary>
    ''' Edited in the grid as a raw Double with no conversion and passed unchanged to the plant
    ''' panel on export.
    ''' </summary>
    Private MultiplicityField As Double = 1
    <OurCategory("LBL_Renewable")> _
    <OurDisplayName("LBL_MultiplicationFactor")> _
    Public Property Multiplicity() As Double
            Get
                Return MultiplicityField
            End Get
            Set(ByVal Value As Double)
                MultiplicityField = Value
            End Set
        End Property

    ''' <summary>
    ''' Also edited as a raw number with no conversion, and exported as DesignFlowPerM2.
    ''' </summary>
    Private DesignFlowRatePerM2Field As Double = 0.02
    <OurDisplayName("LBL_DesignFlowRatePerM2LS")> _
    <OurCategory("LBL_Renewable")> _
    Public Property DesignFlowRatePerM2() As Double
        Get
            Return DesignFlowRatePerM2Field
        End Get
        Set(value As Double)
            DesignFlowRatePerM2Field = value
        End Set
    End Property

    ''' <summary>
    ''' The geometry fields take effect in Export only under SpecifyValues. PanelCalcTypeField is an
    ''' Integer, so the enum is stored and serialised as its numeric value.
    ''' </summary>
    Private PanelCalcTypeField As Integer
    Private OrientationField As Double
    Private InclinationField As Double
    Private SurfaceAreaField As Double
    Private SolarReflectanceField As Double
    ''' <summary>
    ''' The same localized strings are compared against grid input in the Conv setters, so input
    ''' text only matches labels in the current UI culture.
    ''' </summary>
    Private rm As Resources.ResourceManager = My.Resources.ResourceManager

    ''' <summary>
    ''' The getter formats MaxEfficiencyField as FACTOR with arguments 0, -1. The setter parses with
    ''' the same type and those two arguments swapped, and writes the field directly rather than
    ''' through MaximumEfficiency.
    ''' </summary>
    <OurCategory("LBL_Renewable")> _
    <OurDisplayName("LBL_MaximumPanelEfficiencyEta0")> _
    Public Property MaximumEfficiencyConv() As String
        Get
            Dim sTmp As String = ""
            sTmp = Converter.GetStringByValue(MaxEfficiencyField, tpdxEnums.ConvType.FACTOR, 0, -1)
            Return sTmp
        End Get
        Set(ByVal Value As String)
            MaxEfficiencyField = Converter.GetValueByString(Value, tpdxEnums.ConvType.FACTOR, -1, 0)

        End Set
    End Property

    <Browsable(False)> _
    Public Property AlphaOne() As Double
        Get
            Return FirstOrderField
        End Get
        Set(ByVal Value As Double)
            FirstOrderField = Value
        End Set
    End Property
    ''' <summary>
    ''' Same pattern as MaximumEfficiencyConv, but with conversion code 131; AlphaTwoConv uses 135,
    ''' so each coefficient keeps its own code.
    ''' </summary>
    <OurDisplayName("LBL_1stOrderHeatLossCoeffAlpha1")> _
    <OurCategory("LBL_Renewable")> _
    Public Property AlphaOneConv() As String
        Get
            Dim sTmp As String = ""
            sTmp = Converter.GetStringByValue(FirstOrderField, 131, 0, -1)
            Return sTmp
        End Get
        Set(ByVal Value As String)
            FirstOrderField = Converter.GetValueByString(Value, 131, -1, 0)
        End Set
    End Property

    <Browsable(False)> _
    Public Property AlphaTwo() As Double
        Get
            Return SecondOrderField
        End Get
        Set(ByVal Value As Double)
            SecondOrderField = Value
        End Set
    End Property
    <OurDisplayName("LBL_2ndOrderHeatLossCoeffApha2")> _
    <OurCategory("LBL_Renewable")> _
    Public Property AlphaTwoConv() As String
        Get
            Dim sTmp As String = ""
            sTmp = Converter.GetStringByValue(SecondOrderField, 135, 0, -1)
            Return sTmp
        End Get
        Set(ByVal Value As String)
            SecondOrderField = Converter.GetValueByString(Value, 135, -1, 0)
        End Set
    End Property

    <OurDisplayName("LBL_DesignPressureDropKPA")> _
    <OurCategory("LBL_Renewable")> _
    <[ReadOnly](True)> _
    <Browsable(False)> _
    Public Property DesignPressureDrop() As Double
        Get
            Return DesignPressureDropField
        End Get
        Set(ByVal Value As Double)
            DesignPressureDropField = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter stores the value, then, if a project is loaded, scans its surfaces. If any
    ''' surface has this panel as its Renewable, the field is forced to 0 whatever was requested,
    ''' and the scan stops at the first match. For example, choosing SpecifyValues for a panel
    ''' attached to a surface leaves 0 stored. The active grid, if there is one, is refreshed on
    ''' every set, including the sets made by the constructor and by Clone.
    ''' </summary>
    <Browsable(False)> _
    Public Property PanelCalcType() As tpdxEnums.PanelCalcType
        Get
            Return PanelCalcTypeField
        End Get
        Set(value As tpdxEnums.PanelCalcType)
            PanelCalcTypeField = value
            If Not (TheProject Is Nothing) Then
                For Each X As Surface In TheProject.Surfaces

                    If X.Renewable Is Me Then
                        PanelCalcTypeField = 0
                        Exit For
                    End If
                Next
            End If
            If ActiveGrid IsNot Nothing Then
                ActiveGrid.Refresh()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Only the two calculation methods have labels, so any other stored value shows as an empty
    ''' string, and input that matches neither label is ignored. The setter goes through
    ''' PanelCalcType, so the surface check and grid refresh still apply.
    ''' </summary>
    <OurCategory("LBL_Renewable")> _
    <Editor(GetType(PanelCalcTypeCombo), GetType(Drawing.Design.UITypeEditor))> _
     <OurDisplayName("LBL_CalculationMethod")> _
    Public Property PanelCalcTypeConv() As String
        Get
            Dim sTmp As String = ""
            Select Case PanelCalcType
                Case tpdxEnums.PanelCalcType.SpecifyValues
                    sTmp = rm.GetString("LBL_SpecifyValues")
                Case tpdxEnums.PanelCalcType.UseZoneSurface
                    sTmp = rm.GetString("LBL_UseZoneSurface")
            End Select
            Return sTmp
        End Get
        Set(ByVal Value As String)
            If Value = rm.GetString("LBL_SpecifyValues") Then
                PanelCalcType = TPDx.tpdxEnums.PanelCalcType.SpecifyValues
            ElseIf Value = rm.GetString("LBL_UseZoneSurface") Then
                PanelCalcType = TPDx.tpdxEnums.PanelCalcType.UseZoneSurface

            End If
        End Set
    End Property


    <Browsable(False)> _
    Public Property Orientation() As Double
        Get
            Return OrientationField
        End Get
        Set(ByVal Value As Double)
            OrientationField = Value
        End Set
    End Property
    ''' <summary>
    ''' An Orientation of -1000 marks sun tracking, which is shown as a label except under
    ''' UKBRStudio, where it is formatted as a number with code 221. Choosing sun tracking stores
    ''' -1000 only outside UKBRStudio. Choosing the value label turns -1000 into 0 and leaves any
    ''' other angle alone, and any other text is parsed. Example: 180 shows as its converted number;
    ''' picking sun tracking gives -1000, and then picking the value label gives 0.
    ''' </summary>
    <OurCategory("LBL_PanelProperties")> _
    <OurDisplayName("LBL_PanelOrientation")> _
    <Editor(GetType(PanelTrackingValueCombo), GetType(Drawing.Design.UITypeEditor))> _
    Public Property OrientationConv() As String
        Get
            If Me.Orientation = -1000 And LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then
                Return rm.GetString("LBL_SunTracking")
            Else
                Return Converter.GetStringByValue(Me.Orientation, 221, 0, -1)
            End If
        End Get
        Set(ByVal Value As String)
            If Value = rm.GetString("LBL_SunTracking") Then
                If LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then
                    Me.Orientation = -1000
                End If
            ElseIf Value = rm.GetString("LBL_Value") Then
                If Me.Orientation = -1000 Then
                    Me.Orientation = 0
                End If
            Else
                Me.Orientation = Converter.GetValueByString(Value, 221, -1, 0)
            End If
        End Set
    End Property


    <Browsable(False)> _
    Public Property Inclination() As Double
        Get
            Return InclinationField
        End Get
        Set(ByVal Value As Double)
            InclinationField = Value
        End Set
    End Property
    ''' <summary>
    ''' Uses the same -1000 sentinel handling as OrientationConv, and the same conversion code 221.
    ''' </summary>
    <OurCategory("LBL_PanelProperties")> _
    <Editor(GetType(PanelTrackingValueCombo), GetType(Drawing.Design.UITypeEditor))> _
     <OurDisplayName("LBL_PanelInclination")> _
    Public Property InclinationConv() As String
        Get
            If Me.Inclination = -1000 And LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then
                Return rm.GetString("LBL_SunTracking")
            Else
                Return Converter.GetStringByValue(Me.Inclination, 221, 0, -1)
            End If
        End Get
        Set(ByVal Value As String)
            If Value = rm.GetString("LBL_SunTracking") Then
                If LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then
                    Inclination = -1000
                End If
            ElseIf Value = rm.GetString("LBL_Value") Then
                If Inclination = -1000 Then
                    Inclination = 0
                End If
            Else
                Inclination = Converter.GetValueByString(Value, 221, -1, 0)
            End If
        End Set
    End Property

    <Browsable(False)> _
    Public Property SurfaceArea() As Double
        Get
            Return SurfaceAreaField
        End Get
        Set(ByVal Value As Double)
            SurfaceAreaField = Value
        End Set
    End Property
    ''' <summary>
    ''' Uses conversion code 81 in both directions, the same code Turbine uses for swept area.
    ''' </summary>
    <OurCategory("LBL_PanelProperties")> _
    <OurDisplayName("LBL_PanelSurfaceArea")> _
    Public Property SurfaceAreaConv() As String
        Get
            Return Converter.GetStringByValue(SurfaceArea, 81, 0, -1)
        End Get
        Set(ByVal Value As String)
            SurfaceArea = Converter.GetValueByString(Value, 81, -1, 0)
        End Set
    End Property

    <Browsable(False)> _
    Public Property SolarReflectance() As Double
        Get
            Return SolarReflectanceField
        End Get
        Set(ByVal Value As Double)
            SolarReflectanceField = Value
        End Set
    End Property
    <OurCategory("LBL_PanelProperties")> _
     <OurDisplayName("LBL_PanelSolarReflectance")> _
    Public Property SolarReflectanceConv() As String
        Get
            Return Converter.GetStringByValue(SolarReflectance, 201, 0, -1)
        End Get
        Set(ByVal Value As String)
            SolarReflectance = Converter.GetValueByString(Value, 201, -1, 0)
        End Set
    End Property

    ''' <summary>
    ''' The GUID is copied, so the clone resolves to the same plant object as its source until it
    ''' exports itself. PanelCalcType is assigned through its setter, whose scan looks for the new
    ''' object, which no surface references, so the value copies unchanged.
    ''' </summary>
    Public Overrides Function Clone(Srcs As Generic.Dictionary(Of FuelSource, FuelSource)) As Renewable
        Dim Result As New SHWPanel

        Result.Name = Name
        Result.GUID = GUID

        Result.Capacity = CapacityField
        Result.AlphaOne = AlphaOne
        Result.AlphaTwo = AlphaTwo
        Result.MaximumEfficiency = MaximumEfficiency
        Result.Multiplicity = Multiplicity
        Result.DesignFlowRatePerM2 = DesignFlowRatePerM2
        Result.PanelCalcType = PanelCalcType
        Result.Orientation = Orientation
        Result.Inclination = Inclination
        Result.SurfaceArea = SurfaceArea
        Result.SolarReflectance = SolarReflectance

        Return Result
    End Function
    ''' <summary>
    ''' Under any calculation method other than SpecifyValues, the plant panel's orientation,
    ''' inclination, area and reflectance keep whatever the plant room gave them. SpecifyValues
    ''' clears UseZoneSurface and sends the geometry, passing a -1000 sun-tracking value through
    ''' unchanged.
    ''' </summary>
    Public Overrides Function Export(plnt As TPD.PlantRoom, offset As Point) As PlantComponent
        Dim SP As SolarPanel = plnt.AddSolarPanel
        SP.Name = Name
        SP.AlphaOne = AlphaOne
        SP.AlphaTwo = AlphaTwo
        SP.Capacity = Capacity
        SP.DesignPressureDrop = DesignPressureDrop
        SP.EtaZero = MaximumEfficiency
        SP.NoNegativeLoad = -1
        SP.Multiplicity = Multiplicity
        SP.DesignFlowPerM2 = DesignFlowRatePerM2
        If PanelCalcType = tpdxEnums.PanelCalcType.SpecifyValues Then
            SP.UseZoneSurface = 0
            SP.Orientation.Value = Orientation
            SP.Inclination.Value = Inclination
            SP.Area = SurfaceArea
            SP.Reflectance = SolarReflectance
        End If

        ' Adopting the plant panel's GUID and keeping the panel in TPDObject is what lets
        ' RetrieveResults match this component later.
        GUID = SP.GUID
        TPDObject = SP
        Return SP
    End Function
    ''' <summary>
    ''' Searches only plant room 1, with component indices running from 1. Each component is cast to
    ''' SolarPanel; a component of another kind throws, the exception is caught, and that component
    ''' is skipped. The first GUID match becomes TPDObject, and if nothing matches, the object kept
    ''' from Export is used. Results are read for the yearly period, uncombined, with argument 4
    ''' over 1 to 8760, and are wrapped as SHWGenerated with no fuel source.
    ''' </summary>
    Public Overrides Function RetrieveResults(doc As TPDDoc) As ResultContainer
        Dim ec As EnergyCentre = doc.EnergyCentre
        Dim pr As TPD.PlantRoom = ec.GetPlantRoom(1)
        Dim SP As SolarPanel = Nothing
        For k = 1 To pr.GetComponentCount
            Dim xPC As PlantComponent = pr.GetComponent(k)
            Dim g As String = ""
            Try
                Dim xSP As SolarPanel = xPC
                g = xSP.GUID
            Catch ex As Exception

            End Try
            If g = GUID Then TPDObject = xPC : Exit For
        Next

        SP = TPDObject
        Dim data As System.Array = SP.GetResultsData(tpdResultsPeriod.tpdResultsPeriodYear, tpdCombinerType.CombinerNoSum, 4, 1, 8760)
        Return New ResultContainer(Me, ResultCategoryType.SHWGenerated, Nothing, data)

    End Function

    ''' <summary>
    ''' The base data is written first, then every raw field under a fixed tag.
    ''' </summary>
    Public Overrides Sub Serialise(node As XmlWrapper)
        MyBase.Serialise(node)
        node.Serialise("Capacity", CapacityField)
        node.Serialise("MaxEfficiency", MaxEfficiencyField)
        node.Serialise("FirstOrder", FirstOrderField)
        node.Serialise("SecondOrder", SecondOrderField)
        node.Serialise("DesignPressureDrop", DesignPressureDropField)
        node.Serialise("Multiplicity", MultiplicityField)
        node.Serialise("DesignFlowRatePerM2", DesignFlowRatePerM2Field)
        node.Serialise("PanelCalcType", PanelCalcTypeField)
        node.Serialise("Orientation", OrientationField)
        node.Serialise("Inclination", InclinationField)
        node.Serialise("SurfaceArea", SurfaceAreaField)
        node.Serialise("SolarReflectance", SolarReflectanceField)
    End Sub
End Class
