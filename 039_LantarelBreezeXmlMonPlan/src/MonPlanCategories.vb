Option Strict On
Option Explicit On

' Groupings the plan queries take (IsMonMethodDefined_, IsFormulaDefined_,
' DoesMonSystemTypeUseComponentType_) and the keys of CustomConfiguredItems_. None is part of the
' plan file.

'''<remarks/>
<System.SerializableAttribute()>
Public Enum FormulaCategory
    ''' <summary>
    ''' Members without an initializer number from 0 in order, so HeatInputUsingCO2 is 0,
    ''' AnyFormulaUsingFdFactor 16 and PMRateUsingO2Wet 28; inserting a member shifts every later
    ''' number, which matters to anything that stores the number rather than the name.
    ''' </summary>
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
    ''' <summary>
    ''' Fd_CO2, Fd_NOx, Fd_O2, Fd_SO2, FDfactor and FD_WET_WO_UBIASED_OXYGEN all equal this value,
    ''' 16, so each of them selects the same category.
    ''' </summary>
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
    ' Caller spellings of the members above.
    CO2MassFromF2 = CO2MassUsingF2
    ''' <summary>
    ''' Aliases take the value of their target, so comparisons and Select Case see no difference;
    ''' Enum.Parse accepts the alias name, but ToString on a value with several names may return any
    ''' of them, so no logic should key on that text.
    ''' </summary>
    CO2MassFromF11 = CO2MassUsingF11
    HeatInputCO2 = HeatInputUsingCO2
    HeatInputO2Dry = HeatInputUsingO2Dry
    HeatInputO2Wet = HeatInputUsingO2Wet
    FCfactor = AnyFormulaUsingFcFactor
    FDfactor = AnyFormulaUsingFdFactor
    FW_WET = AnyFormulaUsingFwFactor
    Fc_CO2 = AnyFormulaUsingFcFactor
    Fc_NOx = AnyFormulaUsingFcFactor
    ''' <summary>
    ''' Fc_SO2 maps to SO2RateUsingCO2 (21), not to AnyFormulaUsingFcFactor (17) like the other Fc_
    ''' spellings.
    ''' </summary>
    Fc_SO2 = SO2RateUsingCO2
    Fd_CO2 = AnyFormulaUsingFdFactor
    Fd_NOx = AnyFormulaUsingFdFactor
    Fd_O2 = AnyFormulaUsingFdFactor
    Fd_SO2 = AnyFormulaUsingFdFactor
    FD_WET_WO_UBIASED_OXYGEN = AnyFormulaUsingFdFactor
    FC_WET_WO_UBIASED_OXYGEN = AnyFormulaUsingFcFactor
    ''' <summary>
    ''' UnitHIR is 0, the same as HeatInputUsingCO2, which is also the value an unset
    ''' FormulaCategory field holds.
    ''' </summary>
    UnitHIR = HeatInputUsingCO2
    O2DryHIR = HeatInputUsingO2Dry
End Enum

'''<remarks/>
<System.SerializableAttribute()>
Public Enum MonMethodCategory
    ''' <summary>
    ''' Numbered from 0 in order: AnyAD 0, Flow_CEM 24, LME 39.
    ''' </summary>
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
    CEMS
    MoistureCEM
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
    LME
    ' Further caller spellings; the queries treat them as matching nothing.
    Est_sorbent
    ''' <summary>
    ''' These members have no initializer, so they continue after LME, from Est_sorbent 40 up to
    ''' StackCorr2StdMET 55; a member added to the list above LME moves all of them.
    ''' </summary>
    FuelFlowFCM
    GasHeatInput
    GasOilAdjust
    HourlyHeatInputRate_HIT
    LMEImplicitReporting_SO2ppm_Flow
    MODC08
    MODC09
    MODC11
    Moisture_Manual
    NOxConcAndEquationsOr_NOxFlowAndFuelFlow
    PercentMonitorAvailability
    SO2ConcOnly
    SO2LTom7
    SO2PmassRateMEC_Annual
    StackCorr2StdMET
    ' Caller spellings of the members above.
    NOxMassRATO = NOxMass_CEM
    ''' <summary>
    ''' Flow, FlowRATO and StackFlowHourly all equal Flow_CEM (24), so a Select Case on Flow_CEM
    ''' also catches them.
    ''' </summary>
    FlowRATO = Flow_CEM
    Flow = Flow_CEM
    StackFlowHourly = Flow_CEM
    SO2 = SO2_any
    SO2Mass = SO2_any
    SO2Conc = SO2_CEM
    SO2ConcCEM = SO2_CEM
    SO2RateF23 = SO2_CEMF23
    SO2_EmissionsUsingF1andFlow = SO2_CEM
    SO2_EmissionsUsingF2andFlow = SO2_CEMF23
    SO2_EmissionsUsingF23andFlow = SO2_F23
    NOxEmissionRate = NOxRate_CEM
    TotalNOx = NOxRate_CEM
    NOxRATE = NOxRate_CEM
    TotalNOx_AE = NOxRate_AE
    NOxRateAE = NOxRate_AE
    RateAppendixE = NOxRate_AE
    ''' <summary>
    ''' NOxConcentration and NOxConc map to NOxMass_CEM (13), not to a rate member, while NOxRATE,
    ''' TotalNOx and NOxEmissionRate map to NOxRate_CEM (17).
    ''' </summary>
    NOxConcentration = NOxMass_CEM
    NOxMass = NOxMass_any
    NOxMassRate = NOxMass_any
    NOxConc = NOxMass_CEM
    CO2Mass = CO2_any
    MHV = CO2_CEM
    DHV = CO2_any
    HEAT = HI_any
    ''' <summary>
    ''' HeatInput maps to HI_ADCALC (5), whereas HEAT and UnitStackPipeHIRate map to HI_any (8), so
    ''' these spellings select different categories.
    ''' </summary>
    HeatInput = HI_ADCALC
    UnitStackPipeHIRate = HI_any
    Part75HIT = HI_CEM
    ARM_O2Rate = Moisture_Sensor
    Est_measuring = Moisture_Sensor
    Moisture = Moisture_Sensor
    StackFlowAndH2OValue = Moisture_Sensor
    F5_SpecialProceduresMode = Moisture_Sensor
    StackFlowMoistureO2 = Moisture_WetDryO2
    Est_O2CO2 = Moisture_WetDryO2
    MoistureFormula = Moisture_WetDryO2
    F5_DiluentProxy = Moisture_WetDryO2
    MethodEmployed = Moisture_Default
    MoistureDefault = Moisture_Default
    MoistureFromDefaults = Moisture_Default
    F5_DilCEM = Moisture_Default
    MoistureMeas = MoistureCEM
    Moisture_Measured = MoistureCEM
    MoistureCalc_H2OMonitor = Moisture_Sensor
    MoistureCalc_Wet_Dry_Basis_Method = Moisture_WetDryO2
    CEMMoisture_MeasuredValue = Moisture_Default
    CEMCO2 = CO2_CEM
    Calc_CO2 = CO2_CEM
    NOX_RATE = NOxRate_CEM
    SO2ppm_AND_CO2percent_AND_Flow_F1 = SO2_CEM
    SO2ppm_AND_CO2percent_AND_Flow_MeasF2 = SO2_CEM
    SO2PmassRateMEC = SO2_CEMF23
    SO2PmassRateMEC_AND_SO2PmassRateCEM = SO2_CEMF23
    SO2_MANUAL_Methods = SO2BypassData_MPC
    SO2_SORBTRAP_Methods = SO2BypassData_MPCFuelSpecific
    NOxRateWithUnmonitoredBypass = NOxBypassData_MER
    NOxMERForUnmonitoredStack = NOxBypassData_MER
    FuelSpecificNOxMERForUnmonitoredStack = NOxBypassData_MERFuelSpecific
    SO2R = SO2_CEM
    SO2RTom = SO2_CEMF23
    NO_APPENDIX_E_9_4 = SO2BypassData_MPC
    OP_RATE_CEMS = SO2BypassData_MPCFuelSpecific
    NO_APPENDIX_E_9_5 = NOxBypassData_MER
    MEASURED_HOURLY = NOxBypassData_MERFuelSpecific
    MEASURED_HOURLY_NO_FLOW = NOxBypassData_MPC
    LTFF_APPENDIX_D = NOxBypassData_MPCFuelSpecific
    GasRate = NOxRate_CEM
    FlowDCS = CO2_CEM
    FuelFlowID = CO2_AD
    FFacHIHODeriv_AppendixD = HI_CEM
    FFacHIStackEmissRateDeriv_BypassApproach = HI_any
    LMEAppEEndOfPipe = NOxRate_AE
    AMD = NOxRate_AE
    Est_AppendixD_SO2 = SO2_AD
    LMEAppE = SO2_AD
    SulfurDioxide = SO2_AD
    EqP19 = CO2_AD
    Est_gasline = AnyAD
    Est_gasline_Linearity = AnyAD
    FuelFlowAD = AnyAD
    FuelFlowAppD = AnyAD
    HourlyFuelFlow = AnyAD
    HourlyOilFlow = AnyAD
    MassFlowRate = AnyAD
    Est_gasline_F21 = HI_ADCALC
    FUEL_FLOW = SubstData_AnyFuelSpecific
    MonitoringMATSSUSDFlag = MATS_Any
    LEE = MATS_RequiresMW
    PMF_PMR = MATS_PM_CEM
    OP_BINS = SubstData_NLBOP
    SO2_F_Equation = SO2_F23
    SO2_Rate = SO2_CEMF23
    FuelFlowLTFF = LME
    FuelFlowDefaultGasOil = AnyAD
    FuelFlowMeasGas = AnyAD
    FuelFlowMeasOil = AnyAD
    NOx_UMB = NOxBypassData_MPC
    NOx_PBA = NOxBypassData_MPCFuelSpecific
End Enum

'''<remarks/>
<System.SerializableAttribute()>
Public Enum MonSysFilter
    ''' <summary>
    ''' none is 0 and so is Default, so an unset MonSysFilter argument or field means none.
    ''' </summary>
    none
    DisallowPB
    AllowOnlyPB
    ' Caller spellings of the members above.
    [Default] = none
End Enum

'''<remarks/>
<System.SerializableAttribute()>
Public Enum USPCustomConfiguration_Category
    ''' <summary>
    ''' Keys of CustomConfiguredItems_; SO2Conc here is 0 and unrelated to
    ''' MonMethodCategory.SO2Conc, which is an alias of SO2_CEM (20).
    ''' </summary>
    SO2Conc
    UseNonStandardSO2AnnualConcDataSubstitution
End Enum

'''<remarks/>
<System.SerializableAttribute()>
Public Enum USPCustomConfiguration_Data
    ''' <summary>
    ''' Undefined is 0, so it is what a new or unset value of this type holds.
    ''' </summary>
    Undefined
    FromMonPlan
    Standard
    UseAccuracyAssessmentPMAandHardCodedSO2DataSubstitution
    ExitWhenNoAnnualConcDataSubstitutionRoutineDefined
End Enum
