' Defines an occupied-but-unheated system whose members each tie one zone to the system and carry
' no plant components. The Zones setter and AddZone keep one member per zone, and Clone rebuilds
' the system against zones mapped by GUID. Export writes only the zones into a plant room,
' arranged in columns. The property transfer store is created empty on update and cleared on
' apply.
Imports System.ComponentModel

Public Class sysOccupiedUnheated
    Inherits HVACSystem

    <OurCategory("LBL_System"), Browsable(False)> Public Overrides ReadOnly Property Type() As tpdxEnums.SystemType
        Get
            Return tpdxEnums.SystemType.sysOccupiedAndUnheated
        End Get
    End Property

    <Browsable(False)> Public Overrides ReadOnly Property TypeStr() As String
        Get
            Return rm.GetString("LBL_OccupiedAndUnheated")
        End Get
    End Property

    <OurCategory("LBL_System"), Browsable(False)> Public Overrides Property Zones() As System.Collections.ObjectModel.Collection(Of Zone)
        Get
            Return ZonesField
        End Get
        Set(ByVal value As System.Collections.ObjectModel.Collection(Of Zone))
            ' Members are reconciled with the new collection. Those whose zone is no longer listed
            ' are removed, then a member is created for each zone lacking one, and every zone is
            ' pointed back at this system.
            MyBase.Zones = value

            Dim m As sysOccupiedUnheatedMember
            'Remove any Zoneless members
            For i As Integer = Me.Members.Count - 1 To 0 Step -1
                m = DirectCast(Me.Members(i), sysOccupiedUnheatedMember)
                If Not Me.Zones.Contains(m.Zone) Then
                    Members.Remove(m)
                End If
            Next

            'Ensure that each zone has a member
            Dim found As Boolean
            For i As Integer = Zones.Count - 1 To 0 Step -1
                Dim z As Zone = Zones(i)
                z.System = Me
                found = False
                For j As Integer = 0 To Members.Count - 1
                    ' Zones match by reference, not by contents.
                    If Me.Members(j).Zone Is z Then
                        found = True
                        Exit For
                    End If
                Next
                If Not found Then
                    Dim newm As New sysOccupiedUnheatedMember(Me)
                    newm.Zone = z
                    Me.Members.Add(newm)
                End If
            Next
        End Set
    End Property

    Public Overrides Sub AddZone(ByVal _zone As Zone)
        ' A zone already in the system is ignored, so no second member is created for it.
        If Zones.Contains(_zone) Then Exit Sub
        Zones.Add(_zone)
        _zone.System = Me

        'Add Member
        Dim found As Boolean = False
        For j As Integer = 0 To Members.Count - 1
            If Me.Members(j).Zone Is _zone Then
                found = True
                Exit For
            End If
        Next
        ' Nothing is copied from existing members, since these members hold no components.
        If Not found Then
            Dim newm As New sysOccupiedUnheatedMember(Me)
            newm.Zone = _zone
            Me.Members.Add(newm)
        End If

    End Sub

    Public Overrides Sub Export(ByVal doc As TPD.TPDDoc, ByVal plant As TPD.PlantRoom)
        Dim sys As TPD.System = plant.AddSystem
        ' The exported name is the type label alone, without Me.Name.
        sys.Name = Me.TypeStr
        ' Overwrites this system's GUID with that of the exported system.
        Me.GUID = sys.GUID
        sys.Multiplicity = Me.Multiplicity

        Dim left As Integer = 0
        Dim top As Integer = 50

        For Each m As sysOccupiedUnheatedMember In Me.Members
            Dim szone As TPD.SystemZone = m.Zone.Export(sys, True)

            ' Zones stack 100 apart starting at y 50; once top passes 2400, a new column starts
            ' 150 to the right. For example, the 24th zone sits at y 2350 and top becomes 2450, so
            ' the 25th goes to x 370, y 50.
            szone.SetPosition(left + 220, top)
            top += 100
            If top > 2400 Then
                top = 50
                left += 150
            End If
        Next
    End Sub

    Public Overrides Function Clone(ByVal zones As System.Collections.Generic.Dictionary(Of String, Zone), ByVal grps As System.Collections.Generic.Dictionary(Of BaseGroup, BaseGroup), ByVal dcs As System.Collections.Generic.Dictionary(Of DesignCondition, DesignCondition)) As HVACSystem
        Dim newSys As New sysOccupiedUnheated

        newSys.Description = Me.Description
        newSys.Multiplicity = Me.Multiplicity
        newSys.Name = Me.Name
        newSys.GUID = Me.GUID
        newSys.ExcludeFromExport = Me.ExcludeFromExport

        Dim newZones As New System.Collections.ObjectModel.Collection(Of Zone)

        For Each z As Zone In Me.Zones
            ' Each zone is looked up by GUID in the supplied map; a zone absent from it makes the
            ' Dictionary indexer throw.
            newZones.Add(zones(z.GUID))
        Next
        ' Setting Zones runs the setter, which creates a fresh member for each mapped zone.
        newSys.Zones = newZones
        For Each m As sysOccupiedUnheatedMember In newSys.Members
            Dim oldm As sysOccupiedUnheatedMember = DirectCast(Me.FindMemberByGUID(m.Zone.GUID), Global.TPDx.sysOccupiedUnheatedMember)
            m.Zone.System = newSys
            m.InitComponents()
        Next

        If Me.RegsObject IsNot Nothing Then
            newSys.RegsObject = Me.RegsObject.Clone()
        End If

        Return newSys
    End Function

    Public Overrides Sub UpdatePropertyTransferStore()
        ' Starts a new, empty store and discards any earlier one.
        Me.PropertyTransferStore = New PropertyTransferStore
    End Sub

    Public Overrides Sub ApplyPropertyTransferStore()
        ' Clears the store; nothing is applied from it.
        Me.PropertyTransferStore = Nothing
    End Sub

    Public Overrides Sub ApplyOccupancySchedule(ByVal sched As TPD.PlantSchedule)

    End Sub

    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        MyBase.Serialise(node)

        ' On a read, the component list is rebuilt after the base has loaded the system.
        If node.Type = XmlWrapper.WRType.Read Then
            InitComponents()
        End If
    End Sub

    Dim rm As System.Resources.ResourceManager = My.Resources.ResourceManager
End Class
