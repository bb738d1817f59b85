using System;
using System.Collections.Generic;
using System.Linq;
using C7mDBIL;
using Lantarel.Breeze.DataImport;
using Lantarel.Breeze.JsonMonPlan;
using Lantarel.Breeze.OfficialData;
using Lantarel.Common.General;
using Lantarel.Breeze.General;
using Lantarel.SharedModels.Breeze;

namespace Lantarel.Breeze.EmissionsMain.DataPrep
{
    public static class SubpartTTTTHistory
    {
        #region Constants

        private const string cUnitYearMonthFmt = "{0,-6} {1,-4} {2,-5}";
        private const string cOneSetFmt = "{0,7}_{1,12}_{2,12}_{3,15}";
        private const string cFullLineFmt = "{0,-17} | {1,-49} | {2,-49} {3,-9}";

        #endregion


        /// <summary>
        /// RecalculateMonthlyHistoryData loads Subpart TTTT hourly history, calculates steam output and CO2 mass,
        /// and sums the calculations up to monthly totals.
        ///
        /// As of March 2023, stack emissions formats are nominally BREEZE-monthly and CEMS-quarterly,
        /// but (at least some) facilities actually use BREEZE-quarterly format and will need to switch
        /// to CEMS-quarterly format later.
        ///
        /// When that happens, we can't just clone hourly data from TTTT history up into TTTT in CEMSBreeze,
        /// because we use DPAs in CEMSBreeze. The only way to get DPAs is by loading or calculating them, so
        /// we have to do some calcs.
        /// 
        /// This function intentionally compares re-calculated TTTT data to data already stored in the CEMSBreeze
        /// database, for comparison purposes.
        /// </summary>
        public static bool RecalculateMonthlyHistoryData(
            string cedarSiteId, CedarDBBreeze breezeDb, MonitoringPlan mp,
            BreezeHourlyConfigDictionary breezeHourlyConfigRecords, DateTime firstDateInQuarter,
            HistoryData historyData, DPADictionary ttttHourlyHistoryDPAs)
        {
            bool result = true;
            BreezeHourlyConfigRecord dataRow = null;

            foreach (IUnitStackPipe usp in mp.UnitsStacksPipes_())
            {
                string itemNameForClearyear = HourlyParameterFunctions.AssembleItemName(mp.OrisCode, usp.Id_, BreezeHourlyParameterEnum.ClearYearAvgPressure_InHg, null);
                if (breezeHourlyConfigRecords.TryGetValue(itemNameForClearyear, out dataRow))
                {
                    // Units without a ClearYearAvgPressure config record are skipped entirely. The
                    // results are joined with &=, so one failing unit makes the overall result
                    // false while the other units still run.
                    result &= RecalculateMonthlyHistoryData_OneUSP(cedarSiteId, breezeDb, mp, usp, breezeHourlyConfigRecords, firstDateInQuarter, historyData, ttttHourlyHistoryDPAs);
                }
            }

            return result;
        }


        /// <summary>
        /// RecalculateMonthlyHistoryData_OneUSP loads Subpart TTTT hourly history for a unit, calculates steam output and CO2 mass, 
        /// and sums up to monthly totals.
        /// 
        /// Note that calculation cloned here is very similar but not identical to what's in EmissionsMainProcessor.
        /// </summary>
        private static bool RecalculateMonthlyHistoryData_OneUSP(string cedarSiteId, CedarDBBreeze breezeDb, MonitoringPlan mp, IUnitStackPipe usp,
            BreezeHourlyConfigDictionary breezeHourlyConfigRecords,
            DateTime firstDateInQuarter, HistoryData historyData, DPADictionary ttttHourlyHistoryDPAs)
        {
            bool result = true;
            string itemName;
            BreezeHourlyConfigRecord dataRow = null;
            DateTime lastDateTimeInPeriod = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter);
            // Subtracting one hour from the first date of the quarter lands in the previous
            // quarter, so this is the last hour before the current quarter. All recalculation
            // covers history up to that hour and never touches the current quarter.
            DateTime lastDateTimeInPrevPeriod = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter.AddHours(-1));

            // Skip this function if facility doesn't have steam output data in DB
            itemName = HourlyParameterFunctions.AssembleItemName(mp.OrisCode, usp.Id_, BreezeHourlyParameterEnum.SteamFlow_LbHr, null);
            if (!breezeHourlyConfigRecords.TryGetValue(itemName, out dataRow))
            {
                return result;
            }
            DateTime startDateTTTT = dataRow.DataSourceDate;
            // A TTTT start date after this quarter, or within it, leaves no earlier history to
            // recalculate. Both cases return true, meaning nothing to do rather than failure.
            if (startDateTTTT > lastDateTimeInPeriod)
            {
                return result;
            }

            // Skip this function if Subpart TTTT started at or after the start of this quarter
            if (firstDateInQuarter <= startDateTTTT)
            {
                return result;
            }

