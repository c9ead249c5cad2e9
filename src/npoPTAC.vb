' An HVAC system that gives each zone its own member, with supply and extract fans, a
' heat-recovery exchanger, an optimiser or mixing box, a DX cooling coil, a heating coil and an
' optional pre-heat coil. All members draw on one refrigerant circuit and one heating circuit held
' in the plantroom, and these circuits are shared with other systems of the same class. Assigning
' zones through Zones or AddZone creates the members, and SetupMember links each one to those
' circuits and applies fixed sizing and efficiency values. Export writes one separate TPD system
' per member. Clone, Serialise and the SetCoolCirc/SetHeatCirc setters re-point a copy or a loaded
' system at plantroom circuits rather than creating new ones.
Imports System.ComponentModel
Imports TPDx.tpdxEnums
Imports TPDx.tpdxGlobals
Imports TPD
Imports CYDAFEN.XMLSerialisation


Public Class npoPTAC
    Inherits HVACSystem

    ''' <summary>
    ''' When built through the model constructor, this is the same circuit instance the other
    ''' npoPTAC systems in the model hold, so a change to it affects all of them.
    ''' </summary>
    Private coolCircField As hcHeatPump = Nothing
    Private heatCircField As npoHeating = Nothing
  
    ''' <summary>
    ''' Used only to look up the display name returned by TypeStr.
    ''' </summary>
    Private rm As Resources.ResourceManager = My.Resources.ResourceManager

    ''' <summary>
    ''' Leaves both circuit fields Nothing. Clone and deserialisation must fill them through
    ''' SetCoolCirc and SetHeatCirc before any zones are assigned, because SetupMember dereferences
    ''' both circuits.
    ''' </summary>
    Public Sub New()

    End Sub

    'Uses the circuits of an existing system of this type, or creates new ones in the plantroom.
    Public Sub New(ByVal proj As Model)

        Dim isFirst As Boolean = True
        Dim g As RefGroup = Nothing
        Dim eRefGrp As HeatGroup = Nothing
        For Each s As HVACSystem In proj.Systems
            ' The exact type match means a subclass instance does not count. The loop stops at the
            ' first match, so the circuits come from whichever such system comes first in
            ' proj.Systems.
            If Not s Is Me And GetType(npoPTAC) Is s.GetType Then
                isFirst = False
                Dim a As npoPTAC = CType(s, npoPTAC)
                coolCircField = CType(a.CoolCircuit, hcHeatPump)
                g = coolCircField.RefrigerantGroup
                heatCircField = CType(a.HeatCircuit, npoHeating)
                eRefGrp = heatCircField.HeatGroup
                Exit For
            End If
        Next

        ' New circuits are created only when no other npoPTAC exists. Their heat pump size
        ' fractions (1.15 for cooling, 1.25 for heating) match the coil fractions that SetupMember
        ' applies.
        If isFirst Then
            g = New RefGroup
            coolCircField = New hcHeatPump(g)
            coolCircField.Locked = True
            coolCircField.RefrigerantGroup.CoolingOnly = True
            proj.Plantroom.Circuits.Add(coolCircField)
            coolCircField.HeatPump.CoolingSizeFraction = 1.15
            coolCircField.HeatPump.HeatingSizeFraction = 1.25

            eRefGrp = New HeatGroup
            heatCircField = New npoHeating(eRefGrp, 7) ''PTAC heating.
            heatCircField.Locked = True
            proj.Plantroom.Circuits.Add(heatCircField)
        End If
    End Sub

    Public Overrides ReadOnly Property IsAshrae() As Boolean
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property CoolCircuit() As BaseCircuit
        'No Set property - always assigned internally.
        Get
            Return coolCircField
        End Get
    End Property

    Public ReadOnly Property HeatCircuit() As BaseCircuit
        'No Set property - always assigned internally.
        Get
            Return heatCircField
        End Get
    End Property

    <Browsable(False), OurCategory("LBL_System")> _
    Public Overrides ReadOnly Property Type() As SystemType
        Get
            Return SystemType.sysBaseline1
        End Get
    End Property

    <Browsable(False)> _
    Public Overrides ReadOnly Property TypeStr() As String
        Get
            Return rm.GetString("LBL_ASHRAESys1FullName")
        End Get
    End Property

    ''' <summary>
    ''' Reconciles Members with the new zone list in three passes. It drops members whose zone is
    ''' gone, adds a default member for each zone without one, and then reruns SetupMember on every
    ''' member. Because of the last pass, existing members also have their circuit links and fixed
    ''' defaults reset.
    ''' </summary>
    Public Overrides Property Zones() As System.Collections.ObjectModel.Collection(Of Zone)
        Get
            Return ZonesField
        End Get
        Set(ByVal value As System.Collections.ObjectModel.Collection(Of Zone))
            MyBase.Zones = value
            Dim memb As npoPTACMember
            Dim z As Zone
            'Check which Members have stale Zones and remove.
            For i As Integer = Members.Count - 1 To 0 Step -1
                memb = CType(Members(i), npoPTACMember)
                If Not Zones.Contains(memb.Zone) Then
                    Members.Remove(memb)
                End If
            Next
            'Check all new zones (in Zones) and add if necessary (obvs only if not already exist).
            Dim b As Boolean
            Dim m As npoPTACMember

            ' Each zone gets System pointed at this instance. A zone is matched by reference
            ' against every member, so the cost grows as zones times members. Members created here
            ' get default components, unlike AddZone, which copies the first member's components.
            For j As Integer = Zones.Count - 1 To 0 Step -1
                z = Zones(j)
                z.System = Me
                b = False
                For i As Integer = 0 To Members.Count - 1
                    If Members(i).Zone Is z Then
                        b = True
                        Exit For
                    End If
                Next
                If b = False Then
                    m = New npoPTACMember(Me, False)
                    m.Zone = z
                    Members.Add(m)
                End If
            Next

            ' Overwrites any per-member size fractions, DeltaT, exchanger efficiencies, fan SFP
            ' and optimiser behaviour set earlier.
            For Each hcm As npoPTACMember In Members
                SetupMember(hcm)
            Next
        End Set
    End Property

    ''''Adds the zone to the system, instantiating a new member.
    Public Overrides Sub AddZone(ByVal _zone As Zone)

        ' A duplicate zone returns early and leaves the members unchanged.
        If Zones.Contains(_zone) Then
            Return
        End If

        Zones.Add(_zone) 'Add the zone to the system.
        _zone.System = Me 'Assign the parent object (allows zone to know which system it belongs to & 
        ' that the zone object belongs to a system.
        'Check whether system member for the zone already exists. If not, maybe we're copy-constructing 
        'a system, or constructing on an existing model.
        Dim bFound As Boolean = False
        Dim m As npoPTACMember
        For i As Integer = 0 To Members.Count - 1
            If Members(i).Zone Is _zone Then
                bFound = True
                Exit For
            End If
        Next
        If bFound = False Then
            m = New npoPTACMember(Me, False)
            m.Zone = _zone
            ' When other members exist, the new member gets clones of the first member's
            ' components, with this system as parent. Nothing is passed for the remapping
            ' dictionaries, and the same group objects the first member uses are attached below,
            ' so the new member shares them.
            If Members.Count > 0 Then
                ''Member to reference from.
                Dim cpMem As npoPTACMember = CType(Members.First(), npoPTACMember)

                m.Description = m.Description
                m.ExtractFan = CType(cpMem.ExtractFan.Clone(Me, Nothing, Nothing, Nothing), compFan)
                m.FreshAirFan = CType(cpMem.FreshAirFan.Clone(Me, Nothing, Nothing, Nothing), compFan)
                m.HeatingCoil = CType(cpMem.HeatingCoil.Clone(Me, Nothing, Nothing, Nothing), compHeatCoil)
                m.CoolingCoil = CType(cpMem.CoolingCoil.Clone(Me, Nothing, Nothing, Nothing), compCoolCoil)
                m.Exchanger = CType(cpMem.Exchanger.Clone(Me, Nothing, Nothing, Nothing), compExchanger)
                m.PreHeatCoil = CType(cpMem.PreHeatCoil.Clone(Me, Nothing, Nothing, Nothing), compPreHeat)

                If (Not cpMem.ExtractFan.ElecGroup Is Nothing) Then m.ExtractFan.ElecGroup = cpMem.ExtractFan.ElecGroup
                If (Not cpMem.FreshAirFan.ElecGroup Is Nothing) Then m.FreshAirFan.ElecGroup = cpMem.FreshAirFan.ElecGroup
                If (Not cpMem.HeatingCoil.HeatingGroup Is Nothing) Then m.HeatingCoil.HeatingGroup = cpMem.HeatingCoil.HeatingGroup
                If (Not cpMem.CoolingCoil.CoolGroup Is Nothing) Then m.CoolingCoil.CoolGroup = cpMem.CoolingCoil.CoolGroup
                If (Not cpMem.PreHeatCoil.HeatingGroup Is Nothing) Then m.PreHeatCoil.HeatingGroup = cpMem.PreHeatCoil.HeatingGroup

                ' Runs once all six components have been replaced, before the coils get their
                ' parent.
                m.InitComponents()
                m.HeatingCoil.ParentObject = Me
                m.CoolingCoil.ParentObject = Me
                m.Zone.System = Me

            End If
            Members.Add(m)

            ' SetupMember runs last, so its fixed defaults and shared circuit groups override
            ' whatever was copied from the first member.
            SetupMember(m)
        End If
    End Sub

    ''' <summary>
    ''' Points the cooling coil at the shared refrigerant group, and both the heating coil and the
    ''' pre-heat coil at the one shared heat group. It requires both circuit fields to be set.
    ''' </summary>
    Private Sub SetupMember(ByVal _mem As npoPTACMember)
        _mem.CoolingCoil.RefrigerantGroup = coolCircField.RefrigerantGroup
        _mem.HeatingCoil.HeatingGroup = heatCircField.HeatGroup
        _mem.PreHeatCoil.HeatingGroup = heatCircField.HeatGroup

        _mem.CoolingCoil.SizeFraction = 1.15
        _mem.HeatingCoil.SizeFraction = 1.25

        ' Export uses these DeltaT values to derive the coil off-coil limits: the heating coil's
        ' maximum is the zone LowerLimit plus DeltaT, and the DX coil's minimum is the zone
        ' UpperLimit minus DeltaT.
        _mem.CoolingCoil.DeltaT = DeltaT_CfromF(20)
        _mem.HeatingCoil.DeltaT = DeltaT_CfromF(20)

        _mem.Exchanger.SensibleEfficiency = 0.5
        _mem.Exchanger.LatentEfficiency = 0.5
        _mem.Exchanger.EnthLatentExchange = True
        _mem.FreshAirFan.SFP = 0.317832
        _mem.ExtractFan.SFP = 0.317832

        ' MixingBox makes Export take the branch that fixes the optimum-start controller at 1,
        ' unless the behaviour is changed after setup.
        _mem.Optimiser.Behaviour = MixingBoxType.MixingBox
    End Sub

    ''Clear Baseline 1's refrigerant group from the list in Plantroom (Only if it's the last system with such a defined circuit type)
    ''And remove refrigerant circuit from Plantroom.
    Public Overrides Sub ClearSystem(ByVal newType As SystemType)
        ' Blocks removal when any other system reports sysBaseline1, which this class returns.
        ' newType is not consulted. Groups are removed from the plantroom before their circuits.
        Dim CanDelete As Boolean = True
        For Each s As HVACSystem In theProject.Systems
            If (Not s Is Me And s.Type = SystemType.sysBaseline1) Then
                CanDelete = False
                Exit For
            End If
        Next
        If CanDelete = True Then
            theProject.Plantroom.HeatGroups.Remove(heatCircField.HeatGroup)
            theProject.Plantroom.RefrigerantGroups.Remove(coolCircField.RefrigerantGroup)
            theProject.Plantroom.Circuits.Remove(heatCircField)
            theProject.Plantroom.Circuits.Remove(coolCircField)
        End If
    End Sub

    ''' <summary>
    ''' Each member becomes its own TPD system. The extract fan flow and the optimiser's maximum
    ''' fresh air are first forced equal to the fresh-air fan flow, so all three are exported with
    ''' the same value.
    ''' </summary>
    Public Overrides Sub Export(ByVal doc As TPD.TPDDoc, ByVal plant As TPD.PlantRoom)

        Dim s As TPD.System
        Dim dxCoil As TPD.DXCoil
        Dim heatcCoil As TPD.HeatingCoil
        Dim exch As TPD.Exchanger
        Dim fanF As TPD.Fan
        Dim fanE As TPD.Fan
        Dim zn As TPD.SystemZone
        Dim jn1 As TPD.Junction
        Dim jn2 As TPD.Junction
        Dim jn3 As TPD.Junction
        Dim opt As TPD.Optimiser
        Dim ctrlFrsh As TPD.Controller
        Dim ctrlRet As TPD.Controller
        Dim ctrlTemp As TPD.Controller
        Dim preHeatcCoil As TPD.HeatingCoil
        Dim sensOpt As TPD.SensorArc
        Dim locDuctOpt As TPD.Duct
        For Each hcmem As npoPTACMember In Members
            hcmem.ExtractFan.FlowRate = hcmem.FreshAirFan.FlowRate
            hcmem.Optimiser.MaxFreshAir = hcmem.FreshAirFan.FlowRate
            ' The member's GUID is replaced by the GUID of the new TPD system, so after export
            ' each member is tied to the system just created for it.
            s = plant.AddSystem
            hcmem.GUID = s.GUID

            'System multiplicity
            s.Multiplicity = hcmem.Multiplicity
            ''''----System Type---''''
            s.GetPlantRoom.GetEnergyCentre.DataStore.SetInt("AshraeSystemType" + s.GUID, 1)
            ''''----System Name----''''
            s.Name = TypeStr & " - " & hcmem.Zone.Name 'Export must put an autogenerated name into the new system.
            ''''----System Junctions----''''
            jn1 = s.AddJunction()
            jn2 = s.AddJunction()
            opt = CType(hcmem.Optimiser.Export(s, True), TPD.Optimiser)
            jn3 = s.AddJunction()
            
            ''''----HeatingCoil----''''
            heatcCoil = CType(hcmem.HeatingCoil.Export(s, True), TPD.HeatingCoil)
            ''''----CoolingCoil----''''
            dxCoil = CType(hcmem.CoolingCoil.ExportDXCoolingCoil(s, True), TPD.DXCoil)
            ''''----Exchanger----''''
            exch = CType(hcmem.Exchanger.Export(s, True), TPD.Exchanger)
            ''''----Fans----''''
            fanF = CType(hcmem.FreshAirFan.Export(s, True), TPD.Fan)
            fanE = CType(hcmem.ExtractFan.Export(s, True), TPD.Fan)
            ''''----Zone----''''
            zn = CType(hcmem.Zone.Export(s, True), TPD.SystemZone)
            
            ' For example, with a LowerLimit of 21 and a DeltaT of 11, the heating coil's maximum
            ' off-coil value becomes 32. With an UpperLimit of 25, the DX coil's minimum becomes
            ' 14.
            CType(heatcCoil.MaximumOffcoil, TPD.ProfileData).Value = hcmem.Zone.LowerLimit + hcmem.HeatingCoil.DeltaT
            CType(dxCoil.MinimumOffcoil, TPD.ProfileData).Value = hcmem.Zone.UpperLimit - hcmem.CoolingCoil.DeltaT

            'Setting positions on Plant area.
            ''''----Controllers & Control elements----''''
            ctrlFrsh = s.AddController()
            ctrlRet = s.AddController()
            ctrlTemp = s.AddController()
            
            ' These coordinates only affect the drawn layout. Along the supply path they run left
            ' to right: inlet junction, pre-heat, exchanger, optimiser, DX coil, heating coil,
            ' fan, zone.
            jn1.SetPosition(100, 110)
            jn2.SetPosition(100, 190)
            opt.SetPosition(260, 100)
            jn3.SetPosition(260, 200)
            heatcCoil.SetPosition(380, 100)
            dxCoil.SetPosition(330, 100)
            exch.SetPosition(160, 100)
            fanF.SetPosition(450, 100)
            fanE.SetPosition(400, 240)
            zn.SetPosition(630, 80)
            ctrlFrsh.SetPosition(590, 170)
            ctrlRet.SetPosition(590, 210)
            ctrlTemp.SetPosition(350, 40)

            'Assign flow directions for those tricky ones.
            fanE.SetDirection(tpdDirection.Direction_N)
            jn2.SetDirection(tpdDirection.Direction_N)
            jn3.SetDirection(tpdDirection.Direction_S)

            ' The pre-heat coil is inserted between the inlet junction and the exchanger only when
            ' it is enabled; otherwise the junction feeds the exchanger directly.
            If hcmem.PreHeatCoil.Enabled = True Then
                preHeatcCoil = CType(hcmem.PreHeatCoil.Export(s, True), TPD.HeatingCoil)
                'Also export for pre-heat coil.
                preHeatcCoil.SetPosition(130, 100)

                s.AddDuct(jn1, 1, preHeatcCoil, 1)
                s.AddDuct(preHeatcCoil, 1, exch, 1)
            Else 
                s.AddDuct(jn1, 1, exch, 1)
            End If

            ' The supply runs exchanger, optimiser, DX coil, heating coil, fan, zone. Return air
            ' goes from the zone through the extract fan to jn3, which splits to the exchanger's
            ' second port and the optimiser's recirculation port, and the exchanger's exhaust
            ' leaves at jn2. The duct d is kept because two controllers sense it.
            s.AddDuct(exch, 1, opt, 1)
            s.AddDuct(opt, 1, dxCoil, 1)
            s.AddDuct(dxCoil, 1, heatcCoil, 1)
            Dim d As TPD.Duct = s.AddDuct(heatcCoil, 1, fanF, 1)
            Dim d2 As TPD.Duct = s.AddDuct(fanF, 1, zn, 1)
            locDuctOpt = s.AddDuct(zn, 1, fanE, 1)
            CType(s.AddDuct(fanE, 1, jn3, 1), TPD.Duct).AddNode(270, 250)
            
            s.AddDuct(jn3, 1, exch, 2)
            s.AddDuct(jn3, 1, opt, 2)
            s.AddDuct(exch, 2, jn2, 1)
            locDuctOpt.AddNode(730, 110)
            locDuctOpt.AddNode(730, 260)

            'CA's and SA's
            Dim caOpt As TPD.ControlArc
            Dim caFrsh As TPD.ControlArc
            Dim caTemp As TPD.ControlArc
            ' The pairings are: ctrlTemp drives the exchanger and senses duct d, ctrlRet drives
            ' the DX coil and senses the zone, and ctrlFrsh drives the heating coil and senses the
            ' zone.
            caOpt = ctrlTemp.AddControlArc(exch)
            caFrsh = ctrlRet.AddControlArc(dxCoil)
            caTemp = ctrlFrsh.AddControlArc(heatcCoil)
            sensOpt = ctrlTemp.AddSensorArc(d)
            Dim saRet As TPD.SensorArc = ctrlFrsh.AddSensorArcToComponent(zn, 1)
            Dim saFrsh As TPD.SensorArc = ctrlRet.AddSensorArcToComponent(zn, 1)
            caOpt.AddNode(180, 50)
            sensOpt.AddNode(425, 50)
            caTemp.AddNode(390, 180)
            saRet.AddNode(645, 180)
            caFrsh.AddNode(340, 220)
            saFrsh.AddNode(645, 220)

            ' Both zone controllers are bang-bang with output between 0 and 1. Their gradients
            ' have opposite signs (+1 for the DX coil's controller, -1 for the heating coil's), so
            ' they act in opposite directions on the same zone temperature.
            ctrlRet.Band = 0.5
            ctrlRet.ControlType = TPD.tpdControlType.Control_Bang
            ctrlRet.Gradient = 1.0
            ctrlRet.Max = 1.0
            ctrlRet.Min = 0.0
            ctrlRet.SensorArc1 = saFrsh
            ctrlRet.SensorType = TPD.tpdSensorType.Sensor_Temperature_ToFanE
            ctrlRet.SensorPresetType = TPD.tpdSensorPresetType.Preset_Fresh_Air

            ctrlFrsh.Band = 0.5
            ctrlFrsh.ControlType = TPD.tpdControlType.Control_Bang
            ctrlFrsh.Gradient = -1.0
            ctrlFrsh.Max = 1.0
            ctrlFrsh.Min = 0.0
            ctrlFrsh.SensorArc1 = saRet
            ctrlFrsh.SensorType = TPD.tpdSensorType.Sensor_Temperature_ToFanE
            ctrlFrsh.SensorPresetType = TPD.tpdSensorPresetType.Preset_Return_Air

            ctrlTemp.ControlType = TPD.tpdControlType.Control_Temperature
            ctrlTemp.Setpoint = 0
            ctrlTemp.SensorArc1 = sensOpt

            'Export Optimum Start controller and related CA and SA.
            Dim ctrlOptSt As TPD.Controller = s.AddController()
            ctrlOptSt.SetPosition(350, 70)
            ' The optimum-start controller drives the optimiser and senses the same duct d as the
            ' temperature controller.
            Dim caOptSt As TPD.ControlArc = ctrlOptSt.AddControlArc(opt)
            caOptSt.AddNode(290, 80)
            Dim saOpt As TPD.SensorArc = ctrlOptSt.AddSensorArc(d)
            saOpt.AddNode(425, 80)

            'Export Optimiser properties.
            If hcmem.Optimiser.Behaviour = MixingBoxType.Optimiser Then 'Is Optimiser and is operating as an Optimiser.
                ctrlOptSt.ControlType = TPD.tpdControlType.Control_Temperature
            Else 'Optimiser is not in use.
                ' With Min and Max both 1, this bang-bang controller's output is held at 1
                ' whatever it senses.
                ctrlOptSt.ControlType = TPD.tpdControlType.Control_Bang
                ctrlOptSt.Min = 1.0
                ctrlOptSt.Max = 1.0
            End If
            ctrlOptSt.Setpoint = 0
            ctrlOptSt.SensorArc1 = saOpt




            'Attaching all controllers to day types. 
            For iDayTypesIndex As Integer = 1 To doc.EnergyCentre.GetCalendar().GetDayTypeCount()
                ' Day type indices run from 1 to the count, and all four controllers are attached
                ' to every day type in the calendar.
                Dim dt As TPD.PlantDayType = doc.EnergyCentre.GetCalendar().GetDayType(iDayTypesIndex)
                ctrlFrsh.AddDayType(dt)
                ctrlRet.AddDayType(dt)
                ctrlTemp.AddDayType(dt)
                ctrlOptSt.AddDayType(dt)
            Next

            ''LaunchClient type.
            If LaunchClient <> LaunchClientType.UKBRStudio Then
                ''If the launched client is not the Studio.
                If hcmem.Optimiser.FlowType = FanType.Sized Then
                    opt.MinFreshAirType = TPD.tpdFlowRateType.FlowRate_Sized
                End If

                ' A sized fresh-air fan makes the zone flow size from the two coil DeltaT values,
                ' and both fans and the optimiser then take the simulated supply air flow. This
                ' only applies when the client is not the Studio.
                If hcmem.FreshAirFan.FanType = FanType.Sized Then
                    zn.FlowRate.SizeValue1 = hcmem.HeatingCoil.DeltaT
                    zn.FlowRate.SizeValue2 = hcmem.CoolingCoil.DeltaT

                    fanF.DesignFlowType = TPD.tpdFlowRateType.FlowRate_SimSupplyAir
                    fanE.DesignFlowType = TPD.tpdFlowRateType.FlowRate_SimSupplyAir
                    opt.DesignFlowType = TPD.tpdFlowRateType.FlowRate_SimSupplyAir
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' The circuits are set before Zones is assigned, because the Zones setter calls SetupMember,
    ''' which reads both circuits. grps maps each old group to its copy, whose Circuit is the new
    ''' circuit. A zone GUID missing from zones makes the dictionary indexer throw.
    ''' </summary>
    Public Overrides Function Clone(ByVal zones As System.Collections.Generic.Dictionary(Of String, Zone), ByVal grps As System.Collections.Generic.Dictionary(Of BaseGroup, BaseGroup), ByVal dcs As System.Collections.Generic.Dictionary(Of DesignCondition, DesignCondition)) As HVACSystem
        ''Create a new instance of the system that already exists.
        ''.Clone() each:
        '''Zone
        '''Groups
        '''ExtractFan
        '''FreshAirFan
        '''HeatingCoil
        '''CoolingCoil
        '''Exchanger
        '''PreHeatCoil
        Dim newT As npoPTAC = New npoPTAC()
        newT.Description = Me.Description
        newT.Multiplicity = Me.Multiplicity
        newT.Name = Me.Name
        ' The copy keeps the same GUID as the original.
        newT.GUID = Me.GUID
        newT.ExcludeFromExport = Me.ExcludeFromExport
        Dim newZones As New Collections.ObjectModel.Collection(Of Zone)
        For Each z As Zone In Me.Zones
            newZones.Add(zones(z.GUID))
        Next
        newT.SetCoolCirc(CType(grps(coolCircField.RefrigerantGroup).Circuit, hcHeatPump))
        newT.SetHeatCirc(CType(grps(heatCircField.HeatGroup).Circuit, npoHeating))
        newT.Zones = newZones

        ' Components cloned here replace those SetupMember configured, and SetupMember does not
        ' run again, so the copy keeps the original members' sizing and efficiency values.
        For Each hcm As npoPTACMember In newT.Members
            ''Do some stuff for each member.
            Dim oldHcm As npoPTACMember = CType(Me.FindMemberByGUID(hcm.Zone.GUID), npoPTACMember)
            hcm.Description = oldHcm.Description
            hcm.ExtractFan = CType(oldHcm.ExtractFan.Clone(newT, Nothing, dcs, grps), compFan)
            hcm.FreshAirFan = CType(oldHcm.FreshAirFan.Clone(newT, Nothing, dcs, grps), compFan)
            hcm.HeatingCoil = CType(oldHcm.HeatingCoil.Clone(newT, Nothing, dcs, grps), compHeatCoil)
            hcm.CoolingCoil = CType(oldHcm.CoolingCoil.Clone(newT, Nothing, dcs, grps), compCoolCoil)
            hcm.Exchanger = CType(oldHcm.Exchanger.Clone(newT, Nothing, dcs, grps), compExchanger)
            hcm.PreHeatCoil = CType(oldHcm.PreHeatCoil.Clone(newT, Nothing, dcs, grps), compPreHeat)

            hcm.InitComponents()
            hcm.HeatingCoil.ParentObject = newT
            hcm.CoolingCoil.ParentObject = newT
            hcm.Zone.System = newT
        Next

        'Handle Exceptions to the general, non-nested Cloning to handle the object-structure hierarchical differences.
        If Not Me.RegsObject Is Nothing Then newT.RegsObject = Me.RegsObject.Clone()

        Return newT
    End Function

    Public Overrides Sub UpdatePropertyTransferStore()
        'Called when property structure (Composite) has changed.
        Me.PropertyTransferStore = New PropertyTransferStore()
    End Sub

    Public Overrides Sub ApplyPropertyTransferStore()
        Me.PropertyTransferStore = Nothing
    End Sub

    ''' <summary>
    ''' Also the callback that SerialiseIndex uses on read. It does not rerun SetupMember, so
    ''' existing members keep their old groups until Zones is assigned again.
    ''' </summary>
    Public Sub SetCoolCirc(ByVal y As hcHeatPump)
        'For serialisation/cloning.
        coolCircField = y
    End Sub

    Public Sub SetHeatCirc(ByVal y As npoHeating)
        'For serialisation/cloning.
        heatCircField = y
    End Sub

    ''' <summary>
    ''' Circuit references are stored as indexes into theProject.Plantroom.Circuits. On read, that
    ''' list must already hold the circuits so the callbacks can resolve them. InitComponents then
    ''' runs only when reading.
    ''' </summary>
    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        ''Save circuitry references here again.
        MyBase.Serialise(node)
        node.SerialiseIndex(Of BaseCircuit)("coolCirc", theProject.Plantroom.Circuits, coolCircField, AddressOf Me.SetCoolCirc)
        node.SerialiseIndex(Of BaseCircuit)("heatCirc", theProject.Plantroom.Circuits, heatCircField, AddressOf Me.SetHeatCirc)

        If node.Type = XmlWrapper.WRType.Read Then
            InitComponents()
        End If
    End Sub

End Class
