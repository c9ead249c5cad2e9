' Models a wind turbine as a renewable, holding hub height, swept area, minimum and cut-off wind
' speeds, a whole-number multiplicity, an optional fuel source and an efficiency profile of X/Y
' points. String properties convert the Doubles for the property grid. TurbineProfileObject and
' TurbineEditor let the grid open a modal form that edits the profile list in place. Export
' creates a wind turbine in a plant room, copies the values, adopts its GUID and writes the
' profile as a modifier table, and RetrieveResults finds that turbine again by GUID, so Export
' must come first.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports CYDAFEN.Examples
Imports TPD
Imports System.Windows.Forms.Design
Public Class Turbine
	Inherits Renewable
    ''' <summary>
    ''' ProfileField and rm are initialized right after MyBase.New(), so both can be used here. The
    ''' default profile pairs X values 0,3,4,5,6,7,8,9 with Y values 0,20,20,19,16,15,14,14. Export
    ''' turns each pair into a table point, so a 10 m wind speed of 5 adds 19 to the base efficiency
    ''' of 0.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Type = tpdxEnums.RenewableType.Turbine
        Name = rm.GetString("LBL_NewTurbine")
        Dim T1 As New TurbinePoint, T2 As New TurbinePoint, T3 As New TurbinePoint, T4 As New TurbinePoint, T5 As New TurbinePoint, T6 As New TurbinePoint, T7 As New TurbinePoint, T8 As New TurbinePoint
        T1.X = 0 : T2.X = 3 : T3.X = 4 : T4.X = 5 : T5.X = 6 : T6.X = 7 : T7.X = 8 : T8.X = 9
        T1.Y = 0 : T2.Y = 20 : T3.Y = 20 : T4.Y = 19 : T5.Y = 16 : T6.Y = 15 : T7.Y = 14 : T8.Y = 14
        ProfileField.Add(T1)
        ProfileField.Add(T2)
        ProfileField.Add(T3)
        ProfileField.Add(T4)
        ProfileField.Add(T5)
        ProfileField.Add(T6)
        ProfileField.Add(T7)
        ProfileField.Add(T8)


    End Sub
    ''' <summary>
    ''' Keeps the very list reference it is given, so the editor's changes to profiles land in the
    ''' turbine's own list. ToString makes the grid show a click-to-edit label instead of the list
    ''' contents.
    ''' </summary>
    Public Class TurbineProfileObject
        Public profiles As List(Of TurbinePoint)
        Private rm As Resources.ResourceManager = My.Resources.ResourceManager
        Public Sub New(prof As Generic.List(Of TurbinePoint))
            profiles = prof
        End Sub
        Public Overrides Function ToString() As String
            Return rm.GetString("LBL_ClickToEdit")
        End Function
    End Class

    #Region "Properties"

    Private HubHeightField As Double = 10
    Private SweptAreaField As Double = 10
    Private MinWindSpeedField As Double = 3
    Private CutoffWindSpeedField As Double = 20

    Private ProfileField As New Generic.List(Of TurbinePoint)
    Private FuelSourceField As FuelSource = Nothing
    ''' <summary>
    ''' Multiplicity is an Integer here, unlike the Double on the solar panel, so only whole counts
    ''' are held.
    ''' </summary>
    Private MultiplicityField As Integer = 1 : Private rm As Resources.ResourceManager = My.Resources.ResourceManager

    <Browsable(False)> Public Property FuelSource() As FuelSource
        Get
            Return FuelSourceField
        End Get
        Set(ByVal Value As FuelSource)
            FuelSourceField = Value
        End Set
    End Property

    <Browsable(False)> Public Property HubHeight() As Double
        Get
            Return HubHeightField
        End Get
        Set(ByVal Value As Double)
            HubHeightField = Value
        End Set
    End Property
    <OurDisplayName("LBL_MultiplicationFactor")> _
     <OurCategory("LBL_Renewable")> _
      Public Property Multiplicity() As Integer
            Get
                Return MultiplicityField
            End Get

            Set(ByVal Value As Integer)
                MultiplicityField = Value
            End Set
        End Property
    <OurCategory("LBL_Renewable")> _
    <OurDisplayName("LBL_HubHeight")> _
    Public Property HubHeightConv() As String
        Get
            Dim sTmp As String = ""
            ' Hub height uses conversion code 12 in both directions; the two wind speeds below
            ' share code 32.
            sTmp = Converter.GetStringByValue(HubHeight, 12, 0, -1)
            Return sTmp
        End Get
        Set(ByVal Value As String)
            HubHeight = Converter.GetValueByString(Value, 12, -1, 0)
        End Set
    End Property


    <Browsable(False)> Public Property SweptArea() As Double
        Get
            Return SweptAreaField
        End Get
        Set(ByVal Value As Double)
            SweptAreaField = Value
        End Set
    End Property
        <OurCategory("LBL_Renewable")> _
     <OurDisplayName("LBL_SweptArea")> _
    Public Property SweptAreaConv() As String
        Get
            Dim sTmp As String = ""
            sTmp = Converter.GetStringByValue(SweptArea, 81, 0, -1)
            Return sTmp
        End Get
        Set(ByVal Value As String)
            SweptArea = Converter.GetValueByString(Value, 81, -1, 0)
        End Set
    End Property


    <Browsable(False)> Public Property MinWindSpeed() As Double
        Get
            Return MinWindSpeedField
        End Get
        Set(ByVal Value As Double)
            MinWindSpeedField = Value
        End Set
    End Property
    <OurDisplayName("LBL_MinWindSpeed")> _
    <OurCategory("LBL_Renewable")> _
    Public Property MinWindSpeedConv() As String
        Get
            Dim sTmp As String = ""
            sTmp = Converter.GetStringByValue(MinWindSpeed, 32, 0, -1)
            Return sTmp
        End Get
        Set(ByVal Value As String)
            MinWindSpeed = Converter.GetValueByString(Value, 32, -1, 0)
        End Set
    End Property


    <Browsable(False)> Public Property CutoffWindSpeed() As Double
        Get
            Return CutoffWindSpeedField
        End Get
        Set(ByVal Value As Double)
            CutoffWindSpeedField = Value
        End Set
    End Property
        <OurCategory("LBL_Renewable")> _
         <OurDisplayName("LBL_CutOffWindSpeedMS")> _
    Public Property CutoffWindSpeedConv() As String
        Get
            Dim sTmp As String = ""
            sTmp = Converter.GetStringByValue(CutoffWindSpeed, 32, 0, -1)
            Return sTmp
        End Get
        Set(ByVal Value As String)
            CutoffWindSpeed = Converter.GetValueByString(Value, 32, -1, 0)
        End Set
    End Property

    <OurDisplayName("LBL_EfficiencyProfile")> _
    <OurCategory("LBL_Renewable")> _
   <Editor(GetType(TPDx.TurbineEditor), GetType(Drawing.Design.UITypeEditor))> _
    Public ReadOnly Property Profiles() As TurbineProfileObject
        Get
            ' A new wrapper is built on every read around the live EfficiencyProfile list, so no
            ' copy is made and nothing has to be written back after editing.
            Return New TurbineProfileObject(EfficiencyProfile)
        End Get
    End Property

    <OurDisplayName("LBL_EfficiencyProfile")> _
    <Editor(GetType(TPDx.TurbineEditor), GetType(Drawing.Design.UITypeEditor))> _
    <OurCategory("LBL_Renewable")> _
    <Browsable(False)> Public Property EfficiencyProfile() As Generic.List(Of TurbinePoint)
        Get
            ' Assigning EfficiencyProfile replaces the list reference, and wrappers handed out
            ' earlier keep pointing at the old list.
            Return ProfileField
        End Get
        Set(ByVal Value As Generic.List(Of TurbinePoint))
            ProfileField = Value
        End Set
    End Property

    #End Region

    #Region "Functions"
    'Returns a copy of the input class. The FuelSources passed in are mapped to translations created in the clone
    Public Overrides Function Clone(ByVal srcs As Generic.Dictionary(Of FuelSource, FuelSource)) As Renewable
        ' The constructor's eight default points are cleared first. The source points are then
        ' copied into new TurbinePoint objects, so edits to the clone's profile never reach the
        ' source. If the fuel source is Nothing or is missing from srcs, the clone gets Nothing.
        Dim Result As New Turbine

        Result.Name = Name
        Result.GUID = GUID

        Result.HubHeight = HubHeight
        Result.SweptArea = SweptArea
        Result.MinWindSpeed = MinWindSpeed
        Result.CutoffWindSpeed = CutoffWindSpeed

        Result.Multiplicity = Multiplicity
        Dim newSRC As FuelSource = Nothing 'Handle null fuel source
        If Me.FuelSource IsNot Nothing AndAlso srcs.ContainsKey(Me.FuelSource) Then newSRC = srcs.Item(Me.FuelSource)

        Result.FuelSource = newSRC

        Result.EfficiencyProfile.Clear()
        For Each P As TurbinePoint In ProfileField
            Dim newP As New TurbinePoint
            newP.X = P.X
            newP.Y = P.Y
            Result.EfficiencyProfile.Add(newP)
        Next


        Return Result
    End Function
	Public Overrides Function Export(plnt As TPD.PlantRoom, offset As Point) As PlantComponent
		Dim Turb As WindTurbine = plnt.AddWindTurbine
		' Unlike the solar panel, the turbine is placed at offset.
		Turb.SetPosition(offset.X, offset.Y)

		Turb.CutOffSpeed = CutoffWindSpeed
		Turb.HubHeight = HubHeight
		Turb.MinSpeed = MinWindSpeed
		Turb.Area = SweptArea
		Turb.Multiplicity = Multiplicity
		Turb.Name = Name
		Turb.Description = Description
		' The fuel source is bound in slot 1 only when one is set, using that source's own
		' TPDObject, so this relies on that object already existing.
		If (Me.FuelSource IsNot Nothing) Then
			Turb.SetFuelSource(1, FuelSource.TPDObject)
		End If
		GUID = Turb.GUID
		TPDObject = Turb

		' The base efficiency is 0 with earlier modifiers removed. The profile is added to it as
		' an additive table keyed on the 10 m wind speed.
		Turb.Efficiency.Value = 0 : Turb.Efficiency.ClearModifiers()
		Dim Tbl As ProfileDataModifierTable = Turb.Efficiency.AddModifierTable()
		Tbl.Multiplier = tpdProfileDataModifierMultiplier.tpdProfileDataModifierAdditive
		Tbl.SetVariable(1, tpdProfileDataVariableType.tpdProfileVariableTenMMWindSpeed)
		' Clearing the table first leaves only the profile's pairs, added in list order. An empty
		' profile leaves an empty table on a base of 0.
		Tbl.Clear()
		For Each P As TurbinePoint In EfficiencyProfile
			Tbl.AddPoint(P.X, P.Y)
		Next

		Return Turb
	End Function
    Public Overrides Function RetrieveResults(doc As TPDDoc) As ResultContainer
        ' Uses the same lookup as the solar panel: plant room 1 only, components whose cast throws
        ' are skipped, and the earlier TPDObject is kept when no GUID matches.
        Dim ec As EnergyCentre = doc.EnergyCentre, pr As TPD.PlantRoom = ec.GetPlantRoom(1), TB As WindTurbine = Nothing
        For k = 1 To pr.GetComponentCount
            Dim xPC As PlantComponent = pr.GetComponent(k)
            Dim g As String = ""
            Try
                Dim xTB As WindTurbine = xPC
                g = xTB.GUID
            Catch ex As Exception

            End Try
            If g = GUID Then TPDObject = xPC : Exit For
        Next

        TB = TPDObject
        ' Reads with argument 2 instead of the solar panel's 4, and tags the results
        ' TurbineGenerated with the turbine's fuel source, which may be Nothing.
        Dim data As System.Array = TB.GetResultsData(tpdResultsPeriod.tpdResultsPeriodYear, tpdCombinerType.CombinerNoSum, 2, 1, 8760)
        Return New ResultContainer(Me, ResultCategoryType.TurbineGenerated, FuelSource, data)
    End Function
    ''' <summary>
    ''' Writes the field directly; Serialise passes this method to SerialiseIndex as the setter for
    ''' the fuel source.
    ''' </summary>
    Public Sub SetFuelSource(ByVal y As FuelSource)
        FuelSourceField = y
    End Sub
    #End Region

    ''' <summary>
    ''' Requires TheProject and its plant room, because the fuel source is written against
    ''' TheProject.Plantroom.FuelSources rather than as an object. The profile is written as a
    ''' TurbinePoint list.
    ''' </summary>
    Public Overrides Sub Serialise(node As XmlWrapper)
        MyBase.Serialise(node)
        node.Serialise("HubHeight", HubHeightField)
        node.Serialise("SweptArea", SweptAreaField)
        node.Serialise("MinWindSpeed", MinWindSpeedField)
        node.Serialise("CutoffWindSpeed", CutoffWindSpeedField)
        node.Serialise(Of TurbinePoint)("Profile", ProfileField)
        node.SerialiseIndex(Of FuelSource)("FuelSource", TheProject.Plantroom.FuelSources, FuelSourceField, AddressOf SetFuelSource)
        node.Serialise("Multiplicity", MultiplicityField)
    End Sub
End Class


''' <summary>
''' This is the modal editor named on Profiles. EditValue reads value.profiles late-bound, so the
''' value must expose that member, as TurbineProfileObject does. The form is disposed after the
''' dialog closes, and the same value is returned because the edits happen inside the shared list.
''' If no editor service is available, no form is shown.
''' </summary>
Public Class TurbineEditor
    Inherits UITypeEditor
    Public Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
        Return UITypeEditorEditStyle.Modal
    End Function
    Public Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object) As Object
        Dim svc As IWindowsFormsEditorService = CType(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)
        If Not svc Is Nothing Then
            Using F As New frmTurbineEditor(value.profiles)
                svc.ShowDialog(F)
            End Using
        End If
        Return value
    End Function
End Class
