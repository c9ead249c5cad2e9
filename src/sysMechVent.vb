' Models a mechanical ventilation system in which each zone has its own member holding a supply
' fan, an extract fan, a heat exchanger, an optional pre-heat coil and zone heating. The Zones
' setter and AddZone keep the member list matched to the zone list and point each zone back at
' this system. Export builds the plant network in one of two ways: one TPD system per member, or a
' single grouped system whose repeated copies are filled from each member. Clone creates its
' members through the Zones setter before copying component settings into them. The
' property-transfer pair reads from the first member and writes to all members.
Imports System.ComponentModel

Public Class sysMechVent
    Inherits HVACSystem

    ''' <summary>
    ''' Defaults to true and is serialised directly alongside ExtractFanTypeField.
    ''' </summary>
    Private FreshAirIsHeatedField As Boolean = True
    ''' <summary>
    ''' Held as a plain Integer and cast to tpdxEnums.ExtractFanType by the property, so Serialise
    ''' writes the numeric value.
    ''' </summary>
    Private ExtractFanTypeField As Integer = 0
    ''' <summary>
    ''' Used only by TypeStr; the local rm in UpdatePropertyTransferStore hides this field.
    ''' </summary>
    Private rm As System.Resources.ResourceManager = My.Resources.ResourceManager

#Region "Properties"

    <OurCategory("LBL_System"), Browsable(False)> _
    Public Overrides ReadOnly Property Type() As tpdxEnums.SystemType
        Get
            Return tpdxEnums.SystemType.sysMechVent
        End Get
    End Property

    <Browsable(False)> _
    Public Overrides ReadOnly Property TypeStr() As String
        Get
            ' This label also prefixes every exported TPD system name.
            Return rm.GetString("LBL_MechanicalVentilation")
        End Get
    End Property

    <OurCategory("LBL_System"), Browsable(False)> _
    Public Overrides Property Zones() As System.Collections.ObjectModel.Collection(Of Zone)
        Get
            Return ZonesField
        End Get
        Set(ByVal value As System.Collections.ObjectModel.Collection(Of Zone))
            Dim member As sysMechVentMember, z As Zone
            ' Members is then reconciled with the new zone list in two passes: drop stale members,
            ' then add missing ones.
            MyBase.Zones = value

            ' Walks backwards so that removing a member does not shift the indexes still to be
            ' visited; members whose zone is no longer listed are dropped.
            For i As Integer = Members.Count - 1 To 0 Step -1
                member = Members(i)
                If Not Zones.Contains(member.Zone) Then
                    Members.Remove(member)
                End If
            Next

            ' Each zone is pointed at this system and gets a member if it has none. Members
            ' created here keep their constructor state rather than copying the first member as
            ' AddZone does. The test compares by reference, so a zone listed twice still gets only
            ' one member.
            For i As Integer = (Zones.Count - 1) To 0 Step -1
                z = Zones(i)
                z.System = Me
                Dim isMember = False

                For j As Integer = 0 To Members.Count - 1
                    If Members.Item(j).Zone Is z Then
                        isMember = True
                        Exit For
                    End If
                Next

                If Not isMember Then
                    Dim newSysMechVentMember As New sysMechVentMember(Me)
                    newSysMechVentMember.Zone = z
                    Members.Add(newSysMechVentMember)
                End If
            Next
        End Set
    End Property

    ''' <summary>
    ''' Adds one zone and, unless a member already refers to it, a member whose components are
    ''' cloned from the first member, so the new zone starts with the same settings.
    ''' </summary>
    Public Overrides Sub AddZone(ByVal _zone As Zone)
        ' If the zone is already in the system, don't want to
        ' add it again
        If Zones.Contains(_zone) Then Exit Sub
        Zones.Add(_zone)
        _zone.System = Me

        Dim isMember = False
        For i As Integer = 0 To Members.Count - 1
            If Members.Item(i).Zone Is _zone Then
                isMember = True
                Exit For
            End If
        Next

        If Not isMember Then
            Dim newSysMechVentMember As New sysMechVentMember(Me)
            newSysMechVentMember.Zone = _zone
            ' With no existing member there is nothing to copy, so the new member is added without
            ' cloning and without InitComponents.
            If Members.Count > 0 Then
                Dim firstMember As sysMechVentMember = Members.First
                newSysMechVentMember.Description = firstMember.Description
                ' Clone receives no maps here. The checks below then assign the first member's
                ' ElecGroup, HeatingGroup and Group objects directly, so the new member shares
                ' those group objects rather than holding its own.
                newSysMechVentMember.ExtractFan = firstMember.ExtractFan.Clone(Me, Nothing, Nothing, Nothing)
                newSysMechVentMember.FreshAirFan = firstMember.FreshAirFan.Clone(Me, Nothing, Nothing, Nothing)
                newSysMechVentMember.Exchanger = firstMember.Exchanger.Clone(Me, Nothing, Nothing, Nothing)
                newSysMechVentMember.ZoneHeating = firstMember.ZoneHeating.Clone(Me, Nothing, Nothing, Nothing)
                newSysMechVentMember.PreHeatCoil = firstMember.PreHeatCoil.Clone(Me, Nothing, Nothing, Nothing)
                If (firstMember.ExtractFan.ElecGroup IsNot Nothing) Then
                    newSysMechVentMember.ExtractFan.ElecGroup = firstMember.ExtractFan.ElecGroup
                End If
                If (firstMember.FreshAirFan.ElecGroup IsNot Nothing) Then
                    newSysMechVentMember.FreshAirFan.ElecGroup = firstMember.FreshAirFan.ElecGroup
                End If
                If (firstMember.PreHeatCoil.HeatingGroup IsNot Nothing) Then
                    newSysMechVentMember.PreHeatCoil.HeatingGroup = firstMember.PreHeatCoil.HeatingGroup
                End If
                If (firstMember.ZoneHeating.Group IsNot Nothing) Then
                    newSysMechVentMember.ZoneHeating.Group = firstMember.ZoneHeating.Group
                End If
                newSysMechVentMember.Zone.System = Me

                ' Called only after every component and group has been assigned.
                newSysMechVentMember.InitComponents()
            End If
            Members.Add(newSysMechVentMember)
        End If
    End Sub

