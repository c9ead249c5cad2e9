' Models a heat exchanger with sensible and latent efficiencies, a latent-exchange flag and a
' temperature setpoint, and moves these values between the property grid, clones, a TPD exchanger
' and XML. The raw values live in private fields. The hidden Double properties and the string Conv
' properties both read and write those same fields, and the Conv properties pass the text through
' Converter for display and entry. Export either adds a new exchanger to a TPD.System or updates
' an existing one, then records that object and its GUID here. Serialise writes the base data
' first and then the five fields.
Imports System.ComponentModel
Public Class compExchanger
    Inherits compBase
    ''' <summary>
    ''' The parameterless constructor leaves the setpoint flag False; use the Boolean overload to
    ''' make a setpoint-controlled exchanger.
    ''' </summary>
    Sub New()
        Init()
    End Sub
    ''' <summary>
    ''' Field initializers run before the constructor body, so rm is ready when the constructors
    ''' call Init.
    ''' </summary>
    Private rm As System.Resources.ResourceManager = My.Resources.ResourceManager

    Private SensibleEfficiencyField As Double = 0.0
    Private LatentEfficiencyField As Double = 0.0
    Private EnthLatentExchangeField As Boolean = False
    Private SetpointField As Double = 0.0
    ''' <summary>
    ''' There is no public setter: only the Boolean constructor and Clone assign it, and Export
    ''' reads it through IsSetpoint to choose the setpoint method.
    ''' </summary>
    Private isSetpointField As Boolean = False

    ''' <summary>
    ''' The name comes from resources, so it follows the UI language; latent efficiency starts at 0.
    ''' </summary>
    Protected Overrides Sub Init()
        Name = rm.GetString("LBL_Exchanger")
        SensibleEfficiency = 0.7
        LatentEfficiency = 0.0
        Setpoint = 14
    End Sub

    Public Sub New(ByVal bIS As Boolean)
        Init()
        isSetpointField = bIS
    End Sub

    ''' <summary>
    ''' Only the Notional type changes anything: it sets the same efficiencies as Init but a
    ''' setpoint of 150 instead of 14. Any other type leaves the values untouched.
    ''' </summary>
    Public Overrides Sub InitSpecial(ByVal type As tpdxEnums.InitType)
        Select Case type
            Case tpdxEnums.InitType.Notional
                SensibleEfficiency = 0.7
                LatentEfficiency = 0.0
                Setpoint = 150
        End Select
    End Sub

    <Browsable(False)>
    Public Overrides ReadOnly Property ComponentType() As tpdxEnums.ComponentType
        Get
            Return tpdxEnums.ComponentType.Exchanger
        End Get
    End Property

    Public ReadOnly Property IsSetpoint() As Boolean
        Get
            Return isSetpointField
        End Get
    End Property
    <Browsable(False)>
    Public Property SensibleEfficiency() As Double
        Get
            Return SensibleEfficiencyField
        End Get
        Set(ByVal value As Double)
            SensibleEfficiencyField = value
        End Set
    End Property
    ''' <summary>
    ''' The setter parses the text as a FACTOR and stores the result directly in the field that
    ''' SensibleEfficiency uses, with no range check, so both views always agree.
    ''' </summary>
    <OurDisplayName("LBL_SensibleEfficiency")>
    Public Property SensibleEfficiencyConv() As String
        Get
            Dim buf As String = ""
            buf = Converter.GetStringByValue(SensibleEfficiencyField, tpdxEnums.ConvType.FACTOR, 0, -1)
            Return buf
        End Get
        Set(ByVal value As String)
            Dim val As Double = Converter.GetValueByString(value, tpdxEnums.ConvType.FACTOR, -1, 0)
            SensibleEfficiencyField = val
        End Set
    End Property
    <Browsable(False)>
    Public Property LatentEfficiency() As Double
        Get
            Return LatentEfficiencyField
        End Get
        Set(ByVal value As Double)
            LatentEfficiencyField = value
        End Set
    End Property
    <OurDisplayName("LBL_LatentEfficiency")>
    Public Property LatentEfficiencyConv() As String
        Get
            Dim buf As String = ""
            buf = Converter.GetStringByValue(LatentEfficiencyField, tpdxEnums.ConvType.FACTOR, 0, -1)
            Return buf
        End Get
        Set(ByVal value As String)
            Dim val As Double = Converter.GetValueByString(value, tpdxEnums.ConvType.FACTOR, -1, 0)
            LatentEfficiencyField = val
        End Set
    End Property
    Public Property EnthLatentExchange() As Boolean
        Get
            Return EnthLatentExchangeField
        End Get
        Set(ByVal value As Boolean)
            EnthLatentExchangeField = value
        End Set
    End Property
    <Browsable(False)>
    Public Property Setpoint() As Double
        Get
            Return SetpointField
        End Get
        Set(ByVal value As Double)
            SetpointField = value
        End Set
    End Property
    ''' <summary>
    ''' The setpoint uses the TEMP conversion rather than FACTOR, so its text follows the
    ''' temperature unit handling in Converter.
    ''' </summary>
    <OurDisplayName("LBL_Setpoint")>
    Public Property SetpointConv() As String
        Get
            Dim buf As String = ""
            buf = Converter.GetStringByValue(SetpointField, tpdxEnums.ConvType.TEMP, 0, -1)
            Return buf
        End Get
        Set(ByVal value As String)
            Dim val As Double = Converter.GetValueByString(value, tpdxEnums.ConvType.TEMP, -1, 0)
            SetpointField = val
        End Set
    End Property

    ''' <summary>
    ''' Starts from the parameterless constructor, which runs Init, then overwrites the values,
    ''' including the private setpoint flag that no public member can set. The GUID is copied
    ''' unchanged. The system and mapping dictionaries are not consulted for this component.
    ''' </summary>
    Public Overrides Function Clone(ByVal sys As HVACBase, ByVal srcs As System.Collections.Generic.Dictionary(Of FuelSource, FuelSource), ByVal dcs As System.Collections.Generic.Dictionary(Of DesignCondition, DesignCondition), ByVal grps As System.Collections.Generic.Dictionary(Of BaseGroup, BaseGroup)) As compBase
        Dim newExchanger As compExchanger = New compExchanger()
        newExchanger.GroupType = Me.GroupType
        newExchanger.GUID = Me.GUID
        newExchanger.LatentEfficiency = Me.LatentEfficiency
        newExchanger.SensibleEfficiency = Me.SensibleEfficiency
        newExchanger.Setpoint = Me.Setpoint
        newExchanger.isSetpointField = Me.isSetpointField
        newExchanger.EnthLatentExchange = Me.EnthLatentExchange

        Return newExchanger
    End Function

    Public Overrides Function Export(ByVal obj As Object, ByVal bAdd As Boolean) As Object
        Dim ex As TPD.Exchanger
        ' bAdd decides what obj is: a TPD.System to add a new exchanger to, or an existing
        ' TPD.Exchanger to update in place. CType throws if obj is the other kind.
        If bAdd Then
            Dim sys As TPD.System = CType(obj, TPD.System)
            ex = sys.AddExchanger()
        Else
            ex = CType(obj, TPD.Exchanger)
        End If


        If EnthLatentExchange Then
            ex.ExchLatType = CType(1, TPD.tpdExchangerLatentType)
        Else
            ex.ExchLatType = CType(0, TPD.tpdExchangerLatentType)
        End If

        ex.LatentEfficiency.Value = LatentEfficiency
        ex.SensibleEfficiency.Value = SensibleEfficiency
        ex.Setpoint.Value = Setpoint
        ' The setpoint value is written in every case above; only a setpoint exchanger also has
        ' its setpoint method changed, otherwise the method stays as the TPD object has it.
        If Me.IsSetpoint Then

            ex.SetpointMethod = CType(1, TPD.tpdSetpointMethod)
            ex.Setpoint.Value = Setpoint
        End If

        ' Ties this instance to the exported object, so its GUID now follows the TPD side.
        Me.GUID = ex.GUID
        Me.TPDObject = ex
        Return ex
    End Function
    ''' <summary>
    ''' The base data goes first; the key strings here name the stored values in the XML.
    ''' </summary>
    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        MyBase.Serialise(node)
        node.Serialise("SensibleEfficiency", SensibleEfficiencyField)
        node.Serialise("LatentEfficiency", LatentEfficiencyField)
        node.Serialise("EnthLatentExchange", EnthLatentExchangeField)
        node.Serialise("Setpoint", SetpointField)
        node.Serialise("isSetpoint", isSetpointField)
    End Sub

End Class
