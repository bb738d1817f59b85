/*
 * Builds hour-aligned series of fuel flow rate, flow source code, heat rate or caloric value, fuel
 * usage time, unit load and monitoring-load records around one fuel system, then turns them into
 * per-hour ramping, co-firing and low-load flags. ReportDPAsAndLoadData is filled by a setup
 * method. Setup_ForBaseline creates new series over a window starting after the QA test and fills
 * them from report data and then history. Setup_ForQuarterlyCheck adopts the report's own series.
 * Each setup also records, per hour, which keys belong to the tested system and which fuel time
 * keys belong to other-fuel systems, and the static Calculate methods read those fields by index.
 */
using Lantarel.Breeze.EmissionsMain;
using Lantarel.Breeze.JsonMonPlan;
using Lantarel.Breeze.JsonQA;
using Lantarel.Breeze.OfficialData;
using Lantarel.Common;
using Lantarel.Common.General;
using Lantarel.Breeze.General;
using System;
using System.Collections.Generic;

namespace Lantarel.Breeze.QACertMain {
    /// <summary>
    /// Holds the shared data container and the three flag calculators; the calculators keep no
    /// state of their own and write only into the DPA passed as their last argument.
    /// </summary>
    internal static class DataPrep_FFTLCommon {
        /// <summary>
        /// Container for one fuel system's FFTL inputs. A setup call reassigns the fields it fills,
        /// so one instance describes only the most recent setup; an early failure return leaves
        /// fields from an earlier call in place, and in Setup_ForQuarterlyCheck LoadDPA is
        /// untouched when the report has no unit load series.
        /// </summary>
        internal class ReportDPAsAndLoadData {
//##############################################################################
//########################       Variables     #################################

            public MonitoringPlan thisMP;
            /// <summary>
            /// Location whose load goes into LoadDPA and whose own systems feed the simplex co-fire
            /// key list; set together with thisMP and cleared with it when the fuel system lookup
            /// fails.
            /// </summary>
            public IUnitStackPipe thisUSP;
            /// <summary>
            /// The system under test, found in thisUSP by MID. It must be a gas or oil flow system;
            /// its fuel code decides which systems count as same-fuel and which as other-fuel, with
            /// a null fuel code compared as an empty string.
            /// </summary>
            public IMonitoringSystem thisFuelSys;
            /// <summary>
            /// Fuel flow rate series, keyed by history key in Setup_ForBaseline and by
            /// reported-data key in Setup_ForQuarterlyCheck. In the baseline setup only same-fuel
            /// systems add entries; the quarterly setup adds any active gas or oil system whose
            /// series is in the report.
            /// </summary>
            public Dictionary<string, IDPANumeric> FuelRateDPAs;
            /// <summary>
            /// Gross heat rate series for gas systems and fuel gross caloric value series for oil
            /// systems, keyed the same way as FuelRateDPAs.
            /// </summary>
            public Dictionary<string,IDPANumeric> HeatRateDPAs;
            /// <summary>
            /// Hourly fuel usage time per system, regardless of fuel code; CalculateCoFire reads
            /// the other-fuel entries here through the keys listed in otherFuelTimeKeys.
            /// </summary>
            public Dictionary<string, IDPANumeric> FuelUsageTimeDPAs;
            /// <summary>
            /// Source code series paired with the fuel rate: flow source for gas, volume flow rate
            /// source for oil systems of type OTHER, and fuel sulfur content source code for other
            /// oil systems.
            /// </summary>
            public Dictionary<string, IDPANumeric> FuelMODCDPAs;
            /// <summary>
            /// Unit load for thisUSP only, on the same hours as the fuel series; CalculateLowLoad
            /// takes its load series as a parameter instead of reading this field.
            /// </summary>
            public IDPANumeric LoadDPA;
            /// <summary>
            /// One monitoring-load record per hour; CalculateLowLoad reads its lower and upper
            /// operation boundaries at each index, and a null record means that hour is never low
            /// load.
            /// </summary>
            public DPA<MonitoringLoadData> MonitorLoadData;

            /// <summary>
            /// Per hour, the list of FuelRateDPAs keys belonging to thisFuelSys; null for every
            /// hour when thisFuelSys got no fuel rate series.
            /// </summary>
            public DPA<List<string>> sameFuelRateKeys;
            /// <summary>
            /// Same per-hour key list as sameFuelRateKeys, pointing into HeatRateDPAs.
            /// </summary>
            public DPA<List<string>> sameHeatRateKeys;
            /// <summary>
            /// Same per-hour key list, pointing into FuelMODCDPAs.
            /// </summary>
            public DPA<List<string>> sameMODCKeys;
            /// <summary>
            /// Same per-hour key list, pointing into FuelUsageTimeDPAs.
            /// </summary>
            public DPA<List<string>> sameFuelTimeKeys;
            /// <summary>
            /// Per hour, FuelUsageTimeDPAs keys of active gas or oil systems whose fuel code
            /// differs from thisFuelSys and that have a fuel time series; an empty list means no
            /// co-firing candidate at that hour. When the plan is not simplex this is the only key
            /// series rebuilt hour by hour.
            /// </summary>
            public DPA<List<string>> otherFuelTimeKeys;


            /// <summary>
            /// Tells LoadDataFromHistory which history parameter family to request; each value
            /// pairs with one of the four key maps and DPA dictionaries built in Setup_ForBaseline.
            /// </summary>
            private enum LoadableType { FuelRate, RateCode, HeatRate, FuelTime }


//##############################################################################
//##############################################################################

