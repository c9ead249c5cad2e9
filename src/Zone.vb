' Models one thermal zone of the project: its name, GUID, floor area, volume and display limits,
' the HVAC system and DHW group serving it, and the zone groups it belongs to. Grid attributes
' hide the raw numbers and show unit-formatted strings instead. Clone copies the zone's own data,
' and the dictionary overload remaps group links to groups that were already cloned. Export writes
' the zone into a TPD system and attaches the zone load found by GUID. Serialise passes the same
' fields through XmlWrapper, with links given against project-wide lists.
Imports TPD
Imports EDSL.Controls


''' <summary>
''' ExpandableObjectConverter lets a zone that appears as another object's property expand into its
''' own browsable fields in the grid.
''' </summary>
<System.ComponentModel.Editor(GetType(EmptyEditor), GetType(System.Drawing.Design.UITypeEditor))> _
<System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
Public Class Zone
    Implements IXmlSerialise

    Private NameField As String = ""
    Private GUIDField As String = ""
    Private SystemField As HVACSystem = Nothing
    Private ZoneGroupsField As New System.Collections.ObjectModel.Collection(Of ZoneGroup)
    Private DHWGroupField As DHWGroup = Nothing
    Private TPDObjectField As Object = Nothing
    Private AreaField As Double = 0.0#
    Private VolumeField As Double = 0.0#

    Private ShowZoneField As Boolean = True
    ''' <summary>
    ''' The defaults give a range of -50 to 150; the class only stores these values and never checks
    ''' that LowerLimit stays below UpperLimit.
    ''' </summary>
    Private UpperLimitField As Double = 150
    Private LowerLimitField As Double = -50

    Private rm As Resources.ResourceManager = My.Resources.ResourceManager

    Public Overrides Function ToString() As String
        Return Name
    End Function

    Public Sub New()
    End Sub

    Public Sub New(ByVal _name As String, ByVal _volume As Double, ByVal _area As Double)
        NameField = _name
        VolumeField = _volume
        AreaField = _area
    End Sub

    <OurDisplayName("LBL_Name")> _
    Public ReadOnly Property Name() As String
        Get
            Return NameField
        End Get
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property Volume() As Double
        Get
            Return VolumeField
        End Get
    End Property

    <OurDisplayName("LBL_Volume")> _
    Public ReadOnly Property VolumeConv() As String
        Get
            ' Formats the stored volume with the tpdM3 unit for display, while the hidden Volume
            ' property is the one calculations use.
            Return Converter.GetStringByValue(VolumeField, TasConv.tpdUnits.tpdM3, 0, -1)
        End Get
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property Area() As Double
        Get
            Return AreaField
        End Get
    End Property

    <OurDisplayName("LBL_FloorArea")> _
    Public ReadOnly Property AreaConv() As String
        Get
            Return Converter.GetStringByValue(AreaField, TasConv.tpdUnits.tpdM2, 0, -1)
        End Get
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property UpperLimit() As Double
        Get
            Return UpperLimitField
        End Get
        Set(ByVal value As Double)
            UpperLimitField = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property LowerLimit() As Double
        Get
            Return LowerLimitField
        End Get
        Set(ByVal value As Double)
            LowerLimitField = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property GUID() As String
        Get
            Return GUIDField
        End Get
        Set(ByVal value As String)
            GUIDField = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property Visible() As Boolean
        Get
            Return ShowZoneField
        End Get
        Set(ByVal value As Boolean)
            ShowZoneField = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property DHWGroup() As DHWGroup
        Get
            Return DHWGroupField
        End Get
        Set(ByVal value As DHWGroup)
            DHWGroupField = value
            ' In the UKBRStudio client, the group is mirrored onto the system's BRUKL_System
            ' regulations object, and BRUKL_DHWCirc is cleared when the group is Nothing. Without
            ' a System nothing is mirrored, which Clone relies on when it resets the group.
            If LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio AndAlso Not System Is Nothing Then
                If Not value Is Nothing Then
                    DirectCast(System.RegsObject, BRUKL_System).BRUKL_DHWCirc = DirectCast(value.RegsObject, BRUKL_DHWCirc)
                Else
                    DirectCast(System.RegsObject, BRUKL_System).BRUKL_DHWCirc = Nothing
                End If
            End If
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property System() As HVACSystem
        Get
            Return SystemField
        End Get
        Set(ByVal value As HVACSystem)
            SystemField = value
        End Set
    End Property


    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property ZoneGroups() As System.Collections.ObjectModel.Collection(Of ZoneGroup)
        Get
            Return ZoneGroupsField
        End Get
    End Property

    Public Sub SetName(ByVal _name As String)
        NameField = _name
    End Sub

    Public Sub SetVolume(ByVal _volume As String)
        VolumeField = _volume
    End Sub

    Public Sub SetArea(ByVal _area As String)
        AreaField = _area
    End Sub

    <System.ComponentModel.Browsable(False)> _
    Public Property TPDObject() As TPD.SystemZone
        Get
            Return CType(TPDObjectField, TPD.SystemZone)
        End Get
        Set(ByVal Value As TPD.SystemZone)
            TPDObjectField = Value
        End Set
    End Property


    Public Function Clone() As Zone

        ' Copies only name, volume, area, GUID, limits and visibility; System, zone groups and
        ' TPDObject stay unset. The DHWGroup setter runs with no System, so no regulations object
        ' is touched.
        Dim p As New Zone(Me.Name, Me.Volume, Me.Area)
        p.GUID = Me.GUID
        p.UpperLimit = Me.UpperLimit
        p.LowerLimit = Me.LowerLimit
        p.DHWGroup = Nothing
        p.ShowZoneField = Me.ShowZoneField
        Return p
    End Function

    ''' <summary>
    ''' grps maps original groups to their copies, and groups does the same for zone groups. A DHW
    ''' group missing from grps becomes Nothing, but every entry in ZoneGroups must be a key in
    ''' groups, or the lookup throws KeyNotFoundException.
    ''' </summary>
    Public Function Clone(ByVal grps As Dictionary(Of BaseGroup, BaseGroup), ByVal groups As Dictionary(Of ZoneGroup, ZoneGroup)) As Zone
        Dim res As Zone = Me.Clone()
        If Not Me.DHWGroup Is Nothing Then
            If grps.ContainsKey(Me.DHWGroup) Then
                res.DHWGroup = grps(Me.DHWGroup)
            Else
                res.DHWGroup = Nothing
            End If
        End If
        res.System = Nothing
        For Each g As ZoneGroup In Me.ZoneGroups
            res.ZoneGroups.Add(groups(g))
        Next
        Return res
    End Function

    ''' <summary>
    ''' With bAdd True, obj must be a TPD.System and a new system zone is added to it; otherwise obj
    ''' is an existing TPD.SystemZone and its system is looked up. System must be set, because its
    ''' ExcludeFromExport flag is read unconditionally.
    ''' </summary>
    Public Function Export(ByVal obj As Object, ByVal bAdd As Boolean) As TPD.SystemZone
        Dim sys As TPD.System
        Dim res As TPD.SystemZone
        If bAdd Then
            sys = CType(obj, TPD.System)
            res = sys.AddSystemZone
        Else
            res = CType(obj, TPD.SystemZone)
            sys = res.GetSystem
        End If
        With res
            .AddZoneLoad(Me.GetZoneLoad(sys.GetPlantRoom.GetEnergyCentre))
            If Not Me.System.ExcludeFromExport Then
                If Not Me.DHWGroup Is Nothing Then
                    .SetDHWGroup(Me.DHWGroup.TPDObject)
                End If
            End If
        End With

        TPDObject = res

        If Not LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
            With res.FlowRate
                res.FlowRate.Type = tpdSizedVariable.tpdSizedFRDim 'Auto
            End With
            With res.FreshAir
                res.FreshAir.Type = tpdSizedVariable.tpdSizedFRDim 'Auto
                res.FreshAir.Method = tpdSizeFlowMethod.tpdFLMinVent
            End With
            res.FlowRate.Method = tpdSizeFlowMethod.tpdFLMatchTDFR
            Dim ec As TPD.EnergyCentre = sys.GetPlantRoom.GetEnergyCentre
            ' A Nothing condition is added first, then each design condition of the energy centre
            ' in its 1-based order.
            res.FlowRate.AddDesignCondition(Nothing)
            For i As Integer = 1 To ec.GetDesignConditionCount
                res.FlowRate.AddDesignCondition(ec.GetDesignCondition(i))
            Next
        End If
        Return res
    End Function

    Public Function GetZoneLoad(ByVal ec As TPD.EnergyCentre) As TPD.ZoneLoad
        Dim res As TPD.ZoneLoad = Nothing
        ' Scans the TSD data sets in 1-based order and returns the first zone load matching this
        ' zone's GUID; with no data or no match the result is Nothing.
        For i As Integer = 1 To ec.GetTSDDataCount
            Dim td As TPD.TSDData = ec.GetTSDData(i)
            Dim zl As TPD.ZoneLoad = td.GetZoneLoadForGuid(Me.GUID)
            If Not zl Is Nothing Then
                res = zl
                Exit For
            End If
        Next
        Return res
    End Function

    Public Function CalcFlowRate(ByVal ach As Double) As Double
        Dim res As Double = 0.0
        ' Volume times ach gives cubic metres per hour, and times 1000 / 3600 turns that into
        ' litres per second. For 100 m3 at 2 ach: 100 × 2 × 1000 / 3600 ≈ 55.6 l/s.
        res = Me.Volume * ach * 1000 / 3600
        Return res
    End Function

    Public Sub SetSystem(ByVal Y As HVACSystem)
        SystemField = Y
    End Sub

    ''' <summary>
    ''' Unlike the DHWGroup setter, this skips the regulations-object mirroring, so Serialise only
    ''' restores the link.
    ''' </summary>
    Public Sub SetDHWGroup(ByVal Y As DHWGroup)
        DHWGroupField = Y
    End Sub

    Public Sub Serialise(ByVal node As XmlWrapper) Implements IXmlSerialise.Serialise
        node.Serialise("Name", NameField)
        node.Serialise("GUID", GUIDField)
        ' SerialiseIndex is given the project-wide list each link belongs to, plus a field setter
        ' for single links; zone groups are filled into the existing collection instead.
        node.SerialiseIndex(Of HVACSystem)("System", TheProject.Systems, SystemField, AddressOf SetSystem)
        node.SerialiseIndex(Of ZoneGroup)("ZoneGroup", TheProject.ZoneGroups, ZoneGroupsField)
        node.SerialiseIndex(Of DHWGroup)("DHWGroup", TheProject.Plantroom.DHWGroups, DHWGroupField, AddressOf SetDHWGroup)
        node.Serialise("Area", AreaField)
        node.Serialise("Volume", VolumeField)
        node.Serialise("ShowZone", ShowZoneField)
        node.Serialise("UpperLimit", UpperLimitField)
        node.Serialise("LowerLimit", LowerLimitField)
    End Sub
End Class
