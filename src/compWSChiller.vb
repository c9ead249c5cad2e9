''' <summary>
''' Holds the design data of a water-source chiller: per-side delta T, pressure drop and capacity,
''' setpoint, motor efficiency, duty, a part-load COP profile, and links to a fuel source and a
''' design condition. The property grid edits most values through string wrappers (Duty,
''' MotorEfficiencyConv, Profiles), which convert through the global converter or hand the profile
''' list to an editor. Clone copies the values and remaps linked objects through dictionaries that
''' map old objects to new ones. Export writes the same values onto a TPD water-source chiller.
''' Serialise reads or writes each field under a fixed key, and stores linked objects as indices
''' into the project's plant room lists. A duty of -1 means "sized" in Duty, Clone, Export and
''' Serialise alike.
''' </summary>
Public Class compWSChiller
    Inherits compBase

    Private SupplyTempResetField As Boolean = False
    Private SetpointField As Double = 10
    ''' <summary>
    ''' -1 marks a sized duty; any other value is a fixed duty in kW, as the converter calls below
    ''' treat it.
    ''' </summary>
    Private DutyField As Double = -1
    Private CapacityLeftField As Double = 0
    Private CapacityRightField As Double = 0
    Private DesignDeltaTLeftField As Double = 6
    Private DesignDeltaTRightField As Double = 6
    Private FuelSourceField As FuelSource
    Private PressureDropLeftField As Double = 25
    Private PressureDropRightField As Double = 25
    ''' <summary>
    ''' Each COPPoint pairs a part-load value (X) with an efficiency value (Y). Export turns these
    ''' pairs into a modifier table keyed on part load.
    ''' </summary>
    Private ProfileField As New List(Of COPPoint)
    Private DesignConditionField As DesignCondition = Nothing
    Private MotorEfficiencyField As Double = 85

    ''' <summary>
    ''' Duty's getter and setter compare against the same localised labels, so the label text itself
    ''' acts as the token for "sized" or "value".
    ''' </summary>
    Private rm As Resources.ResourceManager = My.Resources.ResourceManager

    <System.ComponentModel.Browsable(False)> _
    Public Property DesignCondition() As DesignCondition
        Get
            Return DesignConditionField
        End Get
        Set(ByVal value As DesignCondition)
            DesignConditionField = value
        End Set
    End Property
    Public Sub New()
        MyBase.new()

        Name = rm.GetString("LBL_WaterSourceChiller")

        ' Seeds a flat profile of 2.0 at part loads 0 and 100. Clone clears these two points
        ' before copying the source profile, so a clone does not keep them.
        EfficiencyProfile.Add(New COPPoint(0.0, 2.0))
        EfficiencyProfile.Add(New COPPoint(100.0, 2.0))
        Init()
    End Sub
    Protected Overrides Sub Init()
    End Sub
    Public Overrides Sub InitSpecial(ByVal type As tpdxEnums.InitType)
    End Sub
    <OurDisplayName("LBL_ChillerProfile") _
    , System.ComponentModel.Editor(GetType(ChillerEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public ReadOnly Property Profiles() As WSChillerProfilesObject
        Get
            ' The wrapper holds the same list object as EfficiencyProfile, not a copy, so anything
            ' that edits its profiles edits this chiller's profile. A new wrapper is made on every
            ' read.
            Return New WSChillerProfilesObject(Me.EfficiencyProfile)
        End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public Overrides ReadOnly Property ComponentType() As tpdxEnums.ComponentType
        Get
            Return tpdxEnums.ComponentType.WSChiller
        End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public Property FuelSource() As FuelSource
        Get
            Return FuelSourceField
        End Get
        Set(ByVal value As FuelSource)
            FuelSourceField = value
        End Set
    End Property
    <OurDisplayName("LBL_DesignDeltaTLeftDegC"), System.ComponentModel.Browsable(False)> _
    Public Property DesignDeltaTLeft() As Double
        Get
            Return DesignDeltaTLeftField
        End Get
        Set(ByVal value As Double)
            DesignDeltaTLeftField = value
        End Set
    End Property
    <OurDisplayName("LBL_DesignDeltaTRightDegC"), System.ComponentModel.Browsable(False)> _
    Public Property DesignDeltaTRight() As Double
        Get
            Return DesignDeltaTRightField
        End Get
        Set(ByVal value As Double)
            DesignDeltaTRightField = value
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public Property CapacityLeft() As Double
        Get
            Return CapacityLeftField
        End Get
        Set(ByVal value As Double)
            CapacityLeftField = value
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public Property CapacityRight() As Double
        Get
            Return CapacityRightField
        End Get
        Set(ByVal value As Double)
            CapacityRightField = value
        End Set
    End Property

    <OurDisplayName("LBL_DesignPressureDropLeftKPA"), _
    System.ComponentModel.Browsable(False), _
    System.ComponentModel.ReadOnly(True)> _
    Public Property DesignPressureDropLeft() As Double
        Get
            Return PressureDropLeftField
        End Get
        Set(ByVal value As Double)
            PressureDropLeftField = value
        End Set
    End Property
    <OurDisplayName("LBL_DesignPressureDropRightKPA"), _
     System.ComponentModel.Browsable(False), _
     System.ComponentModel.ReadOnly(True)> _
    Public Property DesignPressureDropRight() As Double
        Get
            Return PressureDropRightField
        End Get
        Set(ByVal value As Double)
            PressureDropRightField = value
        End Set
    End Property
    <OurDisplayName("LBL_SupplyTempReset"), System.ComponentModel.Browsable(False)> _
    Public Property SupplyTempReset() As Boolean
        Get
            Return SupplyTempResetField
        End Get
        Set(ByVal value As Boolean)
            SupplyTempResetField = value
        End Set
    End Property
    <System.ComponentModel.DefaultValue(GetType(Double), "12.0"), System.ComponentModel.Browsable(False)> _
    <OurDisplayName("LBL_SetpointDegC")> _
    Public Property Setpoint() As Double
        Get
            Return SetpointField
        End Get
        Set(ByVal value As Double)
            SetpointField = value
        End Set
    End Property
    <OurDisplayName("LBL_Duty")> _
    <System.ComponentModel.Editor(GetType(SizedCombo), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property Duty() As String
        Get
            Dim tmp As String = ""
            ' A duty of -1 shows the localised Sized label. Any other value is formatted by the
            ' converter as a power.
            If DutyField = -1 Then
                tmp = rm.GetString("LBL_Sized")
            Else
                tmp = tpdxGlobals.Converter.GetStringByValue(DutyField, tpdxEnums.ConvType.POWER, 0, -1) 'kW
            End If
            Return tmp
        End Get
        Set(ByVal value As String)
            ' Systems and NPOStudio accept the Sized label, the Value label or a number string.
            ' UKBRStudio always forces a sized duty. Any other client leaves DutyField unchanged,
            ' because there is no Case Else.
            Select Case tpdxGlobals.LaunchClient
                Case tpdxEnums.LaunchClientType.Systems, tpdxEnums.LaunchClientType.NPOStudio
                    ' Choosing the Value label stores 5000. The getter then shows that number
                    ' instead of Sized, so the user can overwrite it with a real duty.
                    If value = rm.GetString("LBL_Sized") = True Then
                        DutyField = -1
                    ElseIf value = rm.GetString("LBL_Value") = True Then
                        'just set it to some value
                        DutyField = 5000
                    Else
                        ' Any other text is parsed as a power; for example "250" becomes 250 if
                        ' the current unit is kW.
                        DutyField = tpdxGlobals.Converter.GetValueByString(value, tpdxEnums.ConvType.POWER, -1, 0) 'kW
                    End If
                Case tpdxEnums.LaunchClientType.UKBRStudio
                    DutyField = -1
            End Select

        End Set
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public Property EfficiencyProfile() As List(Of COPPoint)
        Get
            Return ProfileField
        End Get
        Set(ByVal value As List(Of COPPoint))
            ProfileField = value
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public Property MotorEfficiency() As Double
        Get
            Return MotorEfficiencyField
        End Get
        Set(ByVal value As Double)
            MotorEfficiencyField = value
        End Set
    End Property
    <OurDisplayName("LBL_MotorEfficiency")> _
    Public Property MotorEfficiencyConv() As String
        Get
            Dim tmp As String = ""
            ' The setter parses with the same conversion type, so a value shown here reads back to
            ' the same stored MotorEfficiency.
            tmp = tpdxGlobals.Converter.GetStringByValue(MotorEfficiencyField, 202, 0, -1)
            Return tmp
        End Get
        Set(ByVal value As String)
            Dim val As Double = tpdxGlobals.Converter.GetValueByString(value, 202, -1, 0)
            MotorEfficiencyField = val
        End Set
    End Property
    Public Overrides Function Clone(ByVal sys As HVACBase, ByVal srcs As System.Collections.Generic.Dictionary(Of FuelSource, FuelSource), ByVal dcs As System.Collections.Generic.Dictionary(Of DesignCondition, DesignCondition), ByVal grps As System.Collections.Generic.Dictionary(Of BaseGroup, BaseGroup)) As compBase
        ' The new chiller's constructor has already seeded the two default profile points, which
        ' is why the profile is cleared before copying.
        Dim obj As New compWSChiller
        obj.Name = Name
        obj.CapacityLeft = CapacityLeft
        obj.CapacityRight = CapacityRight
        obj.DesignDeltaTLeft = DesignDeltaTLeft
        obj.DesignDeltaTRight = DesignDeltaTRight
        ' The field is copied directly rather than through Duty. This way the sized marker and the
        ' exact value pass over unchanged, and no launch-client rule or string conversion applies.
        obj.DutyField = DutyField
        obj.DesignPressureDropLeft = DesignPressureDropLeft
        obj.DesignPressureDropRight = DesignPressureDropRight
        obj.Setpoint = Setpoint
        obj.SupplyTempReset = SupplyTempReset
        obj.MotorEfficiency = MotorEfficiency
        ' srcs must contain this chiller's fuel source as a key. Otherwise the Dictionary indexer
        ' throws KeyNotFoundException.
        If FuelSource IsNot Nothing Then obj.FuelSource = srcs(FuelSource)
        obj.EfficiencyProfile.Clear()

        obj.EfficiencyProfile.Clear()
        ' Each point is rebuilt as a new COPPoint, so the clone's profile shares no point objects
        ' with this one.
        For Each pt In EfficiencyProfile
            obj.EfficiencyProfile.Add(New COPPoint(pt.X, pt.Y))
        Next

        ' The design condition is remapped only when a map is supplied; otherwise the clone has
        ' none.
        If DesignCondition IsNot Nothing And dcs IsNot Nothing Then
            obj.DesignCondition = dcs(DesignCondition)
        End If
        Return obj
    End Function
    ''' <summary>
    ''' With bAdd True, obj must be a TPD.PlantRoom, and a new chiller is added to it. With bAdd
    ''' False, obj must be an existing TPD.WaterSourceChiller, which is overwritten in place.
    ''' </summary>
    Public Overrides Function [Export](ByVal obj As Object, ByVal bAdd As Boolean) As Object
        Dim chil As TPD.WaterSourceChiller
        Dim srcID As Integer

        Dim par As TPD.PlantRoom
        If bAdd Then
            par = obj
            chil = par.AddWaterSourceChiller()
        Else
            chil = obj
            par = chil.GetPlantRoom
        End If
        chil.Name = Name
        ' The Left values go to TPD's index 1 and the Right values to index 2, here and for
        ' pressure drop.
        chil.DesignDeltaT1 = DesignDeltaTLeft
        chil.DesignDeltaT2 = DesignDeltaTRight
        chil.DesignPressureDrop1 = DesignPressureDropLeft
        chil.DesignPressureDrop2 = DesignPressureDropRight
        chil.Setpoint.Value = Setpoint
        chil.MotorEfficiency.Value = MotorEfficiency
        ' A fixed duty sends its value. A sized duty is sized against the design condition, when
        ' one is set.
        If DutyField <> -1 Then
            chil.Duty.Type = TPD.tpdSizedVariable.tpdVarValue
            chil.Duty.Value = DutyField
        Else
            chil.Duty.Type = TPD.tpdSizedVariable.tpdVarSized
            If designCondition IsNot Nothing Then
                chil.Duty.AddDesignCondition(designCondition.TPDObject)
            End If

        End If

        srcID = 1

        ' The base efficiency is set to 1 and earlier modifiers are cleared. The part-load table
        ' built below then shapes efficiency, and re-exporting does not stack a second table.
        chil.Efficiency.Value = 1
        chil.Efficiency.ClearModifiers()
        Dim mod_ As TPD.ProfileDataModifierTable
        mod_ = chil.Efficiency.AddModifierTable()
        mod_.Multiplier = TPD.tpdProfileDataModifierMultiplier.tpdProfileDataModifierMultiplyInput
        mod_.SetVariable(1, TPD.tpdProfileDataVariableType.tpdProfilePartLoad)
        ' The table is emptied before points are added, so it holds exactly one point per profile
        ' entry, in list order.
        mod_.Clear()
        For Each pt In EfficiencyProfile
            mod_.AddPoint(pt.X, pt.Y)
        Next
        If FuelSource IsNot Nothing Then
            chil.SetFuelSource(srcID, FuelSource.TPDObject)
        End If
        ' Keeping the GUID and TPD object lets later code reach the exported chiller, just as this
        ' method reaches the fuel source and design condition through their TPDObject.
        GUID = chil.GUID
        TPDObject = chil
        Return chil
    End Function
    ''' <summary>
    ''' The chiller reports no results: both this method and GetDemand return a new empty
    ''' collection.
    ''' </summary>
    Public Overrides Function GetResults() As Object
        Dim res As New System.Collections.ObjectModel.Collection(Of ResultContainer)
        Return res
    End Function

    Public Function GetDemand() As Object
        Dim res As New System.Collections.ObjectModel.Collection(Of ResultContainer)
        Return res

    End Function
    ''' <summary>
    ''' These setters are handed to SerialiseIndex as delegates, so reading can assign the object
    ''' found at a stored index.
    ''' </summary>
    Public Sub SetDesignCondition(ByVal y As DesignCondition)
        DesignConditionField = y
    End Sub
    Public Sub SetFuelSource(ByVal y As FuelSource)
        FuelSourceField = y
    End Sub
    ''' <summary>
    ''' The same method serves reading and writing, depending on the node. Keys must stay as they
    ''' are for saved data to load.
    ''' </summary>
    Public Overrides Sub Serialise(node As XmlWrapper)
        MyBase.Serialise(node)

        node.Serialise("SupplyTempReset", SupplyTempResetField)
        node.Serialise("Setpoint", SetpointField)
        node.Serialise("Duty", DutyField)
        node.Serialise("CapacityLeft", CapacityLeftField)
        node.Serialise("CapacityRight", CapacityRightField)

        node.Serialise("DesignDeltaTLeft", DesignDeltaTLeftField)
        node.Serialise("DesignDeltaTRight", DesignDeltaTRightField)

        ' Only the fuel source's index in the project's plant room list is stored. When reading,
        ' that list must hold the same items in the same order as when written.
        node.SerialiseIndex(Of FuelSource)("FuelSource", tpdxGlobals.TheProject.Plantroom.FuelSources, FuelSourceField, AddressOf SetFuelSource)

        node.Serialise("PressureDropLeft", PressureDropLeftField)
        node.Serialise("PressureDropRight", PressureDropRightField)

        ' The whole profile list is stored under one key, replacing the constructor's two seed
        ' points when read.
        node.Serialise(Of COPPoint)("Profile", ProfileField)
        node.SerialiseIndex(Of DesignCondition)("DesignCondition", tpdxGlobals.TheProject.Plantroom.DesignConditions, DesignConditionField, AddressOf SetDesignCondition)
        node.Serialise("MotorEfficiency", MotorEfficiencyField)

    End Sub
End Class
''' <summary>
''' Wraps a chiller's profile list so the property grid shows a prompt in the cell and ChillerEditor
''' receives the list to edit.
''' </summary>
Public Class WSChillerProfilesObject
    Public profiles As List(Of COPPoint)

    Dim rm As Resources.ResourceManager = My.Resources.ResourceManager
    Public Sub New(ByVal prof As List(Of COPPoint))
        profiles = prof
    End Sub
    Public Overrides Function ToString() As String
        ' The grid displays this localised prompt instead of the type name.
        Return rm.GetString("LBL_ClickToEdit")
    End Function
End Class