            public bool Setup_ForBaseline (
                    MonitoringPlan mp,
                    IUnitStackPipe usp,
                    string MID,
                    DateTime qaTestEnd,
                    HistoryData historicData,
                    DPADictionary reportData
                ) {

                // Returns false at once when a required input is missing. Later, history load
                // problems clear retVal through &= without stopping the setup, so a caller can get
                // false with every field populated.
                bool retVal = true;

                if (mp == null) {
                    MessageRaising.RaiseMessage(SeverityLevel.FAIL,
                            "BQAM-0275",
                            "Cannot setup Fuel Flow-to-Load data without a monitoring plan.");
                    return false;
                }
                if (usp == null) {
                    MessageRaising.RaiseMessage(SeverityLevel.FAIL,
                            "BQAM-0276", 
                            "Cannot setup Fuel Flow-to-Load data without a Unit/Pipe definition.");
                    return false;
                }

                thisMP = mp;
                thisUSP = usp;
                // thisFuelSys only gets series if the plan-wide scan below finds it active over
                // the window; otherwise its key lists stay null for every hour.
                thisFuelSys = usp.FindMonSystem_(MID);
                if ( (thisFuelSys == null) ||
                     ((thisFuelSys.IsGasFlowSystem_==false) && (thisFuelSys.IsOilFlowSystem_==false)) ) {
                    // Only the plan and location fields are cleared here; thisFuelSys keeps the
                    // failed lookup result.
                    thisMP = null;
                    thisUSP = null;
                    MessageRaising.RaiseMessage(SeverityLevel.FAIL,
                            "BQAM-0277",
                            String.Format("Cannot find fuel system '{0}' for Fuel Flow-to-Load data.", MID));
                    return false;
                }

                // Report data is required even when history could cover the window, because the
                // window end and the history cut-off are both taken from reportData.FirstItem.
                if ( (reportData == null) || (reportData.Count==0) ) {
                    MessageRaising.RaiseMessage(SeverityLevel.FAIL,
                            "BQAM-0278",
                            "Cannot setup Fuel Flow-to-Load data without report data.");
                    return false;
                }


                // Assume FFTL data going forward is for the current QA test.
                // Therefore create DPAs through 4 quarter deadline, and initially bring in report data, then any history data, as appropriate.
                DateTime baselineEnd = CalendarRoutines.GetLastDateTimeInQuarter(qaTestEnd).AddYears(1);
                // The window starts at the hour after the QA test end, aligned by
                // CurrentIntegralTime to a 3600-second step, and by default ends one year after
                // the last moment of the test's quarter.
                DateTime baselineStart = CalendarRoutines.CurrentIntegralTime(qaTestEnd.AddHours(1), 3600, false);
                int count = 0;

                // The window end is cut back to the report end when the report ends sooner. Either
                // way count is the floored hour span plus one: a span of 47.5 hours gives
                // floor(47.5)+1 = 48 hourly slots, indexes 0 to 47, shared by every series built
                // below.
                if (baselineEnd > reportData.FirstItem.EndDate) {
                    baselineEnd = reportData.FirstItem.EndDate;
                    count = (int)(Math.Round(Math.Floor(
                                        (baselineEnd.Subtract(baselineStart)).TotalHours)) + 1);
                } else {
                    count = (int)(Math.Round(Math.Floor(
                                        (baselineEnd.Subtract(baselineStart)).TotalHours)) + 1);
                }


                // True when the report's begin or end lies inside the window. Only then are
                // reported series copied into the new series; otherwise they start empty and are
                // filled from history alone. A report that begins before and ends after the window
                // gives false here.
                bool lookAhead = ( (reportData.FirstItem.BeginDate>=baselineStart) &&
                                   (reportData.FirstItem.BeginDate<=baselineEnd) ) ||
                                 ( (reportData.FirstItem.EndDate>=baselineStart) &&
                                   (reportData.FirstItem.EndDate<=baselineEnd) );

                // Read once: isSimplex chooses between one co-fire key list for all hours and a
                // list rebuilt per hour, and is_UNIT and is_COMMON choose how linked locations are
                // gathered in that per-hour pass.
                bool isSimplex = mp.IsSimplex_();
                bool is_UNIT = usp.IsUnit_;
                bool is_COMMON = UnitStackPipeIDFunctions.IsCommonPipeID(usp.Id_);
                string testKey = "";
                IDPANumeric testDPA = null;


                // New dictionaries on each call, so series from an earlier setup are dropped
                // rather than merged.
                FuelRateDPAs = new Dictionary<string, IDPANumeric>();
                FuelMODCDPAs = new Dictionary<string, IDPANumeric>();
                HeatRateDPAs = new Dictionary<string, IDPANumeric>();
                FuelUsageTimeDPAs = new Dictionary<string, IDPANumeric>();
                // Each map ties a system to the history key of its series. That key later finds
                // the series in the DPA dictionaries and is also passed to the history loader, so
                // the map entry must be stored before testKey is overwritten with the report key.
                Dictionary<IMonitoringSystem, string> sameFuelRateMap = new Dictionary<IMonitoringSystem, string>();
                Dictionary<IMonitoringSystem, string> sameFuelRateMODCMap = new Dictionary<IMonitoringSystem, string>();
                Dictionary<IMonitoringSystem, string> sameHeatRateMap = new Dictionary<IMonitoringSystem, string>();
                Dictionary<IMonitoringSystem, string> sameFuelTimeMap = new Dictionary<IMonitoringSystem, string>();
                // Records where each active system was found, so LoadDataFromHistory can pass that
                // location's id to the loader; a system object must appear at only one location,
                // since Dictionary.Add rejects a repeated key.
                Dictionary<IMonitoringSystem, IUnitStackPipe> systemUSP_Map = new Dictionary<IMonitoringSystem, IUnitStackPipe>();


                IDPANumeric sameFuelRateParamDPA, sameHeatRateParamDPA, sameFuelModcDPA, sameFuelTimeDPA;


                // Systems at every location in the plan are scanned, not only usp. Co-firing can
                // then be found at linked pipes or units. Two active systems that produce the same
                // history key share one series.
                foreach(IUnitStackPipe testUSP in mp.UnitsStacksPipes_()) {
                    foreach (IMonitoringSystem monSys in testUSP.Systems_) {

                        // Null fuel codes are compared as empty strings, so two systems with no
                        // fuel code count as the same fuel.
                        string testFuelCode = thisFuelSys.FuelCode_ ?? "";
                        string compareFuelCode = monSys.FuelCode_ ?? "";
                        bool sameFuelSystem = testFuelCode == compareFuelCode;

                        // Activity is checked over the whole span from qaTestEnd to baselineEnd;
                        // an inactive system gets no series and no location entry, and so never
                        // appears in any key list.
                        if (monSys.IsGasFlowSystem_ && monSys.IsSystemActive(qaTestEnd, baselineEnd)) {

                            // Stored before the fuel check, so other-fuel systems also get a
                            // location entry for their fuel time history load.
                            systemUSP_Map.Add(monSys, testUSP);

                            if (sameFuelSystem) {

              // fuel rate
                                testKey = HistoryData.AssembleHourlyDataKey(mp.OrisCode, 
                                                                            testUSP.Id_, 
                                                                            HistoryLoadableHourlyParameter.FLOW_RATE, 
                                                                            monSys.FuelCode_);
                                // Each new series covers exactly the window: count hourly slots
                                // from baselineStart, so index idx is the same hour in every
                                // series built here.
                                sameFuelRateParamDPA = new DPANumeric<TermiteDecimal>(
                                                                        "BQAM-0279 Fuel Flow Data",
                                                                        baselineStart,
                                                                        count,
                                                                        TimeInterval.OneHour,
                                                                        testKey);
                                // Rate, source and heat series start null, so hours without data
                                // stay missing rather than reading as zero.
                                sameFuelRateParamDPA.SetAllValues(null, false);

                                FuelRateDPAs[testKey] = sameFuelRateParamDPA;
                                sameFuelRateMap.Add(monSys, testKey);

                                if (lookAhead) {
                                    testKey = ReportedHourlyData.AssembleKey(
                                                        mp.OrisCode,
                                                        testUSP.Id_,
                                                        ReportedHourlyDataParameterEnum.FUEL_FLOW,
                                                        monSys.FuelCode_);
                                    // A null result from the lookup or from the as cast leaves the
                                    // series as initialised; otherwise only the overlapping hours
                                    // are copied in.
                                    testDPA = reportData.get_ItemOrNothing(testKey) as IDPANumeric;
                                    if (testDPA != null) {
                                        TransferDataToFFTL(testDPA, sameFuelRateParamDPA);
                                    }
                                }


              // mass rate MODC
                                testKey = HistoryData.AssembleHourlyDataKey(mp.OrisCode,
                                                                            testUSP.Id_,
                                                                            HistoryLoadableHourlyParameter.FLOW_SOURCE,
                                                                            monSys.FuelCode_);
                                sameFuelModcDPA = new DPANumeric<TermiteDecimal>(
                                                                        "BQAM-0280 Fuel Source Data",
                                                                        baselineStart,
                                                                        count,
                                                                        TimeInterval.OneHour,
                                                                        testKey);
                                sameFuelModcDPA.SetAllValues(null, false);

                                FuelMODCDPAs[testKey] = sameFuelModcDPA;
                                sameFuelRateMODCMap.Add(monSys, testKey);

                                if (lookAhead) {
                                    testKey = ReportedHourlyData.AssembleKey(
                                                        mp.OrisCode,
                                                        testUSP.Id_,
                                                        ReportedHourlyDataParameterEnum.FUEL_SOURCE,
                                                        monSys.FuelCode_);
                                    testDPA = reportData.get_ItemOrNothing(testKey) as IDPANumeric;
                                    if (testDPA != null) {
                                        TransferDataToFFTL(testDPA, sameFuelModcDPA);
                                    }
                                }


              // heat rate
                                testKey = HistoryData.AssembleHourlyDataKey(mp.OrisCode,
                                                                            testUSP.Id_,
                                                                            HistoryLoadableHourlyParameter.HEAT_RATE,
                                                                            monSys.FuelCode_);
                                sameHeatRateParamDPA = new DPANumeric<TermiteDecimal>(
                                                                        "BQAM-0281 Heat Rate Data",
                                                                        baselineStart,
                                                                        count,
                                                                        TimeInterval.OneHour,
                                                                        testKey);
                                sameHeatRateParamDPA.SetAllValues(null, false);

                                HeatRateDPAs[testKey] = sameHeatRateParamDPA;
                                sameHeatRateMap.Add(monSys, testKey);

                                if (lookAhead) {
                                    testKey = ReportedHourlyData.AssembleKey(
                                                        mp.OrisCode,
                                                        testUSP.Id_,
                                                        ReportedHourlyDataParameterEnum.GROSS_HEAT_RATE,
                                                        monSys.FuelCode_);
                                    testDPA = reportData.get_ItemOrNothing(testKey) as IDPANumeric;
                                    if (testDPA != null) {
                                        TransferDataToFFTL(testDPA, sameHeatRateParamDPA);
                                    }
                                }
                            }  // end if same fuel.


              // common to both

              // fuel time
                            testKey = HistoryData.AssembleHourlyDataKey(mp.OrisCode,
                                                                        testUSP.Id_,
                                                                        HistoryLoadableHourlyParameter.FUEL_FLOW_TIME,
                                                                        monSys.FuelCode_);
                            // Created for every active gas system, same fuel or not, because
                            // other-fuel time series feed the co-fire key lists.
                            sameFuelTimeDPA = new DPANumeric<TermiteDecimal>(
                                                                    "BQAM-0282 Fuel Time Data",
                                                                    baselineStart,
                                                                    count,
                                                                    TimeInterval.OneHour,
                                                                    testKey);
                            // Fuel time starts at zero rather than null: an hour with no data
                            // reads as no fuel burned, which CalculateCoFire treats as no
                            // co-firing.
                            sameFuelTimeDPA.SetAllValues(0, false);

                            FuelUsageTimeDPAs[testKey] = sameFuelTimeDPA;
                            sameFuelTimeMap.Add(monSys, testKey);

                            if (lookAhead) {
                                testKey = ReportedHourlyData.AssembleKey(
                                                    mp.OrisCode,
                                                    testUSP.Id_,
                                                    ReportedHourlyDataParameterEnum.FUEL_FLOW_TIME,
                                                    monSys.FuelCode_);
                                testDPA = reportData.get_ItemOrNothing(testKey) as IDPANumeric;
                                if (testDPA != null) {
                                    TransferDataToFFTL(testDPA, sameFuelTimeDPA);
                                }
                            }

                        } else if (monSys.IsOilFlowSystem_ && monSys.IsSystemActive(qaTestEnd, baselineEnd)) {

                            // Oil systems follow the gas pattern but pick parameters by system
                            // type and program: type OTHER uses volume flow rate and its source;
                            // other oil systems use volume flow rate when ReportsAcidRainProgram_
                            // is set, or the combo-system fuel flow rate otherwise, with the
                            // sulfur content source code as their source series.
                            systemUSP_Map.Add(monSys, testUSP);

                            if (sameFuelSystem) {
                                if (monSys.SystemTypeCode == SystemTypeCodeType.OTHER) {
              // fuel rate
                                    testKey = HistoryData.AssembleHourlyDataKey(mp.OrisCode,
                                                                                testUSP.Id_,
                                                                                HistoryLoadableHourlyParameter.VOLUME_FLOW_RATE,
                                                                                (string) null);
                                    sameFuelRateParamDPA = new DPANumeric<TermiteDecimal>(
                                                                            "BQAM-0283 Fuel Flow Data",
                                                                            baselineStart,
                                                                            count,
                                                                            TimeInterval.OneHour,
                                                                            testKey);
                                    sameFuelRateParamDPA.SetAllValues(null, false);

                                    FuelRateDPAs[testKey] = sameFuelRateParamDPA;
                                    sameFuelRateMap.Add(monSys, testKey);

                                    if (lookAhead) {
                                        testKey = ReportedHourlyData.AssembleKey(
                                                            mp.OrisCode,
                                                            testUSP.Id_,
                                                            ReportedHourlyDataParameterEnum.VOLUME_FUEL_FLOW_RATE,
                                                            monSys.FuelCode_);
                                        testDPA = reportData.get_ItemOrNothing(testKey) as IDPANumeric;
                                        if (testDPA != null) {
                                            TransferDataToFFTL(testDPA, sameFuelRateParamDPA);
                                        }
                                    }


              // mass rate MODC
                                    testKey = HistoryData.AssembleHourlyDataKey(mp.OrisCode,
                                                                                testUSP.Id_,
                                                                                HistoryLoadableHourlyParameter.VOLUME_FLOW_RATE_SOURCE,
                                                                                monSys.FuelCode_);
                                    sameFuelModcDPA = new DPANumeric<TermiteDecimal>(
                                                                            "BQAM-0284 Fuel Source Data",
                                                                            baselineStart,
                                                                            count,
                                                                            TimeInterval.OneHour,
                                                                            testKey);
                                    sameFuelModcDPA.SetAllValues(null, false);

                                    FuelMODCDPAs[testKey] = sameFuelModcDPA;
                                    sameFuelRateMODCMap.Add(monSys, testKey);

                                    if (lookAhead) {
                                        testKey = ReportedHourlyData.AssembleKey(
                                                            mp.OrisCode,
                                                            testUSP.Id_,
                                                            ReportedHourlyDataParameterEnum.VOLUME_FUEL_FLOW_RATE_SOURCE,
                                                            monSys.FuelCode_);
                                        testDPA = reportData.get_ItemOrNothing(testKey) as IDPANumeric;
                                        if (testDPA != null) {
                                            TransferDataToFFTL(testDPA, sameFuelModcDPA);
                                        }
                                    }
                                } else {
              // fuel rate
                                    if (thisMP.ReportsAcidRainProgram_) {
                                        testKey = HistoryData.AssembleHourlyDataKey(mp.OrisCode,
                                                                                    testUSP.Id_,
                                                                                    HistoryLoadableHourlyParameter.VOLUME_FLOW_RATE,
                                                                                    monSys.FuelCode_);
                                    } else {
                                        testKey = HistoryData.AssembleHourlyDataKey(mp.OrisCode,
                                                                                    testUSP.Id_,
                                                                                    HistoryLoadableHourlyParameter.FUEL_FLOW_RATE_ENTERED_BY_COMBO_SYSTEM,
                                                                                    monSys.FuelCode_);
                                    }
                                    sameFuelRateParamDPA = new DPANumeric<TermiteDecimal>(
                                                                            "BQAM-0285 Fuel Flow Data",
                                                                            baselineStart,
                                                                            count,
                                                                            TimeInterval.OneHour,
                                                                            testKey);
                                    sameFuelRateParamDPA.SetAllValues(null, false);

                                    FuelRateDPAs[testKey] = sameFuelRateParamDPA;
                                    sameFuelRateMap.Add(monSys, testKey);

                                    if (lookAhead) {
                                        if (thisMP.ReportsAcidRainProgram_) {
                                            testKey = ReportedHourlyData.AssembleKey(
                                                                mp.OrisCode,
                                                                testUSP.Id_,
                                                                ReportedHourlyDataParameterEnum.VOLUME_FUEL_FLOW_RATE,
                                                                monSys.FuelCode_);
                                        } else {
                                            testKey = ReportedHourlyData.AssembleKey(
                                                                mp.OrisCode,
                                                                testUSP.Id_,
                                                                ReportedHourlyDataParameterEnum.FUEL_FLOW_RATE_ENTERED_BY_COMBO_SYSTEM,
                                                                monSys.FuelCode_);
                                        }
                                        testDPA = reportData.get_ItemOrNothing(testKey) as IDPANumeric;
                                        if (testDPA != null) {
                                            TransferDataToFFTL(testDPA, sameFuelRateParamDPA);
                                        }
                                    }


              // mass rate MODC
                                    testKey = HistoryData.AssembleHourlyDataKey(mp.OrisCode,
                                                                                testUSP.Id_,
                                                                                HistoryLoadableHourlyParameter.FUEL_SULFUR_CONTENT_SOURCE_CODE,
                                                                                monSys.FuelCode_);
                                    sameFuelModcDPA = new DPANumeric<TermiteDecimal>(
                                                                            "BQAM-0286 Fuel Souce Data",
                                                                            baselineStart,
                                                                            count,
                                                                            TimeInterval.OneHour,
                                                                            testKey);
                                    sameFuelModcDPA.SetAllValues(null, false);

                                    FuelMODCDPAs[testKey] = sameFuelModcDPA;
                                    sameFuelRateMODCMap.Add(monSys, testKey);

                                    if (lookAhead) {
                                        testKey = ReportedHourlyData.AssembleKey(
                                                            mp.OrisCode,
                                                            testUSP.Id_,
                                                            ReportedHourlyDataParameterEnum.FUEL_SULFUR_CONTENT_SOURCE_CODE,
                                                            monSys.FuelCode_);
                                        testDPA = reportData.get_ItemOrNothing(testKey) as IDPANumeric;
                                        if (testDPA != null) {
                                            TransferDataToFFTL(testDPA, sameFuelModcDPA);
                                        }
                                    }
                                }


              // heat rate
                                testKey = HistoryData.AssembleHourlyDataKey(mp.OrisCode,
                                                                            testUSP.Id_,
                                                                            HistoryLoadableHourlyParameter.FUEL_GROSS_CALORIC_VALUE,
                                                                            monSys.FuelCode_);
                                // Both oil system types use fuel gross caloric value as their heat
                                // series, stored in HeatRateDPAs alongside gas heat rate series.
                                sameHeatRateParamDPA = new DPANumeric<TermiteDecimal>(
                                                                        "BQAM-0287 Heat Rate Data",
                                                                        baselineStart,
                                                                        count,
                                                                        TimeInterval.OneHour,
                                                                        testKey);
                                sameHeatRateParamDPA.SetAllValues(null, false);

                                HeatRateDPAs[testKey] = sameHeatRateParamDPA;
                                sameHeatRateMap.Add(monSys, testKey);

                                if (lookAhead) {
                                    testKey = ReportedHourlyData.AssembleKey(mp.OrisCode,
                                                                              testUSP.Id_,
                                                   ReportedHourlyDataParameterEnum.FUEL_GROSS_CALORIC_VALUE, 
                                                   monSys.FuelCode_); 
                                    testDPA = reportData.get_ItemOrNothing(testKey) as IDPANumeric;
                                    if (testDPA != null) {
                                        TransferDataToFFTL(testDPA, sameHeatRateParamDPA);
                                    }
                                }
                            }  // end if same fuel.


              // common to both

              // fuel time
                            testKey = HistoryData.AssembleHourlyDataKey(mp.OrisCode,
                                                                        testUSP.Id_,
                                                                        HistoryLoadableHourlyParameter.FUEL_TIME,
                                                                        monSys.FuelCode_);
                            // Like the gas case, every active oil system gets a fuel time series,
                            // filled with zero for hours without data.
                            sameFuelTimeDPA = new DPANumeric<TermiteDecimal>(
                                                                    "BQAM-0288 Fuel Time Data",
                                                                    baselineStart,
                                                                    count,
                                                                    TimeInterval.OneHour,
                                                                    testKey);
                            sameFuelTimeDPA.SetAllValues(0, false);

                            FuelUsageTimeDPAs[testKey] = sameFuelTimeDPA;
                            sameFuelTimeMap.Add(monSys, testKey);

                            if (lookAhead) {
                                testKey = ReportedHourlyData.AssembleKey(mp.OrisCode,
                                                                          testUSP.Id_,
                                               ReportedHourlyDataParameterEnum.FUEL_TIME, 
                                               monSys.FuelCode_); 
                                testDPA = reportData.get_ItemOrNothing(testKey) as IDPANumeric;
                                if (testDPA != null) {
                                    TransferDataToFFTL(testDPA, sameFuelTimeDPA);
                                }
                            }
                        }
                    } // end foreach
                }


              // load data  (combo of historic and current data)
                testKey = HistoryData.AssembleHourlyDataKey(mp.OrisCode,
                                                            usp.Id_,
                                                            HistoryLoadableHourlyParameter.LOAD_RATE,
                                                            (string) null);
                // The fuel time variable is reused to build the load series. Load is built for usp
                // only, with a null fuel code, and its slots start null so hours without load stay
                // missing.
                sameFuelTimeDPA = new DPANumeric<TermiteDecimal>(
                                                        "BQAM-0289 Load Data",
                                                        baselineStart,
                                                        count,
                                                        TimeInterval.OneHour,
                                                        testKey);
                sameFuelTimeDPA.SetAllValues(null, false);

                if (lookAhead) {
                    testKey = ReportedHourlyData.AssembleKey(mp.OrisCode,
                                                                usp.Id_,
                                        ReportedHourlyDataParameterEnum.UNIT_LOAD, 
                                        (string) null); 
                    testDPA = reportData.get_ItemOrNothing(testKey) as IDPANumeric;
                    if (testDPA != null) {
                        TransferDataToFFTL(testDPA, sameFuelTimeDPA);
                    }
                }
                // LoadDPA is assigned before the history copy below, and those later transfers
                // write into this same object.
                LoadDPA = sameFuelTimeDPA;

              // Monitor Load Data
                MonitoringLoadData MLReference = null;

                // Sized like the fuel series so each index is the same hour here as in every other
                // FFTL series.
                MonitorLoadData = new DPA<MonitoringLoadData>(
                                                    "BQAM-0290 Monitor Load Data",
                                                    baselineStart,
                                                    count,
                                                    TimeInterval.OneHour, 
                                                    "BQAM-0291 Monitor Load Data");
                // The monitoring-load record is looked up again only when none is held yet, or
                // when the held one ends before the hour being tested. Otherwise the same record is
                // reused for each hour.
                for (int idx = 0; idx <= MonitorLoadData.Count-1; ++idx) {
                    DateTime testTime = MonitorLoadData.TimestampForIndex(idx);
                    if ((MLReference == null) || (MLReference.EndDateHour_<testTime) ) {
                        // A null lookup result is stored for that hour, and because MLReference is
                        // then null the lookup runs again at the next hour.
                        MLReference = usp.FindMonitorLoad_(testTime);
                    }
                    MonitorLoadData.SetValue(idx, MLReference);
                }


              // fill from historical data.
                retVal &= LoadDataFromHistory(
                                            mp,
                                            LoadableType.FuelRate,
                                            sameFuelRateMap,
                                            systemUSP_Map,
                                            FuelRateDPAs,
                                            historicData,
                                            baselineStart,
                                            baselineEnd,
                                            reportData.FirstItem.BeginDate);
                // These four calls run after the report transfers. Because TransferDataToFFTL
                // writes every overlapping hour, empty ones included, history copied here replaces
                // report values for any hour both sources cover. A false from one call is kept
                // through &= while the remaining calls still run.
                retVal &= LoadDataFromHistory(
                                            mp,
                                            LoadableType.RateCode,
                                            sameFuelRateMODCMap,
                                            systemUSP_Map,
                                            FuelMODCDPAs,
                                            historicData,
                                            baselineStart,
                                            baselineEnd,
                                            reportData.FirstItem.BeginDate);
                retVal &= LoadDataFromHistory(
                                            mp,
                                            LoadableType.HeatRate,
                                            sameHeatRateMap,
                                            systemUSP_Map,
                                            HeatRateDPAs,
                                            historicData,
                                            baselineStart,
                                            baselineEnd,
                                            reportData.FirstItem.BeginDate);
                retVal &= LoadDataFromHistory(
                                            mp,
                                            LoadableType.FuelTime,
                                            sameFuelTimeMap,
                                            systemUSP_Map,
                                            FuelUsageTimeDPAs,
                                            historicData,
                                            baselineStart,
                                            baselineEnd,
                                            reportData.FirstItem.BeginDate);
                
                // Load history repeats LoadDataFromHistory's steps inline for usp, with LOAD_RATE
                // and a null fuel code, since load has no system to key a map by.
                testKey = HistoryData.AssembleHourlyDataKey(mp.OrisCode,
                                                          usp.Id_,
                HistoryLoadableHourlyParameter.LOAD_RATE, 
                (string) null); 
                // Cached history is copied first; if it starts after the window start, the gap is
                // loaded separately. Example: window starting at hour 0 and cache starting at hour
                // 100 lead to a request for hours 0 to 99.
                if (historicData.DPAHistoryHourlyData.ContainsKey(testKey)) {
                    if (!(historicData.DPAHistoryHourlyData[testKey] is IDPANumeric)) {
                        MessageRaising.RaiseMessage(SeverityLevel.WARNING, 
                                                        "BQAM-0292", 
                                                        String.Format("Unable to retrieve IDPANumeric for history key '{0}'.",testKey));
                        retVal = false;
                    } else {
                        testDPA = historicData.DPAHistoryHourlyData[testKey] as IDPANumeric;
                        TransferDataToFFTL(testDPA, LoadDPA);
                        if (testDPA.BeginDate > baselineStart) {
                            DateTime bgn = baselineStart;
                            DateTime end = testDPA.BeginDate.AddHours(-1);
                            // A loader exception is treated like a null result: retVal becomes
                            // false, no message is raised, and the load series keeps what it
                            // already held.
                            try {
                                testDPA = historicData.Loader.LoadHourlyData(
                                                            mp.OrisCode,
                                                            usp.Id_,
                                                            bgn,
                                                            end,
                                                            testKey,
                                                            false,
                                                            HistoryLoadableHourlyParameter.LOAD_RATE,
                                                            null) as IDPANumeric;
                            } catch {
                                testDPA = null;
                            }
                            if (testDPA != null) {
                                TransferDataToFFTL(testDPA, LoadDPA);
                            } else {
                                retVal = false;
                            }
                        }
                    }
                } else if (baselineStart < reportData.FirstItem.BeginDate) {
                    // With nothing cached, history is requested only when the window starts before
                    // the report. The request is widened to whole quarters, from the first date of
                    // baselineStart's quarter to the end of the quarter holding the hour before
                    // the report, that hour first capped at baselineEnd; TransferDataToFFTL then
                    // copies only the part that overlaps the window.
                    DateTime bgn = CalendarRoutines.GetFirstDateInQuarter(baselineStart);
                    DateTime end = reportData.FirstItem.BeginDate.AddHours(-1);
                    if (end > baselineEnd) {
                        end = baselineEnd;
                    }
                    end = CalendarRoutines.GetLastDateTimeInQuarter(end);
                    try {
                        testDPA = historicData.Loader.LoadHourlyData(
                                                    mp.OrisCode,
                                                    usp.Id_,
                                                    bgn,
                                                    end,
                                                    testKey,
                                                    false,
                                                    HistoryLoadableHourlyParameter.LOAD_RATE,
                                                    null) as IDPANumeric;
                    } catch {
                        testDPA = null;
                    }
                    if (testDPA != null) {
                        TransferDataToFFTL(testDPA, LoadDPA);
                    } else {
                        retVal = false;
                    }
                }


              // create master key lists

                sameFuelRateKeys = new DPA<List<string>>("Fuel Flow Keys",
                                                         baselineStart,
                                                         count,
                                                         TimeInterval.OneHour,
                                                         "BQAM-0293");
                sameHeatRateKeys = new DPA<List<string>>("Heat Rate Keys",
                                                         baselineStart,
                                                         count,
                                                         TimeInterval.OneHour,
                                                         "BQAM-0294");
                sameMODCKeys = new DPA<List<string>>("Fuel MODC Keys",
                                                         baselineStart,
                                                         count,
                                                         TimeInterval.OneHour,
                                                         "BQAM-0295");
                sameFuelTimeKeys = new DPA<List<string>>("Fuel Time Keys",
                                                         baselineStart,
                                                         count,
                                                         TimeInterval.OneHour,
                                                         "BQAM-0296");
                otherFuelTimeKeys = new DPA<List<string>>("Cofire Time Keys",
                                                         baselineStart,
                                                         count,
                                                         TimeInterval.OneHour,
                                                         "BQAM-0297");
                // Every hour starts null, so when thisFuelSys has no map entry its key series
                // stays null rather than holding an empty list.
                sameFuelRateKeys.SetAllValues(null, false);
                sameHeatRateKeys.SetAllValues(null, false);
                sameMODCKeys.SetAllValues(null, false);
                sameFuelTimeKeys.SetAllValues(null, false);
                otherFuelTimeKeys.SetAllValues(null, false);


                List<string> testList_FuelRate = new List<string>();
                List<string> testList_HeatRate = new List<string>();
                List<string> testList_MODC = new List<string>();
                List<string> testList_FuelTime = new List<string>();
                // Only thisFuelSys's own key goes into these lists, even when other same-fuel
                // systems also got series; each list holds at most one key and is set for every
                // hour.
                if (sameFuelRateMap.ContainsKey(thisFuelSys)) {
                    testList_FuelRate.Add(sameFuelRateMap[thisFuelSys]);
                    sameFuelRateKeys.SetAllValues(testList_FuelRate, false);
                }
                if (sameFuelRateMODCMap.ContainsKey(thisFuelSys)) {
                    testList_MODC.Add(sameFuelRateMODCMap[thisFuelSys]);
                    sameMODCKeys.SetAllValues(testList_MODC, false);
                }
                if (sameHeatRateMap.ContainsKey(thisFuelSys)) {
                    testList_HeatRate.Add(sameHeatRateMap[thisFuelSys]);
                    sameHeatRateKeys.SetAllValues(testList_HeatRate, false);
                }
                if (sameFuelTimeMap.ContainsKey(thisFuelSys)) {
                    testList_FuelTime.Add(sameFuelTimeMap[thisFuelSys]);
                    sameFuelTimeKeys.SetAllValues(testList_FuelTime, false);
                }


                List<string> testList = new List<string>();
                if (isSimplex) {    // means no multiple systems for fuel types...  single fuel code test
                    // Simplex plans look only at usp's own systems, checked active over the whole
                    // window, and one list serves every hour.
                    foreach (IMonitoringSystem monSys in usp.Systems_) {
                        if ((monSys.IsGasFlowSystem_)||(monSys.IsOilFlowSystem_)) {
                            if (monSys.IsSystemActive(qaTestEnd,baselineEnd)) {
                                string testFuelCode = monSys.FuelCode_ ?? "";
                                string compareFuelCode = thisFuelSys.FuelCode_ ?? "";
                                // The ContainsKey test drops systems that got no fuel time series
                                // in the plan-wide scan.
                                if ((testFuelCode!=compareFuelCode)&&(sameFuelTimeMap.ContainsKey(monSys))) {
                                    testList.Add(sameFuelTimeMap[monSys]);
                                }
                            }
                        }
                    }
                    otherFuelTimeKeys.SetAllValues(testList, false);
                } else {    // go through and look for other time keys.
                    // Because PipeIDsForUnit_ and UnitIDsForStackPipe_ take the hour, the linked
                    // locations are gathered again for each hour of the window.
                    for (int idx = 0; idx <= otherFuelTimeKeys.Count-1; ++idx) {
                        DateTime testTime = otherFuelTimeKeys.TimestampForIndex(idx);

                        List<IUnitStackPipe> locUSPs = new List<IUnitStackPipe>();
                        locUSPs.Add(usp);
                        // A unit adds its linked pipes. A common pipe adds each linked unit and
                        // that unit's pipes, skipping pipes already listed; any other location
                        // checks only itself.
                        if (is_UNIT) {
                            foreach (string pipe in mp.PipeIDsForUnit_(usp.Id_, testTime)) {
                                if (mp.FindStackPipe_(pipe)!=null) {
                                    locUSPs.Add(mp.FindStackPipe_(pipe));
                                }
                            }
                        } else if (is_COMMON) {
                            foreach (string unit in mp.UnitIDsForStackPipe_(usp.Id_, testTime)) {
                                if (mp.FindUnitStackPipe_(unit) != null) {
                                    locUSPs.Add(mp.FindUnitStackPipe_(unit));
                                    foreach (string pipe in mp.PipeIDsForUnit_(unit, testTime)) {
                                        if ((mp.FindUnitStackPipe_(pipe)!=null)&&(locUSPs.Contains(mp.FindUnitStackPipe_(pipe))==false)) {
                                            locUSPs.Add(mp.FindUnitStackPipe_(pipe));
                                        }
                                    }
                                }
                            }
                        }

                        testList = new List<string>();
                        foreach (IUnitStackPipe testLocUSP in locUSPs) {
                            foreach (IMonitoringSystem monSys in testLocUSP.Systems_) {
                                if ((monSys.IsGasFlowSystem_)||(monSys.IsOilFlowSystem_)) {
                                    // Here activity is checked at the single hour testTime rather
                                    // than over the window.
                                    if (monSys.IsSystemActive(testTime)) {
                                        string testFuelCode = monSys.FuelCode_ ?? "";
                                        string compareFuelCode = thisFuelSys.FuelCode_ ?? "";
                                        if ((testFuelCode!=compareFuelCode)&&(sameFuelTimeMap.ContainsKey(monSys))) {
                                            testList.Add(sameFuelTimeMap[monSys]);
                                        }
                                    }
                                }
                            }
                        }

                        // A fresh list is built each hour, so hours do not share list objects in
                        // this branch.
                        otherFuelTimeKeys.SetValue(testTime, testList);
                    }
                }

                // By this point every series and key list has been built; false comes only from
                // the history load steps.
                return retVal;
            }        // end public bool Setup_ForBaseline


