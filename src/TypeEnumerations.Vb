'Enum for  pump configuration CSP = constant speed, VSP = variable speed
Public Enum enumPumpConfig
    CSP = 0
    VSPSensorAcrossPump
    VSPSensorInSystem
    VSPMultipleSensorsInSystem
End Enum

Public Enum enumPumpPower
    None = 0
    LTHWOnly
    BothLTHWAndCHW
End Enum


Public Enum hvacType
    NHC
    Chuwr
    Chuwc
    Chuwfh
    Chuad
    Olrhf
    Olrhu
    Urh
    Frh
    Mrh
    Ffcah
    Ufcah
    SdVAV
    DdVAV
    IpcVAV
    Fcs
    InductionSystem
    Cvsffar
    Cvsvfar
    Mhdcd
    Trcv
    Ddcv
    Ccpcbdv
    Acb
    Wlhp
    Smss
    Srcs
End Enum


'Added for Heating System Profile 
Public Enum hvacHeatSource
    LTHWb
    MTHWb
    HTHWb
    Ah
    Ugwah
    Unitaryrh
    Radianth
    Unfluedrh
    Dseh
    Hpeas
    Hpegws
    Roomh
    Dh
    Dgf
    Hpgoas
    Hpgogws
End Enum

'Added for Cooling System Profile 
Public Enum hvacTypeCooling
    Pacsdt = 28
    Pacot
    SmsaciVRF
    VCccwc
    VCccac
    Wlhp
    Acc
    GfVRFVRF
End Enum


'Added for Heating Fuel
Public Enum hvacTypeHeating
    BNBNG = 1 'CIBSE 
    BNBLPG
    BNBO
    BEBNG
    BEBLPG
    BEBO
    WASgfchwf
    WASgffafc
    WASdgffch
    WASoffc
    RHlu
    RHnlu
    RHnlf
    RHmbrh
    HPateage
    HPahp
    HPgedhp
    CHPat
    EPHb
    EPHwa
End Enum

Public Enum hvacTypeDHW
    DFng = 21 'Domestic fuel (ng
    DFLPGf
    DFof
    IFdhwbng
    IFdhwbLPGf
    IFdhwbof
    EDHWH
End Enum

Public Enum hvacTypeFan
    NBcmvihchr = 36 '  Natural Ventilation (cmv in heating/cooling )
    NBcmvhc
    NBaocs
    NBlvousora
    NBlvourasor
    NBolufcurwa
    EBcmvihchr '/hidden(cmv in heating/cooling)
    EBcmvhc
    EBaocs '(air on/off cycling strategy)
    EBlvousora '(Linear variable air flow control with the same operation range and airflow velocities)
    EBlvourfasor '(Linear variable air flow controlwitha fan speed override)
    EBolusfcurwa '(ON/off 2-Speed CO2 control with 1 Hz resolution per room)
End Enum


' Determine what category a detected fuel type is.
Public Enum ResultCategoryType
    'Fuel
    BoilerHeatingConsumption
    CHPHeatingConsumption
    CHPGeneratedElec
    ChillerCoolingConsumption

    'Demand
    HeatGroupDemand
    CoolGroupDemand
    DHWGroupDemand
    ElecGroupDemand
    PumpDemand

    'Renewable generated
    SHWGenerated
    PVGenerated
    TurbineGenerated

    'Non EC
    HeatingDemand
    CoolingDemand
    BoilerDHWConsumption
    CHPDHWConsumption
    TankTemperature
    TankStorageLoss
    CHPCoolingConsumption
    FuelGroupDemand

End Enum

Public Enum ShellAssumedType
    NA
    Yes
    No
End Enum

Public Enum DemandControlType
    None
    ControlOccupancySensor
    ControlGasSensor
    EnhancedNaturalVentilation
End Enum

' Air flow rates can be regulated using either a damper or variable speed fan.
Public Enum AirFlowRegulationType
    DamperControl
    SpeedControl
End Enum
