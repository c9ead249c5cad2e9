Option Explicit On


Imports Karvonite40
Imports System.ComponentModel
Imports TasConv
Imports tpdxGlobals

''' <summary>
''' Heating coil component. It holds duty, air delta T, target temperature, size fraction and links
''' to plant groups, and exports to the engine as either a heating coil or a heating-only DX coil.
''' </summary>
Public Class compHeatCoil
    Inherits compBase

#Region "Variables"

    ''' <summary>
    ''' A duty of -1 means "sized" and is never a real power. Duty shows it as the sized label,
    ''' DutyValue reports it as 0, and both exports switch to a sized duty.
    ''' </summary>
    Protected DutyField As Double = 0
    Private DeltaTField As Double = 8
    Private TargetTempField As Double = 15
    Private HeatingGroupField As HeatGroup = Nothing
    Private RefGroupField As RefGroup = Nothing
    Private FuelGroupField As FuelGroup = Nothing
    Private ElecGroupField As ElecGroup = Nothing
    Private SizeFractionField As Double = 1
    Private designConditionField As DesignCondition = Nothing

    Private HasSetpointField As Boolean = False
    Private HasTargetTempField As Boolean = False
    Dim rm As System.Resources.ResourceManager = Global.TPDx.My.Resources.Resources.ResourceManager

#End Region

#Region "Constructor"

    Public Sub New()
        MyBase.New()
        Init()
    End Sub

    Public Sub New(ByVal sys As HVACBase)
        MyBase.New()
        ParentObject = sys
        Init()
    End Sub

