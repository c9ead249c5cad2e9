' Models a cooling coil in an HVAC system: it holds the coil's bypass factor, duty, temperature
' difference, size fraction and dehumidification dewpoint, plus links to a cooling group,
' refrigerant group and design condition. Each numeric input is stored as a Double behind a hidden
' property and shown in the property grid through a string property that converts with Converter,
' so both properties edit the same field. Clone copies the coil into another system using maps
' from old to new shared objects. Export or ExportDXCoolingCoil writes the coil into a TPD system
' object and records the result, and Serialise writes its fields to an XML node. A DutyField of -1
' marks a sized duty, and that marker decides both the text shown and the duty type written on
' export.
Imports System.ComponentModel
Imports System.Resources
Imports DEV.DB
Imports TPDx.tpdxEnums

Public Class compCoolCoil
    Inherits compBase

    ''' <summary>
    ''' Supplies the localised default name and the sized and value duty labels that the Duty
    ''' property compares against.
    ''' </summary>
    Dim rm As ResourceManager = My.Resources.ResourceManager
    Public Sub New()
        Init()
    End Sub
    ''' <summary>
    ''' Sets ParentObject before Init, so the coil belongs to its system from the start; the
    ''' parameterless constructor leaves ParentObject unset.
    ''' </summary>
    Public Sub New(ByVal sys As HVACBase)
        MyBase.New()
        Me.ParentObject = sys
        Init()
    End Sub
    ''' <summary>
    ''' Both constructors call this to give the coil its localised default name.
    ''' </summary>
    Protected Overrides Sub Init()
        Name = rm.GetString("LBL_CoolingCoil")
    End Sub
    <Browsable(False)> _
    Public Overrides ReadOnly Property ComponentType() As TPDx.tpdxEnums.ComponentType
        Get
            Return ComponentType.CoolCoil
        End Get
    End Property

    Private HasSetpointField As Boolean = False
    <Browsable(False)> _
    Public Property HasSetpoint() As Boolean
        Get
            Return HasSetpointField
        End Get
        Set(ByVal value As Boolean)
            HasSetpointField = value
        End Set
    End Property

    Private HasDehumDewpointField As Boolean = False
    <Browsable(False)> _
    Public Overridable Property HasDehumDewpoint() As Boolean
        Get
            Return HasDehumDewpointField
        End Get
        Set(ByVal value As Boolean)
            HasDehumDewpointField = value
        End Set
    End Property

    Private DeltaTField As Double = 8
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
    ''' String form of DeltaT for the property grid: getting converts the stored value with the DT
    ''' conversion type, and setting parses text back into DeltaTField.
    ''' </summary>
    <OurDisplayNameAttribute("LBL_DeltaT")> _
    Public Property DeltaTConv() As String
        Get
            Dim s As String = ""
            s = Converter.GetStringByValue(DeltaTField, tpdxEnums.ConvType.DT)
            Return s
        End Get
        Set(ByVal value As String)
            Dim v As Double = Converter.GetValueByString(value, tpdxEnums.ConvType.DT)
            DeltaTField = v
        End Set
    End Property

    Private bypassFactorField As Double = 0.1
    <Browsable(False)> _
    Public Property BypassFactor() As Double
        Get
            Return bypassFactorField
        End Get
        Set(ByVal value As Double)
            bypassFactorField = value
        End Set
    End Property
    ''' <summary>
    ''' Uses conversion type 201 for both reading and writing the bypass factor.
    ''' </summary>
    <OurDisplayNameAttribute("LBL_BypassFactor")> _
    Public Property BypassFactorConv() As String
        Get
            Dim s As String = ""
            s = Converter.GetStringByValue(bypassFactorField, 201)
            Return s
        End Get
        Set(ByVal value As String)
            Dim v As Double = Converter.GetValueByString(value, 201)
            bypassFactorField = v
        End Set
    End Property


    Private dehumDewpointField As Double = 13.0#
    <Browsable(False)> _
    Public Property DehumDewpoint() As Double
        Get
            Return dehumDewpointField
        End Get
        Set(ByVal value As Double)
            dehumDewpointField = value
        End Set
    End Property
    ''' <summary>
    ''' Same pattern as DeltaTConv, using the TEMP conversion type for the dewpoint.
    ''' </summary>
    <OurDisplayNameAttribute("LBL_DehumDewpoint")> _
    Public Property DehumDewpointConv() As String
        Get
            Dim s As String = ""
            s = Converter.GetStringByValue(dehumDewpointField, tpdxEnums.ConvType.TEMP)
            Return s
        End Get
        Set(ByVal value As String)
            Dim v As Double = Converter.GetValueByString(value, tpdxEnums.ConvType.TEMP)
            dehumDewpointField = v
        End Set
    End Property

    Private DutyField As Double = -1 ' use -1 for tracking whether sized or not
    ''' <summary>
    ''' Shows the localised sized label while DutyField is -1 and the converted power otherwise. For
    ''' example, -1 displays the sized label, while a stored 5000 displays as a power string.
    ''' </summary>
    <OurDisplayNameAttribute("LBL_Duty"), _
        EditorAttribute(GetType(SizedCombo), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property Duty() As String
        Get
            Dim s As String = ""
            If DutyField = -1 Then
                s = rm.GetString("LBL_Sized")
            Else
                s = Converter.GetStringByValue(DutyField, tpdxEnums.ConvType.POWER)
            End If
            Return s
        End Get
        Set(ByVal value As String)
            ' The outcome depends on LaunchClient. Systems and NPOStudio accept the sized label
            ' (-1), the value label (a fixed 5000 stored without conversion) or a power string
            ' parsed by Converter. UKBRStudio forces any input back to sized, and any other client
            ' leaves DutyField unchanged.
            Select Case LaunchClient
                Case LaunchClientType.Systems, LaunchClientType.NPOStudio
                    If value = rm.GetString("LBL_Sized") Then
                        DutyField = -1
                    ElseIf value = rm.GetString("LBL_Value") Then
                        DutyField = 5000
                    Else
                        DutyField = Converter.GetValueByString(value, tpdxEnums.ConvType.POWER)
                    End If
                Case LaunchClientType.UKBRStudio
                    DutyField = -1
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Numeric duty for calculations, giving 0 instead of the -1 marker while the duty is sized.
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property DutyValue() As Double
        Get
            If DutyField = -1 Then
                Return 0
            End If
            Return DutyField
        End Get
    End Property

    Private SizeFractionField As Double = 1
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
    ''' Factor-converted string form of SizeFraction; export writes the fraction only for a sized
    ''' duty outside UKBRStudio.
    ''' </summary>
    <OurDisplayNameAttribute("LBL_SizeFraction")> _
    Public Property SizeFractionEx() As String
        Get
            Return Converter.GetStringByValue(SizeFractionField, tpdxEnums.ConvType.FACTOR)
        End Get
        Set(ByVal value As String)
            SizeFractionField = Converter.GetValueByString(value, tpdxEnums.ConvType.FACTOR)
        End Set
    End Property

    Private CoolGroupField As CoolGroup = Nothing
    <Browsable(False)> _
    Public Property CoolGroup() As CoolGroup
        Get
            Return CoolGroupField
        End Get
        Set(ByVal value As CoolGroup)
            CoolGroupField = value
            ' Under UKBRStudio the parent system's regulation object is kept in step: its cooling
            ' circuit becomes the group's RegsObject, or Nothing when the group is cleared. This
            ' needs ParentObject set and its RegsObject to be a BRUKL_System.
            If LaunchClient = LaunchClientType.UKBRStudio Then
                If value IsNot Nothing Then
                    With CType(ParentObject.RegsObject, BRUKL_System)
                        .BRUKL_CoolCirc = CType(value.RegsObject, BRUKL_CoolCirc)
                    End With
                Else
                    With CType(ParentObject.RegsObject, BRUKL_System)
                        .BRUKL_CoolCirc = Nothing
                    End With
                End If
            End If
        End Set
    End Property

    Private RefGroupField As RefGroup = Nothing
    <Browsable(False)> _
    Public Property RefrigerantGroup() As RefGroup
        Get
            Return RefGroupField
        End Get
        Set(ByVal value As RefGroup)
            RefGroupField = value
        End Set
    End Property

    Private designConditionField As DesignCondition = Nothing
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
    ''' Builds a copy attached to sys. dcs and grps map this coil's design condition and groups to
    ''' their counterparts in the copy. Each reference is looked up only when both it and its map
    ''' are present, and a map lacking the key makes the Dictionary lookup throw.
    ''' </summary>
    Public Overrides Function Clone(ByVal sys As HVACBase, ByVal srcs As Dictionary(Of FuelSource, FuelSource), ByVal dcs As Dictionary(Of DesignCondition, DesignCondition), ByVal grps As Dictionary(Of BaseGroup, BaseGroup)) As compBase

        ' create a new cooling coil class and copy the input data
        Dim coolCoil As New compCoolCoil

        coolCoil.BypassFactor = Me.BypassFactor

        coolCoil.GroupType = Me.GroupType
        ' Duty is copied as its stored value, so the clone keeps the same sized or fixed duty
        ' whatever the LaunchClient.
        coolCoil.DutyField = Me.DutyField
        coolCoil.GUID = Me.GUID
        coolCoil.Name = Me.Name
        coolCoil.HasSetpoint = Me.HasSetpoint
        coolCoil.DeltaT = Me.DeltaT
        coolCoil.SizeFraction = Me.SizeFraction
        ' ParentObject must be set before CoolGroup below, because the CoolGroup setter reads
        ' ParentObject.RegsObject under UKBRStudio.
        coolCoil.ParentObject = sys
        coolCoil.HasDehumDewpoint = Me.HasDehumDewpoint
        coolCoil.DehumDewpoint = Me.DehumDewpoint

        If Me.DesignCondition IsNot Nothing And dcs IsNot Nothing Then
            coolCoil.DesignCondition = dcs(Me.DesignCondition)
        End If

        If Me.CoolGroup IsNot Nothing And grps IsNot Nothing Then
            coolCoil.CoolGroup = CType(grps(Me.CoolGroup), CoolGroup)
        End If
        If Me.RefrigerantGroup IsNot Nothing And grps IsNot Nothing Then
            coolCoil.RefrigerantGroup = CType(grps(Me.RefrigerantGroup), RefGroup)
        End If


        Return coolCoil

    End Function

    ''' <summary>
    ''' When bAdd is true, obj is the TPD system and a new cooling coil is added to it; otherwise
    ''' obj is an existing TPD cooling coil that is written over.
    ''' </summary>
    Public Overrides Function Export(ByVal obj As Object, ByVal bAdd As Boolean) As Object
        Dim add As TPD.CoolingCoil
        Dim sys As TPD.System
        If bAdd Then
            sys = CType(obj, TPD.System)
            add = sys.AddCoolingCoil()
        Else
            add = CType(obj, TPD.CoolingCoil)
            sys = add.GetSystem
        End If
        If Me.CoolGroup IsNot Nothing Then add.SetCoolingGroup(Me.CoolGroup.TPDObject)
        ' Duty returns the sized label exactly when DutyField is -1. In that case the TPD duty is
        ' observed and sized against the design condition; otherwise it is fixed at the stored
        ' value.
        If Duty = rm.GetString("LBL_Sized") Then
            add.Duty.Type = TPD.tpdSizedVariable.TPD_ISOBSERVED
            ' The size fraction is not set under UKBRStudio.
            If LaunchClient <> LaunchClientType.UKBRStudio Then
                add.Duty.SizeFraction = SizeFractionField
            End If
            If Me.DesignCondition IsNot Nothing Then
                add.Duty.AddDesignCondition(Me.DesignCondition.TPDObject)
            End If
        Else
            add.Duty.Type = TPD.tpdSizedVariable.TPD_ISFIXED
            add.Duty.Value = DutyField
        End If
        add.BypassFactor.Value = Me.BypassFactor

        ' Records the exported TPD object and its GUID on this component.
        GUID = add.GUID
        TPDObject = add
        Return add
    End Function
    ''' <summary>
    ''' Same flow as Export but for a TPD DX coil: the refrigerant group takes the place of the
    ''' cooling group, and the duty goes to CoolingDuty.
    ''' </summary>
    Function ExportDXCoolingCoil(ByVal obj As Object, ByVal bAdd As Boolean) As Object
        Dim add As TPD.DXCoil
        Dim sys As TPD.System
        If bAdd Then
            sys = CType(obj, TPD.System)
            add = sys.AddDXCoil()
        Else
            add = CType(obj, TPD.DXCoil)
            sys = add.GetSystem
        End If

        If RefrigerantGroup IsNot Nothing Then add.SetRefrigerantGroup(RefrigerantGroup.TPDObject)

        If Duty = rm.GetString("LBL_Sized") Then
            add.CoolingDuty.Type = TPD.tpdSizedVariable.TPD_ISOBSERVED
            If LaunchClient <> LaunchClientType.UKBRStudio Then
                add.CoolingDuty.SizeFraction = SizeFractionField
            End If
            If DesignCondition IsNot Nothing Then
                add.CoolingDuty.AddDesignCondition(DesignCondition.TPDObject)
            End If
        Else
            add.CoolingDuty.Type = TPD.tpdSizedVariable.TPD_ISFIXED
            add.CoolingDuty.Value = DutyField
        End If

        ' The DX coil's heating side is always written as a fixed zero duty with a heating
        ' setpoint of -50, not taken from this component.
        add.HeatingDuty.Type = TPD.tpdSizedVariable.TPD_ISFIXED
        add.HeatingDuty.Value = 0
        add.HeatingSetpoint.Value = -50
        add.BypassFactor().Value = Me.BypassFactor

        GUID = add.GUID
        TPDObject = add
        Return add
    End Function
    ''' <summary>
    ''' These setters write the backing fields directly and are used as callbacks by Serialise, so
    ''' unlike the CoolGroup property they do not touch the UKBRStudio regulation object.
    ''' </summary>
    Sub SetDesignCondition(ByVal y As DesignCondition)
        designConditionField = y
    End Sub
    Sub SetRefGroup(ByVal y As RefGroup)
        RefGroupField = y
    End Sub
    Sub SetCoolGroup(ByVal y As CoolGroup)
        CoolGroupField = y
    End Sub
    ''' <summary>
    ''' Writes the base fields and then this coil's own. Duty is stored raw, so a -1 keeps the duty
    ''' sized. Each group or design-condition link goes through SerialiseIndex with the matching
    ''' plantroom list and a Set method that assigns the field.
    ''' </summary>
    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        MyBase.Serialise(node)
        node.Serialise("BypassFactor", BypassFactorField)
        node.Serialise("Duty", DutyField)
        node.Serialise("DeltaT", DeltaTField)
        node.Serialise("SizeFraction", SizeFractionField)
        node.Serialise("DehumDewpoint", DehumDewpointField)
        node.SerialiseIndex(Of RefGroup)("RefGroup", TheProject.Plantroom.RefrigerantGroups, RefGroupField, AddressOf Me.SetRefGroup)
        node.SerialiseIndex(Of CoolGroup)("CoolGroup", TheProject.Plantroom.CoolGroups, CoolGroupField, AddressOf Me.SetCoolGroup)
        node.SerialiseIndex(Of DesignCondition)("designCondition", TheProject.Plantroom.DesignConditions, designConditionField, AddressOf Me.SetDesignCondition)
        node.Serialise("HasSetpoint", HasSetpointField)
        node.Serialise("HasDehumDewpoint", HasDehumDewpointField)
    End Sub
End Class
