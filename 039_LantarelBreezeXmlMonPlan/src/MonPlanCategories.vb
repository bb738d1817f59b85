Option Strict On
Option Explicit On

' Groupings the plan queries take (IsMonMethodDefined_, IsFormulaDefined_,
' DoesMonSystemTypeUseComponentType_) and the keys of CustomConfiguredItems_. None is part of the
' plan file.

'''<remarks/>
<System.SerializableAttribute()>
Public Enum FormulaCategory
    HeatInputUsingCO2
    HeatInputUsingO2Dry
    HeatInputUsingO2Wet
    HeatInputUsingGas
    HeatInputUsingMassOil
    HeatInputUsingVolOil
    NOxRateUsingCO2
    NOxRateUsingO2Dry
    NOxRateUsingO2Wet
    CO2ConcUsingO2
    CO2ConcUsingO2Dry
    CO2ConcUsingO2Wet
    CO2MassUsingF2
    CO2MassUsingF11
    CO2ConcUsingF14B
    MoistureUsingWetDryO2
    AnyFormulaUsingFdFactor
    AnyFormulaUsingFcFactor
    AnyFormulaUsingFwFactor
    FcFactorProration
    FdFactorProration
    SO2RateUsingCO2
    SO2RateUsingO2
    SO2RateUsingO2Dry
    SO2RateUsingO2Wet
    PMRateUsingCO2
    PMRateUsingO2
    PMRateUsingO2Dry
    PMRateUsingO2Wet
    ' Further caller spellings; the queries treat them as matching nothing.
    FC_WET_WO_UBIASED_OXYGEN
    FD_WET_WO_UBIASED_OXYGEN
    Fc_CO2
    Fc_NOx
    Fc_SO2
    Fd_CO2
    Fd_NOx
    Fd_O2
    Fd_SO2
    O2DryHIR
    UnitHIR
    ' Caller spellings of the members above.
    CO2MassFromF2 = CO2MassUsingF2
    CO2MassFromF11 = CO2MassUsingF11
    HeatInputCO2 = HeatInputUsingCO2
    HeatInputO2Dry = HeatInputUsingO2Dry
    HeatInputO2Wet = HeatInputUsingO2Wet
    FCfactor = AnyFormulaUsingFcFactor
    FDfactor = AnyFormulaUsingFdFactor
    FW_WET = AnyFormulaUsingFwFactor
End Enum

'''<remarks/>
<System.SerializableAttribute()>
Public Enum MonMethodCategory
    AnyAD
    CO2_AD
    CO2_CEM
    CO2_any
    HI_AD
    HI_ADCALC
    HI_CEM
    HI_CALC
    HI_any
    Moisture_Default
    Moisture_Sensor
    Moisture_Table
    Moisture_WetDryO2
    NOxMass_CEM
    NOxMass_NOXR
    NOxMass_any
    NOxRate_AE
    NOxRate_CEM
    NOxRate_any
    SO2_AD
    SO2_CEM
    SO2_CEMF23
    SO2_F23
    SO2_any
    Flow_CEM
    SubstData_NLBOP
    SubstData_AnyFuelSpecific
    NOxBypassData_MER
    NOxBypassData_MERFuelSpecific
    NOxBypassData_MPC
    NOxBypassData_MPCFuelSpecific
    SO2BypassData_MPC
    SO2BypassData_MPCFuelSpecific
    MATS_SO2_CEM
    MATS_PM_CEM
    MATS_Any
    MATS_RequiresMW
    ' Further caller spellings; the queries treat them as matching nothing.
    AMD
    AnnualAlternative
    AppE
    ARM_O2Rate
    Calc_CO2
    CalcCEM_diluent
    CEMCO2
    CEMMoisture_MeasuredValue
    CEMS
    CO2Mass
    DHV
    EqP19
    Est_AppendixD_SO2
    Est_gasline
    Est_gasline_F21
    Est_gasline_Linearity
    Est_measuring
    Est_O2CO2
    Est_sorbent
    F5_DilCEM
    F5_DiluentProxy
    F5_SpecialProceduresMode
    FFacHIHODeriv_AppendixD
    FFacHIStackEmissRateDeriv_BypassApproach
    Flow
    FlowDCS
    FUEL_FLOW
    FuelFlowAD
    FuelFlowAppD
    FuelFlowDefaultGasOil
    FuelFlowFCM
    FuelFlowID
    FuelFlowLTFF
    FuelFlowMeasGas
    FuelFlowMeasOil
    FuelFlowMFM
    FuelFlowVFM
    FuelSpecificNOxMERForUnmonitoredStack
    GasHeatInput
    GasOilAdjust
    GasRate
    HEAT
    HeatInput
    HourlyFuelFlow
    HourlyHeatInputRate_HIT
    HourlyOilFlow
    LEE
    LME
    LMEAppE
    LMEAppEEndOfPipe
    LMEImplicitReporting_SO2ppm_Flow
    LTFF_APPENDIX_D
    MassFlowRate
    MEASURED_HOURLY
    MEASURED_HOURLY_NO_FLOW
    MethodEmployed
    MHV
    MODC08
    MODC09
    MODC11
    Moisture
    Moisture_Manual
    Moisture_Measured
    MoistureCalc_H2OMonitor
    MoistureCalc_Wet_Dry_Basis_Method
    MoistureCEM
    MoistureDefault
    MoistureFormula
    MoistureFromDefaults
    MoistureMeas
    MonitoringMATSSUSDFlag
    NO_APPENDIX_E_9_4
    NO_APPENDIX_E_9_5
    NOx_PBA
    NOX_RATE
    NOx_UMB
    NOxConc
    NOxConcAndEquationsOr_NOxFlowAndFuelFlow
    NOxConcentration
    NOxEmissionRate
    NOxMass
    NOxMassRate
    NOxMERForUnmonitoredStack
    NOxRATE
    NOxRateAE
    NOxRateWithUnmonitoredBypass
    OP_BINS
    OP_RATE_CEMS
    Part75HIT
    PercentMonitorAvailability
    PMF_PMR
    RateAppendixE
    SO2
    SO2_EmissionsUsingF1andFlow
    SO2_EmissionsUsingF23andFlow
    SO2_EmissionsUsingF2andFlow
    SO2_F_Equation
    SO2_MANUAL_Methods
    SO2_Rate
    SO2_SORBTRAP_Methods
    SO2Conc
    SO2ConcCEM
    SO2ConcOnly
    SO2LTom7
    SO2Mass
    SO2PmassRateMEC
    SO2PmassRateMEC_AND_SO2PmassRateCEM
    SO2PmassRateMEC_Annual
    SO2ppm_AND_CO2percent_AND_Flow_F1
    SO2ppm_AND_CO2percent_AND_Flow_MeasF2
    SO2R
    SO2RateF23
    SO2RTom
    StackCorr2StdMET
    StackFlowAndH2OValue
    StackFlowHourly
    StackFlowMoistureO2
    SulfurDioxide
    TotalNOx
    TotalNOx_AE
    UnitStackPipeHIRate
    ' Caller spellings of the members above.
    NOxMassRATO = NOxMass_CEM
    FlowRATO = Flow_CEM
End Enum

'''<remarks/>
<System.SerializableAttribute()>
Public Enum MonSysFilter
    none
    DisallowPB
    AllowOnlyPB
    ' Further caller spellings; the queries treat them as matching nothing.
    System21001
    System21004
    ' Caller spellings of the members above.
    [Default] = none
End Enum

'''<remarks/>
<System.SerializableAttribute()>
Public Enum USPCustomConfiguration_Category
    SO2Conc
    UseNonStandardSO2AnnualConcDataSubstitution
End Enum

'''<remarks/>
<System.SerializableAttribute()>
Public Enum USPCustomConfiguration_Data
    Undefined
    FromMonPlan
    Standard
    UseAccuracyAssessmentPMAandHardCodedSO2DataSubstitution
    ExitWhenNoAnnualConcDataSubstitutionRoutineDefined
End Enum
