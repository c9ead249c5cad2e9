' Supplies a property-grid drop-down of three fan flow-rate choices, and a zone terminal-unit
' component that writes itself into the TPD model as either a fan coil unit or a DX coil unit.
' Export first obtains the target unit, either by adding it to a system zone or by casting the
' object passed in. It then writes fan flow sizing, fan power and part-load settings, then heating
' and cooling duties, and last the zone position. Each fan, heat or cool part that is present has
' its GUID and TPDObject pointed at that single unit, so the parts share one TPD object. Serialise
' writes the same five fields the constructors set.
Imports System.Drawing.Design
Imports System.Windows.Forms.Design
Imports System.ComponentModel
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

''' <summary>
''' Drop-down editor for a fan type property. RetrieveDataList builds the choices, and
''' GetDataObjectSelected hands back whichever of them the list box has selected.
''' </summary>
<ComVisible(False)> Public Class FanTypeCombo
    Inherits GridComboBox
    ''' <summary>
    ''' Returns the selected FanTypeItem itself rather than its underlying FanType value; with no
    ''' selection, ListBox.SelectedItem yields Nothing.
    ''' </summary>
    Protected Overrides Function GetDataObjectSelected(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Object
        Return ListBox.SelectedItem
    End Function

    ''' <summary>
    ''' Reaches the owning PropertyGrid through reflection, reading a public property named Parent
    ''' from the editor service's runtime type. If that type exposes no such property, GetProperty
    ''' returns Nothing and the GetValue call throws, so this depends on the host's service class.
    ''' </summary>
    Protected Overrides Sub RetrieveDataList(ByVal context As System.ComponentModel.ITypeDescriptorContext)
        ' Held as Object, so GetType below reports the concrete service class rather than the
        ' interface.
        Dim wfes As Object = _
            CType(context.GetService(GetType(System.Windows.Forms.Design.IWindowsFormsEditorService)), System.Windows.Forms.Design.IWindowsFormsEditorService)
        Dim pg = CType(wfes.GetType().GetProperty("Parent").GetValue(wfes, Nothing), System.Windows.Forms.PropertyGrid)
        ' Three entries are added in this order, each given the same grid reference, and the
        ' finished list is assigned to DataList.
        Dim items As New List(Of FanTypeItem)
        items.Add(New FanTypeItem(tpdxEnums.FanType.LitrePerSec, pg))
        items.Add(New FanTypeItem(tpdxEnums.FanType.LitrePerSecPerMetreSq, pg))
        items.Add(New FanTypeItem(tpdxEnums.FanType.AirChangesPerHour, pg))
        DataList = items
    End Sub

End Class

    ''' <summary>
    ''' One zone terminal unit made of an optional fan, heating coil and cooling coil, plus a zone
    ''' position and a flag that decides whether Export produces a DX coil unit or a fan coil unit.
    ''' </summary>
    Public Class compFanCoilUnit
        Inherits compBase
        ''' <summary>
        ''' Any of the three parts may be Nothing; Export then writes zero flow or zero duty for the
        ''' missing part instead of skipping it.
        ''' </summary>
        Private fanField As compFan = Nothing
        Private heatField As compHeatCoil = Nothing
        Private coolField As compCoolCoil = Nothing
        Private posField As tpdxEnums.ZoneCompPositionType = tpdxEnums.ZoneCompPositionType.InZone
        ''' <summary>
        ''' Chooses between the DXCoilUnit and FanCoilUnit paths at each stage of Export, and also
        ''' decides which TPD type obj must be when not adding.
        ''' </summary>
        Private isDXField As Boolean = False

        ''' <summary>
        ''' Supplies the part-load table name and the LBL_Sized label that coil Duty strings are
        ''' compared against, so that match follows the resource text for the current culture.
        ''' </summary>
        Private rm As System.Resources.ResourceManager = My.Resources.Resources.ResourceManager

        ''' <summary>
        ''' Leaves every field at its declared default: no fan or coils, InZone position, and the
        ''' fan coil (non-DX) path.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Same as the six-argument form with isDX fixed to False, so the unit exports as a fan
        ''' coil unit.
        ''' </summary>
        Public Sub New(ByVal sys As HVACBase, ByVal fan As compFan, ByVal heat As compHeatCoil, ByVal cool As compCoolCoil, ByVal pos As tpdxEnums.ZoneCompPositionType)
            ParentObject = sys
            fanField = fan
            heatField = heat
            coolField = cool
            posField = pos
            isDXField = False
        End Sub

        Public Sub New(ByVal sys As HVACBase, ByVal fan As compFan, ByVal heat As compHeatCoil, ByVal cool As compCoolCoil, ByVal pos As tpdxEnums.ZoneCompPositionType, ByVal isDX As Boolean)
            ParentObject = sys
            fanField = fan
            heatField = heat
            coolField = cool
            posField = pos
            isDXField = isDX
        End Sub

        ''' <summary>
        ''' When bAdd is True, obj must be a TPD.SystemZone and a new unit is added to it. Otherwise
        ''' obj must already be the unit type that isDXField selects. Only one of fcu and dxcu is
        ''' ever assigned, and that one is returned.
        ''' </summary>
        Public Overrides Function Export(ByVal obj As Object, ByVal bAdd As Boolean) As Object
            Dim fcu As TPD.FanCoilUnit = Nothing
            Dim dxcu As TPD.DXCoilUnit = Nothing
            If bAdd Then
                Dim tpdSysZone As TPD.SystemZone = CType(obj, TPD.SystemZone)
                If isDXField Then
                    dxcu = tpdSysZone.AddDXCoilUnit()
                Else
                    fcu = tpdSysZone.AddFanCoilUnit()
                End If
            Else
                If isDXField Then
                    dxcu = CType(obj, TPD.DXCoilUnit)
                Else
                    fcu = CType(obj, TPD.FanCoilUnit)
                End If
            End If

            ' The fan settings decide the unit's airflow. The branches are tested in order, so an
            ' ASHRAE parent takes precedence over whatever FanType the fan holds.
            If fanField IsNot Nothing Then
                ' And, unlike AndAlso, evaluates both operands, so ParentObject must be set even
                ' when the launch client is UKBRStudio. This branch sizes the design flow by
                ' supply air temperature at fraction 0.5 and the minimum flow the same way at 0.3,
                ' each followed by AddDesignCondition(Nothing).
                If (tpdxGlobals.LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio) And ParentObject.IsAshrae Then
                    fcu.DesignFlowType = TPD.tpdFlowRateType.fctOAMinFresh
                    CType(fcu.DesignFlowRate, TPD.ISizedFlowVariable).Type = TPD.tpdSizedVariable.stSized
                    CType(fcu.DesignFlowRate, TPD.ISizedFlowVariable).Method = TPD.tpdSizeFlowMethod.szSupplyAirTemp
                    CType(fcu.DesignFlowRate, TPD.ISizedFlowVariable).SizeFraction = 0.5
                    CType(fcu.DesignFlowRate, TPD.ISizedFlowVariable).AddDesignCondition(Nothing)

                    fcu.MinimumFlowType = TPD.tpdFlowRateType.fctOAMinFresh
                    CType(fcu.MinimumFlowRate, TPD.ISizedFlowVariable).Type = TPD.tpdSizedVariable.stSized
                    CType(fcu.MinimumFlowRate, TPD.ISizedFlowVariable).Method = TPD.tpdSizeFlowMethod.szSupplyAirTemp
                    CType(fcu.MinimumFlowRate, TPD.ISizedFlowVariable).SizeFraction = 0.3
                    CType(fcu.MinimumFlowRate, TPD.ISizedFlowVariable).AddDesignCondition(Nothing)
                ElseIf (tpdxGlobals.LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio) And fanField.FanType = tpdxEnums.FanType.Sized Then
                    If isDXField Then
                        dxcu.DesignFlowType = TPD.tpdFlowRateType.fctOAMinFresh
                        Select Case fanField.TerminalFanSizeType
                            Case tpdxEnums.FanSizeMethod.MinFreshAir
                                dxcu.DesignFlowRate.Method = TPD.tpdSizeFlowMethod.szFreshAirPerPerson
                            Case tpdxEnums.FanSizeMethod.DeltaT
                                dxcu.DesignFlowRate.Method = TPD.tpdSizeFlowMethod.szSupplyAirTemp
                                dxcu.DesignFlowRate.SizeValue1 = fanField.SizingDeltaT
                                dxcu.DesignFlowRate.SizeValue2 = fanField.SizingDeltaT
                        End Select
                    Else
                        fcu.DesignFlowType = TPD.tpdFlowRateType.fctOAMinFresh
                        Select Case fanField.TerminalFanSizeType
                            Case tpdxEnums.FanSizeMethod.MinFreshAir
                                fcu.DesignFlowRate.Method = TPD.tpdSizeFlowMethod.szFreshAirPerPerson
                            Case tpdxEnums.FanSizeMethod.DeltaT
                                fcu.DesignFlowRate.Method = TPD.tpdSizeFlowMethod.szSupplyAirTemp
                                fcu.DesignFlowRate.SizeValue1 = fanField.SizingDeltaT
                                fcu.DesignFlowRate.SizeValue2 = fanField.SizingDeltaT
                        End Select
                    End If
                ElseIf (tpdxGlobals.LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio) And fanField.FanType = tpdxEnums.FanType.AirChangesPerHour Then
                    If isDXField Then
                        dxcu.DesignFlowType = TPD.tpdFlowRateType.fctOAMinFresh
                        CType(dxcu.DesignFlowRate, TPD.ISizedFlowVariable).Type = TPD.tpdSizedVariable.stSized
                        CType(dxcu.DesignFlowRate, TPD.ISizedFlowVariable).Method = TPD.tpdSizeFlowMethod.szAirChangesPerRoom
                        CType(dxcu.DesignFlowRate, TPD.ISizedFlowVariable).SizeValue1 = fanField.FlowRateACH
                    Else
                        fcu.DesignFlowType = TPD.tpdFlowRateType.fctOAMinFresh
                        CType(fcu.DesignFlowRate, TPD.ISizedFlowVariable).Type = TPD.tpdSizedVariable.stSized
                        CType(fcu.DesignFlowRate, TPD.ISizedFlowVariable).Method = TPD.tpdSizeFlowMethod.szAirChangesPerRoom
                        CType(fcu.DesignFlowRate, TPD.ISizedFlowVariable).SizeValue1 = fanField.FlowRateACH
                    End If
                ElseIf (tpdxGlobals.LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio) And fanField.FanType = tpdxEnums.FanType.LitrePerSecPerMetreSq Then
                    If isDXField Then
                        dxcu.DesignFlowType = TPD.tpdFlowRateType.fctOAMinFresh
                        CType(dxcu.DesignFlowRate, TPD.ISizedFlowVariable).Type = TPD.tpdSizedVariable.stSized
                        CType(dxcu.DesignFlowRate, TPD.ISizedFlowVariable).Method = TPD.tpdSizeFlowMethod.szFreshAirPerFloorArea
                        CType(dxcu.DesignFlowRate, TPD.ISizedFlowVariable).SizeValue1 = fanField.FlowRatePerMetreSq
                    Else
                        fcu.DesignFlowType = TPD.tpdFlowRateType.fctOAMinFresh
                        CType(fcu.DesignFlowRate, TPD.ISizedFlowVariable).Type = TPD.tpdSizedVariable.stSized
                        CType(fcu.DesignFlowRate, TPD.ISizedFlowVariable).Method = TPD.tpdSizeFlowMethod.szFreshAirPerFloorArea
                        CType(fcu.DesignFlowRate, TPD.ISizedFlowVariable).SizeValue1 = fanField.FlowRatePerMetreSq
                    End If
                Else
                    If isDXField Then
                        dxcu.DesignFlowType = TPD.tpdFlowRateType.fctOAMinNonResDemand
                        CType(dxcu.DesignFlowRate, TPD.ISizedFlowVariable).Value = fanField.FlowRate
                    Else
                        fcu.DesignFlowType = TPD.tpdFlowRateType.fctOAMinNonResDemand
                        CType(fcu.DesignFlowRate, TPD.ISizedFlowVariable).Value = fanField.FlowRate
                    End If

                End If

                ' Fan power settings follow the flow choice and are the same for both unit types.
                ' The two branches differ only in the interface they cast to.
                If isDXField Then
                    dxcu.ControlMethod = TPD.tpdFancoilControlMethod.fcOnOffFanCycleCoilOff

                    CType(dxcu.OverallEfficiency, TPD.IProfileData).Value = fanField.Efficiency
                    If fanField.ElecGroup IsNot Nothing Then
                        dxcu.SetElectricalGroup1(fanField.ElecGroup.TPDObject)
                    End If
                    ' A zero SFP replaces the fan's own figures with a pressure of 1000 and a heat
                    ' gain factor of 0. Otherwise the fan's Pressure and HeatGainFactor are
                    ' copied; SFP itself is never written to the unit.
                    If fanField.SFP = 0 Then
                        CType(dxcu, TPD.IDXCoilUnit).Pressure = 1000
                        CType(dxcu, TPD.IDXCoilUnit).HeatGainFactor = 0
                    Else
                        CType(dxcu, TPD.IDXCoilUnit).Pressure = fanField.Pressure
                        CType(dxcu, TPD.IDXCoilUnit).HeatGainFactor = fanField.HeatGainFactor
                    End If
                    ' The part-load base value is 0, and existing modifiers are cleared before one
                    ' new table is added, so exporting again into an existing unit replaces the
                    ' curve rather than stacking a second one.
                    CType(dxcu.PartLoad, TPD.IProfileData).Value = 0
                    CType(dxcu.PartLoad, TPD.IProfileData).ClearModifiers()
                    Dim modPartLoad As TPD.ProfileDataModifierTable = CType(dxcu.PartLoad, TPD.IProfileData).AddModifierTable()
                    CType(modPartLoad, TPD.IProfileDataModifierTable).Name = rm.GetString("LBL_PartLoad")
                    CType(modPartLoad, TPD.IProfileDataModifierTable).SetVariable(1, TPD.tpdProfileDataVariableType.pdvFanCoilPartLoad)
                    CType(modPartLoad, TPD.IProfileDataModifierTable).Multiplier = TPD.tpdProfileDataModifierMultiplier.pdmByPercentFullLoad
                    ' Clearing the new table first leaves it with exactly the eleven points below.
                    ' These pair part load with percent of full load, so at 50 percent part load
                    ' the table gives 30, and at 100 it gives 100.
                    CType(modPartLoad, TPD.IProfileDataModifierTable).Clear()
                    CType(modPartLoad, TPD.IProfileDataModifierTable).AddPoint(0, 0)
                    CType(modPartLoad, TPD.IProfileDataModifierTable).AddPoint(10, 3)
                    CType(modPartLoad, TPD.IProfileDataModifierTable).AddPoint(20, 7)
                    CType(modPartLoad, TPD.IProfileDataModifierTable).AddPoint(30, 13)
                    CType(modPartLoad, TPD.IProfileDataModifierTable).AddPoint(40, 21)
                    CType(modPartLoad, TPD.IProfileDataModifierTable).AddPoint(50, 30)
                    CType(modPartLoad, TPD.IProfileDataModifierTable).AddPoint(60, 41)
                    CType(modPartLoad, TPD.IProfileDataModifierTable).AddPoint(70, 54)
                    CType(modPartLoad, TPD.IProfileDataModifierTable).AddPoint(80, 68)
                    CType(modPartLoad, TPD.IProfileDataModifierTable).AddPoint(90, 83)
                    CType(modPartLoad, TPD.IProfileDataModifierTable).AddPoint(100, 100)

                    ' The fan has no TPD object of its own; it records the unit's GUID and object,
                    ' as the coils do later.
                    fanField.GUID = CStr(dxcu.GUID)
                    fanField.TPDObject = dxcu
                Else
                    ' Mirrors the DX branch above against IFanCoilUnit; a change to either branch,
                    ' including the part-load points, needs the same change in the other.
                    fcu.ControlMethod = TPD.tpdFancoilControlMethod.fcOnOffFanCycleCoilOff

                    CType(fcu.OverallEfficiency, TPD.IProfileData).Value = fanField.Efficiency
                    If fanField.ElecGroup IsNot Nothing Then
                        fcu.SetElectricalGroup1(fanField.ElecGroup.TPDObject)
                    End If
                    If fanField.SFP = 0 Then
                        CType(fcu, TPD.IFanCoilUnit).Pressure = 1000
                        CType(fcu, TPD.IFanCoilUnit).HeatGainFactor = 0
                    Else
                        CType(fcu, TPD.IFanCoilUnit).Pressure = fanField.Pressure
                        CType(fcu, TPD.IFanCoilUnit).HeatGainFactor = fanField.HeatGainFactor
                    End If
                    CType(fcu.PartLoad, TPD.IProfileData).Value = 0
                    CType(fcu.PartLoad, TPD.IProfileData).ClearModifiers()
                    Dim modPartLoad As TPD.ProfileDataModifierTable = CType(fcu.PartLoad, TPD.IProfileData).AddModifierTable()
                    CType(modPartLoad, TPD.IProfileDataModifierTable).Name = rm.GetString("LBL_PartLoad")
                    CType(modPartLoad, TPD.IProfileDataModifierTable).SetVariable(1, TPD.tpdProfileDataVariableType.pdvFanCoilPartLoad)
                    CType(modPartLoad, TPD.IProfileDataModifierTable).Multiplier = TPD.tpdProfileDataModifierMultiplier.pdmByPercentFullLoad
                    CType(modPartLoad, TPD.IProfileDataModifierTable).Clear()
                    CType(modPartLoad, TPD.IProfileDataModifierTable).AddPoint(0, 0)
                    CType(modPartLoad, TPD.IProfileDataModifierTable).AddPoint(10, 3)
                    CType(modPartLoad, TPD.IProfileDataModifierTable).AddPoint(20, 7)
                    CType(modPartLoad, TPD.IProfileDataModifierTable).AddPoint(30, 13)
                    CType(modPartLoad, TPD.IProfileDataModifierTable).AddPoint(40, 21)
                    CType(modPartLoad, TPD.IProfileDataModifierTable).AddPoint(50, 30)
                    CType(modPartLoad, TPD.IProfileDataModifierTable).AddPoint(60, 41)
                    CType(modPartLoad, TPD.IProfileDataModifierTable).AddPoint(70, 54)
                    CType(modPartLoad, TPD.IProfileDataModifierTable).AddPoint(80, 68)
                    CType(modPartLoad, TPD.IProfileDataModifierTable).AddPoint(90, 83)
                    CType(modPartLoad, TPD.IProfileDataModifierTable).AddPoint(100, 100)

                    fanField.GUID = CStr(fcu.GUID)
                    fanField.TPDObject = fcu
                End If
            Else
                If isDXField Then
                    dxcu.DesignFlowType = TPD.tpdFlowRateType.fctOAMinNonResDemand
                    CType(dxcu.OverallEfficiency, TPD.IProfileData).Value = 1.0
                    CType(dxcu.DesignFlowRate, TPD.ISizedFlowVariable).Value = 0
                Else
                    fcu.DesignFlowType = TPD.tpdFlowRateType.fctOAMinNonResDemand
                    CType(fcu.OverallEfficiency, TPD.IProfileData).Value = 1.0
                    CType(fcu.DesignFlowRate, TPD.ISizedFlowVariable).Value = 0
                End If
            End If

            ' Coil duties. The DX path attaches only a refrigerant group taken from the heating
            ' coil; it sets no heating, cooling or second electrical group.
            If isDXField Then
                If heatField IsNot Nothing Then
                    If heatField.RefrigerantGroup IsNot Nothing Then
                        dxcu.SetRefrigerantGroup(heatField.RefrigerantGroup.TPDObject)
                    End If
                    ' Duty is a display string compared with the resource label. A match makes the
                    ' duty sized, with SizeFraction copied only outside UKBRStudio and a design
                    ' condition only when one is set. Any other text gives a fixed DutyValue.
                    If heatField.Duty = rm.GetString("LBL_Sized") Then
                        CType(dxcu.HeatingDuty, TPD.ISizedVariable).Type = TPD.tpdSizedVariable.stSized
                        If tpdxGlobals.LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then
                            CType(dxcu.HeatingDuty, TPD.ISizedVariable).SizeFraction = heatField.SizeFraction
                        End If
                        If heatField.DesignCondition IsNot Nothing Then
                            CType(dxcu.HeatingDuty, TPD.ISizedVariable).AddDesignCondition(heatField.DesignCondition.TPDObject)
                        End If
                    Else
                        CType(dxcu.HeatingDuty, TPD.ISizedVariable).Type = TPD.tpdSizedVariable.stValue
                        dxcu.HeatingDuty.Value = heatField.DutyValue
                    End If
                    ' After this, the fan, heat and cool parts that are present all carry the same
                    ' GUID, the unit's own.
                    heatField.GUID = CStr(dxcu.GUID)
                    heatField.TPDObject = dxcu
                Else
                    ' With no heating coil, the heating duty is still written as a fixed zero
                    ' rather than left at whatever the unit held.
                    CType(dxcu.HeatingDuty, TPD.ISizedVariable).Type = TPD.tpdSizedVariable.stValue
                    dxcu.HeatingDuty.Value = 0
                End If
                If coolField IsNot Nothing Then
                    If coolField.Duty = rm.GetString("LBL_Sized") Then
                        CType(dxcu.CoolingDuty, TPD.ISizedVariable).Type = TPD.tpdSizedVariable.stSized
                        If tpdxGlobals.LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then
                            CType(dxcu.CoolingDuty, TPD.ISizedVariable).SizeFraction = coolField.SizeFraction
                        End If
                        If coolField.DesignCondition IsNot Nothing Then
                            CType(dxcu.CoolingDuty, TPD.ISizedVariable).AddDesignCondition(coolField.DesignCondition.TPDObject)
                        End If
                    Else
                        CType(dxcu.CoolingDuty, TPD.ISizedVariable).Type = TPD.tpdSizedVariable.stValue
                        dxcu.CoolingDuty.Value = coolField.DutyValue
                    End If
                    ' BypassFactor is written only from a present cooling coil; with no cooling
                    ' coil it keeps the unit's existing value.
                    CType(dxcu.BypassFactor, TPD.IProfileData).Value = coolField.BypassFactor
                    coolField.GUID = CStr(dxcu.GUID)
                    coolField.TPDObject = dxcu
                Else
                    CType(dxcu.CoolingDuty, TPD.ISizedVariable).Type = TPD.tpdSizedVariable.stValue
                    dxcu.CoolingDuty.Value = 0
                End If
                ' Zone position is written last on both paths, after flow and duties.
                CType(dxcu, TPD.IDXCoilUnit).ZonePosition = posField
                Return dxcu
            Else
                ' The fan coil path wires the heating coil to a heating group and to electrical
                ' group 2; electrical group 1 came from the fan above.
                If heatField IsNot Nothing Then
                    If heatField.HeatingGroup IsNot Nothing Then
                        fcu.SetHeatingGroup(heatField.HeatingGroup.TPDObject)
                    End If
                    If heatField.ElecGroup IsNot Nothing Then
                        fcu.SetElectricalGroup2(heatField.ElecGroup.TPDObject)
                    End If
                    If heatField.Duty = rm.GetString("LBL_Sized") Then
                        CType(fcu.HeatingDuty, TPD.ISizedVariable).Type = TPD.tpdSizedVariable.stSized
                        If tpdxGlobals.LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then
                            CType(fcu.HeatingDuty, TPD.ISizedVariable).SizeFraction = heatField.SizeFraction
                        End If
                        If heatField.DesignCondition IsNot Nothing Then
                            CType(fcu.HeatingDuty, TPD.ISizedVariable).AddDesignCondition(heatField.DesignCondition.TPDObject)
                        End If
                    Else
                        CType(fcu.HeatingDuty, TPD.ISizedVariable).Type = TPD.tpdSizedVariable.stValue
                        fcu.HeatingDuty.Value = heatField.DutyValue
                    End If
                    heatField.GUID = CStr(fcu.GUID)
                    heatField.TPDObject = fcu
                Else
                    CType(fcu.HeatingDuty, TPD.ISizedVariable).Type = TPD.tpdSizedVariable.stValue
                    fcu.HeatingDuty.Value = 0
                End If
                ' Only the fan coil path attaches a cooling group; the cooling duty rules below
                ' match the DX path.
                If coolField IsNot Nothing Then
                    If coolField.CoolGroup IsNot Nothing Then
                        fcu.SetCoolingGroup(coolField.CoolGroup.TPDObject)
                    End If
                    If coolField.Duty = rm.GetString("LBL_Sized") Then
                        CType(fcu.CoolingDuty, TPD.ISizedVariable).Type = TPD.tpdSizedVariable.stSized
                        If tpdxGlobals.LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then
                            CType(fcu.CoolingDuty, TPD.ISizedVariable).SizeFraction = coolField.SizeFraction
                        End If
                        If coolField.DesignCondition IsNot Nothing Then
                            CType(fcu.CoolingDuty, TPD.ISizedVariable).AddDesignCondition(coolField.DesignCondition.TPDObject)
                        End If
                    Else
                        CType(fcu.CoolingDuty, TPD.ISizedVariable).Type = TPD.tpdSizedVariable.stValue
                        fcu.CoolingDuty.Value = coolField.DutyValue
                    End If
                    CType(fcu.BypassFactor, TPD.IProfileData).Value = coolField.BypassFactor
                    coolField.GUID = CStr(fcu.GUID)
                    coolField.TPDObject = fcu
                Else
                    CType(fcu.CoolingDuty, TPD.ISizedVariable).Type = TPD.tpdSizedVariable.stValue
                    fcu.CoolingDuty.Value = 0
                End If
                ' Same final step as the DX path: set the zone position and return the unit that
                ' was filled.
                CType(fcu, TPD.IFanCoilUnit).ZonePosition = posField
                Return fcu
            End If
        End Function

        ''' <summary>
        ''' The base class writes its fields first, then the five local fields follow under the keys
        ''' fan, heat, cool, pos and isDX; the position is written through the enum-specific
        ''' serialiser.
        ''' </summary>
        Public Overrides Sub Serialise(ByVal node As XmlWrapper)
            MyBase.Serialise(node)
            node.Serialise("fan", fanField)
            node.Serialise("heat", heatField)
            node.Serialise("cool", coolField)
            node.SerialiseEnum("pos", posField)
            node.Serialise("isDX", isDXField)
        End Sub
    End Class
