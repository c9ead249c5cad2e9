''' <summary>
''' Base class for system objects, holding what every system keeps: a GUID tying it to the TPD
''' model, a TPDx GUID created on first read, an export-exclusion flag, monthly operable hours and a
''' list of components. Overridable members such as Name, Zone and RegsObject return Nothing and
''' ignore sets here, so a derived type has to override them to hold real values. SetOperableHours
''' fills the monthly list from a TPD plant schedule, and only then can NumOperableHours or
''' MonthlyNumOperableHours read it. InitComponents links each component back to this system after
''' components are added or loaded. Serialise stores only the four base fields.
''' </summary>
<ComponentModel.TypeConverter(GetType(SystemConverter))> Public Class HVACBase
    Implements IXmlSerialise

    Private rm As System.Resources.ResourceManager = My.Resources.Resources.ResourceManager

    Public Sub New()

    End Sub

    Public Overridable Sub ApplyOccupancySchedule(sched As TPD.PlantSchedule)
        ' The base version only shows an error box, so any derived type that takes a schedule
        ' needs its own override.
        MsgBox("sub not overridden...", MsgBoxStyle.OkOnly, rm.GetString("LBL_Error"))
    End Sub

    <ComponentModel.Browsable(False)> _
    Public Overridable ReadOnly Property IsAshrae() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Sub SetOperableHours(sched As TPD.PlantSchedule)
        ' Clearing first means a repeated call replaces the list rather than extending it.
        ' Schedule months start at 1 while the list index starts at 0, so month 1 is stored at
        ' index 0.
        MonthlyNumOperableHoursField.Clear()

        For mi = 1 To c_Months
            MonthlyNumOperableHoursField.Add(sched.GetNumMonthlyOperableHours(mi))
        Next
    End Sub

    <ComponentModel.Browsable(False)> _
    Public Overridable ReadOnly Property TypeStr() As String
        Get
            ' Reads the global LaunchClient, so the label a base system reports depends on the
            ' launch mode rather than on the object.
            If LaunchClient = tpdxEnums.LaunchClientType.Systems Then
                Return rm.GetString("LBL_Imported")
            Else
                Return rm.GetString("LBL_UnassignedNoGaps")
            End If
        End Get
    End Property

    Private TPDxGUIDField As String = ""
    <ComponentModel.Browsable(False)> _
    Public Property TPDxGUID() As String
        Get
            ' The first read of an empty ID creates and keeps a new GUID, so later reads return
            ' the same value. Serialise writes the field directly, so an ID that was never read is
            ' stored unset.
            If String.IsNullOrEmpty(TPDxGUIDField) Then TPDxGUIDField = System.Guid.NewGuid.ToString
            Return TPDxGUIDField
        End Get
        Set(ByVal value As String)
            TPDxGUIDField = value
        End Set
    End Property


    Private ExcludeFromExportField As Boolean = False
    ''' <summary>
    ''' Don't output into reports if True
    ''' </summary>
    ''' <remarks>Used when two or more identical systems are subject to separate analysis</remarks>
    <ComponentModel.Browsable(False)> _
    Public Property ExcludeFromExport As Boolean
        Get
            Return ExcludeFromExportField
        End Get
        Set(value As Boolean)
            ExcludeFromExportField = value
        End Set
    End Property

    <OurCategory("LBL_System")> _
    <OurDisplayName("LBL_Name")> _
    Public Overridable Property Name As String
        Get
            Return Nothing
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Public Overridable Property Zone As Zone
        Get
            Return Nothing
        End Get
        Set(ByVal value As Zone)

        End Set
    End Property

    ' The GUID property, for systems, is the correlation with the TPD model
    ' If dissociated, for systems, then view is returned to unassigned view 
    Private GUIDField As String = ""
    <ComponentModel.Browsable(False)> _
    <OurCategory("LBL_System")> _
    Public Property GUID() As String
        Get
            Return GUIDField
        End Get
        Set(ByVal value As String)
            GUIDField = value
        End Set
    End Property

    Private MonthlyNumOperableHoursField As New Collection(Of Integer)
    <ComponentModel.Browsable(False)> _
    <OurCategory("LBL_System")> _
    Public Property MonthlyNumOperableHours(month As Integer) As Integer
        Get
            ' The month argument is a zero-based index into the list that SetOperableHours fills.
            ' Reading before that call, or past the list's count, throws from the collection.
            Return MonthlyNumOperableHoursField(month)
        End Get
        Set(ByVal value As Integer)
            MonthlyNumOperableHoursField(month) = value
        End Set
    End Property

    <OurCategory("LBL_System")> _
    <ComponentModel.Browsable(False)> _
    Public ReadOnly Property NumOperableHours As Integer
        Get
            Dim total As Integer = 0

            ' An empty list, as before SetOperableHours runs, gives 0. Otherwise every index from
            ' 0 to c_Months - 1 is added, so months holding 100 and 120 hours add 220 to the
            ' total.
            If MonthlyNumOperableHoursField.Count = 0 Then
            Else
                For mi = 0 To c_Months - 1
                    total += MonthlyNumOperableHours(mi)
                Next
            End If

            Return total
        End Get
    End Property

    Private ComponentsField As New Collection(Of compBase)
    <ComponentModel.Browsable(False)> _
    Public ReadOnly Property Components() As Collection(Of compBase)
        Get
            Return ComponentsField
        End Get
    End Property

    <ComponentModel.Browsable(False)> _
    Public Overridable Property RegsObject As RegulationObject
        Get
            Return Nothing
        End Get
        Set(value As RegulationObject)

        End Set
    End Property

    Public Overridable Sub ClearSystem(newType As tpdxEnums.SystemType)
    End Sub


    Public Overridable Sub InitComponents()
        ' Sets each component's parent back-reference. Call again after components are added or
        ' loaded. A member being read still has empty slots for the components not yet loaded.
        For Each comp As compBase In Me.Components
            If comp IsNot Nothing Then comp.ParentObject = Me
        Next
    End Sub

    Public Overridable Sub InitSpecial(type As tpdxEnums.InitType)
    End Sub

    Public Overridable Sub Serialise(node As XmlWrapper) Implements IXmlSerialise.Serialise
        ' Name, Zone and the component list are not written here.
        node.Serialise("GUID", GUIDField)
        node.Serialise("MonthlyNumOperableHour", MonthlyNumOperableHoursField)
        node.Serialise("TPDxGUID", TPDxGUIDField)
        node.Serialise("ExcludeFromExport", ExcludeFromExportField)
    End Sub

End Class
