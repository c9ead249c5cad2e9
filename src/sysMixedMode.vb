' Models a mixed-mode HVAC system in which each zone has its own member holding a fresh-air fan,
' extract fan, terminal fan, heating and cooling coils, an exchanger and an optional pre-heat
' coil. The Zones setter and AddZone keep Members matched one-to-one with Zones and point each
' zone's System back at this object. Export turns every member into a separate TPD system with its
' own ducts, junctions and controllers. Clone rebuilds the zone list first, then fills the members
' it creates from the source members. The property transfer store is filled from the first member
' and applied back to every member.
Imports TPD
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Public Class sysMixedMode
    Inherits HVACSystem

    ''' <summary>
    ''' Resource lookup used by TypeStr, whose text also prefixes the name of every exported TPD
    ''' system.
    ''' </summary>
    Private rm As System.Resources.ResourceManager = My.Resources.ResourceManager

    <OurCategory("LBL_System"), Browsable(False)>
    Public Overrides ReadOnly Property Type() As tpdxEnums.SystemType
        Get
            Return tpdxEnums.SystemType.sysMixedMode
        End Get
    End Property
    <Browsable(False)>
    Public Overrides ReadOnly Property TypeStr As String
        Get
            ' Localised label; Export builds each system name as this text, " - " and the zone
            ' name.
            Return rm.GetString("LBL_MixedMode")
        End Get
    End Property

    <OurCategory("LBL_System"), Browsable(False)>
    Public Overrides Property Zones() As System.Collections.ObjectModel.Collection(Of Zone)
        Get
            Return ZonesField
        End Get
        Set(ByVal Value As System.Collections.ObjectModel.Collection(Of Zone))
            ' Stored through the base setter first because both loops below read the collection
            ' back through the Zones getter.
            MyBase.Zones = Value
            Dim obsMember As sysMixedModeMember
            ' Runs backwards so Remove does not shift unvisited items: with members for zones A,
            ' B, C and new zones A, C, B's member is removed at x = 1 and x = 0 still points at
            ' A's.
            For x As Integer = Members.Count - 1 To 0 Step -1
                obsMember = Members(x)
                If Not Zones.Contains(obsMember.Zone) Then
                    Members.Remove(obsMember)
                End If
            Next
            Dim found As Boolean
            Dim _z As Zone
            ' Every zone is claimed by this system, and any zone without a member gets a default
            ' one; unlike AddZone, nothing is copied from an existing member. Because the walk is
            ' backwards, zones Z1, Z2 with no members yield Members in the order Z2, Z1.
            For x As Integer = Zones.Count - 1 To 0 Step -1
                _z = Zones(x)
                _z.System = Me
                found = False
                ' Matches by reference, so a member for an equal but different Zone object does
                ' not count.
                For y As Integer = 0 To Members.Count - 1
                    If Members(y).Zone Is _z Then
                        found = True
                        Exit For
                    End If
                Next
                If found = False Then
                    Dim fsm As New sysMixedModeMember(Me)
                    fsm.Zone = _z
                    Members.Add(fsm)
                End If
            Next
        End Set
    End Property

    Public Overrides Sub AddZone(ByVal _zone As Zone)
        ' A zone already in the list is ignored, so a zone never gets a second member.
        If Zones.Contains(_zone) Then Exit Sub
        Zones.Add(_zone)
        _zone.System = Me
        Dim fsm As sysMixedModeMember
        Dim found As Boolean = False
        For y As Integer = 0 To Members.Count - 1
            If Members(y).Zone Is _zone Then
                found = True
                Exit For
            End If
        Next
        If found = False Then
            fsm = New sysMixedModeMember(Me)
            fsm.Zone = _zone
            ' With no existing member the new one keeps its defaults; otherwise every component is
            ' copied from the first member, so new zones inherit the settings of Members.First.
            If Members.Count > 0 Then
                Dim fs As sysMixedModeMember = Members.First
                fsm.Description = fs.Description
                ' These clones get Nothing for all three mapping arguments; the group links are
                ' set afterwards from the source member, and only where it has one.
                fsm.ExtractFan = fs.ExtractFan.Clone(Me, Nothing, Nothing, Nothing)
                fsm.FreshAirFan = fs.FreshAirFan.Clone(Me, Nothing, Nothing, Nothing)
                fsm.TerminalFan = fs.TerminalFan.Clone(Me, Nothing, Nothing, Nothing)
                fsm.HeatingCoil = fs.HeatingCoil.Clone(Me, Nothing, Nothing, Nothing)
                fsm.CoolingCoil = fs.CoolingCoil.Clone(Me, Nothing, Nothing, Nothing)
                fsm.Exchanger = fs.Exchanger.Clone(Me, Nothing, Nothing, Nothing)
                fsm.PreHeatCoil = fs.PreHeatCoil.Clone(Me, Nothing, Nothing, Nothing)
                ' The group object itself is assigned, so the new member and the first member
                ' refer to the same group.
                If Not fs.ExtractFan.ElecGroup Is Nothing Then fsm.ExtractFan.ElecGroup = fs.ExtractFan.ElecGroup
                If Not fs.FreshAirFan.ElecGroup Is Nothing Then fsm.FreshAirFan.ElecGroup = fs.FreshAirFan.ElecGroup
                If Not fs.TerminalFan.ElecGroup Is Nothing Then fsm.TerminalFan.ElecGroup = fs.TerminalFan.ElecGroup
                If Not fs.HeatingCoil.HeatingGroup Is Nothing Then fsm.HeatingCoil.HeatingGroup = fs.HeatingCoil.HeatingGroup
                If Not fs.CoolingCoil.CoolGroup Is Nothing Then fsm.CoolingCoil.CoolGroup = fs.CoolingCoil.CoolGroup
                If Not fs.PreHeatCoil.HeatingGroup Is Nothing Then fsm.PreHeatCoil.HeatingGroup = fs.PreHeatCoil.HeatingGroup
                ' Runs after all components are assigned. The coils are then parented to this
                ' system.
                fsm.InitComponents()
                fsm.HeatingCoil.ParentObject = Me
                fsm.CoolingCoil.ParentObject = Me
                fsm.Zone.System = Me
            End If
            ' Reached for both the copied and the default member, so each new zone gets exactly
            ' one member.
            Members.Add(fsm)
        End If
    End Sub

    Public Overrides Sub Export(ByVal doc As TPD.TPDDoc, ByVal plant As TPD.PlantRoom)
        ' Each member becomes its own TPD system in the plant room, so N zones export as N
        ' systems.
        For Each mm As sysMixedModeMember In Members
            ' Extract flow is overwritten with the fresh-air flow before export, so the two fans
            ' in each exported system share one flow rate; this also changes the member itself.
            mm.ExtractFan.FlowRate = mm.FreshAirFan.FlowRate
            Dim sys As TPD.System = plant.AddSystem
            ' The member takes the new system's GUID, so after export it refers to the exported
            ' system rather than keeping its earlier GUID.
            mm.GUID = sys.GUID
            sys.Multiplicity = mm.Multiplicity
            Dim hc As TPD.HeatingCoil = mm.HeatingCoil.Export(sys, True)
            Dim cc As TPD.CoolingCoil = mm.CoolingCoil.Export(sys, True)
            Dim ex As TPD.Exchanger = mm.Exchanger.Export(sys, True)
            Dim sfan As TPD.Fan = mm.FreshAirFan.Export(sys, True)
            Dim rfan As TPD.Fan = mm.ExtractFan.Export(sys, True)
            Dim tfan As TPD.Fan = mm.TerminalFan.Export(sys, True)
            Dim zon As SystemZone = mm.Zone.Export(sys, True)
            sys.Name = TypeStr & " - " & mm.Zone.Name
            ' From the ducts below: j1 starts the fresh-air path, j2 ends the exhaust path, j3
            ' mixes supply and recirculated air ahead of the cooling coil, and j4 splits the air
            ' leaving the zone.
            Dim j1 As Junction = sys.AddJunction()
            Dim j2 As Junction = sys.AddJunction()
            Dim j3 As Junction = sys.AddJunction()
            Dim j4 As Junction = sys.AddJunction()
            ' contSA and contRA drive the coils. contFFZ, with two chained zone controllers,
            ' drives the three fans. contSP, with two chained differential controllers, drives the
            ' exchanger.
            Dim contSA As TPD.Controller = sys.AddController()
            Dim contRA As TPD.Controller = sys.AddController()

            Dim contFFZ2 As TPD.Controller = sys.AddController()
            Dim contFFZ1 As TPD.Controller = sys.AddController()
            Dim contFFZ As TPD.Controller = sys.AddController()

            Dim contNCV As TPD.Controller = sys.AddController()
            Dim contNCNV As TPD.Controller = sys.AddController()
            Dim contSP As TPD.Controller = sys.AddController()

            ' Fixed layout coordinates: the supply path runs along y≈100 and the return path along
            ' y≈190–200.
            j1.SetPosition(100, 110)
            j2.SetPosition(100, 190)
            j3.SetPosition(360, 100)
            j4.SetPosition(360, 200)
            hc.SetPosition(480, 90)
            cc.SetPosition(440, 90)
            ex.SetPosition(160, 100)
            sfan.SetPosition(240, 100)
            rfan.SetPosition(240, 190)
            tfan.SetPosition(520, 90)
            zon.SetPosition(630, 70)
            contSA.SetPosition(480, 50)
            contRA.SetPosition(440, 50)
            contFFZ2.SetPosition(600, 140)
            contFFZ1.SetPosition(600, 170)
            contFFZ.SetPosition(560, 140)
            contNCV.SetPosition(150, 280)
            contNCNV.SetPosition(380, 280)
            contSP.SetPosition(265, 250)

            'directions
            rfan.SetDirection(tpdDirection.tpdDirLeft)
            ' Return-path items sit to the left of what feeds them (j4 at x 360, rfan at 240, j2
            ' at 100), so they face left.
            j2.SetDirection(tpdDirection.tpdDirLeft)
            j4.SetDirection(tpdDirection.tpdDirLeft)

            Dim d As Duct
            ' d is always the duct entering exchanger port 1, whether it comes from the pre-heat
            ' coil or straight from j1; contNCV later senses it.
            If mm.PreHeatCoil.Enabled Then
                Dim prehc As TPD.HeatingCoil = mm.PreHeatCoil.Export(sys, True)
                prehc.SetPosition(130, 100)
                sys.AddDuct(j1, 1, prehc, 1)
                d = sys.AddDuct(prehc, 1, ex, 1)
            Else
                d = sys.AddDuct(j1, 1, ex, 1)
            End If
            sys.AddDuct(ex, 1, sfan, 1)



            sys.AddDuct(sfan, 1, j3, 1)
            Dim dj4toCC As Duct = sys.AddDuct(j3, 1, cc, 1)
            Dim ductCCtoHC As Duct = sys.AddDuct(cc, 1, hc, 1)
            sys.AddDuct(hc, 1, tfan, 1)
            sys.AddDuct(tfan, 1, zon, 1)
            Dim dzoneTodj3 As Duct = sys.AddDuct(zon, 1, j4, 1)
            ' Recirculation: part of the air leaving the zone goes from j4 back into j3 and mixes
            ' with the supply.
            Dim dj4toj3 As Duct = sys.AddDuct(j4, 1, j3, 1)
            ' This duct starts at j4, not j3, and carries extract air to the return fan.
            Dim dj3toRfan As Duct = sys.AddDuct(j4, 1, rfan, 1)
            ' Extract air enters the exchanger on its second port, so fresh air (port 1) and
            ' extract air (port 2) pass through the same exchanger.
            Dim dRfantocex As Duct = sys.AddDuct(rfan, 1, ex, 2)


            ' Exchanger port 2 outlet goes to j2, ending the exhaust path.
            Dim dexToj2 As Duct = sys.AddDuct(ex, 2, j2, 1)

            ' Two bend points take the zone-to-j4 duct right of the zone (x 730) and down to the
            ' return level.
            dzoneTodj3.AddNode(730, 100)
            dzoneTodj3.AddNode(730, 210)

            'CoolCoil = RA
            'HeatCoil = SA

            Dim cptSAResult As TPD.ControlArc = contRA.AddControlArc(cc)
            ' contSA drives the heating coil, and contRA (line above) drives the cooling coil;
            ' both sense the zone through port 1.
            Dim cptRAResult As TPD.ControlArc = contSA.AddControlArc(hc)
            ' contSP positions the exchanger and combines two chained differential controllers.
            Dim cptNCV As TPD.ControlArc = contSP.AddControlArc(ex)

            Dim caLinkNCV As TPD.ControlArc = contSP.AddChainArc(contNCV)

            Dim caLinkNCNV As TPD.ControlArc = contSP.AddChainArc(contNCNV)
            Dim saResult As TPD.SensorArc = contRA.AddSensorArcToComponent(zon, 1)
            Dim raResult As TPD.SensorArc = contSA.AddSensorArcToComponent(zon, 1)
            ' contNCV compares the fresh air entering the exchanger (d) with the extract air
            ' entering it. contNCNV compares the air leaving the cooling coil with the air
            ' entering it from j3.
            Dim contNCVSensor1 As TPD.SensorArc = contNCV.AddSensorArc(d)
            Dim contNCVSensor2 As TPD.SensorArc = contNCV.AddSensorArc(dRfantocex)
            Dim contNCNVSensor1 As TPD.SensorArc = contNCNV.AddSensorArc(ductCCtoHC)
            Dim contNCNVSensor2 As TPD.SensorArc = contNCNV.AddSensorArc(dj4toCC)

            'Zone temp control. 
            'Fan on and off
            Dim ccpt1 As TPD.ControlArc = contFFZ.AddControlArc(sfan)
            ' contFFZ drives the supply, return and terminal fans together. Its inputs are its two
            ' chained controllers, both sensing the zone.
            Dim ccpt2 As TPD.ControlArc = contFFZ.AddControlArc(rfan)
            Dim ccpt3 As TPD.ControlArc = contFFZ.AddControlArc(tfan)
            Dim caLinkFF2 As TPD.ControlArc = contFFZ.AddChainArc(contFFZ2)
            Dim caLinkFF1 As TPD.ControlArc = contFFZ.AddChainArc(contFFZ1)

            Dim rfz2 As TPD.SensorArc = contFFZ2.AddSensorArcToComponent(zon, 1)
            Dim rfz As TPD.SensorArc = contFFZ1.AddSensorArcToComponent(zon, 1)

            ' Both chain heads (contFFZ and contSP) are position controllers. The proportional
            ' controllers below all use band 1 with output limited to 0..1.
            contFFZ.ControlType = tpdControlType.tpdControlPosition
            contRA.Band = 1
            contRA.ControlType = tpdControlType.tpdControlProportional
            contRA.Gradient = 1
            contRA.Max = 1
            contRA.Min = 0
            contRA.SensorArc1 = saResult
            contRA.SensorType = tpdSensorType.tpdSensArcVar
            contRA.SensorPresetType = tpdSensorPresetType.tpsZoneNonLinearControl
            contSA.Band = 1
            contSA.ControlType = tpdControlType.tpdControlProportional
            ' Gradient has the opposite sign to contRA's, and the preset type differs (AHU
            ' temperature instead of zone non-linear control).
            contSA.Gradient = -1
            contSA.Max = 1
            contSA.Min = 0
            contSA.SensorArc1 = raResult
            contSA.SensorType = tpdSensorType.tpdSensArcVar
            contSA.SensorPresetType = tpdSensorPresetType.tpsZoneAHUTemp
            contFFZ1.Band = 1
            contFFZ1.ControlType = tpdControlType.tpdControlProportional
            contFFZ1.Gradient = 1
            contFFZ1.Max = 1
            contFFZ1.Min = 0
            contFFZ1.SensorArc1 = rfz
            contFFZ1.SensorType = tpdSensorType.tpdSensArcVar
            contFFZ1.SensorPresetType = tpdSensorPresetType.tpsZoneNonLinearControl
            contFFZ2.Band = 1
            contFFZ2.ControlType = tpdControlType.tpdControlProportional
            ' Mirrors the contSA/contRA pair: contFFZ2 has gradient -1 with the AHU temperature
            ' preset, and contFFZ1 has +1 with the zone non-linear preset.
            contFFZ2.Gradient = -1
            contFFZ2.Max = 1
            contFFZ2.Min = 0
            contFFZ2.SensorArc1 = rfz2
            contFFZ2.SensorType = tpdSensorType.tpdSensArcVar
            contFFZ2.SensorPresetType = tpdSensorPresetType.tpsZoneAHUTemp


            contSP.ControlType = tpdControlType.tpdControlPosition
            contNCV.ControlType = tpdControlType.tpdControlDifferential
            ' contNCV works on a differential setpoint of 1 and contNCNV on 0. Both take their
            ' difference between SensorArc1 and SensorArc2.
            contNCV.Setpoint = 1
            contNCV.Band = 1
            contNCV.Gradient = 1
            contNCV.Max = 1
            contNCV.Min = 0
            contNCV.SensorArc1 = contNCVSensor1
            contNCV.SensorArc2 = contNCVSensor2
            contNCV.SensorType = tpdSensorType.tpdSensArcDiff
            contNCNV.ControlType = tpdControlType.tpdControlDifferential
            contNCNV.Setpoint = 0
            contNCNV.Band = 1
            contNCNV.Gradient = 1
            contNCNV.Max = 1
            contNCNV.Min = 0
            contNCNV.SensorArc1 = contNCNVSensor1
            contNCNV.SensorArc2 = contNCNVSensor2
            contNCNV.SensorType = tpdSensorType.tpdSensArcDiff

            ' Day types are indexed from 1. Every controller gets every calendar day type, and a
            ' calendar with no day types leaves all of them without any.
            For x As Integer = 1 To doc.EnergyCentre.GetCalendar.GetDayTypeCount
                Dim dt As TPD.PlantDayType = doc.EnergyCentre.GetCalendar.GetDayType(x)
                contSA.AddDayType(dt)
                contRA.AddDayType(dt)
                contFFZ2.AddDayType(dt)
                contFFZ1.AddDayType(dt)
                contFFZ.AddDayType(dt)

                contNCV.AddDayType(dt)
                contNCNV.AddDayType(dt)
                contSP.AddDayType(dt)
            Next

            ' For the UKBR Studio client none of the sized-flow settings are written, so the fans
            ' keep the flow types set by their own Export.
            If tpdxGlobals.LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then
                ' A sized terminal fan makes the zone size its flow, and the member's SizingDeltaT
                ' is used for both size values.
                If mm.TerminalFan.FanType = tpdxEnums.FanType.Sized Then
                    tfan.DesignFlowType = tpdFlowRateType.tpdFlowRateSize
                    zon.FlowRate.SizeValue1 = mm.TerminalFan.SizingDeltaT
                    zon.FlowRate.SizeValue2 = mm.TerminalFan.SizingDeltaT
                End If

                'supply fan flow rate is sized by the sizing system
                If mm.FreshAirFan.FanType = tpdxEnums.FanType.Sized Then
                    sfan.DesignFlowType = tpdFlowRateType.tpdFlowRateSizeOASys
                    ' The return fan gets the same sizing type as the supply fan, matching the
                    ' equal flow rates set at the top of the loop.
                    rfan.DesignFlowType = tpdFlowRateType.tpdFlowRateSizeOASys
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' The zones dictionary must hold every current zone's GUID, or the lookup below throws.
    ''' Setting Zones creates default members, and each one is then filled from the source member
    ''' with the same zone GUID.
    ''' </summary>
    Public Overrides Function Clone(ByVal zones As System.Collections.Generic.Dictionary(Of String, Zone), ByVal grps As System.Collections.Generic.Dictionary(Of BaseGroup, BaseGroup), ByVal dcs As System.Collections.Generic.Dictionary(Of DesignCondition, DesignCondition)) As HVACSystem
        Dim sys As New sysMixedMode
        sys.Description = Description
        sys.Multiplicity = Multiplicity
        sys.Name = Name
        ' The GUID is copied unchanged, so the clone keeps the source system's identity.
        sys.GUID = GUID
        sys.ExcludeFromExport = ExcludeFromExport
        Dim zcollection As New Collection(Of Zone)
        For Each z As Zone In Me.Zones
            zcollection.Add(zones(z.GUID))
        Next
        ' Goes through the Zones setter, which creates one member per zone and points each zone's
        ' System at the new system.
        sys.Zones = zcollection
        Dim fsm As sysMixedModeMember
        Dim srcfsm As sysMixedModeMember
        For Each fsm In sys.Members
            srcfsm = FindMemberByGUID(fsm.Zone.GUID)
            fsm.Description = srcfsm.Description
            ' Unlike AddZone, these clones receive the design-condition and group maps, so copied
            ' components can be mapped onto the new copies of conditions and groups.
            fsm.ExtractFan = srcfsm.ExtractFan.Clone(sys, Nothing, dcs, grps)
            fsm.FreshAirFan = srcfsm.FreshAirFan.Clone(sys, Nothing, dcs, grps)
            fsm.TerminalFan = srcfsm.TerminalFan.Clone(sys, Nothing, dcs, grps)
            fsm.HeatingCoil = srcfsm.HeatingCoil.Clone(sys, Nothing, dcs, grps)
            fsm.CoolingCoil = srcfsm.CoolingCoil.Clone(sys, Nothing, dcs, grps)
            fsm.Exchanger = srcfsm.Exchanger.Clone(sys, Nothing, dcs, grps)
            fsm.PreHeatCoil = srcfsm.PreHeatCoil.Clone(sys, Nothing, dcs, grps)
            ' Same order as in AddZone: initialise components, then parent the coils and the zone
            ' to the new system.
            fsm.InitComponents()
            fsm.HeatingCoil.ParentObject = sys
            fsm.CoolingCoil.ParentObject = sys
            fsm.Zone.System = sys
        Next
        ' RegsObject is cloned only when present; otherwise the clone keeps its own default.
        If Not RegsObject Is Nothing Then
            sys.RegsObject = RegsObject.Clone()
        End If
        Return sys
    End Function

    Public Overrides Sub UpdatePropertyTransferStore()
        Try
            ' Only the first member is read, so the store reflects Members(0) alone. Any exception
            ' in the block, such as from an empty Members, falls back to the base implementation.
            Dim fsm As sysMixedModeMember = Members(0)
            PropertyTransferStore.SupplyFanSet = True
            PropertyTransferStore.SupplyFanSFP = fsm.FreshAirFan.SFP
            PropertyTransferStore.SupplyFanHeatGain = fsm.FreshAirFan.HeatGainFactor
            PropertyTransferStore.ExtractFanSet = True
            PropertyTransferStore.ExtractFanSFP = fsm.ExtractFan.SFP
            PropertyTransferStore.ExtractFanHeatGain = fsm.ExtractFan.HeatGainFactor
            PropertyTransferStore.ExchangerSet = True
            PropertyTransferStore.ExchangerSensEff = fsm.Exchanger.SensibleEfficiency
            PropertyTransferStore.ExchangerLateEff = fsm.Exchanger.LatentEfficiency
            PropertyTransferStore.TerminalFanSet = True
            ' Only the flow field matching the fan type is written, and a Sized fan writes none of
            ' the three. FanType itself is stored below, so Apply can restore it.
            If fsm.TerminalFan.FanType = tpdxEnums.FanType.AirChangesPerHour Then
                PropertyTransferStore.TerminalFanFlowRateACH = fsm.TerminalFan.FlowRateACH
            ElseIf fsm.TerminalFan.FanType = tpdxEnums.FanType.LitrePerSecPerMetreSq Then
                PropertyTransferStore.TerminalFanFlowPerArea = fsm.TerminalFan.FlowRatePerMetreSq
            ElseIf fsm.TerminalFan.FanType <> tpdxEnums.FanType.Sized Then
                PropertyTransferStore.TerminalFanFlowRate = fsm.TerminalFan.FlowRate
            End If
            PropertyTransferStore.TerminalFanSFP = fsm.TerminalFan.SFP
            PropertyTransferStore.TerminalFanHeatGain = fsm.TerminalFan.HeatGainFactor
            PropertyTransferStore.TerminalFanFlowSizeType = fsm.TerminalFan.FanType
            ' Runs last, after every field has been filled.
            If tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
                PropertyTransferStore.AmendForUKBR()
            End If
        Catch ex As Exception
            MyBase.UpdatePropertyTransferStore()
        End Try
    End Sub

    ''' <summary>
    ''' Writes the store to every member, and only for component groups whose Set flag is true. If
    ''' an exception occurs partway, earlier members keep their new values before the base version
    ''' runs.
    ''' </summary>
    Public Overrides Sub ApplyPropertyTransferStore()
        Try
            Dim pts As PropertyTransferStore = PropertyTransferStore
            If pts.SupplyFanSet Then
                For Each fsm As sysMixedModeMember In Members
                    fsm.FreshAirFan.SFP = pts.SupplyFanSFP
                    fsm.FreshAirFan.HeatGainFactor = pts.SupplyFanHeatGain
                Next
            End If
            If pts.ExtractFanSet Then
                For Each fsm As sysMixedModeMember In Members
                    fsm.ExtractFan.SFP = pts.ExtractFanSFP
                    fsm.ExtractFan.HeatGainFactor = pts.ExtractFanHeatGain
                Next
            End If
            If pts.ExchangerSet Then
                For Each fsm As sysMixedModeMember In Members
                    fsm.Exchanger.SensibleEfficiency = pts.ExchangerSensEff
                    fsm.Exchanger.LatentEfficiency = pts.ExchangerLateEff
                Next
            End If
            If pts.TerminalFanSet Then
                For Each fsm As sysMixedModeMember In Members
                    fsm.TerminalFan.SFP = pts.TerminalFanSFP
                    ' A zero value counts as not set and is skipped. For example, a store holding
                    ' ACH 4 and zero for both other flows changes only FlowRateACH, so a stored
                    ' zero never clears a member's existing flow.
                    If pts.TerminalFanFlowRateACH <> 0 Then
                        fsm.TerminalFan.FlowRateACH = pts.TerminalFanFlowRateACH
                    End If
                    If pts.TerminalFanFlowRate <> 0 Then
                        fsm.TerminalFan.FlowRate = pts.TerminalFanFlowRate
                    End If
                    If pts.TerminalFanFlowPerArea <> 0 Then
                        fsm.TerminalFan.FlowRatePerMetreSq = pts.TerminalFanFlowPerArea
                    End If
                    fsm.TerminalFan.HeatGainFactor = pts.TerminalFanHeatGain
                    ' The fan type is applied after the flow values, so the flow that matters
                    ' under the new type has already been written.
                    fsm.TerminalFan.FanType = pts.TerminalFanFlowSizeType
                Next
            End If
        Catch ex As Exception
            MyBase.ApplyPropertyTransferStore()
        End Try
    End Sub

    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        MyBase.Serialise(node)
        If node.Type = XmlWrapper.WRType.Read Then
            ' On read, components are re-initialised only after the base class has loaded the
            ' node; writing leaves them untouched.
            InitComponents()
        End If
    End Sub
End Class
