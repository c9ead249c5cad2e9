' Narrows the properties shown when a component object is expanded in a property grid to a fixed
' allowlist for each component type. GetProperties takes the full descriptor set from the
' ExpandableObjectConverter base and walks it once. It keeps a descriptor only when its
' DisplayName equals one of the resource strings listed for the object's ComponentType and any
' state test on the object passes. Many entries are also hidden when LaunchClient is UKBRStudio.
' Matching is by display text read through the rm field, so a property whose display name differs
' from its resource string never appears.
Imports System.ComponentModel
Imports System.Linq.Expressions

''' <summary>
''' Grids reach GetProperties through the usual TypeConverter mechanism. The converter keeps no
''' per-object state beyond the resource manager, so one instance can serve every component.
''' </summary>
Public Class ComponentConverter
    Inherits ExpandableObjectConverter

    ''' <summary>
    ''' Resource manager for the application's resources. Each rm.GetString call below looks up a
    ''' key for the current UI culture, and the returned text is what each descriptor's DisplayName
    ''' is compared with.
    ''' </summary>
    Private rm As Resources.ResourceManager = My.Resources.ResourceManager

    ''' <summary>
    ''' The grid calls this with the object being expanded as value. The result holds only the kept
    ''' descriptors, in the order the base collection listed them, because the loop appends in that
    ''' order. An object whose ComponentType has no Case below gets an empty collection, so it
    ''' expands to nothing.
    ''' </summary>
    Public Overrides Function GetProperties(ByVal context As ITypeDescriptorContext, ByVal value As Object, ByVal attributes As Attribute()) As PropertyDescriptorCollection
        ' Every component is read through compBase for its ComponentType, whatever its concrete
        ' type. A value that is not a compBase makes CType throw InvalidCastException.
        Dim chiller As compBase = CType(value, compBase)
        ' The base converter returns the descriptors for value after filtering by the attributes
        ' passed in. Anything excluded by those attributes can never be added back by the
        ' allowlist below.
        Dim properties As PropertyDescriptorCollection = MyBase.GetProperties(context, value, attributes)
        ' Capacity is the base count because the filter can only drop descriptors, never add them.
        Dim filteredProperties As List(Of PropertyDescriptor) = New List(Of PropertyDescriptor)(properties.Count)

        ' Each descriptor is tested on its own. The type dispatch and any cast to a concrete
        ' component class, such as cCoil or exch, are repeated for every descriptor.
        For Each p As PropertyDescriptor In properties

            ' A descriptor is dropped when its component type has no Case here. It is also dropped
            ' when its DisplayName matches none of the labels in that type's inner Select Case,
            ' since a Select Case without Case Else does nothing for an unmatched value.
            Select Case chiller.ComponentType

                'Absorber chiller grid, either performance curve (Electric) or Chiller Cod (Gas)
                Case tpdxEnums.ComponentType.AbsChiller
                    Select Case p.DisplayName
                        Case rm.GetString("LBL_Duty")
                            ' Duty is kept for every client except UKBRStudio. Most branches below
                            ' guard Duty with the same test, while the efficiency profile and size
                            ' fraction here stay visible for all clients.
                            If LaunchClient <> LaunchClientType.UKBRStudio Then
                                filteredProperties.Add(p)
                            End If
                        Case rm.GetString("LBL_EfficiencyProfile")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_SizeFraction")
                            filteredProperties.Add(p)
                    End Select

                Case tpdxEnums.ComponentType.Boiler
                    ' The boiler profile is shown for every client, so under UKBRStudio it is the
                    ' only boiler entry left.
                    Select Case p.DisplayName
                        Case rm.GetString("LBL_BoilerProfile")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_Duty")
                            If LaunchClient <> LaunchClientType.UKBRStudio Then
                                filteredProperties.Add(p)
                            End If
                    End Select

                'Chiller grid, either performance curve (Electric) or Chiller Cod (Gas)
                Case tpdxEnums.ComponentType.Chiller
                    ' A chiller keeps only Duty and its profile, so under UKBRStudio only the
                    ' profile remains.
                    Select Case p.DisplayName
                        Case rm.GetString("LBL_Duty")
                            If LaunchClient <> LaunchClientType.UKBRStudio Then
                                filteredProperties.Add(p)
                            End If
                        Case rm.GetString("LBL_ChillerProfile")
                            filteredProperties.Add(p)
                    End Select

                'CHP
                Case tpdxEnums.ComponentType.CHP
                    ' Of the five CHP entries only Duty depends on the client. Under UKBRStudio
                    ' the grid still shows the efficiency profile, heat to power ratio, sizing
                    ' basis and size fraction.
                    Select Case p.DisplayName
                        Case rm.GetString("LBL_Duty")
                            If LaunchClient <> LaunchClientType.UKBRStudio Then
                                filteredProperties.Add(p)
                            End If
                        Case rm.GetString("LBL_EfficiencyProfile")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_HeatPowerRatio")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_SizeCHPBasedUpon")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_SizeFraction")
                            filteredProperties.Add(p)
                    End Select

                'Cooling Coil
                Case tpdxEnums.ComponentType.CoolCoil

                    ' The object is cast to the concrete coil type to read its state. An object
                    ' with this ComponentType that is not a compCoolCoil throws here.
                    Dim cCoil As compCoolCoil = CType(value, compCoolCoil)
                    Select Case p.DisplayName
                        Case rm.GetString("LBL_SizeFraction")
                            ' Size fraction is shown only when Duty holds the Sized label from the
                            ' resources, compared as text. For example, Duty equal to that label
                            ' with LaunchClient not UKBRStudio shows it, and any other Duty value
                            ' hides it.
                            If cCoil.Duty = rm.GetString("LBL_Sized") _
                              And LaunchClient <> LaunchClientType.UKBRStudio Then
                                filteredProperties.Add(p)
                            End If
                        ' Delta T appears only for coils with a setpoint, and the dehumidification
                        ' dewpoint only when HasDehumDewpoint is set. Bypass factor is the one
                        ' cooling coil entry still shown for UKBRStudio.
                        Case rm.GetString("LBL_DeltaT")
                            If cCoil.HasSetpoint And LaunchClient <> LaunchClientType.UKBRStudio Then
                                filteredProperties.Add(p)
                            End If
                        Case rm.GetString("LBL_Duty")
                            If LaunchClient <> LaunchClientType.UKBRStudio Then
                                filteredProperties.Add(p)
                            End If
                        Case rm.GetString("LBL_BypassFactor")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_DehumDewpoint")
                            If cCoil.HasDehumDewpoint And LaunchClient <> LaunchClientType.UKBRStudio Then
                                filteredProperties.Add(p)
                            End If
                    End Select

                ' Dampers no longer have editable properties
                Case tpdxEnums.ComponentType.Damper
                    ' Exit For ends the loop on the first descriptor, so the function returns an
                    ' empty collection. Other clients get no inner Select either, so a damper ends
                    ' up with no properties for every client.
                    If LaunchClient = LaunchClientType.UKBRStudio Then
                        Exit For
                    End If

                Case tpdxEnums.ComponentType.Exchanger
                    Dim exch As compExchanger = CType(value, compExchanger)
                    Select Case p.DisplayName
                        Case rm.GetString("LBL_SensibleEfficiency")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_Setpoint")
                            ' Setpoint needs both a client other than UKBRStudio and IsSetpoint on
                            ' the exchanger. Sensible efficiency is the only exchanger entry shown
                            ' in every case.
                            If LaunchClient <> LaunchClientType.UKBRStudio And exch.IsSetpoint Then
                                filteredProperties.Add(p)
                            End If
                        Case rm.GetString("LBL_LatentEfficiency")
                            If LaunchClient <> LaunchClientType.UKBRStudio Then
                                filteredProperties.Add(p)
                            End If
                    End Select

                Case tpdxEnums.ComponentType.Fan
                    ' This is a plain assignment from Object rather than a CType, relying on
                    ' implicit narrowing, so a value that is not a compFan fails here at run time.
                    ' FanType is read once and reused by the sizing tests below.
                    Dim fan As compFan = value
                    Dim ft As tpdxEnums.FanType = fan.FanType
                    Select Case p.DisplayName
                        Case rm.GetString("LBL_FlowRateUnits")
                            ' Three exits hide the flow rate units before FanType is examined.
                            ' They catch an extract fan (named with the ExtractFan label) whose
                            ' parent is not a sysExtractOnlyMember, a fan with ShowFlow False
                            ' under UKBRStudio, and a fan whose parent reports IsAshrae. Exit
                            ' Select leaves only the Select Case on DisplayName, so the loop moves
                            ' on without adding the descriptor.
                            If fan.Name = rm.GetString("LBL_ExtractFan") _
                            AndAlso Not TypeOf fan.ParentObject Is sysExtractOnlyMember Then
                                Exit Select
                            ElseIf fan.ShowFlow = False _
                            And LaunchClient = LaunchClientType.UKBRStudio Then
                                Exit Select
                            ElseIf fan.ParentObject.IsAshrae Then
                                Exit Select
                            Else
                                ' LitrePerSecForced and Sized fans fall into an empty branch, so
                                ' their units are hidden. LitrePerSec, LitrePerSecPerMetreSq and
                                ' AirChangesPerHour show them.
                                Select Case ft
                                    Case FanType.LitrePerSecForced, FanType.Sized
                                    Case FanType.LitrePerSec, FanType.LitrePerSecPerMetreSq, FanType.AirChangesPerHour
                                        filteredProperties.Add(p)
                                    Case Else
                                        ' Continue For jumps straight to the next descriptor.
                                        ' Nothing follows this Select in the loop, so the effect
                                        ' is the same as the empty branch above.
                                        Continue For
                                End Select
                            End If
                        ' Design flow rate uses the same three exclusions as the units but has no
                        ' FanType test. For example, a Sized fan that is not the extract fan case,
                        ' with a non-ASHRAE parent and a client other than UKBRStudio, shows its
                        ' design flow rate but not its units.
                        Case rm.GetString("LBL_DesignFlowRate")
                            If fan.Name = rm.GetString("LBL_ExtractFan") _
                            AndAlso Not TypeOf fan.ParentObject Is sysExtractOnlyMember Then
                                Exit Select
                            ElseIf fan.ShowFlow = False _
                            And LaunchClient = LaunchClientType.UKBRStudio Then
                                Exit Select
                            ElseIf fan.ParentObject.IsAshrae Then
                                Exit Select
                            Else
                                filteredProperties.Add(p)
                            End If
                        Case rm.GetString("LBL_SFP")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_HeatGainFactor")
                            If LaunchClient <> LaunchClientType.UKBRStudio Then
                                filteredProperties.Add(p)
                            End If
                        Case rm.GetString("LBL_DeltaT")
                            ' Delta T needs a Sized fan outside UKBRStudio, then either ShowFlow
                            ' or non-static sizing, and finally a TerminalFanSizeType of DeltaT.
                            ' Traced: Sized, IsStaticSizing True and ShowFlow False give False Or
                            ' False, so it stays hidden. Setting ShowFlow True with DeltaT sizing
                            ' shows it.
                            If ft = FanType.Sized And LaunchClient <> LaunchClientType.UKBRStudio Then
                                If (fan.ShowFlow = True Or (Not fan.IsStaticSizing)) AndAlso fan.TerminalFanSizeType = FanSizeMethod.DeltaT Then
                                    filteredProperties.Add(p)
                                End If
                            End If
                        Case rm.GetString("LBL_SizeMethod")
                            ' Size method and size fraction share one rule: a Sized fan, sizing
                            ' that is not static, and a client other than UKBRStudio. Unlike delta
                            ' T, ShowFlow does not bring them back when sizing is static.
                            If ft = FanType.Sized And Not fan.IsStaticSizing And LaunchClient <> LaunchClientType.UKBRStudio Then
                                filteredProperties.Add(p)
                            End If
                        Case rm.GetString("LBL_SizeFraction")
                            If ft = FanType.Sized And Not fan.IsStaticSizing And LaunchClient <> LaunchClientType.UKBRStudio Then
                                filteredProperties.Add(p)
                            End If
                        Case Else
                            ' Members not in the list above are not added
                    End Select

                Case tpdxEnums.ComponentType.HeatCoil
                    ' This is an exact runtime type test. An object whose type derives from
                    ' compPreHeat fails it and takes the heating coil branch, where it is cast to
                    ' compHeatCoil.
                    If chiller.GetType Is GetType(compPreHeat) Then
                        Dim preHeat As compPreHeat = CType(value, compPreHeat)
                        ' Under UKBRStudio a preheat coil shows nothing. Otherwise Enabled is
                        ' always listed and Setpoint and Duty depend on it, so with Enabled False
                        ' only the Enabled entry remains.
                        If LaunchClient <> LaunchClientType.UKBRStudio Then
                            Select Case p.DisplayName
                                Case rm.GetString("LBL_Enabled")
                                    filteredProperties.Add(p)
                                Case rm.GetString("LBL_Setpoint")
                                    If preHeat.Enabled = True Then filteredProperties.Add(p)
                                Case rm.GetString("LBL_Duty")
                                    If preHeat.Enabled = True Then filteredProperties.Add(p)
                            End Select
                        End If
                    Else
                        ' The heating coil follows the cooling coil for size fraction and delta T
                        ' and adds Setpoint, shown when HasTargetTemp is set. Every entry here
                        ' also needs a client other than UKBRStudio, so that client sees none of
                        ' them.
                        Dim htCoil As compHeatCoil = CType(value, compHeatCoil)
                        Select Case p.DisplayName
                            Case rm.GetString("LBL_SizeFraction")
                                If htCoil.Duty = rm.GetString("LBL_Sized") _
                                  And LaunchClient <> LaunchClientType.UKBRStudio Then
                                    filteredProperties.Add(p)
                                End If
                            Case rm.GetString("LBL_DeltaT")
                                If htCoil.HasSetpoint And LaunchClient <> LaunchClientType.UKBRStudio Then
                                    filteredProperties.Add(p)
                                End If
                            Case rm.GetString("LBL_Duty")
                                If LaunchClient <> LaunchClientType.UKBRStudio Then
                                    filteredProperties.Add(p)
                                End If
                            Case rm.GetString("LBL_Setpoint")
                                If htCoil.HasTargetTemp And LaunchClient <> LaunchClientType.UKBRStudio Then
                                    filteredProperties.Add(p)
                                End If
                        End Select
                    End If

                Case tpdxEnums.ComponentType.Optimiser
                    ' Flow rate units are hidden when the optimiser's FlowType is Sized, a value
                    ' from the fan FanType enumeration. Behaviour is shown for all clients, and
                    ' the high limit shutoff depends only on the parent's IsAshrae flag, not on
                    ' LaunchClient.
                    Dim opt As compOptimiser = CType(value, compOptimiser)
                    Select Case p.DisplayName
                        Case rm.GetString("LBL_FlowRateUnits")
                            If LaunchClient <> LaunchClientType.UKBRStudio Then
                                If opt.FlowType <> tpdxEnums.FanType.Sized Then
                                    filteredProperties.Add(p)
                                End If
                            End If
                        Case rm.GetString("LBL_MinimumFreshAir")
                            If LaunchClient <> LaunchClientType.UKBRStudio Then
                                filteredProperties.Add(p)
                            End If
                        Case rm.GetString("LBL_Behaviour")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_HighLimitShutoff")
                            If opt.ParentObject.IsAshrae Then
                                filteredProperties.Add(p)
                            End If
                    End Select

                ' Connector no longer carries editable properties
                Case tpdxEnums.ComponentType.PlantExchanger
                    ' As with dampers the result is empty for every client: UKBRStudio exits at
                    ' once, and other clients have no inner Select to match.
                    If LaunchClient = LaunchClientType.UKBRStudio Then
                        Exit For
                    End If

                Case tpdxEnums.ComponentType.Pump
                    ' Under UKBRStudio this Exit For returns an empty collection; other clients
                    ' see only efficiency.
                    If LaunchClient = LaunchClientType.UKBRStudio Then
                        Exit For
                    End If
                    Select Case p.DisplayName
                        Case rm.GetString("LBL_Efficiency")
                            filteredProperties.Add(p)
                        Case Else
                            ' Ignore other members not in list
                    End Select

                Case tpdxEnums.ComponentType.Radiator, tpdxEnums.ComponentType.DirectElectric
                    ' Radiator and direct electric share compZoneHeating. Type is always shown,
                    ' while Duty and the size fraction (only when Duty holds the Sized label) need
                    ' a client other than UKBRStudio.
                    Dim heatGen As compZoneHeating = CType(value, compZoneHeating)
                    Select Case p.DisplayName
                        Case rm.GetString("LBL_Duty")
                            If LaunchClient <> LaunchClientType.UKBRStudio Then
                                filteredProperties.Add(p)
                            End If
                        Case rm.GetString("LBL_Type")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_SizeFraction")
                            If heatGen.Duty = rm.GetString("LBL_Sized") _
                              And LaunchClient <> LaunchClientType.UKBRStudio Then
                                filteredProperties.Add(p)
                            End If
                        Case Else
                            ' Ignore other members not in list
                    End Select

                Case tpdxEnums.ComponentType.ChilledBeam
                    ' A chilled beam follows the zone heating pattern and adds induction ratio and
                    ' bypass factor, both shown for every client.
                    Dim heatGen As compChilledBeam = CType(value, compChilledBeam)
                    Select Case p.DisplayName
                        Case rm.GetString("LBL_Type")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_InductionRatio")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_SizeFraction")
                            If heatGen.Duty = rm.GetString("LBL_Sized") _
                              And LaunchClient <> LaunchClientType.UKBRStudio Then
                                filteredProperties.Add(p)
                            End If
                        Case rm.GetString("LBL_Duty")
                            If LaunchClient <> LaunchClientType.UKBRStudio Then
                                filteredProperties.Add(p)
                            End If
                        Case rm.GetString("LBL_BypassFactor")
                            filteredProperties.Add(p)
                        Case Else
                            ' Ignore other members not in list
                    End Select

                Case tpdxEnums.ComponentType.Tank
                    ' The tank keeps four fixed entries with no state or client test, so its grid
                    ' is the same in every case.
                    Select Case p.DisplayName
                        Case rm.GetString("LBL_InsulationConductivity")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_InsulationThickness")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_Volume")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_Height")
                            filteredProperties.Add(p)
                    End Select


                Case tpdxEnums.ComponentType.ASHP
                    ' The heat pump shows type, duties, powers, fan load and standby power in
                    ' every case. The ratio and size fraction entries appear only when Sized is
                    ' True, and LaunchClient plays no part.
                    Dim heatGen As compAirSourceHeatPump = CType(value, compAirSourceHeatPump)
                    Select Case p.DisplayName
                        Case rm.GetString("LBL_Type")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_HeatingDuty")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_CoolingDuty")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_HeatingPower")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_CoolingPower")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_FanLoad")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_StandbyPower")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_HeatingCoolingDutyRatio")
                            If heatGen.Sized Then
                                filteredProperties.Add(p)
                            End If
                        Case rm.GetString("LBL_CoolingEnergyInputRatio")
                            If heatGen.Sized Then
                                filteredProperties.Add(p)
                            End If
                        Case rm.GetString("LBL_HeatingEnergyInputRatio")
                            If heatGen.Sized Then
                                filteredProperties.Add(p)
                            End If
                        Case rm.GetString("LBL_DutyFanLoadRatio")
                            If heatGen.Sized Then
                                filteredProperties.Add(p)
                            End If
                        Case rm.GetString("LBL_CoolingSizeFraction")
                            If heatGen.Sized Then
                                filteredProperties.Add(p)
                            End If
                        Case rm.GetString("LBL_HeatingSizeFraction")
                            If heatGen.Sized Then
                                filteredProperties.Add(p)
                            End If

                    End Select


                Case tpdxEnums.ComponentType.WSHP
                    ' The water source heat pump uses the same Sized rule as the air source one
                    ' but lists neither fan load nor the duty to fan load ratio.
                    Dim heatGen As compWaterSourceHeatPump = CType(value, compWaterSourceHeatPump)
                    Select Case p.DisplayName
                        Case rm.GetString("LBL_Type")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_HeatingDuty")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_CoolingDuty")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_HeatingPower")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_CoolingPower")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_StandbyPower")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_HeatingCoolingDutyRatio")
                            If heatGen.Sized Then
                                filteredProperties.Add(p)
                            End If
                        Case rm.GetString("LBL_CoolingEnergyInputRatio")
                            If heatGen.Sized Then
                                filteredProperties.Add(p)
                            End If
                        Case rm.GetString("LBL_HeatingEnergyInputRatio")
                            If heatGen.Sized Then
                                filteredProperties.Add(p)
                            End If
                        Case rm.GetString("LBL_CoolingSizeFraction")
                            If heatGen.Sized Then
                                filteredProperties.Add(p)
                            End If
                        Case rm.GetString("LBL_HeatingSizeFraction")
                            If heatGen.Sized Then
                                filteredProperties.Add(p)
                            End If
                    End Select

                Case tpdxEnums.ComponentType.VerticalBorehole
                    ' The borehole entries are a fixed list with no conditions, shown for every
                    ' client.
                    Select Case p.DisplayName
                        Case rm.GetString("LBL_NumberOfBoreholes")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_BoreholeLength")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_BoreholeDiameter")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_GroundThermalConductivity")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_GroundHeatCapacity")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_GroundDensity")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_GFunctionReferenceRatio")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_PipeInsideDiameter")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_PipeOutsideDiameter")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_PipeThermalConductivity")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_GroutThermalConductivity")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_AverageGroundTemperature")
                            filteredProperties.Add(p)
                    End Select

                Case tpdxEnums.ComponentType.CoolingTower
                    ' AirWaterFlowRatio is compared exactly with -2000.0 to pick one of two sets
                    ' that never appear together. When it is equal, the fan mode two air flow rate
                    ' and maximum air flow rate are shown; any other value shows the fan mode two
                    ' ratio instead. Because the Double comparison is exact, only that precise
                    ' value selects the first set.
                    Dim heatGen As compCoolingTower = CType(value, compCoolingTower)
                    Select Case p.DisplayName
                        Case rm.GetString("LBL_AirFlowWaterFlowRatio")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_CoolingSetpoint")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_DesignExternalWetBulb")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_DesignRange")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_DesignWaterFlowRate")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_DesignWaterTempIntoTower")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_FanModeTwoAirFlowRate")
                            If heatGen.AirWaterFlowRatio = -2000.0R Then
                                filteredProperties.Add(p)
                            End If
                        Case rm.GetString("LBL_FanModeTwoRatio")
                            If heatGen.AirWaterFlowRatio <> -2000.0R Then
                                filteredProperties.Add(p)
                            End If
                        Case rm.GetString("LBL_MaxAirFlowRate")
                            If heatGen.AirWaterFlowRatio = -2000.0R Then
                                filteredProperties.Add(p)
                            End If
                        Case rm.GetString("LBL_MinimumApproach")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_SFP")
                            filteredProperties.Add(p)
                    End Select

                Case tpdxEnums.ComponentType.Slinky
                    ' The slinky is a fixed list like the borehole. It adds solar reflectance and
                    ' loop and trench sizes, and drops the borehole, grout, G function and ground
                    ' temperature entries.
                    Select Case p.DisplayName
                        Case rm.GetString("LBL_GroundThermalConductivity")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_GroundHeatCapacity")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_GroundDensity")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_GroundSolarReflectance")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_PipeInsideDiameter")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_PipeOutsideDiameter")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_PipeThermalConductivity")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_LoopPitch")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_LoopWidth")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_TrenchLength")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_TrenchDepth")
                            filteredProperties.Add(p)
                    End Select

                Case tpdxEnums.ComponentType.DryCooler
                    Dim heatGen As compDryCooler = CType(value, compDryCooler)
                    Select Case p.DisplayName
                        Case rm.GetString("LBL_Setpoint")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_MaxAirFlowRate")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_MaxAirFlowRateSizeFraction")
                            ' The size fraction for maximum air flow appears only when
                            ' MaxFlowRateConv holds the Sized label. All other dry cooler entries
                            ' are shown in every case.
                            If heatGen.MaxFlowRateConv = rm.GetString("LBL_Sized") Then
                                filteredProperties.Add(p)
                            End If
                        Case rm.GetString("LBL_Efficiency")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_SFP")
                            filteredProperties.Add(p)
                    End Select

                Case tpdxEnums.ComponentType.WSChiller

                    ' The water source chiller repeats the chiller rule and adds motor efficiency,
                    ' which stays visible under UKBRStudio.
                    Select Case p.DisplayName
                        Case rm.GetString("LBL_Duty")
                            If LaunchClient <> LaunchClientType.UKBRStudio Then
                                filteredProperties.Add(p)
                            End If
                        Case rm.GetString("LBL_ChillerProfile")
                            filteredProperties.Add(p)
                        Case rm.GetString("LBL_MotorEfficiency")
                            filteredProperties.Add(p)
                    End Select

            End Select

        Next

        ' The True argument makes the returned collection read-only, so callers cannot add or
        ' remove descriptors. The kept entries are the same descriptor instances the base
        ' returned.
        Return New PropertyDescriptorCollection(filteredProperties.ToArray, True)

    End Function

End Class
