Namespace Lantarel.Breeze.DataImport
    ''' <summary>
    ''' Groups of hourly parameters. Each value is a multiple of 100, and the parameters of a group
    ''' are numbered inside its block of 100 (see HourlyParameterFunctions.GetParamGroupForParam).
    ''' </summary>
    Public Enum BreezeHourlyParameterGroupEnum
        Unknown = 0
        NOxppm = 100
        NOxRate = 200
        SO2ppm = 300
        SO2RateF23 = 400
        SO2RateCEM = 500
        Flow = 600
        CO2 = 700
        O2Dry = 800
        O2Wet = 900
        Moisture = 1000
        PM = 1100
        Gas = 1200
        Oil = 1300
        Unit = 1400
        Calibration = 1500
        FLOW_LBH_ = 1600
        OPACITY_PCT_ = 1700
        FuelFlowRate = 1800
        HeatInputOil = 1900
    End Enum

    ''' <summary>
    ''' Hourly parameters. The name is the item name's PARAM_SUBPARAM text (AssembleShortItemName,
    ''' ParseItemName), so every name has its own value: no aliases. Names from 5001 on belong to no
    ''' group of BreezeHourlyParameterGroupEnum.
    ''' </summary>
    Public Enum BreezeHourlyParameterEnum
        Unknown = 0

        ' NOxppm
        NOxppm_Bias = 101
        NOxppm_BiasFactor = 102
        NOxppm_CID = 103
        NOxppm_MID = 104
        NOxppm_PB_VMC = 105
        NOxppm_QACalStatusHighRange = 106
        NOxppm_QACalStatusLowRange = 107
        NOxppm_QAHrsIntoSUGracePeriodHighRange = 108
        NOxppm_QAHrsIntoSUGracePeriodLowRange = 109
        NOxppm_QAHrsSinceAnyCalHighRange = 110
        NOxppm_QAHrsSinceAnyCalLowRange = 111
        NOxppm_QAHrsSinceOnlineCalHighRange = 112
        NOxppm_QAHrsSinceOnlineCalLowRange = 113
        NOxppm_QAOpHrsSinceOnlineCalHighRange = 114
        NOxppm_QAOpHrsSinceOnlineCalLowRange = 115
        NOxppm_Sys2_CID = 116
        NOxppm_VMC = 117
        NOxppm_VMC_OtherStack = 118

        ' NOxRate
        NOxRate = 201
        NOxRate_AEParamStatus = 202
        NOxRate_Bias = 203
        NOxRate_Bias_PB = 204
        NOxRate_MDPStart = 205
        NOxRate_MID = 206
        NOxRate_MID_PB = 207
        NOxRate_PB_Bias = 208
        NOxRate_PB_MID = 209

        ' SO2ppm
        SO2ppm_Bias = 301
        SO2ppm_CID = 302
        SO2ppm_MDPStart = 303
        SO2ppm_MID = 304
        SO2ppm_QACalStatusHighRange = 305
        SO2ppm_QACalStatusLowRange = 306
        SO2ppm_QAHrsIntoSUGracePeriodHighRange = 307
        SO2ppm_QAHrsIntoSUGracePeriodLowRange = 308
        SO2ppm_QAHrsSinceAnyCalHighRange = 309
        SO2ppm_QAHrsSinceAnyCalLowRange = 310
        SO2ppm_QAHrsSinceOnlineCalHighRange = 311
        SO2ppm_QAHrsSinceOnlineCalLowRange = 312
        SO2ppm_QAOpHrsSinceOnlineCalHighRange = 313
        SO2ppm_QAOpHrsSinceOnlineCalLowRange = 314
        SO2ppm_Substitution = 315
        SO2ppm_VLSFuelTime = 316
        SO2ppm_VMC = 317

        ' SO2RateF23
        SO2RateF23_Time = 401

        ' SO2RateCEM
        SO2RateCEM_Time = 501

        ' Flow
        Flow_Bias = 601
        Flow_CID = 602
        Flow_MDPStart = 603
        Flow_MID = 604
        Flow_QACalStatus = 605
        Flow_QAHrsIntoSUGracePeriodCal = 606
        Flow_QAHrsIntoSUGracePeriodIntfCheck = 607
        Flow_QAHrsSinceAnyCal = 608
        Flow_QAHrsSinceOnlineCal = 609
        Flow_QAHrsSinceOnlineIntfCheck = 610
        Flow_QAIntfCheckStatus = 611
        Flow_QAOpHrsSinceOnlineCal = 612
        Flow_VMC = 613

        ' CO2
        CO2_CID = 701
        CO2_MDPStart = 702
        CO2_MID = 703
        CO2_PB_CID = 704
        CO2_PB_PCT_ = 705
        CO2_PB_VMC = 706
        CO2_PCT = 707
        CO2_PCT_ = 708
        CO2_PCT_BYPASS = 709
        CO2_QACalStatus = 710
        CO2_QACalStatusLowRange = 711
        CO2_QAHrsIntoSUGracePeriod = 712
        CO2_QAHrsIntoSUGracePeriodLowRange = 713
        CO2_QAHrsSinceAnyCal = 714
        CO2_QAHrsSinceAnyCalLowRange = 715
        CO2_QAHrsSinceOnlineCal = 716
        CO2_QAHrsSinceOnlineCalLowRange = 717
        CO2_QAOpHrsSinceOnlineCal = 718
        CO2_QAOpHrsSinceOnlineCalLowRange = 719
        CO2_TONSMMBTU_CALC_RATE = 720
        CO2_TONSMMBTU_RATE_BYPASS = 721
        CO2_VMC = 722

        ' O2Dry
        O2_MDPStart = 801
        O2Dry_CID = 802
        O2Dry_MID = 803
        O2Dry_PB_CID = 804
        O2Dry_PB_VMC = 805
        O2Dry_QACalStatus = 806
        O2Dry_QACalStatusLowRange = 807
        O2Dry_QAHrsIntoSUGracePeriod = 808
        O2Dry_QAHrsIntoSUGracePeriodLowRange = 809
        O2Dry_QAHrsSinceAnyCal = 810
        O2Dry_QAHrsSinceAnyCalLowRange = 811
        O2Dry_QAHrsSinceOnlineCal = 812
        O2Dry_QAHrsSinceOnlineCalLowRange = 813
        O2Dry_QAOpHrsSinceOnlineCal = 814
        O2Dry_QAOpHrsSinceOnlineCalLowRange = 815
        O2Dry_VMC = 816
        O2Dry_VMC_OtherStack = 817

        ' O2Wet
        O2Wet_CID = 901
        O2Wet_MID = 902
        O2Wet_PB_CID = 903
        O2Wet_PB_VMC = 904
        O2Wet_QACalStatus = 905
        O2Wet_QACalStatusLowRange = 906
        O2Wet_QAHrsIntoSUGracePeriod = 907
        O2Wet_QAHrsIntoSUGracePeriodLowRange = 908
        O2Wet_QAHrsSinceAnyCal = 909
        O2Wet_QAHrsSinceAnyCalLowRange = 910
        O2Wet_QAHrsSinceOnlineCal = 911
        O2Wet_QAHrsSinceOnlineCalLowRange = 912
        O2Wet_QAOpHrsSinceOnlineCal = 913
        O2Wet_QAOpHrsSinceOnlineCalLowRange = 914
        O2Wet_VMC = 915
        O2Wet_VMC_OtherStack = 916

        ' Moisture
        Moisture_CID = 1001
        Moisture_MDPStart = 1002
        Moisture_MID = 1003
        Moisture_VMC = 1004

        ' PM
        PMmgscm_CID = 1101
        PMmgscm_MDPStart = 1102
        PMmgscm_MID = 1103
        PMmgscm_VMC = 1104

        ' Gas
        Gas_AEParamStatus = 1201
        Gas_FcFactor = 1202
        Gas_FdFactor = 1203
        Gas_FlowVMC = 1204
        Gas_GCV = 1205
        Gas_GCVSource = 1206
        Gas_MDPStart = 1207
        Gas_MID = 1208
        Gas_SO2DefaultRate = 1209
        Gas_Sulfur = 1210
        Gas_SulfurSource = 1211
        Gas_Time = 1212
        Gas_UncertifiedFlowVMC = 1213

        ' Oil
        Oil_AEParamStatus = 1301
        Oil_Density = 1302
        Oil_DensitySource = 1303
        Oil_FcFactor = 1304
        Oil_FdFactor = 1305
        Oil_GCV = 1306
        Oil_GCV_30006 = 1307
        Oil_GCVCode_30007 = 1308
        Oil_GCVSource = 1309
        Oil_MassFlow_30002 = 1310
        Oil_MassFlowVMC = 1311
        Oil_MDPStart = 1312
        Oil_MID = 1313
        Oil_Sulfur = 1314
        Oil_SulfurSource = 1315
        Oil_Time = 1316
        Oil_Time_30001 = 1317
        Oil_VolFlowUOM = 1318
        Oil_VolFlowVMC = 1319

        ' Unit
        Unit_Bin = 1401
        Unit_FcFactor = 1402
        Unit_FdFactor = 1403
        Unit_FlowBypass = 1404
        Unit_Fuel = 1405
        Unit_FwFactor = 1406
        Unit_HeatInputRate_MID = 1407
        Unit_HIRate = 1408
        Unit_HIRateFormulaID = 1409
        Unit_HIRateMID = 1410
        Unit_Load = 1411
        Unit_MATSLoad = 1412
        Unit_MATSSUSDFlag = 1413
        Unit_NOxBypass = 1414
        Unit_NOxControlStatus = 1415
        UNIT_OP_TIME = 1416
        Unit_OpBin = 1417
        UNIT_OPTIME = 1418
        Unit_SO2Bypass = 1419
        Unit_SO2ControlStatus = 1420
        Unit_Time = 1421
        Unit_TTTTLimit = 1422
        Unit_TTTTStart = 1423

        ' Calibration
        Calibration_Exclude = 1501
        Calibration_InjOffset = 1502

        ' FLOW_LBH_
        FLOW_LBH_ = 1601

        ' OPACITY_PCT_
        OPACITY_PCT_ = 1701

        ' Caller spellings outside the groups
        AdjCo2h = 5001
        AdjO2H = 5002
        AppendixEParameterStatusCode_Gas = 5003
        AppendixEParameterStatusCode_Oil = 5004
        AVGSPEED = 5005
        BreezeCO2VolumePercentWet = 5006
        BypassFlowTWF21001 = 5007
        BypassFlowTWF21004 = 5008
        cFc = 5009
        cFd = 5010
        cFormulaIDHeatInput = 5011
        cFw = 5012
        cHourlyUnitBypassHour = 5013
        CID_Default = 5014
        CID_FlowStackTotal = 5015
        CID_Primary = 5016
        CID_Reserve1 = 5017
        CID_Secondary = 5018
        CID_Tertiary = 5019
        cLoad = 5020
        cMATSLoad = 5021
        cNotDefined = 5022
        CO2B = 5023
        Co2bias = 5024
        CO2CID = 5025
        CO2CNC = 5026
        Co2Conc_PercentDryVol_CalculatedQuality_VMC24001 = 5027
        Co2Conc_PercentDryVol_ControlledValid_DilutionCalStatus_VMC24012 = 5028
        Co2Conc_PercentDryVol_QualifierCalStatus_VMC24007 = 5029
        CO2Concentration = 5030
        CO2ConcM2 = 5031
        CO2ConcM3 = 5032
        CO2M = 5033
        Co2Mass_ton_QA_VMC24005 = 5034
        CO2massStack = 5035
        CO2oF_FlowFfactor = 5036
        CO2oF_StdFfactor = 5037
        CO2rF_FlowFfactor = 5038
        CO2rF_StdFfactor = 5039
        CO2VolumePercentWet = 5040
        CO2VolumePercentWetAnalyzerID = 5041
        CO2VolumePercentWetBypassAnalyzerID = 5042
        CO2VolumePercentWetMonitoringSystemID = 5043
        CombustionHeatInput = 5044
        cUnitFuelCodeHIC = 5045
        cUnitHeatInputOfMEC = 5046
        cUnitHgRemovalBypass = 5047
        cUnitNOxRemovalBypass = 5048
        cUnitSO2MassRemovalBypass = 5049
        cUnitStartTime = 5050
        DilutionFlow = 5051
        DilutionFlowTWF21004 = 5052
        Fc_30014 = 5053
        Fd30013 = 5054
        FilterDP = 5055
        FlowConc_SCF_CalculatedQuality_VMC23001 = 5056
        FlowConc_SCF_ControlledValid_InterferenceCalStat_VMC23011 = 5057
        FlowConc_SCF_QualifierCalStatus_VMC23006 = 5058
        FlowRate = 5059
        FlowRateCodeBiasAdjustmentFactor = 5060
        FlowRateCodeComponentId = 5061
        FlowRateCodeMonitoringSystemId = 5062
        FlowRateCodeScfhTimes1000 = 5063
        FromUnits_MATSLoad = 5064
        FromUnits_MATSSUSDFlag = 5065
        fuelFeedRate = 5066
        FuelFlow_DCS_A_SCFH = 5067
        FuelFlow_DCS_B_SCFH = 5068
        FuelFlowFfactor = 5069
        FuelOpTime_Gas = 5070
        FuelOpTime_Oil = 5071
        GasAESumStatus = 5072
        GasEmissStdFfactor = 5073
        GasFc = 5074
        GasFd = 5075
        GasFF_UncertifiedGCVQualifiedGas_SCFH = 5076
        GasFF_UncertifiedGCVQualifiedGas_SCFH_tentative = 5077
        GasFFactor_F = 5078
        GasFFactor_Fc = 5079
        GasFFOpTime_UncertifiedGCVQualifiedGas_Hr = 5080
        GasFlowRate = 5081
        GasFlowRateUncertified = 5082
        GasFlowSurrogate = 5083
        GasFuelFlowActualVolume = 5084
        GasFuelTimeUsage = 5085
        GasGCV = 5086
        GasGCVCode = 5087
        GasGCVSourceOfDataCode = 5088
        GasMID = 5089
        GasSO2_DefaultSO2Rate = 5090
        GasSO2_SulfurContent = 5091
        GasSO2_SulfurContentSOD = 5092
        GasSO2DefaultEmissionRate = 5093
        GasSulfurContent = 5094
        GasSulfurContentSourceOfDataCode = 5095
        GasUsage = 5096
        GrossMissCO2Calc = 5097
        GrossMissFFactorCalc = 5098
        GrossMissO2DryCalc = 5099
        GrossMissO2WetCalc = 5101
        GrossMissSO2Calc = 5102
        GrossUnitLoad = 5103
        H2OPCT = 5104
        HEAD_FLOW_PRESSURE_ = 5105
        HeatInput_BypassStackStatus = 5106
        HFrate = 5107
        Hgrate = 5108
        HourlyGrossLoad = 5109
        Hr_FlowStackFlowReference = 5110
        Hr_FlowStackFlowSystemID = 5111
        Hr_OpTime = 5112
        Load = 5113
        LoadLevel = 5114
        MainGasFlow = 5115
        MID_30005 = 5116
        Mon_Time = 5117
        MonitoringSystemID_Gas = 5118
        MonitoringSystemID_Oil = 5119
        None = 5120
        NOX_LBH = 5121
        NOX_PB_LBH_ = 5122
        NOxAddonControlStatus = 5123
        NOXB = 5124
        NOxCID = 5125
        NOXCNC = 5126
        NOxConcentration = 5127
        NoxConcRate_LBPerHour_CalculatedQuality_VMC20001 = 5128
        NoxConcRate_LBPerHour_ControlledValid_DilutionCalStatus_VMC20013 = 5129
        NoxConcRate_LBPerHour_QualifierCalStatus_VMC20008 = 5130
        NOxLoad_SO2LoadAddOnUsed = 5131
        NOXM = 5132
        NoxMass_lb_QA_VMC20006 = 5133
        NOXR_LBSMMBTU_CALC_RATE = 5134
        NOXR_LBSMMBTU_RATE_BYPASS = 5135
        NOxRateLBHRMonitoringSystemID = 5136
        NOxStack_UMB_InUse = 5137
        NOxUnmonitoredBypassInUse = 5138
        O2_PB_PCT_ = 5139
        O2_PCT_ = 5140
        O2B = 5141
        O2Bias = 5142
        O2CNC = 5143
        O2Conc_PercentDryVol_CalculatedQuality_VMC26001 = 5144
        O2Conc_PercentDryVol_ControlledValid_DilutionCalStatus_VMC26011 = 5145
        O2Conc_PercentDryVol_QualifierCalStatus_VMC26006 = 5146
        O2ConcM2 = 5147
        O2ConcM3 = 5148
        O2ConcWet_PercentWetVol_CalculatedQuality_VMC27001 = 5149
        O2ConcWet_PercentWetVol_ControlledValid_DilutionCalStatus_VMC27011 = 5150
        O2ConcWet_PercentWetVol_QualifierCalStatus_VMC27006 = 5151
        O2DryCID = 5152
        O2DryConcentration = 5153
        O2M = 5154
        O2Mass_lb_QA_VMC26004 = 5155
        O2MassWet_lb_QA_VMC27004 = 5156
        O2WCNC = 5157
        O2WetCID = 5158
        O2WetConcentration = 5159
        OilAESumStatus = 5160
        OilDensity = 5161
        OilDensity_30008 = 5162
        OilDensityCode_30009 = 5163
        OilDensitySourceOfDataCode = 5164
        OilEmissStdFfactor = 5165
        OilFFactor_F = 5166
        OilFFactor_Fc = 5167
        OilFlow = 5168
        OilFlowUOM_30004 = 5169
        OilFlowVolumetric_30003 = 5170
        OilFuelFlowActualMass = 5171
        OilFuelFlowActualVolume = 5172
        OilFuelTimeUsage = 5173
        OilGCV = 5174
        OilGCVSourceOfDataCode = 5175
        OilMassFlow = 5176
        OilSO2_SulfurContent_30010 = 5177
        OilSO2_SulfurContentSODCode_30011 = 5178
        OilSulfurContent = 5179
        OilSulfurContentSourceOfDataCode = 5180
        OP_TIME = 5181
        Opacity = 5182
        OperatingTime = 5183
        OperatingTime_PercentLoad = 5184
        OpTime = 5185
        OpTime_DCS_hr = 5186
        OpTime_hr = 5187
        PercentLoad_BypassStackStatus = 5188
        PMCNC = 5189
        SampleFlow = 5190
        SO2_Addon_Control_Status = 5191
        SO2_BiasAdjFactor = 5192
        SO2_CID = 5193
        SO2_LBH = 5194
        SO2_LBSMMBTU_CALC_RATE = 5195
        SO2_LBSMMBTU_RATE_BYPASS = 5196
        SO2_MID = 5197
        SO2_PmassRateCEM = 5198
        SO2_PmassRateF23 = 5199
        SO2_VMC = 5201
        SO2BypassStack_Hourly = 5202
        SO2CID = 5203
        SO2CNC = 5204
        SO2Concentration = 5205
        SO2Mass_CEM_Time = 5206
        SO2Mass_HIT_HIT_F_23_Time = 5207
        SO2massStack = 5208
        SO2Rate = 5209
        So2Rate_LBPerHour_CalculatedQuality_VMC22001 = 5210
        So2Rate_LBPerHour_ControlledValid_DilutionCalStatus_VMC22012 = 5211
        So2Rate_LBPerHour_QualifierCalStatus_VMC22007 = 5212
        StackGasTemperature = 5213
        TEMPERATURE_ = 5214
        TEMPERATURE_PB_ = 5215
        ThermalOutput = 5216
        totalHeatInputPEFC = 5217
        TTTT_Constant = 5218
        TTTT_Date = 5219
        UnitFcFactorCode = 5220
        UnitFdFactorCode = 5221
        UnitFuelTypeCode = 5222
        UnitOperatingCode = 5223
        UnitOperatingTime = 5224
        UnitOperationHours_Hours_CalculatedQuality_UnitOpTime_VMC1001 = 5225
        UnmonitoredBypassStkFlowLb = 5226
        UseMonSysSameAsOpTime = 5227
        VeryLowSulfurFuel_Day = 5228
        VolumetricFlow_HeatInputBasedSpan = 5229
        VolumetricFlow_LoadBasedSpan = 5230
    End Enum

End Namespace
