' Models a combined heating and hot-water plant: a CHP-and-boiler heating side whose port is the
' left port of the hot-water side's heat exchanger, so one CHP can serve both loads. Init builds
' both sub-circuits with default settings, and InitComponents rebuilds the Components list from
' them. Export names, lays out and wires the components into a TPD plant room, including a
' controller network. RetrieveResults later re-binds each component to the simulated document by
' GUID, splits the CHP output hour by hour between heating and hot water, and rewrites the
' boilers' custom profiles. Both fields are shared by every member, and Export and RetrieveResults
' need both groups to be assigned.
Imports System.ComponentModel
Imports TPDx.tpdxEnums

Public Class hdcircBoilerCHP
    Inherits BaseCircuit

    ''' <summary>
    ''' Heating side; its Port is taken from the hot-water exchanger, so it must stay paired with
    ''' dcircField.
    ''' </summary>
    Private hcircField As hcircBoilerCHPPort = Nothing
    ''' <summary>
    ''' Hot-water side; its exchanger's left port is the heating side's connection point.
    ''' </summary>
    Private dcircField As dcircBoilerExch = Nothing

    ''' <summary>
    ''' Source of every localized label and name format used below.
    ''' </summary>
    Private rm As Resources.ResourceManager = My.Resources.ResourceManager

    ''' <summary>
    ''' Leaves both groups as Nothing; a group must be assigned before Export or RetrieveResults,
    ''' because both dereference HeatGroup and DHWGroup without checks.
    ''' </summary>
    Public Sub New()
        Init()
    End Sub

    ''' <summary>
    ''' Links each group to its sub-circuit in both directions and registers it with the project's
    ''' plant room; both arguments must be non-null, because their Circuit properties are set
    ''' directly.
    ''' </summary>
    Public Sub New(ByVal heatgrp As HeatGroup, ByVal dhwgrp As DHWGroup)
        Init()

        Me.HeatingCircuit.HeatGroup = heatgrp
        Me.DHWCircuit.DHWGroup = dhwgrp


        heatgrp.Circuit = Me.HeatingCircuit
        dhwgrp.Circuit = Me.DHWCircuit

        ' The Contains checks stop a group that is already registered from being listed twice.
        If Not TheProject.Plantroom.HeatGroups.Contains(heatgrp) Then TheProject.Plantroom.HeatGroups.Add(heatgrp)
        If Not TheProject.Plantroom.DHWGroups.Contains(dhwgrp) Then TheProject.Plantroom.DHWGroups.Add(dhwgrp)

    End Sub

    ''' <summary>
    ''' dcircField must be created before hcircField takes its port, because that port is the DHW
    ''' exchanger's LeftPort.
    ''' </summary>
    Private Sub Init()

        Name = rm.GetString("LBL_NewHeatingAndDHWCircuit")

        'This sets up the 4 pipe DHW circuit
        Me.dcircField = New dcircBoilerExch
        Me.hcircField = New hcircBoilerCHPPort
        'Setup the parent for each as this one because it will persist while the others get regenerated
        Me.dcircField.Parent = Me
        Me.hcircField.Parent = Me
        ' The heating side shares the exchanger's port object rather than owning one, so
        ' renumbering it also changes the exchanger's left port.
        Me.hcircField.Port = dcircField.Exchanger.LeftPort
        Me.hcircField.Port.PortNumber = 1

        ' With DHW priority, Export skips the extra heating-priority bypass controllers.
        Me.hcircField.Priority = PriorityType.DHW

        Me.hcircField.BoilerPump.Name = rm.GetString("LBL_HeatSideBoilerPump")
        Me.hcircField.CHPPump.Name = rm.GetString("LBL_HeatSideCHPPump")

        Me.dcircField.Pump.Name = rm.GetString("LBL_DHWSidePump")

        ' The group mask is built by integer addition, so each flag must be added only once or the
        ' sum becomes a different value.
        Me.hcircField.CHP.GroupType = GroupType.A_Only
        Me.hcircField.CHP.GroupType += GroupType.DHW
        Me.hcircField.CHP.GroupType += GroupType.HW

        ' The CHP is sized on the DHW load at its full fraction (1).
        Me.hcircField.CHP.SizeMethod = CHPSizeMethod.DHW
        Me.hcircField.CHP.SizeFraction = 1

        Me.hcircField.Boiler.GroupType = GroupType.A_Only
        Me.hcircField.Boiler.GroupType += GroupType.HW
        ' Matches the heating exchanger's setpoint of 71 set below.
        Me.hcircField.Boiler.Setpoint = 71

        Me.dcircField.Boiler.GroupType = GroupType.A_Only
        Me.dcircField.Boiler.GroupType += GroupType.DHW
        ' Matches the DHW exchanger's setpoint of 60 below; Export's heating-priority controller
        ' senses the same boiler's inlet against 60.5.
        Me.dcircField.Boiler.MinTemp = 60

        ' The heating exchanger is bypassed and controlled on its left side, and the DHW exchanger
        ' on its right.
        Me.hcircField.HeatExchanger.Bypass = HeatExchangerBypassType.Left
        Me.hcircField.HeatExchanger.Setpoint = 71
        Me.hcircField.HeatExchanger.SetpointPosition = HeatExchangerBypassType.Left

        Me.dcircField.Exchanger.Bypass = HeatExchangerBypassType.Right
        Me.dcircField.Exchanger.Setpoint = 60
        Me.dcircField.Exchanger.SetpointPosition = HeatExchangerBypassType.Right

        ' Runs last, so the Components list reflects the fully configured sub-circuits.
        InitComponents()

    End Sub

    ''' <summary>
    ''' Rebuilds the list in a fixed order: CHP, heating boiler, CHP pump, heating pump, DHW pump,
    ''' DHW boiler. Exchangers and groups are not listed. It also points any assigned group back at
    ''' the current sub-circuit, which matters after the fields are replaced, as in Clone.
    ''' </summary>
    Public Overrides Sub InitComponents()
        Me.Components.Clear()
        Me.Components.Add(hcircField.CHP)
        Me.Components.Add(hcircField.Boiler)
        Me.Components.Add(hcircField.CHPPump)
        Me.Components.Add(hcircField.BoilerPump)

        Me.Components.Add(dcircField.Pump)
        Me.Components.Add(dcircField.Boiler)

        If Not Me.hcircField.HeatGroup Is Nothing Then
            If Not Me.hcircField.HeatGroup Is Nothing Then Me.hcircField.HeatGroup.Circuit = hcircField
        End If
        If Not Me.dcircField.DHWGroup Is Nothing Then
            If Not Me.dcircField.DHWGroup Is Nothing Then Me.dcircField.DHWGroup.Circuit = dcircField
        End If
    End Sub


    Public Overrides ReadOnly Property Type() As CircuitType
        Get
            Return CircuitType.HD_BoilerCHP
        End Get
    End Property

    ''' <summary>
    ''' Detaches both groups, removes them from the plant room lists and drops the references.
    ''' Export and RetrieveResults cannot run after this until new groups are assigned.
    ''' </summary>
    Public Overrides Sub Clear()

        If Not dcircField.DHWGroup Is Nothing Then
            dcircField.DHWGroup.Circuit = Nothing
            If TheProject.Plantroom.DHWGroups.Contains(dcircField.DHWGroup) Then TheProject.Plantroom.DHWGroups.Remove(dcircField.DHWGroup)
        End If
        dcircField.DHWGroup = Nothing

        If Not hcircField.HeatGroup Is Nothing Then
            hcircField.HeatGroup.Circuit = Nothing
            If TheProject.Plantroom.HeatGroups.Contains(hcircField.HeatGroup) Then TheProject.Plantroom.HeatGroups.Remove(hcircField.HeatGroup)
        End If
        hcircField.HeatGroup = Nothing

    End Sub

    ''' <summary>
    ''' Hidden from the property grid; reports DHW plus HW, without the A_Only flag that the
    ''' components carry.
    ''' </summary>
    <Browsable(False)> _
    Public Overrides ReadOnly Property GroupTypes() As Integer
        Get
            Dim a As Integer = 0
            a += GroupType.DHW
            a += GroupType.HW
            Return a
        End Get
    End Property

    ''' <summary>
    ''' Replacing a sub-circuit here does not reset Parent, Port or Components; Clone does that
    ''' itself after assigning.
    ''' </summary>
    Public Property HeatingCircuit() As hcircBoilerCHPPort
        Get
            Return hcircField
        End Get
        Set(ByVal value As hcircBoilerCHPPort)
            hcircField = value
        End Set
    End Property
    Public Property DHWCircuit() As dcircBoilerExch
        Get
            Return dcircField
        End Get
        Set(ByVal value As dcircBoilerExch)
            dcircField = value
        End Set
    End Property

    ''' <summary>
    ''' Names every component from Me.Name, exports the DHW side then the heating side, and only
    ''' then positions and orients their TPDObjects. It then builds the controller network.
    ''' </summary>
    Public Overrides Sub Export(ByVal plnt As TPD.PlantRoom, ByVal offset As Point)

        Me.HeatingCircuit.CHP.Name = String.Format(rm.GetString("FMT_NameCHP"), Me.Name)
        Me.HeatingCircuit.CHPPump.Name = String.Format(rm.GetString("FMT_NameCHPPump"), Me.Name)
        Me.HeatingCircuit.HeatExchanger.Name = String.Format(rm.GetString("FMT_NameHeatingCircuitExchanger"), Me.Name)
        Me.HeatingCircuit.Boiler.Name = String.Format(rm.GetString("FMT_NameBackupHeatingBoiler"), Me.Name)
        Me.HeatingCircuit.BoilerPump.Name = String.Format(rm.GetString("FMT_NameHeatingPump"), Me.Name)
        Me.HeatingCircuit.HeatGroup.Name = String.Format(rm.GetString("FMT_NameHeatingCollection"), Me.Name)
        Me.DHWCircuit.Exchanger.Name = String.Format(rm.GetString("FMT_NameDHWCircuitExchanger"), Me.Name)
        Me.DHWCircuit.Pump.Name = String.Format(rm.GetString("FMT_NameDHWPump"), Me.Name)
        Me.DHWCircuit.Boiler.Name = String.Format(rm.GetString("FMT_NameBackupDHWBoiler"), Me.Name)
        Me.DHWCircuit.DHWGroup.Name = String.Format(rm.GetString("FMT_NameDHWCollection"), Me.Name)

        Me.DHWCircuit.Export(plnt, offset)
        Me.HeatingCircuit.Export(plnt, offset)

        ' Positions are offsets within the Size box of 440 by 540; for an offset of (1000, 500)
        ' the CHP is placed at (1000, 710) and the DHW group at (1070, 960).
        Me.HeatingCircuit.CHP.TPDObject.SetPosition(CInt(offset.X + 0), CInt(offset.Y + 210))
        Me.HeatingCircuit.CHPPump.TPDObject.SetPosition(CInt(offset.X + 100), CInt(offset.Y + 200))
        Me.HeatingCircuit.HeatExchanger.TPDObject.SetPosition(CInt(offset.X + 200), CInt(offset.Y + 160))
        Me.HeatingCircuit.Boiler.TPDObject.SetPosition(CInt(offset.X + 160), CInt(offset.Y + 20))
        Me.HeatingCircuit.BoilerPump.TPDObject.SetPosition(CInt(offset.X + 250), CInt(offset.Y + 10))
        Me.HeatingCircuit.HeatGroup.TPDObject.SetPosition(CInt(offset.X + 360), CInt(offset.Y + 0))

        Me.DHWCircuit.Exchanger.TPDObject.SetPosition(CInt(offset.X + 200), CInt(offset.Y + 290))
        Me.DHWCircuit.Pump.TPDObject.SetPosition(CInt(offset.X + 100), CInt(offset.Y + 330))
        Me.DHWCircuit.Boiler.TPDObject.SetPosition(CInt(offset.X + 200), CInt(offset.Y + 460))
        Me.DHWCircuit.DHWGroup.TPDObject.SetPosition(CInt(offset.X + 70), CInt(offset.Y + 460))

        Me.HeatingCircuit.CHP.TPDObject.SetDirection(TPD.tpdDirection.tpdDirectionRight)
        Me.HeatingCircuit.CHPPump.TPDObject.SetDirection(TPD.tpdDirection.tpdDirectionRight)
        Me.HeatingCircuit.HeatExchanger.TPDObject.SetDirection(TPD.tpdDirection.tpdDirectionLeft)
        Me.HeatingCircuit.Boiler.TPDObject.SetDirection(TPD.tpdDirection.tpdDirectionRight)
        Me.HeatingCircuit.BoilerPump.TPDObject.SetDirection(TPD.tpdDirection.tpdDirectionRight)
        Me.HeatingCircuit.HeatGroup.TPDObject.SetDirection(TPD.tpdDirection.tpdDirectionRight)
        Me.DHWCircuit.Exchanger.TPDObject.SetDirection(TPD.tpdDirection.tpdDirectionLeft)
        Me.DHWCircuit.Pump.TPDObject.SetDirection(TPD.tpdDirection.tpdDirectionRight)
        Me.DHWCircuit.Boiler.TPDObject.SetDirection(TPD.tpdDirection.tpdDirectionDown)
        Me.DHWCircuit.DHWGroup.TPDObject.SetDirection(TPD.tpdDirection.tpdDirectionLeft)

        ' Each TPDObject is assigned to its specific TPD type so pipes and sensor targets can be
        ' addressed; the DHW boiler's design delta T is zeroed here.
        Dim dhwboil As TPD.MultiBoiler = DHWCircuit.Boiler.TPDObject
        dhwboil.DesignDeltaT = 0
        Dim dhwpump As TPD.Pump = DHWCircuit.Pump.TPDObject
        Dim dhwgrp As TPD.DHWGroup = DHWCircuit.DHWGroup.TPDObject
        Dim dhwexch As TPD.HeatExchanger = DHWCircuit.Exchanger.TPDObject
        Dim htgpump As TPD.Pump = HeatingCircuit.BoilerPump.TPDObject
        Dim htggrp As TPD.HeatingGroup = HeatingCircuit.HeatGroup.TPDObject
        Dim chppump As TPD.Pump = HeatingCircuit.CHPPump.TPDObject
        Dim htgboil As TPD.MultiBoiler = HeatingCircuit.Boiler.TPDObject

        Dim ctrl_HTGCHPPUMP As TPD.PlantControlArc
        Dim ctrl_HTGPUMP As TPD.PlantControlArc

        Dim ctrl_DHWTOOBIG As TPD.PlantControlArc
        Dim ctrl_DHWPUMP As TPD.PlantControlArc
        Dim ctrl_DHWEXCH As TPD.PlantControlArc
        Dim ctrl_DHWOFF As TPD.PlantControlArc

        Dim ctrl_DHWENABLE As TPD.PlantController
        Dim ctrl_HTGENABLE As TPD.PlantController
        Dim ctrl_TOOBIG As TPD.PlantController
        Dim ctrl_ONOFF As TPD.PlantController
        Dim ctrl_DHWONOFF As TPD.PlantController

        Dim sens_HTGTOOBIGBYPASS As TPD.PlantSensorArc
        Dim sens_HTGENABLE As TPD.PlantSensorArc
        Dim sens_DHWTOOBIGBYPASS As TPD.PlantSensorArc

        Dim ctrl_CHP As TPD.PlantControlArc

        ''local variables
        Dim pa As TPD.PlantController
        Dim pb As TPD.PlantController
        Dim pc As TPD.PlantController
        Dim pArc As TPD.PlantControlArc
        Dim pArc1 As TPD.PlantSensorArc
        Dim pArc2 As TPD.PlantSensorArc
        Dim pArc3 As TPD.PlantSensorArc

        Dim day As TPD.PlantDayType
        Dim idx As Integer

        ' Five controllers are always created. DHWENABLE drives the CHP pump and chains to TOOBIG
        ' and HTGENABLE, HTGENABLE drives the heating pump, and ONOFF drives the DHW pump and
        ' chains to TOOBIG and DHWONOFF.
        ctrl_DHWENABLE = plnt.AddController
        ctrl_HTGENABLE = plnt.AddController
        ctrl_TOOBIG = plnt.AddController
        ctrl_ONOFF = plnt.AddController
        ctrl_DHWONOFF = plnt.AddController

        ctrl_HTGPUMP = ctrl_HTGENABLE.AddControlArc(htgpump)
        ctrl_DHWEXCH = ctrl_ONOFF.AddChainArc(ctrl_TOOBIG)
        ctrl_CHP = ctrl_DHWENABLE.AddControlArc(chppump)
        ctrl_DHWTOOBIG = ctrl_DHWENABLE.AddChainArc(ctrl_TOOBIG)
        ctrl_HTGCHPPUMP = ctrl_DHWENABLE.AddChainArc(ctrl_HTGENABLE)
        ctrl_DHWPUMP = ctrl_ONOFF.AddControlArc(dhwpump)
        ctrl_DHWOFF = ctrl_ONOFF.AddChainArc(ctrl_DHWONOFF)

        ' TOOBIG senses the DHW group, HTGENABLE senses the heating group, and DHWONOFF senses the
        ' DHW group's first output pipe.
        sens_HTGENABLE = ctrl_TOOBIG.AddSensorArcToComponent(dhwgrp, 1)
        sens_HTGTOOBIGBYPASS = ctrl_HTGENABLE.AddSensorArcToComponent(htggrp, 1)
        sens_DHWTOOBIGBYPASS = ctrl_DHWONOFF.AddSensorArc(dhwgrp.GetOutputPipe(1, 1))

        ctrl_DHWENABLE.SetPosition(offset.X + 150, offset.Y + 250)
        ctrl_TOOBIG.SetPosition(offset.X + 160, offset.Y + 420)
        ctrl_HTGENABLE.SetPosition(offset.X + 300, offset.Y + 60)
        ctrl_ONOFF.SetPosition(offset.X + 130, offset.Y + 380)
        ctrl_DHWONOFF.SetPosition(offset.X + 100, offset.Y + 420)

        ' These control types are set by casting raw numbers rather than named enum members.
        ctrl_DHWENABLE.ControlType = CType(4, TPD.tpdControlType)
        ctrl_ONOFF.ControlType = CType(3, TPD.tpdControlType)
        ' TOOBIG and HTGENABLE share identical settings: a 0 to 1 output, gradient 1, setpoint
        ' 0.2, band 0.1 and sensor type 10.
        ctrl_TOOBIG.Band = 0.1
        ctrl_TOOBIG.ControlType = TPD.tpdControlType.tpdControlTypeAirHumidity
        ctrl_TOOBIG.Gradient = 1
        ctrl_TOOBIG.Max = 1
        ctrl_TOOBIG.Min = 0
        ctrl_TOOBIG.SensorArc1 = sens_HTGENABLE
        ctrl_TOOBIG.SensorType = 10
        ctrl_TOOBIG.Setpoint = 0.2
        ctrl_HTGENABLE.Band = 0.1
        ctrl_HTGENABLE.ControlType = TPD.tpdControlType.tpdControlTypeAirHumidity
        ctrl_HTGENABLE.Gradient = 1
        ctrl_HTGENABLE.Max = 1
        ctrl_HTGENABLE.Min = 0
        ctrl_HTGENABLE.SensorArc1 = sens_HTGTOOBIGBYPASS
        ctrl_HTGENABLE.SensorType = 10
        ctrl_HTGENABLE.Setpoint = 0.2
        ' With a band of 0, DHWONOFF acts on its temperature sensor against a setpoint of 10.
        ctrl_DHWONOFF.Band = 0
        ctrl_DHWONOFF.ControlType = TPD.tpdControlType.tpdControlTypeAirHumidity
        ctrl_DHWONOFF.Gradient = 1
        ctrl_DHWONOFF.Max = 1
        ctrl_DHWONOFF.Min = 0
        ctrl_DHWONOFF.SensorArc1 = sens_DHWTOOBIGBYPASS
        ctrl_DHWONOFF.SensorType = TPD.tpdSensorType.tpdSensorTypeTemp
        ctrl_DHWONOFF.Setpoint = 10

        'Add the controller to the correct day types
        For idx = 1 To plnt.GetEnergyCentre.GetCalendar.GetDayTypeCount 'Add it to all dayctypes
            day = plnt.GetEnergyCentre.GetCalendar.GetDayType(idx)
            ctrl_DHWENABLE.AddDayType(day)
            ctrl_HTGENABLE.AddDayType(day)
            ctrl_TOOBIG.AddDayType(day)
            ctrl_ONOFF.AddDayType(day)
            ctrl_DHWONOFF.AddDayType(day)
        Next

        'If we have priority on heating then create bypass control
        If Me.HeatingCircuit.Priority = PriorityType.Heating Then

            pa = plnt.AddController
            pb = plnt.AddController
            pc = plnt.AddController


            pArc = pa.AddControlArc(dhwexch)
            pArc = pa.AddChainArc(pb)
            pArc = pa.AddChainArc(pc)

            'sensor arcs (difference between output and input of the boiler)
            pArc1 = pb.AddSensorArc(htgboil.GetOutputPipe(1, 1))
            ' pb takes the heating boiler's output and input pipe temperatures as its two sensors,
            ' with setpoint 0.01 and band 0.01 on a 0 to 1 output.
            pArc2 = pb.AddSensorArc(htgboil.GetInputPipe(1, 1))
            ' pc senses the DHW boiler's inlet against 60.5 with a band of 0.5.
            pArc3 = pc.AddSensorArc(dhwboil.GetInputPipe(1, 1))


            pa.ControlType = CType(4, TPD.tpdControlType)
            pb.ControlType = CType(1, TPD.tpdControlType)
            pb.SensorArc1 = pArc1
            pb.SensorArc2 = pArc2
            pb.SensorType = TPD.tpdSensorType.tpdSensorTypeTemp
            pb.Setpoint = 0.01
            pb.Band = 0.01
            pb.Gradient = 1
            pb.Min = 0
            pb.Max = 1
            pc.ControlType = TPD.tpdControlType.tpdControlTypeAirHumidity
            pc.SensorArc1 = pArc3
            pc.SensorType = TPD.tpdSensorType.tpdSensorTypeTemp
            pc.Setpoint = 60.5
            pc.Band = 0.5
            pc.Gradient = 1
            pc.Min = 0
            pc.Max = 1

            pa.SetPosition(offset.X + 400, offset.Y + 300)
            pb.SetPosition(offset.X + 400, offset.Y + 180)
            pc.SetPosition(offset.X + 400, offset.Y + 380)

            For idx = 1 To plnt.GetEnergyCentre.GetCalendar.GetDayTypeCount 'Add it to all dayctypes
                day = plnt.GetEnergyCentre.GetCalendar.GetDayType(idx)
                pa.AddDayType(day)
                pb.AddDayType(day)
                pc.AddDayType(day)
            Next

        End If
    End Sub

    ''' <summary>
    ''' The constructor's Init builds default sub-circuits, which are then replaced by clones made
    ''' with the mapping dictionaries. Parents and the port link are then re-pointed at the copy,
    ''' and InitComponents rebuilds the component list and group links.
    ''' </summary>
    Public Overrides Function Clone(ByVal srcs As Dictionary(Of FuelSource, FuelSource), ByVal renews As Dictionary(Of Renewable, Renewable), ByVal grps As Dictionary(Of BaseGroup, BaseGroup)) As BaseCircuit

        Dim circ As New hdcircBoilerCHP

        circ.BRUKL_HVACMonitoring = Me.BRUKL_HVACMonitoring
        circ.Name = Me.Name
        circ.HeatingCircuit = Me.HeatingCircuit.Clone(srcs, renews, grps)
        circ.DHWCircuit = Me.DHWCircuit.Clone(srcs, renews, grps)

        ' Ties the cloned heating port to the cloned DHW exchanger, so the pair inside the copy
        ' stays linked to each other.
        circ.HeatingCircuit.Port.Parent = circ.DHWCircuit.Exchanger
        circ.HeatingCircuit.Parent = circ
        circ.DHWCircuit.Parent = circ

        circ.InitComponents()

        circ.CircuitLength = Me.CircuitLength

        Return circ

    End Function

    ''' <summary>
    ''' Only the first plant room is read, and each component's TPDObject is re-bound by matching
    ''' GUIDs, so the GUIDs must match those in the simulated document. Missing matches leave the
    ''' earlier TPDObject in place.
    ''' </summary>
    Public Overrides Function RetrieveResults(ByVal doc As TPD.TPDDoc) As System.Collections.ObjectModel.Collection(Of ResultContainer)
        Dim plantroom As TPD.PlantRoom = doc.EnergyCentre.GetPlantRoom(1)

        ' Variables for tpd
        Dim x As Integer
        Dim plantComponent As TPD.PlantComponent
        Dim guid As String
        Dim chp As TPD.CHP
        Dim dhwhex As TPD.HeatExchanger
        Dim htgchpExch As TPD.HeatExchanger


        ' Values for current hour
        Dim deltaT11 As Double
        Dim bypassDelta As Double
        Dim actualDelta As Double

        ' Separate those from boiler results
        Dim heatingGroupResults As ResultContainer
        Dim dhwGroupResults As ResultContainer
        Dim chpTotalResults As ResultContainer
        Dim htgboilerResults As System.Collections.ObjectModel.Collection(Of ResultContainer)
        Dim dhwboilerResults As System.Collections.ObjectModel.Collection(Of ResultContainer)
        Dim dhwboilprofiles As Dictionary(Of compBoilerProfile, Double)

        Dim dhwbrundelta As Double
        Dim brunDelta As Double
        Dim heatingboilProfiles As Dictionary(Of compBoilerProfile, Double)

        Dim dhwbypasses As System.Collections.ObjectModel.Collection(Of ResultContainer)
        Dim htgboilbypasses As System.Collections.ObjectModel.Collection(Of ResultContainer)
        Dim dhwboilbypasses As System.Collections.ObjectModel.Collection(Of ResultContainer)

        For x = 1 To plantroom.GetComponentCount
            plantComponent = plantroom.GetComponent(x)
            guid = GetComponentGUID(plantComponent)

            If guid = HeatingCircuit.Boiler.GUID Then HeatingCircuit.Boiler.TPDObject = plantComponent
            If guid = HeatingCircuit.BoilerPump.GUID Then HeatingCircuit.BoilerPump.TPDObject = plantComponent
            If guid = HeatingCircuit.CHP.GUID Then HeatingCircuit.CHP.TPDObject = plantComponent
            If guid = HeatingCircuit.CHPPump.GUID Then HeatingCircuit.CHPPump.TPDObject = plantComponent
            If guid = Me.DHWCircuit.Pump.GUID Then Me.DHWCircuit.Pump.TPDObject = plantComponent
            If guid = DHWCircuit.Boiler.GUID Then DHWCircuit.Boiler.TPDObject = plantComponent
            If guid = HeatingCircuit.HeatGroup.GUID Then HeatingCircuit.HeatGroup.TPDObject = plantComponent
            If guid = DHWCircuit.DHWGroup.GUID Then DHWCircuit.DHWGroup.TPDObject = plantComponent
            If guid = Me.HeatingCircuit.HeatExchanger.GUID Then Me.HeatingCircuit.HeatExchanger.TPDObject = plantComponent
            If guid = Me.DHWCircuit.Exchanger.GUID Then Me.DHWCircuit.Exchanger.TPDObject = plantComponent
        Next

        chp = Me.HeatingCircuit.CHP.TPDObject
        dhwhex = Me.HeatingCircuit.HeatExchanger.TPDObject
        htgchpExch = DHWCircuit.Exchanger.TPDObject
        ' Hourly temperature arrays are read with 1-based indices (x + 1), while the result arrays
        ' below are 0-based.
        Dim dhwinputtemps As System.Array = chp.GetInputPipe(1, 1).GetTempHourly
        Dim dhwoutputtemps As System.Array = chp.GetOutputPipe(1, 1).GetTempHourly
        Dim htginputtemps As System.Array = dhwhex.GetInputPipe(2, 1).GetTempHourly
        Dim htgoutputtemps As System.Array = dhwhex.GetOutputPipe(2, 1).GetTempHourly

        Dim heatchpinputtemps As System.Array = htgchpExch.GetInputPipe(1, 1).GetTempHourly
        Dim heatchpoutputtemps As System.Array = htgchpExch.GetOutputPipe(1, 1).GetTempHourly

        ' Separate the result containers for each demand
        heatingGroupResults = Me.HeatingCircuit.HeatGroup.GetResults
        dhwGroupResults = Me.DHWCircuit.DHWGroup.GetResults
        htgboilerResults = Me.HeatingCircuit.Boiler.GetDemand
        dhwboilerResults = Me.DHWCircuit.Boiler.GetDemand
        chpTotalResults = Me.HeatingCircuit.CHP.GetDemand


        Dim chpResults As System.Collections.ObjectModel.Collection(Of ResultContainer) = Me.HeatingCircuit.CHP.GetResults
        ' chpResults(0) supplies the hourly values that are split, and chpResults(1) is appended
        ' at the end, so at least two containers are expected.
        Dim chpResultContainer As ResultContainer = chpResults(0)

        Dim dhwTotalEfficiency As Single = Me.HeatingCircuit.HeatGroup.DistributionEfficiency / 100
        Dim hwTotalEfficiency As Single = Me.DHWCircuit.DHWGroup.DistributionEfficiency / 100

        ' Bounds of 8759 give 8760 elements, one per hour of a 365-day year; unset hours stay at
        ' zero.
        Dim chpDHW(8759) As Single
        Dim chpHW(8759) As Single
        Dim chpBypassDHW(8759) As Single
        Dim chpBypassHW(8759) As Single


        ' Separate the CHP output between heating and DHW
        For x = 0 To 8759
            ' Calculate the deltas on the other system
            dhwbrundelta = dhwoutputtemps(x + 1) - dhwinputtemps(x + 1)
            ' The CHP's temperature rise is the reference. The heating exchanger's pipe-2 drop
            ' sets the heating share, and the DHW exchanger's pipe-1 drop sets the DHW share.
            brunDelta = htginputtemps(x + 1) - htgoutputtemps(x + 1)
            deltaT11 = heatchpinputtemps(x + 1) - heatchpoutputtemps(x + 1)

            ' Example: a CHP rise of 20, heating drop of 5 and DHW drop of 15 give factors 0.25
            ' and 0.75, so a CHP value of 100 becomes 25 for heating and 75 for DHW. The factors
            ' are not clamped or normalised. When the rise is zero or negative, that hour is zero
            ' for every array.
            If dhwbrundelta > 0 Then
                bypassDelta = brunDelta / dhwbrundelta
                actualDelta = deltaT11 / dhwbrundelta
                chpHW(x) = chpResultContainer.Values(x) * bypassDelta
                chpDHW(x) = chpResultContainer.Values(x) * actualDelta
                chpBypassHW(x) = chpTotalResults.Values(x) * bypassDelta
                chpBypassDHW(x) = chpTotalResults.Values(x) * actualDelta
            Else
                chpHW(x) = 0
                chpDHW(x) = 0
            End If

        Next

        ' Despite its name, this collection gathers every result the circuit returns: the CHP
        ' split, retyped boiler results, the heating boiler's demand containers, the second CHP
        ' result, and the pump and group results.
        dhwbypasses = New System.Collections.ObjectModel.Collection(Of ResultContainer)
        Dim chpDHWResults As New ResultContainer(Me.HeatingCircuit.CHP, ResultCategoryType.CHPDHWConsumption, Me.HeatingCircuit.CHP.FuelSource, chpDHW)
        Dim chpHWResults As New ResultContainer(Me.HeatingCircuit.CHP, ResultCategoryType.CHPHeatingConsumption, Me.HeatingCircuit.CHP.FuelSource, chpHW)
        Dim chpBypassTotalResults As New ResultContainer(Me.HeatingCircuit.CHP, ResultCategoryType.HeatingDemand, Nothing, chpBypassHW)

        dhwbypasses.Add(chpDHWResults)
        dhwbypasses.Add(chpHWResults)
        dhwbypasses.Add(chpBypassTotalResults)


        ' Find out what boilers are generating the bypass contribution
        htgboilbypasses = Me.HeatingCircuit.Boiler.GetResults
        ' The boiler result containers are retyped in place before being added, so their Type is
        ' changed on the returned objects.
        For Each rc As ResultContainer In htgboilbypasses
            rc.Type = ResultCategoryType.BoilerHeatingConsumption
            dhwbypasses.Add(rc)
        Next

        dhwboilbypasses = Me.DHWCircuit.Boiler.GetResults
        For Each rc As ResultContainer In dhwboilbypasses
            rc.Type = ResultCategoryType.BoilerDHWConsumption
            dhwbypasses.Add(rc)

        Next

        Dim chpDHWTotal As Double = 0
        Dim chpHeatingTotal As Double = 0

        ' Annual CHP totals come from the demand-based arrays, not from chpResults(0).
        For x = 0 To 8759
            chpDHWTotal += chpBypassDHW(x)
            chpHeatingTotal += chpBypassHW(x)
        Next


        'Calculate per boiler results
        Dim boilerDHWTotal As Double = 0
        'Get the values for making the dhwboil profiles
        dhwboilprofiles = New Dictionary(Of compBoilerProfile, Double)
        ' Each profile's annual demand is keyed by its Obj; a duplicate key makes Dictionary.Add
        ' throw.
        For Each boilprofile As ResultContainer In dhwboilerResults
            boilerDHWTotal += +boilprofile.GetAnnualValue
            dhwboilprofiles.Add(boilprofile.Obj, boilprofile.GetAnnualValue)
        Next
        Dim boilerHWTotal As Double = 0
        'Get the values for making the heating boiler profiles
        heatingboilProfiles = New Dictionary(Of compBoilerProfile, Double)
        For Each boilProfile As ResultContainer In htgboilerResults
            boilerHWTotal += boilProfile.GetAnnualValue
            heatingboilProfiles.Add(boilProfile.Obj, boilProfile.GetAnnualValue)
            dhwbypasses.Add(boilProfile)
        Next

        Dim dhwtotal As Double = chpDHWTotal + boilerDHWTotal
        Dim hwTotal As Double = chpHeatingTotal + boilerHWTotal

        Dim pc As Double = 0
        Dim hc As Double = 0

        ' Find the percentage of profile owned by the chp and apply to boiler
        If dhwtotal <> 0 Then pc = chpDHWTotal / dhwtotal * 100
        If hwTotal <> 0 Then hc = chpHeatingTotal / hwTotal * 100

        ' Set results to correct boilers
        Me.DHWCircuit.Boiler.CustomBoilerProfiles.Clear()
        Dim dhwboiler As New compBoilerProfile(Me.DHWCircuit.Boiler)
        dhwboiler.Capacity = pc
        dhwboiler.FuelSource = Me.HeatingCircuit.CHP.FuelSource
        dhwboiler.IsHeatPump = False
        dhwboiler.Name = rm.GetString("LBL_CHPOriginatedBoiler")
        Me.DHWCircuit.Boiler.CustomBoilerProfiles.Add(dhwboiler)

        Me.HeatingCircuit.Boiler.CustomBoilerProfiles.Clear()
        Dim boiler As New compBoilerProfile(Me.HeatingCircuit.Boiler)
        boiler.Capacity = hc
        boiler.FuelSource = Me.HeatingCircuit.CHP.FuelSource
        boiler.IsHeatPump = False
        boiler.Name = rm.GetString("LBL_CHPOriginatedBoiler")
        Me.HeatingCircuit.Boiler.CustomBoilerProfiles.Add(boiler)
        Dim originalprofbyp As Double

        ' Add the rest of the original boiler profiles too
        For Each prof As compBoilerProfile In Me.DHWCircuit.Boiler.BoilerProfiles
            'Where the total chp fuel is
            originalprofbyp = 0
            ' Each original profile gets its share of the combined total; continuing the example,
            ' a profile of 700 gets 70, so the shares sum to 100 with the CHP's 30. Item throws if
            ' a profile has no demand container.
            If boilerDHWTotal <> 0 Then originalprofbyp = dhwboilprofiles.Item(prof) / dhwtotal * 100

            'Set up prostuff for the temp profile
            Dim p As compBoilerProfile = prof.Copy
            p.Capacity = originalprofbyp
            Me.DHWCircuit.Boiler.CustomBoilerProfiles.Add(p)
        Next

        For Each prof As compBoilerProfile In Me.HeatingCircuit.Boiler.BoilerProfiles
            'Where the total chp fuel is
            Dim origprofbyp As Double = 0
            ' Same share rule as the DHW loop, using the heating totals.
            If boilerHWTotal <> 0 Then origprofbyp = heatingboilProfiles.Item(prof) / hwTotal * 100

            'Set up prostuff for the temp profile
            Dim p As compBoilerProfile = prof.Copy
            p.Capacity = origprofbyp
            Me.HeatingCircuit.Boiler.CustomBoilerProfiles.Add(p)
        Next

        ' Appended after all the CHP and boiler entries, so the CHP split always leads the
        ' returned collection.
        dhwbypasses.Add(chpResults(1))
        dhwbypasses.Add(Me.HeatingCircuit.BoilerPump.GetResults)
        dhwbypasses.Add(Me.HeatingCircuit.CHPPump.GetResults)
        dhwbypasses.Add(Me.HeatingCircuit.HeatGroup.GetResults)
        dhwbypasses.Add(Me.DHWCircuit.DHWGroup.GetResults)
        dhwbypasses.Add(Me.DHWCircuit.Pump.GetResults)


        Return dhwbypasses

    End Function

    Public Overrides ReadOnly Property Size() As System.Drawing.Point
        Get
            ' Bounding box for the layout offsets used in Export.
            Return New Point(440, 540)
        End Get
    End Property

    ''' <summary>
    ''' The base state is written first, then both sub-circuits under the keys "hcirc" and "dcirc";
    ''' renaming a key changes what is written.
    ''' </summary>
    Public Overrides Sub Serialise(ByVal node As TPDx.XmlWrapper)
        MyBase.Serialise(node)
        node.Serialise("hcirc", hcircField)
        node.Serialise("dcirc", dcircField)
    End Sub


End Class