            // Find the previous operating months of the unit
            if (!FindStartDateOfEarliestOperatingMonth(mp, usp, firstDateInQuarter, startDateTTTT, historyData,
                out int countOpMonthsFound, out DateTime? startDateOfOldestOpMonth))
            {
                MessageRaising.RaiseMessage(SeverityLevel.BreezeCritical, "BEM-1433",
                    $"Error finding previous operating months for unit '{usp.Id_}' (Subpart TTTT start date={startDateTTTT})");
                return false;
            }
            // Finding no operating month is not an error. It returns true so the units that do
            // have history still get processed.
            if (countOpMonthsFound == 0 || startDateOfOldestOpMonth == null)
            {
                MessageRaising.RaiseMessage(SeverityLevel.Info, "BEM-1434",
                    $"Did not find any operating months for unit '{usp.Id_}' since Subpart TTTT start date {startDateTTTT}");
                return result;
            }
            MessageRaising.RaiseMessage(SeverityLevel.Info, "BEM-1435",
                $"Found {countOpMonthsFound} previous operating months for unit '{usp.Id_}'; earliest op month is {startDateOfOldestOpMonth}; will recalculate Subpart TTTT monthly data...");

            // Load hourly data
            result &= LoadHistoryHourlyData(mp, usp, (DateTime)startDateOfOldestOpMonth, lastDateTimeInPrevPeriod, HistoryLoadableHourlyParameter.NormalizedGrossLoad_PerCent, historyData, ttttHourlyHistoryDPAs);
            // Steam flow is loaded but not checked in CalculateHistoryHourlyData for matching
            // begin date or count, unlike gross load and BAF.
            result &= LoadHistoryHourlyData(mp, usp, (DateTime)startDateOfOldestOpMonth, lastDateTimeInPrevPeriod, HistoryLoadableHourlyParameter.SteamFlow_LbHr, historyData, ttttHourlyHistoryDPAs);
            result &= LoadHistoryHourlyData(mp, usp, (DateTime)startDateOfOldestOpMonth, lastDateTimeInPrevPeriod, HistoryLoadableHourlyParameter.HourlyParameter_BAF, historyData, ttttHourlyHistoryDPAs);
            // The hourly calculation assumes all three input DPAs are in the dictionary, so
            // processing stops here if any load failed.
            if (!result)
            {
                return false;
            }

            // Calculate hourly data and collect in DPAs
            result &= CalculateHistoryHourlyData(mp, usp, (DateTime)startDateOfOldestOpMonth, lastDateTimeInPrevPeriod, ttttHourlyHistoryDPAs);

            // Sum hourly data into monthly data
            result &= CalculateHistoryMonthlyData(cedarSiteId, mp, usp, (DateTime)startDateOfOldestOpMonth, lastDateTimeInPrevPeriod, ttttHourlyHistoryDPAs, out MonthlyDictionary<NSPS4TMonthlyDataRecord> historyMonthlyData_Calc);

            // Load monthly data from BREEZE database
            result &= LoadHistoryMonthlyDataFromDb(mp, usp, (DateTime)startDateOfOldestOpMonth, lastDateTimeInPrevPeriod, historyData, out MonthlyDictionary<NSPS4TMonthlyDataRecord> historyMonthlyData_FromDb);
            if (!result)
            {
                return false;
            }

            // Compare monthly data
            result &= CompareHistoryMonthlyDataCalcVsDb(usp, (DateTime)startDateOfOldestOpMonth, lastDateTimeInPrevPeriod, historyMonthlyData_Calc, historyMonthlyData_FromDb, out IList<NSPS4TMonthlyDataRecord> monthlyRecordsToUpdateInDb);

