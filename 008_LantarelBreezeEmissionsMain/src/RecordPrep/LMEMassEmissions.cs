/*
 * Adds derived hourly mass emission values (SO2, TSP or CO2 mass) to existing hourly operating
 * records. For each unit, stack or pipe, it checks each of three method categories at the
 * quarter's first date and last instant. For each category found on either date, it builds report
 * arrays for the matching parameter and walks the hours. Each hour is checked again against the
 * method, so hours outside the method's span are skipped. The result is the AND of every setup and
 * record lookup, and a false result does not stop later units or parameters.
 */
using Lantarel.Breeze.EmissionsMain.DataPrep.LMEMassEmissions;
using Lantarel.Breeze.JsonEmissions;
using Lantarel.Breeze.JsonMonPlan;
using Lantarel.Common.General;
using System;
using System.Collections.Generic;

namespace Lantarel.Breeze.EmissionsMain.RecordPrep
{
    internal static class LMEMassEmissions
    {
        public static bool CreateRecords(MonitoringPlan mp, DateTime firstDateInQuarter, DPADictionary reportHourlyData, IList<HourlyOperating> hodRecords)
        {
            var recoOK = true;
            foreach (var usp in mp.UnitsStacksPipes_())
            {
                recoOK &= CreateRecords_OneUSP(mp, usp, firstDateInQuarter, reportHourlyData, hodRecords);
            }

            return recoOK;
        }
        /// <summary>
        /// Checking both ends of the quarter lets a method that starts or stops mid-quarter still
        /// be processed; a parameter is handled only if its method is in effect on the first date
        /// or at the last instant.
        /// </summary>
        private static bool CreateRecords_OneUSP(MonitoringPlan mp, IUnitStackPipe usp, DateTime firstDateInQuarter, DPADictionary reportHourlyData, IList<HourlyOperating> hodRecords)
        {
            var recoOK = true;

            var lastDateInQ = Lantarel.Common.General.CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter);


            // The three checks are independent, so a unit with several of these methods gets one
            // value per parameter for each qualifying hour.
            if (   usp.IsMonMethodDefined_(MonMethodCategory.MassEmissionsSO2UsingCO2, firstDateInQuarter) 
                || usp.IsMonMethodDefined_(MonMethodCategory.MassEmissionsSO2UsingCO2, lastDateInQ)
               )
            {
                recoOK &= CreateRecords_OneUSP_OneParameter(mp, usp, firstDateInQuarter, DerivedHourlyParameterCodeType.SO2, reportHourlyData, hodRecords);
            }


            if (   usp.IsMonMethodDefined_(MonMethodCategory.MassEmissionsTSPUsingO2, firstDateInQuarter) 
                || usp.IsMonMethodDefined_(MonMethodCategory.MassEmissionsTSPUsingO2, lastDateInQ)
               )
            {
                recoOK &= CreateRecords_OneUSP_OneParameter(mp, usp, firstDateInQuarter, DerivedHourlyParameterCodeType.TSP, reportHourlyData, hodRecords);
            }


            if (   usp.IsMonMethodDefined_(MonMethodCategory.CO2MassCEMSSpecial, firstDateInQuarter) 
                || usp.IsMonMethodDefined_(MonMethodCategory.CO2MassCEMSSpecial, lastDateInQ)
               )
            {
                recoOK &= CreateRecords_OneUSP_OneParameter(mp, usp, firstDateInQuarter, DerivedHourlyParameterCodeType.CO2M, reportHourlyData, hodRecords);
            }

            return recoOK;
        }
        private static bool CreateRecords_OneUSP_OneParameter(MonitoringPlan mp, IUnitStackPipe usp, DateTime firstDateInQuarter, 
                                                              DerivedHourlyParameterCodeType dhvParameterCode,
                                                              DPADictionary reportHourlyData, IList<HourlyOperating> hodRecords)
        {
            var recoOK = true;


            var repo = new ReportKeysAndDPAs();
            // The arrays are built for this one parameter, so the mass, condition and fuel arrays
            // read below belong to it.
            recoOK = recoOK & repo.Setup(mp, usp, dhvParameterCode, null, firstDateInQuarter, reportHourlyData, KDShortStep.Step2_RecordPrep);


            // No nonzero operating time means there are no hours to process, and only the setup
            // result is returned.
            if (repo.dpaUnitTime.IsAnyValueNonZero() == false)
            {
                return recoOK;
            }

            // Each parameter passed by the caller above maps back to the category that selected
            // it; Untested remains only for codes this switch does not list.
            MonMethodCategory methodCatToFind = MonMethodCategory.Untested;
            switch (dhvParameterCode)
            {
                case DerivedHourlyParameterCodeType.SO2: methodCatToFind = MonMethodCategory.MassEmissionsSO2UsingCO2; break;
                case DerivedHourlyParameterCodeType.TSP: methodCatToFind = MonMethodCategory.MassEmissionsTSPUsingO2; break;
                case DerivedHourlyParameterCodeType.CO2M: methodCatToFind = MonMethodCategory.CO2MassCEMSSpecial; break;
                // No other DerivedHourlyParameterCodeType is currently supported.
            }



            int iLast = repo.dpaUnitTime.Count - 1;
            for (int i = 0; i <= iLast; i++)
            {
                // Non-operating hours are skipped before the record lookup, so they never count as
                // missing records.
                if (repo.IsOpHour(i) == false)
                {
                    continue;
                }
                var opHourEnd = repo.dpaUnitTime.TimestampForIndex(i);

                HourlyOperating hodRecord = General.FindHODRecord(usp.Id_, opHourEnd, i, hodRecords);
                if (hodRecord is null)
                {
                    recoOK = false;
                    continue;
                }

                // The per-hour check drops hours before a method starts or after it ends within
                // the quarter.
                if (usp.IsMonMethodDefined_(methodCatToFind, opHourEnd) == false)
                {
                    continue;
                }


                var dhvValue = new DerivedHourlyValueData();
                dhvValue.ParameterCode = dhvParameterCode;
                // A null mass value is stored as 0 here, not as null.
                dhvValue.AdjustedHourlyValue = repo.dpaMassEmission.GetValue_Decimal(i).GetValueOrDefault();
                // The condition array is optional. Values that do not parse, including null
                // (passed as ""), leave the condition unset, while numeric text parses as
                // Enum.TryParse allows.
                if (repo.dpaMassEmissionOpConditionCode is not null)
                {
                    var opCond = repo.dpaMassEmissionOpConditionCode.GetValue(i);

                    if (Enum.TryParse<OperatingConditionCodeType>(
                                     opCond?.ToString() ?? "",
                                     out OperatingConditionCodeType opCondType)
                      )
                    {
                        dhvValue.OperatingConditionCode = opCondType;
                    }
                }
                // A fuel code that fails to parse leaves FuelCode at its default; the value is
                // still added.
                if (Enum.TryParse<DerivedHourlyFuelCodeType>(repo.dpaMassEmissionFuelCode.GetValue(i), out DerivedHourlyFuelCodeType fuelType))
                {
                    dhvValue.FuelCode = fuelType;
                }
                hodRecord.DerivedHourlyValueData.Add(dhvValue);
            }

            return recoOK;
        }
    }
}
