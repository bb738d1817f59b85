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
    ''' Hourly parameters. The first name of a value is the item name's PARAM_SUBPARAM text
    ''' (AssembleShortItemName, ParseItemName); the caller spellings at the end name the member of
    ''' the same meaning. Names from 5001 on belong to no group of BreezeHourlyParameterGroupEnum.
    ''' </summary>
    Public Enum BreezeHourlyParameterEnum
        Unknown = 0

        ' NOxppm
        NOxppm_Bias = 101
        NOxppm_MDPStart = 102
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

        ' NOxRate
        NOxRate = 201
        NOxRate_AEParamStatus = 202
        NOxRate_Bias = 203
        NOxRate_MDPStart = 205
        NOxRate_MID = 206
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
        CO2_PB_VMC = 706
        CO2_PCT = 707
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
        Oil_GCVSource = 1309
        Oil_MassFlowVMC = 1311
        Oil_MDPStart = 1312
        Oil_MID = 1313
        Oil_Sulfur = 1314
        Oil_SulfurSource = 1315
        Oil_Time = 1316
        Oil_VolFlowUOM = 1318
        Oil_VolFlowVMC = 1319

        ' Unit
        Unit_Bin = 1401
        Unit_FcFactor = 1402
        Unit_FdFactor = 1403
        Unit_FlowBypass = 1404
        Unit_Fuel = 1405
        Unit_FwFactor = 1406
        Unit_HIRate = 1408
        Unit_HIRateFormulaID = 1409
        Unit_HIRateMID = 1410
        Unit_Load = 1411
        Unit_MATSLoad = 1412
        Unit_MATSSUSDFlag = 1413
        Unit_NOxBypass = 1414
        Unit_NOxControlStatus = 1415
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

        ' Caller spellings outside the groups: things this version does not import
        Co2Mass_ton_QA_VMC24005 = 5034
        cUnitHgRemovalBypass = 5047
        GasFF_UncertifiedGCVQualifiedGas_SCFH_tentative = 5077
        HEAD_FLOW_PRESSURE_ = 5105
        HeatInput_BypassStackStatus = 5106
        Mon_Time = 5117
        NoxMass_lb_QA_VMC20006 = 5133
        O2Mass_lb_QA_VMC26004 = 5155
        O2MassWet_lb_QA_VMC27004 = 5156
        PercentLoad_BypassStackStatus = 5188
        UseMonSysSameAsOpTime = 5227
        VolumetricFlow_HeatInputBasedSpan = 5229
        VolumetricFlow_LoadBasedSpan = 5230

        ' Caller spellings of the members above: the unit's load, ...
        GrossUnitLoad = Unit_Load
        HourlyGrossLoad = Unit_Load
        Load = Unit_Load
        ThermalOutput = Unit_Load
        ' ... a monitor's hourly component ID (014's calibration checks), ...
        AVGSPEED = Flow_CID
        CO2CNC = CO2_CID
        H2OPCT = Moisture_CID
        NOXCNC = NOxppm_CID
        O2CNC = O2Dry_CID
        O2WCNC = O2Wet_CID
        PMCNC = PMmgscm_CID
        SO2CNC = SO2ppm_CID
        ' ... a main (M) or bypass (B) stack monitor's value and code, ...
        CO2B = CO2_PB_VMC
        CO2M = CO2_VMC
        NOXB = NOxppm_PB_VMC
        NOXM = NOxppm_VMC
        O2B = O2Dry_PB_VMC
        O2M = O2Dry_VMC
        ' ... and the gas flow measured with an uncertified GCV, which stands in for the certified
        ' flow (the loader takes one of FLOWVMC and UNCERTIFIEDFLOWVMC), and the gas's time.
        GasFF_UncertifiedGCVQualifiedGas_SCFH = Gas_UncertifiedFlowVMC
        GasFlowSurrogate = Gas_UncertifiedFlowVMC
        GasFFOpTime_UncertifiedGCVQualifiedGas_Hr = Gas_Time
        ' An oil's time, mass flow, GCV and GCV code under their parameter codes (008's Appendix D).
        Oil_Time_30001 = Oil_Time
        Oil_MassFlow_30002 = Oil_MassFlowVMC
        Oil_GCV_30006 = Oil_GCV
        Oil_GCVCode_30007 = Oil_GCVSource
        ' 008's other spellings of a group's items: NOx bias, the bypass (PB) stack's NOx and O2
        ' VMCs, NOx rate MID and bias, the unit's heat input rate MID and its op bins.
        NOxppm_BiasFactor = NOxppm_Bias
        NOxppm_VMC_OtherStack = NOxppm_PB_VMC
        O2Dry_VMC_OtherStack = O2Dry_PB_VMC
        O2Wet_VMC_OtherStack = O2Wet_PB_VMC
        NOxRate_Bias_PB = NOxRate_PB_Bias
        NOxRate_MID_PB = NOxRate_PB_MID
        Unit_HeatInputRate_MID = Unit_HIRateMID
        Unit_OpBin = Unit_Bin
    End Enum

End Namespace