#End Region


#Region "Regs Properties"
    <OurCategory("LBL_System"), _
    Description("If this value is set to true, Extract Fan Type can be disregarded."), _
    DisplayName("Part L: Fresh Air is Heated")> _
    Public Property FreshAirIsHeated() As Boolean
        Get
            Return FreshAirIsHeatedField
        End Get
        Set(ByVal value As Boolean)
            FreshAirIsHeatedField = value
        End Set
    End Property

    <OurCategory("LBL_System"), _
    DisplayName("Part L: Extract Fan Type")> _
    Public Property ExtractFanType() As tpdxEnums.ExtractFanType
        Get
            Return CType(ExtractFanTypeField, tpdxEnums.ExtractFanType)
        End Get
        Set(ByVal value As tpdxEnums.ExtractFanType)
            ExtractFanTypeField = value
        End Set
    End Property
#End Region

    Public Overrides Sub Export(ByVal doc As TPD.TPDDoc, ByVal plant As TPD.PlantRoom)
        ' UKBR Studio gets one system per member; every other client gets a single grouped system.
        If LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
            ExportUKBR(doc, plant)
        Else
            ExportOther(doc, plant)
        End If
    End Sub

#Region "ExportUKBR"
    Public Sub ExportUKBR(ByVal doc As TPD.TPDDoc, ByVal plant As TPD.PlantRoom)
        Dim member As sysMechVentMember
        Dim sys As TPD.System
        Dim ej, fj As TPD.Junction
        Dim exch, sf, ef As TPD.Fan
        Dim ducts As TPD.Duct, ahu As TPD.Exchanger
        Dim coil As TPD.HeatingCoil
        Dim dayType As TPD.PlantDayType
        Dim zone As TPD.SystemZone

        For Each member In Members
            ' Extract flow is set equal to supply flow before export, so each member exports
            ' matching supply and extract rates.
            member.ExtractFan.FlowRate = member.FreshAirFan.FlowRate

            ' Each member becomes its own TPD system, and the system's GUID is stored on the
            ' member rather than on this object.
            sys = plant.AddSystem
            member.GUID = sys.GUID

            sys.Multiplicity = member.Multiplicity

            sys.Name = TypeStr & " - " & member.Zone.Name

            ' Air path built below: ej, optional pre-heat coil, exchanger port 1, supply fan,
            ' zone, extract fan, exchanger port 2, fj. The coordinates only lay out the drawing.
            ej = sys.AddJunction
            fj = sys.AddJunction

            ahu = member.Exchanger.Export(sys, True)
            exch = member.FreshAirFan.Export(sys, True)
            ef = member.ExtractFan.Export(sys, True)
            zone = member.Zone.Export(sys, True)

            ej.SetPosition(100, 110)
            fj.SetPosition(100, 190)
            ahu.SetPosition(160, 100)
            exch.SetPosition(240, 100)
            ef.SetPosition(240, 190)
            zone.SetPosition(630, 80)

            ef.SetDirection(TPD.tpdDirection.tpdDirectionDown)
            fj.SetDirection(TPD.tpdDirection.tpdDirectionDown)

            ' When enabled, the coil sits between the inlet junction and the exchanger, at x 130,
            ' between ej at 100 and the exchanger at 160.
            If member.PreHeatCoil.Enabled Then
                coil = member.PreHeatCoil.Export(sys, True)
                coil.SetPosition(130, 100)

                sys.AddDuct(ej, 1, coil, 1)
                sys.AddDuct(coil, 1, ahu, 1)

            Else
                sys.AddDuct(ej, 1, ahu, 1)
            End If

            sys.AddDuct(ahu, 1, exch, 1)
            sys.AddDuct(exch, 1, zone, 1)
            ' This duct is kept so its route can be bent by the nodes added below.
            ducts = sys.AddDuct(zone, 1, ef, 1)
            sys.AddDuct(ef, 1, ahu, 2)
            sys.AddDuct(ahu, 2, fj, 1)

            ' Nodes at x 730 take the zone-to-extract duct round the right of the zone placed at
            ' 630, dropping from y 110 to 210.
            ducts.AddNode(730, 110)
            ducts.AddNode(730, 210)

            ' Zone heating attaches to the exported system zone, so it must follow
            ' member.Zone.Export.
            member.ZoneHeating.Export(zone, True)

            For i As Integer = 1 To doc.EnergyCentre.GetCalendar.GetDayTypeCount
                dayType = doc.EnergyCentre.GetCalendar.GetDayType(i)
            Next

            If LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then
                If member.FreshAirFan.FanType = tpdxEnums.FanType.Sized Then
                    exch.DesignFlowType = TPD.tpdFlowRateType.tpdFlowTypeDesign
                    ef.DesignFlowType = TPD.tpdFlowRateType.tpdFlowTypeDesign
                End If
            End If
        Next member
    End Sub

