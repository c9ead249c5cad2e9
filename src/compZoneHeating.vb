' Models a zone heating component that stores its heating type as an integer code, shows it as a
' localized label, and writes itself to a TPD system zone as a radiator object. Setting the type
' re-runs Init, which links direct electric heating to a shared electrical group in the project
' plantroom, creating that group if none exists. Init also drops electrical groups from radiator
' and beam types. Export chooses the TPD group setter from the type code and copies either a sized
' or a notional duty. The file also holds ProfilePoint, an x/y pair serialised as "x" and "y", and
' subclasses that relabel and format those axes for efficiency, COP, PV and turbine curves.
Imports TPD.TPDUtilities

Public Class compZoneHeating
    Inherits compZoneObj

    ''' <summary>
    ''' Type code: 0 radiator, 1 direct electric, 2 beam heating, 3 furnace. This integer is what
    ''' gets serialised; the Type property only converts it to and from localized labels.
    ''' </summary>
    Dim TypeField As Integer = 0

    Sub New()
        ' TypeField starts at 0, so Init takes the radiator branch and can only clear an
        ' electrical group.
        Init()
    End Sub

    Sub New(ByVal sys As HVACBase)
        ParentObject = sys
        Init()
    End Sub

    ''' <summary>
    ''' Builds a radiator from a heating coil. Type is set before Group is copied, so the Init run
    ''' by the Type setter never sees the coil's heating group, and that group is kept whatever its
    ''' type.
    ''' </summary>
    Sub New(ByVal hc As compHeatCoil)
        Init()
        Dim rm As System.Resources.ResourceManager = My.Resources.ResourceManager
        Type = rm.GetString("LBL_Radiator")
        ParentObject = hc.ParentObject
        Group = hc.HeatingGroup
        DesignCondition = hc.DesignCondition
        Duty = hc.Duty
        GroupType = hc.GroupType
        Name = hc.Name
    End Sub

    Protected Overloads Overrides Sub Init()
        Dim rm As System.Resources.ResourceManager = My.Resources.ResourceManager
        ' Matching is on the localized label returned by Type, so both sides come from the same
        ' resource culture. A furnace matches no case and leaves Group untouched.
        Select Case Type
            Case rm.GetString("LBL_DirectElectric")
                Dim el As ElecGroup = Nothing
                ' Takes the first plantroom electrical group with the direct electric name. A new
                ' group is added only when none matches, so repeated Init calls reuse one group
                ' instead of adding duplicates.
                For Each grp As ElecGroup In TheProject.Plantroom.ElectricGroups
                    If grp.Name = rm.GetString("LBL_ElectricalGroupDirectElectric") Then
                        el = grp : Exit For
                    End If
                Next
                If el Is Nothing Then
                    el = New ElecGroup
                    el.Name = rm.GetString("LBL_ElectricalGroupDirectElectric")
                    TheProject.Plantroom.ElectricGroups.Add(el)
                End If
                Group = el
            Case rm.GetString("LBL_Radiator"), rm.GetString("LBL_BeamHeating")
                ' Radiator and beam heating keep a non-electrical group, but an electrical one is
                ' removed.
                If Not Group Is Nothing Then
                    If Group.Type = tpdxEnums.GroupType.Electrical Then Group = Nothing
                End If
        End Select
    End Sub

    Public Overrides Sub InitSpecial(ByVal type As tpdxEnums.InitType)
        ' Only the Notional init type changes anything; any other init type leaves the component
        ' as it is.
        Select Case type
            Case tpdxEnums.InitType.Notional
                Duty = -1
        End Select
    End Sub

    <System.ComponentModel.Editor(GetType(ZoneHeatingTypeCombo), GetType(System.Drawing.Design.UITypeEditor))> <OurDisplayName("LBL_Type")> _
    Public Overloads Property Type() As String
        Get
            Dim rm As System.Resources.ResourceManager = My.Resources.ResourceManager
            Dim tempStr As String = ""
            ' A code outside 0 to 3 yields an empty string.
            Select Case TypeField
                Case 0
                    tempStr = rm.GetString("LBL_Radiator")
                Case 1
                    tempStr = rm.GetString("LBL_DirectElectric")
                Case 2
                    tempStr = rm.GetString("LBL_BeamHeating")
                Case 3
                    tempStr = rm.GetString("LBL_Furnace")
            End Select
            Return tempStr
        End Get
        Set(ByVal value As String)
            Dim rm As System.Resources.ResourceManager = My.Resources.ResourceManager
            ' A label that matches none of the four leaves TypeField unchanged, but Init still
            ' runs on the current type.
            Select Case value
                Case rm.GetString("LBL_Radiator")
                    TypeField = 0
                Case rm.GetString("LBL_DirectElectric")
                    TypeField = 1
                Case rm.GetString("LBL_BeamHeating")
                    TypeField = 2
                Case rm.GetString("LBL_Furnace")
                    TypeField = 3
            End Select
            Init()
        End Set
    End Property

    <ComponentModel.Browsable(False)> _
    Public Overrides ReadOnly Property ComponentType() As tpdxEnums.ComponentType
        Get
            Dim tempType As tpdxEnums.ComponentType
            ' Only code 1 reports DirectElectric; beam heating and furnace report Radiator, like
            ' code 0. Any other code returns the enum's default value.
            Select Case TypeField
                Case 1 : tempType = tpdxEnums.ComponentType.DirectElectric
                Case 0 : tempType = tpdxEnums.ComponentType.Radiator
                Case 2 : tempType = tpdxEnums.ComponentType.Radiator
                Case 3 : tempType = tpdxEnums.ComponentType.Radiator
            End Select
            Return tempType
        End Get
    End Property

    Public Overrides Function Clone(ByVal sys As HVACBase, ByVal srcs As Generic.Dictionary(Of FuelSource, FuelSource), ByVal dcs As Generic.Dictionary(Of DesignCondition, DesignCondition), _
                                    ByVal grps As Generic.Dictionary(Of BaseGroup, BaseGroup)) As compBase
        ' The clone keeps the source GUID until its own Export replaces it with the TPD radiator's
        ' GUID. Setting Type runs Init, which may find or create the direct electric group before
        ' Group is overwritten below.
        Dim newcomp As New compZoneHeating
        newcomp.GroupType = GroupType
        newcomp.Duty = Duty
        newcomp.SizeFraction = SizeFraction
        newcomp.GUID = GUID
        newcomp.Name = Name
        newcomp.ParentObject = sys
        newcomp.Type = Type
        ' The dictionaries map source objects to their copies. A design condition or group missing
        ' from its map makes the indexer throw KeyNotFoundException, and a null map leaves the
        ' property at its default.
        If Not DesignCondition Is Nothing And Not dcs Is Nothing Then newcomp.DesignCondition = dcs(DesignCondition)
        If Not Group Is Nothing And Not grps Is Nothing Then newcomp.Group = grps(Group)
        Return newcomp
    End Function

    Public Overrides Property Group() As TPDx.BaseGroup
        Get
            Return MyBase.Group
        End Get
        Set(ByVal value As TPDx.BaseGroup)
            MyBase.Group = value
        End Set
    End Property

#Region "TPD Related"
    ''' <summary>
    ''' When bAdd is True, obj must be a TPD.SystemZone and a new radiator is added to it; otherwise
    ''' obj must be the existing TPD.Radiator to update. Any code without a case below leaves
    ''' tpdComponent as Nothing, and that is returned.
    ''' </summary>
    Public Overrides Function Export(ByVal obj As Object, ByVal bAdd As Boolean) As Object
        Dim tpdComponent As TPD.ZoneComponent = Nothing
        Dim rm As System.Resources.ResourceManager = My.Resources.ResourceManager
        Select Case TypeField
            Case 1
                Dim rad As TPD.Radiator
                If bAdd Then
                    Dim zone As TPD.SystemZone = obj
                    rad = zone.AddRadiator
                Else
                    rad = obj
                End If
                ' Duty is compared with the localized "Sized" label. A sized duty takes a size
                ' fraction and an optional design condition; anything else is exported as notional
                ' with DutyValue.
                If Duty = rm.GetString("LBL_Sized") Then
                    rad.Duty.Type = TPD.tpdSizedVariable.tpdSizedVariable_Sized
                    ' Under the UKBRStudio launch client the fraction is forced to 1.0; for
                    ' example, a SizeFraction of 1.2 is exported as 1.0.
                    If LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then
                        rad.Duty.SizeFraction = SizeFraction
                    Else
                        rad.Duty.SizeFraction = 1.0#
                    End If
                    If Not DesignCondition Is Nothing Then rad.Duty.AddDesignCondition(DesignCondition.TPDObject)
                Else
                    rad.Duty.Type = TPD.tpdSizedVariable.tpdSizedVariable_Notional
                    rad.Duty.Value = DutyValue
                End If
                ' Direct electric links its group as the radiator's first electrical group;
                ' heating radiators use SetHeatingGroup and furnaces SetFuelGroup.
                If Not Group Is Nothing Then rad.SetElectricalGroup1(Group.TPDObject)
                ' The component takes the TPD object's GUID and reference, so later calls work
                ' against the exported radiator.
                GUID = rad.GUID
                TPDObject = rad
                tpdComponent = rad
            Case 0
                Dim rad As TPD.Radiator
                If bAdd Then
                    Dim zone As TPD.SystemZone = obj
                    rad = zone.AddRadiator
                Else
                    rad = obj
                End If
                If Duty = rm.GetString("LBL_Sized") Then
                    rad.Duty.Type = TPD.tpdSizedVariable.tpdSizedVariable_Sized
                    If Not DesignCondition Is Nothing Then rad.Duty.AddDesignCondition(DesignCondition.TPDObject)
                    If LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then
                        rad.Duty.SizeFraction = SizeFraction
                    Else
                        rad.Duty.SizeFraction = 1.0#
                    End If
                Else
                    rad.Duty.Type = TPD.tpdSizedVariable.tpdSizedVariable_Notional
                    rad.Duty.Value = DutyValue
                End If
                If Not Group Is Nothing Then rad.SetHeatingGroup(Group.TPDObject)
                GUID = rad.GUID
                TPDObject = rad
                tpdComponent = rad
            Case 3
                Dim rad As TPD.Radiator
                If bAdd Then
                    Dim zone As TPD.SystemZone = obj
                    rad = zone.AddRadiator
                Else
                    rad = obj
                End If
                If Duty = rm.GetString("LBL_Sized") Then
                    rad.Duty.Type = TPD.tpdSizedVariable.tpdSizedVariable_Sized
                    If Not DesignCondition Is Nothing Then rad.Duty.AddDesignCondition(DesignCondition.TPDObject)
                    If LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then
                        rad.Duty.SizeFraction = SizeFraction
                    Else
                        rad.Duty.SizeFraction = 1.0#
                    End If
                Else
                    rad.Duty.Type = TPD.tpdSizedVariable.tpdSizedVariable_Notional
                    rad.Duty.Value = DutyValue
                End If
                If Not Group Is Nothing Then rad.SetFuelGroup(Group.TPDObject)
                GUID = rad.GUID
                TPDObject = rad
                tpdComponent = rad
        End Select
        Return tpdComponent
    End Function