            /// <summary>
            /// Fills the same fields for a check over one report period. The window is the first
            /// report item's begin to end, and the reported series themselves go into the
            /// dictionaries: nothing is created, copied or loaded from history, so retVal is never
            /// cleared after the input checks.
            /// </summary>
            public bool Setup_ForQuarterlyCheck (
                    MonitoringPlan mp,
                    IUnitStackPipe usp,
                    string MID,
                    DPADictionary reportData) {

                bool retVal = true;
                DateTime baselineStart;
                DateTime baselineEnd;

                if (mp == null) {
                    MessageRaising.RaiseMessage(SeverityLevel.FAIL,
                            "BQAM-0255",
                            "Cannot setup Fuel Flow-to-Load data without a monitoring plan.");
                    return false;
                }
                if (usp == null) {
                    MessageRaising.RaiseMessage(SeverityLevel.FAIL,
                            "BQAM-0256", 
                            "Cannot setup Fuel Flow-to-Load data without a Unit/Pipe definition.");
                    return false;
                }
                if ( (reportData==null) || (reportData.Count==0) ) {
                    MessageRaising.RaiseMessage(SeverityLevel.FAIL,
                            "BQAM-0274", 
                            "Cannot setup Fuel Flow-to-Load data without report data.");
                    return false;
                }

                // The other reported series are expected to share FirstItem's hours, since the key
                // lists below are built against this window.
                baselineStart = reportData.FirstItem.BeginDate;
                baselineEnd = reportData.FirstItem.EndDate;


                thisMP = mp;
                thisUSP = usp;
                thisFuelSys = usp.FindMonSystem_(MID);
                if ( (thisFuelSys == null) ||
                     ((thisFuelSys.IsGasFlowSystem_==false) && (thisFuelSys.IsOilFlowSystem_==false)) ) {
                    thisMP = null;
                    thisUSP = null;
                    MessageRaising.RaiseMessage(SeverityLevel.FAIL,
                            "BQAM-0257",
                            String.Format("Cannot find fuel system '{0}' for Fuel Flow-to-Load Data.", MID));
                    return false;
                }


                bool isSimplex = mp.IsSimplex_();
                bool is_UNIT = usp.IsUnit_;
                bool is_COMMON = UnitStackPipeIDFunctions.IsCommonPipeID(usp.Id_);


                FuelRateDPAs = new Dictionary<string, IDPANumeric>();
                FuelMODCDPAs = new Dictionary<string, IDPANumeric>();
                HeatRateDPAs = new Dictionary<string, IDPANumeric>();
                FuelUsageTimeDPAs = new Dictionary<string, IDPANumeric>();
                string testKey = "";
                IDPANumeric testDPA = null;

                Dictionary<IMonitoringSystem, string> sameFuelRateMap = new Dictionary<IMonitoringSystem, string>();
                Dictionary<IMonitoringSystem, string> sameFuelRateMODCMap = new Dictionary<IMonitoringSystem, string>();
                Dictionary<IMonitoringSystem, string> sameHeatRateMap = new Dictionary<IMonitoringSystem, string>();
                Dictionary<IMonitoringSystem, string> sameFuelTimeMap = new Dictionary<IMonitoringSystem, string>();


                // Unlike the baseline scan, fuel code is not compared: each active gas or oil
                // system whose series is in the report is added, whatever its fuel. A key already
                // taken by an earlier system is skipped, and that later system then gets no map
                // entry.
                foreach (IUnitStackPipe testUSP in mp.UnitsStacksPipes_()) {
                    foreach (IMonitoringSystem monSys in testUSP.Systems_) {
                        // Activity is checked over the report window.
                        if ((monSys.IsGasFlowSystem_)&&(monSys.IsSystemActive(baselineStart,baselineEnd))) {
                            testKey = ReportedHourlyData.AssembleKey(mp.OrisCode,
                                                                     testUSP.Id_,
                                       ReportedHourlyDataParameterEnum.FUEL_FLOW,
                                                                     monSys.FuelCode_); 
                            testDPA = reportData.get_ItemOrNothing(testKey) as IDPANumeric;
                            if ((testDPA!=null)&&(FuelRateDPAs.ContainsKey(testKey)==false)) {
                                FuelRateDPAs.Add(testKey, testDPA);
                                sameFuelRateMap.Add(monSys, testKey);
                            }

                            testKey = ReportedHourlyData.AssembleKey(mp.OrisCode,
                                                                     testUSP.Id_,
                                       ReportedHourlyDataParameterEnum.FUEL_SOURCE,
                                                                     monSys.FuelCode_);
                            testDPA = reportData.get_ItemOrNothing(testKey) as IDPANumeric;
                            if ((testDPA!=null)&&(FuelMODCDPAs.ContainsKey(testKey)==false)) {
                                FuelMODCDPAs.Add(testKey, testDPA);
                                sameFuelRateMODCMap.Add(monSys, testKey);
                            }

                            testKey = ReportedHourlyData.AssembleKey(mp.OrisCode,
                                                                     testUSP.Id_,
                                       ReportedHourlyDataParameterEnum.GROSS_HEAT_RATE,
                                                                     monSys.FuelCode_);
                            testDPA = reportData.get_ItemOrNothing(testKey) as IDPANumeric;
                            if ((testDPA!=null)&&(HeatRateDPAs.ContainsKey(testKey)==false)) {
                                HeatRateDPAs.Add(testKey, testDPA);
                                sameHeatRateMap.Add(monSys, testKey);
                            }

                            testKey = ReportedHourlyData.AssembleKey(mp.OrisCode,
                                                                     testUSP.Id_,
                                       ReportedHourlyDataParameterEnum.FUEL_FLOW_TIME,
                                                                     monSys.FuelCode_);
                            testDPA = reportData.get_ItemOrNothing(testKey) as IDPANumeric;
                            if ((testDPA!=null)&&(FuelUsageTimeDPAs.ContainsKey(testKey)==false)) {
                                FuelUsageTimeDPAs.Add(testKey, testDPA);
                                sameFuelTimeMap.Add(monSys, testKey);
                            }
                        } else if ((monSys.IsOilFlowSystem_)&&(monSys.IsSystemActive(baselineStart,baselineEnd))) {
                            // Parameter choice by system type and program matches the oil branch
                            // of Setup_ForBaseline, here using reported-data keys.
                            if (monSys.SystemTypeCode == SystemTypeCodeType.OTHER) {
                                testKey = ReportedHourlyData.AssembleKey(mp.OrisCode,
                                                                         testUSP.Id_,
                                           ReportedHourlyDataParameterEnum.VOLUME_FUEL_FLOW_RATE,
                                                                         monSys.FuelCode_);
                                testDPA = reportData.get_ItemOrNothing(testKey) as IDPANumeric;
                                if ((testDPA!=null)&&(FuelRateDPAs.ContainsKey(testKey)==false)) {
                                    FuelRateDPAs.Add(testKey, testDPA);
                                    sameFuelRateMap.Add(monSys, testKey);
                                }

                                testKey = ReportedHourlyData.AssembleKey(mp.OrisCode,
                                                                         testUSP.Id_,
                                           ReportedHourlyDataParameterEnum.VOLUME_FUEL_FLOW_RATE_SOURCE,
                                                                         monSys.FuelCode_);
                                testDPA = reportData.get_ItemOrNothing(testKey) as IDPANumeric;
                                if ((testDPA!=null)&&(FuelMODCDPAs.ContainsKey(testKey)==false)) {
                                    FuelMODCDPAs.Add(testKey, testDPA);
                                    sameFuelRateMODCMap.Add(monSys, testKey);
                                }
                            } else {
                                if (thisMP.ReportsAcidRainProgram_) {
                                    testKey = ReportedHourlyData.AssembleKey(mp.OrisCode,
                                                                             testUSP.Id_,
                                               ReportedHourlyDataParameterEnum.VOLUME_FUEL_FLOW_RATE,
                                                                             monSys.FuelCode_);
                                } else {
                                    testKey = ReportedHourlyData.AssembleKey(mp.OrisCode,
                                                                             testUSP.Id_,
                                               ReportedHourlyDataParameterEnum.FUEL_FLOW_RATE_ENTERED_BY_COMBO_SYSTEM,
                                                                             monSys.FuelCode_);
                                }
                                testDPA = reportData.get_ItemOrNothing(testKey) as IDPANumeric;
                                if ((testDPA!=null)&&(FuelRateDPAs.ContainsKey(testKey)==false)) {
                                    FuelRateDPAs.Add(testKey, testDPA);
                                    sameFuelRateMap.Add(monSys, testKey);
                                }

                                testKey = ReportedHourlyData.AssembleKey(mp.OrisCode,
                                                                         testUSP.Id_,
                                           ReportedHourlyDataParameterEnum.FUEL_SULFUR_CONTENT_SOURCE_CODE,
                                                                         monSys.FuelCode_);
                                testDPA = reportData.get_ItemOrNothing(testKey) as IDPANumeric;
                                if ((testDPA!=null)&&(FuelMODCDPAs.ContainsKey(testKey)==false)) {
                                    FuelMODCDPAs.Add(testKey, testDPA);
                                    sameFuelRateMODCMap.Add(monSys, testKey);
                                }
                            }
                            // Both oil system types use fuel gross caloric value as their heat
                            // series.
                            testKey = ReportedHourlyData.AssembleKey(mp.OrisCode,
                                                                     testUSP.Id_,
                                       ReportedHourlyDataParameterEnum.FUEL_GROSS_CALORIC_VALUE,
                                                                     monSys.FuelCode_);
                            testDPA = reportData.get_ItemOrNothing(testKey) as IDPANumeric;
                            if ((testDPA!=null)&&(HeatRateDPAs.ContainsKey(testKey)==false)) {
                                HeatRateDPAs.Add(testKey, testDPA);
                                sameHeatRateMap.Add(monSys, testKey);
                            }

                            testKey = ReportedHourlyData.AssembleKey(mp.OrisCode,
                                                                     testUSP.Id_,
                                       ReportedHourlyDataParameterEnum.FUEL_TIME,
                                                                     monSys.FuelCode_);
                            testDPA = reportData.get_ItemOrNothing(testKey) as IDPANumeric;
                            if ((testDPA!=null)&&(FuelUsageTimeDPAs.ContainsKey(testKey)==false)) {
                                FuelUsageTimeDPAs.Add(testKey, testDPA);
                                sameFuelTimeMap.Add(monSys, testKey);
                            }
                        }
                    }
                }


                // Unit load is looked up for usp only, with a null fuel code; without it LoadDPA
                // is left as it was.
                testKey = ReportedHourlyData.AssembleKey(mp.OrisCode,
                                                            usp.Id_,
                                ReportedHourlyDataParameterEnum.UNIT_LOAD,
                                                            null);
                testDPA = reportData.get_ItemOrNothing(testKey) as IDPANumeric;
                if (testDPA!=null) {
                    LoadDPA = testDPA;
                }

                // Takes the monitoring-load series for the quarter of the report start from usp,
                // in place of the hourly lookup loop used in the baseline setup.
                MonitorLoadData = usp.GetMonitoringLoadDPAForQuarter_(reportData.FirstItem.BeginDate);


                // create master key lists

                sameFuelRateKeys = new DPA<List<string>>("Fuel Flow Keys",
                                                         baselineStart,
                                                         "BQAM-0258");
                sameHeatRateKeys = new DPA<List<string>>("Heat Rate Keys",
                                                         baselineStart,
                                                         "BQAM-0259");
                sameMODCKeys = new DPA<List<string>>("Fuel MODC Keys",
                                                         baselineStart,
                                                         "BQAM-0260");
                sameFuelTimeKeys = new DPA<List<string>>("Fuel Time Keys",
                                                         baselineStart,
                                                         "BQAM-0261");
                otherFuelTimeKeys = new DPA<List<string>>("Cofire Time Keys",
                                                         baselineStart,
                                                         "BQAM-0262");
                sameFuelRateKeys.SetAllValues(null, false);
                sameHeatRateKeys.SetAllValues(null, false);
                sameMODCKeys.SetAllValues(null, false);
                sameFuelTimeKeys.SetAllValues(null, false);
                otherFuelTimeKeys.SetAllValues(null, false);

                List<string> testList_FuelRate = new List<string>();
                List<string> testList_MODC = new List<string>();
                List<string> testList_HeatRate = new List<string>();
                List<string> testList_FuelTime = new List<string>();
                // As in the baseline setup, only thisFuelSys's own key goes into each list, and a
                // missing entry leaves that key series null.
                if (sameFuelRateMap.ContainsKey(thisFuelSys)) {
                    testList_FuelRate.Add(sameFuelRateMap[thisFuelSys]);
                    sameFuelRateKeys.SetAllValues(testList_FuelRate, false);
                }
                if (sameFuelRateMODCMap.ContainsKey(thisFuelSys)) {
                    testList_MODC.Add(sameFuelRateMODCMap[thisFuelSys]);
                    sameMODCKeys.SetAllValues(testList_MODC, false);
                }
                if (sameHeatRateMap.ContainsKey(thisFuelSys)) {
                    testList_HeatRate.Add(sameHeatRateMap[thisFuelSys]);
                    sameHeatRateKeys.SetAllValues(testList_HeatRate, false);
                }
                if (sameFuelTimeMap.ContainsKey(thisFuelSys)) {
                    testList_FuelTime.Add(sameFuelTimeMap[thisFuelSys]);
                    sameFuelTimeKeys.SetAllValues(testList_FuelTime, false);
                }

                List<string> testList = new List<string>();
                // Simplex plans build one list from usp's own systems and use it for every hour.
                if (isSimplex) {    // means no multiple systems for fuel types...  single fuel code test
                    foreach (IMonitoringSystem monSys in usp.Systems_) {
                        if ((monSys.IsGasFlowSystem_)||(monSys.IsOilFlowSystem_)) {
                            if (monSys.IsSystemActive(baselineStart,baselineEnd)) {
                                string testFuelCode = monSys.FuelCode_ ?? "";
                                string compareFuelCode = thisFuelSys.FuelCode_ ?? "";
                                if ((testFuelCode!=compareFuelCode)&&(sameFuelTimeMap.ContainsKey(monSys))) {
                                    testList.Add(sameFuelTimeMap[monSys]);
                                }
                            }
                        }
                    }
                    otherFuelTimeKeys.SetAllValues(testList, false);
                } else {    // go through and look for other time keys.
                    // Hours come from the first report item and each list is stored by timestamp.
                    // Activity here is checked over the whole report window, so only the linked
                    // locations vary by hour.
                    for (int idx = 0; idx <= reportData.FirstItem.Count-1; ++idx) {
                        DateTime testTime = reportData.FirstItem.TimestampForIndex(idx);

                        List<IUnitStackPipe> locUSPs = new List<IUnitStackPipe>();
                        locUSPs.Add(usp);
                        if (is_UNIT) {
                            foreach (string pipe in mp.PipeIDsForUnit_(usp.Id_, testTime)) {
                                if (mp.FindStackPipe_(pipe)!=null) {
                                    locUSPs.Add(mp.FindStackPipe_(pipe));
                                }
                            }
                        } else if (is_COMMON) {
                            foreach (string unit in mp.UnitIDsForStackPipe_(usp.Id_, testTime)) {
                                if (mp.FindUnitStackPipe_(unit) != null) {
                                    locUSPs.Add(mp.FindUnitStackPipe_(unit));
                                    foreach (string pipe in mp.PipeIDsForUnit_(unit, testTime)) {
                                        if ((mp.FindUnitStackPipe_(pipe)!=null)&&(locUSPs.Contains(mp.FindUnitStackPipe_(pipe))==false)) {
                                            locUSPs.Add(mp.FindUnitStackPipe_(pipe));
                                        }
                                    }
                                }
                            }
                        }

                        testList = new List<string>();
                        foreach (IUnitStackPipe testLocUSP in locUSPs) {
                            foreach (IMonitoringSystem monSys in testLocUSP.Systems_) {
                                if ((monSys.IsGasFlowSystem_)||(monSys.IsOilFlowSystem_)) {
                                    if (monSys.IsSystemActive(baselineStart,baselineEnd)) {
                                        string testFuelCode = monSys.FuelCode_ ?? "";
                                        string compareFuelCode = thisFuelSys.FuelCode_ ?? "";
                                        if ((testFuelCode!=compareFuelCode)&&(sameFuelTimeMap.ContainsKey(monSys))) {
                                            testList.Add(sameFuelTimeMap[monSys]);
                                        }
                                    }
                                }
                            }
                        }

                        otherFuelTimeKeys.SetValue(testTime, testList);
                    }
                }

                return retVal;
            }        // end public bool Setup_ForQuarterlyCheck



