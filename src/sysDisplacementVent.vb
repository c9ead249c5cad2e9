' ************************************************************************************************
Public Class sysDisplacementVent
    Inherits HVACSystem

    ''' <summary>
    ''' Holds the application's resource manager. It is assigned in the constructor, and TypeStr
    ''' reads its display label from it.
    ''' </summary>
    Private rm As Resources.ResourceManager
    Public Sub New()
        rm = My.Resources.ResourceManager
    End Sub

    ''' <summary>
    ''' Reports the fixed system kind for this class. Like TypeStr, it is hidden from the property
    ''' grid.
    ''' </summary>
    <OurCategory("LBL_System")>
    <ComponentModel.Browsable(False)>
    Public Overrides ReadOnly Property Type() As TPDx.tpdxEnums.SystemType
        Get
            Return tpdxEnums.SystemType.sysDisplacementVent
        End Get
    End Property

    <ComponentModel.Browsable(False)>
    Public Overrides ReadOnly Property TypeStr() As String
        Get
            ' The localized label is looked up on each call. Both export paths also use it as the
            ' prefix of the exported system's name, in the form "label - name".
            Return rm.GetString("LBL_DisplacementVentilation")
        End Get
    End Property

    ' ************************************************************************************************
    <ComponentModel.Browsable(False)>
    <OurCategory("LBL_System")>
    Public Overrides Property Zones As ObjectModel.Collection(Of TPDx.Zone)
        Get
            Return ZonesField
        End Get
        Set(value As ObjectModel.Collection(Of TPDx.Zone))
            ' The base setter takes the new list first. The two loops then bring Members into line
            ' with it: members whose zone was dropped are removed, and a member is added for each
            ' zone that has none.
            MyBase.Zones = value

            'remove any zones no longer present
            Dim mem As sysDisplacementVentMember
            ' Walks backwards so that removing an item does not shift the positions still to be
            ' visited. When Members is empty the loop does not run.
            For ii = Members.Count - 1 To 0 Step -1
                mem = Members(ii)
                If Not Zones.Contains(mem.Zone) Then Members.Remove(mem)
            Next

            'add any new zones
            Dim targetzone As Zone
            Dim newMem As sysDisplacementVentMember
            For ii = Zones.Count - 1 To 0 Step -1
                targetzone = Zones(ii)
                ' Every zone in the new list is pointed back at this system, including zones that
                ' already had a member.
                targetzone.System = Me

                'look for an existing member for this zone
                Dim found As Boolean = False
                For jj = 0 To Members.Count - 1
                    ' Matches by reference with Is, so an equal but distinct zone object still
                    ' gets its own member.
                    If Members(jj).Zone Is targetzone Then found = True : Exit For
                Next

                'create a new member
                If Not found Then
                    ' Members made here keep the constructor's default components. Unlike AddZone,
                    ' nothing is copied from an existing member.
                    newMem = New sysDisplacementVentMember(Me, False)
                    newMem.Zone = targetzone
                    Members.Add(newMem)
                End If
            Next
        End Set
    End Property

    ' ************************************************************************************************
    Public Overrides Sub AddZone(_zone As Zone)
        ' Adding a zone that is already in Zones returns at once, so repeated calls create no
        ' duplicate zone or member.
        If Zones.Contains(_zone) Then Exit Sub
        Zones.Add(_zone)
        _zone.System = Me

        'look to see if member already exists
        Dim found As Boolean = False
        ' A member may already exist for this zone even though the zone was not in Zones. The
        ' reference match reuses it instead of creating a second one.
        For ii = 0 To Members.Count - 1
            If Members(ii).Zone Is _zone Then found = True : Exit For
        Next

        If Not found Then
            Dim newMember As New sysDisplacementVentMember(Me, False)
            newMember.Zone = _zone

            'copy an existing one
            If Members.Count > 0 Then
                ' The first member acts as the template. A new zone therefore starts with its
                ' description and with copies of its fans, coils, exchanger, pre-heat and zone
                ' heating, cloned with this system as owner. With no members yet, the new member
                ' keeps its defaults.
                Dim mem As sysDisplacementVentMember = System.Linq.Enumerable.First(Of HVACSystemMember)(Members)
                newMember.Description = mem.Description
                newMember.ExtractFan = DirectCast(mem.ExtractFan.Clone(Me, Nothing, Nothing, Nothing), compFan)
                newMember.FreshAirFan = DirectCast(mem.FreshAirFan.Clone(Me, Nothing, Nothing, Nothing), compFan)
                newMember.HeatingCoil = DirectCast(mem.HeatingCoil.Clone(Me, Nothing, Nothing, Nothing), compHeatCoil)
                newMember.CoolingCoil = DirectCast(mem.CoolingCoil.Clone(Me, Nothing, Nothing, Nothing), compCoolCoil)
                newMember.Exchanger = DirectCast(mem.Exchanger.Clone(Me, Nothing, Nothing, Nothing), compExchanger)
                newMember.PreHeatCoil = DirectCast(mem.PreHeatCoil.Clone(Me, Nothing, Nothing, Nothing), compPreHeat)
                newMember.ZoneHeating = DirectCast(mem.ZoneHeating.Clone(Me, Nothing, Nothing, Nothing), compZoneHeating)

                ' The clones are made without a group map, so each group the template has is
                ' reassigned here. The new component then refers to the very same group object as
                ' the template's.
                If mem.ExtractFan.ElecGroup IsNot Nothing Then newMember.ExtractFan.ElecGroup = mem.ExtractFan.ElecGroup
                If mem.FreshAirFan.ElecGroup IsNot Nothing Then newMember.FreshAirFan.ElecGroup = mem.FreshAirFan.ElecGroup
                If mem.HeatingCoil.HeatingGroup IsNot Nothing Then newMember.HeatingCoil.HeatingGroup = mem.HeatingCoil.HeatingGroup
                If mem.CoolingCoil.CoolGroup IsNot Nothing Then newMember.CoolingCoil.CoolGroup = mem.CoolingCoil.CoolGroup
                If mem.PreHeatCoil.HeatingGroup IsNot Nothing Then newMember.PreHeatCoil.HeatingGroup = mem.PreHeatCoil.HeatingGroup
                If mem.ZoneHeating.Group IsNot Nothing Then newMember.ZoneHeating.Group = mem.ZoneHeating.Group

                ' InitComponents runs only after every component has been swapped in. The coil
                ' parents and the zone's back-link are set after it, so these values stand
                ' whatever InitComponents assigns.
                newMember.InitComponents()
                newMember.HeatingCoil.ParentObject = Me
                newMember.CoolingCoil.ParentObject = Me
                newMember.Zone.System = Me
            End If

            ' A newly built member is added here. When a matching member was found, nothing is
            ' added and the existing one serves the zone.
            Members.Add(newMember)
        End If
    End Sub

    ' ************************************************************************************************
    Public Overrides Sub Export(doc As TPD.TPDDoc, plant As TPD.PlantRoom)
        ' Chooses the export layout by host application. The UKBR path writes one TPD system per
        ' member; the other path writes a single system whose component group is repeated once per
        ' member.
        Select Case tpdxGlobals.LaunchClient
            Case tpdxEnums.LaunchClientType.UKBRStudio : ExportUKBR(doc, plant)
            Case Else : ExportOther(doc, plant)
        End Select
    End Sub

    ' ************************************************************************************************
    Public Sub ExportUKBR(doc As TPD.TPDDoc, plant As TPD.PlantRoom)

        ' Each member gets its own TPD system and carries over its multiplicity. Its extract flow
        ' is first set equal to its fresh-air flow, which also changes the member itself, not just
        ' the export.
        For Each member As sysDisplacementVentMember In Me.Members

            'set the exhaust flow rate to be the same as the fresh air
            member.ExtractFan.FlowRate = member.FreshAirFan.FlowRate

            'add a system
            Dim sys As TPD.System = plant.AddSystem
            ' The member, not this parent system, records the exported system's GUID. ExportOther
            ' stores it on the system instead.
            member.GUID = sys.GUID
            sys.Multiplicity = member.Multiplicity
            sys.Name = TypeStr & " - " & member.Zone.Name

            Dim teejunction As TPD.Junction = sys.AddJunction
            ' The two junctions are where the duct chain begins and ends. The positions below put
            ' the supply path on the y=100 row and the return on the y=190 row, and the extract
            ' fan and end junction are turned left so the return runs right to left.
            Dim vanJunction As TPD.Junction = sys.AddJunction

            'add components
            Dim htrCoil As TPD.HeatingCoil = DirectCast(member.HeatingCoil.Export(sys, True), TPD.HeatingCoil)
            Dim clgCoil As TPD.CoolingCoil = DirectCast(member.CoolingCoil.Export(sys, True), TPD.CoolingCoil)
            Dim exchgd As TPD.Exchanger = DirectCast(member.Exchanger.Export(sys, True), TPD.Exchanger)
            Dim suppFan As TPD.Fan = DirectCast(member.FreshAirFan.Export(sys, True), TPD.Fan)
            Dim extrFan As TPD.Fan = DirectCast(member.ExtractFan.Export(sys, True), TPD.Fan)
            Dim sysZone As TPD.SystemZone = member.Zone.Export(sys, True)
            ' Every part exports itself into sys with True, except the zone heater, which is
            ' exported into the system zone returned by the line above.
            Dim zonehtr As TPD.ZoneComponent = DirectCast(member.ZoneHeating.Export(sysZone, True), TPD.ZoneComponent)
            sysZone.DisplacementVent = -1

            'add controllers
            Dim upcontroller As TPD.Controller = sys.AddController
            Dim dncontroller As TPD.Controller = sys.AddController
            Dim covcontroller As TPD.Controller = sys.AddController

            teejunction.SetPosition(100, 110)
            vanJunction.SetPosition(100, 190)
            htrCoil.SetPosition(380, 100)
            clgCoil.SetPosition(340, 100)
            exchgd.SetPosition(160, 100)
            suppFan.SetPosition(440, 100)
            extrFan.SetPosition(240, 190)
            sysZone.SetPosition(630, 80)
            upcontroller.SetPosition(490, 140)
            dncontroller.SetPosition(520, 160)
            covcontroller.SetPosition(330, 60)

            extrFan.SetDirection(TPD.tpdDirection.tpdLeft)
            vanJunction.SetDirection(TPD.tpdDirection.tpdLeft)

            ' When enabled, the pre-heat coil sits between the start junction and exchanger port
            ' 1. Otherwise the junction feeds port 1 directly, and the rest of the chain is
            ' identical either way.
            If member.PreHeatCoil.Enabled Then
                Dim pcoil As TPD.HeatingCoil = DirectCast(member.PreHeatCoil.Export(sys, True), TPD.HeatingCoil)
                pcoil.SetPosition(130, 100)
                sys.AddDuct(teejunction, 1, pcoil, 1)
                sys.AddDuct(pcoil, 1, exchgd, 1)
            Else
                sys.AddDuct(teejunction, 1, exchgd, 1)
            End If

            ' Supply runs from exchanger port 1 through the cooling coil, heating coil and supply
            ' fan into the zone. Return runs from the zone through the extract fan into exchanger
            ' port 2 and on to the end junction, so both air streams pass through the exchanger.
            sys.AddDuct(exchgd, 1, clgCoil, 1)
            sys.AddDuct(clgCoil, 1, htrCoil, 1)

            Dim suppDuct As TPD.Duct = sys.AddDuct(htrCoil, 1, suppFan, 1)
            Dim sysDuct As TPD.Duct = sys.AddDuct(suppFan, 1, sysZone, 1)
            Dim extrDuct As TPD.Duct = sys.AddDuct(sysZone, 1, extrFan, 1)

            sys.AddDuct(extrFan, 1, exchgd, 2)
            sys.AddDuct(exchgd, 2, vanJunction, 1)

            ' Two bend points take the extract duct from the zone at x=630 out to x=730 and down
            ' toward the return row before it heads back to the extract fan.
            extrDuct.AddNode(730, 110)
            extrDuct.AddNode(730, 210)

            ' The heating coil, cooling coil and exchanger each get their own controller.
            Dim cntfirst As TPD.ControlArc = upcontroller.AddControlArc(htrCoil)
            Dim cntmiddle As TPD.ControlArc = dncontroller.AddControlArc(clgCoil)
            Dim cntlast As TPD.ControlArc = covcontroller.AddControlArc(exchgd)

            ' The heating and cooling controllers both sense sysDuct, the duct from the supply fan
            ' into the zone. The exchanger controller senses suppDuct, ahead of the supply fan.
            Dim senarc4first As TPD.SensorArc = upcontroller.AddSensorArc(sysDuct)
            Dim senarc4second As TPD.SensorArc = dncontroller.AddSensorArc(sysDuct)
            Dim senarc4third As TPD.SensorArc = covcontroller.AddSensorArc(suppDuct)

            cntfirst.AddNode(390, 150)
            cntmiddle.AddNode(350, 170)
            cntlast.AddNode(180, 70)

            senarc4second.AddNode(565, 170)
            senarc4first.AddNode(565, 150)
            senarc4third.AddNode(420, 70)

            'Second Controller (Middle controller)
            dncontroller.Band = 1
            ' The cooling coil controller uses a setpoint 8 below the zone's upper limit, so an
            ' upper limit of 26 gives 18. It has a gradient of 1, a band of 1 and an output range
            ' of 0 to 1.
            dncontroller.ControlType = TPD.tpdControlType.tpdThrottleExhaust
            dncontroller.Gradient = 1
            dncontroller.Max = 1
            dncontroller.Min = 0
            dncontroller.SensorArc1 = senarc4second
            dncontroller.SensorType = TPD.tpdSensorType.tpdCurZone
            dncontroller.Setpoint = member.Zone.UpperLimit - 8.0

            'First Controller (Upper Controller)
            upcontroller.Band = 1
            ' The heating coil controller mirrors the cooling one. Its setpoint is the zone's
            ' lower limit, and its gradient of -1 makes it respond in the opposite direction.
            upcontroller.ControlType = TPD.tpdControlType.tpdThrottleExhaust
            upcontroller.Gradient = -1
            upcontroller.Max = 1
            upcontroller.Min = 0
            upcontroller.SensorArc1 = senarc4first
            upcontroller.SensorType = TPD.tpdSensorType.tpdCurZone
            upcontroller.Setpoint = member.Zone.LowerLimit

            'Third Controller (Covered Component)
            covcontroller.ControlType = TPD.tpdControlType.tpdOpenLoop
            ' The exchanger controller is open loop with setpoint 0. No band, gradient or limits
            ' are set for it.
            covcontroller.Setpoint = 0
            covcontroller.SensorArc1 = senarc4third

            'for all daytypes
            For iii = 1 To doc.EnergyCentre.GetCalendar.GetDayTypeCount
                ' Day types are numbered from 1 to the count inclusive, and every controller
                ' receives every day type. With a count of 0, none is added.
                Dim daytype As TPD.PlantDayType = doc.EnergyCentre.GetCalendar.GetDayType(iii)
                dncontroller.AddDayType(daytype)
                upcontroller.AddDayType(daytype)
                covcontroller.AddDayType(daytype)
            Next

            'UKBR customisation... why not?
            If tpdxGlobals.LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio _
            AndAlso member.FreshAirFan.FanType = tpdxEnums.FanType.Sized Then
                ' This test for a non-UKBR host is reached only when the method is called
                ' directly, since Export routes only UKBR here. When it passes and the fresh-air
                ' fan is sized, both exported fans are set to sized flow.
                suppFan.DesignFlowType = TPD.tpdFlowRateType.tpdSizedFlowRate
                extrFan.DesignFlowType = TPD.tpdFlowRateType.tpdSizedFlowRate
            End If
        Next

    End Sub

    ' ************************************************************************************************
    Public Sub ExportOther(doc As TPD.TPDDoc, plant As TPD.PlantRoom)

        'add a system
        Dim sys As TPD.System = plant.AddSystem
        ' All members share this one system, so the parent system takes the GUID here.
        GUID = sys.GUID

        Dim preHtrCoil As TPD.HeatingCoil = Nothing

        ' The system is named after this system rather than after a zone.
        sys.Name = TypeStr & " - " & Name

        ' The first member serves as the template for the shared parts: its exchanger and pre-heat
        ' coil are exported once, and its fan type decides sizing. This path therefore expects at
        ' least one member.
        Dim mem As sysDisplacementVentMember = Members(0)

        'add system components
        Dim teejunction As TPD.Junction = sys.AddJunction
        Dim vanJunction As TPD.Junction = sys.AddJunction
        ' The coils, fans and zone are added blank. Each member's own settings are exported into
        ' that member's copy in the group further down.
        Dim htrCoil As TPD.HeatingCoil = sys.AddHeatingCoil
        Dim clgCoil As TPD.CoolingCoil = sys.AddCoolingCoil
        Dim exchgd As TPD.Exchanger = DirectCast(mem.Exchanger.Export(sys, True), TPD.Exchanger)
        Dim suppFan As TPD.Fan = sys.AddFan
        Dim extrFan As TPD.Fan = sys.AddFan
        Dim sysZone As TPD.SystemZone = sys.AddSystemZone
        sysZone.DisplacementVent = -1

        Dim cont As TPD.Controller = sys.AddController

        teejunction.SetPosition(100, 110)
        vanJunction.SetPosition(100, 190)
        htrCoil.SetPosition(380, 100)
        clgCoil.SetPosition(340, 100)
        exchgd.SetPosition(160, 100)
        suppFan.SetPosition(440, 100)
        extrFan.SetPosition(240, 190)
        sysZone.SetPosition(630, 80)
        cont.SetPosition(330, 60)

        extrFan.SetDirection(TPD.tpdDirection.tpdLeft)
        vanJunction.SetDirection(TPD.tpdDirection.tpdLeft)

        ' preHtrCoil stays Nothing when pre-heat is disabled, and it is read again only under this
        ' same condition.
        If mem.PreHeatCoil.Enabled Then
            preHtrCoil = mem.PreHeatCoil.Export(sys, True)
            preHtrCoil.SetPosition(130, 100)
            sys.AddDuct(teejunction, 1, preHtrCoil, 1)
            sys.AddDuct(preHtrCoil, 1, exchgd, 1)
        Else
            sys.AddDuct(teejunction, 1, exchgd, 1)
        End If
        sys.AddDuct(exchgd, 1, clgCoil, 1)
        sys.AddDuct(clgCoil, 1, htrCoil, 1)

        Dim suppDuct As TPD.Duct = sys.AddDuct(htrCoil, 1, suppFan, 1)
        Dim sysDuct As TPD.Duct = sys.AddDuct(suppFan, 1, sysZone, 1)
        Dim extrDuct As TPD.Duct = sys.AddDuct(sysZone, 1, extrFan, 1)

        sys.AddDuct(extrFan, 1, exchgd, 2)
        sys.AddDuct(exchgd, 2, vanJunction, 1)

        extrDuct.AddNode(730, 110)
        extrDuct.AddNode(730, 210)

        'control based on exchanger
        Dim cnt = cont.AddControlArc(exchgd)
        Dim senarc4 = cont.AddSensorArc(suppDuct)

        cnt.AddNode(180, 70)
        senarc4.AddNode(420, 70)

        ' This is the same open-loop exchanger control as in the UKBR path.
        cont.ControlType = TPD.tpdControlType.tpdOpenLoop
        cont.Setpoint = 0
        cont.SensorArc1 = senarc4

        'controller for covered component
        Dim coverCont As TPD.Controller = sys.AddController
        coverCont.SetPosition(580, 150)

        'ABS on covered component from supply zone temp
        Dim absSenArc As TPD.SensorArc = coverCont.AddSensorArcToComponent(sysZone, 1)
        absSenArc.AddNode(645, 160)

        Dim cntProp As TPD.ControlArc = coverCont.AddControlArc(htrCoil)
        cntProp.AddNode(390, 160)

        'heating mode first
        coverCont.Band = 0.5
        ' Heating control uses an absolute source sensor with the upper preset, a band of 0.5 and
        ' a gradient of -1. No setpoint is assigned here.
        coverCont.ControlType = TPD.tpdControlType.tpdThrottleExhaust
        coverCont.Gradient = -1
        coverCont.Max = 1
        coverCont.Min = 0
        coverCont.SensorArc1 = absSenArc
        coverCont.SensorType = TPD.tpdSensorType.tpdAbsSource
        coverCont.SensorPresetType = TPD.tpdSensorPresetType.tpdSPUpper

        'controller for covering component
        Dim coolCover As TPD.Controller = sys.AddController
        coolCover.SetPosition(580, 180)

        'ABS on covering component from supply zone temp
        Dim absSenArc2 As TPD.SensorArc = coolCover.AddSensorArcToComponent(sysZone, 1)
        absSenArc2.AddNode(645, 190)

        Dim cntProp2 As TPD.ControlArc = coolCover.AddControlArc(clgCoil)
        cntProp2.AddNode(350, 190)
        coolCover.Band = 0.5
        ' The cooling controller is the heating controller's counterpart: the same band and range,
        ' a gradient of 1, and the lower preset.
        coolCover.ControlType = TPD.tpdControlType.tpdThrottleExhaust
        coolCover.Gradient = 1
        coolCover.Max = 1
        coolCover.Min = 0
        coolCover.SensorArc1 = absSenArc2
        coolCover.SensorType = TPD.tpdSensorType.tpdAbsSource
        coolCover.SensorPresetType = TPD.tpdSensorPresetType.tpdSPLower

        'for all daytypes
        For iii = 1 To doc.EnergyCentre.GetCalendar.GetDayTypeCount
            ' As in the UKBR path, every controller receives every day type, counted from 1.
            Dim daytype As TPD.PlantDayType = doc.EnergyCentre.GetCalendar.GetDayType(iii)

            cont.AddDayType(daytype)
            coverCont.AddDayType(daytype)
            coolCover.AddDayType(daytype)
        Next

        'UKBR customisation... why not?
        If tpdxGlobals.LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio _
        AndAlso mem.FreshAirFan.FanType = tpdxEnums.FanType.Sized Then
            ' This uses the template member's fan type alone; the other members' fan types are not
            ' checked.
            suppFan.DesignFlowType = TPD.tpdFlowRateType.tpdSizedFlowRate
            extrFan.DesignFlowType = TPD.tpdFlowRateType.tpdSizedFlowRate
        End If

        'group the components
        Dim length As Short = 8
        ' The order of firstlist fixes each component's position in the group. The GetComponent
        ' offsets below depend on it, so reordering this list breaks the per-member export.
        Dim firstlist(7) As TPD.SystemComponent
        firstlist(0) = teejunction
        firstlist(1) = vanJunction
        firstlist(2) = htrCoil
        firstlist(3) = clgCoil
        firstlist(4) = exchgd
        firstlist(5) = suppFan
        firstlist(6) = extrFan
        firstlist(7) = sysZone

        If mem.PreHeatCoil.Enabled Then
            ' Pre-heat is appended at the end, so the first eight positions do not move. length
            ' grows to 9, which widens every member's block.
            ReDim Preserve firstlist(8)
            firstlist(8) = preHtrCoil
            length = 9
        End If

        ' All three controllers go into the group.
        Dim secondlist(2) As TPD.Controller
        secondlist(0) = cont
        secondlist(1) = coverCont
        secondlist(2) = coolCover

        Dim grp As TPD.ComponentGroup = sys.AddGroup(firstlist, secondlist)
        ' The group is repeated once per member, and each copy is filled by the loop below.
        grp.SetMultiplicity(Members.Count)

        ' Member i uses the group block that starts at i*length. Offsets 3, 4, 6, 7 and 8 are the
        ' heating coil, cooling coil, supply fan, extract fan and zone, counted from one in
        ' firstlist. For example, member 2 with pre-heat (length 9) reads its heating coil at 21
        ' and its zone at 26.
        For Each member As sysDisplacementVentMember In Me.Members

            'set the exhaust flow rate to be the same as the fresh air
            member.ExtractFan.FlowRate = member.FreshAirFan.FlowRate

            'link systemcomponents to group components
            Dim htrcoil2 = DirectCast(member.HeatingCoil.Export(grp.GetComponent(Me.Members.IndexOf(member) * length + 3), False), TPD.HeatingCoil)
            Dim clgcoil2 = DirectCast(member.CoolingCoil.Export(grp.GetComponent(Me.Members.IndexOf(member) * length + 4), False), TPD.CoolingCoil)
            member.FreshAirFan.Export(grp.GetComponent(Me.Members.IndexOf(member) * length + 6), False)
            member.ExtractFan.Export(grp.GetComponent(Me.Members.IndexOf(member) * length + 7), False)
            ' The off-coil limits reuse the zone-derived values of the UKBR controller setpoints.
            ' The cooling coil's minimum off-coil temperature is the upper limit less 8 (25 gives
            ' 17), and the heating coil's maximum is the lower limit.
            clgcoil2.MinimumOffcoil.Value = member.Zone.UpperLimit - 8.0
            htrcoil2.MaximumOffcoil.Value = member.Zone.LowerLimit

            ' The zone is exported into its own group copy with False, and its zone heating is
            ' exported into that zone with True.
            Dim savezone2 As TPD.SystemZone = member.Zone.Export(grp.GetComponent(Me.Members.IndexOf(member) * length + 8), False)
            Dim zonehtr As TPD.ZoneComponent = DirectCast(member.ZoneHeating.Export(savezone2, True), TPD.ZoneComponent)

            ' Each pass overwrites the system's multiplicity, so the last member's value is the
            ' one that remains. The number of group copies was already set by SetMultiplicity.
            sys.Multiplicity = member.Multiplicity
        Next

    End Sub

    ' ************************************************************************************************
    Public Overrides Function Clone(zones As Dictionary(Of String, Zone), grps As Dictionary(Of BaseGroup, BaseGroup), dcs As Dictionary(Of DesignCondition, DesignCondition)) As HVACSystem
        ' The copy keeps the same GUID, name, description, multiplicity and export flag as this
        ' system.
        Dim sys As New sysDisplacementVent
        sys.Description = Description
        sys.Multiplicity = Multiplicity
        sys.Name = Name
        sys.GUID = GUID
        sys.ExcludeFromExport = ExcludeFromExport

        'system zones
        Dim newzones As New ObjectModel.Collection(Of Zone)
        For Each existingZone As Zone In Me.Zones
            ' Each zone is replaced by its counterpart in the zones map, keyed by GUID. Every
            ' current zone's GUID must be a key there, or the lookup throws.
            newzones.Add(zones(existingZone.GUID))
        Next
        ' Assigning through the property runs the Zones setter. That points each new zone at the
        ' copy and creates one default member per zone, which the loop below then fills.
        sys.Zones = newzones

        Dim newMember As sysDisplacementVentMember
        Dim oldMember As sysDisplacementVentMember

        'system members
        For Each member As sysDisplacementVentMember In sys.Members
            newMember = member
            ' The source member is looked up by the zone's GUID.
            oldMember = FindMemberByGUID(newMember.Zone.GUID)
            newMember.Description = oldMember.Description
            ' Unlike AddZone, these clones receive the design-condition and group maps.
            newMember.ExtractFan = DirectCast(oldMember.ExtractFan.Clone(sys, Nothing, dcs, grps), compFan)
            newMember.FreshAirFan = DirectCast(oldMember.FreshAirFan.Clone(sys, Nothing, dcs, grps), compFan)
            newMember.HeatingCoil = DirectCast(oldMember.HeatingCoil.Clone(sys, Nothing, dcs, grps), compHeatCoil)
            newMember.CoolingCoil = DirectCast(oldMember.CoolingCoil.Clone(sys, Nothing, dcs, grps), compCoolCoil)
            newMember.Exchanger = DirectCast(oldMember.Exchanger.Clone(sys, Nothing, dcs, grps), compExchanger)
            newMember.PreHeatCoil = DirectCast(oldMember.PreHeatCoil.Clone(sys, Nothing, dcs, grps), compPreHeat)
            newMember.ZoneHeating = DirectCast(oldMember.ZoneHeating.Clone(sys, Nothing, dcs, grps), compZoneHeating)
            ' This follows the same order as AddZone: initialise the components first, then set
            ' the coil parents and the zone back-link.
            newMember.InitComponents()
            newMember.HeatingCoil.ParentObject = sys
            newMember.CoolingCoil.ParentObject = sys
            newMember.Zone.System = sys
        Next

        'cloned regulations object
        If Me.RegsObject IsNot Nothing Then sys.RegsObject = Me.RegsObject.Clone

        ' RegsObject is cloned only when present; otherwise the copy keeps whatever its
        ' constructor set.
        Return sys
    End Function

    ' ************************************************************************************************
    Public Overrides Sub UpdatePropertyTransferStore()
        ' Any exception, including the Members(0) lookup on a system with no members, falls back
        ' to the base method. Fields written before the failure stay in the store.
        Try
            With Me.PropertyTransferStore

                'try for a typical member for extra properties
                Dim mem As sysDisplacementVentMember = Me.Members(0)

                ' supply fan set
                .SupplyFanSet = True
                ' Only the first member's fan and exchanger values represent the system; the other
                ' members are not read.
                .SupplyFanSFP = mem.FreshAirFan.SFP
                .SupplyFanHeatGain = mem.FreshAirFan.HeatGainFactor

                ' extract fan set
                .ExtractFanSet = True
                .ExtractFanSFP = mem.ExtractFan.SFP
                .ExtractFanHeatGain = mem.ExtractFan.HeatGainFactor

                ' exchanger
                .ExchangerSet = True
                .ExchangerSensEff = mem.Exchanger.SensibleEfficiency
                .ExchangerLateEff = mem.Exchanger.LatentEfficiency

                ' The UKBR adjustment is applied after all three sets are stored.
                If tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
                    .AmendForUKBR()
                End If

            End With

        Catch ex As Exception
            MyBase.UpdatePropertyTransferStore()

        End Try
    End Sub

    ' ************************************************************************************************
    Public Overrides Sub ApplyPropertyTransferStore()
        ' Each flagged set is written to every member, so members end up identical for those
        ' values, while unflagged sets are left alone. If an exception occurs, the base method
        ' runs after any changes already made.
        Try
            With Me.PropertyTransferStore

                ' supply fan
                If .SupplyFanSet Then
                    For Each mem As sysDisplacementVentMember In Me.Members
                        mem.FreshAirFan.SFP = .SupplyFanSFP
                        mem.FreshAirFan.HeatGainFactor = .SupplyFanHeatGain
                    Next
                End If

                'extract fan
                If .ExtractFanSet Then
                    For Each mem As sysDisplacementVentMember In Me.Members
                        mem.ExtractFan.SFP = .ExtractFanSFP
                        mem.ExtractFan.HeatGainFactor = .ExtractFanHeatGain
                    Next
                End If

                ' exchanger
                If .ExchangerSet Then
                    For Each mem As sysDisplacementVentMember In Me.Members
                        mem.Exchanger.SensibleEfficiency = .ExchangerSensEff
                        mem.Exchanger.LatentEfficiency = .ExchangerLateEff
                    Next
                End If

            End With

        Catch ex As Exception
            MyBase.ApplyPropertyTransferStore()

        End Try
    End Sub

    ' ************************************************************************************************
    Public Overrides Sub Serialise(node As XmlWrapper)
        MyBase.Serialise(node)
        ' Components are initialised only when reading, after the base has loaded the data.
        ' Writing leaves them untouched.
        If node.Type = XmlWrapper.WRType.Read Then InitComponents()
    End Sub

End Class