#End Region

    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        MyBase.Serialise(node)
        ' The integer code is written rather than the label, so saved data does not depend on the
        ' interface language.
        node.Serialise("Type", TypeField)
    End Sub
End Class

''' <summary>
''' Plain x/y pair used as a curve point. Subclasses override X and Y to attach display names and
''' categories, and some clamp negative x values.
''' </summary>
Public Class ProfilePoint
    Implements IXmlSerialise
    Dim xField As Double = 0
    Dim yField As Double = 0

    Public Sub New()
        ' Empty constructor!
    End Sub

    Public Sub New(ByVal xVal As Double, ByVal yVal As Double)
        xField = xVal
        yField = yVal
    End Sub

    Public Overridable Property X() As Double
        Get
            Return xField
        End Get
        Set(ByVal value As Double)
            xField = value
        End Set
    End Property

    Public Overridable Property Y() As Double
        Get
            Return yField
        End Get
        Set(ByVal value As Double)
            yField = value
        End Set
    End Property

    ''' <summary>
    ''' Writes the backing fields directly under lowercase keys, so any clamping done by subclass
    ''' setters happens only when values are assigned through the properties.
    ''' </summary>
    Public Overridable Sub Serialise(ByVal node As XmlWrapper) Implements IXmlSerialise.Serialise
        node.Serialise("x", xField)
        node.Serialise("y", yField)
    End Sub
