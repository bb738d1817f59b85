/*
 * Adds a heat-input derived hourly value to existing hourly operating records, one per operating
 * hour, for each unit, stack or pipe that has a CO2 mass method in effect at that hour. For each
 * one it builds report arrays from the hourly data, walks the hours by index, and matches each
 * operating hour to its record. The result is false if array setup fails or any operating hour has
 * no record, but the remaining units and hours are still processed.
 */
using Lantarel.Breeze.EmissionsMain.DataPrep.LMEHIT;
using Lantarel.Breeze.JsonEmissions;
using Lantarel.Breeze.JsonMonPlan;
using Lantarel.Common.General;
using System;
using System.Collections.Generic;

namespace Lantarel.Breeze.EmissionsMain.RecordPrep;

internal static class LMEHI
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
    /// A unit whose operating-time array has no nonzero value adds nothing and returns only the
    /// setup result.
    /// </summary>
    private static bool CreateRecords_OneUSP(MonitoringPlan mp, IUnitStackPipe usp, DateTime firstDateInQuarter, DPADictionary reportHourlyData, IList<HourlyOperating> hodRecords)
    {
        var recoOK = true;


        var lastDateInQ = Lantarel.Common.General.CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter);

        var repo = new ReportKeysAndDPAs();
        recoOK = recoOK & repo.Setup(mp, usp, null, firstDateInQuarter, reportHourlyData, null, KDStepLME.Step3_RecordPrep);


        if (repo.dpaUnitTime.IsAnyValueNonZero() == false)
        {
            return recoOK;
        }

        int iLast = repo.dpaUnitTime.Count - 1;
        for (int i = 0; i <= iLast; i++)
        {
            var opHourEnd = repo.dpaUnitTime.TimestampForIndex(i);

            // Non-operating hours are skipped before the record lookup, so a missing record for
            // them does not count as a failure.
            if (repo.IsOpHour(i) == false)
            {
                continue;
            }

            HourlyOperating hodRecord = General.FindHODRecord(usp.Id_,
                                                                      opHourEnd,
                                                                      i,
                                                                      hodRecords);
            if (hodRecord is null)
            {
                recoOK = false;
                continue;
            }

            // Either CO2 mass category, checked at this hour's end, qualifies the hour; other
            // operating hours are skipped without failing.
            bool dhvIsCO2Mass = usp.IsMonMethodDefined_(MonMethodCategory.CO2Mass, opHourEnd)
                             || usp.IsMonMethodDefined_(MonMethodCategory.CO2MassLME, opHourEnd);

            if (!dhvIsCO2Mass)
            {
                continue;
            }

            var dhvValue = new DerivedHourlyValueData();
            dhvValue.ParameterCode = DerivedHourlyParameterCodeType.HI;
            // The heat input is copied as is and may be null.
            dhvValue.AdjustedHourlyValue = (decimal?)repo.dpaUnitHI.GetValue_Decimal(i);
            dhvValue.ModcCode = MODCCodeType.Invalid; //If this is populate by a future reader of these XML files, then MODC=00 (Invalid) means to ignore it.


            // The MODC array is optional. A value is rounded to an integer (e.g. 1.6 gives 2), and
            // a null or zero value keeps Invalid.
            if (repo.dpaUnitHIMODC is not null)
            {
                var modcCode = (int)Math.Round(repo.dpaUnitHIMODC.GetValue_Decimal(i).ValueOrZero, 0);
                if (modcCode != 0)
                {
                    dhvValue.ModcCode = (MODCCodeType)modcCode;
                }
            }

            hodRecord.DerivedHourlyValueData.Add(dhvValue);

        }
        return recoOK;
    }
}
