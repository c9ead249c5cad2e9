' Models an HVAC system that reports itself as ASHRAE baseline type 3 and keeps one member per
' assigned zone, each with its own fans, heating, cooling and pre-heat coils, exchanger and
' optimiser. Every instance in a model shares one heat-pump circuit, whose refrigerant group is
' cooling-only, and one fuel group. The first instance creates these and registers them in the
' plant room, later instances reuse the first one's, and ClearSystem removes them once no other
' baseline-3 system remains. Zones arrive through the Zones setter or AddZone, and SetupMember
' then binds each member's coils to the shared groups and applies fixed design values. Export
' writes one TPD system per member, with components, ducts, controllers and day types.
Imports TPD
Imports System.Resources
Imports System.ComponentModel

Public Class npoPSZAC
  Inherits HVACSystem

  ''' <summary>
  ''' Shared heat-pump circuit. Its RefrigerantGroup is what SetupMember assigns to every member's
  ''' cooling coil, so it must be set before any member is set up.
  ''' </summary>
  Private coolCircField As hcHeatPump = Nothing
  ''' <summary>
  ''' Shared fuel group that SetupMember assigns to both the heating coil and the pre-heat coil of
  ''' every member.
  ''' </summary>
  Private heatCircField As FuelGroup = Nothing
  Private rm As ResourceManager = My.Resources.ResourceManager

  ''' <summary>
  ''' Leaves both shared fields Nothing. Callers such as Clone must call SetCoolCirc and SetHeatCirc
  ''' before assigning Zones or calling AddZone, because SetupMember dereferences coolCircField.
  ''' </summary>
  Public Sub New()
  End Sub

  Public Sub New(ByVal proj As Model)
    Dim isFirst As Boolean = True
    Dim r1 As RefGroup = Nothing
    Dim f1 As FuelGroup = Nothing
    ' Looks for another system of exactly this class. The first one found supplies the shared
    ' circuit and fuel group, so all instances point at the same plant objects.
    For Each SysObj As HVACSystem In proj.Systems
      If Not SysObj Is Me And SysObj.GetType Is GetType(npoPSZAC) Then
        isFirst = False
        Dim SsObj As npoPSZAC = DirectCast(SysObj, npoPSZAC)
        coolCircField = DirectCast(SsObj.CoolCircuit, hcHeatPump)
        r1 = coolCircField.RefrigerantGroup
        heatCircField = SsObj.HeatCircuit
        f1 = heatCircField
        Exit For
      End If
    Next

    ' No other instance exists, so the shared plant is built here: a locked, cooling-only heat
    ' pump added to the plant-room circuits and a new fuel group added to the fuel groups.
    If isFirst Then
      r1 = New RefGroup
      coolCircField = New hcHeatPump(r1)
      coolCircField.Locked = True
      coolCircField.RefrigerantGroup.CoolingOnly = True
      proj.Plantroom.Circuits.Add(coolCircField)
      ' These fractions match the coil size fractions that SetupMember gives each member: 1.15 for
      ' cooling and 1.25 for heating.
      coolCircField.HeatPump.CoolingSizeFraction = 1.15
      coolCircField.HeatPump.HeatingSizeFraction = 1.25

      f1 = New FuelGroup
      heatCircField = f1
      proj.Plantroom.FuelGroups.Add(f1)
    End If
  End Sub
  Public ReadOnly Property CoolCircuit() As BaseCircuit
    Get
      Return coolCircField
    End Get
  End Property
  Public ReadOnly Property HeatCircuit() As FuelGroup
    Get
      Return heatCircField
    End Get
  End Property
  Public Overrides ReadOnly Property IsAshrae() As Boolean
    Get
      Return True
    End Get
  End Property
  <Browsable(False), OurCategory("LBL_System")> Public Overrides ReadOnly Property Type() As tpdxEnums.SystemType
    Get
      Return tpdxEnums.SystemType.sysBaseline3
    End Get
  End Property
  <Browsable(False)> Public Overrides ReadOnly Property TypeStr() As String
    Get
      Return rm.GetString("LBL_ASHRAESys3FullName")
    End Get
  End Property
  Public Overrides Property Zones() As System.Collections.ObjectModel.Collection(Of Zone)
    Get
      Return ZonesField
    End Get
    Set(ByVal value As System.Collections.ObjectModel.Collection(Of Zone))
      ' Reconciles Members with the new zone list in three passes. It drops members whose zone is
      ' gone, adds a default member for each zone that has none, and then reapplies SetupMember to
      ' all members. Example: with zones {A, B} and members for {A, C}, C's member is removed, B
      ' gets a new member and A's member is kept. Unlike AddZone, new members here do not copy
      ' components from an existing member.
      MyBase.Zones = value
      ' Iterates backwards so that removing an item does not shift the indexes still to be
      ' visited.
      For mI As Integer = Members.Count - 1 To 0 Step -1
        Dim memObj As npoPSZACMember = Members.Item(mI)
        If Not Zones.Contains(memObj.Zone) Then
          Members.Remove(memObj)
        End If
      Next
      For zI As Integer = Zones.Count - 1 To 0 Step -1
        Dim zObj As Zone = Zones.Item(zI)
        zObj.System = Me
        Dim b As Boolean = False
        For mI As Integer = 0 To Members.Count - 1
          If Members.Item(mI).Zone Is zObj Then
            b = True
            Exit For
          End If
        Next
        If Not b Then
          Dim memObj As New npoPSZACMember(Me, False)
          memObj.Zone = zObj
          Members.Add(memObj)
        End If
      Next
      For Each memObj As npoPSZACMember In Members
        SetupMember(memObj)
      Next
    End Set
  End Property
  Public Overrides Sub AddZone(ByVal _zone As Zone)
    ' A zone already in the list is ignored, so duplicates never create a second member.
    If Zones.Contains(_zone) Then
      Exit Sub
    End If
    Zones.Add(_zone)
    _zone.System = Me

    Dim b As Boolean = False
    For i As Integer = 0 To Members.Count - 1
      If Members.Item(i).Zone Is _zone Then
        b = True
        Exit For
      End If
    Next
    If Not b Then
      Dim tMem As New npoPSZACMember(Me, False)
      tMem.Zone = _zone
      ' When Members is empty, the new member keeps the components made by its own constructor,
      ' and only SetupMember's fixed values are applied to it.
      If Members.Count > 0 Then
        ' The first existing member acts as the template: its description is copied and each of
        ' its components is cloned into the new member.
        Dim oMem As npoPSZACMember = DirectCast(Members.First, npoPSZACMember)
        tMem.Description = oMem.Description
        tMem.ExtractFan = DirectCast(oMem.ExtractFan.Clone(Me, Nothing, Nothing, Nothing), compFan)
        tMem.FreshAirFan = DirectCast(oMem.FreshAirFan.Clone(Me, Nothing, Nothing, Nothing), compFan)
        tMem.HeatingCoil = DirectCast(oMem.HeatingCoil.Clone(Me, Nothing, Nothing, Nothing), compHeatCoil)
        tMem.CoolingCoil = DirectCast(oMem.CoolingCoil.Clone(Me, Nothing, Nothing, Nothing), compCoolCoil)
        tMem.Exchanger = DirectCast(oMem.Exchanger.Clone(Me, Nothing, Nothing, Nothing), compExchanger)
        tMem.PreHeatCoil = DirectCast(oMem.PreHeatCoil.Clone(Me, Nothing, Nothing, Nothing), compPreHeat)
        ' Each group reference the template holds is copied onto the clones, so the new member
        ' shares the same electrical, heating and cooling groups.
        If Not oMem.ExtractFan.ElecGroup Is Nothing Then
          tMem.ExtractFan.ElecGroup = oMem.ExtractFan.ElecGroup
        End If
        If Not oMem.FreshAirFan.ElecGroup Is Nothing Then
          tMem.FreshAirFan.ElecGroup = oMem.FreshAirFan.ElecGroup
        End If
        If Not oMem.HeatingCoil.HeatingGroup Is Nothing Then
          tMem.HeatingCoil.HeatingGroup = oMem.HeatingCoil.HeatingGroup
        End If
        If Not oMem.CoolingCoil.CoolGroup Is Nothing Then
          tMem.CoolingCoil.CoolGroup = oMem.CoolingCoil.CoolGroup
        End If
        If Not oMem.PreHeatCoil.HeatingGroup Is Nothing Then
          tMem.PreHeatCoil.HeatingGroup = oMem.PreHeatCoil.HeatingGroup
        End If
        ' InitComponents runs after every component has been replaced, and the coils' parents are
        ' then pointed at this system.
        tMem.InitComponents()
        tMem.HeatingCoil.ParentObject = Me
        tMem.CoolingCoil.ParentObject = Me
        tMem.Zone.System = Me
      End If
      Members.Add(tMem)
      SetupMember(tMem)
    End If
  End Sub
  ''' <summary>
  ''' Overwrites the same fixed values every time it runs, which is on every Zones assignment and
  ''' every AddZone. Any edits made to these values between those calls are lost. Both coils use a
  ''' 20 °F difference converted to Celsius (about 11.1 K). The exchanger is set to 0.5 sensible and
  ''' 0.5 latent efficiency with enthalpy latent exchange. The optimiser's high-limit shutoff is set
  ''' to 70 °F converted to Celsius (about 21.1 °C).
  ''' </summary>
  Private Sub SetupMember(ByVal _mem As npoPSZACMember)
    _mem.CoolingCoil.RefrigerantGroup = coolCircField.RefrigerantGroup
    _mem.HeatingCoil.FuelGroup = heatCircField
    _mem.PreHeatCoil.FuelGroup = heatCircField
    _mem.CoolingCoil.SizeFraction = 1.15
    _mem.HeatingCoil.SizeFraction = 1.25
    _mem.CoolingCoil.DeltaT = tpdxMisc.DeltaT_CfromF(20.0)
    _mem.HeatingCoil.DeltaT = tpdxMisc.DeltaT_CfromF(20.0)
    _mem.Exchanger.SensibleEfficiency = 0.5
    _mem.Exchanger.LatentEfficiency = 0.5
    _mem.Exchanger.EnthLatentExchange = True
    _mem.Optimiser.HighLimitShutoff = tpdxMisc.Temperature_CfromF(70.0)
  End Sub

  'project, removing system
  Public Overrides Sub ClearSystem(ByVal newType As tpdxEnums.SystemType)
    ' Checks the Type property rather than the class, so any other system that reports
    ' sysBaseline3 keeps the shared plant in place.
    Dim isLast As Boolean = True
    For Each SysObj As HVACSystem In tpdxGlobals.TheProject.Systems
      If Not SysObj Is Me And SysObj.Type = tpdxEnums.SystemType.sysBaseline3 Then
        isLast = False
        Exit For
      End If
    Next
    If isLast Then
      ' Only the last baseline-3 system detaches the shared fuel group, refrigerant group and
      ' heat-pump circuit from the plant room.
      tpdxGlobals.TheProject.Plantroom.FuelGroups.Remove(heatCircField)
      tpdxGlobals.TheProject.Plantroom.RefrigerantGroups.Remove(coolCircField.RefrigerantGroup)
      tpdxGlobals.TheProject.Plantroom.Circuits.Remove(coolCircField)
    End If
  End Sub

  'Export to TPD
  Public Overrides Sub Export(ByVal doc As TPD.TPDDoc, ByVal plant As TPD.PlantRoom)
    For Each ssMem As npoPSZACMember In Members
      ' Changes the model before exporting: the extract fan flow and the optimiser's maximum fresh
      ' air are both set equal to the fresh-air fan flow.
      ssMem.ExtractFan.FlowRate = ssMem.FreshAirFan.FlowRate
      ssMem.Optimiser.MaxFreshAir = ssMem.FreshAirFan.FlowRate

      Dim tpdSys As TPD.System = plant.AddSystem()
      ssMem.GUID = tpdSys.GUID
      tpdSys.Multiplicity = ssMem.Multiplicity
      ' Records ASHRAE type 3 in the energy centre's data store under a key that joins
      ' "AshraeSystemType" with the new TPD system's GUID.
      DirectCast(tpdSys.GetPlantRoom().GetEnergyCentre().DataStore, TPD.IAdditionalDataStore).SetInt("AshraeSystemType" & tpdSys.GUID, 3)
      tpdSys.Name = TypeStr & " - " & ssMem.Zone.Name

      Dim FAFJun As TPD.Junction = tpdSys.AddJunction()
      Dim toOptJun As TPD.Junction = tpdSys.AddJunction()
      Dim macObj As TPD.Optimiser = ssMem.Optimiser.Export(tpdSys, True)
      Dim fromOptJun As TPD.Junction = tpdSys.AddJunction
      Dim hcObj As TPD.HeatingCoil = ssMem.HeatingCoil.Export(tpdSys, True)
      Dim ccObj As TPD.DXCoil = ssMem.CoolingCoil.ExportDXCoolingCoil(tpdSys, True)
      Dim exObj As TPD.Exchanger = ssMem.Exchanger.Export(tpdSys, True)
      Dim freshAirObj As TPD.Fan = ssMem.FreshAirFan.Export(tpdSys, True)
      Dim extractAirObj As TPD.Fan = ssMem.ExtractFan.Export(tpdSys, True)
      Dim zObj As TPD.SystemZone = ssMem.Zone.Export(tpdSys, True)

      ' Off-coil limits come from the zone limits and the coil DeltaT. Example: a lower limit of
      ' 21 °C with a DeltaT of 11.1 gives a heating maximum of 32.1 °C, and an upper limit of 24
      ' °C gives a cooling minimum of 12.9 °C.
      hcObj.MaximumOffcoil.Value = ssMem.Zone.LowerLimit + ssMem.HeatingCoil.DeltaT
      ccObj.MinimumOffcoil.Value = ssMem.Zone.UpperLimit - ssMem.CoolingCoil.DeltaT

      Dim supRHCtrl As TPD.Controller = tpdSys.AddController()
      Dim extRHCtrl As TPD.Controller = tpdSys.AddController()
      Dim exControl As TPD.Controller = tpdSys.AddController()

      ' These coordinates only set the layout of the schematic; they do not change the simulation.
      FAFJun.SetPosition(100, 110)
      toOptJun.SetPosition(100, 190)
      macObj.SetPosition(260, 100)
      fromOptJun.SetPosition(260, 200)
      hcObj.SetPosition(380, 100)
      ccObj.SetPosition(330, 100)
      exObj.SetPosition(160, 100)
      freshAirObj.SetPosition(450, 100)
      extractAirObj.SetPosition(400, 240)
      zObj.SetPosition(630, 80)
      supRHCtrl.SetPosition(590, 170)
      extRHCtrl.SetPosition(590, 210)
      exControl.SetPosition(390, 40)

      extractAirObj.SetDirection(TPD.tpdDirection.tpdDirection_Horizontal)
      toOptJun.SetDirection(TPD.tpdDirection.tpdDirection_Horizontal)
      fromOptJun.SetDirection(TPD.tpdDirection.tpdDirection_Vertical)

      Dim inDuct As TPD.Duct
      ' inDuct always holds the first duct leaving the inlet junction, whether or not a pre-heat
      ' coil sits before the exchanger. The temperature-shutoff sensor is attached to it further
      ' down.
      If ssMem.PreHeatCoil.Enabled Then
        Dim phcObj As TPD.HeatingCoil = ssMem.PreHeatCoil.Export(tpdSys, True)
        phcObj.SetPosition(130, 100)
        inDuct = tpdSys.AddDuct(FAFJun, 1, phcObj, 1)
        tpdSys.AddDuct(phcObj, 1, exObj, 1)
      Else
        inDuct = tpdSys.AddDuct(FAFJun, 1, exObj, 1)
      End If
      ' Supply path: exchanger port 1, optimiser, cooling coil, heating coil, fresh-air fan, zone,
      ' extract fan, then the return junction. Return air splits to port 2 of the exchanger and
      ' port 2 of the optimiser, and exchanger port 2 exhausts to toOptJun.
      tpdSys.AddDuct(exObj, 1, macObj, 1)
      tpdSys.AddDuct(macObj, 1, ccObj, 1)
      tpdSys.AddDuct(ccObj, 1, hcObj, 1)
      Dim f1d As TPD.Duct = tpdSys.AddDuct(hcObj, 1, freshAirObj, 1)
      Dim x3d As TPD.Duct = tpdSys.AddDuct(freshAirObj, 1, zObj, 1)
      Dim e1d As TPD.Duct = tpdSys.AddDuct(zObj, 1, extractAirObj, 1)
      Dim x5d As TPD.Duct = tpdSys.AddDuct(extractAirObj, 1, fromOptJun, 1)
      x5d.AddNode(270, 250)

      tpdSys.AddDuct(fromOptJun, 1, exObj, 2)
      tpdSys.AddDuct(fromOptJun, 1, macObj, 2)
      tpdSys.AddDuct(exObj, 2, toOptJun, 1)
      e1d.AddNode(730, 110)
      e1d.AddNode(730, 260)

      ' The exchanger controller senses f1d, the duct from the heating coil to the fan. The two
      ' humidity controllers sense zone port 1 and drive the cooling coil and the heating coil
      ' respectively.
      Dim e1c As TPD.ControlArc = exControl.AddControlArc(exObj)
      Dim x3c As TPD.ControlArc = extRHCtrl.AddControlArc(ccObj)
      Dim s1c As TPD.ControlArc = supRHCtrl.AddControlArc(hcObj)

      Dim x5sa As TPD.SensorArc = exControl.AddSensorArc(f1d)
      Dim s1sa2 As TPD.SensorArc = supRHCtrl.AddSensorArcToComponent(zObj, 1)
      Dim x3sa2 As TPD.SensorArc = extRHCtrl.AddSensorArcToComponent(zObj, 1)

      e1c.AddNode(180, 50)
      x5sa.AddNode(425, 50)
      s1c.AddNode(390, 180)
      s1sa2.AddNode(645, 180)
      x3c.AddNode(340, 220)
      x3sa2.AddNode(645, 220)

      ' Both humidity controllers are proportional with a 0.5 band and output limited to 0–1. The
      ' cooling-coil controller uses gradient +1 and the heating-coil controller gradient -1, so
      ' the two respond in opposite directions to the same humidity reading.
      extRHCtrl.Band = 0.5
      extRHCtrl.ControlType = tpdControlType.tpdControlType_Proportional
      extRHCtrl.Gradient = 1
      extRHCtrl.Max = 1
      extRHCtrl.Min = 0
      extRHCtrl.SensorArc1 = x3sa2
      extRHCtrl.SensorType = tpdSensorType.tpdSensorType_Humidity
      extRHCtrl.SensorPresetType = CType(2, tpdSensorPresetType)

      supRHCtrl.Band = 0.5
      supRHCtrl.ControlType = tpdControlType.tpdControlType_Proportional
      supRHCtrl.Gradient = -1
      supRHCtrl.Max = 1
      supRHCtrl.Min = 0
      supRHCtrl.SensorArc1 = s1sa2
      supRHCtrl.SensorType = tpdSensorType.tpdSensorType_Humidity
      supRHCtrl.SensorPresetType = CType(1, tpdSensorPresetType)

      exControl.ControlType = tpdControlType.tpdControlType_Intelligent
      exControl.Setpoint = 0.0
      exControl.SensorArc1 = x5sa


      ' Optimiser control chain: a parallel controller on the mixing box with three chained
      ' controllers. Port 0 is the temperature shutoff, which senses the inlet duct. Port 1 is
      ' optControl, which senses the return duct x5d. Port 2 is the cooling enable, which senses
      ' the duct after the heating coil.
      Dim toOptimiser As TPD.Controller = tpdSys.AddController()
      Dim tempShutoffCtrl As TPD.Controller = tpdSys.AddController()
      Dim enCoolingCtrl As TPD.Controller = tpdSys.AddController()
      Dim optControl As TPD.Controller = tpdSys.AddController()

      toOptimiser.SetPosition(270, 60)
      tempShutoffCtrl.SetPosition(200, 60)
      enCoolingCtrl.SetPosition(350, 60)
      optControl.SetPosition(300, 160)

      toOptimiser.AddControlArc(macObj)
      Dim tempShutoffArc As TPD.ControlArc = toOptimiser.AddChainArc(tempShutoffCtrl)
      Dim enCoolingArc As TPD.ControlArc = toOptimiser.AddChainArc(enCoolingCtrl)
      Dim optFromArc As TPD.ControlArc = toOptimiser.AddChainArc(optControl)

      tempShutoffArc.AddNode(270, 70)
      enCoolingArc.AddNode(270, 70)
      optFromArc.AddNode(320, 80)
      Dim enCoolingSA0 As TPD.SensorArc = enCoolingCtrl.AddSensorArc(f1d)
      Dim tempShutoffSA0 As TPD.SensorArc = tempShutoffCtrl.AddSensorArc(inDuct)
      enCoolingSA0.AddNode(425, 70)
      tempShutoffSA0.AddNode(140, 70)

      toOptimiser.ControlType = tpdControlType.tpdControlType_Parallel
      tempShutoffArc.ControlPort = 0
      optFromArc.ControlPort = 1
      enCoolingArc.ControlPort = 2

      tempShutoffCtrl.ControlType = tpdControlType.tpdControlType_Proportional
      tempShutoffCtrl.SensorType = tpdSensorType.tpdSensorType_Dry_Bulb
      ' The setpoint is the optimiser's high-limit shutoff, with a narrow 0.01 band.
      tempShutoffCtrl.Setpoint = ssMem.Optimiser.HighLimitShutoff
      tempShutoffCtrl.Band = 0.01
      tempShutoffCtrl.Gradient = 1
      tempShutoffCtrl.SensorArc1 = tempShutoffSA0
      ' In mixing-box mode the shutoff output is held at a minimum of 1. Otherwise, a shutoff
      ' value of exactly -1000.0 zeroes both the setpoint and Max.
      If ssMem.Optimiser.Behaviour = tpdxEnums.MixingBoxType.MixingBox Then
        tempShutoffCtrl.Min = 1
      Else
        If ssMem.Optimiser.HighLimitShutoff = -1000.0 Then
          tempShutoffCtrl.Setpoint = 0.0
          tempShutoffCtrl.Max = 0.0
        End If
      End If

      optControl.ControlType = tpdControlType.tpdControlType_Intelligent
      optControl.Setpoint = 0.0
      optControl.SensorType = tpdSensorType.tpdSensorType_Dry_Bulb
      optControl.SensorArc1 = optControl.AddSensorArc(x5d)

      enCoolingCtrl.ControlType = tpdControlType.tpdControlType_Intelligent
      enCoolingCtrl.Setpoint = 0.0
      enCoolingCtrl.SensorType = tpdSensorType.tpdSensorType_Dry_Bulb
      enCoolingCtrl.SensorArc1 = enCoolingSA0

      '2007 06 20
      For dayID As Integer = 1 To doc.EnergyCentre.GetCalendar().GetDayTypeCount()
        ' Day types are numbered from 1 to GetDayTypeCount inclusive, and each of the seven
        ' controllers created above receives every day type.
        Dim day As TPD.PlantDayType = doc.EnergyCentre.GetCalendar().GetDayType(dayID)
        supRHCtrl.AddDayType(day)
        extRHCtrl.AddDayType(day)
        exControl.AddDayType(day)
        toOptimiser.AddDayType(day)
        tempShutoffCtrl.AddDayType(day)
        enCoolingCtrl.AddDayType(day)
        optControl.AddDayType(day)
      Next

      ' The sizing options below are skipped when the launch client is UKBRStudio.
      If tpdxGlobals.LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then
        If ssMem.Optimiser.FlowType = tpdxEnums.FanType.Sized Then
          macObj.MinFreshAirType = tpdFlowRateType.tpdFlowRateType_DesignSized
        End If

        If ssMem.FreshAirFan.FanType = tpdxEnums.FanType.Sized Then
          ' With a sized fresh-air fan, the zone flow is sized from the heating and cooling DeltaT
          ' values, and the fans and mixing box are switched to heating-sized design flow.
          DirectCast(zObj.FlowRate, TPD.ISizedFlowVariable).SizeValue1 = ssMem.HeatingCoil.DeltaT
          DirectCast(zObj.FlowRate, TPD.ISizedFlowVariable).SizeValue2 = ssMem.CoolingCoil.DeltaT
          freshAirObj.DesignFlowType = tpdFlowRateType.tpdFlowRateType_HeatingSized
          extractAirObj.DesignFlowType = tpdFlowRateType.tpdFlowRateType_HeatingSized
          macObj.DesignFlowType = tpdFlowRateType.tpdFlowRateType_HeatingSized
        End If
      End If
    Next
  End Sub

  Public Overrides Function Clone(ByVal zones As System.Collections.Generic.Dictionary(Of String, Zone), _
                                  ByVal grps As System.Collections.Generic.Dictionary(Of BaseGroup, BaseGroup), _
                                  ByVal dcs As System.Collections.Generic.Dictionary(Of DesignCondition, DesignCondition)) As HVACSystem
    ' The parameterless constructor is used, so the shared circuits are set explicitly below. They
    ' come from the grps map rather than being looked up in a project.
    Dim retVal As New npoPSZAC

    retVal.Description = Description
    retVal.Multiplicity = Multiplicity
    retVal.Name = Name
    retVal.GUID = GUID
    retVal.ExcludeFromExport = ExcludeFromExport

    Dim zColl As New System.Collections.ObjectModel.Collection(Of Zone)
    For Each z1 As Zone In Me.Zones
      ' Zones are mapped by GUID through the supplied dictionary. A GUID missing from it makes the
      ' Dictionary indexer throw KeyNotFoundException, and the same applies to the grps lookups
      ' below.
      zColl.Add(zones(z1.GUID))
    Next
    ' The circuits must be set before Zones is assigned, because that setter creates the members
    ' and calls SetupMember, which reads coolCircField.
    retVal.SetCoolCirc(CType(grps(coolCircField.RefrigerantGroup).Circuit, hcHeatPump))
    retVal.SetHeatCirc(CType(grps(heatCircField), FuelGroup))
    retVal.Zones = zColl

    For Each tMem As npoPSZACMember In retVal.Members
      ' Each new member is paired with its original by zone GUID. Its components are cloned with
      ' the design-condition and group maps so that they point at the copied objects.
      Dim oMem As npoPSZACMember = DirectCast(FindMemberByGUID(tMem.Zone.GUID), npoPSZACMember)
      tMem.Description = oMem.Description
      tMem.ExtractFan = DirectCast(oMem.ExtractFan.Clone(retVal, Nothing, dcs, grps), compFan)
      tMem.FreshAirFan = DirectCast(oMem.FreshAirFan.Clone(retVal, Nothing, dcs, grps), compFan)
      tMem.HeatingCoil = DirectCast(oMem.HeatingCoil.Clone(retVal, Nothing, dcs, grps), compHeatCoil)
      tMem.CoolingCoil = DirectCast(oMem.CoolingCoil.Clone(retVal, Nothing, dcs, grps), compCoolCoil)
      tMem.Exchanger = DirectCast(oMem.Exchanger.Clone(retVal, Nothing, dcs, grps), compExchanger)
      tMem.PreHeatCoil = DirectCast(oMem.PreHeatCoil.Clone(retVal, Nothing, dcs, grps), compPreHeat)
      tMem.InitComponents()
      tMem.HeatingCoil.ParentObject = retVal
      tMem.CoolingCoil.ParentObject = retVal
      tMem.Zone.System = retVal
    Next

    ' The regulations object is cloned only when one exists; otherwise the copy keeps its default.
    If Not RegsObject Is Nothing Then
      retVal.RegsObject = RegsObject.Clone
    End If
    Return retVal
  End Function

  'Cut/Paste for multi-project editing
  Public Overrides Sub UpdatePropertyTransferStore()
    ' The store is created empty; nothing from this system's own fields is put into it here.
    Me.PropertyTransferStore = New PropertyTransferStore
  End Sub

  Public Overrides Sub ApplyPropertyTransferStore()
    Me.PropertyTransferStore = Nothing
  End Sub

  'file interface
  Public Sub SetCoolCirc(ByVal y As hcHeatPump)
    ' Used as the setter callback when Serialise reads the file, and by Clone to attach the copied
    ' circuit.
    coolCircField = y
  End Sub
  Public Sub SetHeatCirc(ByVal y As FuelGroup)
    heatCircField = y
  End Sub


  Public Overrides Sub Serialise(ByVal node As XmlWrapper)
    MyBase.Serialise(node)

    ' The shared circuit and fuel group are stored as indexes into the plant room's Circuits and
    ' FuelGroups lists. When reading, the setters receive the matching entries.
    node.SerialiseIndex(Of BaseCircuit)("coolCirc", tpdxGlobals.TheProject.Plantroom.Circuits, coolCircField, AddressOf SetCoolCirc)
    node.SerialiseIndex(Of FuelGroup)("heatCirc", tpdxGlobals.TheProject.Plantroom.FuelGroups, heatCircField, AddressOf SetHeatCirc)

    ' After a read the components are initialised; writing does not need this step.
    If node.Type = XmlWrapper.WRType.Read Then
      InitComponents()
    End If
  End Sub
End Class
