
''' <summary>
''' Named grouping of zones, optionally linked to an HVAC system, exposed to COM through the three
''' fixed identifiers and saved with the project through XmlWrapper. Zones hold references to these
''' groups, and Zone.Clone maps them through a dictionary of cloned groups.
''' </summary>
<ComClass(ZoneGroup.ClassId, ZoneGroup.InterfaceId, ZoneGroup.EventsId)> _
Public Class ZoneGroup
    Implements IXmlSerialise

    Public Const ClassId As String = "89eba4c9-aa64-4e28-a1aa-9d38ddc5b273"
    Public Const InterfaceId As String = "f5cf11c3-0102-4b9e-bcab-638b14bfb4ce"
    Public Const EventsId As String = "4ab85090-1b88-4f2e-ac9b-4f715b4c2c9c"

    Private NameField As String = ""
    Private IsSystemField As Boolean = False 'obsolete property used for backward file compatibility
    Private GUIDField As String = ""
    Private sysField As HVACSystem = Nothing

    Private rm As Resources.ResourceManager = My.Resources.ResourceManager

    Public Property Name() As String
        Get
            Return NameField
        End Get
        Set(ByVal value As String)
            NameField = value
        End Set
    End Property

    Public Sub New()
        ' A new group takes its default name from the LBL_NewZoneGroup resource; the other
        ' constructor sets name, flag and GUID directly.
        NameField = rm.GetString("LBL_NewZoneGroup")
    End Sub

    Public Sub New(ByVal nm As String, ByVal isSys As Boolean, ByVal _guid As String)
        NameField = nm
        IsSystemField = isSys
        GUIDField = _guid
    End Sub


    Public Property GUID() As String
        Get
            Return GUIDField
        End Get
        Set(ByVal value As String)
            GUIDField = value
        End Set
    End Property

    Public Property System() As HVACSystem
        Get
            Return sysField
        End Get
        Set(ByVal value As HVACSystem)
            sysField = value
        End Set
    End Property

    Public ReadOnly Property IsSystem() As Boolean
        Get
            'Removed this behaviour because when a system is edited
            'it is removed from the hvacsystems tree and so it also needs to
            'be removed from the zone group - done in the removesystem function
            Return IsSystemField
        End Get
    End Property

    Public Function Clone() As ZoneGroup
        ' Only the name is copied, overwriting the resource default; GUID stays empty, IsSystem
        ' False and System Nothing.
        Dim p As New ZoneGroup
        p.Name = Me.Name
        Return p
    End Function

    Public Sub SetSys(ByVal Y As HVACSystem)
        sysField = Y
    End Sub

    Public Sub Serialise(ByVal node As XmlWrapper) Implements IXmlSerialise.Serialise
        node.Serialise("Name", NameField)
        node.Serialise("IsSystem", IsSystemField)
        node.Serialise("GUID", GUIDField)
        ' The system link is given against TheProject.Systems, with SetSys assigning the field
        ' directly rather than through the System property.
        node.SerialiseIndex(Of HVACSystem)("sys", TheProject.Systems, sysField, AddressOf SetSys)
    End Sub

End Class
