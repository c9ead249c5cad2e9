' Models a constant-air-volume rooftop HVAC system with one member per zone, and turns it into a
' TPD plant-room system. Each member holds its own fans, coils, exchanger, optimiser and preheat
' coil. The Zones setter and AddZone keep Members in step with Zones, adding a member for each
' zone that lacks one and pointing each zone back at this system. Export picks a layout by launch
' client: ExportUKBR builds a separate TPD system with its own controllers for every member, while
' ExportOther builds one template from the first member, replicates it as a component group and
' then exports each member's values into its copy. Clone rebuilds members through the Zones setter
' before copying components, and the property-transfer methods read from the first member and
' write to all members.
Imports System.ComponentModel
Imports EDSL.Controls
Imports TPDx.GlobalVariables
Imports TPDx.Base
Imports TPDx.ProjectFile
Imports TPDx.Systems
Imports TPDx.Systems.Fans
Imports TPDx.Systems.Coils
Imports TPDx.Serialisation
Imports TPDx.Systems.FuelSource
Imports TPDx.Systems.Zones
Imports TPDx.Systems.DesignConditions
''' <summary>
''' Every entry in Members is cast to sysCAVRooftopMember throughout, so the class relies on only
''' that member type being present; AddZone and the Zones setter create only that type.
''' </summary>
Public Class sysCAVRooftop

    Inherits HVACSystem

    ''' <summary>
    ''' Resource lookup for localised labels; TypeStr reads LBL_CAV from it, so exported system
    ''' names follow the UI language.
    ''' </summary>
    Private rm As System.Resources.ResourceManager = My.Resources.ResourceManager

#Region " Properties "

