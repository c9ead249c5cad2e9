''' <summary>
''' Models a ventilation system where each zone has its own member holding a fresh air fan, an
''' extract fan, heating and cooling coils, a heat exchanger and a preheat coil. The Zones setter
''' and AddZone keep Members in step with Zones, one member per zone matched by reference, and point
''' each zone's System back at this object. Export turns every member into a separate TPD plant-room
''' system with junctions, components, ducts, controllers, sensor arcs and calendar day types. Clone
''' rebuilds the zone list through the Zones setter, then overwrites each new member's components
''' with copies from the matching source member. The property transfer store is read from the first
''' member but written to all of them.
''' </summary>
Public Class sysChilledCeilingChilledBeam
	Inherits TPDx.HVACSystem

	''' <summary>
	''' Used only to look up the display label returned by TypeStr.
	''' </summary>
	Private rm As Resources.ResourceManager = My.Resources.Resources.ResourceManager

	<ComponentModel.Browsable(False)> _
	<OurCategory("LBL_System")> _
	Public Overrides ReadOnly Property Type() As tpdxEnums.SystemType
		Get
			Return tpdxEnums.SystemType.sysChilledCeilingChilledBeam
		End Get
	End Property
	<ComponentModel.Browsable(False)> _
	Public Overrides ReadOnly Property TypeStr() As String
		Get
			Return rm.GetString("LBL_ActiveChilledBeam")
		End Get
	End Property

	<ComponentModel.Browsable(False)> _
	<OurCategory("LBL_System")> _
	Public Overrides Property Zones() As System.Collections.ObjectModel.Collection(Of TPDx.Zone)
		Get
			' The getter reads the backing field directly, while the setter goes through the base
			' class first.
			Return ZonesField
		End Get
		Set(ByVal value As System.Collections.ObjectModel.Collection(Of TPDx.Zone))
			MyBase.Zones = value
			Dim memb As sysChilledCeilingChilledBeamMember
			' Walks backwards so that removing a member does not shift the indices still to be
			' visited; every member whose zone is no longer in Zones is dropped.
			For i As Integer = Members.Count - 1 To 0 Step -1
				memb = DirectCast(Members(i), sysChilledCeilingChilledBeamMember)
				If Zones.Contains(memb.Zone) = False Then Members.Remove(memb)
			Next

			' Each zone is claimed by this system and gets a new member if none refers to it.
			' Members created here keep default components, unlike AddZone, which copies settings
			' from the first member.
			For i As Integer = Zones.Count - 1 To 0 Step -1
				Dim _zone As Zone = Zones(i)
				_zone.System = Me
				Dim bFound As Boolean = False
				For j As Integer = 0 To Members.Count - 1
					If Members(j).Zone Is _zone Then
						bFound = True
						Exit For
					End If
				Next

				If bFound = False Then
					Dim sysmemb As New sysChilledCeilingChilledBeamMember(Me, False)
					sysmemb.Zone = _zone
					Members.Add(sysmemb)
				End If
			Next
		End Set
	End Property
	Public Overrides Sub AddZone(ByVal _zone As TPDx.Zone)
		' A zone already in the list is ignored, so calling this twice has no further effect.
		If Zones.Contains(_zone) Then Exit Sub
		Zones.Add(_zone)
		_zone.System = Me
		Dim bFound As Boolean = False

		For j As Integer = 0 To Members.Count - 1
			If Members(j).Zone Is _zone Then
				bFound = True
				Exit For
			End If
		Next

		If bFound = False Then
			Dim sysmemb As New sysChilledCeilingChilledBeamMember(Me, False)
			sysmemb.Zone = _zone
			'If there is already a member then copy these property values as a starting point
			If Members.Count > 0 Then
				Dim _fmemb As sysChilledCeilingChilledBeamMember = Members.First
				sysmemb.Description = _fmemb.Description
				' Components are cloned with this system as owner and no design-condition or group
				' maps, so group links are copied across separately below, and only where the
				' first member has one.
				sysmemb.ExtractFan = _fmemb.ExtractFan.Clone(Me, Nothing, Nothing, Nothing)
				sysmemb.FreshAirFan = _fmemb.FreshAirFan.Clone(Me, Nothing, Nothing, Nothing)
				sysmemb.HeatingCoil = _fmemb.HeatingCoil.Clone(Me, Nothing, Nothing, Nothing)
				sysmemb.CoolingCoil = _fmemb.CoolingCoil.Clone(Me, Nothing, Nothing, Nothing)
				sysmemb.Exchanger = _fmemb.Exchanger.Clone(Me, Nothing, Nothing, Nothing)
				sysmemb.PreHeatCoil = _fmemb.PreHeatCoil.Clone(Me, Nothing, Nothing, Nothing)
				If Not _fmemb.ExtractFan.ElecGroup Is Nothing Then sysmemb.ExtractFan.ElecGroup = _fmemb.ExtractFan.ElecGroup
				If Not _fmemb.FreshAirFan.ElecGroup Is Nothing Then sysmemb.FreshAirFan.ElecGroup = _fmemb.FreshAirFan.ElecGroup
				If Not _fmemb.HeatingCoil.HeatingGroup Is Nothing Then sysmemb.HeatingCoil.HeatingGroup = _fmemb.HeatingCoil.HeatingGroup
				If Not _fmemb.CoolingCoil.CoolGroup Is Nothing Then sysmemb.CoolingCoil.CoolGroup = _fmemb.CoolingCoil.CoolGroup
				If Not _fmemb.PreHeatCoil.HeatingGroup Is Nothing Then sysmemb.PreHeatCoil.HeatingGroup = _fmemb.PreHeatCoil.HeatingGroup
				' Initialisation runs after all the copies are in place, then the coil parents and
				' the zone's system are set back to this object.
				sysmemb.InitComponents()
				sysmemb.HeatingCoil.ParentObject = Me
				sysmemb.CoolingCoil.ParentObject = Me
				sysmemb.Zone.System = Me
			End If

			Members.Add(sysmemb)
		End If
	End Sub

	Public Overrides Sub Export(ByVal doc As TPD.TPDDoc, ByVal plant As TPD.PlantRoom)
		For Each smemb As sysChilledCeilingChilledBeamMember In Members
			' Forces extract flow to equal fresh air flow on the member itself, so the model is
			' changed by exporting.
			smemb.ExtractFan.FlowRate = smemb.FreshAirFan.FlowRate

			Dim tpdSys As TPD.System = plant.AddSystem
			' The member's GUID is replaced by the GUID of the newly created TPD system on every
			' export.
			smemb.GUID = tpdSys.GUID
			tpdSys.Multiplicity = smemb.Multiplicity
			tpdSys.Name = TypeStr & " - " & smemb.Zone.Name

			'Create the outline system
			'Add all the components first - coils etc.
			Dim jJctFrom As TPD.Junction = tpdSys.AddJunction
			Dim jFrshJct As TPD.Junction = tpdSys.AddJunction
			Dim jJctPrehCl As TPD.Junction = tpdSys.AddJunction
			Dim jJctTo As TPD.Junction = tpdSys.AddJunction


			Dim cHeat As TPD.HeatingCoil = smemb.HeatingCoil.Export(tpdSys, True)
			Dim ccool As TPD.CoolingCoil = smemb.CoolingCoil.Export(tpdSys, True)
			Dim cex As TPD.Exchanger = smemb.Exchanger.Export(tpdSys, True)
			Dim fanFresh As TPD.Fan = smemb.FreshAirFan.Export(tpdSys, True)
			Dim fanextr As TPD.Fan = smemb.ExtractFan.Export(tpdSys, True)
			' The terminal fan has no counterpart on the member; it is created bare and configured
			' further down.
			Dim fterminalfan As TPD.Fan = tpdSys.AddFan
			Dim ftmemb As TPD.SystemZone = smemb.Zone.Export(tpdSys, True)

			' Five controllers: opSt drives the heating coil, opTo the cooling coil, and opBy the
			' exchanger bypass, chained to opCh and opEx.
			Dim opSt As TPD.Controller = tpdSys.AddController
			Dim opTo As TPD.Controller = tpdSys.AddController
			Dim opCh As TPD.Controller = tpdSys.AddController
			Dim opEx As TPD.Controller = tpdSys.AddController
			Dim opBy As TPD.Controller = tpdSys.AddController
			'Temp Controller on exchanger bypass

			jJctFrom.SetPosition(100, 110)
			' Fixed drawing coordinates lay the schematic out left to right: exchanger at 160,
			' fans at 240, cooling and heating coils at 440 and 480, terminal fan at 520 and zone
			' at 630.
			jFrshJct.SetPosition(100, 190)
			jJctPrehCl.SetPosition(360, 100)
			jJctTo.SetPosition(360, 200)
			cHeat.SetPosition(480, 90) 'sets x & y from TL of component
			ccool.SetPosition(440, 90)
			cex.SetPosition(160, 100)
			fanFresh.SetPosition(240, 100)
			fanextr.SetPosition(240, 190)
			fterminalfan.SetPosition(520, 90)
			ftmemb.SetPosition(630, 70)
			opSt.SetPosition(590, 130)
			opTo.SetPosition(560, 150)
			opCh.SetPosition(150, 280)
			opEx.SetPosition(380, 280)
			opBy.SetPosition(265, 250)

			fanextr.SetDirection(TPD.tpdDirection.tpdDirRight)
			jFrshJct.SetDirection(TPD.tpdDirection.tpdDirRight)
			jJctTo.SetDirection(TPD.tpdDirection.tpdDirRight)

			Dim ductPreHextr As TPD.Duct
			Dim DuctFreshcool As TPD.Duct
			Dim DuctcoolHeat As TPD.Duct
			Dim DuctmembTo As TPD.Duct
			Dim DuctExtrIO As TPD.Duct

			' The preheat coil is exported and placed only when enabled. Either way ductPreHextr
			' ends up as the duct entering exchanger port 1, which opCh senses later.
			If smemb.PreHeatCoil.Enabled = True Then
				Dim prehcl As TPD.HeatingCoil = smemb.PreHeatCoil.Export(tpdSys, True)
				prehcl.SetPosition(130, 100)
				tpdSys.AddDuct(jJctFrom, 1, prehcl, 1)
				ductPreHextr = tpdSys.AddDuct(prehcl, 1, cex, 1)
			Else
				ductPreHextr = tpdSys.AddDuct(jJctFrom, 1, cex, 1)
			End If
			' Supply path: exchanger port 1, fresh air fan, mixing junction, cooling coil, heating
			' coil, terminal fan, zone.
			tpdSys.AddDuct(cex, 1, fanFresh, 1)
			tpdSys.AddDuct(fanFresh, 1, jJctPrehCl, 1)
			DuctFreshcool = tpdSys.AddDuct(jJctPrehCl, 1, ccool, 1)
			DuctcoolHeat = tpdSys.AddDuct(ccool, 1, cHeat, 1)
			tpdSys.AddDuct(cHeat, 1, fterminalfan, 1)
			tpdSys.AddDuct(fterminalfan, 1, ftmemb, 1)
			DuctmembTo = tpdSys.AddDuct(ftmemb, 1, jJctTo, 1)
			' Return air from jJctTo splits two ways: back to the mixing junction as
			' recirculation, and through the extract fan into exchanger port 2, leaving at
			' jFrshJct.
			tpdSys.AddDuct(jJctTo, 1, jJctPrehCl, 1)
			tpdSys.AddDuct(jJctTo, 1, fanextr, 1)
			DuctExtrIO = tpdSys.AddDuct(fanextr, 1, cex, 2)
			tpdSys.AddDuct(cex, 2, jFrshJct, 1)

			' Two bend points at x 730 route the zone return duct down to the return junction.
			DuctmembTo.AddNode(730, 100)
			DuctmembTo.AddNode(730, 210) 'set dims for snap points
			' The terminal fan adds pressure 1000, no heat gain and efficiency 1, with design flow
			' taken from the member's TerminalFlowRate.
			fterminalfan.Pressure = 1000
			fterminalfan.DesignFlowRate.Value = smemb.TerminalFlowRate
			fterminalfan.HeatGainFactor = 0
			fterminalfan.OverallEfficiency.Value = 1

			'================================================================================
			'Now add the controls.
			Dim ctrlCArc_heatload As TPD.ControlArc = opSt.AddControlArc(cHeat)
			Dim ctrlCArc_coolload As TPD.ControlArc = opTo.AddControlArc(ccool)
			Dim ctrlCArc_exchByPass As TPD.ControlArc = opBy.AddControlArc(cex)
			Dim carc As TPD.ControlArc
			Dim carcExchByPassEx As TPD.ControlArc
			' The bypass controller chains to opCh and opEx, so its action on the exchanger
			' depends on both.
			carc = opBy.AddChainArc(opCh)
			carcExchByPassEx = opBy.AddChainArc(opEx)
			'Attach input to component
			Dim carcTrm As TPD.SensorArc = opSt.AddSensorArcToComponent(ftmemb, 1)
			' Both zone controllers sense the zone at port 1; the extra nodes only shape how these
			' arcs are drawn.
			Dim carc0 As TPD.SensorArc = opTo.AddSensorArcToComponent(ftmemb, 1)
			'Attach input to arc
			Dim arcRecirtTemp As TPD.SensorArc = opCh.AddSensorArc(ductPreHextr)
			' opCh compares air entering exchanger port 1 with extract air entering port 2. opEx
			' compares air between the cooling and heating coils with air before the cooling coil.
			Dim arcByPssTemp As TPD.SensorArc = opCh.AddSensorArc(DuctExtrIO)
			Dim arcMixTemp As TPD.SensorArc = opEx.AddSensorArc(DuctcoolHeat)
			Dim arcSAFTemp As TPD.SensorArc = opEx.AddSensorArc(DuctFreshcool)

			ctrlCArc_heatload.AddNode(490, 140)
			ctrlCArc_coolload.AddNode(450, 160)
			carc0.AddNode(645, 160)
			carcTrm.AddNode(645, 140)

			'=======================================
			'Start filling in the properties
			'=======================================
			'Standard temperature controllers to measure the zone temperature
			opTo.Band = 1
			' Both zone controllers share a band of 1 and an output range of 0 to 1. The cooling
			' one uses gradient +1 and the heating one -1, so rising zone temperature increases
			' cooling output and lowers heating output.
			opTo.ControlType = TPD.tpdControlType.tpdControlNormal
			opTo.Gradient = 1
			opTo.Max = 1
			opTo.Min = 0
			opTo.SensorArc1 = carc0
			opTo.SensorType = TPD.tpdSensorType.tpdSensTRES
			opTo.SensorPresetType = TPD.tpdSensorPresetType.tpdSensorPresetCooling
			opSt.Band = 1
			opSt.ControlType = TPD.tpdControlType.tpdControlNormal
			opSt.Gradient = -1
			opSt.Max = 1
			opSt.Min = 0
			opSt.SensorArc1 = carcTrm
			opSt.SensorType = TPD.tpdSensorType.tpdSensTRES
			opSt.SensorPresetType = TPD.tpdSensorPresetType.tpdSensorPresetHeating

			'=================================================================
			'Control 2 attach input arc to controller in eg which causes outputs to be added
			opBy.ControlType = TPD.tpdControlType.tpdControlExchBPass
			' Both chained controllers are min type, sensing air temperature, with setpoints 1 and
			' 0 respectively.
			opCh.ControlType = TPD.tpdControlType.tpdControlMin
			opCh.Setpoint = 1
			opCh.Band = 1
			opCh.Gradient = 1
			opCh.Max = 1
			opCh.Min = 0
			opCh.SensorArc1 = arcRecirtTemp
			opCh.SensorArc2 = arcByPssTemp
			opCh.SensorType = TPD.tpdSensorType.tpdSensTAIR
			opEx.ControlType = TPD.tpdControlType.tpdControlMin
			opEx.Setpoint = 0
			opEx.Band = 1
			opEx.Gradient = 1
			opEx.Max = 1
			opEx.Min = 0
			opEx.SensorArc1 = arcMixTemp
			opEx.SensorArc2 = arcSAFTemp
			opEx.SensorType = TPD.tpdSensorType.tpdSensTAIR

			'PlantDayType
			For i As Integer = 1 To doc.EnergyCentre.GetCalendar().GetDayTypeCount()
				' Day types are numbered from 1 to the count inclusive, and every one of the five
				' controllers is given each day type.
				Dim dayType As TPD.PlantDayType = doc.EnergyCentre.GetCalendar().GetDayType(i)
				opTo.AddDayType(dayType)
				opSt.AddDayType(dayType)
				opCh.AddDayType(dayType)
				opEx.AddDayType(dayType)
				opBy.AddDayType(dayType)
			Next

			' These sizing defaults, a terminal flow size value of 8 and mechanical-ventilation
			' sizing for both fans, are skipped when launched from UKBRStudio.
			If tpdxGlobals.LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then
				'Setup some standard parameters
				ftmemb.FlowRate.SizeValue1 = 8
				ftmemb.FlowRate.SizeValue2 = 8
				fterminalfan.DesignFlowType = TPD.tpdFlowRateType.tpdSizeTermFlow
				fanFresh.DesignFlowType = TPD.tpdFlowRateType.tpdSizeMEchVent
				fanextr.DesignFlowType = TPD.tpdFlowRateType.tpdSizeMEchVent
			End If
		Next

	End Sub

	Public Overrides Function Clone(ByVal zones As Dictionary(Of String, Zone), ByVal grps As Dictionary(Of BaseGroup, BaseGroup), ByVal dcs As Dictionary(Of DesignCondition, DesignCondition)) As HVACSystem
		Dim sysc As New sysChilledCeilingChilledBeam
		sysc.Description = Description
		sysc.Multiplicity = Multiplicity
		sysc.Name = Name
		sysc.GUID = GUID
		sysc.ExcludeFromExport = ExcludeFromExport


		Dim zcol As New System.Collections.ObjectModel.Collection(Of Zone)
		For Each zne As Zone In Me.Zones
			' Each zone is swapped for its counterpart in the zones map by GUID; a GUID missing
			' from the map makes the Dictionary indexer throw.
			zcol.Add(zones(zne.GUID))
		Next
		' Going through the Zones setter gives the clone one default member per zone, which the
		' loop below then fills in.
		sysc.Zones = zcol

		For Each sysmemb As sysChilledCeilingChilledBeamMember In sysc.Members
			' The source member is looked up by zone GUID, and its components are cloned with the
			' dcs and grps maps so their references can point at the copied groups and conditions.
			Dim _amemb As sysChilledCeilingChilledBeamMember = FindMemberByGUID(sysmemb.Zone.GUID)
			sysmemb.Description = _amemb.Description
			sysmemb.ExtractFan = _amemb.ExtractFan.Clone(sysc, Nothing, dcs, grps)
			sysmemb.FreshAirFan = _amemb.FreshAirFan.Clone(sysc, Nothing, dcs, grps)
			sysmemb.HeatingCoil = _amemb.HeatingCoil.Clone(sysc, Nothing, dcs, grps)
			sysmemb.CoolingCoil = _amemb.CoolingCoil.Clone(sysc, Nothing, dcs, grps)
			sysmemb.Exchanger = _amemb.Exchanger.Clone(sysc, Nothing, dcs, grps)
			sysmemb.PreHeatCoil = _amemb.PreHeatCoil.Clone(sysc, Nothing, dcs, grps)

			sysmemb.InitComponents()
			sysmemb.HeatingCoil.ParentObject = sysc
			sysmemb.CoolingCoil.ParentObject = sysc
			sysmemb.Zone.System = sysc
		Next

		'Clone the regs object
		If Not RegsObject Is Nothing Then
			' The regs object is copied only when one exists; otherwise the clone's stays unset.
			sysc.RegsObject = RegsObject.Clone
		End If

		Return sysc

	End Function

	Public Overrides Sub UpdatePropertyTransferStore()
		Try
			' Only the first member is read. With no members this indexing throws, and the Catch
			' falls back to the base implementation.
			Dim smemb As sysChilledCeilingChilledBeamMember = DirectCast(Members(0), sysChilledCeilingChilledBeamMember)
			PropertyTransferStore.SupplyFanSet = True
			PropertyTransferStore.SupplyFanSFP = smemb.FreshAirFan.SFP
			PropertyTransferStore.SupplyFanHeatGain = smemb.FreshAirFan.HeatGainFactor

			PropertyTransferStore.ExtractFanSet = True
			PropertyTransferStore.ExtractFanSFP = smemb.ExtractFan.SFP
			PropertyTransferStore.ExtractFanHeatGain = smemb.ExtractFan.HeatGainFactor

			PropertyTransferStore.ExchangerSet = True
			PropertyTransferStore.ExchangerSensEff = smemb.Exchanger.SensibleEfficiency
			PropertyTransferStore.ExchangerLateEff = smemb.Exchanger.LatentEfficiency

			If tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
				PropertyTransferStore.AmendForUKBR()
			End If
		Catch
			MyBase.UpdatePropertyTransferStore()
		End Try
	End Sub

	Public Overrides Sub ApplyPropertyTransferStore()
		Try
			' Each block runs only when its Set flag is true, and writes the same values to every
			' member. Any exception falls back to the base implementation.
			Dim s As PropertyTransferStore = PropertyTransferStore

			If s.SupplyFanSet = True Then
				For Each sysmemb As sysChilledCeilingChilledBeamMember In Members
					sysmemb.FreshAirFan.SFP = s.SupplyFanSFP
					sysmemb.FreshAirFan.HeatGainFactor = s.SupplyFanHeatGain
				Next
			End If
			If s.ExtractFanSet = True Then
				For Each sysmemb As sysChilledCeilingChilledBeamMember In Members
					sysmemb.ExtractFan.SFP = s.ExtractFanSFP
					sysmemb.ExtractFan.HeatGainFactor = s.ExtractFanHeatGain
				Next
			End If
			If s.ExchangerSet = True Then
				For Each sysmemb As sysChilledCeilingChilledBeamMember In Members
					sysmemb.Exchanger.SensibleEfficiency = s.ExchangerSensEff
					sysmemb.Exchanger.LatentEfficiency = s.ExchangerLateEff
				Next
			End If
		Catch ex As Exception
			MyBase.ApplyPropertyTransferStore()
		End Try
	End Sub

	Public Overrides Sub Serialise(ByVal node As XmlWrapper)
		MyBase.Serialise(node)

		' Components are rebuilt after reading only; writing leaves them untouched.
		If node.Type = XmlWrapper.WRType.Read Then
			InitComponents()
		End If
	End Sub


End Class