End Class

Public Class EfficiencyPoint
    Inherits ProfilePoint
    Private rm As System.Resources.ResourceManager = My.Resources.ResourceManager

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Assigns through the overridable properties, so any subclass setter logic applies to
    ''' constructor values.
    ''' </summary>
    Public Sub New(ByVal xVal As Double, ByVal yVal As Double)
        Me.X = xVal
        Me.Y = yVal
    End Sub

    <ComponentModel.Category("Values"), OurDisplayName("LBL_PartLoad")> _
    Public Overrides Property X() As Double
        Get
            Return MyBase.X
        End Get
        Set(ByVal value As Double)
            MyBase.X = value
        End Set
    End Property

    <ComponentModel.Category("Values"), OurDisplayName("LBL_Efficiency")> _
    Public Overrides Property Y() As Double
        Get
            Return MyBase.Y
        End Get
        Set(ByVal val As Double)
            MyBase.Y = val
        End Set
    End Property

    Public Overrides Function ToString() As String
        ' Efficiency (Y) is the first format argument and part load (X) the second, matching the
        ' order the resource format expects.
        Return String.Format(rm.GetString("FMT_NumPCAtNumLoad"), Y.ToString, X.ToString)
    End Function
End Class

Public Class COPPoint
    Inherits ProfilePoint
    Private rm As System.Resources.ResourceManager = My.Resources.ResourceManager

    Public Sub New()
    End Sub

    Public Sub New(ByVal xVal As Double, ByVal yVal As Double)
        Me.X = xVal
        Me.Y = yVal
    End Sub

    <ComponentModel.Category("Values"), OurDisplayName("LBL_PartLoad")> _
    Public Overrides Property X() As Double
        Get
            Return MyBase.X
        End Get
        Set(ByVal value As Double)
            ' Negative part load is clamped to zero; for example, -0.2 is stored as 0. The Y
            ' setter does no clamping.
            If value < 0 Then value = 0
            MyBase.X = value
        End Set
    End Property

    <ComponentModel.Category("Values"), OurDisplayName("LBL_COP")> _
    Public Overrides Property Y() As Double
        Get
            Return MyBase.Y
        End Get
        Set(ByVal val As Double)
            MyBase.Y = val
        End Set
    End Property

    Public Overrides Function ToString() As String
        ' COP (Y) comes first and part load (X) second in the format arguments.
        Return String.Format(rm.GetString("FMT_NumCOPAtNumLoad"), Y.ToString, X.ToString)
    End Function