#End Region

#Region "ExportOther"
    ''' <summary>
    ''' Needs at least one member, because Members.Item(0) supplies the exchanger and pre-heat coil
    ''' for the whole grouped system; with no members that lookup fails.
    ''' </summary>
    Public Sub ExportOther(doc As TPD.TPDDoc, plant As TPD.PlantRoom)
        Dim member As sysMechVentMember
        Dim ej, fj As TPD.Junction

        '
        ' Define system level component variables
        Dim sys As TPD.System, ahu As TPD.Exchanger, exch As TPD.Fan, ef As TPD.Fan, ducts As TPD.Duct, dayType As TPD.PlantDayType
        Dim sysComponents() As TPD.SystemComponent
        Dim zone As TPD.SystemZone
        Dim leng As Short
        Dim grpSysComp As TPD.ComponentGroup
        Dim coil As TPD.HeatingCoil

        sys = plant.AddSystem
        ' Unlike ExportUKBR, the single system's GUID is stored on this object.
        Me.GUID = sys.GUID
        coil = Nothing

        sys.Name = TypeStr & " - " & Me.Name

        ' Initialise the first member as a template
        ' for various system components
        member = Members.Item(0)

        ' Add the junctions
        ej = sys.AddJunction
        fj = sys.AddJunction

        ' Export the exchanger of the first member as a template
        ahu = member.Exchanger.Export(sys, True)
        ' Add placeholder fans
        exch = sys.AddFan
        ef = sys.AddFan
        zone = sys.AddSystemZone

        ej.SetPosition(100, 110)
        fj.SetPosition(100, 190)
        ahu.SetPosition(160, 100)
        exch.SetPosition(240, 100)
        ef.SetPosition(240, 190)
        ' The zone sits at 430 here, so the return-duct nodes go at 530.
        zone.SetPosition(430, 80)

        ef.SetDirection(TPD.tpdDirection.tpdDirectionDown)
        fj.SetDirection(TPD.tpdDirection.tpdDirectionDown)

        If member.PreHeatCoil.Enabled Then
            coil = member.PreHeatCoil.Export(sys, True)
            coil.SetPosition(130, 100)

            sys.AddDuct(ej, 1, coil, 1)
            sys.AddDuct(coil, 1, ahu, 1)
        Else
            sys.AddDuct(ej, 1, ahu, 1)
        End If

        sys.AddDuct(ahu, 1, exch, 1)
        sys.AddDuct(exch, 1, zone, 1)
        ducts = sys.AddDuct(zone, 1, ef, 1)

        sys.AddDuct(ef, 1, ahu, 2)
        sys.AddDuct(ahu, 2, fj, 1)

        ducts.AddNode(530, 110)
        ducts.AddNode(530, 210)

        For i As Integer = 1 To doc.EnergyCentre.GetCalendar.GetDayTypeCount
            dayType = doc.EnergyCentre.GetCalendar.GetDayType(i)
        Next

        '
        ' Set up the system component array
        ReDim sysComponents(5)
        sysComponents(0) = ej
        sysComponents(1) = fj
        sysComponents(2) = ahu
        sysComponents(3) = exch
        sysComponents(4) = ef
        sysComponents(5) = zone
        leng = 6

        ' The coil is appended last so it does not shift those offsets; leng records how many
        ' components each copy holds.
        If member.PreHeatCoil.Enabled Then
            ReDim Preserve sysComponents(6)
            sysComponents(6) = coil
            leng = 7
        End If

        grpSysComp = sys.AddGroup(sysComponents)

        ' One copy of the component block per member.
        grpSysComp.SetMultiplicity(Members.Count)

        '
        ' Iterate through the members and export the components
        For Each member In Members
            member.ExtractFan.FlowRate = member.FreshAirFan.FlowRate

            ' For member index k the component index is k times leng plus the offset. With the
            ' coil enabled leng is 7, so the second member (k = 1) uses components 11, 12 and 13
            ' for supply fan, extract fan and zone.
            Dim exchMem As TPD.Fan = member.FreshAirFan.Export(
                                    grpSysComp.GetComponent((Members.IndexOf(member) * leng) + 4), False)
            Dim efMem As TPD.Fan = member.ExtractFan.Export(
                                    grpSysComp.GetComponent((Members.IndexOf(member) * leng) + 5), False)
            Dim zoneMem As TPD.SystemZone = member.Zone.Export(
                                    grpSysComp.GetComponent((Members.IndexOf(member) * leng) + 6), False)
            member.ZoneHeating.Export(zoneMem, True)

            If LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then
                ' Sized supply fans switch both the supply and extract copies to design flow.
                If member.FreshAirFan.FanType = tpdxEnums.FanType.Sized Then
                    exchMem.DesignFlowType = TPD.tpdFlowRateType.tpdFlowTypeDesign
                    efMem.DesignFlowType = TPD.tpdFlowRateType.tpdFlowTypeDesign
                End If
            End If
            ' This is overwritten on every pass, so the system ends with the last member's
            ' multiplicity.
            sys.Multiplicity = member.Multiplicity
        Next member
    End Sub
