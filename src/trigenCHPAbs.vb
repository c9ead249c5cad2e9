''' <summary>
''' Models a trigeneration plant in which one CHP unit feeds heating, domestic hot water and
''' cooling, and turns it into a TPD plant room and back into results. Init builds three
''' sub-circuits: heating with CHP and boiler, DHW with exchanger and boiler, and cooling with an
''' absorption chiller. It wires the heating circuit's two ports onto the DHW exchanger and the
''' chiller, so all three share the CHP's hot water. Export names and places the sub-circuits'
''' objects and adds six controllers. RetrieveResults must run on a document whose components carry
''' the GUIDs written for this circuit. It matches them back, splits the CHP's hourly output between
''' the three uses by temperature drops, and rewrites both boilers' custom profiles as annual
''' shares. InitComponents, Clone and Clear keep the Components list and the two-way group links
''' consistent.
''' </summary>
Public Class trigenCHPAbs
    Inherits BaseCircuit
#Region "Private Variables"
    ''' <summary>
    ''' Heating sub-circuit holding the CHP, the CHP pump, the backup heating boiler, its pump and
    ''' the heating-side heat exchanger; Init points its two ports at components owned by the other
    ''' two sub-circuits.
    ''' </summary>
    Private hcircField As hcircBoilerCHP2Port = Nothing
    ''' <summary>
    ''' DHW sub-circuit with its exchanger, pump, backup boiler and DHW group; its exchanger's left
    ''' port is the heating circuit's first port.
    ''' </summary>
    Private dcircField As dcircBoilerExch = Nothing
    ''' <summary>
    ''' Cooling sub-circuit with the absorption chiller, backup chiller, pump and cool group; its
    ''' chiller's left port is the heating circuit's second port.
    ''' </summary>
    Private ccircField As ccircAbs = Nothing
#End Region

#Region "Constructors"

    ''' <summary>
    ''' Builds default sub-circuits with no groups attached; Clone uses this constructor and then
    ''' replaces all three sub-circuits.
    ''' </summary>
    Public Sub New()
        Init()
    End Sub
    ''' <summary>
    ''' Links each group to its sub-circuit in both directions, so the group's Circuit and the
    ''' sub-circuit's group refer to each other, then registers each group with the project's plant
    ''' room.
    ''' </summary>
    Public Sub New(heatgrp As HeatGroup, dhwgrp As DHWGroup, coolgrp As CoolGroup)
        Init()
        Me.HeatingCircuit.HeatGroup = heatgrp
        Me.DHWCircuit.DHWGroup = dhwgrp
        Me.CoolingCircuit.CoolGroup = coolgrp
        heatgrp.Circuit = Me.HeatingCircuit
        dhwgrp.Circuit = Me.DHWCircuit
        coolgrp.Circuit = Me.CoolingCircuit
        ' The Contains checks stop a group that is already registered, for example one shared with
        ' another circuit, from being added to the plant room twice.
        If Not tpdxGlobals.TheProject.Plantroom.HeatGroups.Contains(heatgrp) Then
            tpdxGlobals.TheProject.Plantroom.HeatGroups.Add(heatgrp)
        End If
        If Not tpdxGlobals.TheProject.Plantroom.DHWGroups.Contains(dhwgrp) Then
            tpdxGlobals.TheProject.Plantroom.DHWGroups.Add(dhwgrp)
        End If
        If Not tpdxGlobals.TheProject.Plantroom.CoolGroups.Contains(coolgrp) Then
            tpdxGlobals.TheProject.Plantroom.CoolGroups.Add(coolgrp)
        End If


    End Sub
    ''' <summary>
    ''' Creates the three sub-circuits and sets the defaults for a new trigeneration circuit; it
    ''' runs before any group is attached, so InitComponents here only fills the component list.
    ''' </summary>
    Private Sub Init()
        ' rm is a field initialiser, and those run before a constructor body, so the resource
        ' manager is ready when Init is called from either constructor.
        Name = rm.GetString("LBL_NewTriGenCircuit")
        dcircField = New dcircBoilerExch()
        hcircField = New hcircBoilerCHP2Port()
        ccircField = New ccircAbs()
        dcircField.Parent = Me
        hcircField.Parent = Me
        ccircField.Parent = Me
        ' The heating circuit's first port is the DHW exchanger's own LeftPort object, not a copy,
        ' so setting PortNumber through hcircField changes the exchanger's port as well.
        hcircField.Port = dcircField.Exchanger.LeftPort
        hcircField.Port.PortNumber = 1
        ' The second port is likewise the absorption chiller's LeftPort, which is how the CHP loop
        ' drives the chiller.
        hcircField.Port2 = ccircField.Chiller.LeftPort
        hcircField.Port2.PortNumber = 1
        hcircField.BoilerPump.Name = rm.GetString("LBL_HeatSideBoilerPump")
        hcircField.CHPPump.Name = rm.GetString("LBL_HeatSideCHPPump")
        dcircField.Pump.Name = rm.GetString("LBL_DHWSidePump")

        ccircField.Pump.Name = rm.GetString("LBL_CoolSidePump")
        ' The CHP serves cooling, DHW and heating in that priority order, which fits sizing the
        ' CHP on cooling a few lines down.
        hcircField.Priority = tpdxEnums.TrigenPriorityType.CoolingDHWHeating

        ' GroupType is used as a flag sum: it is reset to 0 and then each served group type is
        ' added once, so the CHP carries DHW, heating and cooling together.
        hcircField.CHP.GroupType = 0
        hcircField.CHP.GroupType += tpdxEnums.GroupType.DHW
        hcircField.CHP.GroupType += tpdxEnums.GroupType.Heating
        hcircField.CHP.GroupType += tpdxEnums.GroupType.Cooling
        ' The CHP is sized on the cooling load at a fraction of 1.0, the full load.
        hcircField.CHP.SizeMethod = tpdxEnums.CHPSizeMethod.Cooling
        hcircField.CHP.SizeFraction = 1.0
        ' The backup heating boiler serves heating only; the CHP covers the other two uses.
        hcircField.Boiler.GroupType = 0
        hcircField.Boiler.GroupType += tpdxEnums.GroupType.Heating
        hcircField.Boiler.Setpoint = 71.0
        ' The DHW backup boiler serves DHW only, and its MinTemp of 60 matches the DHW exchanger
        ' setpoint set below.
        dcircField.Boiler.GroupType = 0
        dcircField.Boiler.GroupType += tpdxEnums.GroupType.DHW
        dcircField.Boiler.MinTemp = 60.0
        ' The heating-side exchanger bypasses and holds its setpoint on the left, while the DHW
        ' exchanger below does both on the right.
        hcircField.HeatExchanger.Bypass = tpdxEnums.HeatExchangerBypassType.Left
        hcircField.HeatExchanger.Setpoint = 71
        hcircField.HeatExchanger.SetpointPosition = tpdxEnums.HeatExchangerBypassType.Left

        dcircField.Exchanger.Bypass = tpdxEnums.HeatExchangerBypassType.Right
        dcircField.Exchanger.Setpoint = 60

        dcircField.Exchanger.SetpointPosition = tpdxEnums.HeatExchangerBypassType.Right
        ' Both chillers are reset and flagged for cooling only.
        ccircField.Chiller.GroupType = 0
        ccircField.Chiller.GroupType += tpdxEnums.GroupType.Cooling
        ccircField.BackupChiller.GroupType = 0
        ccircField.BackupChiller.GroupType += tpdxEnums.GroupType.Cooling
        InitComponents()
    End Sub
    ''' <summary>
    ''' Rebuilds the flat component list from the current sub-circuits and restores each group's
    ''' back-link; Clone calls it after swapping in new sub-circuits.
    ''' </summary>
    Public Overrides Sub InitComponents()
        ' Clearing first lets the method run repeatedly without duplicating entries; nine
        ' components are listed, and the groups and exchangers are not among them.
        Components.Clear()
        Components.Add(hcircField.CHP)
        Components.Add(hcircField.Boiler)
        Components.Add(hcircField.CHPPump)
        Components.Add(hcircField.BoilerPump)
        Components.Add(dcircField.Pump)
        Components.Add(dcircField.Boiler)
        Components.Add(ccircField.Chiller)
        Components.Add(ccircField.BackupChiller)
        Components.Add(ccircField.Pump)


        ' Each group gets its Circuit pointed back at the sub-circuit only when one is attached,
        ' so a circuit built by the parameterless constructor passes through untouched.
        If Not hcircField.HeatGroup Is Nothing AndAlso Not hcircField.HeatGroup Is Nothing Then
            hcircField.HeatGroup.Circuit = hcircField
        End If
        If Not dcircField.DHWGroup Is Nothing AndAlso Not dcircField.DHWGroup Is Nothing Then
            dcircField.DHWGroup.Circuit = dcircField
        End If

        If Not ccircField.CoolGroup Is Nothing AndAlso Not ccircField.CoolGroup Is Nothing Then
            ccircField.CoolGroup.Circuit = ccircField
        End If


    End Sub