            /// <summary>
            /// Copies history into each system's series in dataDPAs. systemKeys supplies both the
            /// dictionary key and the loader key, systemUSPs the location id, and loadType together
            /// with the system kind picks the parameter, matching the choices made in
            /// Setup_ForBaseline's scan. Returns false when a cached entry is not numeric or a
            /// loader call fails or returns nothing; the remaining systems are still processed.
            /// </summary>
            private bool LoadDataFromHistory (MonitoringPlan mp,
                                              LoadableType loadType,
                                              Dictionary<IMonitoringSystem, string> systemKeys,
                                              Dictionary<IMonitoringSystem, IUnitStackPipe> systemUSPs,
                                              Dictionary<string, IDPANumeric> dataDPAs,
                                              HistoryData historicData,
                                              DateTime baselineStart,
                                              DateTime finishDeadline,
                                              DateTime reportStart) {

                bool retVal = true;
                string testKey;
                IDPANumeric testDPA;
                // Every LoadableType case below assigns hhdParam before it is used, so this
                // starting value never reaches the loader.
                HistoryLoadableHourlyParameter hhdParam = HistoryLoadableHourlyParameter.FUNCTION_OF_LOAD_A; // to comply with scoping, initial setting.

                foreach (IMonitoringSystem monSys in systemKeys.Keys) {
                    switch (loadType) {
                        case LoadableType.FuelRate:
                            // A system is treated as oil whenever it is not gas, since only gas
                            // and oil systems are entered in the maps.
                            if (monSys.IsGasFlowSystem_) {
                                hhdParam = HistoryLoadableHourlyParameter.FLOW_RATE;
                            } else if (monSys.SystemTypeCode == SystemTypeCodeType.OTHER) {
                                hhdParam = HistoryLoadableHourlyParameter.VOLUME_FLOW_RATE;
                            } else {
                                if (mp.ReportsAcidRainProgram_) {
                                    hhdParam = HistoryLoadableHourlyParameter.VOLUME_FLOW_RATE;
                                } else {
                                    hhdParam = HistoryLoadableHourlyParameter.FUEL_FLOW_RATE_ENTERED_BY_COMBO_SYSTEM;
                                }
                            }
                            break;
                        case LoadableType.RateCode:
                            if (monSys.IsGasFlowSystem_) {
                                hhdParam = HistoryLoadableHourlyParameter.FLOW_SOURCE;
                            } else if (monSys.SystemTypeCode == SystemTypeCodeType.OTHER) {
                                hhdParam = HistoryLoadableHourlyParameter.VOLUME_FLOW_RATE_SOURCE;
                            } else {
                                hhdParam = HistoryLoadableHourlyParameter.FUEL_SULFUR_CONTENT_SOURCE_CODE;
                            }
                            break;
                        case LoadableType.HeatRate:
                            if (monSys.IsGasFlowSystem_) {
                                hhdParam = HistoryLoadableHourlyParameter.HEAT_RATE;
                            } else {
                                hhdParam = HistoryLoadableHourlyParameter.FUEL_GROSS_CALORIC_VALUE;
                            }
                            break;
                        case LoadableType.FuelTime:
                            if (monSys.IsGasFlowSystem_) {
                                hhdParam = HistoryLoadableHourlyParameter.FUEL_FLOW_TIME;
                            } else {
                                hhdParam = HistoryLoadableHourlyParameter.FUEL_TIME;
                            }
                            break;
                    }
                    // The history cache uses the same history key the series was built with, so
                    // one string finds both.
                    testKey = systemKeys[monSys];
                    if (historicData.DPAHistoryHourlyData.ContainsKey(testKey)) {
                        if (!(historicData.DPAHistoryHourlyData[testKey] is IDPANumeric)) {
                            MessageRaising.RaiseMessage(SeverityLevel.WARNING, 
                                                            "BQAM-0298", 
                                                            String.Format("Unable to retrieve IDPANumeric for history key '{0}'.",testKey));
                            retVal = false;
                        } else {
                            testDPA = historicData.DPAHistoryHourlyData[testKey] as IDPANumeric;
                            // dataDPAs holds every map key, because the scan stores the series
                            // under that key before adding the map entry.
                            TransferDataToFFTL(testDPA, dataDPAs[testKey]);
                            // Gap fill: when the cached series starts after the window start, the
                            // hours from baselineStart to one hour before the cache begins are
                            // requested from the loader.
                            if (testDPA.BeginDate > baselineStart) {
                                DateTime bgn = baselineStart;
                                DateTime end = testDPA.BeginDate.AddHours(-1);
                                try {
                                    testDPA = historicData.Loader.LoadHourlyData(
                                                                mp.OrisCode,
                                                                systemUSPs[monSys].Id_,
                                                                bgn,
                                                                end,
                                                                systemKeys[monSys],
                                                                false,
                                                                hhdParam,
                                                                monSys.FuelCode_) as IDPANumeric;
                                } catch {
                                    testDPA = null;
                                }
                                if (testDPA != null) {
                                    TransferDataToFFTL(testDPA, dataDPAs[testKey]);
                                } else {
                                    retVal = false;
                                }
                            }
                        }
                    } else if (baselineStart < reportStart) {
                        // No cached entry: a request is made only when the window starts before
                        // the report, spanning whole quarters from the first date of
                        // baselineStart's quarter to the end of the quarter holding the hour
                        // before the report, with that hour first capped at finishDeadline.
                        DateTime bgn = CalendarRoutines.GetFirstDateInQuarter(baselineStart);
                        DateTime end = reportStart.AddHours(-1);
                        if (end > finishDeadline) {
                            end = finishDeadline;
                        }
                        end = CalendarRoutines.GetLastDateTimeInQuarter(end);
                        try {
                            testDPA = historicData.Loader.LoadHourlyData(
                                                        mp.OrisCode,
                                                        systemUSPs[monSys].Id_,
                                                        bgn,
                                                        end,
                                                        systemKeys[monSys],
                                                        false,
                                                        hhdParam,
                                                        monSys.FuelCode_) as IDPANumeric;
                        } catch {
                            // A loader exception is treated like a null result; retVal becomes
                            // false and this system's series keeps what it already held.
                            testDPA = null;
                        }
                        if (testDPA != null) {
                            TransferDataToFFTL(testDPA, dataDPAs[testKey]);
                        } else {
                            retVal = false;
                        }
                    }
                }

                return retVal;
            }          // end private bool LoadDataFromHistory


