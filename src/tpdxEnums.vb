Imports System.Runtime.InteropServices

''' <summary>
''' The plug-in's enumerations. Files reach them as tpdxEnums.X, TPDx.tpdxEnums.X, EnumTypes.X or,
''' through Imports TPDx.tpdxEnums, by their own names. Where a file stores, casts or compares a
''' number, the member keeps that number.
''' </summary>
<ComVisible(False)> _
Public Module tpdxEnums

    ''' <summary>
    ''' Which application hosts the wizard. Studio hosts pass it to GetWizardPages and ForceModel.
    ''' </summary>
    Public Enum LaunchClientType
        Systems = 0
        NPOStudio = 1
        UKBRStudio = 2
    End Enum

    ''' <summary>
    ''' Kinds of initialisation passed to InitSpecial.
    ''' </summary>
    Public Enum InitType
        Standard = 0
        Notional = 1
        Project = 2
        Template = 3
        Import = 4
        ZoneMember = 5
        Special = 6
        UpdateProps = 7
        AccessType = 8
        Pumps = 9
        WinterDesign = 10
        SummerDesign = 11
        inHTG = 12
        inWAT = 13
    End Enum

    ''' <summary>
    ''' Air-side system types, including the ASHRAE baseline systems 1 to 10.
    ''' </summary>
    Public Enum SystemType
        sysUnassigned = 0
        sysCAVTerminal
        sysCAVReheat
        sysCAVRooftop
        sysChilledBeamGrp
        sysChilledCeilingChilledBeam
        sysDisplacementVent
        sysExtractOnly
        sysFancoil
        sysFancoilGrp
        sysFancoilHeatingOnly
        sysFATVAV
        sysMechVent
        sysMechVentRecirc
        sysMixedMode
        sysNatVent
        sysOccupiedAndUnheated
        sysPFPVAV
        sysVAV
        sysVRF
        sysVRFGrpMechVent
        sysVRFMechVent
        sysBaseline1
        sysBaseline2
        sysBaseline3
        sysBaseline4
        sysBaseline5
        sysBaseline6
        sysBaseline7
        sysBaseline8
        sysBaseline9
        sysBaseline10
    End Enum

    ''' <summary>
    ''' Component kinds reported by compBase.ComponentType.
    ''' </summary>
    Public Enum ComponentType
        Unassigned = 0
        Fan
        HeatCoil
        CoolCoil
        Radiator
        DirectElectric
        ChilledBeam
        Damper
        Exchanger
        Optimiser
        Pump
        Boiler
        CHP
        Chiller
        AbsChiller
        WSChiller
        CoolingTower
        DryCooler
        PlantExchanger
        Tank
        ASHP
        WSHP
        VerticalBorehole
        Slinky
    End Enum

    ''' <summary>
    ''' Circuit kinds reported by BaseCircuit.Type. H = heating, D = DHW, C = cooling, SHW = solar
    ''' hot water; combined letters mark combination circuits.
    ''' </summary>
    Public Enum CircuitType
        Unassigned = 0
        H_OneBoiler
        H_BoilerPort
        H_BoilerCHPPort
        H_BoilerCHP2Port
        HD_BoilerTank
        HD_BoilerTankSHW
        HD_Boiler2TankSHW
        HD_BoilerCHP
        HDC_CHP
        HC_HP
        HC_HPCoolTower
        HC_HPDryCooler
        HC_GSHP
        HC_HPSlinky
        C_OneChiller
        C_NPOWSChiller
        C_Abs
        C_Parrallel
        C_Serial
        D_OneBoiler
        D_Tank
        D_2Tank
        D_BoilerExch
        SHW_Port
    End Enum

    ''' <summary>
    ''' Group flags. The single flags are the numbers the groups store as their type (HeatGroup 1,
    ''' CoolGroup 2, DHWGroup 4, FuelGroup 8, RefGroup 32, ElecGroup 64); circuits add them into
    ''' GroupTypes, and the pages test bit 1 (heating page) and bit 2 (cooling page). The other
    ''' names are the ones some circuits use for the same flags.
    ''' </summary>
    <Flags()> _
    Public Enum GroupType
        None = 0
        A_Only = 0
        Heating = 1
        HW = 1
        Electricity = 1
        Cooling = 2
        DHW = 4
        Hot_Water = 4
        Pipe = 4
        Fuel = 8
        Refrigerant = 32
        Electrical = 64
        ''' <summary>
        ''' A water-cooled heat pump circuit serves both the heating and the cooling page.
        ''' </summary>
        Watercooled = Heating Or Cooling
        ''' <summary>
        ''' A CHP that feeds heating, DHW and, through its second port, cooling.
        ''' </summary>
        PowerHeaterCooler1 = Heating Or Cooling Or DHW
    End Enum

    ''' <summary>
    ''' How a fan's (or optimiser's) flow rate is given. FanTypeItem shows 1, 2 and 3 as flow, flow
    ''' per floor area and air changes; the optimiser starts at 4 (Sized).
    ''' </summary>
    Public Enum FanType
        LitrePerSecForced = 0
        LitrePerSec = 1
        LitrePerSecPerMetreSq = 2
        AirChangesPerHour = 3
        Sized = 4
    End Enum

    Public Enum FanSizeMethod
        MinFreshAir = 0
        DeltaT = 1
    End Enum

    ''' <summary>
    ''' The mixing box runs on fresh air only (minimum fresh air fraction 1); the optimiser mixes.
    ''' </summary>
    Public Enum MixingBoxType
        MixingBox = 0
        FreshAir = 0
        Optimiser = 1
    End Enum

    Public Enum ExtractFanType
        Remote = 0
        Local = 1
        None = 2
    End Enum

    ''' <summary>
    ''' A new FuelSource is Unassigned (0).
    ''' </summary>
    Public Enum FuelType
        Unassigned = 0
        Biomass
        Biogas
        WasteHeat
        NaturalGas
        LPG
        FuelOil
        Anthracite
        MineralWood
        ManufacturedSmokelessFuel
        Coal
        GridSuppliedElectricity
        GridDisplacedElectricity
        DistrictHeating
        Custom
        Imported
    End Enum

    ''' <summary>
    ''' Exchanger bypass and setpoint positions. compPlantExchanger assigns the value straight to
    ''' the document's BypassPosition, so each member is the document's number for that position.
    ''' </summary>
    Public Enum HeatExchangerBypassType
        None = CInt(TPD.tpdExchangerPosition.tpdExchangerPositionNone)
        Left = CInt(TPD.tpdExchangerPosition.tpdExchangerPositionLeft)
        Right = CInt(TPD.tpdExchangerPosition.tpdExchangerPositionRight)
    End Enum

    ''' <summary>
    ''' A new DesignCondition is Standard (0).
    ''' </summary>
    Public Enum DesignConditionType
        Standard = 0
        CoolingDay = 1
        HeatingDay = 2
        Imported = 3
    End Enum

    Public Enum BoilerControlStrategy
        Serial = 0
        Parallel = 1
        SerialPlus = 2
    End Enum

    Public Enum ASHPType
        MultiSplit = 0
        SingleSplit = 1
        VRF = 2
    End Enum

    ''' <summary>
    ''' Position of a zone unit, passed on to the document's ZonePosition.
    ''' </summary>
    Public Enum ZoneCompPositionType
        InZone = 0
        Terminal = 1
        ParrallelTerminal = 2
    End Enum

    Public Enum CHPSizeMethod
        All = 0
        Heating = 1
        DHW = 2
        Cooling = 3
    End Enum

    ''' <summary>
    ''' SHWPanel resets a panel linked to a surface to 0, and PVPanel to UseZoneSurface.
    ''' </summary>
    Public Enum PanelCalcType
        UseZoneSurface = 0
        SpecifyValues = 1
    End Enum

    ''' <summary>
    ''' Which load a CHP port circuit serves first. hcircBoilerCHP2Port casts it to and from
    ''' TrigenPriorityType, so the two agree value for value.
    ''' </summary>
    Public Enum PriorityType
        Heating = 0
        DHW = 1
    End Enum

    ''' <summary>
    ''' Order in which a trigeneration CHP serves its loads. 0 and 1 are PriorityType's Heating and
    ''' DHW with cooling last.
    ''' </summary>
    Public Enum TrigenPriorityType
        HeatingDHWCooling = 0
        DHWHeatingCooling = 1
        HeatingCoolingDHW = 2
        DHWCoolingHeating = 3
        CoolingHeatingDHW = 4
        CoolingDHWHeating = 5
    End Enum

    Public Enum RenewableType
        PV = 0
        SHW = 1
        Turbine = 2
    End Enum

    ''' <summary>
    ''' compChilledBeam stores the number; a new beam (0) is passive.
    ''' </summary>
    Public Enum ChilledBeamType
        Passive = 0
        Active = 1
        ActiveWithHeating = 2
    End Enum

    ''' <summary>
    ''' Quantity codes handed to the unit converter, the same numbers other files pass directly
    ''' (21 temperature, 22 temperature difference, 51 power, 104 flow per floor area, 153 flow,
    ''' 212 air changes, 213 factor).
    ''' </summary>
    Public Enum ConvType
        TEMP = 21
        DT = 22
        POWER = 51
        FLOWPERAREA = 104
        FLOW = 153
        CHANGERATE = 212
        FACTOR = 213
    End Enum

    ''' <summary>
    ''' Localised name of a circuit type, using the labels of the menus that create each circuit.
    ''' Parts of combination circuits are named after the combination.
    ''' </summary>
    Public Function CircuitTypeToString(ByVal type As CircuitType) As String
        Dim rm As Resources.ResourceManager = My.Resources.ResourceManager
        Dim key As String
        Select Case type
            Case CircuitType.H_OneBoiler, CircuitType.H_BoilerPort
                key = "LBL_BasicHeatingCircuit"
            Case CircuitType.HD_BoilerTank
                key = "LBL_BoilerHeatingDHWWithTank"
            Case CircuitType.HD_BoilerTankSHW
                key = "LBL_BoilerHeatingDHWSHWWithTank"
            Case CircuitType.HD_Boiler2TankSHW, CircuitType.D_2Tank
                key = "LBL_BoilerHeatingDHWSHWWithTwoTanks"
            Case CircuitType.HD_BoilerCHP, CircuitType.H_BoilerCHPPort, CircuitType.D_BoilerExch
                key = "LBL_CHPHeatingDHWBackupBoilers"
            Case CircuitType.HDC_CHP, CircuitType.H_BoilerCHP2Port
                key = "LBL_TriGeneration"
            Case CircuitType.HC_HP
                key = "LBL_AirSourceHeatPump"
            Case CircuitType.HC_HPCoolTower
                key = "LBL_HeatPumpCoolingTowers"
            Case CircuitType.HC_HPDryCooler
                key = "LBL_HeatPumpDryCoolers"
            Case CircuitType.HC_GSHP
                key = "LBL_HeatPumpWithVerticalBoreholes"
            Case CircuitType.HC_HPSlinky
                key = "LBL_HeatPumpSlinkyCoil"
            Case CircuitType.C_OneChiller
                key = "LBL_SingleChiller"
            Case CircuitType.C_NPOWSChiller
                key = "LBL_WaterSourceChiller"
            Case CircuitType.C_Abs
                key = "LBL_AbsorptionChiller"
            Case CircuitType.C_Parrallel
                key = "LBL_ParallelStandard"
            Case CircuitType.C_Serial
                key = "LBL_SerialStandard"
            Case CircuitType.D_OneBoiler
                key = "LBL_BoilerNoTank"
            Case CircuitType.D_Tank
                key = "LBL_BoilerWithTank"
            Case CircuitType.SHW_Port
                key = "LBL_SHWPanel"
            Case Else
                key = "LBL_Unassigned"
        End Select
        Return rm.GetString(key)
    End Function

End Module
