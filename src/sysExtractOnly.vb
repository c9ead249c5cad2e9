' Models an extract-only ventilation system in which every served zone gets its own member holding
' an extract fan and zone heating. Assigning Zones or calling AddZone keeps one member per zone
' and points each zone's System back at this object. Export writes the system to a TPD plant room.
' For the UKBRStudio client it writes one zone-fan-junction chain per member; otherwise it writes
' a single grouped chain repeated once per member. Clone, the property transfer store and
' Serialise copy, share or persist the fan settings and the remote-fan flag.
Option Explicit On

Imports System.ComponentModel
Imports EDSL.Controls.PropertyGridEx

Public Class sysExtractOnly
    Inherits HVACSystem

    Public Sub New()
        MyBase.New()
        rm = My.Resources.ResourceManager
    End Sub

    <OurCategory("LBL_System"), Browsable(False)> _
    Public Overrides ReadOnly Property Type() As tpdxEnums.SystemType
        Get
            Return tpdxEnums.SystemType.sysExtractOnly
        End Get
    End Property

    <Browsable(False)> _
    Public Overrides ReadOnly Property TypeStr() As String
        Get
            Return rm.GetString("LBL_ExtractOnly")
        End Get
    End Property

    <OurCategory("LBL_System"), Browsable(False)> _
    Public Overrides Property Zones() As Collections.ObjectModel.Collection(Of Zone)
        Get
            Return ZonesField
        End Get
        Set(ByVal value As Collections.ObjectModel.Collection(Of Zone))
            ' Reconciles Members with the new list in two passes. First, members whose zone is
            ' absent are removed, walking backwards so a removal does not shift entries still to
            ' be visited. Then each zone is claimed by this system and gets a member if it has
            ' none yet.
            MyBase.Zones = value

            For idx As Integer = Members.Count - 1 To 0 Step -1
                Dim y As sysExtractOnlyMember = CType(Members.Item(idx), sysExtractOnlyMember)

                If Not Zones.Contains(y.Zone) Then
                    Members.Remove(y)
                End If
            Next

            ' Zones are walked from the end. When Members starts empty, the member for the last
            ' zone keeps Init's defaults, and every later new member copies its components from
            ' Members.First(). With zones A, B and C and no members, C gets defaults and B and A
            ' get copies of C's components.
            For idx As Integer = Zones.Count - 1 To 0 Step -1
                Dim zone As Zone = Zones.Item(idx)
                zone.System = Me

                Dim getIt As Boolean = False

                For jdx As Integer = 0 To Members.Count - 1
                    If (Members.Item(jdx).Zone Is zone) Then
                        getIt = True
                        Exit For
                    End If
                Next

                If Not getIt Then
                    Dim m As New sysExtractOnlyMember(Me)
                    m.Zone = zone
                    If (Members.Count > 0) Then

                        Dim existingFirstMember As sysExtractOnlyMember = CType(Members.First(), sysExtractOnlyMember)

                        ' Components are cloned with no group maps. The original's heating group
                        ' and electrical group are then reassigned, so the new member shares the
                        ' same group objects rather than copies.
                        m.ZoneHeating = CType(existingFirstMember.ZoneHeating.Clone(Me, Nothing, Nothing, Nothing), compZoneHeating)
                        m.ExtractFan = CType(existingFirstMember.ExtractFan.Clone(Me, Nothing, Nothing, Nothing), compFan)

                        If existingFirstMember.ZoneHeating.Group IsNot Nothing Then
                            m.ZoneHeating.Group = existingFirstMember.ZoneHeating.Group
                        End If

                        If existingFirstMember.ExtractFan.ElecGroup IsNot Nothing Then
                            m.ExtractFan.ElecGroup = existingFirstMember.ExtractFan.ElecGroup
                        End If

                        ' Rebuilds the new member's component list so it holds the cloned objects
                        ' instead of its constructor defaults.
                        m.InitComponents()
                        m.Zone.System = Me
                    End If
                    Members.Add(m)

                End If

            Next
        End Set
    End Property

    ''' <summary>
    ''' Returns early for a zone that is already in the list. Unlike the Zones setter, a member
    ''' created here keeps its constructor defaults instead of copying the first member's
    ''' components.
    ''' </summary>
    Public Overrides Sub AddZone(ByVal _zone As Zone)

        If Zones.Contains(_zone) Then Return
        Zones.Add(_zone)
        _zone.System = Me

        Dim getIt As Boolean = False

        For idx As Integer = 0 To Members.Count - 1
            If (Members.Item(idx).Zone Is _zone) Then
                getIt = True
                Exit For
            End If
        Next

        If Not getIt Then
            Dim x As New sysExtractOnlyMember(Me)
            x.Zone = _zone
            Members.Add(x)
        End If

    End Sub


    Public Overrides Sub Export(ByVal doc As TPD.TPDDoc, ByVal plant As TPD.PlantRoom)
        If (LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio) Then
            ExportUKBR(doc, plant)
        Else
            ExportOther(doc, plant)
        End If
    End Sub

    ''' <summary>
    ''' Creates one TPD system. For each member it adds a zone ducted to that member's extract fan,
    ''' which is ducted on to a junction. Each fan is renamed from its zone name before export. The
    ''' schedule is created after the loop and then set on every member's fan.
    ''' </summary>
    Public Sub ExportUKBR(ByVal doc As TPD.TPDDoc, ByVal plant As TPD.PlantRoom)

        Dim s As TPD.System = plant.AddSystem()
        Me.GUID = s.GUID
        s.Name = TypeStr + " - " + Name
        s.Multiplicity = Multiplicity

        Dim x As Integer = 0
        Dim y As Integer = 50

        ' Each member is placed 100 below the previous one. Once y passes 2400 it returns to 50
        ' and the column moves 300 to the right. Starting from y=50, the 24th member is drawn at
        ' 2350, after which y becomes 2450 and wraps, so each column holds 24 members.
        For Each member As sysExtractOnlyMember In Me.Members

            member.ExtractFan.Name = String.Format(rm.GetString("FMT_NameExtractFan"), member.Zone.Name)

            Dim Jx As TPD.Junction = s.AddJunction
            Dim Fx As TPD.Fan = DirectCast(member.ExtractFan.Export(s, True), TPD.Fan)

            Dim Zx As TPD.SystemZone = member.Zone.Export(s, True)
            Zx.Flags = Zx.Flags And (Not 4)
            Zx.SetPosition(x + 220, y)
            Fx.SetPosition(x + 300, y + 10)

            Jx.SetPosition(x + 380, y + 10)

            s.AddDuct(Zx, 1, Fx, 1)
            s.AddDuct(Fx, 1, Jx, 1)

            member.ZoneHeating.Export(Zx, True)

            y = y + 100
            If (y > 2400) Then
                y = 50
                x = x + 300
            End If

            If (LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio) Then
                If (member.ExtractFan.FanType = tpdxEnums.FanType.Sized) Then
                    Fx.DesignFlowType = CType(5, TPD.tpdFlowRateType)
                End If
            End If

        Next

        Dim sched As TPD.PlantSchedule = Nothing
        If (LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio) Then
            sched = s.GenerateSchedule(-1)
        Else
            sched = plant.GetEnergyCentre.AddSchedule(CType(3, TPD.tpdScheduleType))
            sched.Name = rm.GetString("LBL_ExtractOnlyOccupancy")
            sched.FunctionType = CType(1, TPD.tpdScheduleFunctionType)
            sched.FunctionLoads = 1024
        End If

        For Each member As sysExtractOnlyMember In Me.Members
            member.ExtractFan.TPDObject.SetSchedule(sched)
        Next
    End Sub

    ''' <summary>
    ''' Builds a single template chain of zone, fan and junction, groups it, and sets the group's
    ''' multiplicity to the member count, giving one copy per member. Each member's fan and zone are
    ''' then exported into that member's copy, and all the fans share one occupancy schedule.
    ''' </summary>
    Public Sub ExportOther(ByVal doc As TPD.TPDDoc, ByVal plant As TPD.PlantRoom)

        Dim s As TPD.System = plant.AddSystem()
        Me.GUID = s.GUID
        s.Name = TypeStr + " - " + Name
        s.Multiplicity = Multiplicity

        Dim j1 As TPD.Junction

        j1 = s.AddJunction()

        Dim f1 As TPD.Fan = s.AddFan()
        Dim z As TPD.SystemZone = s.AddSystemZone()
        z.SetPosition(220, 50)
        f1.SetPosition(300, 60)
        j1.SetPosition(380, 60)


        s.AddDuct(z, 1, f1, 1)
        s.AddDuct(f1, 1, j1, 1)
        Dim sched As TPD.PlantSchedule = plant.GetEnergyCentre.AddSchedule(CType(3, TPD.tpdScheduleType))
        sched.Name = rm.GetString("LBL_ExtractOnlyOccupancy")
        sched.FunctionType = CType(1, TPD.tpdScheduleFunctionType)
        sched.FunctionLoads = 1024


        Dim lst(2) As TPD.SystemComponent
        lst(0) = j1
        lst(1) = f1
        lst(2) = z

        Dim g As TPD.ComponentGroup = s.AddGroup(lst, Nothing)
        g.SetMultiplicity(Me.Members.Count)


        For Each x As sysExtractOnlyMember In Me.Members
            x.ExtractFan.Name = String.Format(rm.GetString("FMT_NameExtractFan"), x.Zone.Name)

            ' The offsets follow the order junction, fan, zone used in lst. The member at index 0
            ' uses components 2 and 3, and the member at index 1 uses 5 and 6.
            Dim f As TPD.Fan = CType(x.ExtractFan.Export(g.GetComponent(Members.IndexOf(x) * 3 + 2), False), TPD.Fan)
            Dim z1 As TPD.SystemZone = x.Zone.Export(g.GetComponent(Members.IndexOf(x) * 3 + 3), False)
            x.ZoneHeating.Export(z1, True)

            z1.Flags = z1.Flags And (Not 4)
            f.SetSchedule(sched)

            If LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then
                If x.ExtractFan.FanType = tpdxEnums.FanType.Sized Then
                    f.DesignFlowType = CType(5, TPD.tpdFlowRateType)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Does nothing, because this system's fan schedules are set during export.
    ''' </summary>
    Public Overrides Sub ApplyOccupancySchedule(ByVal sched As TPD.PlantSchedule)

    End Sub

    ''' <summary>
    ''' Looks up each zone of the copy by GUID in zones, so a GUID missing from that dictionary
    ''' makes Item throw KeyNotFoundException. Assigning Zones creates the members. Their components
    ''' are then replaced by clones of the matching member of this system, passing the
    ''' design-condition and group maps.
    ''' </summary>
    Public Overrides Function Clone(ByVal zones As System.Collections.Generic.Dictionary(Of String, Zone), ByVal grps As System.Collections.Generic.Dictionary(Of BaseGroup, BaseGroup), ByVal dcs As System.Collections.Generic.Dictionary(Of DesignCondition, DesignCondition)) As HVACSystem
        Dim x As New sysExtractOnly

        x.Description = Me.Description
        x.Multiplicity = Me.Multiplicity
        x.Name = Me.Name
        x.GUID = Me.GUID
        x.ExcludeFromExport = Me.ExcludeFromExport
        x.RemoteExtractFan = RemoteExtractFan

        Dim zs As New Collections.ObjectModel.Collection(Of Zone)

        For Each y As Zone In Me.Zones
            zs.Add(zones.Item(y.GUID))
        Next
        x.Zones = zs

        For Each mem As sysExtractOnlyMember In x.Members
            Dim my As sysExtractOnlyMember = CType(FindMemberByGUID(mem.Zone.GUID), sysExtractOnlyMember)
            mem.ZoneHeating = CType(my.ZoneHeating.Clone(x, Nothing, dcs, grps), compZoneHeating)
            mem.ExtractFan = CType(my.ExtractFan.Clone(x, Nothing, dcs, grps), compFan)
            mem.InitComponents()
            mem.Zone.System = x
        Next

        If (RegsObject IsNot Nothing) Then
            x.RegsObject = RegsObject.Clone
        End If

        Return x
    End Function

    <OurCategory("LBL_System"), DisplayName("Part L: Extract Fan is Remote")> _
    Public Property RemoteExtractFan() As Boolean
        Get
            Return RemoteFanField
        End Get
        Set(ByVal value As Boolean)
            RemoteFanField = value
        End Set
    End Property

    ''' <summary>
    ''' Captures the first member's extract fan SFP and heat gain as the values to transfer. Any
    ''' exception, such as when there is no first member, falls back to the base behaviour.
    ''' </summary>
    Public Overrides Sub UpdatePropertyTransferStore()
        Try
            Dim m As sysExtractOnlyMember = CType(Members.Item(0), sysExtractOnlyMember)

            PropertyTransferStore.ExtractFanSet = True
            PropertyTransferStore.ExtractFanSFP = m.ExtractFan.SFP
            PropertyTransferStore.ExtractFanHeatGain = m.ExtractFan.HeatGainFactor

            If LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
                PropertyTransferStore.AmendForUKBR()
            End If

        Catch ex As Exception
            MyBase.UpdatePropertyTransferStore()
        End Try

    End Sub

    ''' <summary>
    ''' Writes the stored extract fan values to every member, but only when fan values were
    ''' captured. Any exception hands over to the base behaviour.
    ''' </summary>
    Public Overrides Sub ApplyPropertyTransferStore()
        Try
            Dim S As PropertyTransferStore = PropertyTransferStore

            If S.ExtractFanSet Then
                For Each o As sysExtractOnlyMember In Members
                    o.ExtractFan.SFP = S.ExtractFanSFP
                    o.ExtractFan.HeatGainFactor = S.ExtractFanHeatGain
                Next
            End If

        Catch ex As Exception
            MyBase.ApplyPropertyTransferStore()
        End Try
    End Sub


    ''' <summary>
    ''' Stores the remote-fan flag under the key RemoteFan and rebuilds the component lists after a
    ''' read.
    ''' </summary>
    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        MyBase.Serialise(node)

        node.Serialise("RemoteFan", RemoteFanField)

        If node.Type = XmlWrapper.WRType.Read Then
            InitComponents()
        End If
    End Sub

    Private RemoteFanField As Boolean = False
    Private rm As Resources.ResourceManager
End Class
