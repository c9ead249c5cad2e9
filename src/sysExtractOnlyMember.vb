' Holds one zone's part of an extract-only system: an extract fan and zone heating, which
' InitComponents lists in Components. The constructor that takes a parent builds the defaults,
' including a fan sized by air changes per hour. It applies the UKBRStudio presets when the parent
' serves one zone. Serialise stores both components and the zone index, and rebuilds the list on
' read.
Option Strict On
Option Explicit On

Imports EDSL.Controls.PropertyGridEx.Design
Imports System.ComponentModel

Public Class sysExtractOnlyMember
    Inherits HVACSystemMember
    ''' <summary>
    ''' Leaves both component fields Nothing until they are assigned or loaded.
    ''' </summary>
    Public Sub New()
        rm = My.Resources.ResourceManager
    End Sub

    Public Sub New(ByVal parent As sysExtractOnly)
        rm = My.Resources.ResourceManager
        ' The parent must be set before Init, which reads the parent's zone count.
        Me.ParentField = parent
        Init()
    End Sub

    Private Sub Init()
        FanField = New compFan(Me, True, True, True)
        ZoneHeatingField = New compZoneHeating(Me)
        FanField.Name = rm.GetString("LBL_ExtractFan")
        ZoneHeatingField.Name = rm.GetString("LBL_ZoneHeating")
        FanField.FanType = tpdxEnums.FanType.AirChangesPerHour

        InitComponents()
        If (LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio AndAlso Me.Parent.Zones.Count = 1) Then
            InitBRUKL()
        End If
    End Sub

    Public Overrides Sub InitBRUKL()
        Me.HVACType.Type = Global.TPDx.hvacType.Chuwr
        Me.PumpConfigType.Type = enumPumpConfig.VSPMultipleSensorsInSystem
        Me.DemandControlType.Type = TPDx.DemandControlType.None
        Me.CoolingConfigType.Type = hvacTypeCooling.Pacsdt
        Me.DHWConfigType.Type = hvacTypeDHW.DFng
        Me.HeatingConfigType.Type = hvacTypeHeating.BNBNG
        Me.HeatSourceConfigType.Type = hvacHeatSource.LTHWb
        Me.FanType.Type = hvacTypeFan.NBlvousora
    End Sub


    ''' <summary>
    ''' Must be rerun after either field is replaced, because the list holds the component objects
    ''' themselves.
    ''' </summary>
    Public Overrides Sub InitComponents()
        Components.Clear()
        Components.Add(FanField)
        Components.Add(ZoneHeatingField)
        MyBase.InitComponents()
    End Sub
    ''' <summary>
    ''' Empty, so no initialisation type changes this member's components.
    ''' </summary>
    Public Overrides Sub InitSpecial(ByVal type As tpdxEnums.InitType)

    End Sub

    <OurDisplayName("LBL_ZoneHeating"), OurCategory("LBL_Components")> _
    Public Property ZoneHeating() As compZoneHeating
        Get
            Return ZoneHeatingField
        End Get
        Set(ByVal value As compZoneHeating)
            ZoneHeatingField = value
        End Set
    End Property

    <OurDisplayName("LBL_ExtractFan"), OurCategory("LBL_Components")> _
    Public Property ExtractFan() As compFan
        Get
            Return FanField
        End Get
        Set(ByVal value As compFan)
            FanField = value
        End Set
    End Property

    <OurDisplayName("LBL_Zone"), OurCategory("LBL_Components")> _
    Public Overrides Property Zone() As Zone
        Get
            Return ZoneField
        End Get
        Set(ByVal value As Zone)
            ZoneField = value
        End Set
    End Property

    ''' <summary>
    ''' Not stored per member. It reads and writes the parent system's flag, so every member of one
    ''' system shows the same value, and the parent must be a sysExtractOnly.
    ''' </summary>
    <OurCategory("LBL_System"), DisplayName("Part L: Extract Fan is Remote")> _
    Public Property RemoteExtractFan() As Boolean
        Get
            Dim y As sysExtractOnly = CType(Parent, sysExtractOnly)
            Return y.RemoteExtractFan
        End Get
        Set(ByVal value As Boolean)
            Dim y As sysExtractOnly = CType(Parent, sysExtractOnly)
            y.RemoteExtractFan = value
        End Set
    End Property

    Public Sub SetZone(ByVal y As Zone)
        ZoneField = y
    End Sub
    ''' <summary>
    ''' The fan is stored under the key Fan. The zone is saved as its index in the project's zone
    ''' list and restored through SetZone.
    ''' </summary>
    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        MyBase.Serialise(node)

        node.Serialise(Of compFan)("Fan", FanField)
        node.Serialise(Of compZoneHeating)("ZoneHeating", ZoneHeatingField)
        node.SerialiseIndex(Of Zone)("Zone", tpdxGlobals.TheProject.Zones, ZoneField, AddressOf SetZone)

        If node.Type = XmlWrapper.WRType.Read Then
            InitComponents()
        End If
    End Sub

    Private FanField As compFan = Nothing
    Private ZoneHeatingField As compZoneHeating = Nothing
    Private ZoneField As Zone = Nothing
    Private rm As Resources.ResourceManager

End Class
