' Models a ventilation system in which each zone gets its own member holding a fresh-air fan, an
' extract fan, a heat exchanger, an optional preheat coil and a terminal fan with heating and
' cooling coils, and writes that layout into a TPD plant room. Zones and Members are kept paired:
' the Zones setter and AddZone create one member per zone, and AddZone copies component settings
' from the first existing member. Export chooses by launch client between one TPD system per
' member and a single system whose component group is repeated once per member. The
' property-transfer methods read settings from the first member and write them back to every
' member. Clone rebuilds the zone list through a GUID-keyed dictionary and then copies each
' member's components.
Imports TPD
Public Class sysVRFMechVent
    Inherits HVACSystem

    ''' <summary>
    ''' Resource lookup used by TypeStr; the same label also prefixes every exported system name.
    ''' </summary>
    Dim rm As System.Resources.ResourceManager = My.Resources.ResourceManager

    Public Sub New()

    End Sub

    <ComponentModel.Browsable(False), OurCategory("LBL_System")> _
    Public Overrides ReadOnly Property Type() As tpdxEnums.SystemType
        Get
            Return tpdxEnums.SystemType.sysVRFMechVent
        End Get
    End Property

    <ComponentModel.Browsable(False)> _
    Public Overrides ReadOnly Property TypeStr() As String
        Get
            ' Export builds system names as this label, " - ", and then a zone or system name.
            Return rm.GetString("LBL_VRFWithMechanicalVentilation")
        End Get
    End Property

    <ComponentModel.Browsable(False), OurCategory("LBL_System")> _
    Public Overrides Property Zones() As System.Collections.ObjectModel.Collection(Of Zone)
        Get
            Return ZonesField
        End Get
        Set(ByVal value As System.Collections.ObjectModel.Collection(Of Zone))
            ' The two loops below run after the base setter and read the collection back through
            ' this property's getter.
            MyBase.Zones = value
            ' The loop runs from the end because Remove shifts later items down. With four
            ' members, removing index 2 moves index 3 into slot 2, which has already been visited,
            ' so no member is skipped.
            For k As Integer = Members.Count - 1 To 0 Step -1
                Dim mbr As sysVRFMechVentMember = Members(k)
                If Not Zones.Contains(mbr.Zone) Then Members.Remove(mbr)
            Next
            ' Each zone is claimed by this system. A zone with no member gets a new blank member
            ' here, unlike AddZone, which copies settings from the first member. Because zones are
            ' visited in reverse, new members are appended in reverse zone order.
            For k As Integer = Zones.Count - 1 To 0 Step -1
                Dim z As Zone = Zones(k)
                z.System = Me
                Dim Found As Boolean = False
                For I As Integer = 0 To Members.Count - 1
                    ' Matching uses object identity (Is), not the zone's name or GUID.
                    If Members.Item(I).Zone Is z Then Found = True : Exit For
                Next
                If Found = False Then
                    Dim mbr As New sysVRFMechVentMember(Me, False)
                    mbr.Zone = z
                    Members.Add(mbr)
                End If
            Next
        End Set
    End Property

    Public Overrides Sub AddZone(ByVal _zone As Zone)
        ' Adding a zone that is already present changes nothing, so there are no duplicate
        ' members.
        If Zones.Contains(_zone) Then Exit Sub
        Zones.Add(_zone) : _zone.System = Me

        Dim bFound As Boolean = False
        For I As Integer = 0 To Members.Count - 1
            If Members.Item(I).Zone Is _zone Then bFound = True : Exit For
        Next
        ' A member is created only if no existing member already references the zone.
        If bFound = False Then
            Dim mbr As New sysVRFMechVentMember(Me, False)
            mbr.Zone = _zone
            ' If there are no members yet, the new member keeps its constructor defaults.
            ' Otherwise every component is copied from the first member.
            If Members.Count > 0 Then
                Dim FM As sysVRFMechVentMember = Members.First
                mbr.Description = FM.Description
                ' Components are cloned with this system as owner and Nothing for the remaining
                ' arguments, whereas the system's Clone passes the design-condition and group
                ' dictionaries.
                mbr.ExtractFan = FM.ExtractFan.Clone(Me, Nothing, Nothing, Nothing)
                mbr.FreshAirFan = FM.FreshAirFan.Clone(Me, Nothing, Nothing, Nothing)
                mbr.HeatingCoil = FM.HeatingCoil.Clone(Me, Nothing, Nothing, Nothing)
                mbr.CoolingCoil = FM.CoolingCoil.Clone(Me, Nothing, Nothing, Nothing)
                mbr.Exchanger = FM.Exchanger.Clone(Me, Nothing, Nothing, Nothing)
                mbr.TerminalFlowRate = FM.TerminalFlowRate
                mbr.PreHeatCoil = FM.PreHeatCoil.Clone(Me, Nothing, Nothing, Nothing)
                mbr.Fan = FM.Fan.Clone(Me, Nothing, Nothing, Nothing)
                ' Group assignments are copied as references, not cloned. The new member's fans
                ' and coils therefore join the same electrical, heating and cooling groups as the
                ' first member, but only where the first member has one.
                If FM.ExtractFan.ElecGroup IsNot Nothing Then mbr.ExtractFan.ElecGroup = FM.ExtractFan.ElecGroup
                If FM.FreshAirFan.ElecGroup IsNot Nothing Then mbr.FreshAirFan.ElecGroup = FM.FreshAirFan.ElecGroup
                If FM.Fan.ElecGroup IsNot Nothing Then mbr.Fan.ElecGroup = FM.Fan.ElecGroup
                If FM.HeatingCoil.HeatingGroup IsNot Nothing Then mbr.HeatingCoil.HeatingGroup = FM.HeatingCoil.HeatingGroup
                If FM.CoolingCoil.CoolGroup IsNot Nothing Then mbr.CoolingCoil.CoolGroup = FM.CoolingCoil.CoolGroup
                If FM.PreHeatCoil.HeatingGroup IsNot Nothing Then mbr.PreHeatCoil.HeatingGroup = FM.PreHeatCoil.HeatingGroup
                ' InitComponents runs only after every component has been replaced. Parent links
                ' are then set on the heating coil, cooling coil and terminal fan.
                mbr.InitComponents()

                Dim HC As compHeatCoil = mbr.HeatingCoil
                HC.ParentObject = Me
                Dim CC As compCoolCoil = mbr.CoolingCoil
                CC.ParentObject = Me
                mbr.Fan.ParentObject = Me
                Dim ZN As Zone = mbr.Zone
                ZN.System = Me
            End If
            ' The member is added whether it was copied from the first member or left at defaults.
            Members.Add(mbr)
        End If

    End Sub

    ''' <summary>
    ''' Stored as an Integer and exposed as the enum. Serialise reads and writes this raw field.
    ''' </summary>
    Dim ExtractFanTypeField As Integer = 0
    <OurCategory("LBL_System"), System.ComponentModel.DisplayName("Part L: Extract Fan Type")> _
    Public Property ExtractFanType() As tpdxEnums.ExtractFanType
        Get
            Return ExtractFanTypeField
        End Get
        Set(ByVal Value As tpdxEnums.ExtractFanType)
            ExtractFanTypeField = Value
        End Set
    End Property

    Public Overrides Sub Export(ByVal doc As TPD.TPDDoc, ByVal plant As TPD.PlantRoom)
        ' The choice depends only on the global launch client, not on any setting of this system.
        If tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
            ExportUKBR(doc, plant)
        Else
            ExportOther(doc, plant)
        End If
    End Sub
    ''' <summary>
    ''' Creates one TPD system per member, named after the member's zone. The member's GUID is set
    ''' to that system's GUID and the system's multiplicity to the member's.
    ''' </summary>
    Public Sub ExportUKBR(ByVal doc As TPD.TPDDoc, ByVal plant As TPD.PlantRoom)
        For Each mbr As sysVRFMechVentMember In Members
            ' The extract fan's flow rate is overwritten with the fresh-air fan's, so both fans
            ' always export the same flow.
            mbr.ExtractFan.FlowRate = mbr.FreshAirFan.FlowRate

            Dim sys As TPD.System = plant.AddSystem
            mbr.GUID = sys.GUID
            sys.Multiplicity = mbr.Multiplicity
            Dim FreshAirIn1 As TPD.Junction = Nothing
            Dim ExtractOut2 As TPD.Junction = Nothing
            Dim ExchangerIn3 As TPD.Junction = Nothing
            Dim ExchangerOut4 As TPD.Junction = Nothing
            Dim HeatingCoil5 As TPD.HeatingCoil = Nothing
            Dim CoolingCoil As TPD.CoolingCoil = Nothing
            Dim Exchanger As TPD.Exchanger = Nothing
            Dim ExtractFan As TPD.Fan = Nothing
            Dim FreshAirFan As TPD.Fan = Nothing
            Dim FAFan As TPD.Fan = Nothing
            Dim TerminalZone As TPD.SystemZone = Nothing
            Dim PreHeatCoil As TPD.HeatingCoil = Nothing
            Dim LSC_VRFT As TPD.Controller = Nothing
            Dim SPC_VRFT As TPD.Controller = Nothing
            Dim Excess_VRFETC As TPD.Controller = Nothing
            Dim Temp_ETCControl As TPD.Controller = Nothing
            Dim Temp_VRFT_Control As TPD.Controller = Nothing
            Dim CA1 As TPD.ControlArc = Nothing
            Dim CA2 As TPD.ControlArc = Nothing
            Dim CA3 As TPD.ControlArc = Nothing
            Dim CA4 As TPD.ControlArc = Nothing
            Dim CA5 As TPD.ControlArc = Nothing
            Dim SA1 As TPD.SensorArc = Nothing
            Dim SA2 As TPD.SensorArc = Nothing
            Dim SA3 As TPD.SensorArc = Nothing
            Dim SA4 As TPD.SensorArc = Nothing
            Dim SA6 As TPD.SensorArc = Nothing
            Dim SA7 As TPD.SensorArc = Nothing
            Dim HeatingCoilToCoolingCoilDuct As TPD.Duct = Nothing
            Dim FanAfterTerminalToTerminalZoneDuct As TPD.Duct = Nothing
            Dim CoolingCoilToM7Duct As TPD.Duct = Nothing
            Dim FreshAirInM1ToHeatingCoil5Duct As TPD.Duct = Nothing
            Dim ExchangerToExtractFanDuct As TPD.Duct = Nothing

            '*************************************************
            ' System Members
            '*************************************************

            sys.Name = TypeStr & " - " & mbr.Zone.Name

            'Junction
            FreshAirIn1 = sys.AddJunction
            ExtractOut2 = sys.AddJunction

            ' Member components are exported straight into the new system with True as the second
            ' argument. ExportOther instead passes False and targets group components.
            FreshAirFan = CType(mbr.FreshAirFan.Export(sys, True), TPD.Fan)
            ExtractFan = CType(mbr.ExtractFan.Export(sys, True), TPD.Fan)
            TerminalZone = mbr.Zone.Export(sys, True)
            Exchanger = CType(mbr.Exchanger.Export(sys, True), TPD.Exchanger)

            'Junction
            ExchangerOut4 = sys.AddJunction
            ExchangerIn3 = sys.AddJunction
            HeatingCoil5 = CType(mbr.HeatingCoil.Export(sys, True), TPD.HeatingCoil)
            CoolingCoil = CType(mbr.CoolingCoil.Export(sys, True), TPD.CoolingCoil)
            ' This terminal fan is created directly rather than exported from mbr.Fan. Its values
            ' are fixed further down, apart from a design flow taken from TerminalFlowRate.
            FAFan = sys.AddFan
            LSC_VRFT = sys.AddController
            Temp_ETCControl = sys.AddController

            ' SetPosition and SetDirection calls only lay out the schematic and do not affect
            ' connectivity.
            ExchangerOut4.SetPosition(360, 100)
            ExchangerIn3.SetPosition(360, 200)
            HeatingCoil5.SetPosition(480, 90)
            CoolingCoil.SetPosition(440, 90)
            FAFan.SetPosition(520, 90)
            LSC_VRFT.SetPosition(590, 130)
            Temp_ETCControl.SetPosition(610, 150)
            ExchangerIn3.SetDirection(TPD.tpdDirection.tpdDirectionRight90)

            SPC_VRFT = sys.AddController
            Temp_VRFT_Control = sys.AddController
            Excess_VRFETC = sys.AddController
            SPC_VRFT.SetPosition(150, 280)
            Temp_VRFT_Control.SetPosition(380, 280)
            Excess_VRFETC.SetPosition(265, 250)

            FreshAirIn1.SetPosition(100, 110)
            ExtractOut2.SetPosition(100, 190)
            Exchanger.SetPosition(160, 100)
            FreshAirFan.SetPosition(240, 100)
            ExtractFan.SetPosition(240, 190)
            TerminalZone.SetPosition(630, 70)
            ExtractFan.SetDirection(TPD.tpdDirection.tpdDirectionRight90)
            ExtractOut2.SetDirection(TPD.tpdDirection.tpdDirectionRight90)

            ' With the preheat coil enabled, it sits between the fresh-air inlet and exchanger
            ' side 1. In both branches FreshAirInM1ToHeatingCoil5Duct ends up as the duct entering
            ' exchanger side 1, which is what SA1 senses.
            If mbr.PreHeatCoil.Enabled Then
                PreHeatCoil = CType(mbr.PreHeatCoil.Export(sys, True), TPD.HeatingCoil)
                PreHeatCoil.SetPosition(130, 100)

                sys.AddDuct(FreshAirIn1, 1, PreHeatCoil, 1)
                FreshAirInM1ToHeatingCoil5Duct = sys.AddDuct(PreHeatCoil, 1, Exchanger, 1)
            Else
                FreshAirInM1ToHeatingCoil5Duct = sys.AddDuct(FreshAirIn1, 1, Exchanger, 1)
            End If
            ' The supply path runs exchanger side 1, fresh-air fan, ExchangerOut4, cooling coil,
            ' heating coil, terminal fan, zone. Several duct variables are named differently from
            ' their endpoints; for example, CoolingCoilToM7Duct runs from ExchangerOut4 to the
            ' cooling coil.
            sys.AddDuct(Exchanger, 1, FreshAirFan, 1)
            sys.AddDuct(FreshAirFan, 1, ExchangerOut4, 1)
            CoolingCoilToM7Duct = sys.AddDuct(ExchangerOut4, 1, CoolingCoil, 1)
            HeatingCoilToCoolingCoilDuct = sys.AddDuct(CoolingCoil, 1, HeatingCoil5, 1)
            sys.AddDuct(HeatingCoil5, 1, FAFan, 1)
            sys.AddDuct(FAFan, 1, TerminalZone, 1)
            ' Air leaving the zone reaches junction ExchangerIn3. From there one duct goes back to
            ' ExchangerOut4 ahead of the coils, and another goes to the extract fan and then
            ' exchanger side 2 to the outlet.
            FanAfterTerminalToTerminalZoneDuct = sys.AddDuct(TerminalZone, 1, ExchangerIn3, 1)
            sys.AddDuct(ExchangerIn3, 1, ExchangerOut4, 1)
            sys.AddDuct(ExchangerIn3, 1, ExtractFan, 1)
            ExchangerToExtractFanDuct = sys.AddDuct(ExtractFan, 1, Exchanger, 2)
            sys.AddDuct(Exchanger, 2, ExtractOut2, 1)

            ' The two nodes route the zone-to-ExchangerIn3 duct around the right of the drawing.
            FanAfterTerminalToTerminalZoneDuct.AddNode(730, 100)
            FanAfterTerminalToTerminalZoneDuct.AddNode(730, 210)

            ' Fixed terminal fan values: pressure 1000, no heat gain to the air, efficiency 1.
            FAFan.Pressure = 1000
            FAFan.DesignFlowRate.Value = mbr.TerminalFlowRate
            FAFan.HeatGainFactor = 0
            FAFan.OverallEfficiency.Value = 1

            ' LSC_VRFT drives the heating coil and Temp_ETCControl drives the cooling coil, each
            ' from the zone sensor. Excess_VRFETC drives the exchanger and is chained to the two
            ' temperature-difference controllers.
            CA1 = LSC_VRFT.AddControlArc(HeatingCoil5)
            CA2 = Temp_ETCControl.AddControlArc(CoolingCoil)
            CA3 = Excess_VRFETC.AddControlArc(Exchanger)
            CA4 = Excess_VRFETC.AddChainArc(SPC_VRFT)
            CA5 = Excess_VRFETC.AddChainArc(Temp_VRFT_Control)
            SA6 = LSC_VRFT.AddSensorArcToComponent(TerminalZone, 1)
            SA7 = Temp_ETCControl.AddSensorArcToComponent(TerminalZone, 1)
            ' SPC_VRFT compares the two ducts entering the exchanger (fresh-air side and extract
            ' side). Temp_VRFT_Control compares the ducts on either side of the cooling coil.
            SA1 = SPC_VRFT.AddSensorArc(FreshAirInM1ToHeatingCoil5Duct)
            SA2 = SPC_VRFT.AddSensorArc(ExchangerToExtractFanDuct)
            SA3 = Temp_VRFT_Control.AddSensorArc(HeatingCoilToCoolingCoilDuct)
            SA4 = Temp_VRFT_Control.AddSensorArc(CoolingCoilToM7Duct)

            CA1.AddNode(490, 140)
            CA2.AddNode(450, 160)
            SA7.AddNode(645, 160)
            SA6.AddNode(645, 140)

            'Zone Temperature controller to seasonal control
            Temp_ETCControl.Band = 1
            ' Proportional control with gradient 1, so the cooling coil signal rises with the
            ' sensed zone value between Min 0 and Max 1.
            Temp_ETCControl.ControlType = 0 'Proportional
            Temp_ETCControl.Gradient = 1
            Temp_ETCControl.Max = 1
            Temp_ETCControl.Min = 0
            Temp_ETCControl.SensorArc1 = SA7
            Temp_ETCControl.SensorType = 8
            Temp_ETCControl.SensorPresetType = 2  'Zone Influence

            LSC_VRFT.Band = 1
            LSC_VRFT.ControlType = 0 'Proportional
            ' Gradient -1 reverses the response, so the heating coil signal rises as the sensed
            ' zone value falls. Preset type 1 differs from the cooling controller's 2.
            LSC_VRFT.Gradient = -1
            LSC_VRFT.Max = 1
            LSC_VRFT.Min = 0
            LSC_VRFT.SensorArc1 = SA6
            LSC_VRFT.SensorType = 8
            LSC_VRFT.SensorPresetType = 1

            ' This controller has no sensor of its own; its output to the exchanger comes through
            ' the two chain arcs added above.
            Excess_VRFETC.ControlType = 4 'Chain control

            ' On/off control on the temperature difference between SA1 and SA2, with setpoint 1
            ' and band 1.
            SPC_VRFT.ControlType = TPD.tpdControlType.tpdControlTypeOn
            SPC_VRFT.Setpoint = 1
            SPC_VRFT.Band = 1
            SPC_VRFT.Gradient = 1
            SPC_VRFT.Max = 1
            SPC_VRFT.Min = 0
            SPC_VRFT.SensorArc1 = SA1
            SPC_VRFT.SensorArc2 = SA2
            SPC_VRFT.SensorType = 1 'Temperature Difference

            Temp_VRFT_Control.ControlType = TPD.tpdControlType.tpdControlTypeOn
            ' Same on/off scheme as SPC_VRFT, but with setpoint 0 on the difference across the
            ' cooling coil.
            Temp_VRFT_Control.Setpoint = 0
            Temp_VRFT_Control.Band = 1
            Temp_VRFT_Control.Gradient = 1
            Temp_VRFT_Control.Max = 1
            Temp_VRFT_Control.Min = 0
            Temp_VRFT_Control.SensorArc1 = SA3
            Temp_VRFT_Control.SensorArc2 = SA4
            Temp_VRFT_Control.SensorType = 1 'Temperature Difference

            ' Day types are numbered from 1. Every controller is added to every calendar day type,
            ' and none is added when the count is 0.
            For k As Integer = 1 To doc.EnergyCentre.GetCalendar.GetDayTypeCount
                Dim dt As TPD.PlantDayType = doc.EnergyCentre.GetCalendar.GetDayType(k)
                Temp_ETCControl.AddDayType(dt)
                LSC_VRFT.AddDayType(dt)
                SPC_VRFT.AddDayType(dt)
                Temp_VRFT_Control.AddDayType(dt)
                Excess_VRFETC.AddDayType(dt)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Builds a single TPD system for the whole system and records its GUID on the system, not on
    ''' members. Members(0) must exist, because it supplies the exchanger and preheat settings.
    ''' </summary>
    Public Sub ExportOther(ByVal doc As TPD.TPDDoc, ByVal plant As TPD.PlantRoom)
        Dim sys As TPD.System = plant.AddSystem
        GUID = sys.GUID
        Dim FreshAirIn1 As TPD.Junction = Nothing
        Dim ExtractOut2 As TPD.Junction = Nothing
        Dim Exchanger As TPD.Exchanger = Nothing
        Dim FreshAirFan As TPD.Fan = Nothing
        Dim ExtractFan As TPD.Fan = Nothing
        Dim FAFan As TPD.Fan = Nothing
        Dim TerminalZone As TPD.SystemZone = Nothing
        Dim PreHeatCoil As TPD.HeatingCoil = Nothing
        Dim SPC As TPD.Controller = Nothing
        Dim LFH As TPD.Controller = Nothing
        Dim CCF As TPD.Controller = Nothing
        Dim CA1 As TPD.ControlArc = Nothing
        Dim CA2 As TPD.ControlArc = Nothing
        Dim CA3 As TPD.ControlArc = Nothing
        Dim CA4 As TPD.ControlArc = Nothing
        Dim CA5 As TPD.ControlArc = Nothing
        Dim SA1 As TPD.SensorArc = Nothing
        Dim SA2 As TPD.SensorArc = Nothing
        Dim SA3 As TPD.SensorArc = Nothing
        Dim SA4 As TPD.SensorArc = Nothing
        Dim SA6 As TPD.SensorArc = Nothing
        Dim FreshAirInM1ToExchangerDuct As TPD.Duct = Nothing
        Dim ExchangerToExtractFanDuct As TPD.Duct = Nothing
        Dim ReheatCoilToTerminalZoneDuct As TPD.Duct = Nothing
        Dim ExchangerToFreshAirOutM2Duct As TPD.Duct = Nothing

        ' Unlike the per-member export, the name uses the system's own Name rather than a zone
        ' name.
        sys.Name = TypeStr & " - " & Name

        'Junction
        FreshAirIn1 = sys.AddJunction
        ExtractOut2 = sys.AddJunction
        Dim firstMbr As sysVRFMechVentMember = Members(0)
        'Fan
        FreshAirFan = sys.AddFan
        ExtractFan = sys.AddFan
        'SystemZone
        TerminalZone = sys.AddSystemZone
        'Exchanger
        Exchanger = CType(firstMbr.Exchanger.Export(sys, True), TPD.Exchanger)

        FreshAirIn1.SetPosition(100, 110)
        ExtractOut2.SetPosition(100, 190)
        Exchanger.SetPosition(160, 100)
        FreshAirFan.SetPosition(240, 100)
        ExtractFan.SetPosition(240, 190)
        TerminalZone.SetPosition(630, 70)
        ExtractFan.SetDirection(TPD.tpdDirection.tpdDirectionRight90)
        ExtractOut2.SetDirection(TPD.tpdDirection.tpdDirectionRight90)

        If firstMbr.PreHeatCoil.Enabled Then
            PreHeatCoil = CType(firstMbr.PreHeatCoil.Export(sys, True), TPD.HeatingCoil)
            PreHeatCoil.SetPosition(130, 100)

            sys.AddDuct(FreshAirIn1, 1, PreHeatCoil, 1)
            FreshAirInM1ToExchangerDuct = sys.AddDuct(PreHeatCoil, 1, Exchanger, 1)
        Else
            FreshAirInM1ToExchangerDuct = sys.AddDuct(FreshAirIn1, 1, Exchanger, 1)
        End If
        sys.AddDuct(Exchanger, 1, FreshAirFan, 1)
        ' This layout has no coils and no separate terminal fan in the air path. The fresh-air fan
        ' feeds the zone directly, and ReheatCoilToTerminalZoneDuct actually runs from the zone to
        ' the extract fan.
        sys.AddDuct(FreshAirFan, 1, TerminalZone, 1)
        ReheatCoilToTerminalZoneDuct = sys.AddDuct(TerminalZone, 1, ExtractFan, 1)
        ExchangerToFreshAirOutM2Duct = sys.AddDuct(ExtractFan, 1, Exchanger, 2)
        sys.AddDuct(Exchanger, 2, ExtractOut2, 1)

        ReheatCoilToTerminalZoneDuct.AddNode(730, 100)
        ReheatCoilToTerminalZoneDuct.AddNode(730, 210)

        SPC = sys.AddController
        LFH = sys.AddController
        CCF = sys.AddController


        'Exchanger to the Coolcoil troller
        CA1 = CCF.AddControlArc(Exchanger)

        'CCF to the LS controller
        CA2 = CCF.AddChainArc(SPC)

        'AE to the CCF Controller
        CA3 = CCF.AddChainArc(LFH)

        'Sensor Arcs
        'SAs from Load Shaping Controller for Gradient control
        SA1 = SPC.AddSensorArc(FreshAirInM1ToExchangerDuct)
        SA2 = SPC.AddSensorArc(ExchangerToFreshAirOutM2Duct)
        'SA to Build Temperature Sensor
        SA3 = LFH.AddSensorArcToComponent(TerminalZone, 1)

        'Seasonal control

        SPC.ControlType = TPD.tpdControlType.tpdControlTypeOn
        SPC.Setpoint = 1
        SPC.Band = 1
        SPC.Gradient = 1
        SPC.Max = 1
        SPC.Min = 0
        SPC.SensorArc1 = SA1
        SPC.SensorArc2 = SA2
        SPC.SensorType = 1 'Temperature Difference

        ' Gradient control from the zone sensor with gradient -1 and setpoint -1, feeding the
        ' exchanger only through the CCF chain.
        LFH.Band = 1
        LFH.ControlType = 0 '0 ie Gradient control
        LFH.Gradient = -1
        LFH.Max = 1
        LFH.Min = 0
        LFH.SensorArc1 = SA3
        LFH.SensorType = 8
        LFH.SensorPresetType = 2
        LFH.Setpoint = -1

        CCF.ControlType = 4 'Chain control

        For I As Integer = 1 To doc.EnergyCentre.GetCalendar.GetDayTypeCount
            Dim DayType As TPD.PlantDayType = doc.EnergyCentre.GetCalendar.GetDayType(I)

            SPC.AddDayType(DayType)
            LFH.AddDayType(DayType)
            CCF.AddDayType(DayType)

        Next
        SPC.SetPosition(150, 280)
        LFH.SetPosition(380, 280)
        CCF.SetPosition(265, 250)

        ' The array order matters because of the index arithmetic below. FreshAirFan, ExtractFan
        ' and TerminalZone must stay at positions 3, 4 and 5. PreHeatCoil is appended last so
        ' those positions hold, and CompSize is the count of components per copy.
        Dim CompArray(5) As TPD.SystemComponent
        CompArray(0) = FreshAirIn1
        CompArray(1) = ExtractOut2
        CompArray(2) = Exchanger
        CompArray(3) = FreshAirFan
        CompArray(4) = ExtractFan
        CompArray(5) = TerminalZone
        Dim CompSize As Short = 6
        If firstMbr.PreHeatCoil.Enabled Then
            ReDim Preserve CompArray(6)
            CompArray(6) = PreHeatCoil
            CompSize = 7
        End If

        Dim CntrlArray(2) As TPD.Controller
        CntrlArray(0) = SPC
        CntrlArray(1) = LFH
        CntrlArray(2) = CCF

        ' The group contains these components and controllers and is repeated once per member.
        Dim grp As TPD.ComponentGroup = sys.AddGroup(CompArray, CntrlArray)
        grp.SetMultiplicity(Members.Count)

        For Each mbr As sysVRFMechVentMember In Members
            mbr.ExtractFan.FlowRate = mbr.FreshAirFan.FlowRate
            ' The lookup index is the member's position times CompSize plus an offset. The offsets
            ' 4, 5 and 6 are one above array positions 3, 4 and 5, which assumes GetComponent
            ' counts from 1 with copies laid out back to back. Example: with preheat, CompSize is
            ' 7, so the third member's fresh-air fan is component 2*7+4 = 18.
            Dim faf As TPD.Fan = CType(mbr.FreshAirFan.Export(grp.GetComponent((Members.IndexOf(mbr) * CompSize) + 4), False), TPD.Fan)
            Dim exf As TPD.Fan = CType(mbr.ExtractFan.Export(grp.GetComponent((Members.IndexOf(mbr) * CompSize) + 5), False), TPD.Fan)
            Dim szn As TPD.SystemZone = mbr.Zone.Export(grp.GetComponent((Members.IndexOf(mbr) * CompSize) + 6), False)

            ' The member's terminal fan and coils are wrapped as a fan coil unit and exported into
            ' that member's zone as a DX coil unit.
            Dim fcu As compFanCoilUnit = New compFanCoilUnit(mbr, mbr.Fan, mbr.HeatingCoil, mbr.CoolingCoil, tpdxEnums.ZoneCompPositionType.Terminal, True)
            Dim dxu As TPD.DXCoilUnit = CType(fcu.Export(szn, True), TPD.DXCoilUnit)
            If mbr.Fan.FanType = tpdxEnums.FanType.Sized Then
                ' Design flow sizing uses the coils' design conditions only when the terminal fan
                ' is sized, and only for coils that have a design condition.
                If mbr.HeatingCoil.DesignCondition IsNot Nothing Then dxu.DesignFlowRate.AddDesignCondition(mbr.HeatingCoil.DesignCondition.TPDObject)
                If mbr.CoolingCoil.DesignCondition IsNot Nothing Then dxu.DesignFlowRate.AddDesignCondition(mbr.CoolingCoil.DesignCondition.TPDObject)
            End If
            If mbr.FreshAirFan.FanType = tpdxEnums.FanType.Sized Then
                ' A sized fresh-air fan switches both the fresh-air and extract fans to
                ' size-derived flow, since their flows were equalised above.
                faf.DesignFlowType = TPD.tpdFlowRateType.tpdFlowSizeDerived
                exf.DesignFlowType = TPD.tpdFlowRateType.tpdFlowSizeDerived
            End If
            If mbr.Fan.FanType = tpdxEnums.FanType.Sized Then
                ' Both sizing values of the zone flow take the same temperature difference.
                szn.FlowRate.SizeValue1 = mbr.Fan.SizingDeltaT
                szn.FlowRate.SizeValue2 = mbr.Fan.SizingDeltaT
            End If

            ' This is reassigned on every pass, so the system keeps the last member's
            ' multiplicity.
            sys.Multiplicity = mbr.Multiplicity
            dxu.ZonePosition = TPD.tpdZoneComponentPosition.tpdZoneComponentInlet
        Next
    End Sub

    ''' <summary>
    ''' Each of this system's zone GUIDs must be a key in zones, otherwise the Dictionary indexer
    ''' throws. Assigning res.Zones creates blank members, which are then filled from the source
    ''' member found by the same zone GUID.
    ''' </summary>
    Public Overrides Function Clone(ByVal zones As System.Collections.Generic.Dictionary(Of String, Zone), ByVal grps As System.Collections.Generic.Dictionary(Of BaseGroup, BaseGroup), ByVal dcs As System.Collections.Generic.Dictionary(Of DesignCondition, DesignCondition)) As HVACSystem
        Dim res As New sysVRFMechVent
        res.Description = Description
        res.Multiplicity = Multiplicity
        res.Name = Name
        res.GUID = GUID
        res.ExcludeFromExport = ExcludeFromExport
        res.ExtractFanType = ExtractFanType

        Dim z As New System.Collections.ObjectModel.Collection(Of Zone)
        For Each zn As Zone In Me.Zones
            z.Add(zones(zn.GUID))
        Next
        res.Zones = z

        For Each mbr As sysVRFMechVentMember In res.Members
            Dim src As sysVRFMechVentMember = FindMemberByGUID(mbr.Zone.GUID)

            mbr.Description = src.Description
            ' Components are cloned with the new system as owner and with the design-condition and
            ' group maps, so references can point at the cloned objects.
            mbr.ExtractFan = src.ExtractFan.Clone(res, Nothing, dcs, grps)
            mbr.FreshAirFan = src.FreshAirFan.Clone(res, Nothing, dcs, grps)
            mbr.HeatingCoil = src.HeatingCoil.Clone(res, Nothing, dcs, grps)
            mbr.CoolingCoil = src.CoolingCoil.Clone(res, Nothing, dcs, grps)
            mbr.Exchanger = src.Exchanger.Clone(res, Nothing, dcs, grps)
            mbr.TerminalFlowRate = src.TerminalFlowRate
            mbr.PreHeatCoil = src.PreHeatCoil.Clone(res, Nothing, dcs, grps)
            mbr.Fan = src.Fan.Clone(res, Nothing, dcs, grps)
            ' As in AddZone, InitComponents runs after all components are replaced, and the parent
            ' links and the zone's system are then repointed to the clone.
            mbr.InitComponents()
            mbr.HeatingCoil.ParentObject = res
            mbr.CoolingCoil.ParentObject = res
            mbr.Fan.ParentObject = res
            Dim Z1 As Zone = mbr.Zone
            Z1.System = res
        Next
        ' The regulations object is cloned only when present; otherwise the clone keeps its
        ' constructor value.
        If RegsObject IsNot Nothing Then res.RegsObject = RegsObject.Clone
        Return res
    End Function

    ''' <summary>
    ''' Captures the first member's settings as the system-wide values. Any exception, such as an
    ''' empty Members, falls back to the base implementation.
    ''' </summary>
    Public Overrides Sub UpdatePropertyTransferStore()
        Try
            Dim Mbr As sysVRFMechVentMember = Members.Item(0)
            PropertyTransferStore.SupplyFanSet = True
            PropertyTransferStore.SupplyFanSFP = Mbr.FreshAirFan.SFP
            PropertyTransferStore.SupplyFanHeatGain = Mbr.FreshAirFan.HeatGainFactor
            PropertyTransferStore.ExtractFanSet = True
            PropertyTransferStore.ExtractFanSFP = Mbr.ExtractFan.SFP
            PropertyTransferStore.ExtractFanHeatGain = Mbr.ExtractFan.HeatGainFactor
            PropertyTransferStore.ExchangerSet = True
            PropertyTransferStore.ExchangerSensEff = Mbr.Exchanger.SensibleEfficiency
            PropertyTransferStore.ExchangerLateEff = Mbr.Exchanger.LatentEfficiency
            PropertyTransferStore.TerminalFanSet = True
            ' Only one terminal flow field is filled, matching the fan type. A sized fan records
            ' no flow value, only its type.
            If Mbr.Fan.FanType = tpdxEnums.FanType.AirChangesPerHour Then
                PropertyTransferStore.TerminalFanFlowRateACH = Mbr.Fan.FlowRateACH
            ElseIf Mbr.Fan.FanType = tpdxEnums.FanType.LitrePerSecPerMetreSq Then
                PropertyTransferStore.TerminalFanFlowPerArea = Mbr.Fan.FlowRatePerMetreSq
            ElseIf Mbr.Fan.FanType <> tpdxEnums.FanType.Sized Then
                PropertyTransferStore.TerminalFanFlowRate = Mbr.Fan.FlowRate
            End If
            PropertyTransferStore.TerminalFanSFP = Mbr.Fan.SFP
            PropertyTransferStore.TerminalFanHeatGain = Mbr.Fan.HeatGainFactor
            PropertyTransferStore.TerminalFanFlowSizeType = Mbr.Fan.FanType

            ' The UKBR adjustment runs after all fields are filled, so it sees the complete store.
            If tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then PropertyTransferStore.AmendForUKBR()
        Catch
            MyBase.UpdatePropertyTransferStore()
        End Try
    End Sub

    Public Overrides Sub ApplyPropertyTransferStore()
        Try
            Dim pts As PropertyTransferStore = Me.PropertyTransferStore
            ' Each block writes to all members only when its flag is set, and the Update method
            ' above sets all four.
            If pts.SupplyFanSet Then
                For Each mbr As sysVRFMechVentMember In Members
                    mbr.FreshAirFan.SFP = pts.SupplyFanSFP
                    mbr.FreshAirFan.HeatGainFactor = pts.SupplyFanHeatGain
                Next
            End If
            If pts.ExtractFanSet Then
                For Each mbr As sysVRFMechVentMember In Members
                    mbr.ExtractFan.SFP = pts.ExtractFanSFP
                    mbr.ExtractFan.HeatGainFactor = pts.ExtractFanHeatGain
                Next
            End If
            If pts.ExchangerSet Then
                For Each mbr As sysVRFMechVentMember In Members
                    mbr.Exchanger.SensibleEfficiency = pts.ExchangerSensEff
                    mbr.Exchanger.LatentEfficiency = pts.ExchangerLateEff
                Next
            End If
            If pts.TerminalFanSet Then
                For Each mbr As sysVRFMechVentMember In Members
                    mbr.Fan.SFP = pts.TerminalFanSFP
                    ' A zero value counts as "not given" and leaves the member's flow unchanged,
                    ' so a flow of 0 cannot be pushed to members this way. The fan type is always
                    ' overwritten.
                    If pts.TerminalFanFlowRateACH <> 0 Then mbr.Fan.FlowRateACH = pts.TerminalFanFlowRateACH
                    If pts.TerminalFanFlowRate <> 0 Then mbr.Fan.FlowRate = pts.TerminalFanFlowRate
                    If pts.TerminalFanFlowPerArea <> 0 Then mbr.Fan.FlowRatePerMetreSq = pts.TerminalFanFlowPerArea
                    mbr.Fan.HeatGainFactor = pts.TerminalFanHeatGain
                    mbr.Fan.FanType = pts.TerminalFanFlowSizeType
                Next
            End If
        Catch ex As Exception
            ' Any exception part-way through falls back to the base implementation, and members
            ' already changed keep their new values.
            MyBase.ApplyPropertyTransferStore()
        End Try
    End Sub

    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        ' The base fields are handled first, and then this class's extract-fan type under its own
        ' element name.
        MyBase.Serialise(node)
        node.Serialise("ExtractFanType", ExtractFanTypeField)

        ' After a read, components are re-initialised from the loaded data; on write nothing
        ' further is done.
        If node.Type = XmlWrapper.WRType.Read Then
            InitComponents()
        End If
    End Sub
End Class
