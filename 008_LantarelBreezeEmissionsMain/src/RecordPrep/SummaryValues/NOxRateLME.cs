/*
 * Builds one NOx emission rate summary value record for each qualifying unit, stack or pipe in a
 * reporting quarter and appends it to the emissions data. CreateRecords loops over the plan's
 * locations and calls CreateRecords_OneUSP for each. That method averages the positive hourly EMRT
 * rates over operating hours for the quarter. It then averages that figure with the nonzero NOXR
 * annual totals that history holds for earlier quarters of the same year.
 */
using System;
using Lantarel;
using Lantarel.Common.General;
using Lantarel.Breeze.General;
using Lantarel.Breeze.OfficialData;
using Lantarel.Breeze.JsonEmissions;
using Lantarel.Breeze.JsonQA;
using Lantarel.Breeze.JsonMonPlan;
using Lantarel.Breeze.DataSubst;
using Lantarel.Breeze.EmissionsMain.DataPrep.LMEMassEmissions;

namespace Lantarel.Breeze.EmissionsMain.RecordPrep.SummaryValues
{  
   public static class NOxRateLME
   {
      // ------------------------------------------------------------------------------------------
      public static bool CreateRecords(MonitoringPlan mp, DateTime firstDateInQuarter, HistoryData history,
                                       DPADictionary reportHourlyData, Emissions emissionsData)
      {
         Boolean success = true;

         foreach (IUnitStackPipe usp in mp.UnitsStacksPipes_())
         {
            // The non-short-circuit & runs every location even after one fails, so the overall
            // result is false if any location fails.
            success = success & CreateRecords_OneUSP(mp, usp, firstDateInQuarter, reportHourlyData, history, emissionsData);
         }
         return success;
      }

      // ------------------------------------------------------------------------------------------
      private static bool CreateRecords_OneUSP(MonitoringPlan mp, IUnitStackPipe usp, DateTime firstDateInQuarter,                                                
                                               DPADictionary reportHourlyData, HistoryData history, Emissions emissionsData)
      {
         Boolean success = true;
         DateTime lastDateInQuarter = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter);
         // When the plan does not report for the acid rain program, or no LME method is defined
         // within the quarter, the location returns success and no record is added.
         if (mp.ReportsAcidRainProgram_ == false) return success;
         if (usp.IsMonMethodDefined_(MonMethodCategory.UniqueMonMethodsLME, firstDateInQuarter, lastDateInQuarter) == false) return success;

         ReportKeysAndDPAs rptDPAs = new ReportKeysAndDPAs();
         // If Setup fails, the current period value stays 0, but the year-to-date average is still
         // computed and a record is still added.
         success = success & rptDPAs.Setup(mp, usp, DerivedHourlyParameterCodeType.EMRT, null, firstDateInQuarter, reportHourlyData, KDShortStep.Step2_RecordPrep);

         Decimal cumCurrRptPrd = 0;
         if (success)
         {
            Decimal sumRate = 0;
            int rateCount = 0;
            for (int ha = 0; ha <= rptDPAs.dpaUnitTime.Count - 1; ha++) 
            {
               if (rptDPAs.get_IsOpHour(ha))
               {
                  TermiteDecimal rate = rptDPAs.dpaEmissionRateFactor.GetValue_Decimal(ha);
                  Decimal val = rate.GetValueOrDefault();
                  // Missing, zero or negative rates are skipped, so only hours with a positive
                  // rate count: rates 0.2, 0 and 0.4 average to (0.2 + 0.4) / 2 = 0.3.
                  if (val > 0)
                  {
                     sumRate = sumRate + val;
                     rateCount = rateCount + 1;
                  }                  
               }
            }
            // With no qualifying hour, the current period value stays 0.
            if (rateCount != 0)
            {
               cumCurrRptPrd = decimal.Round(sumRate / rateCount, 3);
            }
         }

         // for the year to date total, we need to get the summary values for any earlier quarters.
         // we already have current quarter, don't need to read again.
         // Sum up, count non-zero values.
         Decimal sumForYear = 0;
         int cntForYear = 0;
         int currQuarter = CalendarRoutines.GetQuarterNumber(firstDateInQuarter);
         // For a third quarter, quarters 1 and 2 come from history and quarter 3 uses the value
         // just computed.
         for (int i=1; i <= currQuarter; i++)
         {
            Decimal val = 0;
            if (i < currQuarter)
            {
               DateTime firstDateInEarlierQuarter = CalendarRoutines.GetFirstDateInQuarter(firstDateInQuarter.Year, i); 
               String hsdKey = HistorySummaryData.AssembleKey(mp.OrisCode, usp.Id_, firstDateInEarlierQuarter,
                                                              SummaryValueParameterCodeType.NOXR);
               if (history.SummaryData.TryGetValue(hsdKey, out HistorySummaryData earlierQtrData))
               {
                  // A null annual total becomes 0 and so drops out of the average below.
                  val = earlierQtrData.AnnualTotal ?? 0;
               }
               else
               {
                  MessageRaising.RaiseMessage(SeverityLevel.MAJOR, UserDisplayLevel.STANDARD,
                     "BEM-1424", string.Format("Can't load NOx emission rate summary value(s) for earlier in the year. NOx emission rate cummulative value may be incorrect."),
                     "SummaryValueData NOXR record may be incorrect; it only includes emissions for the current quarter.",
                     "Key=" + hsdKey);
                  // A missing earlier quarter marks failure but the loop continues, and that
                  // quarter is simply left out of the average.
                  success = false;
               }
            }
            else
            {
               val = cumCurrRptPrd;
            }
            if (val != 0)
            {
               sumForYear = sumForYear + val;
               cntForYear = cntForYear + 1;
            }
         }
         Decimal yearTotal = 0;
         if (cntForYear != 0)
         {
            // This is an unweighted mean of quarterly averages: 0.300, 0 and 0.500 give 0.800 / 2
            // = 0.400, since the zero quarter is not counted.
            yearTotal = sumForYear / cntForYear;
         }


         SummaryValue soxData = new SummaryValue();
         soxData.UnitStackPipeId_ = usp.Id_;
         soxData.ParameterCode = SummaryValueParameterCodeType.NOXR;
         soxData.CurrentReportingPeriodTotal = decimal.Round(cumCurrRptPrd, 3);
         // The year-to-date total is filled only when the plan reports annual summary values;
         // otherwise it is set to 0.
         if (mp.ReportsAnnualSummaryValues_())
         {
            soxData.YearToDateTotal = decimal.Round(yearTotal, 3);
         }
         else
         {
            soxData.YearToDateTotal = 0;
         }
         emissionsData.SummaryValueData.Add(soxData);

         return success;
      }     
   }
}