#Region " Read-only "

    ''' <summary>
    ''' Fixed identifier of this system kind; Browsable(False) keeps it out of the property grid.
    ''' </summary>
    <Browsable(False), OurCategory("LBL_System")> _
    Public Overrides ReadOnly Property Type() As tpdxEnums.SystemType
        Get
            Return tpdxEnums.SystemType.sysCAVRooftop
        End Get
    End Property

    <Browsable(False)> _
    Public Overrides ReadOnly Property TypeStr() As String
        Get
            Return rm.GetString("LBL_CAV")
        End Get
    End Property

#End Region

    ''' <summary>
    ''' The getter returns the backing field directly. The setter also reconciles Members: it drops
    ''' members whose zone is gone, creates members for new zones and points every zone at this
    ''' system.
    ''' </summary>
    <OurCategory("LBL_System"), Browsable(False)> _
    Public Overrides Property Zones() As System.Collections.ObjectModel.Collection(Of Zone)
        Get
            Return ZonesField
        End Get
        Set(ByVal Value As System.Collections.ObjectModel.Collection(Of Zone))
            ' The base assignment runs first so that the pruning and adding loops below read Zones
            ' after the new value is in place.
            MyBase.Zones = Value

            'Delete any members whose zones are not in Zones 
            For i As Integer = Members.Count - 1 To 0 Step -1
                ' The loop walks backwards so removing a member does not shift indices still to be
                ' visited; with three members, removing index 2 leaves indices 1 and 0 where they
                ' were.
                Dim member As sysCAVRooftopMember = CType(Members.Item(i), sysCAVRooftopMember)
                If Not Zones.Contains(member.Zone) Then Members.Remove(member)
            Next
            Dim newMember As sysCAVRooftopMember
            Dim isunique As Boolean
            Dim z As Zone
            For i As Integer = Zones.Count - 1 To 0 Step -1
                z = Zones.Item(i)
                ' Every zone is reassigned to this system, including zones that already had a
                ' member, so a zone taken from another system ends up pointing here.
                z.System = Me
                ' isunique becomes True when some member already references this zone by identity
                ' (Is), which means no new member is needed.
                isunique = False
                For j As Integer = 0 To Members.Count - 1
                    If Members(j).Zone Is z Then
                        isunique = True
                        Exit For
                    End If
                Next
                If Not isunique Then
                    ' Members created here keep whatever components the sysCAVRooftopMember
                    ' constructor gives them; unlike AddZone, nothing is copied from an existing
                    ' member.
                    newMember = New sysCAVRooftopMember(Me)
                    newMember.Zone = z
                    Members.Add(newMember)
                End If
            Next
        End Set
    End Property

    ''' <summary>
    ''' Adds one zone and returns at once if it is already in Zones. The new zone gets a member
    ''' whose components are copied from the first existing member, so it starts with the same plant
    ''' settings.
    ''' </summary>
    Public Overrides Sub AddZone(ByVal _zone As Zone)
        If Zones.Contains(_zone) Then Return
        Zones.Add(_zone)
        _zone.System = Me
        ' unique is True when a member already refers to this zone, in which case no member is
        ' added.
        Dim unique As Boolean = False
        For i As Integer = 0 To Members.Count - 1
            If Members(i).Zone Is _zone Then
                unique = True
                Exit For
            End If
        Next
        If Not unique Then
            Dim member As New sysCAVRooftopMember(Me)
            member.Zone = _zone
            ' With no existing members there is nothing to copy, and the new member keeps its
            ' constructor defaults.
            If Members.Count > 0 Then
                Dim m As sysCAVRooftopMember = CType(Members.First, sysCAVRooftopMember)
                member.Description = m.Description
                ' Components are cloned with this system as owner and no zone, design-condition or
                ' group maps, so each one is a separate object from the first member's.
                member.ExtractFan = CType(m.ExtractFan.Clone(Me, Nothing, Nothing, Nothing), compFan)
                member.FreshAirFan = CType(m.FreshAirFan.Clone(Me, Nothing, Nothing, Nothing), compFan)
                member.HeatingCoil = CType(m.HeatingCoil.Clone(Me, Nothing, Nothing, Nothing), compHeatCoil)
                member.CoolingCoil = CType(m.CoolingCoil.Clone(Me, Nothing, Nothing, Nothing), compCoolCoil)
                member.Exchanger = CType(m.Exchanger.Clone(Me, Nothing, Nothing, Nothing), compExchanger)
                member.Optimiser = CType(m.Optimiser.Clone(Me, Nothing, Nothing, Nothing), compOptimiser)
                member.PreHeatCoil = CType(m.PreHeatCoil.Clone(Me, Nothing, Nothing, Nothing), compPreHeat)

                ' Groups are not cloned. The new member's fans and coils are linked to the same
                ' group objects as the first member, and only where the first member has one set.
                If m.ExtractFan.ElecGroup IsNot Nothing Then member.ExtractFan.ElecGroup = m.ExtractFan.ElecGroup
                If m.FreshAirFan.ElecGroup IsNot Nothing Then member.FreshAirFan.ElecGroup = m.FreshAirFan.ElecGroup
                If m.HeatingCoil.HeatingGroup IsNot Nothing Then member.HeatingCoil.HeatingGroup = m.HeatingCoil.HeatingGroup
                If m.CoolingCoil.CoolGroup IsNot Nothing Then member.CoolingCoil.CoolGroup = m.CoolingCoil.CoolGroup
                If m.PreHeatCoil.HeatingGroup IsNot Nothing Then member.PreHeatCoil.HeatingGroup = m.PreHeatCoil.HeatingGroup

                ' InitComponents runs after every component is assigned; the coil ParentObject
                ' links are set after it, so those two assignments are the final values.
                member.InitComponents()

                member.HeatingCoil.ParentObject = Me
                member.CoolingCoil.ParentObject = Me

                member.Zone.System = Me

            End If
            ' The member is added whether or not components were copied into it.
            Members.Add(member)

        End If

    End Sub

    ''' <summary>
    ''' Chooses the export layout by launch client: one TPD system per member for UK BR Studio,
    ''' otherwise a single grouped system.
    ''' </summary>
    Public Overrides Sub Export(ByVal doc As TPD.TPDDoc, ByVal plant As TPD.PlantRoom)
        If tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
            ExportUKBR(doc, plant)
        Else
            ExportOther(doc, plant)
        End If

    End Sub

    ''' <summary>
    ''' Builds a complete TPD system for each member in turn. Each system gets the member's own
    ''' exported components, seven fixed controllers plus an optional mixing-box controller, and
    ''' duct and control wiring laid out at fixed diagram coordinates.
    ''' </summary>
    Public Sub ExportUKBR(ByVal doc As TPD.TPDDoc, ByVal plant As TPD.PlantRoom)
        For Each cMember As sysCAVRooftopMember In Members
            ' This fudge is a bit naughty, but should help to ensure the performance is right for UK BR purposes
            cMember.ExtractFan.FlowRate = cMember.FreshAirFan.FlowRate
            ' These assignments change the member itself before export, so afterwards its extract
            ' fan flow and optimiser maximum fresh air stay equal to the fresh air fan flow.
            cMember.Optimiser.MaxFreshAir = cMember.FreshAirFan.FlowRate
            ' Create System
            Dim tpdSys As TPD.System = plant.AddSystem
            ' Each member records the GUID of its own TPD system, tying members one-to-one to
            ' exported systems.
            cMember.GUID = tpdSys.GUID
            tpdSys.Multiplicity = cMember.Multiplicity
            ' tpdCont is typed Object, so its calls are late bound; it stays Nothing unless the
            ' mixing-box test below creates it.
            Dim tpdCont As Object = Nothing
            tpdSys.Name = TypeStr & " - " & cMember.Zone.Name
            ' Create plant components
            ' Sup1 and Fan3 are straight off the mixing box - always exist
            Dim tpdJunction13 As TPD.Junction = tpdSys.AddJunction
            Dim tpdJunction33 As TPD.Junction = tpdSys.AddJunction
            ' Passing the system with True makes each component's Export return a new TPD
            ' component, which these casts rely on; ExportOther instead passes an existing group
            ' component with False.
            Dim tpdOpt As TPD.Optimiser = CType(cMember.Optimiser.Export(tpdSys, True), TPD.Optimiser)
            Dim tpdJunction23 As TPD.Junction = tpdSys.AddJunction

            Dim tpdHc As TPD.HeatingCoil = CType(cMember.HeatingCoil.Export(tpdSys, True), TPD.HeatingCoil)
            Dim tpdCc As TPD.CoolingCoil = CType(cMember.CoolingCoil.Export(tpdSys, True), TPD.CoolingCoil)
            Dim tpdHrc As TPD.Exchanger = CType(cMember.Exchanger.Export(tpdSys, True), TPD.Exchanger)
            Dim tpdFanS As TPD.Fan = CType(cMember.FreshAirFan.Export(tpdSys, True), TPD.Fan)
            Dim tpdFanR As TPD.Fan = CType(cMember.ExtractFan.Export(tpdSys, True), TPD.Fan)
            Dim tpdZone As TPD.SystemZone = cMember.Zone.Export(tpdSys, True)
            ' Create controllers
            Dim tpdControllerSc As TPD.Controller = tpdSys.AddController
            Dim tpdControllerSpC As TPD.Controller = tpdSys.AddController
            Dim tpdControllerUp As TPD.Controller = tpdSys.AddController
            Dim tpdControllerReh As TPD.Controller = tpdSys.AddController
            Dim tpdControllerC As TPD.Controller = tpdSys.AddController
            Dim tpdControllerRec As TPD.Controller = tpdSys.AddController
            Dim tpdControllerHrc As TPD.Controller = tpdSys.AddController
            ' Position plant components
            tpdJunction13.SetPosition(100, 110)
            ' These SetPosition and AddNode coordinates only place items on the schematic;
            ' ExportOther repeats the same values so both layouts draw alike.
            tpdJunction33.SetPosition(100, 190)
            tpdOpt.SetPosition(260, 100)
            tpdJunction23.SetPosition(260, 200)
            tpdHc.SetPosition(380, 100)
            tpdCc.SetPosition(330, 100)
            tpdHrc.SetPosition(160, 100)
            tpdFanS.SetPosition(450, 100)
            tpdFanR.SetPosition(400, 240)
            tpdZone.SetPosition(630, 80)
            ' Position controllers
            tpdControllerSc.SetPosition(590, 170)
            tpdControllerSpC.SetPosition(590, 210)
            tpdControllerUp.SetPosition(350, 40)
            tpdControllerReh.SetPosition(430, 150)
            tpdControllerC.SetPosition(430, 190)
            tpdControllerRec.SetPosition(380, 150)
            tpdControllerHrc.SetPosition(330, 190)
            ' Set any component directions
            tpdFanR.SetDirection(TPD.tpdDirection.dirLeft)
            ' The return-side items face left or right so the extract path draws back from the
            ' zone towards the junctions.
            tpdJunction33.SetDirection(TPD.tpdDirection.dirLeft)
            tpdJunction23.SetDirection(TPD.tpdDirection.dirRight)

            ' Add preheat where necessary
            If cMember.PreHeatCoil.Enabled Then
                Dim tpdPre As TPD.HeatingCoil = CType(cMember.PreHeatCoil.Export(tpdSys, True), TPD.HeatingCoil)
                tpdPre.SetPosition(130, 100)
                ' Supply air runs junction13, optional preheat, exchanger port 1, optimiser port
                ' 1, cooling coil, heating coil, supply fan and then the zone; the preheat branch
                ' only inserts a coil before the exchanger.
                tpdSys.AddDuct(tpdJunction13, 1, tpdPre, 1)
                tpdSys.AddDuct(tpdPre, 1, tpdHrc, 1)
            Else
                tpdSys.AddDuct(tpdJunction13, 1, tpdHrc, 1)
            End If
            tpdSys.AddDuct(tpdHrc, 1, tpdOpt, 1)
            tpdSys.AddDuct(tpdOpt, 1, tpdCc, 1)
            tpdSys.AddDuct(tpdCc, 1, tpdHc, 1)
            ' Create ducts
            Dim tpdDn1 As TPD.Duct = tpdSys.AddDuct(tpdHc, 1, tpdFanS, 1)
            ' tpdDn1 (after the heating coil) and tpdDn2 (after the supply fan) are kept in
            ' variables because sensor arcs attach to them below.
            Dim tpdDn2 As TPD.Duct = tpdSys.AddDuct(tpdFanS, 1, tpdZone, 1)
            Dim tpdDn3 As TPD.Duct = tpdSys.AddDuct(tpdZone, 1, tpdFanR, 1)
            ' Extract air returns through the extract fan to junction23, which feeds both
            ' exchanger port 2 and optimiser port 2; exchanger port 2 then leads on to junction33.
            Dim tpdDn4 As TPD.Duct = tpdSys.AddDuct(tpdFanR, 1, tpdJunction23, 1)
            tpdDn4.AddNode(270, 250)
            tpdSys.AddDuct(tpdJunction23, 1, tpdHrc, 2)
            tpdSys.AddDuct(tpdJunction23, 1, tpdOpt, 2)
            tpdSys.AddDuct(tpdHrc, 2, tpdJunction33, 1)

            ' Fudge ducts
            tpdDn3.AddNode(730, 110)
            ' The two extra nodes route the zone-to-extract-fan duct around the right of the zone
            ' on the diagram.
            tpdDn3.AddNode(730, 260)

            ' Add control arcs
            Dim tpdCa11 As TPD.ControlArc = tpdControllerUp.AddControlArc(tpdHrc)
            ' The Up controller drives the exchanger. The Hrc controller drives the cooling coil
            ' and chains the C and SpC controllers. The Rec controller drives the heating coil and
            ' chains the Reh and Sc controllers.
            Dim tpdCa12 As TPD.ControlArc = tpdControllerHrc.AddControlArc(tpdCc)
            Dim tpdCa16 As TPD.ControlArc = tpdControllerHrc.AddChainArc(tpdControllerC)
            Dim tpdCa20 As TPD.ControlArc = tpdControllerHrc.AddChainArc(tpdControllerSpC)
            Dim tpdCa13 As TPD.ControlArc = tpdControllerRec.AddControlArc(tpdHc)
            Dim tpdCa15 As TPD.ControlArc = tpdControllerRec.AddChainArc(tpdControllerReh)
            Dim tpdCa17 As TPD.ControlArc = tpdControllerRec.AddChainArc(tpdControllerSc)
            ' Add sensor arcs
            Dim tpdSa2 As TPD.SensorArc = tpdControllerReh.AddSensorArc(tpdDn2)
            ' Both temperature controllers sense the duct after the supply fan. Up senses the duct
            ' between the heating coil and the fan, and Sc and SpC sense the zone itself.
            Dim tpdSa3 As TPD.SensorArc = tpdControllerC.AddSensorArc(tpdDn2)
            Dim tpdSa14 As TPD.SensorArc = tpdControllerUp.AddSensorArc(tpdDn1)
            Dim tpdSa18 As TPD.SensorArc = tpdControllerSc.AddSensorArcToComponent(tpdZone, 1)
            Dim tpdSa19 As TPD.SensorArc = tpdControllerSpC.AddSensorArcToComponent(tpdZone, 1)
            ' Position control arc nodes
            tpdCa11.AddNode(180, 50)
            tpdSa14.AddNode(425, 50)
            tpdCa13.AddNode(390, 160)
            tpdCa15.AddNode(390, 160)
            tpdCa17.AddNode(390, 180)
            tpdSa2.AddNode(570, 160)
            tpdSa18.AddNode(645, 180)
            tpdCa12.AddNode(340, 200)
            tpdCa16.AddNode(340, 200)
            tpdCa20.AddNode(340, 220)
            tpdSa3.AddNode(570, 200)
            tpdSa19.AddNode(645, 220)
            ' Set controller properties
            tpdControllerRec.ControlType = TPD.tpdControlType.ctlReverseProportional
            ' Only the control type is set on the two chain-head controllers; they get no sensor
            ' arc of their own in this method.
            tpdControllerHrc.ControlType = TPD.tpdControlType.ctlReverseProportional
            tpdControllerC.Band = 1.0
            tpdControllerC.ControlType = TPD.tpdControlType.ctlProportional
            tpdControllerC.Gradient = 1
            tpdControllerC.Max = 1
            tpdControllerC.Min = 0
            tpdControllerC.SensorArc1 = tpdSa3
            tpdControllerC.SensorType = TPD.tpdSensorType.sensorTemperature
            ' The cooling setpoint is the zone upper limit less the cooling coil temperature
            ' difference; an upper limit of 24 with DeltaT 8 gives 16.
            tpdControllerC.Setpoint = cMember.Zone.UpperLimit - cMember.CoolingCoil.DeltaT
            tpdControllerSpC.Band = 1.0
            tpdControllerSpC.ControlType = TPD.tpdControlType.ctlProportional
            tpdControllerSpC.Gradient = 1
            tpdControllerSpC.Max = 1
            tpdControllerSpC.Min = 0
            tpdControllerSpC.SensorArc1 = tpdSa19
            tpdControllerSpC.SensorType = TPD.tpdSensorType.sensorPressure
            tpdControllerSpC.SensorPresetType = TPD.tpdSensorPresetType.presetDDeltaP
            tpdControllerReh.Band = 1.0
            tpdControllerReh.ControlType = TPD.tpdControlType.ctlProportional
            ' Gradient -1, against +1 on the cooling controller, reverses the response, so reheat
            ' output rises as the sensed temperature falls.
            tpdControllerReh.Gradient = -1
            tpdControllerReh.Max = 1
            tpdControllerReh.Min = 0
            tpdControllerReh.SensorArc1 = tpdSa2
            tpdControllerReh.SensorType = TPD.tpdSensorType.sensorTemperature
            ' The heating setpoint is the zone lower limit plus the heating coil temperature
            ' difference; 20 plus 10 gives 30.
            tpdControllerReh.Setpoint = cMember.Zone.LowerLimit + cMember.HeatingCoil.DeltaT
            tpdControllerSc.Band = 1.0
            tpdControllerSc.ControlType = TPD.tpdControlType.ctlProportional
            tpdControllerSc.Gradient = -1
            tpdControllerSc.Max = 1
            tpdControllerSc.Min = 0
            tpdControllerSc.SensorArc1 = tpdSa18
            tpdControllerSc.SensorType = TPD.tpdSensorType.sensorPressure
            tpdControllerSc.SensorPresetType = TPD.tpdSensorPresetType.presetSDeltaP
            tpdControllerUp.ControlType = TPD.tpdControlType.ctlReverseComparator
            tpdControllerUp.Setpoint = 0
            tpdControllerUp.SensorArc1 = tpdSa14

            ' If using a mixing box - then the controllers, control arcs and sec duct are not present
            If Not (tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio And cMember.Optimiser.Behaviour = tpdxEnums.MixingBoxType.MixingBox) Then
                tpdCont = tpdSys.AddController
                tpdCont.SetPosition(350, 70)
                Dim tpdCa7 As TPD.ControlArc = CType(tpdCont.AddControlArc(tpdOpt), TPD.ControlArc)
                tpdCa7.AddNode(290, 80)
                Dim tpdSa10 As TPD.SensorArc = CType(tpdCont.AddSensorArc(tpdDn1), TPD.SensorArc)
                tpdSa10.AddNode(425, 80)
                If cMember.Optimiser.Behaviour = tpdxEnums.MixingBoxType.Optimiser Then ' Optimiser
                    tpdCont.ControlType = TPD.tpdControlType.ctlReverseComparator
                Else    ' MixingBox
                    ' For a plain mixing box, Min and Max are both 1, which pins the output at 1
                    ' whatever the sensor reads.
                    tpdCont.ControlType = TPD.tpdControlType.ctlProportional
                    tpdCont.Min = 1
                    tpdCont.Max = 1
                End If
                tpdCont.Setpoint = 0
                tpdCont.SensorArc1 = tpdSa10
            End If
            ' Add control day types
            For dtc As Integer = 1 To doc.EnergyCentre.GetCalendar.GetDayTypeCount

                ' Calendar day types are numbered from 1. Every controller gets every day type,
                ' including the mixing-box controller when it exists.
                Dim dt As TPD.PlantDayType = doc.EnergyCentre.GetCalendar.GetDayType(dtc)
                tpdControllerSc.AddDayType(dt)
                tpdControllerSpC.AddDayType(dt)
                tpdControllerUp.AddDayType(dt)
                tpdControllerReh.AddDayType(dt)
                tpdControllerC.AddDayType(dt)
                tpdControllerRec.AddDayType(dt)
                tpdControllerHrc.AddDayType(dt)
                If Not (tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio And cMember.Optimiser.Behaviour = tpdxEnums.MixingBoxType.MixingBox) Then
                    tpdCont.AddDayType(dt)
                End If
            Next

            ' Set equipment sizing
            If tpdxGlobals.LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then
                ' Sizing flags are set only when the launch client is not UK BR Studio.
                If cMember.Optimiser.FlowType = tpdxEnums.FanType.Sized Then
                    tpdOpt.MinFreshAirType = TPD.tpdFlowRateType.flowPercent
                End If
                If cMember.FreshAirFan.FanType = tpdxEnums.FanType.Sized Then
                    ' A sized supply fan sizes the zone flow from the two coil temperature
                    ' differences and switches both fans and the optimiser to sized design flow.
                    tpdZone.FlowRate.SizeValue1 = cMember.HeatingCoil.DeltaT
                    tpdZone.FlowRate.SizeValue2 = cMember.CoolingCoil.DeltaT
                    tpdFanS.DesignFlowType = TPD.tpdFlowRateType.flowSized
                    tpdFanR.DesignFlowType = TPD.tpdFlowRateType.flowSized
                    tpdOpt.DesignFlowType = TPD.tpdFlowRateType.flowSized
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds one TPD system using the first member as a template and wraps its components and
    ''' controllers into a component group replicated once per member. It then exports each member's
    ''' own settings into that member's copy.
    ''' </summary>
    Public Sub ExportOther(ByVal doc As TPD.TPDDoc, ByVal plant As TPD.PlantRoom)
        ' Create System
        Dim tpdSys As TPD.System = plant.AddSystem
        ' The GUID goes on the HVAC system itself rather than on each member, matching the single
        ' exported system.
        GUID = tpdSys.GUID
        Dim tpdPre As TPD.HeatingCoil = Nothing
        Dim tpdCont As Object = Nothing
        tpdSys.Name = TypeStr & " - " & Name
        ' Create plant components
        Dim m0 As sysCAVRooftopMember = CType(Members.Item(0), sysCAVRooftopMember)
        ' Sup1 and Fan3 are straight off the mixing box - always exist
        Dim tpdJunction13 As TPD.Junction = tpdSys.AddJunction
        Dim tpdJunction33 As TPD.Junction = tpdSys.AddJunction
        ' m0, the first member, supplies the template optimiser, exchanger and preheat coil;
        ' Members.Item(0) needs at least one member to exist.
        Dim tpdOpt As TPD.Optimiser = CType(m0.Optimiser.Export(tpdSys, True), TPD.Optimiser)
        Dim tpdJunction23 As TPD.Junction = tpdSys.AddJunction
        ' Coils, fans and zone are added blank because each member's copy is filled by the
        ' per-member exports after grouping.
        Dim tpdHc As TPD.HeatingCoil = tpdSys.AddHeatingCoil()
        Dim tpdCc As TPD.CoolingCoil = tpdSys.AddCoolingCoil()
        Dim tpdHrc As TPD.Exchanger = CType(m0.Exchanger.Export(tpdSys, True), TPD.Exchanger)
        Dim tpdFanS As TPD.Fan = tpdSys.AddFan()
        Dim tpdFanR As TPD.Fan = tpdSys.AddFan()
        Dim tpdZone As TPD.SystemZone = tpdSys.AddSystemZone()
        ' Create controllers
        Dim tpdControllerSc As TPD.Controller = tpdSys.AddController
        Dim tpdControllerSpC As TPD.Controller = tpdSys.AddController
        Dim tpdControllerUp As TPD.Controller = tpdSys.AddController
        ' Position plant components
        tpdJunction13.SetPosition(100, 110)
        tpdJunction33.SetPosition(100, 190)
        tpdOpt.SetPosition(260, 100)
        tpdJunction23.SetPosition(260, 200)
        tpdHc.SetPosition(380, 100)
        tpdCc.SetPosition(330, 100)
        tpdHrc.SetPosition(160, 100)
        tpdFanS.SetPosition(450, 100)
        tpdFanR.SetPosition(400, 240)
        tpdZone.SetPosition(630, 80)
        ' Position controllers
        tpdControllerSc.SetPosition(590, 170)
        tpdControllerSpC.SetPosition(590, 210)
        tpdControllerUp.SetPosition(350, 40)
        ' Set any component directions
        tpdFanR.SetDirection(TPD.tpdDirection.dirLeft)
        tpdJunction33.SetDirection(TPD.tpdDirection.dirLeft)
        tpdJunction23.SetDirection(TPD.tpdDirection.dirRight)

        ' Add preheat where necessary
        If m0.PreHeatCoil.Enabled Then
            tpdPre = CType(m0.PreHeatCoil.Export(tpdSys, True), TPD.HeatingCoil)
            tpdPre.SetPosition(130, 100)
            tpdSys.AddDuct(tpdJunction13, 1, tpdPre, 1)
            tpdSys.AddDuct(tpdPre, 1, tpdHrc, 1)
        Else
            tpdSys.AddDuct(tpdJunction13, 1, tpdHrc, 1)
        End If
        tpdSys.AddDuct(tpdHrc, 1, tpdOpt, 1)
        tpdSys.AddDuct(tpdOpt, 1, tpdCc, 1)
        tpdSys.AddDuct(tpdCc, 1, tpdHc, 1)
        ' Create ducts
        Dim tpdDn1 As TPD.Duct = tpdSys.AddDuct(tpdHc, 1, tpdFanS, 1)
        Dim tpdDn2 As TPD.Duct = tpdSys.AddDuct(tpdFanS, 1, tpdZone, 1)
        Dim tpdDn3 As TPD.Duct = tpdSys.AddDuct(tpdZone, 1, tpdFanR, 1)
        Dim tpdDn4 As TPD.Duct = tpdSys.AddDuct(tpdFanR, 1, tpdJunction23, 1)
        tpdDn4.AddNode(270, 250)
        tpdSys.AddDuct(tpdJunction23, 1, tpdHrc, 2)
        tpdSys.AddDuct(tpdJunction23, 1, tpdOpt, 2)
        tpdSys.AddDuct(tpdHrc, 2, tpdJunction33, 1)

        ' Fudge ducts
        tpdDn3.AddNode(730, 110)
        tpdDn3.AddNode(730, 260)

        ' Add control arcs
        Dim tpdCa11 As TPD.ControlArc = tpdControllerUp.AddControlArc(tpdHrc)
        ' There are only three fixed controllers here. Up drives the exchanger from the off-coil
        ' duct, SpC drives the cooling coil and Sc drives the heating coil, both from zone
        ' pressure. Supply temperature is instead bounded per member through the coils' off-coil
        ' limits below.
        Dim tpdCa14 As TPD.ControlArc = tpdControllerSpC.AddControlArc(tpdCc)
        Dim tpdCa13 As TPD.ControlArc = tpdControllerSc.AddControlArc(tpdHc)
        ' Add sensor arcs
        Dim tpdSa2 As TPD.SensorArc = tpdControllerUp.AddSensorArc(tpdDn1)
        Dim tpdSa3 As TPD.SensorArc = tpdControllerSc.AddSensorArcToComponent(tpdZone, 1)
        Dim tpdSa4 As TPD.SensorArc = tpdControllerSpC.AddSensorArcToComponent(tpdZone, 1)
        ' Position control arc nodes
        tpdCa11.AddNode(180, 50)
        tpdSa2.AddNode(425, 50)
        tpdCa13.AddNode(390, 180)
        tpdSa3.AddNode(645, 180)
        tpdCa14.AddNode(340, 220)
        tpdSa4.AddNode(645, 220)
        ' Set controller properties
        tpdControllerSpC.Band = 0.5
        tpdControllerSpC.ControlType = TPD.tpdControlType.ctlProportional
        tpdControllerSpC.Gradient = 1
        tpdControllerSpC.Max = 1
        tpdControllerSpC.Min = 0
        tpdControllerSpC.SensorArc1 = tpdSa4
        tpdControllerSpC.SensorType = TPD.tpdSensorType.sensorPressure
        tpdControllerSpC.SensorPresetType = TPD.tpdSensorPresetType.presetDDeltaP
        tpdControllerSc.Band = 0.5
        tpdControllerSc.ControlType = TPD.tpdControlType.ctlProportional
        tpdControllerSc.Gradient = -1
        tpdControllerSc.Max = 1
        tpdControllerSc.Min = 0
        tpdControllerSc.SensorArc1 = tpdSa3
        tpdControllerSc.SensorType = TPD.tpdSensorType.sensorPressure
        tpdControllerSc.SensorPresetType = TPD.tpdSensorPresetType.presetSDeltaP
        tpdControllerUp.ControlType = TPD.tpdControlType.ctlReverseComparator
        tpdControllerUp.Setpoint = 0
        tpdControllerUp.SensorArc1 = tpdSa2

        ' If using a mixing box - then the controllers, control arcs and sec duct are not present
        If Not (tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio And m0.Optimiser.Behaviour = tpdxEnums.MixingBoxType.MixingBox) Then
            tpdCont = tpdSys.AddController
            tpdCont.SetPosition(350, 70)
            Dim tpdCa7 As TPD.ControlArc = CType(tpdCont.AddControlArc(tpdOpt), TPD.ControlArc)
            tpdCa7.AddNode(290, 80)
            Dim tpdSa10 As TPD.SensorArc = CType(tpdCont.AddSensorArc(tpdDn1), TPD.SensorArc)
            tpdSa10.AddNode(425, 80)
            If m0.Optimiser.Behaviour = tpdxEnums.MixingBoxType.Optimiser Then ' Optimiser
                tpdCont.ControlType = TPD.tpdControlType.ctlReverseComparator
            Else    ' MixingBox
                tpdCont.ControlType = TPD.tpdControlType.ctlProportional
                tpdCont.Min = 1
                tpdCont.Max = 1
            End If
            tpdCont.Setpoint = 0
            tpdCont.SensorArc1 = tpdSa10
        End If
        ' Add control day types
        For dtc As Integer = 1 To doc.EnergyCentre.GetCalendar.GetDayTypeCount
            Dim dt As TPD.PlantDayType = doc.EnergyCentre.GetCalendar.GetDayType(dtc)
            tpdControllerSc.AddDayType(dt)
            tpdControllerSpC.AddDayType(dt)
            tpdControllerUp.AddDayType(dt)
            If Not (tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio And m0.Optimiser.Behaviour = tpdxEnums.MixingBoxType.MixingBox) Then
                tpdCont.AddDayType(dt)
            End If
        Next

        ' Set equipment sizing
        If tpdxGlobals.LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then
            If m0.Optimiser.FlowType = tpdxEnums.FanType.Sized Then
                tpdOpt.MinFreshAirType = TPD.tpdFlowRateType.flowPercent
            End If
            If m0.FreshAirFan.FanType = tpdxEnums.FanType.Sized Then
                tpdZone.FlowRate.SizeValue1 = m0.HeatingCoil.DeltaT
                tpdZone.FlowRate.SizeValue2 = m0.CoolingCoil.DeltaT
                tpdFanS.DesignFlowType = TPD.tpdFlowRateType.flowSized
                tpdFanR.DesignFlowType = TPD.tpdFlowRateType.flowSized
                tpdOpt.DesignFlowType = TPD.tpdFlowRateType.flowSized
            End If
        End If

        ' The order of Comps fixes each component's place in the group. The per-member offsets
        ' below (+4 optimiser, +5 heating coil, +6 cooling coil, +8 supply fan, +9 extract fan,
        ' +10 zone) match the 1-based positions of Comps(3), (4), (5), (7), (8) and (9).
        Dim Comps(9) As TPD.SystemComponent
        Comps(0) = tpdJunction13
        Comps(1) = tpdJunction33
        Comps(2) = tpdJunction23
        Comps(3) = tpdOpt
        Comps(4) = tpdHc
        Comps(5) = tpdCc
        Comps(6) = tpdHrc
        Comps(7) = tpdFanS
        Comps(8) = tpdFanR
        Comps(9) = tpdZone
        Dim noOfItems As Int16 = 10
        ' Preheat is appended last so no other position moves. noOfItems becomes 11 and serves as
        ' the stride between members' copies.
        If m0.PreHeatCoil.Enabled Then ReDim Preserve Comps(10) : Comps(10) = tpdPre : noOfItems = 11
        Dim Grps(2) As TPD.Controller
        Grps(0) = tpdControllerSc
        Grps(1) = tpdControllerSpC
        Grps(2) = tpdControllerUp
        ' tpdCont joins the group only when it was created above.
        If Not (tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio And m0.Optimiser.Behaviour = tpdxEnums.MixingBoxType.MixingBox) Then
            ReDim Preserve Grps(3)
            Grps(3) = tpdCont
        End If
        Dim tpdGrp As TPD.ComponentGroup = tpdSys.AddGroup(Comps, Grps)

        ' The group is replicated once per member; three members give three copies of the
        ' components and controllers.
        tpdGrp.SetMultiplicity(Members.Count)

        For Each cMember As sysCAVRooftopMember In Members
            ' This fudge is a bit naughty, but should help to ensure the performance is right for UK BR purposes
            cMember.ExtractFan.FlowRate = cMember.FreshAirFan.FlowRate
            cMember.Optimiser.MaxFreshAir = cMember.FreshAirFan.FlowRate
            ' For the member at index 2 with preheat enabled (stride 11), the optimiser is at
            ' 2*11+4 = 26 and the zone at 2*11+10 = 32; without preheat (stride 10), they are at
            ' 24 and 30.
            cMember.Optimiser.Export(tpdGrp.GetComponent(Members.IndexOf(cMember) * noOfItems + 4), False)
            Dim memberHc As TPD.HeatingCoil = CType(cMember.HeatingCoil.Export(tpdGrp.GetComponent(Members.IndexOf(cMember) * noOfItems + 5), False), TPD.HeatingCoil)
            Dim memberCc As TPD.CoolingCoil = CType(cMember.CoolingCoil.Export(tpdGrp.GetComponent(Members.IndexOf(cMember) * noOfItems + 6), False), TPD.CoolingCoil)
            cMember.FreshAirFan.Export(tpdGrp.GetComponent(Members.IndexOf(cMember) * noOfItems + 8), False)
            cMember.ExtractFan.Export(tpdGrp.GetComponent(Members.IndexOf(cMember) * noOfItems + 9), False)
            ' Heating maximum off-coil is the lower limit plus the heating DeltaT, and cooling
            ' minimum off-coil is the upper limit minus the cooling DeltaT, the same formulas as
            ' the UK BR controller setpoints.
            memberHc.MaximumOffcoil.Value = cMember.Zone.LowerLimit + cMember.HeatingCoil.DeltaT
            memberCc.MinimumOffcoil.Value = cMember.Zone.UpperLimit - cMember.CoolingCoil.DeltaT

            ' The exchanger and preheat coil are not exported per member, so their settings come
            ' only from m0.
            Dim memberZone As TPD.SystemZone = cMember.Zone.Export(tpdGrp.GetComponent(Members.IndexOf(cMember) * noOfItems + 10), False)

            ' Each pass overwrites the system multiplicity, so it ends with the last member's
            ' value.
            tpdSys.Multiplicity = cMember.Multiplicity
        Next


    End Sub

    ''' <summary>
    ''' Assigning .Zones builds fresh members for the new system, and each one is then filled with
    ''' clones of the matching original member's components.
    ''' </summary>
    Public Overrides Function Clone(ByVal zones As System.Collections.Generic.Dictionary(Of String, Zone), ByVal grps As System.Collections.Generic.Dictionary(Of BaseGroup, BaseGroup), ByVal dcs As System.Collections.Generic.Dictionary(Of DesignCondition, DesignCondition)) As HVACSystem
        Dim newSystem As New sysCAVRooftop
        With newSystem
            .Description = Me.Description
            .Multiplicity = Multiplicity
            .Name = Name
            .GUID = GUID
            .ExcludeFromExport = ExcludeFromExport

            ' Copy zones
            Dim newZones As New System.Collections.ObjectModel.Collection(Of Zone)
            For Each zone As Zone In Me.Zones
                ' The map must hold every zone GUID of this system; a missing key makes the
                ' Dictionary lookup throw KeyNotFoundException.
                newZones.Add(zones(zone.GUID))
            Next
            ' Going through the Zones setter creates one member per new zone and points each zone
            ' at newSystem.
            .Zones = newZones
            ' Copy components
            For Each newmember As sysCAVRooftopMember In .Members
                ' The original member is looked up by the GUID of the new member's zone.
                Dim origmember As sysCAVRooftopMember = CType(FindMemberByGUID(newmember.Zone.GUID), sysCAVRooftopMember)
                newmember.Description = origmember.Description
                ' Component clones here receive the design-condition and group maps, whereas
                ' AddZone passes Nothing for them.
                newmember.ExtractFan = CType(origmember.ExtractFan.Clone(newSystem, Nothing, dcs, grps), compFan)
                newmember.FreshAirFan = CType(origmember.FreshAirFan.Clone(newSystem, Nothing, dcs, grps), compFan)
                newmember.HeatingCoil = CType(origmember.HeatingCoil.Clone(newSystem, Nothing, dcs, grps), compHeatCoil)
                newmember.CoolingCoil = CType(origmember.CoolingCoil.Clone(newSystem, Nothing, dcs, grps), compCoolCoil)
                newmember.Exchanger = CType(origmember.Exchanger.Clone(newSystem, Nothing, dcs, grps), compExchanger)
                newmember.Optimiser = CType(origmember.Optimiser.Clone(newSystem, Nothing, dcs, grps), compOptimiser)
                newmember.PreHeatCoil = CType(origmember.PreHeatCoil.Clone(newSystem, Nothing, dcs, grps), compPreHeat)

                newmember.InitComponents()

                newmember.HeatingCoil.ParentObject = newSystem
                newmember.CoolingCoil.ParentObject = newSystem

                newmember.Zone.System = newSystem
            Next
            ' RegsObject is cloned only when present; otherwise newSystem keeps what its
            ' constructor gave it.
            If Not RegsObject Is Nothing Then .RegsObject = RegsObject.Clone
        End With
        Return newSystem
    End Function

#Region " Transfer Props Support "
    ''' <summary>
    ''' Copies the first member's fan and exchanger values into the transfer store and marks each
    ''' section as set. Any exception, such as an empty Members list, hands over to the base
    ''' implementation.
    ''' </summary>
    Public Overrides Sub UpdatePropertyTransferStore()
        Try
            Dim cMember As sysCAVRooftopMember = CType(Members.Item(0), sysCAVRooftopMember)
            With cMember
                PropertyTransferStore.SupplyFanSet = True
                PropertyTransferStore.SupplyFanSFP = .FreshAirFan.SFP
                PropertyTransferStore.SupplyFanHeatGain = .FreshAirFan.HeatGainFactor

                PropertyTransferStore.ExtractFanSet = True
                PropertyTransferStore.ExtractFanSFP = .ExtractFan.SFP
                PropertyTransferStore.ExtractFanHeatGain = .ExtractFan.HeatGainFactor

                PropertyTransferStore.ExchangerSet = True
                PropertyTransferStore.ExchangerSensEff = .Exchanger.SensibleEfficiency
                PropertyTransferStore.ExchangerLateEff = .Exchanger.LatentEfficiency
            End With
            If tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
                ' For UK BR Studio, the stored values are adjusted after they are read.
                PropertyTransferStore.AmendForUKBR()
            End If
        Catch ex As Exception
            MyBase.UpdatePropertyTransferStore()
        End Try
    End Sub

    ''' <summary>
    ''' Writes each marked section of the transfer store to every member. An exception falls back to
    ''' the base method, and members updated before it keep their new values.
    ''' </summary>
    Public Overrides Sub ApplyPropertyTransferStore()
        Try
            With PropertyTransferStore
                If .SupplyFanSet Then
                    For Each cMember As sysCAVRooftopMember In Members
                        cMember.FreshAirFan.SFP = .SupplyFanSFP
                        cMember.FreshAirFan.HeatGainFactor = .SupplyFanHeatGain
                    Next
                End If
                If .ExtractFanSet Then
                    For Each cMember As sysCAVRooftopMember In Members
                        cMember.ExtractFan.SFP = .ExtractFanSFP
                        cMember.ExtractFan.HeatGainFactor = .ExtractFanHeatGain
                    Next
                End If
                If .ExchangerSet Then
                    For Each cMember As sysCAVRooftopMember In Members
                        cMember.Exchanger.SensibleEfficiency = .ExchangerSensEff
                        cMember.Exchanger.LatentEfficiency = .ExchangerLateEff
                    Next
                End If
            End With
        Catch ex As Exception
            MyBase.ApplyPropertyTransferStore()
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' One method serves both reading and writing; components are reinitialised only after a read,
    ''' once the base has loaded the data.
    ''' </summary>
    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        MyBase.Serialise(node)
        If node.Type = XmlWrapper.WRType.Read Then
            InitComponents()
        End If
    End Sub

#End Region

End Class