#End Region

    Protected Overrides Sub Init()
        Name = rm.GetString("LBL_HeatingCoil")
        ' New coils start sized.
        DutyField = -1
    End Sub

    Public Overrides Sub InitSpecial(ByVal type As tpdxEnums.InitType)
        Select Case type
            Case tpdxEnums.InitType.Notional
                ' The notional set-up always forces the duty back to sized.
                DutyField = -1
        End Select
    End Sub

    ''' <summary>
    ''' Gets the component type of this heating coil
    ''' </summary>
    <Browsable(False)> _
    Public Overrides ReadOnly Property ComponentType() As tpdxEnums.ComponentType
        Get
            Return tpdxEnums.ComponentType.HeatCoil
        End Get
    End Property

    ''' <summary>
    ''' Is setpoint used by heating coil model?
    ''' </summary>
    <Browsable(False)> _
    Public Overridable Property HasSetpoint() As Boolean
        Get
            Return HasSetpointField
        End Get
        Set(ByVal value As Boolean)
            HasSetpointField = value
        End Set
    End Property

    ''' <summary>
    ''' Is target temp used by heating coil model?
    ''' </summary>
    <Browsable(False)> _
    Public Overridable Property HasTargetTemp() As Boolean
        Get
            Return HasTargetTempField
        End Get
        Set(ByVal value As Boolean)
            HasTargetTempField = value
        End Set
    End Property

    ''' <summary>
    ''' Sets or gets the air delta temp for this group
    ''' </summary>
    ''' <value>The delta temp as a double</value>
    ''' <returns>The air t as a double.</returns>
    ''' <remarks>Units are DegC. delta t is air temp change, not water temp change</remarks>
    <Browsable(False)> _
    Public Property DeltaT() As Double
        Get
            Return DeltaTField
        End Get
        Set(ByVal value As Double)
            DeltaTField = value
        End Set
    End Property

    ''' <summary>
    ''' Sets or gets the delta temp for this group
    ''' </summary>
    ''' <value>The delta temp as a string, using the current converter</value>
    ''' <returns>The delta temp as a string.</returns>
    ''' <remarks>Units are as defined by the current converter.DeltaT() is air temp change, not water temp change</remarks>
    <OurDisplayName("LBL_DeltaT")> _
    Public Property DeltaTConv() As String
        Get
            Dim t As String = ""

            t = Converter.GetStringByValue(DeltaTField, tpdxEnums.ConvType.DT, 0, -1)

            Return t
        End Get
        Set(ByVal value As String)
            Dim t As Double

            t = Converter.GetValueByString(value, tpdxEnums.ConvType.DT, -1, 0)


            DeltaTField = t
        End Set
    End Property

    ''' <summary>
    ''' Sets or gets the target temperature 
    ''' </summary>
    ''' <value>The temperature as a double</value>
    ''' <returns>The target temp as a double.</returns>
    ''' <remarks>Units are DegC</remarks>
    <Browsable(False)> _
   Public Property TargetTemp() As Double
        Get
            Return TargetTempField
        End Get
        Set(ByVal value As Double)
            TargetTempField = value
        End Set
    End Property

    ''' <summary>
    ''' Sets or gets the target temperature for this group
    ''' </summary>
    ''' <value>The temp as a string, using the current converter</value>
    ''' <returns>The target temp as a string.</returns>
    ''' <remarks>Units are as defined by the current converter</remarks>
    <OurDisplayName("LBL_Setpoint")> _
    Public Property TargetTempConv() As String
        Get
            Dim t As String = ""

            t = Converter.GetStringByValue(TargetTempField, tpdxEnums.ConvType.TEMP, 0, -1)

            Return t
        End Get
        Set(ByVal value As String)
            Dim t As Double

            t = Converter.GetValueByString(value, tpdxEnums.ConvType.TEMP, -1, 0)


            TargetTempField = t
        End Set
    End Property

    ''' <summary>
    ''' Set or gets the duty  for this heating coil
    ''' as loss as positive value if exporting to TPD
    ''' </summary>
    ''' <value>The duty  as a string, using the current converter</value>
    ''' <returns>The duty as a string.</returns>
    ''' <remarks>Units are as defined by the current converter.duty</remarks>
    <OurDisplayName("LBL_Duty")> _
    <Editor(GetType(SizedCombo), GetType(System.Drawing.Design.UITypeEditor))> _
   Public Property Duty() As String
        Get
            Dim t As String = ""

            If DutyField = -1 Then
                t = rm.GetString("LBL_Sized")
            Else
                t = Converter.GetStringByValue(DutyField, tpdxEnums.ConvType.POWER, 0, -1)
            End If

            Return t
        End Get
        Set(ByVal value As String)
            ' Under UKBRStudio any entry, including a typed number, leaves the duty sized. The
            ' other clients accept the sized label, the value label or a number in the user's
            ' power units.
            Select Case tpdxGlobals.LaunchClient
                Case tpdxEnums.LaunchClientType.Systems, tpdxEnums.LaunchClientType.NPOStudio
                    If value = rm.GetString("LBL_Sized") Then
                        DutyField = -1
                    ElseIf value = rm.GetString("LBL_Value") Then
                        ' Choosing the value label from the combo starts the coil at a fixed duty
                        ' of 5000 in internal units, which the user can then overwrite.
                        DutyField = 5000
                    Else

                        DutyField = Converter.GetValueByString(value, tpdxEnums.ConvType.POWER, -1, 0)

                    End If

                Case tpdxEnums.LaunchClientType.UKBRStudio
                    DutyField = -1


            End Select
        End Set
    End Property

    ''' <summary>
    ''' Gets duty  for this heating coil as loss as positive value if exporting to TPD
    ''' </summary>
    ''' <returns>the duty as is, or 0 if sized</returns>
    <Browsable(False)> _
   Public ReadOnly Property DutyValue() As Double
        Get

            ' The -1 sentinel becomes 0 here, so callers summing duties count sized coils as zero.
            If DutyField = -1 Then
                Return 0
            Else
                Return DutyField
            End If
        End Get
    End Property

    ''' <summary>
    ''' Get/set the heatgroup for this heating coil
    ''' </summary>
    ''' <value>Heatgroup.</value>
    ''' <returns>Heatgroup.</returns>
    <Browsable(False)> _
   Public Property HeatingGroup() As HeatGroup
        Get
            Return HeatingGroupField
        End Get
        Set(ByVal value As HeatGroup)
            HeatingGroupField = value
            ' Under UKBRStudio the group is also mirrored onto the parent system's BRUKL object.
            ' ParentObject and its RegsObject must already be set, and assigning Nothing clears
            ' the link there too.
            If tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
                If value IsNot Nothing Then
                    CType(ParentObject.RegsObject, BRUKL_System).BRUKL_HeatCirc = CType(value.RegsObject, BRUKL_HeatCirc)
                Else
                    CType(ParentObject.RegsObject, BRUKL_System).BRUKL_HeatCirc = Nothing
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Get/set the refgroup for this heating coil
    ''' </summary>
    ''' <value>refgroup.</value>
    ''' <returns>RefGroup.</returns>
    <Browsable(False)> _
      Public Property RefrigerantGroup() As RefGroup
        Get
            Return RefGroupField
        End Get
        Set(ByVal value As RefGroup)
            RefGroupField = value
        End Set
    End Property

    ''' <summary>
    ''' Get/set the fuelgroup for this heating coil
    ''' </summary>
    ''' <value>fuelgroup.</value>
    ''' <returns>fuelgroup.</returns>
    <Browsable(False)> _
      Public Property FuelGroup() As FuelGroup
        Get
            Return FuelGroupField
        End Get
        Set(ByVal value As FuelGroup)
            FuelGroupField = value
        End Set
    End Property

    ''' <summary>
    ''' Get/set the elecgroup for this heating coil
    ''' </summary>
    ''' <value>ElecGroup.</value>
    ''' <returns>ElecGroup.</returns>
    <Browsable(False)> _
      Public Property ElecGroup() As ElecGroup
        Get
            Return ElecGroupField
        End Get
        Set(ByVal value As ElecGroup)
            ElecGroupField = value
        End Set
    End Property

    ''' <summary>
    ''' Get/set the Sizefraction for this heating coil
    ''' </summary>
    ''' <value>Sizefraction as a double.</value>
    ''' <returns>Sizefraction as a double.</returns>
    <Browsable(False)> _
   Public Property SizeFraction() As Double
        Get
            Return SizeFractionField
        End Get
        Set(ByVal value As Double)
            SizeFractionField = value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets SizeFraction for this
    ''' </summary>
    ''' <value>SizeFraction, using the current converter</value>
    ''' <returns>SizeFraction as a percentage</returns>
    ''' <remarks>Units are as defined by the current converter</remarks>
    <OurDisplayName("LBL_SizeFraction")> _
    Public Property SizeFractionEx() As String
        Get
            Return Converter.GetStringByValue(SizeFractionField, tpdxEnums.ConvType.FACTOR, 0, -1)
        End Get
        Set(ByVal value As String)
            SizeFractionField = Converter.GetValueByString(value, tpdxEnums.ConvType.FACTOR, -1, 0)
        End Set
    End Property
    ''' <summary>
    ''' Gets or Sets the design condition for this heatcoil
    ''' </summary>
    ''' <value>Design condition as a DesignCondition object</value>
    ''' <returns>The designcondition as a DesignCondition object </returns>
    ''' <remarks>Intended for use ONLY by developer</remarks>
    <Browsable(False)> _
   Public Property DesignCondition() As DesignCondition
        Get
            Return designConditionField
        End Get
        Set(ByVal value As DesignCondition)
            designConditionField = value
        End Set
    End Property

    ''' <summary>
    ''' clone this object
    ''' </summary>
    ''' <returns>an exact copy of this object. dont try to run on an a component that has not yet been added to a compcat</returns>
    Public Overrides Function Clone(ByVal sys As HVACBase, ByVal srcs As Dictionary(Of FuelSource, FuelSource), ByVal dcs As Dictionary(Of DesignCondition, DesignCondition), ByVal circs As Dictionary(Of BaseGroup, BaseGroup)) As compBase

        Dim y As New compHeatCoil

        y.GroupType = Me.GroupType
        y.DutyField = Me.DutyField
        ' The clone keeps the same GUID until its own export overwrites it.
        y.GUID = Me.GUID
        y.Name = Me.Name
        y.HasSetpoint = Me.HasSetpoint
        y.HasTargetTemp = Me.HasTargetTemp
        y.DeltaT = Me.DeltaT
        y.TargetTemp = Me.TargetTemp
        y.SizeFraction = Me.SizeFraction
        ' ParentObject must be assigned before HeatingGroup below, because the HeatingGroup setter
        ' reads ParentObject under UKBRStudio.
        y.ParentObject = sys
        ' The dictionaries map originals to their copies. A design condition or group missing from
        ' them raises KeyNotFoundException. When a dictionary is Nothing, the link is left empty.
        If Not Me.DesignCondition Is Nothing And Not dcs Is Nothing Then y.DesignCondition = dcs(Me.DesignCondition)
        If Not HeatingGroup Is Nothing And Not circs Is Nothing Then y.HeatingGroup = CType(circs(HeatingGroup), HeatGroup)
        If Not RefrigerantGroup Is Nothing And Not circs Is Nothing Then y.RefrigerantGroup = CType(circs(RefrigerantGroup), RefGroup)
        If Not FuelGroup Is Nothing And Not circs Is Nothing Then y.FuelGroup = CType(circs(FuelGroup), FuelGroup)
        If Not ElecGroup Is Nothing And Not circs Is Nothing Then y.ElecGroup = CType(circs(ElecGroup), ElecGroup)
        Return y
    End Function

    ''' <summary>
    ''' When bAdd is True a new heating coil is added to the TPD.System passed in. Otherwise obj
    ''' must already be a TPD.HeatingCoil, which is updated in place.
    ''' </summary>
    Public Overrides Function Export(ByVal obj As Object, ByVal bAdd As Boolean) As Object
        Dim y As TPD.HeatingCoil
        If bAdd Then
            y = CType(obj, TPD.System).AddHeatingCoil()
        Else
            y = CType(obj, TPD.HeatingCoil)
        End If
        ' The setpoint is written only when the model uses a target temperature. Otherwise the
        ' engine's own setpoint is left as it is.
        If Me.HasTargetTemp Then y.Setpoint.Value = TargetTemp
        If Not Me.ElecGroup Is Nothing Then y.SetElectricalGroup1(ElecGroup.TPDObject)
        If Not Me.FuelGroup Is Nothing Then y.SetFuelGroup(FuelGroup.TPDObject)
        If Not HeatingGroup Is Nothing Then y.SetHeatingGroup(HeatingGroup.TPDObject)
        ' This compares with the display string, which equals the sized label only when DutyField
        ' is -1.
        If Me.Duty = rm.GetString("LBL_Sized") Then
            y.Duty.Type = TPD.tpdSizedVariable.tpStr_Sized
            ' UKBRStudio exports leave the engine's size fraction untouched.
            If tpdxGlobals.LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then y.Duty.SizeFraction = Me.SizeFractionField
            If Not Me.DesignCondition Is Nothing Then y.Duty.AddDesignCondition(DesignCondition.TPDObject)
        Else
            y.Duty.Type = TPD.tpdSizedVariable.tpStr_Fixed
            ' A fixed duty is exported as the raw internal value, not the converted display
            ' string.
            y.Duty.Value = Me.DutyField
        End If

        ' The engine object's GUID and reference are kept, so later links and re-exports point at
        ' this engine coil.
        Me.GUID = y.GUID
        Me.TPDObject = y
        Return y
    End Function

    ''' <summary>
    ''' Exports the same settings to a DX coil used for heating only. It links the refrigerant group
    ''' instead of the heating, fuel and electrical groups.
    ''' </summary>
    Public Overridable Function ExportDXHeatingCoil(ByVal obj As Object, ByVal bAdd As Boolean) As Object
        Dim y As TPD.DXCoil
        If bAdd Then
            y = CType(obj, TPD.System).AddDXCoil()
        Else
            y = CType(obj, TPD.DXCoil)
        End If
        If Me.HasTargetTemp Then y.HeatingSetpoint.Value = TargetTemp
        If Not Me.RefrigerantGroup Is Nothing Then y.SetRefrigerantGroup(RefrigerantGroup.TPDObject)
        If Me.Duty = rm.GetString("LBL_Sized") Then
            y.HeatingDuty.Type = TPD.tpdSizedVariable.tpStr_Sized
            If tpdxGlobals.LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then y.HeatingDuty.SizeFraction = Me.SizeFractionField
            If Not Me.DesignCondition Is Nothing Then y.HeatingDuty.AddDesignCondition(DesignCondition.TPDObject)
        Else
            y.HeatingDuty.Type = TPD.tpdSizedVariable.tpStr_Fixed
            y.HeatingDuty.Value = Me.DutyField
        End If

        ' The cooling side is pinned to a fixed zero duty so the DX coil does no cooling.
        y.CoolingDuty.Type = TPD.tpdSizedVariable.tpStr_Fixed
        y.CoolingDuty.Value = 0
        y.CoolingSetpoint.Value = 150


        Me.GUID = y.GUID
        Me.TPDObject = y
        Return y
    End Function


    ''' <summary>
    ''' Set the design condition for this heating coil
    ''' </summary>
    ''' <param name="y">design condition.</param>
    Public Sub SetDesignCondition(ByVal y As DesignCondition)
        designConditionField = y
    End Sub

    ''' <summary>
    ''' Set the heatgroup for this heating coil
    ''' </summary>
    ''' <param name="y">Heatgroup.</param>
    ''' <remarks>Intended for use ONLY by developer</remarks>
    Public Sub SetHeatingGroup(ByVal y As HeatGroup)
        ' Assigns the field only. Unlike the HeatingGroup property, it never touches the BRUKL
        ' system object, which is why Serialise uses it as its assign callback.
        HeatingGroupField = y
    End Sub

    ''' <summary>
    ''' Set the refrigerantgroup for this heating coil
    ''' </summary>
    ''' <param name="y">refgroup.</param>
    ''' <remarks>Intended for use ONLY by developer</remarks>
    Public Sub SetRefGroup(ByVal y As RefGroup)
        RefGroupField = y
    End Sub
    ''' <summary>
    ''' Sets the fuelgroup for this heating coil
    ''' </summary>
    ''' <param name="y">fuelgroup.</param>
    ''' <remarks>Intended for use ONLY by developer</remarks>
    Public Sub SetFuelGroup(ByVal y As FuelGroup)
        FuelGroupField = y
    End Sub

    ''' <summary>
    ''' Sets the elecgroup for this heating coil
    ''' </summary>
    ''' <param name="y">Elecgroup.</param>
    ''' <remarks>Intended for use ONLY by developer</remarks>
    Public Sub SetElecGroup(ByVal y As ElecGroup)
        ElecGroupField = y
    End Sub

    ''' <summary>
    ''' Serialize this object to the file as XML
    ''' </summary>
    ''' <param name="node">The xml node wrapper</param>
    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        MyBase.Serialise(node)
        node.Serialise("Duty", DutyField)
        node.Serialise("DeltaT", DeltaTField)
        node.Serialise("TargetTemp", TargetTempField)
        ' The group is written against the project's plantroom HeatGroups list, and
        ' SetHeatingGroup is passed in to assign the matching group. The plantroom lists must
        ' contain the linked groups.
        node.SerialiseIndex(Of HeatGroup)("HeatingGroup", TheProject.Plantroom.HeatGroups, HeatingGroupField, AddressOf SetHeatingGroup)
        node.SerialiseIndex(Of RefGroup)("RefGroup", TheProject.Plantroom.RefrigerantGroups, RefGroupField, AddressOf SetRefGroup)
        node.SerialiseIndex(Of FuelGroup)("FuelGroup", TheProject.Plantroom.FuelGroups, FuelGroupField, AddressOf SetFuelGroup)
        node.SerialiseIndex(Of ElecGroup)("ElecGroup", TheProject.Plantroom.ElectricGroups, ElecGroupField, AddressOf SetElecGroup)
        node.Serialise("SizeFraction", SizeFractionField)
        node.SerialiseIndex(Of DesignCondition)("designCondition", TheProject.Plantroom.DesignConditions, designConditionField, AddressOf SetDesignCondition)
        node.Serialise("HasSetpoint", HasSetpointField)
        node.Serialise("HasTargetTemp", HasTargetTempField)

    End Sub

End Class