            /// <summary>
            /// Copies the hours where the source and target series overlap, writing target index
            /// idx from source index idx+fIndexOffset; nothing is written when either end of the
            /// overlap cannot be placed.
            /// </summary>
            private void TransferDataToFFTL (IDPANumeric dpaReportData, IDPANumeric dpaFFTLData) {
                int fLocStart = -1;
                int fLocEnd = -1;
                int fIndexOffset = 0;

                // Target starts inside the source: copying begins at target index 0 and the offset
                // is the source index of that hour. Otherwise, when the source starts no later
                // than the target ends, copying begins at the target index of the source's first
                // hour and the negative offset maps that hour back to source index 0.
                if ( (dpaFFTLData.BeginDate>=dpaReportData.BeginDate) &&
                     (dpaFFTLData.BeginDate<=dpaReportData.EndDate) ) {
                    fLocStart = 0;
                    fIndexOffset = dpaReportData.IndexForTimestamp(dpaFFTLData.BeginDate);
                } else if (dpaReportData.BeginDate <= dpaFFTLData.EndDate) {
                    fLocStart = dpaFFTLData.IndexForTimestamp(dpaReportData.BeginDate);
                    fIndexOffset = -fLocStart;
                }

                // Target ends inside the source: copy through the target's last index; target runs
                // past the source end: stop at the target index of the source's last hour.
                // Example: a 48-hour target and a 24-hour source starting 12 hours later give
                // fLocStart 12, offset -12 and fLocEnd 35, copying source 0..23 into target
                // 12..35.
                if ( (dpaFFTLData.EndDate>=dpaReportData.BeginDate) &&
                     (dpaFFTLData.EndDate<=dpaReportData.EndDate) ) {
                    fLocEnd = dpaFFTLData.Count-1;
                } else if (dpaFFTLData.EndDate >= dpaReportData.EndDate) {
                    fLocEnd = dpaFFTLData.IndexForTimestamp(dpaReportData.EndDate);
                }

                // An index still at -1 means that end of the overlap was not placed; returning
                // leaves the target untouched.
                if ((fLocStart < 0)||(fLocEnd < 0)) {
                    return;
                }

                for (int idx = fLocStart; idx <= fLocEnd; ++idx) {
                    // Every overlapping hour is written, including hours without a value, so a
                    // later transfer overwrites an earlier one; each value is passed through Clone
                    // before it is stored.
                    dpaFFTLData.SetValue(idx, dpaReportData.GetValue_Decimal(idx+fIndexOffset).Clone());
                }
            }


        }     // end ReportDPAsAndLoadData