#End Region

    ''' <summary>
    ''' Zones are mapped through the zones dictionary by GUID, so every zone of this system must be
    ''' a key there or the Item lookup throws.
    ''' </summary>
    Public Overrides Function Clone(ByVal zones As System.Collections.Generic.Dictionary(Of String, Zone), ByVal grps As System.Collections.Generic.Dictionary(Of BaseGroup, BaseGroup), ByVal dcs As System.Collections.Generic.Dictionary(Of DesignCondition, DesignCondition)) As HVACSystem
        '
        ' Copy the object
        Dim copy As New sysMechVent
        copy.Description = Me.Description
        copy.Multiplicity = Me.Multiplicity
        copy.Name = Me.Name
        copy.GUID = Me.GUID
        copy.ExcludeFromExport = Me.ExcludeFromExport

        copy.ExtractFanType = Me.ExtractFanType
        copy.FreshAirIsHeated = Me.FreshAirIsHeated

        '
        ' Map the zones
        Dim sysZones As New System.Collections.ObjectModel.Collection(Of Zone)
        For Each z In Me.Zones
            sysZones.Add(zones.Item(z.GUID))
        Next
        ' Assigning Zones runs the setter, which creates one member per mapped zone; the loop
        ' below then fills those members from the original ones.
        copy.Zones = sysZones

        Dim cloneMember As sysMechVentMember, thisMember As sysMechVentMember
        '
        ' Map the system members
        For Each member In copy.Members

            cloneMember = member
            ' The original member is found by the cloned zone's GUID, which relies on each cloned
            ' zone keeping its original's GUID.
            thisMember = Me.FindMemberByGUID(cloneMember.Zone.GUID)

            cloneMember.Description = thisMember.Description
            ' Unlike AddZone, these clones receive the dcs and grps maps passed to this method.
            cloneMember.ExtractFan = thisMember.ExtractFan.Clone(copy, Nothing, dcs, grps)
            cloneMember.FreshAirFan = thisMember.FreshAirFan.Clone(copy, Nothing, dcs, grps)
            cloneMember.Exchanger = thisMember.Exchanger.Clone(copy, Nothing, dcs, grps)
            cloneMember.ZoneHeating = thisMember.ZoneHeating.Clone(copy, Nothing, dcs, grps)
            cloneMember.Zone.System = copy

            cloneMember.PreHeatCoil = thisMember.PreHeatCoil.Clone(copy, Nothing, dcs, grps)

            cloneMember.InitComponents()
        Next member

        '
        ' Map the regs object
        If Not (Me.RegsObject Is Nothing) Then
            copy.RegsObject = Me.RegsObject.Clone()
        End If

        Return copy
    End Function

    '
    ' Property Transfer
    Public Overrides Sub UpdatePropertyTransferStore()
        ' Reads only the first member. Any exception, such as there being no members, falls back
        ' to the base behaviour.
        Try
            Dim rm As sysMechVentMember = Members.Item(0)
            PropertyTransferStore.SupplyFanSet = True
            PropertyTransferStore.SupplyFanSFP = rm.FreshAirFan.SFP
            PropertyTransferStore.SupplyFanHeatGain = rm.FreshAirFan.HeatGainFactor
            PropertyTransferStore.ExtractFanSet = True
            PropertyTransferStore.ExtractFanSFP = rm.ExtractFan.SFP
            PropertyTransferStore.ExtractFanHeatGain = rm.ExtractFan.HeatGainFactor
            PropertyTransferStore.ExchangerSet = True
            PropertyTransferStore.ExchangerSensEff = rm.Exchanger.SensibleEfficiency
            PropertyTransferStore.ExchangerLateEff = rm.Exchanger.LatentEfficiency
            If LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
                PropertyTransferStore.AmendForUKBR()
            End If
        Catch
            MyBase.UpdatePropertyTransferStore()
        End Try
    End Sub

    '
    ' Property Transfer
    Public Overrides Sub ApplyPropertyTransferStore()
        Try
            With PropertyTransferStore
                If .SupplyFanSet Then
                    ' Each flag set in the store copies its values into every member, overwriting
                    ' any per-member differences.
                    For Each mem As sysMechVentMember In Members
                        mem.FreshAirFan.SFP = .SupplyFanSFP
                        mem.FreshAirFan.HeatGainFactor = .SupplyFanHeatGain
                    Next
                End If
                If .ExtractFanSet Then
                    For Each mem As sysMechVentMember In Members
                        mem.ExtractFan.SFP = .ExtractFanSFP
                        mem.ExtractFan.HeatGainFactor = .ExtractFanHeatGain
                    Next
                End If
                If .ExchangerSet Then
                    For Each mem As sysMechVentMember In Members
                        mem.Exchanger.SensibleEfficiency = .ExchangerSensEff
                        mem.Exchanger.LatentEfficiency = .ExchangerLateEff
                    Next
                End If
            End With
        Catch ex As Exception
            ' Members updated before a failure keep their new values.
            MyBase.ApplyPropertyTransferStore()
        End Try
    End Sub

    '
    ' XML Serialisation
    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        MyBase.Serialise(node)
        node.Serialise("FreshAirIsHeated", FreshAirIsHeatedField)
        node.Serialise("ExtractFanType", ExtractFanTypeField)

        '
        ' If reading, build the sysMechVentMembers
        If node.Type = XmlWrapper.WRType.Read Then
            ' On read, the base values and both fields are loaded first, then InitComponents runs
            ' on them.
            InitComponents()
        End If
    End Sub
End Class
