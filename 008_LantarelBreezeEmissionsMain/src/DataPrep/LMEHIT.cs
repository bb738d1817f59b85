/*
 * Prepares quarterly heat-input data for units that use long-term fuel flow (LTFF). PrepareData
 * walks each unit, stack or pipe with an LTFF method in the quarter. For each fuel, it sums the
 * monthly fuel usage and picks a gross calorific value (GCV) into ReportedLTFFData records, then
 * derives their total heat input. It then fills the hourly heat-input and MODC arrays for the
 * unit. These come from maximum hourly heat input (MHHI) defaults where configured or where LTFF
 * data is unusable, and otherwise from apportioning LTFF heat across operating hours by load. The
 * two nested helper classes look up and create the raw and reported arrays and LTFF records that
 * these steps share through the dictionaries passed in.
 */
using System;
using System.Collections.Generic;
using System.Linq;


using Lantarel.Common.General;
using Lantarel.Breeze.DataImport;
using Lantarel.Breeze.EmissionsMain.DataPrep;
using Lantarel.Breeze.JsonMonPlan;
using Lantarel.Breeze.JsonEmissions;
using Lantarel.SharedModels.Breeze;
using Lantarel.Breeze.General;


namespace Lantarel.Breeze.EmissionsMain.DataPrep
{
    /// <summary>
    /// Stateless entry point for LME heat-input preparation; every step works on the dictionaries
    /// handed to PrepareData and adds new LTFF records and hourly arrays to them.
    /// </summary>
    public static class LMEHIT
    {
        /// <summary>
        /// Returns true only if every per-fuel LTFF step and every per-unit heat-input step
        /// reported success. Failures are collected with &amp;= so later units are still processed.
        /// firstDateInQuarter must be the quarter's first timestamp, because each quarter-end and
        /// month offset below is derived from it.
        /// </summary>
        internal static bool PrepareData(MonitoringPlan mp, BreezeHourlyConfigDictionary breezeHourlyConfigRecords, DateTime firstDateInQuarter, DPADictionary rawHourlyData, DPADictionary reportHourlyData, Dictionary<string, ReportedLTFFData> reportLTFFData)
        {
            bool bRetVal = true;

            // Used to test which monitoring systems overlap the quarter.
            DateTime lastDateInQuarter = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter);

            // Find all long-term fuel flow systems and prepare LTFF data for the quarter

            foreach (IUnitStackPipe usp in mp.UnitsStacksPipes_())
            {
                // Units without a long-term fuel flow method anywhere in the quarter get no LTFF
                // or heat-input processing here.
                if (usp.IsMonMethodDefined_(MonMethodCategory.LongTermFuelFlow, firstDateInQuarter, lastDateInQuarter))
                {
                    // Holds the fuel codes already handled for this unit, each wrapped in dashes.
                    // A second AFR/ERF system for the same fuel is skipped.
                    string processedFuels = "";

                    // It's possible to configure the plan with more than one LTFF system per unit/stack/pipe. We can
                    // use data only from the first system. But given that, I made the code report and save each fuel
                    // in a summarized manner, i.e., use the first LTFF for gas, first LTFF for oil, first LTFF for coal,
                    // and first LTFF for "other" fuel.

                    foreach (IMonitoringSystem ms in usp.Systems_)
                    {
                        // The dashes make the IndexOf test below match a whole fuel code rather
                        // than a fragment of a longer one.
                        string testname = "-" + ms.FuelCode_ + "-";

                        // Only AFR and ERF system types carry LTFF data; other systems on the unit
                        // are ignored here.
                        if (ms.SystemTypeCode == SystemTypeCodeType.AFR || ms.SystemTypeCode == SystemTypeCodeType.ERF)
                        {
                            // The system's active period must overlap the quarter. Without the
                            // fuel check, a second system for a fuel would add its usage into the
                            // same LTFF record again.
                            if (ms.BeginDateHour_ <= lastDateInQuarter && ms.EndDateHour_ >= firstDateInQuarter && (processedFuels.IndexOf(testname) < 0))
                            {
                                // Builds or updates the LTFF record for this fuel; it must run
                                // before the heat-input step below, which reads those records.
                                bRetVal &=
                                    PrepareData_LTFFOneFuel(mp, usp, firstDateInQuarter, rawHourlyData,
                                           reportHourlyData, reportLTFFData, ms);
                                // Marked as processed even if preparation failed, so a later
                                // system for the same fuel is still skipped.
                                processedFuels += testname;
                            }
                        }
                    }

                    // Now expand the data from LTFF to one hour at a time HIT

                    bRetVal &=
                        PrepareData_HIOneUnit(mp, usp, breezeHourlyConfigRecords, firstDateInQuarter, reportHourlyData,
                            reportLTFFData);
                }
            }
            // The value is false if any of the combined steps failed; work already done is kept in
            // the dictionaries either way.
            return bRetVal;
        }


        /// <summary>
        /// Reads one value per month from the raw LTFF quantity and GCV arrays. It accumulates them
        /// into the quarter's LTFF record, or into the May–June record for months 5 and 6 when
        /// ozone-season values are reported. It then computes heat input and adds the records to
        /// reportLTFFData. If any setup fails, nothing is added.
        /// </summary>
        private static bool PrepareData_LTFFOneFuel(MonitoringPlan mp, IUnitStackPipe usp, DateTime firstDateInQuarter, DPADictionary rawHourlyData, DPADictionary reportHourlyData, Dictionary<string, ReportedLTFFData> reportLTFFData, IMonitoringSystem ms)
        {
            bool bRetVal = true;


            // Used as a fallback date when looking up the fuel flow units of measure in the
            // monitoring plan.
            DateTime lastDateInQuarter = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter);

            // Prepare all reporting keys for this fuel.
            // All of these constructors will produce error/info messges as appropriate

