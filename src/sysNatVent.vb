' Defines a natural-ventilation system whose members each pair one zone with a zone-heating
' component. The Zones setter and AddZone keep one member per zone, and AddZone copies the first
' member's heating settings onto new members. Clone rebuilds the system against mapped zones,
' design conditions and groups. Export writes each zone and its heating component into a plant
' room, laid out in a single column.
Imports System.ComponentModel

Public Class sysNatVent
    Inherits HVACSystem

    <OurCategory("LBL_System"), Browsable(False)> Public Overrides ReadOnly Property Type() As tpdxEnums.SystemType
        Get
            Return tpdxEnums.SystemType.sysNatVent
        End Get
    End Property

    <Browsable(False)> Public Overrides ReadOnly Property TypeStr() As String
        Get
            Return rm.GetString("LBL_NaturalVentilation")
        End Get
    End Property

    <OurCategory("LBL_System"), Browsable(False)> Public Overrides Property Zones() As System.Collections.ObjectModel.Collection(Of Zone)
        Get
            Return ZonesField
        End Get
        Set(ByVal value As System.Collections.ObjectModel.Collection(Of Zone))
            ' Once the base has taken the new collection, members are reconciled with it. Members
            ' whose zone is gone are dropped, then each zone without a member gets a fresh one
            ' with default heating; no settings are copied from other members, as AddZone does.
            MyBase.Zones = value

            Dim m As sysNatVentMember
            'Remove any Zoneless members
            For i As Integer = Me.Members.Count - 1 To 0 Step -1
                m = DirectCast(Me.Members(i), sysNatVentMember)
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
                    ' Matching uses Is, so a distinct Zone object with equal contents still counts
                    ' as missing.
                    If Me.Members(j).Zone Is z Then
                        found = True
                        Exit For
                    End If
                Next
                If Not found Then
                    Dim newm As New sysNatVentMember(Me)
                    newm.Zone = z
                    Me.Members.Add(newm)
                End If
            Next
        End Set
    End Property

    Public Overrides Sub AddZone(ByVal _zone As Zone)
        ' Adding a zone that is already present does nothing, so repeat calls create no second
        ' member.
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
        If Not found Then
            Dim newm As New sysNatVentMember(Me)
            newm.Zone = _zone
            ' The first member serves as a template. Its heating is cloned with no group or
            ' design-condition maps, then its group reference is assigned so both members share
            ' the same group object. With no members yet, the new one keeps its constructor
            ' defaults.
            If Members.Count > 0 Then
                'Copy heating parameters from the first existing member
                Dim csm As sysNatVentMember = DirectCast(Members.First, sysNatVentMember)
                newm.ZoneHeating = csm.ZoneHeating.Clone(Me, Nothing, Nothing, Nothing)
                newm.Zone.System = Me
                If csm.ZoneHeating.Group IsNot Nothing Then
                    newm.ZoneHeating.Group = csm.ZoneHeating.Group
                End If
                ' Components is rebuilt because ZoneHeating was replaced after the constructor
                ' registered the original instance.
                newm.InitComponents()
            End If
            Me.Members.Add(newm)
        End If
    End Sub

    Public Overrides Sub Export(ByVal doc As TPD.TPDDoc, ByVal plant As TPD.PlantRoom)
        Dim sys As TPD.System = plant.AddSystem
        sys.Name = Me.TypeStr + " - " + Me.Name
        ' The system takes on the GUID of the exported object, overwriting its own.
        Me.GUID = sys.GUID
        sys.Multiplicity = Me.Multiplicity

        Dim top As Integer = 50

        For Each m As sysNatVentMember In Me.Members
            Dim szone As TPD.SystemZone = m.Zone.Export(sys, True)
            Dim ycomp As TPD.ZoneComponent = m.ZoneHeating.Export(szone, True)

            ' Clears the flag bit with value 4 and leaves every other bit of Flags unchanged.
            szone.Flags = szone.Flags And Not 4

            ' Zones form one column at x 220: the first at y 50, the second at 150, the third at
            ' 250, with no wrapping.
            szone.SetPosition(220, top)
            top += 100
        Next

    End Sub

    Public Overrides Sub ApplyOccupancySchedule(ByVal sched As TPD.PlantSchedule)

    End Sub

    Public Overrides Function Clone(ByVal zones As System.Collections.Generic.Dictionary(Of String, Zone), ByVal grps As System.Collections.Generic.Dictionary(Of BaseGroup, BaseGroup), ByVal dcs As System.Collections.Generic.Dictionary(Of DesignCondition, DesignCondition)) As HVACSystem
        Dim newSys As New sysNatVent

        newSys.Description = Me.Description
        newSys.Multiplicity = Me.Multiplicity
        newSys.Name = Me.Name
        newSys.GUID = Me.GUID
        newSys.ExcludeFromExport = Me.ExcludeFromExport

        Dim newZones As New System.Collections.ObjectModel.Collection(Of Zone)

        For Each z As Zone In Me.Zones
            ' Each source zone is looked up by GUID in the supplied map; a zone missing from the
            ' map makes the Dictionary indexer throw KeyNotFoundException.
            newZones.Add(zones(z.GUID))
        Next
        ' Assigning Zones runs the setter, which creates a default member per zone. The loop then
        ' replaces each member's heating with a clone of the matching source member's, mapped
        ' through dcs and grps, and rebuilds Components to include it.
        newSys.Zones = newZones
        For Each m As sysNatVentMember In newSys.Members
            Dim oldm As sysNatVentMember = DirectCast(Me.FindMemberByGUID(m.Zone.GUID), Global.TPDx.sysNatVentMember)
            m.ZoneHeating = oldm.ZoneHeating.Clone(newSys, Nothing, dcs, grps)
            m.Zone.System = newSys
            m.InitComponents()
        Next

        If Me.RegsObject IsNot Nothing Then
            newSys.RegsObject = Me.RegsObject.Clone()
        End If

        Return newSys
    End Function

    Public Overrides Sub UpdatePropertyTransferStore()
    End Sub

    Public Overrides Sub ApplyPropertyTransferStore()
    End Sub

    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        MyBase.Serialise(node)

        ' On a read, the component list is rebuilt once the base has loaded the system state.
        If node.Type = XmlWrapper.WRType.Read Then
            InitComponents()
        End If
    End Sub

    Dim rm As System.Resources.ResourceManager = My.Resources.ResourceManager
End Class
