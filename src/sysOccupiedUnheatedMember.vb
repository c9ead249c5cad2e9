''' <summary>
''' Represents one zone of an occupied-but-unheated system; it holds only the zone reference and
''' owns no components. The constructor that takes a parent leaves Components empty and applies a
''' single BRUKL preset when the parent has one zone. Serialise stores the zone as an entry of the
''' project's zone list.
''' </summary>
Public Class sysOccupiedUnheatedMember
    Inherits HVACSystemMember

    Public Sub New()
    End Sub

    Public Sub New(ByVal parent As sysOccupiedUnheated)
        ' The parent is set first, since Init reads Parent.Zones.
        ParentField = parent
        Init()
    End Sub

    Private Sub Init()
        InitComponents()

        If LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio AndAlso Me.Parent.Zones.Count = 1 Then
            InitBRUKL()
        End If
    End Sub

    Public Overrides Sub InitBRUKL()
        ' Only the HVAC type is preset; the other configuration types keep their current values.
        Me.HVACType.Type = TPDx.hvacType.NHC
    End Sub

    Public Overrides Sub InitComponents()
        ' Empties the list and adds nothing, since this member owns no components.
        Me.Components.Clear()
    End Sub

    Public Overrides Sub InitSpecial(ByVal type As tpdxEnums.InitType)
        Select Case type
        End Select
    End Sub

    <OurCategory("LBL_Components"), OurDisplayName("LBL_Zone")> _
    Public Overrides Property Zone() As Zone
        Get
            Return ZoneField
        End Get
        Set(ByVal value As Zone)
            Me.ZoneField = value
        End Set
    End Property
    Private ZoneField As Zone = Nothing


    ''' <summary>
    ''' Sets the field directly; it serves as the read callback for SerialiseIndex.
    ''' </summary>
    Public Sub SetZone(ByVal y As Zone)
        ZoneField = y
    End Sub

    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        MyBase.Serialise(node)

        node.SerialiseIndex(Of Zone)("Zone", TheProject.Zones, ZoneField, AddressOf SetZone)
        If node.Type = XmlWrapper.WRType.Read Then InitComponents()
    End Sub
End Class
