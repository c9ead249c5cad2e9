' Stand-in for the host program's plant-document library (TPD): its enumerations, every member name the plug-in's files use, with the stand-in's own values.
Namespace TPD

    Public Enum tpdBoilerSequence
        BoilerSequenceParallel = 0
        BoilerSequenceSerial = 1
        BoilerSequenceSerialPlus = 2
        tpdSequenceParallel = 3
        tpdSequenceSerial = 4
        tpdSequenceSerialPlus = 5
    End Enum

    Public Enum tpdCombinerType
        cmbDefault = 0
        CombineNone = 1
        combiner_SumTotalAllSources = 2
        CombinerNoSum = 3
        tpdCombinerSum = 4
        tpdCombinerTypeNone = 5
        tpdCombinerTypeSimple = 6
        tpdCombinerTypeSum = 7
        tpdComponentOnly = 8
    End Enum

    Public Enum tpdControlType
        Control_Bang = 0
        Control_Temperature = 1
        ctlProportional = 2
        ctlReverseComparator = 3
        ctlReverseProportional = 4
        CTYPE_STATIC = 5
        GroupValueProportional = 6
        Max = 7
        Min = 8
        Specified = 9
        tpdBypass = 10
        tpdColdest = 11
        tpdControlDifferential = 12
        tpdControlDifferentialPlusConstant = 13
        tpdControlExchBPass = 14
        tpdControlMax = 15
        tpdControlMin = 16
        tpdControlNormal = 17
        tpdControlOnOff = 18
        tpdControlOr = 19
        tpdControlPassThrough = 20
        tpdControlPosition = 21
        tpdControlProportional = 22
        tpdControlProportionalPlusIntegralPlusDifferential = 23
        tpdControlSubRoutine = 24
        tpdControlType_FixedRatio = 25
        tpdControlType_Intelligent = 26
        tpdControlType_Parallel = 27
        tpdControlType_Proportional = 28
        tpdControlType_Split = 29
        tpdControlType_VAV = 30
        tpdControlTypeAirHumidity = 31
        tpdControlTypeDependent = 32
        tpdControlTypeLinear = 33
        tpdControlTypeLoadLimit0 = 34
        tpdControlTypeNull = 35
        tpdControlTypeOn = 36
        tpdControlTypePID = 37
        tpdControlTypeProportional = 38
        tpdControlUncontrolled = 39
        tpdCtlAscending = 40
        tpdCtlForward = 41
        tpdCtlMinimum = 42
        tpdCTMercCumulator = 43
        tpdCTPID = 44
        tpdCTRL_MAX = 45
        tpdCTRL_MIN = 46
        tpdCTRL_PASSTHROUGH = 47
        tpdCTRL_RAMP = 48
        tpdCTRL_SIGNAL = 49
        tpdCTRL_SPLIT = 50
        tpdCtrlBandThrottlingExt = 51
        tpdCtrlCooling = 52
        tpdCtrlDifferential = 53
        tpdCtrlHeating = 54
        tpdCtrlHtgLockOut = 55
        tpdCtrlMaxMin = 56
        tpdCtrlSolar = 57
        tpdMixed = 58
        tpdOpenLoop = 59
        tpdPI = 60
        tpdSchedOptimFollowController = 61
        tpdSchedOptimPrecedenceController = 62
        tpdSchedPI = 63
        tpdStatic = 64
        tpdTemperature = 65
        tpdThrottleExhaust = 66
        tpdTime = 67
        tpdTwoPort = 68
        tpdTypeTem = 69
        tpdTypeTime = 70
        tpdTypeUnument = 71
        tpdVolReset = 72
    End Enum

    Public Enum tpdDesignConditionType
        tpdDC_CoolingDay = 0
        tpdDC_HeatingDay = 1
        tpdDC_Standard = 2
    End Enum

    Public Enum tpdDirection
        Direction_N = 0
        Direction_S = 1
        dirLeft = 2
        dirRight = 3
        East = 4
        NorthWest = 5
        SOUTH = 6
        SouthWest = 7
        TPD_LEFT = 8
        TPD_RIGHT = 9
        TPD_UP = 10
        tpdDirDown = 11
        tpdDirDownLeft = 12
        tpdDirEast = 13
        tpdDirection_E = 14
        tpdDirection_Horizontal = 15
        tpdDirection_Vertical = 16
        tpdDirectionCCW = 17
        tpdDirectionDown = 18
        tpdDirectionLeft = 19
        tpdDirectionOut = 20
        tpdDirectionRight = 21
        tpdDirectionRight90 = 22
        tpdDirectionUp = 23
        tpdDirLeft = 24
        tpdDirNone = 25
        tpdDirRight = 26
        tpdDirUp = 27
        tpdDirWest = 28
        tpdLeft = 29
        tpdReverseBottom = 30
        tpdReverseTop = 31
        tpdRight = 32
        tpdRightToLeft = 33
        tpdUp = 34
        WEST = 35
    End Enum

    Public Enum tpdExchangerLatentType
        tpdExchangerLatentNone = 0
        tpdExchangerLatentEnthalpy = 1
    End Enum

    Public Enum tpdExchangerPosition
        tpdExchangerPositionLeft = 0
        tpdExchangerPositionNone = 1
        tpdExchangerPositionRight = 2
    End Enum

    Public Enum tpdFancoilControlMethod
        fcOnOffFanCycleCoilOff = 0
        tpdFancoilControlMethod_HeatFlowMinimum = 1
        tpdFancoilControlMethod_Modulating = 2
    End Enum

    Public Enum tpdFlowRateType
        fctOAMinFresh = 0
        fctOAMinNonResDemand = 1
        flowPercent = 2
        FlowRate_SimSupplyAir = 3
        FlowRate_Sized = 4
        flowSized = 5
        ftMinOpen = 6
        ftSized = 7
        ftSizedMinimum = 8
        tpdAutoSizeH = 9
        tpdDesign_Heating = 10
        tpdFlowNearestZoneFlowRate = 11
        tpdFlowRateAllAttachedZonesFreshAir = 12
        tpdFlowRateCustomSized = 13
        tpdFlowRateDesignValue = 14
        tpdFlowRateMinVentilation = 15
        tpdFlowRateScaledDesignValue = 16
        tpdFlowRateSize = 17
        tpdFlowRateSized = 18
        tpdFlowRateSizeOASys = 19
        tpdFlowRateType_AbsoluteFlowRate = 20
        tpdFlowRateType_DesignSized = 21
        tpdFlowRateType_HeatingSized = 22
        tpdFlowRateType_MinimumSizedFlowRate = 23
        tpdFlowRateType_SizedFlowRate = 24
        tpdFlowRateTypeAtKneeOfCurve = 25
        tpdFlowRateTypeFixedBHP = 26
        tpdFlowRateTypePumpDesign = 27
        tpdFlowRateTypeSizing = 28
        tpdFlowRateTypeSizingFreshAir = 29
        tpdFlowRateTypeValue = 30
        tpdFlowSized = 31
        tpdFlowSizeDerived = 32
        tpdFlowTypeDesign = 33
        tpdFRFlowRate = 34
        tpdFRFromOthers = 35
        tpdFRFromSystem = 36
        tpdFRSized = 37
        tpdFRT_ATTACHED_ZONES = 38
        tpdFRT_FRACTION = 39
        tpdFRT_PCDESIGN = 40
        tpdLitrePerSecM2 = 41
        tpdSizedFlowRate = 42
        tpdSizedFreshAirFlowRate = 43
        tpdSizeMEchVent = 44
        tpdSizeTermFlow = 45
    End Enum

    Public Enum tpdHeatPumpType
        etpdHeatPumpMultiSplit = 0
        etpdHeatPumpSingleSplit = 1
        etpdHeatPumpVRF = 2
        tpdMultiSplit = 3
        tpdSingleSplit = 4
        tpdVRF = 5
    End Enum

    Public Enum tpdLoadDistribution
        loadDistrib_ConstantFlowProportional = 0
    End Enum

    Public Enum tpdOptimiserScheduleMode
        ConstantFreshAirQuantity = 0
        osmOptimised = 1
        smFixedSchedule = 2
        tpdOptimiserScheduleFreshAirSetpoint = 3
        tpdOptimiserScheduleModeOff = 4
        tpdOptiScheduleBCTTopUp = 5
        tpdOptScheduleMacro = 6
        tpdOSM_ASHRAE = 7
        tpdOSM_DATA = 8
        tpdSchedule = 9
        tpdScheduledMechanicalCooling = 10
        tpdScheduledMinimumFreshAir = 11
    End Enum

    Public Enum tpdProfileDataCurveType
        PDCURVE_LINE = 0
    End Enum

    Public Enum tpdProfileDataModifierMultiplier
        pdmByPercentFullLoad = 0
        PDMMUL_BY_ARRAY_VALUE = 1
        ProfileMultiplierProduct = 2
        tpdPDMM_REPLACE = 3
        tpdProfileDataModifierAdditive = 4
        tpdProfileDataModifierMultiplierByModifier = 5
        tpdProfileDataModifierMultiplierNone = 6
        tpdProfileDataModifierMultiplyInput = 7
        tpdProfileDataModifierValue1 = 8
    End Enum

    Public Enum tpdProfileDataVariableType
        PDVAR_AMBIENT_DRY_BULB = 0
        PDVAR_DAY_TYPE = 1
        pdvFanCoilPartLoad = 2
        PROF_TYPE_CHILLER_COP = 3
        tpdPDVariableOAT = 4
        tpdPDVT_COOLING_LOAD_RATIO = 5
        tpdProfileDataVariableHour = 6
        tpdProfileDataVariableTypeCHPOperatingPoint = 7
        tpdProfilePartLoad = 8
        tpdProfileVariableTenMMWindSpeed = 9
    End Enum

    Public Enum tpdResultsPeriod
        resultsPeriod_Hourly = 0
        ResultsPeriodNone = 1
        rpPeakdayPeakhour = 2
        tpdEntireRange = 3
        tpdResultsPeriodHour = 4
        tpdResultsPeriodHourly = 5
        tpdResultsPeriodHours = 6
        tpdResultsPeriodYear = 7
    End Enum

    Public Enum tpdScheduleFunctionType
        tpdScheduleFunctionType_MULTIPLIER = 0
        tpdScheduleFunctionType_VALUE = 1
    End Enum

    <Flags()> _
    Public Enum tpdScheduleLoads
        tpdScheduleLoads_COOLING = 1
        tpdScheduleLoads_HEATING = 2
        tpdScheduleLoads_INTERNAL_GAIN = 4
    End Enum

    Public Enum tpdScheduleType
        tpdScheduleType_DAILY_WEEKLY = 0
    End Enum

    Public Enum tpdSensorPresetType
        MidDayTypeValue = 0
        PeakDayTypeValue = 1
        Preset_Fresh_Air = 2
        Preset_Return_Air = 3
        presetDDeltaP = 4
        presetSDeltaP = 5
        tpdCoolingSetpoint = 6
        tpdHeatingSetpoint = 7
        tpdInletMeas = 8
        tpdNilDemand = 9
        tpdPresetDamperPosition = 10
        tpdPresetValvePosition = 11
        tpdReturnMeas = 12
        tpdSenPRSTCHWS = 13
        tpdSenPRSTHWS = 14
        tpdSensorPresetCooling = 15
        tpdSensorPresetCoolZone = 16
        tpdSensorPresetDBTemp = 17
        tpdSensorPresetFlowRate = 18
        tpdSensorPresetHeating = 19
        tpdSensorPresetHeatingBoil = 20
        tpdSensorPresetHeatingDalk = 21
        tpdSensorPresetHeatingThermostat = 22
        tpdSensorPresetHeatZone = 23
        tpdSensorPresetLatentLoadKgKg = 24
        tpdSensorPresetType_DeltaReturnSupplyLT = 25
        tpdSensorPresetType_ReturnZoneTemperature = 26
        tpdSensorPresetType_ZoneSetpointTemperature = 27
        tpdSensorPresetZone2 = 28
        tpdSPLower = 29
        tpdSPT_COOLING_LOAD_ACTIVE = 30
        tpdSPT_HEATING_LOAD_ACTIVE = 31
        tpdSPUpper = 32
        tpsZoneAHUTemp = 33
        tpsZoneNonLinearControl = 34
    End Enum

    Public Enum tpdSensorType
        Preset = 0
        PressureDifference = 1
        SENSOR_CONTROL = 2
        Sensor_Temperature_ToFanE = 3
        sensorPressure = 4
        sensorTemperature = 5
        Temperature = 6
        tpdAbsSource = 7
        tpdCoolingCoilDamper = 8
        tpdCurZone = 9
        tpdFlowTemp = 10
        tpdMinimumFreshAir = 11
        tpdMixedAirDamper = 12
        tpdSECOperatingState = 13
        tpdSENS_FLOW = 14
        tpdSENS_FRESH_AIR = 15
        tpdSENS_PRESSURE = 16
        tpdSENS_TEMPERATURE = 17
        tpdSensArcDiff = 18
        tpdSensArcVar = 19
        tpdSensor = 20
        tpdSensorAirNode = 21
        tpdSensorAirT = 22
        tpdSENSORCOMPSPTEMP = 23
        tpdSensorCool = 24
        tpdSensorOperativeTemp = 25
        tpdSensorPreset = 26
        tpdSensorRHFromZone = 27
        tpdSensorTempDrop = 28
        tpdSensorTemperaturePlant = 29
        tpdSensorTemperatureZone = 30
        tpdSensorTempGreaterThan = 31
        tpdSensorTFromZone = 32
        tpdSensorType_Dry_Bulb = 33
        tpdSensorType_DuctFlowrate = 34
        tpdSensorType_Humidity = 35
        tpdSensorType_ZoneTemperature = 36
        tpdSensorTypeDbTemp = 37
        tpdSensorTypeTem = 38
        tpdSensorTypeTemp = 39
        tpdSensorTypeTempDif = 40
        tpdSensorTypeVolumeRatio = 41
        tpdSENSORZONETEMP = 42
        tpdSensTAIR = 43
        tpdSensTRES = 44
        tpdSTFresh = 45
        tpdSTZone = 46
        tpdTemp = 47
        tpdTempDiff = 48
        tpdZoneTemp = 49
    End Enum

    Public Enum tpdSetpointMethod
        tpdSetpointMethodNone = 0
        tpdSetpointMethodSetpoint = 1
    End Enum

    Public Enum tpdSizedVariable
        etpdSizedTypeSized = 0
        etpdSizedTypeValue = 1
        SizedDesignCondition = 2
        SizedValue = 3
        stSized = 4
        stValue = 5
        TPD_ISFIXED = 6
        TPD_ISOBSERVED = 7
        tpdcvSized = 8
        tpdcvValue = 9
        tpdSizedFixed = 10
        tpdSizedFRDim = 11
        tpdSizedSized = 12
        tpdSizedValue_Sized = 13
        tpdSizedValue_Value = 14
        tpdSizedVariable_Notional = 15
        tpdSizedVariable_Sized = 16
        tpdSizedVariableSize = 17
        tpdSizedVariableSized = 18
        tpdSizedVariableUseSizeFraction = 19
        tpdSizedVariableUseValue = 20
        tpdSizedVariableValue = 21
        tpdSV_SIZED = 22
        tpdVarSized = 23
        tpdVarValue = 24
        tpdvSized = 25
        tpdvValue = 26
        tpStr_Fixed = 27
        tpStr_Sized = 28
    End Enum

    Public Enum tpdSizeFlowMethod
        szAirChangesPerRoom = 0
        szFreshAirPerFloorArea = 1
        szFreshAirPerPerson = 2
        szSupplyAirTemp = 3
        tpdDENSFLOWAREA = 4
        tpdFLMatchTDFR = 5
        tpdFLMinVent = 6
        tpdSizeFlowMethod_SizedFlowrate = 7
        tpdSizeThermal = 8
    End Enum

    Public Enum tpdSizeMethod
        tpdSizeMethodCHPUseAllLoads = 0
        tpdSizeMethodCHPUseCoolingLoads = 1
        tpdSizeMethodCHPUseDHWLoads = 2
        tpdSizeMethodCHPUseHeatingCoolingAndDHWLoads = 3
        tpdSizeMethodMonitor = 4
        tpdSM_Flow = 5
    End Enum

    Public Enum tpdTimeOfUseType
        tpdTimeOfUseType_HOURLY = 0
        tpdTimeOfUseType_OFF_PEAK_PEAK = 1
        tpdTimeOfUseType_YEARLY = 2
    End Enum

    Public Enum tpdZoneComponentPosition
        tpdCentred = 0
        tpdIndoor = 1
        tpdPerimeter = 2
        tpdPosZone = 3
        tpdZoneComponentInlet = 4
    End Enum

End Namespace