#End Region

#Region "Properties"

    ''' <summary>
    ''' Reports the HDC_CHP circuit type for this combined heating, DHW and cooling layout.
    ''' </summary>
    Public Overrides ReadOnly Property Type() As tpdxEnums.CircuitType
        Get
            Return tpdxEnums.CircuitType.HDC_CHP
        End Get
    End Property

    ''' <summary>
    ''' Detaches all three groups: it clears each group's Circuit, removes the group from the plant
    ''' room if registered, and then drops the sub-circuit's reference, undoing what the three-group
    ''' constructor did.
    ''' </summary>
    Public Overrides Sub Clear()
        If Not dcircField.DHWGroup Is Nothing Then
            dcircField.DHWGroup.Circuit = Nothing
            If tpdxGlobals.TheProject.Plantroom.DHWGroups.Contains(dcircField.DHWGroup) Then
                tpdxGlobals.TheProject.Plantroom.DHWGroups.Remove(dcircField.DHWGroup)
            End If
        End If
        dcircField.DHWGroup = Nothing
        If Not hcircField.HeatGroup Is Nothing Then
            hcircField.HeatGroup.Circuit = Nothing
            If tpdxGlobals.TheProject.Plantroom.HeatGroups.Contains(hcircField.HeatGroup) Then
                tpdxGlobals.TheProject.Plantroom.HeatGroups.Remove(hcircField.HeatGroup)
            End If
        End If
        hcircField.HeatGroup = Nothing
        If Not ccircField.CoolGroup Is Nothing Then
            ccircField.CoolGroup.Circuit = Nothing
            If tpdxGlobals.TheProject.Plantroom.CoolGroups.Contains(ccircField.CoolGroup) Then
                tpdxGlobals.TheProject.Plantroom.CoolGroups.Remove(ccircField.CoolGroup)
            End If
        End If
        ccircField.CoolGroup = Nothing
    End Sub
    ''' <summary>
    ''' Returns the flag sum of cooling, DHW and heating, built the same additive way as the CHP's
    ''' GroupType in Init; it is hidden from property grids.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Overrides ReadOnly Property GroupTypes() As Integer
        Get
            Dim TypeCtr As Integer
            TypeCtr = 0
            TypeCtr += tpdxEnums.GroupType.Cooling
            TypeCtr += tpdxEnums.GroupType.DHW
            TypeCtr += tpdxEnums.GroupType.Heating
            Return TypeCtr
        End Get
    End Property
    ''' <summary>
    ''' The setters only swap the field; they do not set Parent, rewire ports or rebuild Components,
    ''' so callers such as Clone must do that afterwards.
    ''' </summary>
    Public Property HeatingCircuit() As hcircBoilerCHP2Port

        Get
            Return hcircField
        End Get
        Set(ByVal Value As hcircBoilerCHP2Port)
            hcircField = Value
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
    Public Property CoolingCircuit() As ccircAbs
        Get
            Return ccircField
        End Get
        Set(ByVal value As ccircAbs)
            ccircField = value
        End Set
    End Property
#End Region

#Region "Export"

    ''' <summary>
    ''' Writes the circuit into a TPD plant room: names every object from this circuit's Name,
    ''' exports the sub-circuits, lays them out relative to offset, then adds and wires the
    ''' controllers. All three groups must be attached, since their names and TPD objects are used.
    ''' </summary>
    Public Overrides Sub Export(ByVal plnt As TPD.PlantRoom, ByVal offset As System.Drawing.Point)
        ' Names are set before the sub-circuit exports, and each uses a resource format with the
        ' circuit name as its single argument.
        HeatingCircuit.CHP.Name = String.Format(rm.GetString("FMT_NameCHP"), Name)
        HeatingCircuit.CHPPump.Name = String.Format(rm.GetString("FMT_NameCHPPump"), Name)

        CoolingCircuit.Chiller.Name = String.Format(rm.GetString("FMT_NameAbsorptionChiller"), Name)
        CoolingCircuit.BackupChiller.Name = String.Format(rm.GetString("FMT_NameBackupChiller"), Name)
        CoolingCircuit.CoolGroup.Name = String.Format(rm.GetString("FMT_NameCoolingCollection"), Name)

        CoolingCircuit.Pump.Name = String.Format(rm.GetString("FMT_NameCoolingPump"), Name)
        HeatingCircuit.HeatExchanger.Name = String.Format(rm.GetString("FMT_NameHeatingCircuitExchanger"), Name)
        HeatingCircuit.Boiler.Name = String.Format(rm.GetString("FMT_NameBackupHeatingBoiler"), Name)
        HeatingCircuit.BoilerPump.Name = String.Format(rm.GetString("FMT_NameHeatingPump"), Name)
        HeatingCircuit.HeatGroup.Name = String.Format(rm.GetString("FMT_NameHeatingCollection"), Name)


        DHWCircuit.Exchanger.Name = String.Format(rm.GetString("FMT_NameDHWCircuitExchanger"), Name)
        DHWCircuit.Pump.Name = String.Format(rm.GetString("FMT_NameDHWPump"), Name)
        DHWCircuit.Boiler.Name = String.Format(rm.GetString("FMT_NameBackupDHWBoiler"), Name)
        DHWCircuit.DHWGroup.Name = String.Format(rm.GetString("FMT_NameDHWCollection"), Name)


        ' The heating circuit is exported last; its two ports belong to the DHW exchanger and the
        ' chiller exported just before it. The TPDObject references used below exist only after
        ' these three calls.
        DHWCircuit.Export(plnt, offset)
        CoolingCircuit.Export(plnt, offset)
        HeatingCircuit.Export(plnt, offset)

        ' Positions are offsets from the circuit's origin and stay inside the 700 by 540 box that
        ' Size reports, for example the cool group at x 600 and the boiler pump at y 440.
        HeatingCircuit.CHP.TPDObject.SetPosition(offset.X + 0, offset.Y + 90)
        HeatingCircuit.CHPPump.TPDObject.SetPosition(offset.X + 200, offset.Y + 80)

        CoolingCircuit.Chiller.TPDObject.SetPosition(offset.X + 420, offset.Y + 70)
        CoolingCircuit.BackupChiller.TPDObject.SetPosition(offset.X + 490, offset.Y + 0)

        CoolingCircuit.CoolGroup.TPDObject.SetPosition(offset.X + 600, offset.Y + 70)
        CoolingCircuit.Pump.TPDObject.SetPosition(offset.X + 510, offset.Y + 130)

        HeatingCircuit.HeatExchanger.TPDObject.SetPosition(offset.X + 340, offset.Y + 270)
        HeatingCircuit.Boiler.TPDObject.SetPosition(offset.X + 480, offset.Y + 260)
        HeatingCircuit.BoilerPump.TPDObject.SetPosition(offset.X + 500, offset.Y + 440)
        HeatingCircuit.HeatGroup.TPDObject.SetPosition(offset.X + 340, offset.Y + 450)

        DHWCircuit.Exchanger.TPDObject.SetPosition(offset.X + 140, offset.Y + 270)
        DHWCircuit.Pump.TPDObject.SetPosition(offset.X + 60, offset.Y + 310)
        DHWCircuit.Boiler.TPDObject.SetPosition(offset.X + 140, offset.Y + 450)
        DHWCircuit.DHWGroup.TPDObject.SetPosition(offset.X + 30, offset.Y + 450)

        ' Directions set which way each symbol faces in the TPD layout.
        HeatingCircuit.CHP.TPDObject.SetDirection(TPD.tpdDirection.tpdDirectionRight)
        HeatingCircuit.CHPPump.TPDObject.SetDirection(TPD.tpdDirection.tpdDirectionRight)

        CoolingCircuit.Chiller.TPDObject.SetDirection(TPD.tpdDirection.tpdDirectionRight)
        CoolingCircuit.BackupChiller.TPDObject.SetDirection(TPD.tpdDirection.tpdDirectionUp)
        CoolingCircuit.CoolGroup.TPDObject.SetDirection(TPD.tpdDirection.tpdDirectionRight)
        CoolingCircuit.Pump.TPDObject.SetDirection(TPD.tpdDirection.tpdDirectionDown)

        HeatingCircuit.HeatExchanger.TPDObject.SetDirection(TPD.tpdDirection.tpdDirectionLeft)
        HeatingCircuit.Boiler.TPDObject.SetDirection(TPD.tpdDirection.tpdDirectionUp)
        HeatingCircuit.BoilerPump.TPDObject.SetDirection(TPD.tpdDirection.tpdDirectionDown)

        HeatingCircuit.HeatGroup.TPDObject.SetDirection(TPD.tpdDirection.tpdDirectionUp)
        DHWCircuit.Exchanger.TPDObject.SetDirection(TPD.tpdDirection.tpdDirectionUp)
        DHWCircuit.Pump.TPDObject.SetDirection(TPD.tpdDirection.tpdDirectionRight)
        DHWCircuit.Boiler.TPDObject.SetDirection(TPD.tpdDirection.tpdDirectionLeft)

        DHWCircuit.DHWGroup.TPDObject.SetDirection(TPD.tpdDirection.tpdDirectionUp)

        ' These locals are typed views of TPD objects created by the sub-circuit exports, used as
        ' targets for the controller control and sensor arcs below.
        Dim db As TPD.MultiBoiler
        Dim de As TPD.Pump
        Dim dg As TPD.DHWGroup
        Dim dm As TPD.Pump
        Dim dh As TPD.HeatingGroup
        Dim dl As TPD.Pump
        Dim dk As TPD.CoolingGroup
        Dim dn As TPD.Pump

        db = DHWCircuit.Boiler.TPDObject
        ' The DHW backup boiler's design delta T is set to 0 on the TPD object.
        db.DesignDeltaT = 0
        de = DHWCircuit.Pump.TPDObject
        dg = DHWCircuit.DHWGroup.TPDObject

        dm = HeatingCircuit.BoilerPump.TPDObject
        dh = HeatingCircuit.HeatGroup.TPDObject

        dl = HeatingCircuit.CHPPump.TPDObject
        dk = CoolingCircuit.CoolGroup.TPDObject
        dn = CoolingCircuit.Pump.TPDObject


        Dim drw As TPD.PlantController
        Dim ctrw2 As TPD.PlantController
        Dim j As TPD.PlantController
        Dim k, q, r As TPD.PlantController


        ' Six controllers are created. ctrw2 drives the CHP pump and chains to q, k and j. drw
        ' drives the DHW pump and chains to q and r. k drives the heating boiler pump, and j
        ' drives the cooling pump.
        ctrw2 = plnt.AddController
        k = plnt.AddController
        j = plnt.AddController
        q = plnt.AddController
        drw = plnt.AddController
        r = plnt.AddController



        Dim s As TPD.PlantSensorArc
        Dim t As TPD.PlantSensorArc
        Dim qw As TPD.PlantSensorArc
        Dim w4 As TPD.PlantSensorArc

        ' k switches the heating-side boiler pump from the heating group's load, through sensor
        ' arc w4.
        k.AddControlArc(dm)

        drw.AddChainArc(q)

        j.AddControlArc(dn)

        ' ctrw2 controls the CHP pump and chains to all three load controllers, so the CHP pump
        ' responds to DHW, heating and cooling demand.
        ctrw2.AddControlArc(dl)
        ctrw2.AddChainArc(q)
        ctrw2.AddChainArc(k)
        ctrw2.AddChainArc(j)

        drw.AddControlArc(de)
        drw.AddChainArc(r)

        ' q, k and j each sense their own group component on connection 1; r instead senses the
        ' DHW group's first output pipe.
        s = q.AddSensorArcToComponent(dg, 1)
        w4 = k.AddSensorArcToComponent(dh, 1)
        qw = j.AddSensorArcToComponent(dk, 1)

        t = r.AddSensorArc(dg.GetOutputPipe(1, 1))

        ctrw2.SetPosition(offset.X + 240, offset.Y + 140)
        q.SetPosition(offset.X + 120, offset.Y + 400)
        k.SetPosition(offset.X + 490, offset.Y + 490)

        j.SetPosition(offset.X + 580, offset.Y + 180)

        drw.SetPosition(offset.X + 100, offset.Y + 360)

        r.SetPosition(offset.X + 80, offset.Y + 400)
        ' The CHP-pump controller gets control type 4 cast straight from an integer, and the
        ' DHW-pump controller gets the load-limit type.
        ctrw2.ControlType = CType(4, TPD.tpdControlType)
        drw.ControlType = TPD.tpdControlType.tpdControlTypeLoadLimit0

        ' q, k and j share one PID setup: volume-ratio sensor, setpoint 0.2, band 0.1, output
        ' between 0 and 1.
        q.Band = 0.1
        q.ControlType = TPD.tpdControlType.tpdControlTypePID
        q.Gradient = 1
        q.Max = 1
        q.Min = 0
        q.SensorArc1 = s
        q.SensorType = TPD.tpdSensorType.tpdSensorTypeVolumeRatio
        q.Setpoint = 0.2

        k.Band = 0.1
        k.ControlType = TPD.tpdControlType.tpdControlTypePID

        k.Gradient = 1
        k.Max = 1
        k.Min = 0

        k.SensorArc1 = w4
        k.SensorType = TPD.tpdSensorType.tpdSensorTypeVolumeRatio
        k.Setpoint = 0.2

        j.Band = 0.1
        j.ControlType = TPD.tpdControlType.tpdControlTypePID
        j.Gradient = 1
        j.Max = 1
        j.Min = 0
        j.SensorArc1 = qw
        j.SensorType = TPD.tpdSensorType.tpdSensorTypeVolumeRatio
        j.Setpoint = 0.2

        ' r uses a zero band, setpoint 10 and a sensor type cast from the integer 1 on the DHW
        ' group's output pipe.
        r.Band = 0
        r.ControlType = TPD.tpdControlType.tpdControlTypePID
        r.Gradient = 1
        r.Max = 1
        r.Min = 0
        r.SensorArc1 = t
        r.SensorType = CType(1, TPD.tpdSensorType)
        r.Setpoint = 10



        Dim f As Integer

        ' The calendar's day types are 1-based here; each of the six controllers gets every day
        ' type, and none are added if the calendar has none.
        For f = 1 To plnt.GetEnergyCentre.GetCalendar.GetDayTypeCount
            Dim d As TPD.PlantDayType = plnt.GetEnergyCentre.GetCalendar.GetDayType(f)
            ctrw2.AddDayType(d)
            k.AddDayType(d)
            j.AddDayType(d)
            q.AddDayType(d)
            drw.AddDayType(d)
            r.AddDayType(d)
        Next


    End Sub