            RawKeysAndDPAs rawKD = new RawKeysAndDPAs();
            // Setup in step 1 finds or creates the LTFF record(s) for this fuel; the raw setup
            // fails if either the quantity or the GCV array is absent.
            ReportKeysAndDPAs reportKD = new ReportKeysAndDPAs();
            // Both setups run even when the first fails, so every missing-data message is raised.
            bRetVal &= rawKD.Setup(mp, usp, ms.FuelCode_, firstDateInQuarter, rawHourlyData);
            // Step1_LTFFPrep is what makes Setup create dataLTFF and, in quarter 2 with ozone
            // reporting, dataLTFFMayJune.
            bRetVal &= reportKD.Setup(mp, usp, ms.FuelCode_, firstDateInQuarter, reportHourlyData, reportLTFFData, KDStepLME.Step1_LTFFPrep);
            // Because results are combined with &=, one failed setup skips all monthly processing
            // and saving for this fuel.
            if (bRetVal)
            {
                // When any hour in the quarter has data ...
                if (reportKD.dpaUnitTime.IsAnyValueNonZero() == false) { return bRetVal; }

                // Find LTFF data for each month in the quarter

                for (int q = 0; q <= 2; q++)
                {
                    // q runs 0..2, so a quarter starting in April reads April, May and June in
                    // turn.
                    DateTime monthBeginTimestamp = firstDateInQuarter.AddMonths(q);
                    int monthNumber = monthBeginTimestamp.Month;

                    // The monthly LTFF value is read at the month's first timestamp only; values
                    // at other hours of the month are not looked at.
                    TermiteDecimalMC vmcLTFF = rawKD.dpaLTFFQuantity.GetVMC_DecimalMC(monthBeginTimestamp);
                    // Offline months are skipped entirely and add nothing to the totals. A nonzero
                    // value under an offline code is still flagged as an error.
                    if (MCFunctions.IsMonitorCodeDown(vmcLTFF.MC))
                    {
                        if (vmcLTFF.IsNullOrZero == false)
                        {
                            MessageRaising.RaiseMessage( SeverityLevel.Error, "BEM-1394", string.Format("{0:yyyy-MM-dd} {1} Fuel usage is not zero but monitor code is offline", monthBeginTimestamp, ms.FuelCode_));
                        }
                        continue;
                    }

                    ReportedLTFFData currentLTFFData;
                    // With ozone-season reporting, May and June go to the second record. Such
                    // months only occur in a quarter that starts in April, the quarter for which
                    // Setup creates that record.
                    if (mp.ReportsOzoneSeasonSummaryValues_ && (monthNumber == 5 || monthNumber == 6))
                        currentLTFFData = reportKD.dataLTFFMayJune;
                    else
                        currentLTFFData = reportKD.dataLTFF;
                    // Overwritten on every processed month, so it ends up holding the last system
                    // written for this record.
                    currentLTFFData.MonitoringSystemId = ms.MonitoringSystemId;

                    // A value with a bad monitor code is never added to the total. Only the final
                    // branch (present but not missing, not offline) marks the record invalid.
                    if (MCFunctions.IsMonitorCodeGood(vmcLTFF.MC) == false)
                    {
                        if (IsValueMissingInDB(vmcLTFF))
                        {
                            MessageRaising.RaiseMessage(SeverityLevel.INFO, "BEM-1396", string.Format("{0:yyyy-MM-dd} Monitor code {1:00} indicates {2} fuel usage value is not present; this data point will be ignored", monthBeginTimestamp, (int)vmcLTFF.MC, ms.FuelCode_));
                        }
                        else if (MCFunctions.IsMonitorCodeDown(vmcLTFF.MC))
                        {
                            MessageRaising.RaiseMessage(SeverityLevel.INFO, "BEM-1397", string.Format("{0:yyyy-MM-dd} Monitor code {1:00} indicates {2} fuel usage value ({3}) is offline; this data point will be ignored", monthBeginTimestamp, (int)vmcLTFF.MC, ms.FuelCode_, vmcLTFF.GetValueOrDefault()));
                        }
                        else
                        {
                            MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-1398", string.Format("{0:yyyy-MM-dd} Monitor code {1:00} indicates {2} fuel usage value is invalid", monthBeginTimestamp, (int)vmcLTFF.MC, ms.FuelCode_));
                            // This flag later sends the fuel down the MHHI/MODC 45 path in
                            // PrepareData_HIOneUnit.
                            currentLTFFData.LongTermFuelFlowValueInvalid = true;
                        }
                    }
                    else
                    {
                        // Monthly usage is summed into the record; e.g. 100000, 120000 and 90000
                        // in the three months give 310000 before rounding.
                        currentLTFFData.LongTermFuelFlowValue = currentLTFFData.LongTermFuelFlowValue.GetValueOrDefault() + vmcLTFF.GetValueOrDefault();

                        // Get the units-of-measure from the monitoring plan, if they haven't been explicitly set yet

                        if (currentLTFFData.LongTermFuelFlowUnitsOfMeasureCode == LongTermFuelFlowUOMCodeType.Unknown ||
                            currentLTFFData.GcvUnitsOfMeasureCode == GCVUnitsOfMeasureCodeType.Unknown)
                        {
                            MonitoringSystemFuelFlowData msffd = ms.FindMSFuelFlowData_(monthBeginTimestamp);
                            // If the plan has no fuel flow data at the month's start, the
                            // quarter's last hour is tried before giving up.
                            if (msffd == null) { msffd = ms.FindMSFuelFlowData_(lastDateInQuarter); }

                            if (msffd == null)
                            {
                                MessageRaising.RaiseMessage( SeverityLevel.Warning, "BEM-1398", string.Format("Cannot find fuel flow units of measure in monitoring plan for monitoring system '{0}' (fuel '{1}') for {2:yyyy-MM-dd}", ms.MonitoringSystemId, ms.FuelCode_, monthBeginTimestamp));
                                // Missing units of measure fail the fuel's result but do not stop
                                // accumulation of usage or GCV.
                                bRetVal = false;
                            }
                            else
                            {
                                SystemFuelFlowUnitsOfMeasureCodeType uom = msffd.SystemFuelFlowUnitsOfMeasureCode;
                                // Each recognised plan unit code sets a matching pair of LTFF
                                // usage and GCV units.
                                switch (uom)
                                {
                                    case SystemFuelFlowUnitsOfMeasureCodeType.SCFH:
                                        currentLTFFData.LongTermFuelFlowUnitsOfMeasureCode = LongTermFuelFlowUOMCodeType.SCFH;
                                        currentLTFFData.GcvUnitsOfMeasureCode = GCVUnitsOfMeasureCodeType.BTUperSCF;
                                        break;

                                    case SystemFuelFlowUnitsOfMeasureCodeType.KSCFH:
                                        currentLTFFData.LongTermFuelFlowUnitsOfMeasureCode = LongTermFuelFlowUOMCodeType.LB_per_HR;
                                        currentLTFFData.GcvUnitsOfMeasureCode = GCVUnitsOfMeasureCodeType.BTUperLB;
                                        break;

                                    case SystemFuelFlowUnitsOfMeasureCodeType.KLBperHR:
                                        currentLTFFData.LongTermFuelFlowUnitsOfMeasureCode = LongTermFuelFlowUOMCodeType.KLB_per_HR;
                                        currentLTFFData.GcvUnitsOfMeasureCode = GCVUnitsOfMeasureCodeType.BTUperKLB;
                                        break;

                                    // For unrecognised codes a warning is raised and the result is
                                    // marked failed.
                                    default:
                                        // SF6? Or did software forget to support new variation(s)?

                                        if (ms.SystemTypeCode == SystemTypeCodeType.ERF)
                                        {
                                            currentLTFFData.LongTermFuelFlowUnitsOfMeasureCode = LongTermFuelFlowUOMCodeType.KLB_per_HR;
                                            currentLTFFData.GcvUnitsOfMeasureCode = GCVUnitsOfMeasureCodeType.BTUperKLB;
                                        }
                                        else
                                        {
                                            currentLTFFData.LongTermFuelFlowUnitsOfMeasureCode = LongTermFuelFlowUOMCodeType.LB_per_HR;
                                            currentLTFFData.GcvUnitsOfMeasureCode = GCVUnitsOfMeasureCodeType.BTUperLB;
                                        }

                                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-1400", string.Format("System does not recognize fuel flow units of measure code '{0}' in the monitoring plan as valid for {1} monitoring system {2}; will assume {3} for LTFF fuel usage UOM", msffd.SystemFuelFlowUnitsOfMeasureCode, ms.SystemTypeCode, ms.MonitoringSystemId, currentLTFFData.LongTermFuelFlowUnitsOfMeasureCode));
                                        currentLTFFData.LongTermFuelFlowUnitsOfMeasureCode = LongTermFuelFlowUOMCodeType.LB_per_HR;
                                        currentLTFFData.GcvUnitsOfMeasureCode = GCVUnitsOfMeasureCodeType.BTUperLB;
                                        bRetVal = false;
                                        break;
                                }
                            }
                        }
                    }


                    // Find the GCV

                    TermiteDecimalMC vmcGCV = rawKD.dpaLTFFGCV.GetVMC_DecimalMC(monthBeginTimestamp);
                    // GCV uses the same missing / offline / invalid classification as usage, but
                    // with its own message codes and invalid flag.
                    if (MCFunctions.IsMonitorCodeGood(vmcGCV.MC) == false)
                    {
                        if (IsValueMissingInDB(vmcGCV))
                        {
                            MessageRaising.RaiseMessage(SeverityLevel.INFO, "BEM-1401", string.Format("{0:yyyy-MM-dd} Monitor code {1:00} indicates {2} GCV value is not present; this data point will be ignored", monthBeginTimestamp, (int)vmcGCV.MC, ms.FuelCode_));
                        }
                        else if (MCFunctions.IsMonitorCodeDown(vmcGCV.MC))
                        {
                            MessageRaising.RaiseMessage(SeverityLevel.INFO, "BEM-1402", string.Format("{0:yyyy-MM-dd} Monitor code {1:00} indicates {2} GCV value ({3}) is offline; this data point will be ignored", monthBeginTimestamp, (int)vmcGCV.MC, ms.FuelCode_, vmcGCV.GetValueOrDefault()));
                        }
                        else
                        {
                            MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-1403", string.Format("{0:yyyy-MM-dd} Monitor code {1:00} indicates {2} GCV value is invalid", monthBeginTimestamp, (int)vmcGCV.MC, ms.FuelCode_));
                            currentLTFFData.GrossCalorificValueInvalid = true;
                        }
                    }
                    else
                    {
                        // A zero GCV is ignored, and a repeat of the stored value changes nothing.
                        if ( (vmcGCV.GetValueOrDefault() != Decimal.Zero) && (vmcGCV.GetValueOrDefault() != currentLTFFData.GrossCalorificValue.GetValueOrDefault()))
                        {
                            // En effect, choose the max here

                            decimal goodGCV = Math.Max(vmcGCV.GetValueOrDefault(), currentLTFFData.GrossCalorificValue.GetValueOrDefault());

                            // The first GCV of the quarter is stored silently; only a later,
                            // different, nonzero value triggers the conflict message.
                            if (currentLTFFData.GrossCalorificValue.GetValueOrDefault() != Decimal.Zero)
                            {
                                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-1404", string.Format("Found multiple {0} GCV values in the quarter ({1} vs {2}); will report {3}", ms.FuelCode_, currentLTFFData.GrossCalorificValue.GetValueOrDefault(), vmcGCV.GetValueOrDefault(), goodGCV));
                            }
                            // Stored unrounded here; rounding to one decimal happens when heat
                            // input is calculated.
                            currentLTFFData.GrossCalorificValue = goodGCV;
                        }
                    }
                }

                // Now calculate the MMBtu using the data from the three months in this quarter

                bRetVal &= PrepareData_LTFFOneFuel_CalcHIOneLTFF(reportKD.dataLTFF);

                // The May–June record exists only in quarter 2 with ozone reporting; otherwise it
                // is null and skipped.
                if (reportKD.dataLTFFMayJune != null) { bRetVal &= PrepareData_LTFFOneFuel_CalcHIOneLTFF(reportKD.dataLTFFMayJune); }

                // Save the new records. (Never know when .NET won't flag us for my cycling through the Dictionary
                // values collection and adding new dictionary entries in the same loop.)

                reportKD.SaveNewReportLTFFs();
            }