    /// <summary>
    /// Marks an hour as ramping when its load differs from a neighbour's by more than 15 percent of
    /// that neighbour, or is zero while the neighbour is not. Missing loads count as zero. Example:
    /// neighbour 100 and load 80 give |1 - 0.8| = 0.2 &gt; 0.15, ramping; load 90 gives 0.1, not
    /// ramping. dpaRamping needs at least two hours and dpaLoads at least as many.
    /// </summary>
    internal static void CalculateRamping (DPANumeric<TermiteDecimal> dpaLoads, DPA<bool> dpaRamping) {
        TermiteDecimal ldVal = dpaLoads.GetValue(0);
        // First hour: compared only with the next. A zero or missing neighbour is never divided by
        // and never sets the flag, and this hour is only ever set to true, so otherwise it keeps
        // the caller's initial value.
        if (dpaLoads.GetValue(1).GetValueOrDefault() != 0) {
            if ((Math.Abs(1 - ldVal.GetValueOrDefault() / dpaLoads.GetValue(1).GetValueOrDefault()) > 0.15m) || ldVal.GetValueOrDefault() == 0) {
                dpaRamping.SetValue(0, true);
            }
        }

        // Each middle hour is written on every pass, true or false, replacing any earlier value.
        for (int idx = 1; idx <= dpaRamping.Count - 2; ++idx) {    // 1 to -2
            ldVal = dpaLoads.GetValue(idx);
            TermiteDecimal ldPrev = dpaLoads.GetValue(idx-1);
            TermiteDecimal ldNext = dpaLoads.GetValue(idx+1);

            bool tmpVal = false;

            // Either neighbour alone can set the flag; both comparisons run and tmpVal is only
            // ever raised, never lowered.
            if (ldPrev.GetValueOrDefault() != 0) {
                if ((Math.Abs(1 - ldVal.GetValueOrDefault() / ldPrev.GetValueOrDefault()) > 0.15m) || ldVal.GetValueOrDefault() == 0) {
                    tmpVal = true;
                }
            }
            if (ldNext.GetValueOrDefault() != 0) {
                if ((Math.Abs(1 - ldVal.GetValueOrDefault() / ldNext.GetValueOrDefault()) > 0.15m) || ldVal.GetValueOrDefault() == 0) {
                    tmpVal = true;
                }
            }
            dpaRamping.SetValue(idx, tmpVal);
        }

        // Last hour: compared only with the hour before it and, like the first hour, set to true
        // or left as it was.
        ldVal = dpaLoads.GetValue(dpaRamping.Count - 1);
        TermiteDecimal ldNow = dpaLoads.GetValue(dpaRamping.Count - 2);
        if (ldNow.GetValueOrDefault() != 0) {
            if ((Math.Abs(1 - ldVal.GetValueOrDefault() / ldNow.GetValueOrDefault()) > 0.15m) || ldVal.GetValueOrDefault() == 0) {
                dpaRamping.SetValue(dpaRamping.Count - 1, true);
            }
        }
    }

