Imports System.ComponentModel
Imports System.Drawing.Design

''' <summary>
''' Absorption chiller. Its left port (port 1) takes the driving heat, for example from a CHP; its
''' right port (port 2) is on the chilled water loop. The COP curve over part load is edited with
''' frmChillerEditor.
''' </summary>
Public Class compAbsChiller
    Inherits compBase

    ''' <summary>
    ''' Wrapper that lets the property grid show a prompt instead of the point list. It holds the
    ''' chiller's own list, so edits made through it change the chiller directly.
    ''' </summary>
    Public Class AbsChillerProfilesObject
        Public profiles As List(Of COPPoint)
        Private rm As Resources.ResourceManager = My.Resources.ResourceManager
        Public Sub New(ByVal prof As List(Of COPPoint))
            profiles = prof
        End Sub
        Public Overrides Function ToString() As String
            Return rm.GetString("LBL_ClickToEdit")
        End Function
    End Class

    ''' <summary>
    ''' -1 marks a duty sized from the design condition; any other value is a fixed duty.
    ''' </summary>
    Private DutyField As Double = -1
    Private SizeFractionField As Double = 1
    Private ProfileField As New List(Of COPPoint)
    Private DesignConditionField As DesignCondition = Nothing
    Private LeftPortField As compPort = Nothing
    Private RightPortField As compPort = Nothing

    Private rm As Resources.ResourceManager = My.Resources.ResourceManager

    Public Sub New()
        Name = rm.GetString("LBL_AbsorptionChiller")
        ' Default curve: a flat COP of 0.7 from 0 % to 100 % part load.
        ProfileField.Add(New COPPoint(0.0, 0.7))
        ProfileField.Add(New COPPoint(100.0, 0.7))
        Init()
    End Sub

    ''' <summary>
    ''' Creates both ports with this chiller as parent.
    ''' </summary>
    Protected Overrides Sub Init()
        LeftPortField = New compPort(Me)
        LeftPortField.PortNumber = 1
        LeftPortField.PressureDrop = 25
        RightPortField = New compPort(Me)
        RightPortField.PortNumber = 2
        RightPortField.PressureDrop = 25
    End Sub

    <Browsable(False)> _
    Public Overrides ReadOnly Property ComponentType() As tpdxEnums.ComponentType
        Get
            Return tpdxEnums.ComponentType.AbsChiller
        End Get
    End Property

    <Browsable(False)> _
    Public Property DesignCondition() As DesignCondition
        Get
            Return DesignConditionField
        End Get
        Set(ByVal value As DesignCondition)
            DesignConditionField = value
        End Set
    End Property

    ''' <summary>
    ''' Port 1, the driving heat side.
    ''' </summary>
    <OurDisplayName("LBL_LeftPort"), Browsable(False), [ReadOnly](True)> _
    Public Property LeftPort() As compPort
        Get
            Return LeftPortField
        End Get
        Set(ByVal value As compPort)
            LeftPortField = value
        End Set
    End Property

    ''' <summary>
    ''' Port 2, the chilled water side.
    ''' </summary>
    <OurDisplayName("LBL_RightPort"), Browsable(False), [ReadOnly](True)> _
    Public Property RightPort() As compPort
        Get
            Return RightPortField
        End Get
        Set(ByVal value As compPort)
            RightPortField = value
        End Set
    End Property

    <OurDisplayName("LBL_Duty"), Editor(GetType(SizedCombo), GetType(UITypeEditor))> _
    Public Property Duty() As String
        Get
            If DutyField = -1 Then
                Return rm.GetString("LBL_Sized")
            End If
            Return Converter.GetStringByValue(DutyField, tpdxEnums.ConvType.POWER, 0, -1)
        End Get
        Set(ByVal value As String)
            ' Under UKBRStudio the duty is always sized. Launch clients not listed leave it
            ' unchanged.
            Select Case LaunchClient
                Case tpdxEnums.LaunchClientType.Systems, tpdxEnums.LaunchClientType.NPOStudio
                    If value = rm.GetString("LBL_Sized") Then
                        DutyField = -1
                    ElseIf value = rm.GetString("LBL_Value") Then
                        ' Choosing a fixed value without a number starts the duty at 5000.
                        DutyField = 5000
                    Else
                        DutyField = Converter.GetValueByString(value, tpdxEnums.ConvType.POWER, -1, 0)
                    End If
                Case tpdxEnums.LaunchClientType.UKBRStudio
                    DutyField = -1
            End Select
        End Set
    End Property

    <Browsable(False)> _
    Public Property SizeFraction() As Double
        Get
            Return SizeFractionField
        End Get
        Set(ByVal value As Double)
            SizeFractionField = value
        End Set
    End Property

    <OurDisplayName("LBL_SizeFraction")> _
    Public Property SizeFractionConv() As String
        Get
            Return Converter.GetStringByValue(SizeFractionField, tpdxEnums.ConvType.FACTOR, 0, -1)
        End Get
        Set(ByVal value As String)
            SizeFractionField = Converter.GetValueByString(value, tpdxEnums.ConvType.FACTOR, -1, 0)
        End Set
    End Property

    ''' <summary>
    ''' COP over part load; X is the part load in %, Y the COP.
    ''' </summary>
    <Browsable(False)> _
    Public Property EfficiencyProfile() As List(Of COPPoint)
        Get
            Return ProfileField
        End Get
        Set(ByVal value As List(Of COPPoint))
            ProfileField = value
        End Set
    End Property

    ''' <summary>
    ''' A new wrapper on each read, all sharing EfficiencyProfile.
    ''' </summary>
    <OurDisplayName("LBL_EfficiencyProfile"), Editor(GetType(ChillerEditor), GetType(UITypeEditor))> _
    Public ReadOnly Property Profiles() As AbsChillerProfilesObject
        Get
            Return New AbsChillerProfilesObject(EfficiencyProfile)
        End Get
    End Property

    ''' <summary>
    ''' The copy's ports are its own, with the copy as parent. dcs, when given, must hold this
    ''' chiller's design condition.
    ''' </summary>
    Public Overrides Function Clone(ByVal sys As HVACBase, ByVal srcs As Dictionary(Of FuelSource, FuelSource), ByVal dcs As Dictionary(Of DesignCondition, DesignCondition), ByVal grps As Dictionary(Of BaseGroup, BaseGroup)) As compBase
        Dim ch As New compAbsChiller
        ch.Name = Name
        ch.GroupType = GroupType
        ch.DutyField = DutyField
        ch.SizeFraction = SizeFraction
        ch.EfficiencyProfile.Clear()
        For Each pt As COPPoint In EfficiencyProfile
            ch.EfficiencyProfile.Add(New COPPoint(pt.X, pt.Y))
        Next
        ch.LeftPort = LeftPort.Clone
        ch.LeftPort.Parent = ch
        ch.RightPort = RightPort.Clone
        ch.RightPort.Parent = ch
        If DesignCondition IsNot Nothing And dcs IsNot Nothing Then ch.DesignCondition = dcs(DesignCondition)
        Return ch
    End Function

    ''' <summary>
    ''' With bAdd, obj is the plant room and a new absorption chiller is added to it; otherwise obj
    ''' is the chiller exported before, which is updated.
    ''' </summary>
    Public Overrides Function Export(ByVal obj As Object, ByVal bAdd As Boolean) As Object
        Dim ac As TPD.AbsorptionChiller
        If bAdd Then
            Dim pr As TPD.PlantRoom = obj
            ac = pr.AddAbsorptionChiller()
        Else
            ac = obj
        End If
        ac.Name = Name
        ac.DesignPressureDrop1 = LeftPort.PressureDrop
        ac.DesignPressureDrop2 = RightPort.PressureDrop
        If DutyField <> -1 Then
            ac.Duty.Type = TPD.tpdSizedVariable.tpdVarValue
            ac.Duty.Value = DutyField
        Else
            ac.Duty.Type = TPD.tpdSizedVariable.tpdVarSized
            ac.Duty.SizeFraction = SizeFraction
            If DesignCondition IsNot Nothing Then
                ac.Duty.AddDesignCondition(DesignCondition.TPDObject)
            End If
        End If
        ' A base value of 1 times the part-load table gives the profile's Y as the COP.
        ac.Efficiency.Value = 1
        ac.Efficiency.ClearModifiers()
        Dim table As TPD.ProfileDataModifierTable = ac.Efficiency.AddModifierTable()
        table.Multiplier = TPD.tpdProfileDataModifierMultiplier.tpdProfileDataModifierMultiplyInput
        table.SetVariable(1, TPD.tpdProfileDataVariableType.tpdProfilePartLoad)
        table.Clear()
        For Each pt As COPPoint In EfficiencyProfile
            table.AddPoint(pt.X, pt.Y)
        Next
        GUID = ac.GUID
        TPDObject = ac
        Return ac
    End Function

    Public Sub SetDesignCondition(ByVal y As DesignCondition)
        DesignConditionField = y
    End Sub

    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        MyBase.Serialise(node)
        node.Serialise("Duty", DutyField)
        node.Serialise("SizeFraction", SizeFractionField)
        node.Serialise(Of COPPoint)("Profile", ProfileField)
        node.Serialise(Of compPort)("LeftPort", LeftPortField)
        node.Serialise(Of compPort)("RightPort", RightPortField)
        ' The design condition is stored as its position in the plant room's list.
        node.SerialiseIndex(Of DesignCondition)("DesignCondition", TheProject.Plantroom.DesignConditions, DesignConditionField, AddressOf SetDesignCondition)
        ' Ports do not save their parent.
        If node.Type = XmlWrapper.WRType.Read Then
            LeftPortField.Parent = Me
            RightPortField.Parent = Me
        End If
    End Sub

End Class