#End Region

#Region "Clone"
    ''' <summary>
    ''' Deep-copies the circuit through each sub-circuit's Clone, passing the fuel source, renewable
    ''' and group maps so shared objects map to their copies. It then repairs the links that those
    ''' clones cannot set themselves.
    ''' </summary>
    Public Overrides Function Clone(ByVal srcs As Dictionary(Of FuelSource, FuelSource), ByVal renews As Dictionary(Of Renewable, Renewable), ByVal grps As Dictionary(Of BaseGroup, BaseGroup)) As BaseCircuit
        ' The new instance runs Init, so its default sub-circuits and port wiring are immediately
        ' replaced by the clones below.
        Dim copy As New trigenCHPAbs()
        copy.BRUKL_HVACMonitoring = Me.BRUKL_HVACMonitoring
        copy.Name = Me.Name
        copy.HeatingCircuit = DirectCast(HeatingCircuit.Clone(srcs, renews, grps), hcircBoilerCHP2Port)
        copy.DHWCircuit = DirectCast(DHWCircuit.Clone(srcs, renews, grps), dcircBoilerExch)
        copy.CoolingCircuit = DirectCast(CoolingCircuit.Clone(srcs, renews, grps), ccircAbs)

        ' The cloned heating circuit's ports must be re-parented onto the cloned DHW exchanger and
        ' chiller; otherwise they would still point at this circuit's components.
        copy.HeatingCircuit.Port.Parent = copy.DHWCircuit.Exchanger
        copy.HeatingCircuit.Port2.Parent = copy.CoolingCircuit.Chiller
        copy.HeatingCircuit.Parent = copy
        copy.DHWCircuit.Parent = copy
        copy.CoolingCircuit.Parent = copy
        ' InitComponents rebuilds the copy's component list from the cloned sub-circuits and
        ' re-points any mapped groups at them.
        copy.InitComponents()
        copy.CircuitLength = CircuitLength

        Return copy
    End Function
#End Region

#Region "Results"
    ''' <summary>
    ''' Reads hourly results from the first plant room of a simulated TPD document and returns them
    ''' as one collection covering the CHP, boilers, chillers, pumps and groups. As a side effect it
    ''' replaces both backup boilers' custom profiles.
    ''' </summary>
    Public Overrides Function RetrieveResults(ByVal doc As TPD.TPDDoc) As System.Collections.ObjectModel.Collection(Of ResultContainer)

        ' Get the plant room from the document
        Dim plnt As TPD.PlantRoom = doc.EnergyCentre.GetPlantRoom(1)
        ' Hookup the component objects in the project to the plant in TPD

        For i As Integer = 1 To plnt.GetComponentCount
            ' Every plant component is compared against the GUIDs of the fourteen known objects,
            ' and a match rebinds that object's TPDObject to the document's component. Later steps
            ' expect each of them to be found.
            Dim cmpt As TPD.PlantComponent = plnt.GetComponent(i)
            Dim guid As String = Me.GetComponentGUID(cmpt)

            If hcircField.Boiler.GUID = guid Then hcircField.Boiler.TPDObject = cmpt
            If hcircField.BoilerPump.GUID = guid Then hcircField.BoilerPump.TPDObject = cmpt
            If hcircField.CHP.GUID = guid Then hcircField.CHP.TPDObject = cmpt
            If hcircField.CHPPump.GUID = guid Then hcircField.CHPPump.TPDObject = cmpt
            If dcircField.Pump.GUID = guid Then dcircField.Pump.TPDObject = cmpt
            If dcircField.Boiler.GUID = guid Then dcircField.Boiler.TPDObject = cmpt
            If hcircField.HeatGroup.GUID = guid Then hcircField.HeatGroup.TPDObject = cmpt
            If dcircField.DHWGroup.GUID = guid Then dcircField.DHWGroup.TPDObject = cmpt
            If ccircField.CoolGroup.GUID = guid Then ccircField.CoolGroup.TPDObject = cmpt
            If hcircField.HeatExchanger.GUID = guid Then hcircField.HeatExchanger.TPDObject = cmpt
            If dcircField.Exchanger.GUID = guid Then dcircField.Exchanger.TPDObject = cmpt
            If ccircField.Pump.GUID = guid Then ccircField.Pump.TPDObject = cmpt

            If ccircField.BackupChiller.GUID = guid Then ccircField.BackupChiller.TPDObject = cmpt
            If ccircField.Chiller.GUID = guid Then ccircField.Chiller.TPDObject = cmpt
        Next

        ' The typed CHP, chiller and exchanger objects supply the pipe temperatures used to split
        ' CHP output between uses.
        Dim chp As TPD.CHP
        chp = hcircField.CHP.TPDObject

        Dim chiller As TPD.AbsorptionChiller
        chiller = ccircField.Chiller.TPDObject

        Dim hexcoolside As TPD.HeatExchanger
        hexcoolside = hcircField.HeatExchanger.TPDObject

        Dim hexheatside As TPD.HeatExchanger
        hexheatside = dcircField.Exchanger.TPDObject
        ' Hourly temperature arrays are read from the TPD pipes; the loop below takes their
        ' positions 1 to 8760.
        Dim CHPInletArray As Array = chp.GetInputPipe(1, 1).GetTempHourly
        Dim CHPoutLetArray As Array = chp.GetOutputPipe(1, 1).GetTempHourly

        Dim hexCoolSideInlet As Array = hexcoolside.GetInputPipe(2, 1).GetTempHourly
        Dim hexCoolSideOutletArray As Array = hexcoolside.GetOutputPipe(2, 1).GetTempHourly


        Dim AbsInletArray As Array = chiller.GetInputPipe(1, 1).GetTempHourly
        Dim AbsOutletArray As Array = chiller.GetOutputPipe(1, 1).GetTempHourly

        Dim hExHeatSideInelet As Array = hexheatside.GetInputPipe(1, 1).GetTempHourly
        Dim hExHeatSideOutelet As Array = hexheatside.GetOutputPipe(1, 1).GetTempHourly

        ' Group results are fetched here and again at the end of the method.
        Dim hgrslt As ResultContainer = hcircField.HeatGroup.GetResults
        Dim dwrslt As ResultContainer = dcircField.DHWGroup.GetResults
        Dim CGrslt As ResultContainer = ccircField.CoolGroup.GetResults

        ' Backup demand collections hold one container per boiler or chiller profile, with the
        ' profile object in Obj; the two boiler ones feed the dictionaries below.
        Dim BackupDemand3 As Collections.ObjectModel.Collection(Of ResultContainer)
        BackupDemand3 = ccircField.BackupChiller.GetDemand

        Dim BackupDemand1 As Collections.ObjectModel.Collection(Of ResultContainer)
        BackupDemand1 = HeatingCircuit.Boiler.GetDemand

        Dim BackupDemand2 As Collections.ObjectModel.Collection(Of ResultContainer)
        BackupDemand2 = DHWCircuit.Boiler.GetDemand

        Dim chpdhwdem As ResultContainer

        chpdhwdem = HeatingCircuit.CHP.GetDemand

        Dim CHPResultsGas As Collections.ObjectModel.Collection(Of ResultContainer)

        CHPResultsGas = HeatingCircuit.CHP.GetResults

        ' The first CHP result container is split hour by hour; the second is appended unchanged
        ' near the end.
        Dim CHParray As ResultContainer = CHPResultsGas(0)

        Dim Disratioheat As Single
        Dim Disratio As Single
        Dim dishratiocool As Single

        Disratioheat = HeatingCircuit.HeatGroup.DistributionEfficiency / 100

        Disratio = DHWCircuit.DHWGroup.DistributionEfficiency / 100

        dishratiocool = CoolingCircuit.CoolGroup.DistributionEfficiency / 100

        ' Arrays sized 8759 hold 8760 hourly values, 0 to 8759; the chp arrays split CHP results
        ' and the abs arrays split CHP demand.
        Dim chpdhw(8759) As Single
        Dim chpheat(8759) As Single
        Dim chpcool(8759) As Single
        Dim absDHwArray(8759) As Single
        Dim absheat(8759) As Single
        Dim absCooling(8759) As Single

        Dim hotdhw As Double
        Dim hotdhwtemp As Double
        Dim hotheattemp As Double
        Dim hotcooltemp As Double
        Dim tmpdhw As Double
        Dim tmheat As Double
        Dim tmpcool As Double

        ' Each hour's CHP output is apportioned by temperature drop: the CHP rise is outlet minus
        ' inlet, and each use's share is its own inlet-minus-outlet drop divided by that rise.
        For a = 0 To 8759
            hotdhw = CHPoutLetArray(a + 1) - CHPInletArray(a + 1)
            hotheattemp = hexCoolSideInlet(a + 1) - hexCoolSideOutletArray(a + 1)
            hotdhwtemp = hExHeatSideInelet(a + 1) - hExHeatSideOutelet(a + 1)
            hotcooltemp = AbsInletArray(a + 1) - AbsOutletArray(a + 1)

            ' With rise 20, heating drop 10, DHW drop 6 and cooling drop 4, the shares are 0.5,
            ' 0.3 and 0.2, and a CHP value of 100 splits into 50, 30 and 20. A rise of 0 or less
            ' is skipped, which also avoids dividing by zero.
            If hotdhw > 0 Then
                tmheat = hotheattemp / hotdhw
                tmpdhw = hotdhwtemp / hotdhw
                tmpcool = hotcooltemp / hotdhw

                chpheat(a) = CHParray.Values(a) * tmheat
                chpdhw(a) = CHParray.Values(a) * tmpdhw
                chpcool(a) = CHParray.Values(a) * tmpcool

                ' The same shares split the CHP demand values into heating, DHW and cooling
                ' demand; these arrays feed the annual totals below.
                absheat(a) = chpdhwdem.Values(a) * tmheat
                absDHwArray(a) = chpdhwdem.Values(a) * tmpdhw
                absCooling(a) = chpdhwdem.Values(a) * tmpcool

            Else

                ' In hours without a positive rise, all three CHP shares stay 0, and the demand
                ' arrays keep their default zeros.
                chpheat(a) = 0
                chpdhw(a) = 0
                chpcool(a) = 0

            End If
        Next

        ' The five CHP-derived series are tagged with the CHP as owner; the two demand series get
        ' no fuel source.
        Dim chpRes As New Collections.ObjectModel.Collection(Of ResultContainer)
        Dim dhwres As New ResultContainer(HeatingCircuit.CHP, ResultCategoryType.CHPDHWConsumption, HeatingCircuit.CHP.FuelSource, chpdhw)
        Dim heatres As New ResultContainer(HeatingCircuit.CHP, ResultCategoryType.CHPHeatingConsumption, HeatingCircuit.CHP.FuelSource, chpheat)
        Dim coolres As New ResultContainer(HeatingCircuit.CHP, ResultCategoryType.CHPCoolingConsumption, HeatingCircuit.CHP.FuelSource, chpcool)
        Dim heatdemandres As New ResultContainer(HeatingCircuit.CHP, ResultCategoryType.HeatingDemand, Nothing, absheat)
        Dim cooldemandres As New ResultContainer(HeatingCircuit.CHP, ResultCategoryType.CoolingDemand, Nothing, absCooling)
        chpRes.Add(dhwres)
        chpRes.Add(heatres)
        chpRes.Add(coolres)
        chpRes.Add(heatdemandres)
        chpRes.Add(cooldemandres)

        ' Boiler and backup chiller result containers are retagged with a consumption category
        ' before being added, so the heating boiler, DHW boiler and chiller consumptions can be
        ' told apart.
        Dim BoilerRes As Collections.ObjectModel.Collection(Of ResultContainer)
        BoilerRes = hcircField.Boiler.GetResults
        For Each calarray As ResultContainer In BoilerRes
            calarray.Type = ResultCategoryType.BoilerHeatingConsumption
            chpRes.Add(calarray)
        Next

        Dim dhwresults As Collections.ObjectModel.Collection(Of ResultContainer)
        dhwresults = dcircField.Boiler.GetResults
        For Each calarray As ResultContainer In dhwresults
            calarray.Type = ResultCategoryType.BoilerDHWConsumption
            chpRes.Add(calarray)
        Next

        Dim chpcoolresults As Collections.ObjectModel.Collection(Of ResultContainer)
        chpcoolresults = ccircField.BackupChiller.GetResults

        For Each calarray As ResultContainer In chpcoolresults
            calarray.Type = ResultCategoryType.ChillerCoolingConsumption
            chpRes.Add(calarray)
        Next

        ' Annual CHP-supplied demand per use is the sum of the 8760 hourly split values.
        Dim chpannualdhw As Double
        Dim chpannualheat As Double
        Dim chpannualcooling As Double
        chpannualdhw = 0
        chpannualheat = 0
        chpannualcooling = 0
        Dim r As Integer

        For r = 0 To 8759
            chpannualdhw = chpannualdhw + absDHwArray(r)
            chpannualheat = chpannualheat + absheat(r)
            chpannualcooling = chpannualcooling + absCooling(r)
        Next

        Dim annualboildhw As Double
        annualboildhw = 0
        ' Per-profile annual DHW boiler demand is keyed by profile for the share calculation
        ' below; a profile appearing twice in the demand results would make Add throw.
        Dim Boilprofsdhw As New Dictionary(Of compBoilerProfile, Double)
        For Each calarray As ResultContainer In BackupDemand2
            annualboildhw = annualboildhw + calarray.GetAnnualValue
            Boilprofsdhw.Add(DirectCast(calarray.Obj, compBoilerProfile), calarray.GetAnnualValue)
        Next

        Dim annualboilheat As Double
        annualboilheat = 0
        Dim Boilprofsheat As New Dictionary(Of compBoilerProfile, Double)
        ' Heating boiler demand is summed the same way and also added to the output, while the DHW
        ' boiler demand containers are not.
        For Each calarray As ResultContainer In BackupDemand1
            annualboilheat = annualboilheat + calarray.GetAnnualValue
            Boilprofsheat.Add(DirectCast(calarray.Obj, compBoilerProfile), calarray.GetAnnualValue)

            chpRes.Add(calarray)
        Next

        Dim annualboilcoll As Double
        annualboilcoll = 0
        For Each calarray As ResultContainer In BackupDemand3
            annualboilcoll = annualboilcoll + calarray.GetAnnualValue
            chpRes.Add(calarray)
        Next

        Dim annualconsDHW As Double
        Dim annualconsHeat As Double
        Dim annualconsC As Double
        ' Total annual demand per use is the CHP part plus the backup part, and each result is the
        ' CHP percentage of it. For example, CHP DHW 300 plus boiler 100 gives 400 and suprat 75.
        annualconsDHW = chpannualdhw + annualboildhw
        annualconsHeat = chpannualheat + annualboilheat
        annualconsC = chpannualcooling + annualboilcoll

        Dim suprat As Double
        Dim suphw As Double
        Dim supratotal As Double
        suprat = 0
        suphw = 0
        supratotal = 0

        ' A zero total leaves the percentage at 0 instead of dividing by zero.
        If annualconsDHW <> 0 Then
            suprat = chpannualdhw / annualconsDHW * 100
        End If

        If annualconsHeat <> 0 Then
            suphw = chpannualheat / annualconsHeat * 100
        End If

        If annualconsC <> 0 Then
            supratotal = chpannualcooling / annualconsC * 100
        End If


        ' The DHW boiler's custom profiles are rebuilt from scratch. First comes a profile named
        ' as CHP-originated, with the CHP fuel source and the CHP's percentage as Capacity,
        ' followed below by a copy of each ordinary profile.
        dcircField.Boiler.CustomBoilerProfiles.Clear()
        Dim BoilerprofileDHW As compBoilerProfile
        BoilerprofileDHW = New compBoilerProfile(dcircField.Boiler)
        BoilerprofileDHW.Capacity = suprat
        BoilerprofileDHW.FuelSource = HeatingCircuit.CHP.FuelSource

        BoilerprofileDHW.IsHeatPump = False
        BoilerprofileDHW.Name = rm.GetString("LBL_CHPOriginatedBoiler")
        dcircField.Boiler.CustomBoilerProfiles.Add(BoilerprofileDHW)

        ' The heating boiler gets the same rebuild using the heating percentage.
        hcircField.Boiler.CustomBoilerProfiles.Clear()
        Dim boilerprofile As compBoilerProfile
        boilerprofile = New compBoilerProfile(hcircField.Boiler)
        boilerprofile.Capacity = suphw
        boilerprofile.FuelSource = HeatingCircuit.CHP.FuelSource
        boilerprofile.IsHeatPump = False
        boilerprofile.Name = rm.GetString("LBL_CHPOriginatedBoiler")
        hcircField.Boiler.CustomBoilerProfiles.Add(boilerprofile)

        ' Each copied profile's Capacity is its own annual demand as a percentage of the total.
        ' With total 400 and a profile at 100, that is 25, so with the CHP's 75 the capacities add
        ' up to 100.
        For Each calprop As compBoilerProfile In DHWCircuit.Boiler.BoilerProfiles
            'New annual value
            Dim annualval As Double = 0

            ' The lookup requires every profile in BoilerProfiles to have appeared as the Obj of a
            ' demand container; the guard leaves capacities at 0 when the boiler supplied nothing.
            If annualboildhw <> 0 Then annualval = Boilprofsdhw(calprop) / annualconsDHW * 100

            Dim nProp As compBoilerProfile = calprop.Copy
            nProp.Capacity = annualval
            DHWCircuit.Boiler.CustomBoilerProfiles.Add(nProp)
        Next

        For Each calprop As compBoilerProfile In HeatingCircuit.Boiler.BoilerProfiles
            'New annual value
            Dim annualval As Double = 0

            If annualboilheat <> 0 Then annualval = Boilprofsheat(calprop) / annualconsHeat * 100

            Dim nProp As compBoilerProfile = calprop.Copy
            nProp.Capacity = annualval
            HeatingCircuit.Boiler.CustomBoilerProfiles.Add(nProp)
        Next

        ' The second CHP result container, which is not split by use, is added as it is.
        chpRes.Add(CHPResultsGas(1))

        ' Pump and group results are added one container each, after all the split and backup
        ' series.
        chpRes.Add(hcircField.BoilerPump.GetResults)
        chpRes.Add(hcircField.CHPPump.GetResults)
        chpRes.Add(hcircField.HeatGroup.GetResults)

        chpRes.Add(dcircField.DHWGroup.GetResults)

        chpRes.Add(dcircField.Pump.GetResults)
        chpRes.Add(ccircField.CoolGroup.GetResults)
        chpRes.Add(ccircField.Pump.GetResults)

        Return chpRes

    End Function

#End Region

#Region "Drawing"
    ''' <summary>
    ''' Fixed drawing footprint of 700 by 540 that encloses every position Export uses.
    ''' </summary>
    Public Overrides ReadOnly Property Size() As System.Drawing.Point
        Get
            Dim pt As New Point(700, 540)
            Return pt
        End Get
    End Property
#End Region

#Region "CircuitFile"
    ''' <summary>
    ''' After the base data, the three sub-circuits are written under the keys hcirc, dcirc and
    ''' ccirc; reading must use the same keys.
    ''' </summary>
    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        MyBase.Serialise(node)
        node.Serialise(Of hcircBoilerCHP2Port)("hcirc", hcircField)
        node.Serialise(Of dcircBoilerExch)("dcirc", dcircField)
        node.Serialise(Of ccircAbs)("ccirc", ccircField)
    End Sub
#End Region

#Region "Localisation"
    ''' <summary>
    ''' Resource manager for every localised label and name format used in this class.
    ''' </summary>
    Dim rm As System.Resources.ResourceManager = My.Resources.ResourceManager
#End Region

End Class
