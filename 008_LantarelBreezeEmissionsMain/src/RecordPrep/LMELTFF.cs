using Lantarel.Breeze.JsonEmissions;
using Lantarel.Breeze.JsonMonPlan;
using System;
using System.Collections.Generic;

namespace Lantarel.Breeze.EmissionsMain.RecordPrep
{
    /// <summary>
    /// Copies the reported long-term fuel-flow entries into output records. Entries with zero or
    /// missing heat input, or with either value flagged invalid, are skipped.
    /// </summary>
    internal static class LMELTFF
    {
        public static bool CreateRecords(MonitoringPlan mp, DateTime firstDateInQuarter, Dictionary<string, ReportedLTFFData> reportLTFFData, IList<LongTermFuelFlow> ltffRecords)
        {
            var recoOK = true;

            foreach (var usp in mp.UnitsStacksPipes_())
            {
                recoOK &= CreateRecords_OneUSP(mp, usp, firstDateInQuarter, reportLTFFData, ltffRecords);
                break;
            }

            return recoOK;
        }
        /// <summary>
        /// Iterates the whole dictionary and never filters by usp. CreateRecords calls this only
        /// for the first unit/stack/pipe, so each qualifying entry is added once. The result is
        /// always true.
        /// </summary>
        private static bool CreateRecords_OneUSP(MonitoringPlan mp, IUnitStackPipe usp, DateTime firstDateInQuarter, Dictionary<string, ReportedLTFFData> reportLTFFData, IList<LongTermFuelFlow> ltffRecords)
        {
            var recoOK = true;


            //When AP adopts the qtrly totals, then there might not be any matching monitoring plan 
            //if using an older plan.

            foreach (var ltffEntry in reportLTFFData.Values)
            {
                if (ltffEntry.TotalHeatInput.GetValueOrDefault() == 0
                    ||   ltffEntry.LongTermFuelFlowValueInvalid
                    ||   ltffEntry.GrossCalorificValueInvalid
                    )
                {
                    continue;
                }

                // Only these fields are copied. Key, FuelType and the invalid flags are not
                // carried into the output record.
                LongTermFuelFlow rec = new LongTermFuelFlow();
                rec.UnitId = ltffEntry.UnitId;
                rec.StackPipeId = ltffEntry.StackPipeId;
                rec.MonitoringSystemId = ltffEntry.MonitoringSystemId;
                rec.FuelFlowPeriodCode = ltffEntry.FuelFlowPeriodCode;
                rec.LongTermFuelFlowValue = ltffEntry.LongTermFuelFlowValue;
                rec.LongTermFuelFlowUnitsOfMeasureCode = ltffEntry.LongTermFuelFlowUnitsOfMeasureCode;
                rec.GrossCalorificValue = ltffEntry.GrossCalorificValue;
                rec.GcvUnitsOfMeasureCode = ltffEntry.GcvUnitsOfMeasureCode;
                rec.TotalHeatInput = ltffEntry.TotalHeatInput;

                ltffRecords.Add(rec);
            }

            return recoOK;
        }
    }
}
