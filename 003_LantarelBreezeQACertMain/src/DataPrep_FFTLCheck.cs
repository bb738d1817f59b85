/*
 * Builds a quarterly fuel flow-to-load check result from a baseline fuel flow-to-load test and a
 * quarter of hourly report series. CreateFFTLCheck validates its inputs.
 * FindFuelFlowToLoadData_ForCheck then folds the report series into per-hour rate, MODC and load
 * series, fills a percent error series through CalculateErrorValues, and adds low-load, ramping
 * and co-fire flags through DataPrep_FFTLCommon. FuelFlowToLoadFromData reads those series back by
 * the keys AssembleFFTLDataKey builds, counts used and excluded hours, and averages the error and
 * the load. FuelFlowToLoadLimit turns the average load into the allowed error limit that decides
 * pass or fail. Builder and summary must be given the same ORIS code, unit/pipe id and system fuel
 * code, or the key lookups find nothing.
 */
using Lantarel.Breeze.JsonMonPlan;
using Lantarel.Breeze.JsonQA;
using Lantarel.Common.General;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Lantarel.Breeze.QACertMain
{
    /// <summary>
    /// Functions and subroutines to prepare data for test qualification activities related to testing calculated fuel flow ratios to load.
    /// </summary>
    public static class DataPrep_FFTLCheck
    {
        //NOTE: these decimals should all be even numbers, for easier implementation in
        //the stored procedures in the data importing tasks.
        private const decimal cintLimitHeatRateRaise = 10;
        /// <summary>
        /// Percent error limit FuelFlowToLoadLimit returns when the average load is not above the
        /// threshold for its units, or the units are neither MLBH, K_LBH nor TONHR; loads above the
        /// threshold get the tighter limit of 10 declared above.
        /// </summary>
        private const decimal cintLimitHeatRateLower = 15;
        /// <summary>
        /// Average load threshold for MLBH units: an average of 60 is above it and gets the limit
        /// of 10, while 50 or 40 gets 15.
        /// </summary>
        private const decimal cintLimitLb_Lb = 50;
        /// <summary>
        /// Average load threshold for K_LBH units: an average of 600 gets the limit of 10, while
        /// exactly 500 gets 15.
        /// </summary>
        private const decimal cintLimitKlbs_Klbs = 500;

        /// <summary>
        /// assembles the base keys used for the data dictionaries that hold system data for the various functions
        /// <para>BASED ON: cmdDataPrep_FFTL_clsData.fun_AssembleFFTLDataKey </para>
        /// </summary>
        public static string AssembleFFTLDataKey(int oris, string uspID, SystemFuelCodeType systemFuel, FuelFlowToLoadParamEnum dataParameter)
        {
            // Joins the ORIS code, the unit/pipe id and the upper-cased enum names with dots after
            // an FFTL: prefix; for ORIS 123, unit/pipe "1" and LoadValue the key is
            // FFTL:123.1.<fuel name>.LOADVALUE. The dictionary builder and FuelFlowToLoadFromData
            // both go through this method, so renaming an enum member changes the keys on both
            // sides together.
            return string.Format("FFTL:{0}.{1}.{2}.{3}", oris, uspID, systemFuel.ToString().ToUpper(), dataParameter.ToString().ToUpper());
        }

        /// <summary>
        /// Sets up the FFTL test data and the Error dpas.
        /// <para>BASED ON: cmdDataPrep_FFTL_clsCheck.fun_CreateFFTLCheck</para>
        /// </summary>
        public static TestSummary CreateFFTLCheck(MonitoringPlan mpMonPlan, IUnitStackPipe uspUnitPipe, string MID, TestSummary baseSummary, DPADictionary dpaReportData, out DPADictionary dpadFFTLData, bool excludeCoFire = true, bool excludeRamping = true, bool excludeLowLoad = true)
        {
            // Stays null through every failed check, so each early return hands the caller a null
            // test.
            TestSummary functionReturnValue = null;
            // The out dictionary is cleared first, so it is null on every return before the series
            // are built; once built it keeps them even if a later step fails and the method
            // returns null.
            dpadFFTLData = null;

            if (mpMonPlan == null) {
                MessageRaising.RaiseMessage(SeverityLevel.Critical, "BQAM-0191", "Cannot create Fuel Flow-to-Load Test without a monitoring plan.");
                return functionReturnValue;
            }
            if (uspUnitPipe == null) {
                MessageRaising.RaiseMessage(SeverityLevel.Critical, "BQAM-0263", "Cannot create Fuel Flow-to-Load Test without unit/pipe data.");
                return functionReturnValue;
            }

            // The system must be found on the unit/pipe by MID and be a fuel system of type
            // FLOWHEAT, FLOWRATE or WAF; any other type ends the run with a critical message.
            IMonitoringSystem dmsSystem = uspUnitPipe.FindMonSystem_(MID);
            if (dmsSystem == null) {
                MessageRaising.RaiseMessage(SeverityLevel.Critical, "BQAM-0192", "Cannot create Fuel Flow-to-Load Test without a fuel monitoring system in the monitoring plan.");
                return functionReturnValue;
            }
            if ((dmsSystem.SystemTypeCode != SystemTypeCodeType.FLOWHEAT) && (dmsSystem.SystemTypeCode != SystemTypeCodeType.FLOWRATE) && (dmsSystem.SystemTypeCode != SystemTypeCodeType.WAF)) {
                MessageRaising.RaiseMessage(SeverityLevel.Critical, "BQAM-0193", string.Format("Cannot create Fuel Flow-to-Load Test for '{0}' non-fuel monitoring system.", dmsSystem.SystemTypeCode.ToString()));
                return functionReturnValue;
            }

            if (baseSummary == null) {
                MessageRaising.RaiseMessage(SeverityLevel.Critical, "BQAM-0195", "Cannot create Fuel Flow-to-Load Test without baseline data.");
                return functionReturnValue;
            }
            // Only a baseline test of type FFL can feed the quarterly check.
            if (baseSummary.TestTypeCode != TestTypeCodeType.FFL) {
                MessageRaising.RaiseMessage(SeverityLevel.Critical, "BQAM-0196", string.Format("Cannot create Fuel Flow-to-Load Test with non-baseline '{0}' test.", baseSummary.TestTypeCode.ToString()));
                return functionReturnValue;
            }
            // Null ids compare as empty strings, so a baseline and a system that both lack an id
            // count as matching.
            if ((baseSummary.MonitoringSystemId ?? "") != (dmsSystem.MonitoringSystemId ?? "")) {
                MessageRaising.RaiseMessage(SeverityLevel.Critical, "BQAM-0197", string.Format("Cannot create Fuel Flow-to-Load Test for monitoring system '{0}' with baseline data from another system '{1}'.", dmsSystem.MonitoringSystemId, baseSummary.MonitoringSystemId));
                return functionReturnValue;
            }
            // An empty baseline list raises only a warning, but it still stops the run because
            // there is no reference ratio to test against.
            if (baseSummary.FuelFlowToLoadBaselineData.Count == 0) {
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0198", string.Format("Cannot create Fuel Flow-to-Load Test; No baseline data is provided in test '{0}' for monitoring system '{1}'.", baseSummary.TestNumber, baseSummary.MonitoringSystemId));
                return functionReturnValue;
            }
            // Extra baselines are not fatal: a message is raised and processing continues with
            // element 0 only.
            if (baseSummary.FuelFlowToLoadBaselineData.Count > 1) {
                MessageRaising.RaiseMessage(SeverityLevel.Email, "BQAM-0199", string.Format("Fuel Flow-to-Load Baseline data provided in test '{0}' for monitoring system '{1}' has {2} baselines, only the first baseline will be used.", baseSummary.TestNumber, baseSummary.MonitoringSystemId, baseSummary.FuelFlowToLoadBaselineData.Count));
            }
            Lantarel.Breeze.JsonQA.FuelFlowToLoadBaseline baseData = baseSummary.FuelFlowToLoadBaselineData[0];
            if (baseData == null) {
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0200", string.Format("Cannot create Fuel Flow-to-Load Test; Invalid typecast for baseline data in test '{0}' for monitoring system '{1}'.", baseSummary.TestNumber, baseSummary.MonitoringSystemId));
                return functionReturnValue;
            }
            if (dpaReportData == null) {
                MessageRaising.RaiseMessage(SeverityLevel.Critical, "BQAM-0201", "Cannot create Fuel Flow-to-Load Test; quarterly report data missing.");
                return functionReturnValue;
            }

            //--  build the arrays of quarterly report data
            dpadFFTLData = FindFuelFlowToLoadData_ForCheck(mpMonPlan, uspUnitPipe, MID, baseSummary, dpaReportData);
            // The inputs have already passed the same checks inside
            // FindFuelFlowToLoadData_ForCheck, so a null here comes from its report data setup
            // step.
            if (dpadFFTLData == null) {
                MessageRaising.RaiseMessage(SeverityLevel.Critical, "BQAM-0202", "Cannot create Fuel Flow-to-Load Test; error correlating quarterly report data.");
                return functionReturnValue;
            }
            // Evaluation starts at the later of the baseline test's end hour and the begin date of
            // the built series, so hours before a mid-quarter baseline are skipped; with no end
            // hour the whole series is evaluated.
            DateTime dtmStartEval = (baseSummary.EndDateHour_.HasValue && baseSummary.EndDateHour_.GetValueOrDefault() > dpadFFTLData.FirstItem.BeginDate ? baseSummary.EndDateHour_.GetValueOrDefault() : dpadFFTLData.FirstItem.BeginDate);

            //--  get the summary from the FFTL data
            //--  since the TestSummary class (a typical struct) used for DB import/export doesn't allow nullable data in VB classic, but does in C#,
            //--  the best way to keep track of things is with a nullable struct.
            FuelFlowToLoadDataSummary? funFFTLSummary = FuelFlowToLoadFromData(dpadFFTLData, mpMonPlan.OrisCode, uspUnitPipe.Id_, dmsSystem.FuelCode, excludeCoFire, excludeRamping, excludeLowLoad, dtmStartEval);
            // The summary is null only when the dictionary is missing, lacks one of the needed
            // keys, or holds a series of the wrong type.
            if (!funFFTLSummary.HasValue) {
                MessageRaising.RaiseMessage(SeverityLevel.Halt, "BQAM-0203", "Cannot create Fuel Flow-to-Load Test; error calculating summary data.");
                return functionReturnValue;
            }

            //--  find the fuel flow-to-load limit percentage
            MonitoringLoadData mldLoad = null;
            decimal? decLimitMax = null;
            // The load record in effect at the end of the first series supplies the load units; no
            // record, or NONE units, leaves the limit null.
            mldLoad = uspUnitPipe.FindMonitorLoad_(dpadFFTLData.FirstItem.EndDate);
            if ((mldLoad != null) && (mldLoad.MaximumLoadUnitsOfMeasureCode != MaximumLoadUnitsOfMeasureCodeType.NONE)) {
                MaximumLoadUnitsOfMeasureCodeType limitUnits = mldLoad.MaximumLoadUnitsOfMeasureCode;
                decLimitMax = FuelFlowToLoadLimit(funFFTLSummary.Value.AverageUsedLoad, limitUnits);
            }
            // A missing limit is fatal only when some hours were used; with zero used hours
            // AverageUsedLoad is null, and the result code below is decided without the limit.
            if (!decLimitMax.HasValue && funFFTLSummary.Value.HoursUsed > 0) {
                MessageRaising.RaiseMessage(SeverityLevel.Halt, "BQAM-0204", "Cannot create Fuel Flow-to-Load Test; Unable to determine Fuel Flow-to-Load error limit.");
                return functionReturnValue;
            }

            //--  build the summary
            FuelFlowToLoadDataSummary dataSummary = funFFTLSummary.Value;
            // Only unit, test type, system and first date of the quarter are set here; the test
            // number below reads Year and Quarter from this object after FirstDateInQuarter_ has
            // been set.
            Lantarel.Breeze.JsonQA.TestSummary funTest = new Lantarel.Breeze.JsonQA.TestSummary {
                UnitId = uspUnitPipe.Id_,
                TestTypeCode = TestTypeCodeType.FFLQ,
                MonitoringSystemId = dmsSystem.MonitoringSystemId,
                FirstDateInQuarter_ = dpaReportData.FirstItem.BeginDate,
            };
            // Test number format is <system id>-FFL<fuel><year>Q<quarter>.
            funTest.TestNumber = string.Format("{0}-FFL{1}{2}Q{3}", dmsSystem.MonitoringSystemId, dmsSystem.FuelCode_, funTest.Year, funTest.Quarter);

            //--  test result code is either exempt, abort, fail, or pass based on data returned from the calculations above.
            //--  assurance error is not applicable to this test type
            if (dataSummary.HoursUsed < 168) {
                // Fewer than 168 used hours can neither pass nor fail: with no baseline end hour
                // the result is EXPROTRPA; if used plus all excluded hours reach 168 it is AB,
                // e.g. 150 used + 10 co-fire + 5 ramping + 5 low-load = 170; otherwise it is
                // RFRPER.
                if (!baseSummary.EndDateHour_.HasValue) {
                    funTest.TestResultCode = TestSummaryTestResultCodeType.EXPROTRPA;
                } else if ((dataSummary.HoursUsed + dataSummary.CoFireExclusionCount + dataSummary.RampingExclusionCount + dataSummary.LowLoadExclusionCount) >= 168) {
                    funTest.TestResultCode = TestSummaryTestResultCodeType.AB;
                } else {
                    funTest.TestResultCode = TestSummaryTestResultCodeType.RFRPER;
                }
            } else {
                // With 168 or more used hours the average percent error is compared with the limit
                // inclusively: 10.0 against a limit of 10 passes, 10.1 fails.
                if (dataSummary.AverageDifference.GetValueOrDefault() <= decLimitMax.GetValueOrDefault()) {
                    funTest.TestResultCode = TestSummaryTestResultCodeType.PASD;
                } else {
                    funTest.TestResultCode = TestSummaryTestResultCodeType.FLD;
                }
            }
            // The remaining fields get fixed values: initial test reason, empty comment, component
            // and description, NA span, and no begin or end date, hour or minute.
            funTest.TestReasonCode = TestReasonCodeType.INITL;
            funTest.TestComment = "";
            funTest.ComponentId = "";
            funTest.SpanScaleCode = SpanScaleCodeType.NA;
            funTest.TestDescription = "";
            funTest.BeginDate = null;
            funTest.BeginHour = null;
            funTest.BeginMinute = null;
            funTest.EndDate = null;
            funTest.EndHour = null;
            funTest.EndMinute = null;
            funTest.GracePeriodIndicator = Lantarel.Breeze.JsonQA.TristateIndicator.NO;

            // The check record explains how the result was reached; which fields it carries
            // depends on the result code chosen above.
            Lantarel.Breeze.JsonQA.FuelFlowToLoadCheck testCheck = new Lantarel.Breeze.JsonQA.FuelFlowToLoadCheck();
            switch (funTest.TestResultCode) {
                case TestSummaryTestResultCodeType.AB:
                case TestSummaryTestResultCodeType.RFRPER:
                    // AB and RFRPER carry basis BLHR with no average and no hours used; only AB
                    // also reports the exclusion counts, each left null when zero.
                    testCheck.TestBasisCode = TestBasisCodeType.BLHR;
                    testCheck.AverageDifference = null;
                    testCheck.NumberOfHoursUsed = null;
                    if (funTest.TestResultCode == TestSummaryTestResultCodeType.AB) {
                        testCheck.NumberOfHoursExcludedCofiring = (dataSummary.CoFireExclusionCount > 0 ? (int?)dataSummary.CoFireExclusionCount : null);
                        testCheck.NumberOfHoursExcludedRamping = (dataSummary.RampingExclusionCount > 0 ? (int?)dataSummary.RampingExclusionCount : null);
                        testCheck.NumberOfHoursExcludedLowRange = (dataSummary.LowLoadExclusionCount > 0 ? (int?)dataSummary.LowLoadExclusionCount : null);
                    } else {
                        testCheck.NumberOfHoursExcludedCofiring = null;
                        testCheck.NumberOfHoursExcludedRamping = null;
                        testCheck.NumberOfHoursExcludedLowRange = null;
                    }
                    break;
                case TestSummaryTestResultCodeType.FLD:
                case TestSummaryTestResultCodeType.PASD:
                    // Pass and fail use basis GNHT when the baseline has a gross heat rate and
                    // GPLB otherwise, and report the average, the hours used and the nonzero
                    // exclusion counts.
                    if (baseData.BaselineGhr.HasValue) {
                        testCheck.TestBasisCode = TestBasisCodeType.GNHT;
                    } else {
                        testCheck.TestBasisCode = TestBasisCodeType.GPLB;
                    }
                    testCheck.AverageDifference = dataSummary.AverageDifference;
                    testCheck.NumberOfHoursUsed = dataSummary.HoursUsed;
                    testCheck.NumberOfHoursExcludedCofiring = (dataSummary.CoFireExclusionCount > 0 ? (int?)dataSummary.CoFireExclusionCount : null);
                    testCheck.NumberOfHoursExcludedRamping = (dataSummary.RampingExclusionCount > 0 ? (int?)dataSummary.RampingExclusionCount : null);
                    testCheck.NumberOfHoursExcludedLowRange = (dataSummary.LowLoadExclusionCount > 0 ? (int?)dataSummary.LowLoadExclusionCount : null);
                    break;
                // EXPROTRPA and EXPLEE leave the check record untouched.
                case TestSummaryTestResultCodeType.EXPROTRPA:
                    break;
                case TestSummaryTestResultCodeType.EXPLEE:
                    break;
            }

            // An EXPROTRPA test is returned without a check record; every other result adds
            // exactly one.
            if (funTest.TestResultCode != TestSummaryTestResultCodeType.EXPROTRPA) {
                funTest.FuelFlowToLoadTestData.Add(testCheck);
            }
            return funTest;
        }

        /// <summary>
        /// Function attempts to find and build the data dictionary for the fuel flow-to-load recalculation check.
        /// PRECONDITIONS: the report dictionary contains four data series:  Fuel Flow, Fuel MODC, Load, and whatever flag identifies system malfunction if needed.
        /// <para>BASED ON: cmdDataPrep_FFTL_clsCheck.fun_FindFuelFlowToLoadData_ForCheck</para>
        /// </summary>
        private static DPADictionary FindFuelFlowToLoadData_ForCheck(MonitoringPlan mpMonPlan, IUnitStackPipe uspUnitPipe, string MID, TestSummary baseSummary, DPADictionary dpaReportData)
        {
            //--  validate the various function parameters
            if (mpMonPlan == null) {
                // Repeats the input checks of CreateFFTLCheck under separate message codes; any
                // failure returns null instead of a dictionary.
                MessageRaising.RaiseMessage(SeverityLevel.Critical, "BQAM-0205", "Cannot create Fuel Flow-to-Load Test without a monitoring plan.");
                return null;
            }
            if (uspUnitPipe == null) {
                MessageRaising.RaiseMessage(SeverityLevel.Critical, "BQAM-0264", "Cannot create Fuel Flow-to-Load Test without a unit/pipe.");
                return null;
            }
            IMonitoringSystem dmsSystem = uspUnitPipe.FindMonSystem_(MID);
            if (dmsSystem == null) {
                MessageRaising.RaiseMessage(SeverityLevel.Critical, "BQAM-0206", "Cannot create Fuel Flow-to-Load Test without a fuel monitoring system in the monitoring plan.");
                return null;
            }
            if ((dmsSystem.SystemTypeCode != SystemTypeCodeType.FLOWHEAT) && (dmsSystem.SystemTypeCode != SystemTypeCodeType.FLOWRATE) && (dmsSystem.SystemTypeCode != SystemTypeCodeType.WAF)) {
                MessageRaising.RaiseMessage(SeverityLevel.Critical, "BQAM-0207", string.Format("Cannot create Fuel Flow-to-Load Test for '{0}' non-fuel monitoring system.", dmsSystem.SystemTypeCode.ToString()));
                return null;
            }
            if (baseSummary == null) {
                MessageRaising.RaiseMessage(SeverityLevel.Critical, "BQAM-0209", "Cannot create Fuel Flow-to-Load Test without baseline data.");
                return null;
            }
            if (baseSummary.TestTypeCode != TestTypeCodeType.FFL) {
                MessageRaising.RaiseMessage(SeverityLevel.Critical, "BQAM-0210", string.Format("Cannot create Fuel Flow-to-Load Test with non-baseline '{0}' test.", baseSummary.TestTypeCode.ToString()));
                return null;
            }
            if ((baseSummary.MonitoringSystemId ?? "") != (dmsSystem.MonitoringSystemId ?? "")) {
                MessageRaising.RaiseMessage(SeverityLevel.Critical, "BQAM-0211", string.Format("Cannot create Fuel Flow-to-Load Test for monitoring system '{0}' with baseline data from another system '{1}'.", dmsSystem.MonitoringSystemId, baseSummary.MonitoringSystemId));
                return null;
            }
            if (baseSummary.FuelFlowToLoadBaselineData.Count == 0) {
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0212", string.Format("Cannot create Fuel Flow-to-Load Test; No baseline data is provided in test '{0}' for monitoring system '{1}'.", baseSummary.TestNumber, baseSummary.MonitoringSystemId));
                return null;
            }
            if (baseSummary.FuelFlowToLoadBaselineData.Count > 1) {
                MessageRaising.RaiseMessage(SeverityLevel.Email, "BQAM-0213", string.Format("Fuel Flow-to-Load Baseline data provided in test '{0}' for monitoring system '{1}' has {2} baselines, only the first baseline will be used.", baseSummary.TestNumber, baseSummary.MonitoringSystemId, baseSummary.FuelFlowToLoadBaselineData.Count));
            }
            Lantarel.Breeze.JsonQA.FuelFlowToLoadBaseline baseData = baseSummary.FuelFlowToLoadBaselineData[0];
            if (baseData == null) {
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0214", string.Format("Cannot create Fuel Flow-to-Load Test; Invalid typecast for baseline data in test '{0}' for monitoring system '{1}'.", baseSummary.TestNumber, baseSummary.MonitoringSystemId));
                return null;
            }
            if (dpaReportData == null) {
                MessageRaising.RaiseMessage(SeverityLevel.Critical, "BQAM-0215", "Cannot create Fuel Flow-to-Load Test; quarterly report data missing.");
                return null;
            }

            //--  validate baseline data
            DateTime dtmStartEval = (baseSummary.EndDateHour_.HasValue ? baseSummary.EndDateHour_.GetValueOrDefault() : DateTime.MinValue);

            //--  evaluate the baseline, determine the limit ratio - unfortunately, non-heat-rate base data does
            //--  not have the split data for heat rate to load, so this has to be vetted in more detail here than
            //--  the HR-only operations would require
            bool bHeatRate = false;
            decimal? decUseMaxRatio = null;
            // Any GHR units on the baseline send the error calculation down the heat rate path,
            // with BaselineGhr as the reference ratio, or null when BaselineGhr is absent. NONE
            // units use the baseline fuel flow-to-load ratio instead. A null reference later
            // leaves every hourly error empty.
            if (baseData.GhrUnitsOfMeasureCode != GHRUnitsOfMeasureCodeType.NONE) {
                bHeatRate = true;
                decUseMaxRatio = (baseData.BaselineGhr.HasValue ? (decimal?)baseData.BaselineGhr.Value : null);
            } else {
                bHeatRate = false;
                decUseMaxRatio = baseData.BaselineFuelFlowToLoadRatio;
            }

            //--  prepare the actual and potential data
            //--  for the moment, the load and fuel rates are critical, while the MODCs are not.
            DataPrep_FFTLCommon.ReportDPAsAndLoadData dpaUsualSet = new DataPrep_FFTLCommon.ReportDPAsAndLoadData();
            // Supplies the series read in the loop below (fuel usage time, MODC, fuel rate, heat
            // rate and load) and, for each hour, lists of keys into them; a failed setup ends the
            // run.
            if (!dpaUsualSet.Setup_ForQuarterlyCheck(mpMonPlan, uspUnitPipe, MID, dpaReportData)) {
                MessageRaising.RaiseMessage(SeverityLevel.Critical, "BQAM-0265", "Cannot create Fuel Flow-to-Load Test; Error setting up report data.");
                return null;
            }

            // The three output series copy the first report series' begin date, length and
            // interval, so index i means the same hour in all of them.
            IDPA dpaModel = dpaReportData.FirstItem;
            DPANumeric<TermiteDecimal> dpaNumerators = new DPANumeric<TermiteDecimal>("Fuel Flow/Heat Values", dpaModel.BeginDate, dpaModel.Count, dpaModel.Interval, AssembleFFTLDataKey(mpMonPlan.OrisCode, uspUnitPipe.Id_, dmsSystem.FuelCode, FuelFlowToLoadParamEnum.FlowValue));
            DPANumeric<TermiteDecimal> dpaMODCs = new DPANumeric<TermiteDecimal>("Flow/Heat MODCs", dpaModel.BeginDate, dpaModel.Count, dpaModel.Interval, AssembleFFTLDataKey(mpMonPlan.OrisCode, uspUnitPipe.Id_, dmsSystem.FuelCode, FuelFlowToLoadParamEnum.FlowMODC));
            DPANumeric<TermiteDecimal> dpaLoads = new DPANumeric<TermiteDecimal>("Load Values", dpaModel.BeginDate, dpaModel.Count, dpaModel.Interval, AssembleFFTLDataKey(mpMonPlan.OrisCode, uspUnitPipe.Id_, dmsSystem.FuelCode, FuelFlowToLoadParamEnum.LoadValue));
            // An hour is filled only when some listed usage time is positive; otherwise MODC and
            // rate are left empty and load is set to zero, which later leaves the error empty and
            // keeps the hour out of the summary.
            for (int i = 0; i <= (dpaModel.Count - 1); i++) {
                decimal maxTimeValue = 0;
                TermiteDecimal maxMODCValue = default(TermiteDecimal);
                TermiteDecimal dpaValueRate = new TermiteDecimal(0);
                TermiteDecimal dpaValueLoad = new TermiteDecimal(0);

                //-- get the max primary fuel count so that whoevers value higher gets used for the FFTL calc, even if no MODC.
                foreach (string timeKey in dpaUsualSet.sameFuelTimeKeys.GetValue(i)) {
                    // Keeps the largest usage time across the keys for hour i; missing or
                    // non-positive values leave it at zero.
                    TermiteDecimal decPossible = dpaUsualSet.FuelUsageTimeDPAs[timeKey].GetValue_Decimal(i);
                    if (decPossible.GetValueOrDefault() > maxTimeValue) {
                        maxTimeValue = decPossible.GetValueOrDefault();
                    }
                }
                if (maxTimeValue > 0) {
                    //-- first go through the MODC list and find the biggest value to average only when above zero for the samelist
                    foreach (string MODCkey in dpaUsualSet.sameMODCKeys.GetValue(i)) {
                        // The first MODC that has a value is taken as is, even zero; later ones
                        // replace it only when positive and larger. For MODCs null, 0, 5 and 3 the
                        // hour gets 5; a single 0 gives 0.
                        TermiteDecimal decPossible = dpaUsualSet.FuelMODCDPAs[MODCkey].GetValue_Decimal(i);
                        if (!maxMODCValue.HasValue) {
                            if (decPossible.HasValue) {
                                maxMODCValue = (TermiteDecimal)decPossible.ValueOrZero;
                            }
                        } else {
                            if (decPossible.HasValue && decPossible.GetValueOrDefault() > 0 && (decPossible.GetValueOrDefault() > maxMODCValue.GetValueOrDefault())) {
                                maxMODCValue = (TermiteDecimal)decPossible.GetValueOrDefault();
                            }
                        }
                    }

                    //-- next go through the raw value list and add those values up for the matching time since it could be the non-fuel dpa.
                    foreach (string valueKey in (bHeatRate ? dpaUsualSet.sameHeatRateKeys : dpaUsualSet.sameFuelRateKeys).GetValue(i)) {
                        // Rates from all listed keys are added, with missing ones counted as zero.
                        // Heat rate series are used when the baseline is heat-rate based, fuel
                        // rate series otherwise. Rates of 120 and 30 give the hour a numerator of
                        // 150.
                        TermiteDecimal decPossible;
                        if (!bHeatRate) {
                            decPossible = dpaUsualSet.FuelRateDPAs[valueKey].GetValue_Decimal(i);
                        } else {
                            decPossible = dpaUsualSet.HeatRateDPAs[valueKey].GetValue_Decimal(i);
                        }
                        dpaValueRate = (TermiteDecimal)(dpaValueRate.GetValueOrDefault() + decPossible.GetValueOrDefault());
                    }

                    //-- then off to getting the corresponding load value for that time
                    TermiteDecimal decTempLoad = dpaUsualSet.LoadDPA.GetValue_Decimal(i);
                    // A missing load becomes zero, which CalculateErrorValues treats as having no
                    // error value.
                    dpaValueLoad = (TermiteDecimal)decTempLoad.GetValueOrDefault();

                    //-- finally, set the values in the data arrays.
                    dpaMODCs.SetValue(i, maxMODCValue);
                    dpaNumerators.SetValue(i, dpaValueRate);
                    dpaLoads.SetValue(i, dpaValueLoad);
                } else {
                    dpaMODCs.SetValue(i, default(TermiteDecimal)); //-- empty value
                    dpaNumerators.SetValue(i, default(TermiteDecimal)); //-- empty value
                    dpaLoads.SetValue(i, new TermiteDecimal(0));
                }
            }

            // The error series and the three flag series share the same timing. The errors depend
            // on the numerators and loads filled in above, so these calls must follow the loop.
            DPANumeric<TermiteDecimal> dpaErrors = new DPANumeric<TermiteDecimal>("Error Values", dpaModel.BeginDate, dpaModel.Count, dpaModel.Interval, AssembleFFTLDataKey(mpMonPlan.OrisCode, uspUnitPipe.Id_, dmsSystem.FuelCode, FuelFlowToLoadParamEnum.FFTLError));
            DPA<bool> dpaLowLoads = new DPA<bool>("Low Load", dpaModel.BeginDate, dpaModel.Count, dpaModel.Interval, AssembleFFTLDataKey(mpMonPlan.OrisCode, uspUnitPipe.Id_, dmsSystem.FuelCode, FuelFlowToLoadParamEnum.IsLowLoad));
            DPA<bool> dpaCoFirings = new DPA<bool>("Cofire", dpaModel.BeginDate, dpaModel.Count, dpaModel.Interval, AssembleFFTLDataKey(mpMonPlan.OrisCode, uspUnitPipe.Id_, dmsSystem.FuelCode, FuelFlowToLoadParamEnum.IsCoFire));
            DPA<bool> dpaRampings = new DPA<bool>("Ramping", dpaModel.BeginDate, dpaModel.Count, dpaModel.Interval, AssembleFFTLDataKey(mpMonPlan.OrisCode, uspUnitPipe.Id_, dmsSystem.FuelCode, FuelFlowToLoadParamEnum.IsRamping));
            CalculateErrorValues(dpaNumerators, dpaLoads, dpaErrors, decUseMaxRatio, bHeatRate);
            DataPrep_FFTLCommon.CalculateLowLoad(dpaLoads, dpaUsualSet, dpaLowLoads);
            DataPrep_FFTLCommon.CalculateRamping(dpaLoads, dpaRampings);
            DataPrep_FFTLCommon.CalculateCoFire(dpaUsualSet, dpaCoFirings);

            // All seven series are added under keys built with the same ORIS code, unit/pipe id
            // and fuel, which is what FuelFlowToLoadFromData looks them up by; the flow value
            // series is included although the summary does not read it.
            DPADictionary dpaReturn = new DPADictionary();
            dpaReturn.Add(dpaNumerators.Key, dpaNumerators);
            dpaReturn.Add(dpaMODCs.Key, dpaMODCs);
            dpaReturn.Add(dpaLoads.Key, dpaLoads);
            dpaReturn.Add(dpaErrors.Key, dpaErrors);
            dpaReturn.Add(dpaCoFirings.Key, dpaCoFirings);
            dpaReturn.Add(dpaLowLoads.Key, dpaLowLoads);
            dpaReturn.Add(dpaRampings.Key, dpaRampings);

            return dpaReturn;
        }


        /// <summary>
        /// Structure to hold the data summary resulting from the FuelFlowToLoadFromData function.
        /// </summary>
        public struct FuelFlowToLoadDataSummary
        {
            /// <summary>
            /// Mean of the hourly percent errors over the used hours; null when no hour was used.
            /// </summary>
            public decimal? AverageDifference;
            /// <summary>
            /// Counts hours with a zero MODC, no exclusion and an error value; CreateFFTLCheck
            /// needs 168 of these to pass or fail.
            /// </summary>
            public int HoursUsed;
            public int CoFireExclusionCount;
            public int RampingExclusionCount;
            /// <summary>
            /// Also counts hours with zero or missing load, which land here even when low-load
            /// exclusion is off.
            /// </summary>
            public int LowLoadExclusionCount;
            /// <summary>
            /// Mean load over the same used hours; FuelFlowToLoadLimit picks the error limit from
            /// it.
            /// </summary>
            public decimal? AverageUsedLoad;
        }

        /// <summary>
        /// Each member names one series in the check dictionary; its upper-cased name becomes the
        /// last part of that series' key.
        /// </summary>
        public enum FuelFlowToLoadParamEnum
        {
            FlowValue, //flow rate or heat rate
            FlowMODC,
            FFTLError,
            LoadValue,
            IsCoFire,
            IsLowLoad,
            IsRamping
        }


        /// <summary>
        /// Calculates the hours used, excluded, and average difference between the fuel ratio and load ratio of a block of quarterly report data
        /// For cyclic data, it evaluates the data from dataDictionary.FirstItem.BeginDate to the end of the series
        /// <para>BASED ON: cmdDataPrep_FFTL_clsData.fun_FuelFlowToLoadFromData </para>
        /// </summary>
        public static FuelFlowToLoadDataSummary? FuelFlowToLoadFromData(DPADictionary dataDictionary, int oris, string uspID, SystemFuelCodeType systemFuel, bool excludeCoFire, bool excludeRamping, bool excludeLowLoad, DateTime startTime)
        {
            //--  check the dictionary for existence of all necessary data series

            if (dataDictionary == null) {
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0216", "Data dictionary is not supplied to evaluate Fuel Flow-to-Load summary.");
                return null;
            }

            // Series are found only through rebuilt keys, so the caller's ORIS code, unit/pipe id
            // and fuel must match the ones the dictionary was built with.
            string strFFTLError = AssembleFFTLDataKey(oris, uspID, systemFuel, FuelFlowToLoadParamEnum.FFTLError);
            string strLoad = AssembleFFTLDataKey(oris, uspID, systemFuel, FuelFlowToLoadParamEnum.LoadValue);
            // strNumerator holds the FlowMODC key; the flow value series itself is not needed for
            // the summary.
            string strNumerator = AssembleFFTLDataKey(oris, uspID, systemFuel, FuelFlowToLoadParamEnum.FlowMODC);
            string strCoFire = AssembleFFTLDataKey(oris, uspID, systemFuel, FuelFlowToLoadParamEnum.IsCoFire);
            string strRamping = AssembleFFTLDataKey(oris, uspID, systemFuel, FuelFlowToLoadParamEnum.IsRamping);
            string strLowLoad = AssembleFFTLDataKey(oris, uspID, systemFuel, FuelFlowToLoadParamEnum.IsLowLoad);
            if (!(dataDictionary.ContainsKey(strFFTLError) && dataDictionary.ContainsKey(strLoad) && dataDictionary.ContainsKey(strNumerator)
                    && dataDictionary.ContainsKey(strCoFire) && dataDictionary.ContainsKey(strRamping) && dataDictionary.ContainsKey(strLowLoad))) {
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0217", string.Format("Key not found in supplied data to evaluate Fuel Flow-to-Load summary for ORIS {0}, USPID '{1}', Fuel '{2}'.", oris, uspID, systemFuel.ToString()));
                return null;
            }

            // The as casts yield null for a series of another type, which the next check reports
            // instead of throwing.
            DPANumeric<TermiteDecimal> dpaError = dataDictionary[strFFTLError] as DPANumeric<TermiteDecimal>;
            DPANumeric<TermiteDecimal> dpaLoad = dataDictionary[strLoad] as DPANumeric<TermiteDecimal>;
            DPANumeric<TermiteDecimal> dpaMODC = dataDictionary[strNumerator] as DPANumeric<TermiteDecimal>;
            DPA<bool> dpaCoFire = dataDictionary[strCoFire] as DPA<bool>;
            DPA<bool> dpaRamping = dataDictionary[strRamping] as DPA<bool>;
            DPA<bool> dpaLowLoad = dataDictionary[strLowLoad] as DPA<bool>;
            if ((dpaError == null) || (dpaLoad == null) || (dpaMODC == null) || (dpaCoFire == null) || (dpaRamping == null) || (dpaLowLoad == null)) {
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0218", string.Format("Error in typecasting data supplied to evaluate Fuel Flow-to-Load summary data for ORIS {0}, USPID '{1}', Fuel '{2}'.", oris, uspID, systemFuel.ToString()));
                return null;
            }

            //--  iterate through the collection and find all unexcluded, non-blank values
            int intCoFireCount = 0;
            int intRampingCount = 0;
            int intLowLoadCount = 0;
            int intStatsCount = 0;
            decimal decError = 0;
            decimal decusedLoad = 0;
            // A start time at or before the first series' begin date gives index 0, and one at or
            // after its end date gives Count, so no hour is read. Any time in between is mapped by
            // IndexForTimestamp.
            int intStartIndex = (startTime <= dataDictionary.FirstItem.BeginDate ? 0 : (startTime >= dataDictionary.FirstItem.EndDate ? dataDictionary.FirstItem.Count : dataDictionary.FirstItem.IndexForTimestamp(startTime)));
            for (int i = intStartIndex; i <= (dataDictionary.FirstItem.Count - 1); i++) {
                TermiteDecimal decMODC = dpaMODC.GetValue(i);
                // Hours with no MODC are skipped entirely, and so are hours with a nonzero MODC;
                // only hours with MODC 0 are counted as used or excluded.
                if (decMODC.HasValue) {
                    if (decMODC.GetValueOrDefault() == 0) {
                        // Exclusions are tested in a fixed order and each hour lands in at most
                        // one count, so an hour that is both co-firing and ramping counts only as
                        // co-fire. A zero or missing load always counts as low load, even when
                        // excludeLowLoad is false.
                        if (excludeCoFire && dpaCoFire.GetValue(i)) {
                            intCoFireCount += 1;
                        } else if (excludeRamping && dpaRamping.GetValue(i)) {
                            intRampingCount += 1;
                        } else if ((excludeLowLoad && dpaLowLoad.GetValue(i)) || (dpaLoad.GetValue(i).GetValueOrDefault() == 0)) {
                            intLowLoadCount += 1;
                        } else {
                            // An otherwise usable hour without an error value, as when the
                            // baseline gave no reference ratio, is counted nowhere.
                            TermiteDecimal decSystemError = dpaError.GetValue(i);
                            if (decSystemError.HasValue) {
                                intStatsCount += 1;
                                decError += decSystemError.GetValueOrDefault();
                                decusedLoad += dpaLoad.GetValue(i).GetValueOrDefault();
                            }
                        }
                    }
                }
            }

            // Example: used hours with errors 4.0, 6.0 and 8.0 and loads 100, 120 and 140 give
            // HoursUsed 3, AverageDifference 6.0 and AverageUsedLoad 120.
            FuelFlowToLoadDataSummary funSummary = default(FuelFlowToLoadDataSummary);
            funSummary.HoursUsed = intStatsCount;
            funSummary.CoFireExclusionCount = intCoFireCount;
            funSummary.RampingExclusionCount = intRampingCount;
            funSummary.LowLoadExclusionCount = intLowLoadCount;
            // With no used hours both averages stay null rather than dividing by zero.
            if (intStatsCount > 0) {
                funSummary.AverageDifference = decError / intStatsCount;
                funSummary.AverageUsedLoad = decusedLoad / intStatsCount;
            } else {
                funSummary.AverageDifference = null;
                funSummary.AverageUsedLoad = null;
            }
            return funSummary;
        }

        /// <summary>
        /// calculates the hours used, excluded, and average difference between the fuel ratio and load ratio of a block of quarterly report data
        /// <para>BASED ON: cmdDataPrep_FFTL_clsData.fun_FuelFlowToLoadFromData </para>
        /// </summary>
        public static FuelFlowToLoadDataSummary? FuelFlowToLoadFromData(DPADictionary dataDictionary, int oris, string uspID, SystemFuelCodeType systemFuel, bool excludeCoFire, bool excludeRamping, bool excludeLowLoad)
        {
            // DateTime.MinValue is never after the first series' begin date, so this overload
            // always starts at index 0 and evaluates every hour.
            return FuelFlowToLoadFromData(dataDictionary, oris, uspID, systemFuel, excludeCoFire, excludeRamping, excludeLowLoad, DateTime.MinValue);
        }

        /// <summary>
        /// Gets the maximum difference between the fuel ratio and load ratio allowed by 75 FR Appendix B
        /// <para>BASED ON: cmdDataPrep_FFTL_clsData.fun_FuelFlowToLoadLimit </para>
        /// </summary>
        public static decimal? FuelFlowToLoadLimit(decimal? avgLoad, MaximumLoadUnitsOfMeasureCodeType? unitsLoad)
        {
            //--  NOTE: these decimals should all be even numbers, for easier implementation in
            //--  the stored procedures in the data importing tasks.
            decimal intLimitHeatRateRaise = cintLimitHeatRateRaise;
            decimal intLimitHeatRateLower = cintLimitHeatRateLower;
            // No limit is returned without an average load or with missing or NONE units.
            if (avgLoad.HasValue && unitsLoad.HasValue && unitsLoad.GetValueOrDefault() != MaximumLoadUnitsOfMeasureCodeType.NONE) {
                // MLBH above 50 or K_LBH above 500 gets 10, and TONHR gets no limit plus a
                // warning. Every other case, including MLBH at or below 50 and any other units,
                // gets 15. For example, 60 MLBH gives 10 and 500 K_LBH gives 15.
                if ((avgLoad.GetValueOrDefault() > cintLimitLb_Lb && unitsLoad.GetValueOrDefault() == MaximumLoadUnitsOfMeasureCodeType.MLBH) || (avgLoad.GetValueOrDefault() > cintLimitKlbs_Klbs && unitsLoad.GetValueOrDefault() == MaximumLoadUnitsOfMeasureCodeType.K_LBH)) {
                    return intLimitHeatRateRaise;
                } else if (unitsLoad.GetValueOrDefault() == MaximumLoadUnitsOfMeasureCodeType.TONHR) {
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0219", string.Format("Cannot determine error limit for specified load measurement '{0}'.", unitsLoad.GetValueOrDefault().ToString()));
                    return null;
                } else {
                    return intLimitHeatRateLower;
                }
            }
            return null;
        }

        /// <summary>
        /// Calculates the error between the calculated fuel flow ratio and load-based heat or fuel flow rate ratio and returns that value in a new dpa.
        /// <para>BASED ON: cmdDataPrep_FFTL_clsCheck.sub_CalculateErrorValues</para>
        /// </summary>
        private static void CalculateErrorValues(DPANumeric<TermiteDecimal> dpaNumerator, DPANumeric<TermiteDecimal> dpaLoad, DPANumeric<TermiteDecimal> dpaError, decimal? decRatio, bool blnUseHeatRate)
        {
            // Loops over the indexes of dpaError and reads the numerator and load at the same
            // index; blnUseHeatRate only picks how the hourly ratio is scaled and rounded.
            if (decRatio.HasValue) {
                if (!blnUseHeatRate) {
                    //-- use fuel ratio only if not using heat rate  
                    for (int i = 0; i <= dpaError.Count - 1; i++) {
                        // An hour gets an error only when both values exist and the load is
                        // nonzero; otherwise it is set empty, which keeps it out of the summary.
                        TermiteDecimal decEval = dpaNumerator.GetValue(i);
                        TermiteDecimal decUsedLoad = dpaLoad.GetValue(i);
                        if (decEval.HasValue && decUsedLoad.HasValue && (decUsedLoad.Value != 0)) {
                            // The hourly ratio is rounded to 2 places before comparison: reference
                            // 2.50 with fuel 260 and load 100 gives 2.60 and an error of |100 ×
                            // (2.50 − 2.60) / 2.50| = 4.0 percent. Math.Round on decimals rounds
                            // halves to even.
                            TermiteDecimal decTested = new TermiteDecimal(Math.Round(decEval.Value / decUsedLoad.Value, 2));
                            dpaError.SetValue(i, new TermiteDecimal(Math.Round(Math.Abs(100 * (decRatio.Value - decTested.Value) / decRatio.Value), 1)));
                        } else {
                            dpaError.SetValue(i, default(TermiteDecimal));
                        }
                    }
                } else {
                    //-- use heat ratio only if using heat rate
                    for (int i = 0; i <= dpaError.Count - 1; i++) {
                        TermiteDecimal decEval = dpaNumerator.GetValue(i);
                        TermiteDecimal decUsedLoad = dpaLoad.GetValue(i);
                        if (decEval.HasValue && decUsedLoad.HasValue && (decUsedLoad.Value != 0)) {
                            // The heat rate path scales by 1000 and rounds to whole units: heat
                            // 1050, load 100 and reference 10000 give 10500 and an error of 5.0
                            // percent.
                            TermiteDecimal decTested = new TermiteDecimal(Math.Round(1000 * decEval.Value / decUsedLoad.Value, 0));
                            dpaError.SetValue(i, new TermiteDecimal(Math.Round(Math.Abs(100 * (decRatio.Value - decTested.Value) / decRatio.Value), 1)));
                        } else {
                            dpaError.SetValue(i, default(TermiteDecimal));
                        }
                    }
                }
            } else {
                // Without a reference ratio every hour gets an empty error, so the summary uses no
                // hours.
                dpaError.SetAllValues(default(TermiteDecimal), false);
            }
        }
    }
}