            // False if a setup failed, units of measure were missing or unrecognised, or a record
            // was flagged invalid.
            return bRetVal;
        }


        /// <summary>
        /// Rounds the quarter's usage to a whole number and GCV to one decimal, then sets
        /// TotalHeatInput. Invalid flags produce warnings and a false result but do not stop the
        /// calculation.
        /// </summary>
        private static bool PrepareData_LTFFOneFuel_CalcHIOneLTFF(ReportedLTFFData ltffData)
        {
            bool bRetVal = true;

            // Invalid usage still leaves whatever total was accumulated from the good months.
            if (ltffData.LongTermFuelFlowValueInvalid)
            {
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-1405", ltffData.FuelType + " fuel usage is invalid; may not be able to correctly calculate quarterly heat input", "Key=" + ltffData.Key);
                bRetVal = false;
            }


            if (ltffData.GrossCalorificValueInvalid)
            {
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-1406", ltffData.FuelType + " fuel GCV is invalid; may not be able to correctly calculate quarterly heat input", "Key=" + ltffData.Key);
                bRetVal = false;
            }

            // Usage is rounded before the product so stored usage and heat input agree; e.g.
            // 310000.4 becomes 310000.
            if (ltffData.LongTermFuelFlowValue != null)
            {
                ltffData.LongTermFuelFlowValue = Decimal.Round(ltffData.LongTermFuelFlowValue.GetValueOrDefault(), 0);
            }
            if (ltffData.GrossCalorificValue != null)
            {
                ltffData.GrossCalorificValue = Decimal.Round(ltffData.GrossCalorificValue.GetValueOrDefault(), 1);
            }

            // Heat input is only set when both values exist; otherwise TotalHeatInput keeps its
            // previous value.
            if (ltffData.LongTermFuelFlowValue != null && ltffData.GrossCalorificValue != null )
            {
                // Product of usage and GCV divided by one million; e.g. 310000 × 1020.0 / 1000000
                // = 316.2.
                ltffData.TotalHeatInput =
                    ltffData.LongTermFuelFlowValue.GetValueOrDefault() * ltffData.GrossCalorificValue.GetValueOrDefault()
                        / 1000000;
            }

            // False when either invalid flag is set on the record.
            return bRetVal;
        }


        /// <summary>
        /// True only when the value is absent and its monitor code is one of the three
        /// missing-in-database codes. Any present value, even with a bad code, returns false.
        /// </summary>
        public static bool IsValueMissingInDB(TermiteDecimalMC vmc)
        {
            if (vmc.HasValue) { return false; }

            if (vmc.MC == MCFunctions.MCEnum.MissingDataHour_DatabaseMC_72) { return true; }
            if (vmc.MC == MCFunctions.MCEnum.MissingDataHour_DatabaseMC_73) { return true; }
            if (vmc.MC == MCFunctions.MCEnum.MissingInDB ) { return true; }

            return false;
        }


        /// <summary>
        /// Sets up report arrays for each fuel configured with EQUATE or Gas_Oil_HIT. It applies
        /// MHHI to fuel hours where configured or where that fuel's LTFF data is invalid or zero,
        /// then saves the arrays. If any fuel uses LTFF, it apportions LTFF heat across the unit's
        /// hours as a final pass.
        /// </summary>
        private static bool PrepareData_HIOneUnit(MonitoringPlan mp, IUnitStackPipe usp, BreezeHourlyConfigDictionary breezeHourlyConfigRecords, DateTime firstDateInQuarter, DPADictionary reportHourlyData, Dictionary<string, ReportedLTFFData> reportLTFFData)
        {
            bool bRetVal = true;

            DateTime lastDateInQuarter = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter);

            // LTFF and MHHI tagnames are per fuel

            ReportKeysAndDPAs reportKD;

            // Set when any record takes the LTFF data-source path; only then is apportionment run.
            bool bAnyUsedLTFF = false;

            foreach (BreezeHourlyConfigRecord bh_setup in
                breezeHourlyConfigRecords.GetListOfRecordsWithParameter(
                    new BreezeHourlyParameterEnum[] { BreezeHourlyParameterEnum.EQUATE, BreezeHourlyParameterEnum.Gas_Oil_HIT }))
            {
                // A fresh set per configuration record, because fuel time and MHHI arrays are per
                // fuel while the unit HI and MODC arrays are shared through reportHourlyData.
                reportKD = new ReportKeysAndDPAs();
                // The configuration record's fuel type selects the fuel time array, the MHHI
                // default and the LTFF records used below.
                string fuelCode = bh_setup.FuelType;
                bRetVal &=
                    reportKD.Setup(mp, usp, fuelCode, firstDateInQuarter, reportHourlyData, reportLTFFData, KDStepLME.Step2_DataPrep);

                // bRetVal is cumulative, so once any earlier record or step fails, every remaining
                // record in this loop is skipped.
                if (bRetVal)
                {
                    // When the unit has no data ...

                    if (reportKD.dpaUnitTime.IsAnyValueNonZero() == false)
                    {
                        // A unit with no operating time in the quarter gets no heat-input arrays.
                        continue;
                    }

                    // Init report DPAs

                    reportKD.InitHIDPAs();

                    // With this data-source constant, the fuel uses MHHI over the whole quarter
                    // without MODC 45.
                    if ((int)bh_setup.DataSourceConstant == 5009)
                    {
                        bRetVal &=
                            PrepareData_HIOneUnit_MHHIOneFuel(usp, fuelCode, reportKD, firstDateInQuarter, CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter), false);
                    }
                    else if ((int)bh_setup.DataSourceConstant == 5008)
                    {
                        // With this data-source constant, the fuel normally relies on LTFF. MHHI
                        // only fills in below when the matching LTFF record is unusable.
                        bAnyUsedLTFF = true;
                        // Every LTFF record with this fuel type is checked, so ozone and non-ozone
                        // records each get their own date range.
                        foreach (ReportedLTFFData ltffData in reportLTFFData.Values)
                        {
                            if (ltffData.FuelType == fuelCode)
                            {
                                // Look through the quarter in either one pass or two, depending on ltff.FuelFlowPeriodCode

                                DateTime firstIteration = firstDateInQuarter;
                                DateTime lastIteration = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter);
                                // An Ozone record limits MHHI filling to the quarter start through
                                // 30 April 23:00. A NonOzone record limits it to 1 May onward;
                                // other records cover the whole quarter.
                                if (ltffData.FuelFlowPeriodCode == FuelPeriodCodeType.Ozone)
                                {
                                    lastIteration = new DateTime(firstDateInQuarter.Year, 4, 30, 23, 0, 0);
                                }
                                else if (ltffData.FuelFlowPeriodCode == FuelPeriodCodeType.NonOzone)
                                {
                                    firstIteration = new DateTime(firstDateInQuarter.Year, 5, 1);
                                }

                                // Invalid usage or GCV sends this fuel's hours to MHHI with MODC
                                // 45.
                                if (ltffData.LongTermFuelFlowValueInvalid ||
                                    ltffData.GrossCalorificValueInvalid)
                                {
                                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-1407",
                                           "Long term fuel flow (LTFF) data or GCV data for fuel " + fuelCode + " is invalid for unit " +
                                           usp.Id_ +
                                           ". Will report maximum hourly heat input rate (MHHI) and MODC 45 for all hours when fuel " +
                                           fuelCode + " was used");

                                    bRetVal &=
                                        PrepareData_HIOneUnit_MHHIOneFuel(usp, fuelCode, reportKD, firstIteration,
                                            lastIteration, true);
                                }
                                else if (ltffData.LongTermFuelFlowValue.GetValueOrDefault() == 0 || ltffData.GrossCalorificValue.GetValueOrDefault() == 0)
                                {
                                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-1408",
                                           "Long term fuel flow (LTFF) data and/or GCV data for fuel " + fuelCode + " is zero for unit " +
                                           usp.Id_ +
                                           ". Will report maximum hourly heat input rate (MHHI) and MODC 45 for all hours when fuel " +
                                           fuelCode + " was used");

                                    bRetVal &=
                                        PrepareData_HIOneUnit_MHHIOneFuel(usp, fuelCode, reportKD, firstIteration,
                                            lastIteration, true);
                                }
                            }
                        }
                    }

                    // Wrap-up DPA

                    reportKD.dpaUnitHI.RoundAllValues();

                    // Save the new DPAs

                    reportKD.SaveNewReportDPAs();
                }

            }

            // When LTFF was used ...

            if (bAnyUsedLTFF)
            {
                // Runs after every per-fuel array has been saved into reportHourlyData, which is
                // where the apportioning step reads dpaUnitHI from.
                bRetVal &= PrepareData_HIOneUnit_ApportionHI(mp, usp, firstDateInQuarter, reportHourlyData,
                    reportLTFFData);
            }
            // False if any setup, MHHI fill or apportionment step failed.
            return bRetVal;
        }


        /// <summary>
        /// For each fuel-usage hour in the inclusive index range, sets unit heat input to MHHI ×
        /// operating time when that is larger than the current value. Optionally it marks MODC 45
        /// on those hours.
        /// </summary>
        private static bool PrepareData_HIOneUnit_MHHIOneFuel(IUnitStackPipe usp, string fuelCode, ReportKeysAndDPAs reportKD, DateTime ltffStartDate, DateTime ltffEndDateHour, bool useMODC45)
        {
            bool bRetVal = true;

            // When the unit used this fuel ...

            if (reportKD.dpaFuelTime.AreAllValuesNullOrZero())
            {
                // No use of this fuel in the quarter is informational and still counts as success.
                MessageRaising.RaiseMessage( SeverityLevel.INFO, "BEM-1409", "Fuel " + fuelCode + " not used this quarter for unit " + usp.Id_ + "; will not prepare LME heat input data for this fuel", "Key=" + reportKD.dpaFuelTime.Key);
                return bRetVal;
            }

            // Convert Load x MHHI to HI if applicable

            int countChangedHours = 0;

            // Both ends are inclusive indexes into the quarter's hourly arrays, found from the
            // timestamps.
            int startIndexInclusive = reportKD.dpaFuelTime.IndexForTimestamp(ltffStartDate);
            int endIndexInclusive = reportKD.dpaFuelTime.IndexForTimestamp(ltffEndDateHour);
            for (int index = startIndexInclusive; index <= endIndexInclusive; index++)
            {
                if (reportKD.IsFuelUsageHour(index))
                {
                    decimal opTime = reportKD.dpaUnitTime.GetValue_Decimal(index).GetValueOrDefault();
                    // e.g. MHHI 250 with operating time 0.5 gives 125. It replaces an existing 100
                    // but not an existing 150, so the largest value across fuels is kept.
                    decimal newHR = reportKD.dpaFuelMHHIFromMP.GetValue_Decimal(index).GetValueOrDefault() * opTime;
                    decimal existingHR = reportKD.dpaUnitHI.GetValue_Decimal(index).GetValueOrDefault();
                    if (newHR > existingHR)
                    {
                        reportKD.dpaUnitHI.SetValue(index, newHR);
                        countChangedHours++;
                        // MODC is only written on hours whose value changed; unchanged hours keep
                        // their prior MODC.
                        if (useMODC45) { reportKD.dpaUnitHIMODC.SetValue(index, new decimal(45)); }
                    }
                }
            }

            // Applies the one-decimal rounding set when the array was created.
            reportKD.dpaUnitHI.RoundAllValues();

            // Wrap-up DPA

            if (countChangedHours != 0)
            {
                MessageRaising.RaiseMessage( SeverityLevel.INFO, "BEM-1410", string.Format("Using maximum hourly heat input (MHHI) for {0} hours, unit {1}, fuel {2}", countChangedHours, usp.Id_, fuelCode), "Key=" + reportKD.dpaUnitHI.Key);
            }
            // The MODC 45 message is only raised when hours were actually changed under the
            // LTFF-failure path.
            if (useMODC45 && countChangedHours != 0)
            {
                MessageRaising.RaiseMessage( SeverityLevel.INFO, "BEM-1411", string.Format("Using MODC 45 for {0} hours; unit {1} normally uses long-term fuel flow (LTFF) for fuel {2}, but is reporting MHHI and MODC 45 instead because LTFF fuel usage and/or GCV are invalid or zero", countChangedHours, usp.Id_, fuelCode), "Key=" + reportKD.dpaUnitHIMODC.Key);
            }

            return bRetVal;
        }


        /// <summary>
        /// Spreads LTFF heat input across the unit's operating hours in proportion to load ×
        /// operating time, using separate totals before and after 1 May in ozone-season quarters.
        /// An hour is overwritten only when the result beats its current value.
        /// </summary>
        private static bool PrepareData_HIOneUnit_ApportionHI(MonitoringPlan mp, IUnitStackPipe usp, DateTime firstDateInQuarter, DPADictionary reportHourlyData, Dictionary<string, ReportedLTFFData> reportLTFFData)
        {
            bool bRetVal = true;

            // Passing no fuel code still yields the unit-level time, load, HI and MODC arrays this
            // method uses. The HI arrays are the ones saved earlier into reportHourlyData.
            ReportKeysAndDPAs reportKD = new ReportKeysAndDPAs();

            // Only a quarter starting in April with ozone-season reporting splits the quarter into
            // two apportioning periods.
            bool isOzoneSeason = ((mp.ReportsOzoneSeasonSummaryValues_) && firstDateInQuarter.Month == 4);


            decimal totalHeatFromOzone = 0;
            decimal totalHeatFromNonOzone = 0;
            decimal totalLoadFromOzone = 0;
            decimal totalLoadFromNonOzone = 0;

            // Count the number of changed hours

            int countChangedHours = 0;

            bRetVal &= reportKD.Setup(mp, usp, null, firstDateInQuarter, reportHourlyData, reportLTFFData, KDStepLME.Step2_DataPrep);

            // First pass: we need totalHeatFromNonOzone, etc.

            foreach (ReportedLTFFData ltffData in reportLTFFData.Values)
            {
                // Records flagged invalid contribute no heat; their hours were already filled from
                // MHHI.
                if ((!ltffData.LongTermFuelFlowValueInvalid) && (!ltffData.GrossCalorificValueInvalid))
                {
                    if (ltffData.FuelFlowPeriodCode == FuelPeriodCodeType.NonOzone)
                    {
                        // Only NonOzone records feed the post-1 May total. Both Ozone and
                        // whole-quarter records feed the first total.
                        totalHeatFromNonOzone += ltffData.TotalHeatInput.GetValueOrDefault();
                    }
                    else
                    {
                        // Otherwise, Ozone or all quarter

                        totalHeatFromOzone += ltffData.TotalHeatInput.GetValueOrDefault();
                    }
                }
            }

            // Outside the ozone-season quarter the boundary is set beyond any hour index, so every
            // hour uses the first set of totals.
            int nonOzoneStartHour = (isOzoneSeason ? reportKD.dpaUnitTime.IndexForTimestamp(new DateTime(firstDateInQuarter.Year, 5, 1)) : 1000000);

            // Second pass through quarter: Total the load

            for (int index = 0; index < reportKD.dpaUnitTime.Count; index++)
            {
                // Only hours with positive operating time take part, in both the load total and
                // the heat assignment.
                if (reportKD.IsOpHour(index))
                {
                    decimal opTime = reportKD.dpaUnitTime.GetValue_Decimal(index).GetValueOrDefault();
                    decimal load = reportKD.dpaUnitLoad.GetValue_Decimal(index).GetValueOrDefault();

                    // Force load=1 for sub-MinLoad

                    if (load < Decimal.One)
                    {
                        // Operating hours at zero or fractional load are raised to 1 so they still
                        // receive a share of the heat.
                        load = Decimal.One;
                    }

                    // e.g. load 50 and operating time 0.5 give 25 toward the period's load total.
                    decimal productLoad = load * opTime;

                    // Hours from 1 May onward are totalled separately in the ozone-season quarter.
                    if (index >= nonOzoneStartHour)
                        totalLoadFromNonOzone += productLoad;
                    else
                        totalLoadFromOzone += productLoad;
                }
            }


            // Third pass: Calc hourly HI

            for (int index = 0; index < reportKD.dpaUnitTime.Count; index++)
            {
                // Recomputes the same weight as the second pass so the shares within each period
                // add up to that period's total heat.
                if (reportKD.IsOpHour(index))
                {
                    decimal opTime = reportKD.dpaUnitTime.GetValue_Decimal(index).GetValueOrDefault();
                    decimal load = reportKD.dpaUnitLoad.GetValue_Decimal(index).GetValueOrDefault();

                    // Force load=1 for sub-MinLoad

                    if (load < Decimal.One)
                    {
                        load = Decimal.One;
                    }

                    decimal productLoad = load * opTime;
                    decimal newHI = 0;


                    // Pick which set of totals to use

                    if (index >= nonOzoneStartHour)
                    {
                        // If the period has no load total, newHI stays 0 rather than dividing by
                        // zero.
                        if (totalLoadFromNonOzone > Decimal.Zero)
                        {
                            // e.g. period heat 1000, period load 500 and hourly weight 25 give
                            // 1000 × 25 / 500 = 50.0.
                            newHI = (totalHeatFromNonOzone * productLoad) / totalLoadFromNonOzone;
                        }
                    }
                    else
                    {
                        if (totalLoadFromOzone > Decimal.Zero)
                        {
                            newHI = (totalHeatFromOzone * productLoad) / totalLoadFromOzone;
                        }
                    }

                    // Rounded to one decimal before comparison so it matches the array's rounding.
                    newHI = Decimal.Round(newHI, 1);

                    // Using at least 1 on the left means an hour whose current value is 0 is still
                    // written even when newHI is 0. That is how zero-heat hours get counted below.
                    if (Math.Max( newHI, 1m ) > reportKD.dpaUnitHI.GetValue_Decimal(index).GetValueOrDefault())
                    {
                        // Overwrites any MHHI value set for this hour when the apportioned value
                        // is larger.
                        reportKD.dpaUnitHI.SetValue(index, newHI);

                        // MODC 45 was used if a fuel was invalid; clear it now

                        if ((int)reportKD.dpaUnitHIMODC.GetValue_Decimal(index).GetValueOrDefault() != 0)
                        {
                            // Hours taken over by apportioned LTFF heat no longer carry an MODC
                            // set earlier.
                            reportKD.dpaUnitHIMODC.SetValue(index, Decimal.Zero);
                        }

                        // Counts hours that end up reported as 0.0 heat input.
                        if (newHI == Decimal.Zero) { countChangedHours++; }
                    }
                }
            }


            if (countChangedHours > 0)
            {
                MessageRaising.RaiseMessage( SeverityLevel.Error, "BEM-1412", string.Format("Reported 0.0 mmbtu heat input for {0} hours", countChangedHours), "Key=" + reportKD.dpaUnitHI.Key);
            }

            // Keeps the array at its one-decimal rounding after the overwrites.
            reportKD.dpaUnitHI.RoundAllValues();

            // Reflects only the setup result; zero-heat hours are reported as errors but do not
            // change the return value.
            return bRetVal;
        }


        // ----------------------------------------


        private class RawKeysAndDPAs
        {
            /// <summary>
            /// Raw array names for the fuel's LTFF quantity and GCV, built in Setup.
            /// </summary>
            public string keyLTFFQuantity;
            public string keyLTFFGCV;

            /// <summary>
            /// Looked up in rawHourlyData by those names; null when absent, which fails Setup.
            /// </summary>
            public IDPANumeric dpaLTFFQuantity;
            public IDPANumeric dpaLTFFGCV;

            /// <summary>
            /// Chooses the gas or non-gas raw parameter names for the fuel, then fetches both
            /// arrays. Both lookups are made so a missing quantity and a missing GCV are each
            /// reported.
            /// </summary>
            public bool Setup(MonitoringPlan mp, IUnitStackPipe usp, string fuelCode, DateTime firstDateInQuarter, DPADictionary rawHourlyData)
            {
                bool bRetVal = true;

                bool isGas = FuelCodes.IsGas(fuelCode);
                BreezeHourlyParameterEnum bhpe;

                // Get Keys (hourly data from acquisition system)

                bhpe = (isGas ? BreezeHourlyParameterEnum.LTFFGas : BreezeHourlyParameterEnum.Daily_LTFF);
                // Gas fuels use the LTFFGas parameter; every other fuel uses Daily_LTFF.
                keyLTFFQuantity = HourlyParameterFunctions.AssembleItemName(mp.OrisCode, usp.Id_, bhpe, fuelCode);

                // Likewise, gas uses LTFFGCVValue and other fuels use Daily_GCV.
                bhpe = (isGas ? BreezeHourlyParameterEnum.LTFFGCVValue : BreezeHourlyParameterEnum.Daily_GCV);
                keyLTFFGCV = HourlyParameterFunctions.AssembleItemName(mp.OrisCode, usp.Id_, bhpe, fuelCode);


                // Get DPAs of input data

                dpaLTFFQuantity = (IDPANumeric)rawHourlyData.ItemOrNothing(keyLTFFQuantity);
                dpaLTFFGCV = (IDPANumeric)rawHourlyData.ItemOrNothing(keyLTFFGCV);

                // A missing array is Critical and makes the caller skip this fuel.
                if (dpaLTFFQuantity == null) { MessageRaising.RaiseMessage( SeverityLevel.Critical, "BEM-1384", "LTFF " + fuelCode + " usage data does not exist.", "Key=" + keyLTFFQuantity); bRetVal = false; }
                if (dpaLTFFGCV == null) { MessageRaising.RaiseMessage( SeverityLevel.Critical, "BEM-1385", "LTFF " + fuelCode + " GCV data does not exist.", "Key=" + keyLTFFGCV); bRetVal = false; }

                return bRetVal;
            }
        }

        /// <summary>
        /// Holds the reported-data names, arrays and LTFF records for one unit (and optionally one
        /// fuel) at one processing step. It also holds the dictionaries that its Save methods add
        /// new items to.
        /// </summary>
        internal class ReportKeysAndDPAs
        {
            /// <summary>
            /// Names of the reported arrays; which of them are set depends on the step passed to
            /// Setup.
            /// </summary>
            public string keyUnitTime;
            public string keyUnitLoad;
            public string keyFuelTime;
            public string keyUnitHI;
            public string keyUnitHIMODC;

            /// <summary>
            /// Arrays fetched from or created for reportHourlyData; any may be null when not found
            /// or not needed for the step.
            /// </summary>
            public IDPANumeric dpaUnitTime;
            public IDPANumeric dpaUnitLoad;
            public IDPANumeric dpaFuelTime;
            /// <summary>
            /// Built in step 2 from the monitoring plan's MHHI defaults, index for index with the
            /// quarter's hours.
            /// </summary>
            public IDPANumeric dpaFuelMHHIFromMP;
            public IDPANumeric dpaUnitHI;
            public IDPANumeric dpaUnitHIMODC;

            /// <summary>
            /// Kept from Setup so SaveNewReportDPAs can add newly created arrays.
            /// </summary>
            private DPADictionary mReportHourlyData;

            // Convenience methods

            public bool IsOpHour(int index)
            {
                // An operating hour is one with operating time above zero; a missing value counts
                // as zero.
                TermiteDecimal tdlocal = dpaUnitTime.GetValue_Decimal(index);
                return (tdlocal.ValueOrZero > Decimal.Zero);
            }

            public bool IsFuelUsageHour(int index)
            {
                TermiteDecimal tdlocal = dpaFuelTime.GetValue_Decimal(index);
                // Same test against the fuel time array, which may be the unit time array when no
                // fuel-specific one exists.
                return (tdlocal.ValueOrZero > Decimal.Zero);
            }

            // LTFF

            public string keyLTFF;
            /// <summary>
            /// Set only in quarter 2 when ozone-season values are reported.
            /// </summary>
            public string keyLTFFMayJune;
            public ReportedLTFFData dataLTFF;
            /// <summary>
            /// Null unless keyLTFFMayJune was set and Setup had to create or find it.
            /// </summary>
            public ReportedLTFFData dataLTFFMayJune;

            /// <summary>
            /// Kept from Setup so SaveNewReportLTFFs can add the records.
            /// </summary>
            private Dictionary<string, ReportedLTFFData> mReportLTFFData;

            // Oher

            private KDStepLME mStepNumber;


            /// <summary>
            /// Step 1 finds or creates the LTFF records. Every step fetches unit operating time.
            /// Steps 2 and 3 add the load and heat-input arrays, and step 2 also builds the MHHI
            /// array and picks the fuel time array. Returns false if a required array or default is
            /// missing.
            /// </summary>
            public bool Setup(MonitoringPlan mp, IUnitStackPipe usp, string fuelCode, DateTime firstDateInQuarter, DPADictionary reportHourlyData, Dictionary<string, ReportedLTFFData> reportLTFFData, KDStepLME stepNumber)
            {
                bool bRetVal = true;

                DateTime lastDateInQuarter = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter);

                // Prepare

                mReportHourlyData = reportHourlyData;
                // Stored references, so records and arrays added later go into the caller's
                // dictionaries.
                mReportLTFFData = reportLTFFData;
                mStepNumber = stepNumber;


                // InitLTFFData

                if (stepNumber == KDStepLME.Step1_LTFFPrep)
                {
                    // Look for LTFF data (We can have separate entries for normal and ozone)

                    if (mp.ReportsOzoneSeasonSummaryValues_ && (CalendarRoutines.GetQuarterNumber(firstDateInQuarter) == 2))
                    {
                        // In quarter 2 with ozone reporting, the main record uses the Ozone period
                        // code and the second uses NonOzone. The monthly loop sends May and June
                        // to the second one.
                        keyLTFF = ReportedLTFFData.AssembleKey(mp.OrisCode, usp.Id_, FuelPeriodCodeType.Ozone, fuelCode);
                        keyLTFFMayJune = ReportedLTFFData.AssembleKey(mp.OrisCode, usp.Id_, FuelPeriodCodeType.NonOzone, fuelCode);
                    }
                    else
                    {
                        // Every other quarter has a single whole-quarter record.
                        keyLTFF = ReportedLTFFData.AssembleKey(mp.OrisCode, usp.Id_, FuelPeriodCodeType.NotOzone, fuelCode);
                    }

                    // An existing record is reused; a new one starts at zero usage so monthly
                    // amounts can be added to it.
                    if (mReportLTFFData.TryGetValue(keyLTFF, out dataLTFF) == false)
                    {
                        dataLTFF = new ReportedLTFFData();
                        dataLTFF.Key = keyLTFF;
                        dataLTFF.FuelType = fuelCode;

                        // The period code matches the key chosen above, so apportioning later
                        // files the record's heat under the right period.
                        dataLTFF.FuelFlowPeriodCode = FuelPeriodCodeType.NotOzone;

                        if (mp.ReportsOzoneSeasonSummaryValues_ && CalendarRoutines.GetQuarterNumber(firstDateInQuarter) == 2)
                        {
                            dataLTFF.FuelFlowPeriodCode = FuelPeriodCodeType.Ozone;
                        }

                        dataLTFF.LongTermFuelFlowValue = 0m;

                        // The id goes to StackPipeId or UnitId depending on what kind of id it is.
                        if (UnitStackPipeIDFunctions.IsStackOrPipeID(usp.Id_))
                            dataLTFF.StackPipeId = usp.Id_;
                        else
                            dataLTFF.UnitId = usp.Id_;
                    }

                    // Only checked when the second key was assigned above.
                    if (!string.IsNullOrEmpty(keyLTFFMayJune) && mReportLTFFData.TryGetValue(keyLTFFMayJune, out dataLTFFMayJune) == false)
                    {
                        dataLTFFMayJune = new ReportedLTFFData();
                        dataLTFFMayJune.Key = keyLTFFMayJune;
                        dataLTFFMayJune.FuelType = fuelCode;

                        dataLTFFMayJune.FuelFlowPeriodCode = FuelPeriodCodeType.NonOzone;

                        dataLTFFMayJune.LongTermFuelFlowValue = 0m;

                        if (UnitStackPipeIDFunctions.IsStackOrPipeID(usp.Id_))
                            dataLTFFMayJune.StackPipeId = usp.Id_;
                        else
                            dataLTFFMayJune.UnitId = usp.Id_;
                    }

                }


                // Report keys

                keyUnitTime = ReportedHourlyData.AssembleKey(mp.OrisCode, usp.Id_, ReportedHourlyDataParameterEnum.Unit_Time, null);
                // Operating time is needed at every step; without it the step reports a critical
                // error and fails.
                dpaUnitTime = (IDPANumeric)reportHourlyData.ItemOrNothing(keyUnitTime);
                if (dpaUnitTime == null) { MessageRaising.RaiseMessage( SeverityLevel.Critical, "BEM-1386", "Unit op time data is missing. Can't prepare heat input data.", "Key=" + keyUnitTime); bRetVal = false; }


                // Report keys 2 - for use in preparing other DPAs (e.g. keyUnitHI)

                if (stepNumber == KDStepLME.Step2_DataPrep || stepNumber == KDStepLME.Step3_RecordPrep)
                {
                    keyUnitLoad = ReportedHourlyData.AssembleKey(mp.OrisCode, usp.Id_, ReportedHourlyDataParameterEnum.Unit_Load, null);

                    keyUnitHI = ReportedHourlyData.AssembleKey(mp.OrisCode, usp.Id_, ReportedHourlyDataParameterEnum.Unit_LME_HIT, null);
                    keyUnitHIMODC = ReportedHourlyData.AssembleKey(mp.OrisCode, usp.Id_, ReportedHourlyDataParameterEnum.Unit_LME_HITMODC, null);

                    dpaUnitLoad = (IDPANumeric)reportHourlyData.ItemOrNothing(keyUnitLoad);

                    // These MAY have already been added to the dictionary

                    dpaUnitHI = (IDPANumeric)reportHourlyData.ItemOrNothing(keyUnitHI);
                    // Both HI arrays may be null here; InitHIDPAs creates them when needed.
                    dpaUnitHIMODC = (IDPANumeric)reportHourlyData.ItemOrNothing(keyUnitHIMODC);



                    if (stepNumber == KDStepLME.Step2_DataPrep)
                    {
                        // MHHI probably comes from defaults

                        DPA<MonitoringDefaultData> dpaMHHI = usp.GetMonitoringDefaultDPAForQuarter_(firstDateInQuarter, DefaultParameterCodeType.MHHI, fuelCode, DefaultPurposeCodeType.LM, OperatingConditionCodeType.Normal);
                        // Without an MHHI default for the quarter, the fuel cannot get heat input
                        // from MHHI, so setup fails.
                        if (dpaMHHI == null)
                        {
                            MessageRaising.RaiseMessage( SeverityLevel.Critical, "BEM-1387", "Cannot find default in monitoring plan for parameter MHHI, fuel " + fuelCode + ", purpose code LM, operating condition code A. Cannot prepare heat input data.");
                            bRetVal = false;
                        }
                        else
                        {
                            // A new array starting at the quarter's first hour; hours without a
                            // default value stay unset.
                            dpaFuelMHHIFromMP = new DPANumeric<TermiteDecimal>("[BEM-1388]", firstDateInQuarter, null);

                            for (int index = 0; index < dpaMHHI.Count; index++)
                            {
                                MonitoringDefaultData defauts = dpaMHHI.GetValue(index);
                                if (defauts != null)
                                {
                                    dpaFuelMHHIFromMP.SetValue(index, defauts.DefaultValue);
                                }
                            }
                        }
                    }
                }

                if (stepNumber == KDStepLME.Step2_DataPrep)
                {
                    // Fuel use

                    if (FuelCodes.IsGas(fuelCode))
                    {
                        keyFuelTime = ReportedHourlyData.AssembleKey(mp.OrisCode, usp.Id_, ReportedHourlyDataParameterEnum.Gas_Time, fuelCode);
                    }
                    else if (FuelCodes.IsOil(fuelCode))
                    {
                        keyFuelTime = ReportedHourlyData.AssembleKey(mp.OrisCode, usp.Id_, ReportedHourlyDataParameterEnum.Oil_Time, fuelCode);
                    }

                    dpaFuelTime = (IDPANumeric)reportHourlyData.ItemOrNothing(keyFuelTime);

                    // When there is no fuel-specific time array, unit operating time stands in for
                    // it, so every operating hour counts as a fuel-usage hour.
                    if (dpaFuelTime == null)
                    {
                        keyFuelTime = keyUnitTime;
                        dpaFuelTime = dpaUnitTime;
                    }
                }


                return bRetVal;
            }


            /// <summary>
            /// Adds both LTFF records to the shared dictionary after the monthly loop has finished.
            /// </summary>
            public void SaveNewReportLTFFs ()
            {
                if (dataLTFF != null) { mReportLTFFData.Add(dataLTFF.Key, dataLTFF); }
                if (dataLTFFMayJune != null) { mReportLTFFData.Add(dataLTFFMayJune.Key, dataLTFFMayJune); }
            }

            /// <summary>
            /// Creates the unit heat-input and MODC arrays only when Setup did not find them.
            /// Existing arrays, and the values set for earlier fuels, are kept.
            /// </summary>
            public void InitHIDPAs ()
            {
                // Init report DPAs

                if (dpaUnitHI == null)
                {
                    // Aligned to the unit time array's start and given one-decimal rounding.
                    dpaUnitHI = new DPANumeric<TermiteDecimal>("BEM-1391", dpaUnitTime.BeginDate, keyUnitHI);
                    dpaUnitHI.RoundingDigits = 1;
                }

                if (dpaUnitHIMODC == null)
                {
                    dpaUnitHIMODC = new DPANumeric<int>("BEM-1392", dpaUnitTime.BeginDate, keyUnitHIMODC);
                    // New MODC arrays start with every hour at MODC00.
                    dpaUnitHIMODC.SetAllValues(MODCFunctions.MODCEnum.MODC00, false);
                }
            }

            /// <summary>
            /// Adds an array only if no item with its key is present, so arrays fetched from the
            /// dictionary are not added a second time.
            /// </summary>
            public void SaveNewReportDPAs ()
            {
                if (dpaUnitHI != null && !mReportHourlyData.ContainsKey(dpaUnitHI.Key)) { mReportHourlyData.Add(dpaUnitHI.Key, dpaUnitHI); }
                if (dpaUnitHIMODC != null && !mReportHourlyData.ContainsKey(dpaUnitHIMODC.Key)) { mReportHourlyData.Add(dpaUnitHIMODC.Key, dpaUnitHIMODC); }
            }
        }
    }
}