    /// <summary>
    /// Flags an hour as co-firing when any key in that hour's otherFuelTimeKeys list has a present,
    /// non-zero fuel time in FuelUsageTimeDPAs at the same index; an empty list gives false.
    /// Indexes are used directly, so dpaCoFire, the key series and the fuel time series must start
    /// at the same hour.
    /// </summary>
    internal static void CalculateCoFire (ReportDPAsAndLoadData dataAndKeys, DPA<bool> dpaCoFire) {
        for (int idx = 0; idx <= dpaCoFire.Count-1; ++idx) {
            bool tmpCoFire = false;
            // The loop expects a list at this hour, as placed by the setup methods; the keys come
            // from the same map that filled FuelUsageTimeDPAs in that setup call, so each lookup
            // finds a series.
            foreach (string otherKey in dataAndKeys.otherFuelTimeKeys.GetValue(idx)) {
                TermiteDecimal testTime = dataAndKeys.FuelUsageTimeDPAs[otherKey].GetValue_Decimal(idx);
                // A missing fuel time counts as zero, so it never marks co-firing.
                if (testTime.GetValueOrDefault() != 0) {
                    tmpCoFire = true;
                }
            }
            dpaCoFire.SetValue(idx, tmpCoFire);
        }
    }

    /// <summary>
    /// Flags an hour as low load when its load lies below the lower operation boundary plus a
    /// quarter of the range up to the upper boundary. Example: lower 100 and upper 500 give 100 +
    /// 400/4 = 200, so a load of 150 is low and 250 is not. Hours with no monitoring-load record, a
    /// missing boundary or no load are written as false.
    /// </summary>
    internal static void CalculateLowLoad (DPANumeric<TermiteDecimal> dpaLoads, ReportDPAsAndLoadData dataAndKeys, DPA<bool> dpaLowLoad) {
        for (int idx = 0; idx <= dpaLowLoad.Count-1; ++idx) {
            bool lowLoad = false;
            MonitoringLoadData mlD = dataAndKeys.MonitorLoadData.GetValue(idx);
            if ( (mlD != null) &&
                 (mlD.UpperOperationBoundary != null) &&
                 (mlD.LowerOperationBoundary != null) &&
                 (dpaLoads.GetValue(idx).HasValue) ) {
                // The comparison is strict, so a load exactly at the threshold is not low; both
                // boundaries are cast to decimal so the threshold is worked out in decimal like
                // the load.
                if ( dpaLoads.GetValue(idx).GetValueOrDefault() <
                            (decimal)mlD.LowerOperationBoundary + 
                        ((decimal)mlD.UpperOperationBoundary - (decimal)mlD.LowerOperationBoundary) / 4) {
                    lowLoad = true;
                }

            }
            // Every hour is written, so earlier values in dpaLowLoad are always replaced.
            dpaLowLoad.SetValue(idx, lowLoad);
        }
    }


}

}
