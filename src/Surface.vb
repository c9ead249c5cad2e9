''' <summary>
''' Describes one numbered surface of a zone: its area, whether it can take PV, solar thermal or
''' displacement, and the renewable assigned to it. Export finds the TPD zone load carrying the
''' zone's GUID, marks the matching TPD surfaces according to the renewable type, and attaches that
''' zone load to the renewable's TPD panel. Clone rebuilds a surface against copied zones and
''' renewables through lookup maps. Serialise stores the zone and the renewable as positions in the
''' project's lists, and uses SetZone and SetRenewable to assign them when reading.
''' </summary>
Public Class Surface
    Implements IXmlSerialise

    Public Sub New()
    End Sub

    Public Sub New(_zone As Zone, pv As Boolean, solar As Boolean, disp As Boolean, num As Integer, area As Double)
        ZoneField = _zone
        PVEligibleField = pv
        SolarEligibleField = solar
        DisplacementEligibleField = disp
        NumberField = num
        AreaField = area
    End Sub

    Private bRemoveField As Boolean = False
    Public Property bRemove As Boolean
        Get
            Return bRemoveField
        End Get
        Set(ByVal value As Boolean)
            bRemoveField = value
        End Set
    End Property

    Private renewableField As Renewable = Nothing
    Public Property Renewable As Renewable
        Get
            Return renewableField
        End Get
        Set(value As Renewable)
            renewableField = value
        End Set
    End Property

    Private ZoneField As Zone = Nothing
    Public Property Zone As Zone
        Get
            Return ZoneField
        End Get
        Set(value As Zone)
            ZoneField = value
        End Set
    End Property

    Private PVEligibleField As Boolean = False
    Public Property PVEligible As Boolean
        Get
            Return PVEligibleField
        End Get
        Set(value As Boolean)
            PVEligibleField = value
        End Set
    End Property

    Private SolarEligibleField As Boolean = False
    Public Property SolarEligible As Boolean
        Get
            Return SolarEligibleField
        End Get
        Set(value As Boolean)
            SolarEligibleField = value
        End Set
    End Property

    Private DisplacementEligibleField As Boolean = False
    Public Property DisplacementEligible As Boolean
        Get
            Return DisplacementEligibleField
        End Get
        Set(value As Boolean)
            DisplacementEligibleField = value
        End Set
    End Property

    Private NumberField As Integer = 0
    Public Property Number As Integer
        Get
            Return NumberField
        End Get
        Set(value As Integer)
            NumberField = value
        End Set
    End Property

    Private AreaField As Double = 0
    Public Property Area As Double
        Get
            Return AreaField
        End Get
        Set(value As Double)
            AreaField = value
        End Set
    End Property

    Private BENameField As String = ""
    ''' <summary>
    ''' To store a user input field for the zone blocks
    ''' </summary>
    ''' <remarks></remarks>
    Public Property BEName As String
        Get
            Return BENameField
        End Get
        Set(value As String)
            BENameField = value
        End Set
    End Property

    Public Sub Export(doc As TPD.TPDDoc)

        Dim tzoneload As TPD.ZoneLoad = Nothing
        Dim itsddata As TPD.TSDData
        Dim izoneload As TPD.ZoneLoad
        Dim isurface As TPD.SurfaceLoad

        ' Searches each TSD data set in turn, counting from 1, and stops at the first zone load
        ' whose GUID equals this surface's zone GUID. Zone must therefore be set before Export is
        ' called.
        For id = 1 To doc.EnergyCentre.GetTSDDataCount
            itsddata = doc.EnergyCentre.GetTSDData(id)
            For izonesys = 1 To itsddata.GetZoneLoadCount
                izoneload = itsddata.GetZoneLoad(izonesys)
                If izoneload.GUID = Zone.GUID Then 'found right system zone
                    tzoneload = izoneload
                    ' This exits only the inner loop; the check after it stops the outer loop.
                    Exit For
                End If
            Next
            If Not tzoneload Is Nothing Then Exit For
        Next

        'guard clause - make sure we have the right zone
        If tzoneload Is Nothing Then Exit Sub

        ' Nothing further happens when there is no renewable, or when the renewable is neither PV
        ' nor SHW.
        If Not Renewable Is Nothing Then
            Select Case Renewable.Type
                Case tpdxEnums.RenewableType.PV
                    For isurf = 1 To tzoneload.GetSurfaceCount
                        isurface = tzoneload.GetSurface(isurf)
                        ' Every TPD surface in the zone load that has this surface's number is
                        ' marked, not just the first.
                        If isurface.SurfaceNumber = Number Then
                            isurface.Marked = 4 'this is the PV surface on this level
                        End If
                    Next
                    ' The renewable's TPD object must already exist and be a PV panel. Otherwise
                    ' DirectCast throws, or the call on Nothing does.
                    With DirectCast(Renewable.TPDObject, TPD.PVPanel)
                        .AddZoneLoad(tzoneload)
                    End With
                Case tpdxEnums.RenewableType.SHW
                    For isurf = 1 To tzoneload.GetSurfaceCount
                        isurface = tzoneload.GetSurface(isurf)
                        If isurface.SurfaceNumber = Number Then
                            isurface.Marked = 2 'this is the solar surface on this level
                        End If
                    Next
                    With DirectCast(Renewable.TPDObject, TPD.SolarPanel)
                        .AddZoneLoad(tzoneload)
                    End With
            End Select
        End If
    End Sub

    Public Function Clone(zones As Dictionary(Of String, Zone), renews As Dictionary(Of Renewable, Renewable)) As Surface
        ' The zone is looked up by GUID, and the lookup throws when the map lacks it, so every
        ' zone must be in the map first. A renewable missing from renews leaves the clone without
        ' one.
        Dim cloneZone As Zone = zones.Item(Me.Zone.GUID)
        Dim renew As Renewable

        If Not Me.Renewable Is Nothing AndAlso renews.ContainsKey(Me.Renewable) Then
            renew = renews.Item(Me.Renewable)
        Else
            renew = Nothing
        End If

        ' BEName and bRemove are not passed on, so the clone keeps their default values.
        Dim newSurface As New Surface(cloneZone, Me.PVEligible, Me.SolarEligible, Me.DisplacementEligible, Me.Number, Me.Area)

        newSurface.Renewable = renew

        Return newSurface
    End Function

    ''' <summary>
    ''' Passed to SerialiseIndex so that the zone found from a stored position is assigned when
    ''' reading. SetRenewable does the same for the renewable.
    ''' </summary>
    Public Sub SetZone(y As Zone)
        ZoneField = y
    End Sub

    Public Sub SetRenewable(y As Renewable)
        renewableField = y
    End Sub

    Public Sub Serialise(node As XmlWrapper) Implements IXmlSerialise.Serialise
        ' A zone that is not the project's own instance is swapped for the first project zone with
        ' the same GUID, so it can be written as an index. First throws when no project zone has
        ' that GUID. A reader has no zone yet.
        If node.Type = XmlWrapper.WRType.Write AndAlso Not TheProject.Zones.Contains(ZoneField) Then
            ZoneField = (From para As Zone In TheProject.Zones Where para.GUID = ZoneField.GUID).First
        End If

        node.SerialiseIndex(Of Zone)("Zone", TheProject.Zones, ZoneField, AddressOf SetZone)
        node.Serialise("PVEligible", PVEligibleField)
        node.Serialise("SolarEligible", SolarEligibleField)
        node.Serialise("DisplacementEligible", DisplacementEligibleField)
        node.Serialise("Number", NumberField)
        node.Serialise("Area", AreaField)
        ' The renewable is stored as its position in the project's plant room Renewables list, the
        ' same list that Plantroom.Serialise writes.
        node.SerialiseIndex(Of Renewable)("Renewable", TheProject.Plantroom.Renewables, renewableField, AddressOf SetRenewable)
        node.Serialise("BEName", BENameField)
        node.Serialise("bRemove", bRemoveField)
    End Sub

End Class