            // Write monthly data to database
            result &= WriteRecalculatedMonthlyDataToDb(cedarSiteId, breezeDb, monthlyRecordsToUpdateInDb);
            return result;
        }


        /// <summary>
        /// FindStartDateOfEarliestOperatingMonth counts the operating months of the unit, going back quarter by quarter
        /// from the current quarter to the start date of Subpart TTTT. Once at least 11 operating months are found,
        /// or the Subpart TTTT start date is reached, the function stops looking back and returns.
        /// startDateOfOldestOpMonth is set to the first date of the oldest operating month found.
        /// Note that the oldest operating month might be more than 11 months before the current quarter.
        /// </summary>
        private static bool FindStartDateOfEarliestOperatingMonth(
            MonitoringPlan mp, IUnitStackPipe usp, DateTime firstDateInQuarter, DateTime startDateTTTT,
            HistoryData historyDataTTTT, out int countOpMonthsFound, out DateTime? startDateOfOldestOpMonth)
        {
            DateTime monthToCheck = firstDateInQuarter;
            countOpMonthsFound = 0;
            startDateOfOldestOpMonth = null;

            // Iterate by quarter, stopping when 11 operating months are found or when too far back in history has been checked
            do
            {
                // Go back one quarter and get boundary dates of that period
                monthToCheck = monthToCheck.AddMonths(-3);
                DateTime lastHourOfQuarter = CalendarRoutines.GetLastDateTimeInQuarter(monthToCheck);
                // Clamping to the Subpart TTTT start date keeps the load from reaching before that
                // date. The loop condition then ends the search after this quarter, because
                // monthToCheck is no longer later than the start date.
                if (monthToCheck < startDateTTTT)                     // Prevent checking data that's too far back in history
                {
                    // Once clamped, monthToCheck may fall mid-month or mid-quarter, so the loop
                    // below walks the calendar months of the quarter and starts at monthToCheck.
                    monthToCheck = startDateTTTT;
                }

                // Load gross load data - we only need to find one hour per month with a positive value
                string itemNameGl = HistoryData.AssembleHourlyDataKey(mp.OrisCode, usp.Id_, HistoryLoadableHourlyParameter.NormalizedGrossLoad_PerCent, null);
                IDPANumeric dpaGrossLoad = (IDPANumeric)(historyDataTTTT.Loader.LoadHourlyData(mp.OrisCode, usp.Id_, monthToCheck,
                    lastHourOfQuarter, itemNameGl, false, HistoryLoadableHourlyParameter.NormalizedGrossLoad_PerCent));

                // Walk thru months in the quarter
                for (int oneMonth = 2; oneMonth >= 0; oneMonth--)
                {
                    DateTime monthStart = new DateTime(lastHourOfQuarter.Year, lastHourOfQuarter.Month, 1).AddMonths(oneMonth - 2);
                    if (monthStart.AddMonths(1) <= monthToCheck)
                    {
                        continue;
                    }
                    DateTime firstDateInMonth = monthStart < monthToCheck ? monthToCheck : monthStart;

                    // Searching the GL data by index must be faster than converting datetimes and searching by date
                    int indexOfFirstGL = dpaGrossLoad.IndexForTimestamp(firstDateInMonth);
                    // The last hour of the month is inclusive, so one hour is taken off the first
                    // hour of the next month. For May that gives 31 May 23:00, which is 744 hours
                    // after 1 May 00:00 and so 743 index steps later.
                    int indexOfLastGL = dpaGrossLoad.IndexForTimestamp(monthStart.AddMonths(1).AddHours(-1));   // AddHours() because lastHour is inclusive
                    for (int oneIndex = indexOfFirstGL; oneIndex <= indexOfLastGL; oneIndex++)
                    {
                        TermiteDecimal gl = dpaGrossLoad.GetValue_Decimal(oneIndex);
                        if (gl.GetValueOrDefault() > 0)
                        {
                            // If an actual GL, this is an operating month, so update counts and oldestOpMonth.
                            // Since the loops run backwards, the oldest operating month is the last one found in this function.
                            countOpMonthsFound++;
                            startDateOfOldestOpMonth = firstDateInMonth;
                            break;
                        }
                    }
                }

            } while ((countOpMonthsFound < 11) && (monthToCheck > startDateTTTT));

            // This always returns true; an empty history is reported to the caller through
            // countOpMonthsFound being zero.
            return true;
        }


        /// <summary>
        /// LoadHistoryHourlyData loads TTTT hourly data from history and adds the DPAs to TTTT hourly history DPAs.
        /// </summary>
        private static bool LoadHistoryHourlyData(MonitoringPlan mp, IUnitStackPipe usp, DateTime firstDateToLoad, DateTime lastDateTimeToLoad,
            HistoryLoadableHourlyParameter historyParam, HistoryData historyData, DPADictionary ttttHourlyHistoryDPAs)
        {
            bool isInteger;
            switch (historyParam)
            {
                case HistoryLoadableHourlyParameter.HourlyParameter_BAF:
                    isInteger = true;
                    break;

                case HistoryLoadableHourlyParameter.NormalizedGrossLoad_PerCent:
                case HistoryLoadableHourlyParameter.SteamFlow_LbHr:
                    isInteger = false;
                    break;
                default:
                    // Only these three parameters can be loaded here. Any other value returns
                    // false without adding anything to the dictionary.
                    return false;
            }

            string historyDataKey = HistoryData.AssembleHourlyDataKey(mp.OrisCode, usp.Id_, historyParam, null);

            // Load hourly data as a DPA for use below and also to be loaded into the facility object later, if needed
            IDPANumeric dpa = (IDPANumeric)(historyData.Loader.LoadHourlyData(mp.OrisCode, usp.Id_, firstDateToLoad,
                lastDateTimeToLoad, historyDataKey, isInteger, historyParam));

            // Add the history DPA to the DPA dictionary
            ttttHourlyHistoryDPAs.Add(historyDataKey, dpa);

            return true;
        }


        /// <summary>
        /// CalculateHistoryHourlyData calculates DPAs of the CO2 mass and steam output, and adds them to TtttHourlyHistoryDPAs.
        /// </summary>
        private static bool CalculateHistoryHourlyData(MonitoringPlan mp, IUnitStackPipe usp, DateTime firstDateToLoad,
            DateTime lastDateTimeToLoad, DPADictionary ttttHourlyHistoryDPAs)
        {
            bool success = true;
            IDPA dpaAsInterface;
            int historyDpaElementCount;

            // Check whether the DPAs exist and are all setup identically
            TimeSpan whole = lastDateTimeToLoad.Subtract(firstDateToLoad);
            // The period is inclusive of both ends, hence the +1. For 1 Jan 00:00 through 31 Mar
            // 23:00 (a 90-day span) this gives 2159 + 1 = 2160 hours.
            historyDpaElementCount = (int)whole.TotalHours + 1;
            string grossLoadDictionaryKey = HistoryData.AssembleHourlyDataKey(mp.OrisCode, usp.Id_, HistoryLoadableHourlyParameter.NormalizedGrossLoad_PerCent, null);

            IDPANumeric dpaGrossLoad = null;
            if (!ttttHourlyHistoryDPAs.TryGetValue(grossLoadDictionaryKey, out dpaAsInterface))
            {
                MessageRaising.RaiseMessage(SeverityLevel.BreezeCritical, "BEM-1437", $"Cannot find Subpart TTTT hourly history data (key={grossLoadDictionaryKey})");
                success = false;
            }
            else
            {
                dpaGrossLoad = (IDPANumeric)dpaAsInterface;
            }

            string steamFlowDictionaryKey = HistoryData.AssembleHourlyDataKey(mp.OrisCode, usp.Id_, HistoryLoadableHourlyParameter.SteamFlow_LbHr, null);
            IDPANumeric dpaSteamFlow = null;
            if (!ttttHourlyHistoryDPAs.TryGetValue(steamFlowDictionaryKey, out dpaAsInterface))
            {
                MessageRaising.RaiseMessage(SeverityLevel.BreezeCritical, "BEM-1438", $"Cannot find Subpart TTTT hourly history data (key={steamFlowDictionaryKey})");
                success = false;
            }
            else
            {
                dpaSteamFlow = (IDPANumeric)dpaAsInterface;
            }

            string bafDictionaryKey = HistoryData.AssembleHourlyDataKey(mp.OrisCode, usp.Id_, HistoryLoadableHourlyParameter.HourlyParameter_BAF, null);
            IDPANumeric dpaBAF = null;
            if (!ttttHourlyHistoryDPAs.TryGetValue(bafDictionaryKey, out dpaAsInterface))
            {
                MessageRaising.RaiseMessage(SeverityLevel.BreezeCritical, "BEM-1439", $"Cannot find Subpart TTTT hourly history data (key={bafDictionaryKey})");
                success = false;
            }
            else
            {
                dpaBAF = (IDPANumeric)dpaAsInterface;
            }

            if (!success)
            {
                return false;
            }

            // Every DPA is indexed by the same position. A different begin date or count would
            // pair hours that don't match, or read beyond the end of an array, so the calculation
            // stops instead.
            if (dpaGrossLoad.BeginDate != firstDateToLoad || dpaBAF.BeginDate != firstDateToLoad)
            {
                MessageRaising.RaiseMessage(SeverityLevel.High, "BEM-1440", $"DPA begin dates do not match ({firstDateToLoad}, {dpaGrossLoad.BeginDate}, {dpaBAF.BeginDate})");
                return false;
            }
            if (dpaGrossLoad.Count != historyDpaElementCount || dpaBAF.Count != historyDpaElementCount)
            {
                MessageRaising.RaiseMessage(SeverityLevel.High, "BEM-1441", $"DPA hour counts do not match ({historyDpaElementCount}, {dpaGrossLoad.Count}, {dpaBAF.Count})");
                return false;
            }

            // Create and setup out-DPAs
            string outputCo2KgDictionaryKey = HistoryData.AssembleHourlyDataKey(mp.OrisCode, usp.Id_, HistoryLoadableHourlyParameter.Co2MassCalc_kg, null);
            DPANumeric<TermiteDecimal> dpaCo2Kg = new DPANumeric<TermiteDecimal>("[BEM-1442]", firstDateToLoad, historyDpaElementCount, TimeInterval.OneHour, outputCo2KgDictionaryKey);
            dpaCo2Kg.RoundingDigits = 0;

            string outputMWhDictionaryKey = HistoryData.AssembleHourlyDataKey(mp.OrisCode, usp.Id_, HistoryLoadableHourlyParameter.CalcHourlyMWh, null);
            DPANumeric<TermiteDecimal> dpaMWh = new DPANumeric<TermiteDecimal>("[BEM-1443]", firstDateToLoad, historyDpaElementCount, TimeInterval.OneHour, outputMWhDictionaryKey);

            // Walk thru elements of the input DPAs and calculate into the output DPAs
            for (int oneIndex = 0; oneIndex < historyDpaElementCount; oneIndex++)
            {
                // CO2 Mass
                TermiteDecimal bafValue = dpaBAF.GetValue_Decimal(oneIndex);
                TermiteDecimal grossLoadValue = dpaGrossLoad.GetValue_Decimal(oneIndex);

                // An hour with a null BAF gets a null CO2 value, which later keeps that hour out
                // of ValidOpHours and the monthly CO2 sum.
                TermiteDecimal calculatedCO2 = bafValue.HasValue
                    ? new TermiteDecimal(TTTTCalcs.CalculateHourlyCO2kg((decimal?)bafValue, (decimal?)grossLoadValue))
                    : new TermiteDecimal();

                dpaCo2Kg.SetValue(oneIndex, calculatedCO2);

                // MWh
                TermiteDecimal steamFlowValue = dpaSteamFlow.GetValue_Decimal(oneIndex);
                // MWh is calculated for every hour, even when BAF is null; how null inputs come
                // out is decided by TTTTCalcs.
                TermiteDecimal calculatedMWh = new TermiteDecimal(TTTTCalcs.CalculateHourlyMWh((decimal?)steamFlowValue, (decimal?)grossLoadValue));
                dpaMWh.SetValue(oneIndex, calculatedMWh);
            }

            // DPA rounding has to take place AFTER all the calculations above. Otherwise, the rounding is calced independently
            // into every DPA that relies on the rounded DPA, giving different (wrong) results.
            dpaCo2Kg.RoundAllValues();

            // Save and return calculated DPAs
            ttttHourlyHistoryDPAs.Add(outputCo2KgDictionaryKey, dpaCo2Kg);
            ttttHourlyHistoryDPAs.Add(outputMWhDictionaryKey, dpaMWh);
            return success;
        }


        /// <summary>
        /// CalculateHistoryMonthlyData loads unit TTTT hourly DPAs (gross load, CO2 and MWh calc), sums them up to monthly totals,
        /// and stores the new monthly data object, and returns.
        /// </summary>
        private static bool CalculateHistoryMonthlyData(string cedarSiteId, MonitoringPlan mp, IUnitStackPipe usp, DateTime startDateOfRecalcPeriod, DateTime lastHourInRecalcPeriod,
            DPADictionary ttttHourlyHistoryDPAs, out MonthlyDictionary<NSPS4TMonthlyDataRecord> historyMonthlyData_Calc)
        {
            bool result = true;
            string dictionaryKey;
            IDPA dpaAsInterface;

            // Create a monthly values dictionary with entries for one unit for each month in the monitoring period
            historyMonthlyData_Calc = new MonthlyDictionary<NSPS4TMonthlyDataRecord>();
            // One empty record is made for each month, starting at the recalc start date and
            // stepping by calendar month. A month with no hours still appears in the comparison
            // with null totals.
            for (DateTime firstDateOfOneMonth = startDateOfRecalcPeriod; firstDateOfOneMonth <= lastHourInRecalcPeriod; firstDateOfOneMonth = firstDateOfOneMonth.AddMonths(1))
            {
                historyMonthlyData_Calc.Add(usp.Id_, firstDateOfOneMonth, new NSPS4TMonthlyDataRecord
                {
                    SiteId = cedarSiteId,
                    Oris = mp.OrisCode,
                    UnitStackPipeId = usp.Id_,
                    Year = firstDateOfOneMonth.Year,
                    Month = firstDateOfOneMonth.Month
                });
            }

            // Load CEMSBreeze DPAs with the data to summarize in this function
            dictionaryKey = HistoryData.AssembleHourlyDataKey(mp.OrisCode, usp.Id_, HistoryLoadableHourlyParameter.NormalizedGrossLoad_PerCent, null);
            result &= ttttHourlyHistoryDPAs.TryGetValue(dictionaryKey, out dpaAsInterface);
            // The casts run before result is checked. A missing key leaves a null reference here,
            // but it is not used because the method returns just below.
            IDPANumeric dpaGrossLoad = (IDPANumeric)dpaAsInterface;

            dictionaryKey = HistoryData.AssembleHourlyDataKey(mp.OrisCode, usp.Id_, HistoryLoadableHourlyParameter.Co2MassCalc_kg, null);
            result &= ttttHourlyHistoryDPAs.TryGetValue(dictionaryKey, out dpaAsInterface);
            IDPANumeric dpaCO2Kg = (IDPANumeric)dpaAsInterface;

            dictionaryKey = HistoryData.AssembleHourlyDataKey(mp.OrisCode, usp.Id_, HistoryLoadableHourlyParameter.CalcHourlyMWh, null);
            result &= ttttHourlyHistoryDPAs.TryGetValue(dictionaryKey, out dpaAsInterface);
            IDPANumeric dpaMWh = (IDPANumeric)dpaAsInterface;

            // Confirm that we found hourly data in CEMSBreeze DB to summarize
            if (!result)
            {
                MessageRaising.RaiseMessage(SeverityLevel.MediumHigh, "BEM-1444", "Cannot find hourly data to recalculate Subpart TTTT monthly history data");
                return false;
            }

            // Check whether the DPAs are consistent
            if ((dpaGrossLoad.BeginDate != startDateOfRecalcPeriod) || (dpaCO2Kg.BeginDate != startDateOfRecalcPeriod) ||
                (dpaMWh.BeginDate != startDateOfRecalcPeriod) ||
                (dpaGrossLoad.Count != dpaCO2Kg.Count) || (dpaGrossLoad.Count != dpaMWh.Count))
            {
                MessageRaising.RaiseMessage(SeverityLevel.High, "BEM-1445", "Hourly DPAs have inconsistent setups; cannot recalculate Subpart TTTT monthly history data");
                return false;
            }

            // Walk thru elements of the DPAs, summing up to monthly values
            for (int oneIndex = 0; oneIndex < dpaGrossLoad.Count; oneIndex++)
            {
                // It's possible to have a valid time-date with a null value, due to missing data or startup.
                TermiteDecimal grossLoadValue = dpaGrossLoad.GetValue_Decimal(oneIndex);
                // A null gross load means the hour is skipped. Only hours with a value set
                // HasNonNullOptime_, and that includes zero load.
                if (!grossLoadValue.HasValue)
                {
                    continue;
                }

                DateTime tstamp = dpaGrossLoad.TimestampForIndex(oneIndex);
                NSPS4TMonthlyDataRecord dataObjectForOneMonth = historyMonthlyData_Calc.Item(usp.Id_, tstamp);
                dataObjectForOneMonth.HasNonNullOptime_ = true;
                // Only positive load counts as an operating hour. ValidOpHours and the sums also
                // need both the CO2 and the MWh value, so a month with op hours but no valid hours
                // keeps null CO2Kg and EnergyOutputMWh.
                if (grossLoadValue.GetValueOrDefault() > 0)
                {
                    TermiteDecimal mwhValue = dpaMWh.GetValue_Decimal(oneIndex);
                    TermiteDecimal co2KgValue = dpaCO2Kg.GetValue_Decimal(oneIndex);

                    dataObjectForOneMonth.OpHours = dataObjectForOneMonth.OpHours.GetValueOrDefault() + 1;
                    if (co2KgValue.HasValue && mwhValue.HasValue)
                    {
                        dataObjectForOneMonth.ValidOpHours = dataObjectForOneMonth.ValidOpHours.GetValueOrDefault() + 1;
                        dataObjectForOneMonth.CO2Kg = dataObjectForOneMonth.CO2Kg.GetValueOrDefault() + co2KgValue.GetValueOrDefault();
                        dataObjectForOneMonth.EnergyOutputMWh = dataObjectForOneMonth.EnergyOutputMWh.GetValueOrDefault() + mwhValue.GetValueOrDefault();
                    }
                }
            }

            foreach (var oneMonthlyValues in historyMonthlyData_Calc.Values)
            {
                // Monthly CO2Kg values must be rounded (complicated code just to avoid the risk of a null ref exception)
                if (oneMonthlyValues.CO2Kg != null)
                {
                    // Math.Round on a decimal uses banker's rounding, so 4047.5 becomes 4048 and
                    // 4046.5 becomes 4046.
                    oneMonthlyValues.CO2Kg = Math.Round((decimal)oneMonthlyValues.CO2Kg);
                }

                // Monthly MWh values must be rounded (complicated code just to avoid the risk of a null ref exception)
                if (oneMonthlyValues.EnergyOutputMWh != null)
                {
                    oneMonthlyValues.EnergyOutputMWh = Math.Round((decimal)oneMonthlyValues.EnergyOutputMWh);
                }
            }

            return true;
        }


        /// <summary>
        /// LoadHistoryMonthlyDataFromDb loads the Subpart TTTT monthly records of a unit for the recalc period.
        /// </summary>
        private static bool LoadHistoryMonthlyDataFromDb(MonitoringPlan mp, IUnitStackPipe usp, DateTime startDateOfRecalcPeriod, DateTime lastHourInRecalcPeriod,
            HistoryData historyData, out MonthlyDictionary<NSPS4TMonthlyDataRecord> historyMonthlyData_FromDb)
        {
            // Load data from DB (this function can't assume TTTT in History has already been switched to Breeze format and DB has monthly data)
            bool result = true;
            historyMonthlyData_FromDb = new MonthlyDictionary<NSPS4TMonthlyDataRecord>();
            IList<NSPS4TMonthlyDataRecord> ttttMonthlyRecords = historyData.Loader.LoadTTTTMonthlyData(mp.OrisCode, usp.Id_, startDateOfRecalcPeriod, lastHourInRecalcPeriod);

            // A null list from the loader marks a failed load. An empty list is still a success,
            // and every calculated month is then treated as new.
            if (ttttMonthlyRecords == null)
            {
                MessageRaising.RaiseMessage(SeverityLevel.MediumHigh, "BEM-1446",
                    $"Cannot load Subpart TTTT monthly history data for unit '{usp.Id_}' for {startDateOfRecalcPeriod} thru {lastHourInRecalcPeriod}.");
                result = false;
            }

            if (result)
            {
                foreach (var dataFromDb in ttttMonthlyRecords)
                {
                    // Records are keyed by their own unit id and month. This must match
                    // BuildKey(usp.Id_, ...) in the comparison, or stored months will look
                    // missing.
                    historyMonthlyData_FromDb.Add(dataFromDb.UnitStackPipeId, dataFromDb.FirstDateOfMonth_, dataFromDb);
                }
            }
            return result;
        }


        /// <summary>
        /// CompareHistoryMonthlyDataCalcVsDb receives two monthly dictionaries/collections of historical values, logs a comparison,
        /// and returns a collection of monthly data values that need to be written to the database.
        /// 
        /// Logging is:
        ///   UnitId(6 chars)  Year(4char)  Month(5char)  DB_OpHours  DB_ValidOpHours  DB_EnergyOutputMWh  DB_CO2Kg  Calc_OpHours  Calc_ValidOpHours  Calc_EnergyOutputMWh  Calc_CO2Kg  WriteNewValuesToDb
        /// </summary>
        private static bool CompareHistoryMonthlyDataCalcVsDb(IUnitStackPipe usp, DateTime startDateOfRecalcPeriod, DateTime lastHourInRecalcPeriod,
            MonthlyDictionary<NSPS4TMonthlyDataRecord> historyMonthlyData_Calc, MonthlyDictionary<NSPS4TMonthlyDataRecord> historyMonthlyData_FromDb,
            out IList<NSPS4TMonthlyDataRecord> monthlyRecordsToUpdateInDb)
        {
            // The month is normalised to the 1st of the month here, while the calculated
            // dictionary was keyed from the unnormalised start date. This relies on
            // MonthlyDictionary keys ignoring the day.
            DateTime firstDateInMonth = new DateTime(startDateOfRecalcPeriod.Year, startDateOfRecalcPeriod.Month, 1);
            monthlyRecordsToUpdateInDb = new List<NSPS4TMonthlyDataRecord>();

            // Write table headers to log
            string[] tableHeaders = WriteMonthlyDataToLog_GetHeaders();
            foreach (var oneHeader in tableHeaders)
            {
                MessageRaising.RaiseMessage(SeverityLevel.Info, "BEM-1447", oneHeader);
            }

            for (DateTime firstDateInMonthLocal = firstDateInMonth; firstDateInMonthLocal <= lastHourInRecalcPeriod; firstDateInMonthLocal = firstDateInMonthLocal.AddMonths(1))
            {
                // Log one line per month
                string monthKey = MonthlyDictionary<NSPS4TMonthlyDataRecord>.BuildKey(usp.Id_, firstDateInMonthLocal);
                bool needToWriteRecalcDataToDb = false;
                NSPS4TMonthlyDataRecord monthlyDataCalc = null;
                historyMonthlyData_Calc.TryGetValue(monthKey, out monthlyDataCalc);

                NSPS4TMonthlyDataRecord monthlyDataFromDb = null;
                historyMonthlyData_FromDb.TryGetValue(monthKey, out monthlyDataFromDb);

                if (monthlyDataCalc != null)
                {
                    // A month is written when it has no stored row or when any of the four totals
                    // differ. Months that exist only in the database are logged but never written.
                    if (monthlyDataFromDb == null ||
                        AreValuesDifferent(monthlyDataCalc.CO2Kg, monthlyDataFromDb.CO2Kg) ||
                        AreValuesDifferent(monthlyDataCalc.EnergyOutputMWh, monthlyDataFromDb.EnergyOutputMWh) ||
                        AreValuesDifferent(monthlyDataCalc.OpHours, monthlyDataFromDb.OpHours) ||
                        AreValuesDifferent(monthlyDataCalc.ValidOpHours, monthlyDataFromDb.ValidOpHours))
                    {
                        needToWriteRecalcDataToDb = true;
                        if (monthlyDataFromDb != null)
                        {
                            // Copying the stored RecordId makes the write update the existing row.
                            // A record without it has no stored RecordId to match on.
                            monthlyDataCalc.RecordId = monthlyDataFromDb.RecordId;
                        }
                        monthlyRecordsToUpdateInDb.Add(monthlyDataCalc);
                    }
                }

                MessageRaising.RaiseMessage(SeverityLevel.Info, "BEM-1448",
                    WriteMonthlyDataToLog_GetOneMonthFullLine(firstDateInMonthLocal, monthlyDataFromDb, monthlyDataCalc, needToWriteRecalcDataToDb));
            }

            MessageRaising.RaiseMessage(SeverityLevel.Info, "BEM-1449", WriteMonthlyDataToLog_GetSeparatorLine());
            return true;
        }


        /// <summary>
        /// AreValuesDifferent compares values from two collections of monthly quarterly data.
        /// The purpose of this function is to determine whether BEM has calculated different values than
        /// are already in the monthly data collection, and therefore need to be saved back to the DB.
        /// </summary>
        private static bool AreValuesDifferent(decimal? x, decimal? y)
        {
            // If one of the values in null and the other one isn't, they're different
            if (x.HasValue ^ y.HasValue)
            {
                return true;
            }

            // Otherwise both are null or both are non-null, so compare the values
            return (x.GetValueOrDefault() != y.GetValueOrDefault());
        }


        private static bool AreValuesDifferent(int? x, int? y)
        {
            // If one of the values in null and the other one isn't, they're different
            if (x.HasValue ^ y.HasValue)
            {
                return true;
            }

            // Otherwise both are null or both are non-null, so compare the values
            return (x.GetValueOrDefault() != y.GetValueOrDefault());
        }


        /// <summary>
        /// WriteMonthlyDataToLog_Get* write human-friendly logging lines of monthly data in a table format.
        /// 
        /// The "* WriteMonthlyDataToLog_GetHeaders" function returns four strings for a table header:
        ///      =====================================================================================================================================
        ///                                             | DATA IN DATABASE                                  | RECALCULATED DATA                                   
        ///      UnitId year month  OpHours_ValidOpHours_MWh_CO2Kg  OpHours_ValidOpHours_MWh_CO2Kg  WriteToDb
        ///      -------------------------------------------------------------------------------------------
        ///      
        /// 
        /// "* WriteMonthlyDataToLog_GetOneMonthFullLine" returns a single logging line such as:
        ///      BL61        2021 05      0        0            0            0     |     736        736    8858.00     4047.00    |     736        736    8858.00     4047.00    no 
        /// which occurred when 5/2021 at BL61 in-db data already matches calculations.
        /// </summary>
        private static string[] WriteMonthlyDataToLog_GetHeaders()
        {
            // cUnitYearMonthFmt = "{0,-6} {1,-4} {2,-5}"   UnitId year month
            string tableHeaderLeft = string.Format(cUnitYearMonthFmt, "UnitId", "Year", "Month");

            // cOneSetFmt = "{0,7}_{1,12}_{2,12}_{3,15}  OpHours_ValidOpHours_MWh_CO2Kg
            string headerFragment = string.Format(cOneSetFmt, "OpHours", "ValidOpHours", "MWh", "CO2Kg").Replace('_', ' ');

            string[] tableHeaders = new string[]
            {
                // Horizontal line
                WriteMonthlyDataToLog_GetSeparatorLine(),
                // cFullLineFmt = "{0,-17} | {1,-49} | {2,-49} {3,-9}"
                string.Format(cFullLineFmt, "", "DATA IN DATABASE", "RECALCULATED DATA", ""),
                string.Format(cFullLineFmt, tableHeaderLeft, headerFragment, headerFragment, "WriteToDb"),
                // Horizontal line
                WriteMonthlyDataToLog_GetSeparatorLine('-')
            };
            return tableHeaders;
        }


        private static string WriteMonthlyDataToLog_GetSeparatorLine(char lineCharacter = '=')
        {
            // cFullLineFmt = "{0,-17} | {1,-49} | {2,-49} {3,-9}"
            return new string(lineCharacter, string.Format(cFullLineFmt, "", "", "", "").Length);
        }


        private static string WriteMonthlyDataToLog_GetOneMonthData(NSPS4TMonthlyDataRecord oneMonthlyData)
        {
            // cOneSetFmt = "{0,7}_{1,12}_{2,12}_{3,15}
            // necessary to replace spaces with 'figure spaces'
            string line = string.Format(cOneSetFmt, oneMonthlyData?.OpHours, oneMonthlyData?.ValidOpHours, oneMonthlyData?.EnergyOutputMWh, oneMonthlyData?.CO2Kg);
            return line.Replace(' ', '\u2007').Replace('_', ' ');
        }


        private static string WriteMonthlyDataToLog_GetOneMonthFullLine(DateTime firstDateInMonth, NSPS4TMonthlyDataRecord oneMonthlyData_FromDb,
            NSPS4TMonthlyDataRecord oneMonthlyData_Calc, bool needToWriteRecalcDataToDb)
        {
            // cFullLineFmt = "{0,-17} | {1,-49} | {2,-49} {3,-9}"    DATA IN DATABASE  RECALCULATED DATA  WriteToDb
            string line = cFullLineFmt;
            string[] args = new string[]
            {
                // cUnitYearMonthFmt = "{0,-6} {1,-4} {2,-5}"   UnitId year month
                string.Format(cUnitYearMonthFmt, oneMonthlyData_FromDb?.UnitStackPipeId ?? oneMonthlyData_Calc?.UnitStackPipeId ?? "", firstDateInMonth.Year, firstDateInMonth.Month),
                // cOneSetFmt = "{0,7}_{1,12}_{2,12}_{3,15}    OpHours_ValidOpHours_MWh_CO2Kg
                WriteMonthlyDataToLog_GetOneMonthData(oneMonthlyData_FromDb),
                WriteMonthlyDataToLog_GetOneMonthData(oneMonthlyData_Calc),
                needToWriteRecalcDataToDb ? "YES" : "no",
            };

            return string.Format(line, args);
        }


        /// <summary>
        /// WriteRecalculatedMonthlyDataToDb writes a supplied collection of recalculated monthly quarterly reporting data to the database.
        /// </summary>
        private static bool WriteRecalculatedMonthlyDataToDb(string cedarSiteId, CedarDBBreeze breezeDb, IList<NSPS4TMonthlyDataRecord> monthlyRecordsToUpdateInDb)
        {
            bool success = true;

            foreach (var oneRecord in monthlyRecordsToUpdateInDb)
            {
                // Every record is attempted even after one fails. The result is false if any
                // single update fails.
                if (!breezeDb.UpdateNsps4TMonthlyDataRecord(cedarSiteId, oneRecord))
                {
                    MessageRaising.RaiseMessage(SeverityLevel.MediumHigh, "BEM-1450", $"Cannot save/update Subpart TTTT monthly values for unit '{oneRecord.UnitStackPipeId}' for {oneRecord.FirstDateOfMonth_:yyyy MM}.");
                    success = false;
                }
            }
            return success;
        }
    }
}
