''' <summary>
''' Display names of the building-regulation (BRUKL) choices held by the BRUKL wrappers, named as
''' in the UK National Calculation Methodology and the non-domestic building services compliance
''' guide. Each function returns "" for a value it does not name; the drop-down lists count up
''' until they reach that "", so the empty result must be the literal "".
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Module BRUKLFuncs

    ''' <summary>
    ''' HVAC system type (BRUKL L1 plant type).
    ''' </summary>
    Public Function hvacTypeToString(ByVal value As hvacType) As String
        ' Each value maps to one fixed label. Any value with no Case drops out of the Select to
        ' the empty return below, and that includes an Integer cast into the enum that matches no
        ' member.
        Select Case value
            ' This choice has neither heating nor cooling, but it still returns a non-empty label.
            ' So it shows as an entry rather than ending a list.
            Case hvacType.NHC : Return "No heating or cooling"
            Case hvacType.Chuwr : Return "Central heating using water: radiators"
            Case hvacType.Chuwc : Return "Central heating using water: convectors"
            Case hvacType.Chuwfh : Return "Central heating using water: floor heating"
            Case hvacType.Chuad : Return "Central heating with air distribution"
            Case hvacType.Olrhf : Return "Other local room heater - fanned"
            Case hvacType.Olrhu : Return "Other local room heater - unfanned"
            Case hvacType.Urh : Return "Unflued radiant heater"
            Case hvacType.Frh : Return "Flued radiant heater"
            Case hvacType.Mrh : Return "Multiburner radiant heaters"
            Case hvacType.Ffcah : Return "Flued forced-convection air heaters"
            Case hvacType.Ufcah : Return "Unflued forced-convection air heaters"
            Case hvacType.SdVAV : Return "Single-duct VAV"
            Case hvacType.DdVAV : Return "Dual-duct VAV"
            Case hvacType.IpcVAV : Return "Indoor packaged cabinet (VAV)"
            Case hvacType.Fcs : Return "Fan coil systems"
            Case hvacType.InductionSystem : Return "Induction system"
            Case hvacType.Cvsffar : Return "Constant volume system (fixed fresh air rate)"
            Case hvacType.Cvsvfar : Return "Constant volume system (variable fresh air rate)"
            Case hvacType.Mhdcd : Return "Multizone (hot deck/cold deck)"
            Case hvacType.Trcv : Return "Terminal reheat (constant volume)"
            Case hvacType.Ddcv : Return "Dual duct (constant volume)"
            Case hvacType.Ccpcbdv : Return "Chilled ceilings or passive chilled beams and displacement ventilation"
            Case hvacType.Acb : Return "Active chilled beams"
            ' This is the same text as hvacTypeCooling.Wlhp's label in hvacTypeCoolingToString.
            ' The two enums are separate, so changing one label leaves the other as it is.
            Case hvacType.Wlhp : Return "Water loop heat pump"
            Case hvacType.Smss : Return "Split or multi-split system"
            Case hvacType.Srcs : Return "Single room cooling system"
        End Select
        ' A member added to hvacType without a Case here yields "". A counting drop-down then ends
        ' at that member and hides any members after it.
        Return ""
    End Function

    ''' <summary>
    ''' Pump control (BRUKL L4).
    ''' </summary>
    Public Function enumPumpConfigToString(ByVal value As enumPumpConfig) As String
        ' Constant speed pumping comes first. The three variable speed choices that follow differ
        ' only in where the pressure sensors sit.
        Select Case value
            Case enumPumpConfig.CSP : Return "Constant speed pumping"
            Case enumPumpConfig.VSPSensorAcrossPump : Return "Variable speed pumping, differential pressure sensor across pump"
            Case enumPumpConfig.VSPSensorInSystem : Return "Variable speed pumping, differential pressure sensor in system"
            Case enumPumpConfig.VSPMultipleSensorsInSystem : Return "Variable speed pumping, multiple pressure sensors in system"
        End Select
        ' A new enumPumpConfig member needs its own Case above, or it falls through to here and
        ' gets an empty label.
        Return ""
    End Function

    ''' <summary>
    ''' DemandControlCoeffLookup takes the same enum. A member added here also needs a factor there,
    ''' or it falls to 1.0.
    ''' </summary>
    Public Function DemandControlTypeToString(ByVal value As DemandControlType) As String
        Select Case value
            ' None gets the text "None" rather than "", so it stays a selectable entry instead of
            ' acting as the end marker.
            Case DemandControlType.None : Return "None"
            Case DemandControlType.ControlOccupancySensor : Return "Control based on occupancy density (occupancy sensor)"
            Case DemandControlType.ControlGasSensor : Return "Control based on gas sensor"
            Case DemandControlType.EnhancedNaturalVentilation : Return "Enhanced natural ventilation"
        End Select
        ' Only values outside the four Cases reach this line.
        Return ""
    End Function

    ''' <summary>
    ''' Factor on the ventilation energy for a demand-control choice: 1 without demand control,
    ''' less where the air supply follows the demand. The reductions are assumed values.
    ''' </summary>
    Public Function DemandControlCoeffLookup(ByVal value As DemandControlType) As Double
        ' None has no Case here. It falls through to 1.0, no reduction, as does any value that is
        ' not listed.
        Select Case value
            ' With an occupancy sensor, 1000 units of ventilation energy become 1000 × 0.9 = 900,
            ' a 10% cut.
            Case DemandControlType.ControlOccupancySensor : Return 0.9
            ' A gas sensor gives the largest reduction of the three, 15%: 1000 becomes 850.
            Case DemandControlType.ControlGasSensor : Return 0.85
            ' Enhanced natural ventilation uses the same 0.9 factor as the occupancy sensor.
            Case DemandControlType.EnhancedNaturalVentilation : Return 0.9
        End Select
        ' A factor of 1.0 leaves the ventilation energy unchanged, so an unlisted choice has no
        ' effect on the result.
        Return 1.0
    End Function

    ''' <summary>
    ''' Only the damper and speed controls have labels; a value that is neither returns "".
    ''' </summary>
    Public Function AirFlowRegulationTypeToString(ByVal value As AirFlowRegulationType) As String
        Select Case value
            Case AirFlowRegulationType.DamperControl : Return "Damper control"
            Case AirFlowRegulationType.SpeedControl : Return "Speed control"
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' Heat source of a heating system.
    ''' </summary>
    Public Function hvacHeatSourceToString(ByVal value As hvacHeatSource) As String
        ' Sixteen heat sources are named. The heat pump labels are split by drive, electric or
        ' gas/oil, and by source, air or ground/water.
        Select Case value
            Case hvacHeatSource.LTHWb : Return "LTHW boiler"
            Case hvacHeatSource.MTHWb : Return "MTHW boiler"
            Case hvacHeatSource.HTHWb : Return "HTHW boiler"
            Case hvacHeatSource.Ah : Return "Air heater"
            Case hvacHeatSource.Ugwah : Return "Unflued gas warm air heater"
            Case hvacHeatSource.Unitaryrh : Return "Unitary radiant heater"
            Case hvacHeatSource.Radianth : Return "Radiant heater"
            Case hvacHeatSource.Unfluedrh : Return "Unflued radiant heater"
            Case hvacHeatSource.Dseh : Return "Direct or storage electric heater"
            Case hvacHeatSource.Hpeas : Return "Heat pump (electric): air source"
            Case hvacHeatSource.Hpegws : Return "Heat pump (electric): ground or water source"
            Case hvacHeatSource.Roomh : Return "Room heater"
            Case hvacHeatSource.Dh : Return "District heating"
            Case hvacHeatSource.Dgf : Return "Direct gas firing"
            Case hvacHeatSource.Hpgoas : Return "Heat pump (gas/oil): air source"
            Case hvacHeatSource.Hpgogws : Return "Heat pump (gas/oil): ground or water source"
        End Select
        ' A value with no Case lands here and reads as the end of the list, for example a member
        ' added to hvacHeatSource without a label.
        Return ""
    End Function

    ''' <summary>
    ''' Heat generator and fuel, after the compliance guide's sections for new (N) and existing (E)
    ''' buildings.
    ''' </summary>
    Public Function hvacTypeHeatingToString(ByVal value As hvacTypeHeating) As String
        ' Labels take the form "group: detail". The boilers repeat per fuel, with natural gas, LPG
        ' and oil each for new and for existing buildings.
        Select Case value
            Case hvacTypeHeating.BNBNG : Return "Boiler (new building): natural gas"
            Case hvacTypeHeating.BNBLPG : Return "Boiler (new building): LPG"
            Case hvacTypeHeating.BNBO : Return "Boiler (new building): oil"
            Case hvacTypeHeating.BEBNG : Return "Boiler (existing building): natural gas"
            Case hvacTypeHeating.BEBLPG : Return "Boiler (existing building): LPG"
            Case hvacTypeHeating.BEBO : Return "Boiler (existing building): oil"
            Case hvacTypeHeating.WASgfchwf : Return "Warm air system: gas-fired condensing heater with fan"
            Case hvacTypeHeating.WASgffafc : Return "Warm air system: gas-fired forced-air fan convector"
            Case hvacTypeHeating.WASdgffch : Return "Warm air system: direct gas-fired forced convection heater"
            Case hvacTypeHeating.WASoffc : Return "Warm air system: oil-fired forced convection heater"
            Case hvacTypeHeating.RHlu : Return "Radiant heater: luminous, unflued"
            Case hvacTypeHeating.RHnlu : Return "Radiant heater: non-luminous, unflued"
            Case hvacTypeHeating.RHnlf : Return "Radiant heater: non-luminous, flued"
            Case hvacTypeHeating.RHmbrh : Return "Radiant heater: multi-burner radiant heaters"
            Case hvacTypeHeating.HPateage : Return "Heat pump: air to air, gas engine"
            Case hvacTypeHeating.HPahp : Return "Heat pump: absorption heat pump"
            Case hvacTypeHeating.HPgedhp : Return "Heat pump: gas engine driven heat pump"
            ' One label covers every CHP type, so this choice does not tell CHP kinds apart.
            Case hvacTypeHeating.CHPat : Return "CHP: all types"
            Case hvacTypeHeating.EPHb : Return "Electric primary heating: boiler"
            Case hvacTypeHeating.EPHwa : Return "Electric primary heating: warm air"
        End Select
        ' Unmatched values fall through to here, including any added heating member without a
        ' Case.
        Return ""
    End Function

    ''' <summary>
    ''' Cooling generator.
    ''' </summary>
    Public Function hvacTypeCoolingToString(ByVal value As hvacTypeCooling) As String
        ' Eight cooling generators are named. Both packaged air conditioners and both vapour
        ' compression chillers use "group: detail" labels, and the rest stand alone.
        Select Case value
            Case hvacTypeCooling.Pacsdt : Return "Packaged air conditioner: single duct type"
            Case hvacTypeCooling.Pacot : Return "Packaged air conditioner: other types"
            Case hvacTypeCooling.SmsaciVRF : Return "Split and multi-split air conditioner (including VRF)"
            Case hvacTypeCooling.VCccwc : Return "Vapour compression cycle chiller: water cooled"
            Case hvacTypeCooling.VCccac : Return "Vapour compression cycle chiller: air cooled"
            Case hvacTypeCooling.Wlhp : Return "Water loop heat pump"
            Case hvacTypeCooling.Acc : Return "Absorption cycle chiller"
            Case hvacTypeCooling.GfVRFVRF : Return "Gas-fired VRF"
        End Select
        ' Unmatched cooling values return the end marker here.
        Return ""
    End Function

    ''' <summary>
    ''' Hot water generator and fuel.
    ''' </summary>
    Public Function hvacTypeDHWToString(ByVal value As hvacTypeDHW) As String
        ' Direct-fired and indirect-fired boiler entries each come in natural gas, LPG and oil.
        ' One electric heater entry follows, giving seven values in all.
        Select Case value
            Case hvacTypeDHW.DFng : Return "Direct-fired: natural gas"
            Case hvacTypeDHW.DFLPGf : Return "Direct-fired: LPG"
            Case hvacTypeDHW.DFof : Return "Direct-fired: oil"
            Case hvacTypeDHW.IFdhwbng : Return "Indirect-fired DHW boiler: natural gas"
            Case hvacTypeDHW.IFdhwbLPGf : Return "Indirect-fired DHW boiler: LPG"
            Case hvacTypeDHW.IFdhwbof : Return "Indirect-fired DHW boiler: oil"
            Case hvacTypeDHW.EDHWH : Return "Electric DHW heater"
        End Select
        ' Unmatched hot water values return the end marker here.
        Return ""
    End Function

    ''' <summary>
    ''' Fan system category for the specific fan power, for new (NB) and existing (EB) buildings.
    ''' </summary>
    Public Function hvacTypeFanToString(ByVal value As hvacTypeFan) As String
        ' There are twelve categories. Six are for new buildings, then the same six follow for
        ' existing buildings in the same order, with only the building prefix of the text changed.
        Select Case value
            Case hvacTypeFan.NBcmvihchr : Return "New building: central mechanical ventilation including heating, cooling and heat recovery"
            Case hvacTypeFan.NBcmvhc : Return "New building: central mechanical ventilation with heating and cooling"
            Case hvacTypeFan.NBaocs : Return "New building: all other central systems"
            Case hvacTypeFan.NBlvousora : Return "New building: local ventilation only units within the local area, serving one room or area"
            Case hvacTypeFan.NBlvourasor : Return "New building: local ventilation only units remote from the area, serving one room or area"
            Case hvacTypeFan.NBolufcurwa : Return "New building: other local units, e.g. fan coil units (rating weighted average)"
            Case hvacTypeFan.EBcmvihchr : Return "Existing building: central mechanical ventilation including heating, cooling and heat recovery"
            Case hvacTypeFan.EBcmvhc : Return "Existing building: central mechanical ventilation with heating and cooling"
            Case hvacTypeFan.EBaocs : Return "Existing building: all other central systems"
            Case hvacTypeFan.EBlvousora : Return "Existing building: local ventilation only units within the local area, serving one room or area"
            Case hvacTypeFan.EBlvourfasor : Return "Existing building: local ventilation only units remote from the area, serving one room or area"
            Case hvacTypeFan.EBolusfcurwa : Return "Existing building: other local units, e.g. fan coil units (rating weighted average)"
        End Select
        ' Any fan category without a Case reads as empty here and ends a counting list at that
        ' point.
        Return ""
    End Function

    ''' <summary>
    ''' Whether the zone is assumed to be shell or core.
    ''' </summary>
    Public Function ShellOrCoreToString(ByVal value As ShellAssumedType) As String
        ' N/A is its own value with the text "N/A", so it appears as an entry, not as the end of
        ' the list.
        Select Case value
            Case ShellAssumedType.NA : Return "N/A"
            Case ShellAssumedType.Yes : Return "Yes"
            Case ShellAssumedType.No : Return "No"
        End Select
        ' Only values other than NA, Yes and No reach this return.
        Return ""
    End Function

End Module