End Class

Public Class PVPoint
    Inherits ProfilePoint
    Private rm As System.Resources.ResourceManager = My.Resources.ResourceManager

    <ComponentModel.Category("Values"), OurDisplayName("LBL_Irradiance")> _
    Public Overrides Property X() As Double
        Get
            Return MyBase.X
        End Get
        Set(ByVal value As Double)
            MyBase.X = value
        End Set
    End Property

    <ComponentModel.Category("Values"), OurDisplayName("LBL_Efficiency")> _
    Public Overrides Property Y() As Double
        Get
            Return MyBase.Y
        End Get
        Set(ByVal val As Double)
            MyBase.Y = val
        End Set
    End Property

    Public Sub New()
        ' A default PV point sits at zero irradiance with an efficiency of 100.
        Me.X = 0 : Me.Y = 100
    End Sub

    Public Sub New(ByVal xVal As Double, ByVal yVal As Double)
        Me.X = xVal
        Me.Y = yVal
    End Sub

    Public Overrides Function ToString() As String
        ' Irradiance text comes from Converter.GetStringByValue rather than X.ToString, while
        ' efficiency uses plain ToString.
        Return String.Format(rm.GetString("FMT_NumPCAtNumIrradiance"), Y.ToString, Converter.GetStringByValue(X, 71, 0, -1))
    End Function
End Class

Public Class TurbinePoint
    Inherits ProfilePoint
    Private rm As System.Resources.ResourceManager = My.Resources.ResourceManager

    <OurDisplayName("LBL_WindSpeedMS"), ComponentModel.Category("Values")> _
    Public Overrides Property X() As Double
        Get
            Return MyBase.X
        End Get
        Set(ByVal value As Double)
            ' Negative wind speed is clamped to zero; for example, -3 becomes 0. Efficiency is
            ' stored as given.
            If value < 0 Then value = 0
            MyBase.X = value
        End Set
    End Property

    <ComponentModel.Category("Values"), OurDisplayName("LBL_Efficiency")> _
    Public Overrides Property Y() As Double
        Get
            Return MyBase.Y
        End Get
        Set(ByVal val As Double)
            MyBase.Y = val
        End Set
    End Property

    Public Sub New()
        ' A default turbine point sits at zero wind speed with an efficiency of 100.
        Me.X = 0 : Me.Y = 100
    End Sub

    Public Sub New(ByVal xVal As Double, ByVal yVal As Double)
        Me.X = xVal
        Me.Y = yVal
    End Sub

    Public Overrides Function ToString() As String
        ' Wind speed is formatted through Converter.GetStringByValue and placed after the
        ' efficiency percentage.
        Return String.Format(rm.GetString("FMT_NumPCAtNum"), Y.ToString, Converter.GetStringByValue(X, 32, 0, -1))
    End Function
End Class
