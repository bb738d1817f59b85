using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;

using Lantarel.Breeze.JsonQA;
using Lantarel.Breeze.EmissionsMain;
using Lantarel.Breeze.General;
using Lantarel.Breeze.JsonMonPlan;
using Lantarel.Breeze.OfficialData;
using Lantarel.Common.CedarAxBridge8;
using Lantarel.Common.General;

namespace Lantarel.Breeze.QACertMain
{
  public static class DataPrep_FFTLBaseline
  {
    public enum BaselineRatioType
    {
      FuelFlowToLoad = 0,
      GrossHeatRateRatio = 1
    }

    public enum FuelFlowBaselineParamEnum
    {
      FlowValue = 0,
      HeatRateValue = 1,
      FlowMODC = 2,
      LoadValue = 3,
      IsCoFire = 4,
      IsLowLoad = 5,
      IsRamping = 6
    }

    /// <summary>
    /// Assemble a key to index Fuel Flow To Load data in some dictionary or some such.
    /// </summary>
    /// <param name="param">The type of data for which to create the key.</param>
    /// <returns>String key for fetching and storing FF2L data.</returns>
    public static string AssembleFFTLDataKey(int oris, string uspID, SystemFuelCodeType fuel, FuelFlowBaselineParamEnum param)
    {
      // The fuel and parameter names are upper-cased, so keys stay consistent for callers that
      // build them separately. For example, oris 123, pipe "CS1", fuel Gas and FlowValue give
      // "FFTL:123.CS1.GAS.FLOWVALUE".
      return string.Format("FFTL:{0}.{1}.{2}.{3}", oris, uspID, fuel.ToString().ToUpper(), param.ToString().ToUpper());
    }

    /// <summary>
    /// Create a FFTL (Fuel Flow to Load) QA test, pre-preped for final data.
    /// </summary>
    /// <param name="mpMonPlan">Monitoring plan with all the metadata.</param>
    /// <param name="uspUnitPipe">Unit-pipe for the tests being done.</param>
    /// <param name="MID">ID of the fuel monitoring system.</param>
    /// <param name="latestAccuracyTest">Most recent flowmeter accuracy test.</param>
    /// <param name="latestPEITest">Most recent primary element inspectio test.</param>
    /// <param name="dpaReportData">Report data, used for getting flows, heat rate, and loads.</param>
    /// <param name="historicData">History data, used to get flow MODCs.</param>
    /// <param name="dpadFFTLData">Created and populated Fuel Flow to Load data.</param>
    /// <param name="excludeCoFire">Exclude cofiring?</param>
    /// <param name="excludeRamping">Exclude Ramping?</param>
    /// <param name="excludeLowLoad">Exclude Low Loads?</param>
    /// <param name="baselineType">Type of baseline (Fuel Flow to Load, or Gross Heat Rate ratio).</param>
    /// <param name="baselineFinishTime">(optional) Hour to use as the end of the baseline.</param>
    /// <param name="leaveUnfinished">False if part-filled data to be considered an error for the baseline.</param>
    /// <returns>The new test summary, or null if there are major errors.</returns>
    static public TestSummary CreateFFTLBaseline(MonitoringPlan mpMonPlan, IUnitStackPipe uspUnitPipe, string MID,
              TestSummary latestAccuracyTest, TestSummary latestPEITest, DPADictionary dpaReportData,
              HistoryData historicData, out DPADictionary dpadFFTLData,
              bool excludeCoFire = true, bool excludeRamping = true, bool excludeLowLoad = true,
              BaselineRatioType baselineType = BaselineRatioType.FuelFlowToLoad,
              DateTime baselineFinishTime = new DateTime(), bool leaveUnfinished = false)
    {
      /*** Do the Test Summary for the new QA test record, including its creation and then the top-level test summary
      *         TEST_SUMMARY., 
      *         FUEL_FLOW_TO_LOAD_BASELINE.BEGIN_DATE_HOUR
      *         FUEL_FLOW_TO_LOAD_BASELINE.TEST_NUM
      *         FUEL_FLOW_TO_LOAD_BASELINE.FUEL_FLOW_TO_LOAD_UOM_CD
      ***/

      // Null report for any of a lot of possible reasons.
      dpadFFTLData = null;

      if (mpMonPlan == null)
      {
        MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BQAM-0302", "Cannot create Fuel Flow-to-Load baseline without a monitoring plan.");
        return null;
      }

      if (uspUnitPipe == null)
      {
        MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BQAM-0303", "Cannot create Fuel Flow-to-Load baseline without unit/pipe data.");
        return null;
      }

      IMonitoringSystem msFuelSystem = uspUnitPipe.FindMonSystem_(MID);
      if (msFuelSystem == null)
      {
        MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BQAM-0304",
          "Cannot create Fuel Flow-to-Load baseline without a fuel monitoring system in the monitoring plan.");
        return null;
      }

      if (msFuelSystem.SystemTypeCode != JsonMonPlan.SystemTypeCodeType.FLOW && msFuelSystem.SystemTypeCode != JsonMonPlan.SystemTypeCodeType.GAS && msFuelSystem.SystemTypeCode != JsonMonPlan.SystemTypeCodeType.OIL)
      {
        MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BQAM-0305",
          string.Format("Cannot create Fuel Flow-to-Load baseline for '{0}' non-fuel monitoring system.", msFuelSystem.SystemTypeCode.ToString()));
        return null;
      }

      // If there is no accuracy test; major error
      if (latestAccuracyTest == null)
      {
        MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BQAM-0306",
          string.Format("Cannot create Fuel Flow-to-Load baseline without fuel flowmeter accuracy test (test type '{0}' or '{1}').",
            TestTypeCodeType.QC3, TestTypeCodeType.ACC));
        return null;
      }

      // Incorrect accuracy test: must be a flowmeter accuracy test. Major error.
      if ((latestAccuracyTest.TestTypeCode != TestTypeCodeType.QC3) && (latestAccuracyTest.TestTypeCode != TestTypeCodeType.ACC))
      {
        MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BQAM-0307",
          string.Format("Cannot create Fuel Flow-to-Load baseline; cannot use a non-flowmeter '{0}' QA test.", latestAccuracyTest.TestTypeCode.ToString()));
        return null;
      }

      // Flow Meter accuracy component not in system. Major error.
      bool foundFlowComp = false;
      foreach (MonitoringSystemComponentData mscd in msFuelSystem.MonitoringSystemComponentData)
      {
        if ((mscd.ComponentId ?? "") == (latestAccuracyTest.ComponentId ?? ""))
        {
          foundFlowComp = true;
        }
      }
      if (!foundFlowComp)
      {
        MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BQAM-0308",
          string.Format("Cannot create Fuel Flow-to-Load baseline; QA test '{0}' is for component '{1}' but that component is not associated with monitoring system '{2}'.",
            latestAccuracyTest.TestNumber, latestAccuracyTest.ComponentId, msFuelSystem.MonitoringSystemId));
        return null;
      }

      // Recent accuracy test doesn't have completion time. Major error.
      if (latestAccuracyTest.EndDateHourMinute_ == null)
      {
        MessageRaising.RaiseMessage(SeverityLevel.Severe, "BQAM-0309",
          string.Format("Cannot create Fuel Flow-to-Load baseline; QA test '{0}' does not have a completion time.", latestAccuracyTest.TestNumber));
        return null;
      }

      // This uses the monitoring system and latest accuracy test to get the end time.
      DateTime endTime = GetEarliestPossibleDateOfBaseline(latestAccuracyTest, msFuelSystem);


      /** DATA CHECKS AND SUCH **/

      if (dpaReportData == null)
      {
        MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BQAM-0319", "Cannot create Fuel Flow-to-Load baseline; report data missing.");
        return null;
      }

      // See if a component of the monitoring system, active at the start of the report data, requires a PEI.
      bool flowInOrifPEI = false;

      {
        DateTime firstDate = dpaReportData.FirstItem.EndDate;
        foreach (MonitoringSystemComponentData cd in msFuelSystem.MonitoringSystemComponentData)
        {
          // Only components active at the first report hour are checked. An FF, EF or ET
          // acquisition method on any of them makes a PEI test required.
          if ((cd.BeginDateHour_ <= firstDate) && (cd.EndDateHour_ >= firstDate))
          {
            foreach (ComponentData cdFromUSP in uspUnitPipe.ComponentData)
            {
              if ((cdFromUSP.ComponentId ?? "") == (cd.ComponentId ?? ""))
              {
                if ((cdFromUSP.SampleAcquisitionMethodCode == AcquisitionMethodCodeType.FF) ||
                  (cdFromUSP.SampleAcquisitionMethodCode == AcquisitionMethodCodeType.EF) ||
                  (cdFromUSP.SampleAcquisitionMethodCode == AcquisitionMethodCodeType.ET))
                {
                  flowInOrifPEI = true;
                }
              }
            }
          }
        }
      }

      if (flowInOrifPEI)
      {
        if (latestPEITest == null)
        {
          MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BQAM-0315", "Cannot create Fuel Flow-to-Load baseline; cannot find primary element inspection (PEI) QA test.");
          return null;
        }

        if (latestPEITest.TestTypeCode != TestTypeCodeType.P)
        {
          MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BQAM-0316",
            string.Format("Cannot create Fuel Flow-to-Load baseline; QA test '{0}' is not a PEI.", latestPEITest.TestTypeCode.ToString()));
          return null;
        }

        bool PEIHasComponent = false;
        foreach (MonitoringSystemComponentData mscd in msFuelSystem.MonitoringSystemComponentData)
        {
          if ((mscd.ComponentId ?? "") == (latestPEITest.ComponentId ?? ""))
          {
            PEIHasComponent = true;
          }
        }

        if (!PEIHasComponent)
        {
          MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BQAM-0317",
            string.Format("Cannot create Fuel Flow-to-Load baseline; PEI QA test '{0}' is for component '{1}' but that component is not associated with monitoring system '{2}'.",
              latestPEITest.TestNumber, latestPEITest.ComponentId, msFuelSystem.MonitoringSystemId));
          return null;
        }

        // This check must come before the comparison below, because the baseline cannot start
        // until both the accuracy test and the PEI are complete. The later completion time then
        // becomes the start.
        if (latestPEITest.EndDateHourMinute_ == null)
        {
          MessageRaising.RaiseMessage(SeverityLevel.Severe, "BQAM-0318",
            string.Format("Cannot create Fuel Flow-to-Load baseline; PEI QA test '{0}' does not have a completion time.", latestPEITest.TestNumber));
          return null;
        }

        if (latestPEITest.EndDateHourMinute_ > endTime)
        {
          endTime = (DateTime)latestPEITest.EndDateHourMinute_;
        }
      }

      if (historicData == null)
      {
        MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BQAM-0320", "Cannot create Fuel Flow-to-Load baseline; history data missing.");
        return null;
      }

      dpadFFTLData = FindFuelFlowToLoadData_ForBaseline(mpMonPlan, uspUnitPipe, MID, endTime, dpaReportData, historicData);
      if (dpadFFTLData == null)
      {
        MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BQAM-0321", "Cannot create Fuel Flow-to-Load baseline; error collecting report/history data.");
        return null;
      }


      /*** Calculate the various parts of the actual baseline (article 1)
       *          - base avg fflow   FUEL_FLOW_TO_LOAD_BASELINE.AVERAGE_FUEL_FLOW_RT,   lbs/hr etc
       *          - base avg load    FUEL_FLOW_TO_LOAD_BASELINE.AVERAGE_LOAD,          MW
       *          - base ratio       FUEL_FLOW_TO_LOAD_BASELINE.BASELINE_FUEL_FLOW_TO_LOAD_RATIO,    
       *          - base uom         FUEL_FLOW_TO_LOAD_BASELINE.FUEL_FLOW_TO_LOAD_UOM_CD 
       */

      DateTime? baselineFinish = baselineFinishTime == new DateTime() ? (DateTime?)null : baselineFinishTime;

      var baselineData = FuelFlowBaselineFromData(dpadFFTLData, mpMonPlan.OrisCode, uspUnitPipe.Id_, msFuelSystem.FuelCode,
        excludeCoFire, excludeRamping, excludeLowLoad, baselineType, baselineFinish);

      if (baselineData == null)
      {
        MessageRaising.RaiseMessage(SeverityLevel.Severe, "BQAM-0322", "Cannot create Fuel Flow-to-Load baseline;, error calculating summary data.");
        return null;
      }

      // Since no errors, create the TestSummary for this.
      TestSummary testSummary = new TestSummary();
      testSummary.UnitId = uspUnitPipe.Id_;
      testSummary.TestTypeCode = TestTypeCodeType.FFB;
      testSummary.MonitoringSystemId = msFuelSystem.MonitoringSystemId;
      // For example, system "ABC" with fuel code "G" and an end time of 2024-03-05 gives
      // "ABC-FFBG240305". The number is built from the baseline's start date, not its end.
      testSummary.TestNumber =
        string.Format("{0}-FFB{1}{2:00}{3:00}{4:00}", msFuelSystem.MonitoringSystemId, msFuelSystem.FuelCode_, endTime.Year % 100, endTime.Month, endTime.Day);
      testSummary.BeginDateHour_ = dpadFFTLData.FirstItem.BeginDate;
      // The test end hour is left null whenever fewer than 168 hours qualified, marking the
      // baseline as incomplete.
      testSummary.EndDateHour_ = baselineData.Value.HoursUsed < HOURS_FOR_BASELINE_CALC ? (DateTime?)null : baselineData.Value.EndDateHour;
      testSummary.BeginMinute = null;
      testSummary.EndMinute = null;
      testSummary.ComponentId = "";
      testSummary.SpanScaleCode = SpanScaleCodeType.N;
      testSummary.TestReasonCode = TestReasonCodeType.N;
      testSummary.TestDescription = "";
      testSummary.TestResultCode = TestSummaryTestResultCodeType.N;
      testSummary.GracePeriodIndicator = TristateIndicator.No;
      testSummary.Year = null;
      testSummary.Quarter = null;
      testSummary.TestComment = null;


      /** Finally, the article 1 data   FUEL_FLOW_TO_LOAD_BASELINE TEST_SUM_ID etc ***/
      FuelFlowToLoadBaseline ff2loadBase = new FuelFlowToLoadBaseline();
      ff2loadBase.AccuracyTestNumber = latestAccuracyTest.TestNumber;
      if (latestPEITest != null)
      {
        ff2loadBase.PeiTestNumber = latestPEITest.TestNumber;
      }
      else
      {
        ff2loadBase.PeiTestNumber = "";
      }

      if (baselineData.Value.HoursUsed >= HOURS_FOR_BASELINE_CALC)
      {
        MaximumLoadUnitsOfMeasureCodeType maxLoadUOM = MaximumLoadUnitsOfMeasureCodeType.M;
        MonitoringLoadData monLoadData = null;
        // Units come from the monitor load data active at the first data hour. A missing record,
        // or an M code, leaves M, which fails below for the fuel-flow type.
        monLoadData = uspUnitPipe.FindMonitorLoad_(dpadFFTLData.FirstItem.EndDate);

        if ((monLoadData != null) && (monLoadData.MaximumLoadUnitsOfMeasureCode != MaximumLoadUnitsOfMeasureCodeType.M))
        {
          maxLoadUOM = monLoadData.MaximumLoadUnitsOfMeasureCode;
        }

        ff2loadBase.AverageLoad = baselineData.Value.AverageLoad;

        // Fill out data based on baseline type.
        switch (baselineType)
        {
          case BaselineRatioType.FuelFlowToLoad:
            {
              ff2loadBase.AverageFuelFlowRate = baselineData.Value.AverageFuelFlow;
              // Check average load != 0 to avoid division by zero.
              ff2loadBase.BaselineFuelFlowToLoadRatio = (ff2loadBase.AverageLoad ?? 0) != 0 ?
                (ff2loadBase.AverageFuelFlowRate ?? 0) / (decimal)(ff2loadBase.AverageLoad ?? 0) : (decimal?)null;

              switch (maxLoadUOM)
              {
                case MaximumLoadUnitsOfMeasureCodeType.M:
                  {
                    MessageRaising.RaiseMessage(SeverityLevel.Severe, "BQAM-0326",
                      string.Format("Cannot create Fuel Flow-to-Load baseline; Unable to determine load units of measure for unit/pipe '{0}'.", uspUnitPipe.Id_));
                    return null;
                  }
                case MaximumLoadUnitsOfMeasureCodeType.P:
                  switch (msFuelSystem.SystemTypeCode)
                  {
                    case SystemTypeCodeType.FLOW:
                      ff2loadBase.FuelFlowToLoadUnitsOfMeasureCode = FuelFlowToLoadBaselineUnitsOfMeasureCodeType.PL;
                      break;
                    case SystemTypeCodeType.OIL:
                      ff2loadBase.FuelFlowToLoadUnitsOfMeasureCode = FuelFlowToLoadBaselineUnitsOfMeasureCodeType.PW;
                      break;
                    case SystemTypeCodeType.GAS:
                      // For GAS, the unit code depends on whether the plan reports under the Acid
                      // Rain Program.
                      if (mpMonPlan.ReportsAcidRainProgram_)
                      {
                        ff2loadBase.FuelFlowToLoadUnitsOfMeasureCode = FuelFlowToLoadBaselineUnitsOfMeasureCodeType.PW;
                      }
                      else
                      {
                        ff2loadBase.FuelFlowToLoadUnitsOfMeasureCode = FuelFlowToLoadBaselineUnitsOfMeasureCodeType.MH;
                      }
                      break;
                    default:
                      MessageRaising.RaiseMessage(SeverityLevel.Severe, "BQAM-0324",
                        string.Format("Cannot create Fuel Flow-to-Load baseline; Invalid monitoring system; system '{0}' is a '{1}' system, and not a fuel system.", msFuelSystem.MonitoringSystemId, msFuelSystem.SystemTypeCode.ToString()));
                      return null;
                  }
                  break;

                case MaximumLoadUnitsOfMeasureCodeType.K:
                  switch (msFuelSystem.SystemTypeCode)
                  {
                    case SystemTypeCodeType.FLOW:
                      ff2loadBase.FuelFlowToLoadUnitsOfMeasureCode = FuelFlowToLoadBaselineUnitsOfMeasureCodeType.KP;
                      break;
                    case SystemTypeCodeType.OIL:
                      ff2loadBase.FuelFlowToLoadUnitsOfMeasureCode = FuelFlowToLoadBaselineUnitsOfMeasureCodeType.KW;
                      break;
                    case SystemTypeCodeType.GAS:
                      if (mpMonPlan.ReportsAcidRainProgram_)
                      {
                        ff2loadBase.FuelFlowToLoadUnitsOfMeasureCode = FuelFlowToLoadBaselineUnitsOfMeasureCodeType.KW;
                      }
                      else
                      {
                        ff2loadBase.FuelFlowToLoadUnitsOfMeasureCode = FuelFlowToLoadBaselineUnitsOfMeasureCodeType.KM;
                      }
                      break;
                    default:
                      MessageRaising.RaiseMessage(SeverityLevel.Severe, "BQAM-0325",
                        string.Format("Cannot create Fuel Flow-to-Load baseline; Invalid monitoring system; system '{0}' is a '{1}' system, and not a fuel system.", msFuelSystem.MonitoringSystemId, msFuelSystem.SystemTypeCode.ToString()));
                      return null;
                  }
                  break;

                case MaximumLoadUnitsOfMeasureCodeType.T:
                  switch (msFuelSystem.SystemTypeCode)
                  {
                    case SystemTypeCodeType.FLOW:
                      ff2loadBase.FuelFlowToLoadUnitsOfMeasureCode = FuelFlowToLoadBaselineUnitsOfMeasureCodeType.TP;
                      break;
                    case SystemTypeCodeType.OIL:
                      ff2loadBase.FuelFlowToLoadUnitsOfMeasureCode = FuelFlowToLoadBaselineUnitsOfMeasureCodeType.TW;
                      break;
                    case SystemTypeCodeType.GAS:
                      if (mpMonPlan.ReportsAcidRainProgram_)
                      {
                        ff2loadBase.FuelFlowToLoadUnitsOfMeasureCode = FuelFlowToLoadBaselineUnitsOfMeasureCodeType.TW;
                      }
                      else
                      {
                        ff2loadBase.FuelFlowToLoadUnitsOfMeasureCode = FuelFlowToLoadBaselineUnitsOfMeasureCodeType.TM;
                      }
                      break;
                    default:
                      MessageRaising.RaiseMessage(SeverityLevel.Severe, "BQAM-0323",
                        string.Format("Cannot create Fuel Flow-to-Load baseline; Invalid monitoring system; system '{0}' is a '{1}' system, and not a fuel system.", msFuelSystem.MonitoringSystemId, msFuelSystem.SystemTypeCode.ToString()));
                      return null;
                  }
                  break;
              }

              ff2loadBase.AverageHourlyHeatInputRate = null;
              ff2loadBase.BaselineGhr = null;
              ff2loadBase.GhrUnitsOfMeasureCode = GHRUnitsOfMeasureCodeType.N;
              break;
            }

          case BaselineRatioType.GrossHeatRateRatio:
            {
              ff2loadBase.AverageHourlyHeatInputRate = baselineData.Value.AverageHeatRate;
              // Check average load != 0 to avoid division by zero.
              ff2loadBase.BaselineGhr = (ff2loadBase.AverageLoad ?? 0) != 0 ?
                (int)(((ff2loadBase.AverageHourlyHeatInputRate ?? 0) * 1000) / (decimal)(ff2loadBase.AverageLoad ?? 0)) : (int?)null;

              switch (maxLoadUOM)
              {
                case MaximumLoadUnitsOfMeasureCodeType.P: ff2loadBase.GhrUnitsOfMeasureCode = GHRUnitsOfMeasureCodeType.M; break;
                case MaximumLoadUnitsOfMeasureCodeType.K: ff2loadBase.GhrUnitsOfMeasureCode = GHRUnitsOfMeasureCodeType.K; break;
                case MaximumLoadUnitsOfMeasureCodeType.T: ff2loadBase.GhrUnitsOfMeasureCode = GHRUnitsOfMeasureCodeType.T; break;
                default:
                  {
                    MessageRaising.RaiseMessage(SeverityLevel.Severe, "BQAM-0327",
                      string.Format("Cannot create Fuel Flow-to-Load baseline; Unable to determine load units of measure for unit/pipe '{0}'.", uspUnitPipe.Id_));
                    return null;
                  }
              }

              ff2loadBase.AverageFuelFlowRate = null;
              ff2loadBase.BaselineFuelFlowToLoadRatio = null;
              ff2loadBase.FuelFlowToLoadUnitsOfMeasureCode = FuelFlowToLoadBaselineUnitsOfMeasureCodeType.N;
              break;
            }
        }

        // Fill out numbers of hours excluded.
        if (baselineData.Value.CoFireExclusionCount > 0)
        {
          ff2loadBase.NumberOfHoursExcludedCofiring = baselineData.Value.CoFireExclusionCount;
        }
        else
        {
          ff2loadBase.NumberOfHoursExcludedCofiring = null;
        }
        if (baselineData.Value.RampingExclusionCount > 0)
        {
          ff2loadBase.NumberOfHoursExcludedRamping = baselineData.Value.RampingExclusionCount;
        }
        else
        {
          ff2loadBase.NumberOfHoursExcludedRamping = null;
        }
        if (baselineData.Value.LowLoadExclusionCount > 0)
        {
          ff2loadBase.NumberOfHoursExcludedLowRange = baselineData.Value.LowLoadExclusionCount;
        }
        else
        {
          ff2loadBase.NumberOfHoursExcludedLowRange = null;
        }
      }
      else
      {
        ff2loadBase.AverageFuelFlowRate = null;
        ff2loadBase.AverageLoad = null;
        ff2loadBase.BaselineFuelFlowToLoadRatio = null;
        ff2loadBase.FuelFlowToLoadUnitsOfMeasureCode = FuelFlowToLoadBaselineUnitsOfMeasureCodeType.N;

        ff2loadBase.AverageHourlyHeatInputRate = null;
        ff2loadBase.BaselineGhr = null;
        ff2loadBase.GhrUnitsOfMeasureCode = GHRUnitsOfMeasureCodeType.N;

        // Fill out numbers of hours excluded.
        if (baselineData.Value.CoFireExclusionCount > 0)
        {
          ff2loadBase.NumberOfHoursExcludedCofiring = baselineData.Value.CoFireExclusionCount;
        }
        else
        {
          ff2loadBase.NumberOfHoursExcludedCofiring = null;
        }
        if (baselineData.Value.LowLoadExclusionCount > 0)
        {
          ff2loadBase.NumberOfHoursExcludedLowRange = baselineData.Value.LowLoadExclusionCount;
        }
        else
        {
          ff2loadBase.NumberOfHoursExcludedLowRange = null;
        }
        if (baselineData.Value.RampingExclusionCount > 0)
        {
          ff2loadBase.NumberOfHoursExcludedRamping = baselineData.Value.RampingExclusionCount;
        }
        else
        {
          ff2loadBase.NumberOfHoursExcludedRamping = null;
        }
      }

      // Add the article 1 part to the whole part, and return
      testSummary.FuelFlowToLoadBaselineData.Add(ff2loadBase);
      return testSummary;
    }

    /// <summary>
    /// Looks at report and CEM values for flow, heat rate, load, and validation status, then
    /// sets up data for comparison for Fuel Flow-to-Load tests.
    /// </summary>
    /// <param name="mpMonPlan">Monitoring plan with all the metadata.</param>
    /// <param name="uspUnitPipe">Unit-pipe for the test being done.</param>
    /// <param name="MID">ID of the Monitoring system doing the test.</param>
    /// <param name="latestQATestTime">Time of the most recent QA test for the system.</param>
    /// <param name="report">Report data.</param>
    /// <param name="history">CEM/Historic data.</param>
    /// <returns>Dictionary of DPA and validation status values, or null if problem.</returns>
    [SuppressMessage("Microsoft.Maintainability", "CA1502", Justification = "Many branches necessary for checking valid data.")]
    [SuppressMessage("Microsoft.Maintainability", "CA1506", Justification = "Mostly generated from old code.")]
    private static DPADictionary FindFuelFlowToLoadData_ForBaseline(MonitoringPlan mpMonPlan, IUnitStackPipe uspUnitPipe, string MID,
      DateTime? latestQATestTime, DPADictionary report, HistoryData history)
    {
      if (mpMonPlan == null)
      {
        MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BQAM-0267", "Cannot create Fuel Flow-to-Load Baseline without a monitoring plan.");
        return null;
      }

      if (uspUnitPipe == null)
      {
        MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BQAM-0268", "Cannot create Fuel Flow-to-Load Baseline without a unit/pipe.");
        return null;
      }

      IMonitoringSystem msFuelSystem = uspUnitPipe.FindMonSystem_(MID);
      if (msFuelSystem == null)
      {
        MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BQAM-0269",
          "Cannot create Fuel Flow-to-Load Baseline without a fuel monitoring system in the monitoring plan.");
        return null;
      }

      if (msFuelSystem.SystemTypeCode != JsonMonPlan.SystemTypeCodeType.FLOW && msFuelSystem.SystemTypeCode != JsonMonPlan.SystemTypeCodeType.GAS && msFuelSystem.SystemTypeCode != JsonMonPlan.SystemTypeCodeType.OIL)
      {
        MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BQAM-0270",
          string.Format("Cannot create Fuel Flow-to-Load Baseline for '{0}' non-fuel monitoring system.", msFuelSystem.SystemTypeCode.ToString()));
        return null;
      }

      if (latestQATestTime == null)
      {
        MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BQAM-0271", "Cannot create Fuel Flow-to-Load Baseline without fuel system testing time.");
        return null;
      }

      if (report == null)
      {
        MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BQAM-0299", "Cannot create Fuel Flow-to-Load Baseline without report data.");
        return null;
      }

      if (history == null)
      {
        MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BQAM-0300", "Cannot create Fuel Flow-to-Load Baseline without history data.");
        return null;
      }

      // Set up the report and history data, starting from the latest QA test time.
      DataPrep_FFTLCommon.ReportDPAsAndLoadData reportData = new DataPrep_FFTLCommon.ReportDPAsAndLoadData();

      // The data is set up from the QA-ready time onward, so the first item's dates start no
      // earlier than the baseline's earliest possible hour.
      if (!reportData.Setup_ForBaseline(mpMonPlan, uspUnitPipe, MID, (DateTime)latestQATestTime, history, report))
      {
        MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BQAM-0301", "Cannot create Fuel Flow-to-Load Baseline; Error setting up history data.");
        return null;
      }

      /** Set up the DPAs, and put into dpa bundle.
       *     Need flow values, flow MODCs, heat rates, and loads for the bundle. **/

      // We need to get the info for ALL fuels.
      DPANumeric<TermiteDecimal> dpaFlowValues = new DPANumeric<TermiteDecimal>("Fuel Flow Values", reportData.LoadDPA.BeginDate,
        reportData.LoadDPA.Count, reportData.LoadDPA.Interval, AssembleFFTLDataKey(mpMonPlan.OrisCode, uspUnitPipe.Id_, msFuelSystem.FuelCode, FuelFlowBaselineParamEnum.FlowValue));

      DPANumeric<TermiteDecimal> dpaHeatRates = new DPANumeric<TermiteDecimal>("Heat Rates", reportData.LoadDPA.BeginDate,
        reportData.LoadDPA.Count, reportData.LoadDPA.Interval, AssembleFFTLDataKey(mpMonPlan.OrisCode, uspUnitPipe.Id_, msFuelSystem.FuelCode, FuelFlowBaselineParamEnum.HeatRateValue));
      // The FFB needs heat rate rounded to 1 digit.
      dpaHeatRates.RoundingDigits = 1;

      DPANumeric<TermiteDecimal> dpaFlowMODCs = new DPANumeric<TermiteDecimal>("Flow MODCs", reportData.LoadDPA.BeginDate,
        reportData.LoadDPA.Count, reportData.LoadDPA.Interval, AssembleFFTLDataKey(mpMonPlan.OrisCode, uspUnitPipe.Id_, msFuelSystem.FuelCode, FuelFlowBaselineParamEnum.FlowMODC));

      DPANumeric<TermiteDecimal> dpaLoads = new DPANumeric<TermiteDecimal>("Loads", reportData.LoadDPA.BeginDate,
        reportData.LoadDPA.Count, reportData.LoadDPA.Interval, AssembleFFTLDataKey(mpMonPlan.OrisCode, uspUnitPipe.Id_, msFuelSystem.FuelCode, FuelFlowBaselineParamEnum.LoadValue));

      for (int index = 0; index < reportData.LoadDPA.Count; ++index)
      {
        TermiteDecimal td;

        TermiteDecimal sumFuelFlow = new TermiteDecimal(0);
        TermiteDecimal sumHeatRate = new TermiteDecimal(0);
        TermiteDecimal commonFlowMODC = default(TermiteDecimal);
        TermiteDecimal sumLoad = new TermiteDecimal(0);

        // Get max fuel value common across parameters - a representation of this fuel's usage.
        decimal maxFuelValue = 0;

        foreach (string fuelKey in reportData.sameFuelTimeKeys.GetValue(index))
        {
          td = reportData.FuelUsageTimeDPAs[fuelKey].GetValue_Decimal(index);
          if (td.GetValueOrDefault() > maxFuelValue)
          {
            maxFuelValue = td.GetValueOrDefault();
          }
        }

        // An hour whose largest fuel-usage time is zero or missing is treated as not operating.
        // Its flow, heat rate and MODC are left null, and its load is set to zero rather than
        // null.
        if (maxFuelValue > 0)
        {
          // This has fuel usage, continue processing to determine flow, heat rate, load, and MODC
          // using highest value MODC.
          foreach (string fuelKey in reportData.sameMODCKeys.GetValue(index))
          {
            td = reportData.FuelMODCDPAs[fuelKey].GetValue_Decimal(index);
            // The first present MODC seeds the hour's value, even if it is zero. After that, only
            // a larger positive MODC replaces it, so the hour carries the highest MODC among the
            // fuels.
            if (!commonFlowMODC.HasValue)
            {
              if (td.HasValue)
              {
                commonFlowMODC = (TermiteDecimal)td.ValueOrZero;
              }
            }
            else
            {
              if (td.HasValue && (td.GetValueOrDefault() > 0))
              {
                if (td.GetValueOrDefault() > commonFlowMODC.GetValueOrDefault())
                {
                  commonFlowMODC = (TermiteDecimal)td.GetValueOrDefault();
                }
              }
            }
          }

          // Sum values for flow and heat rate
          foreach (string fuelKey in reportData.sameFuelRateKeys.GetValue(index))
          {
            td = reportData.FuelRateDPAs[fuelKey].GetValue_Decimal(index);
            // Flow and heat rate are summed across all fuels sharing the hour. A missing value
            // adds zero instead of making the sum null.
            sumFuelFlow = (TermiteDecimal)(sumFuelFlow.GetValueOrDefault() + td.GetValueOrDefault());
          }

          foreach (string fuelKey in reportData.sameHeatRateKeys.GetValue(index))
          {
            td = reportData.HeatRateDPAs[fuelKey].GetValue_Decimal(index);
            sumHeatRate = (TermiteDecimal)(sumHeatRate.GetValueOrDefault() + td.GetValueOrDefault());
          }

          // Loads should be a simple case of raw values.
          td = reportData.LoadDPA.GetValue_Decimal(index);
          sumLoad = (TermiteDecimal)td.GetValueOrDefault();

          dpaFlowMODCs.SetValue(index, commonFlowMODC);
          dpaFlowValues.SetValue(index, sumFuelFlow);
          dpaHeatRates.SetValue(index, sumHeatRate);
          dpaLoads.SetValue(index, sumLoad);

        }
        else
        {
          // This has no fuel usage, ensure null values are set.
          dpaFlowMODCs.SetValue(index, default(TermiteDecimal));
          dpaFlowValues.SetValue(index, default(TermiteDecimal));
          dpaHeatRates.SetValue(index, default(TermiteDecimal));
          dpaLoads.SetValue(index, new TermiteDecimal(0));
        }
      }

      dpaHeatRates.RoundAllValues();

      /** Set up and do the DPAs for the indicator flags: low load, cofire and ramping. **/

      DPA<bool> dpaLowLoad = new DPA<bool>("Low Load", reportData.LoadDPA.BeginDate,
        reportData.LoadDPA.Count, reportData.LoadDPA.Interval, AssembleFFTLDataKey(mpMonPlan.OrisCode, uspUnitPipe.Id_, msFuelSystem.FuelCode, FuelFlowBaselineParamEnum.IsLowLoad));

      DPA<bool> dpaIsCoFire = new DPA<bool>("Cofire", reportData.LoadDPA.BeginDate,
        reportData.LoadDPA.Count, reportData.LoadDPA.Interval, AssembleFFTLDataKey(mpMonPlan.OrisCode, uspUnitPipe.Id_, msFuelSystem.FuelCode, FuelFlowBaselineParamEnum.IsCoFire));

      DPA<bool> dpaIsRamping = new DPA<bool>("Ramping", reportData.LoadDPA.BeginDate,
        reportData.LoadDPA.Count, reportData.LoadDPA.Interval, AssembleFFTLDataKey(mpMonPlan.OrisCode, uspUnitPipe.Id_, msFuelSystem.FuelCode, FuelFlowBaselineParamEnum.IsRamping));

      // The low-load and ramping flags are derived from the combined hourly loads, so these calls
      // must come after the loads are filled in.
      DataPrep_FFTLCommon.CalculateLowLoad(dpaLoads, reportData, dpaLowLoad);
      DataPrep_FFTLCommon.CalculateRamping(dpaLoads, dpaIsRamping);
      DataPrep_FFTLCommon.CalculateCoFire(reportData, dpaIsCoFire);

      // Finally, bundle it all together into a DPA Dictionary, with which to pass it on for further work.
      DPADictionary bundle = new DPADictionary();

      bundle.Add(dpaFlowValues.Key, dpaFlowValues);
      bundle.Add(dpaHeatRates.Key, dpaHeatRates);
      bundle.Add(dpaFlowMODCs.Key, dpaFlowMODCs);
      bundle.Add(dpaLoads.Key, dpaLoads);
      bundle.Add(dpaIsCoFire.Key, dpaIsCoFire);
      bundle.Add(dpaLowLoad.Key, dpaLowLoad);
      bundle.Add(dpaIsRamping.Key, dpaIsRamping);

      return bundle;
    }


    /// <summary>
    /// Return the earliest time the baseline can begin, using the accuracy test and the monitoring system's component data.
    /// </summary>
    /// <param name="latestAccuracyTest">TestSummary for the latest flow meter accuracy test.</param>
    /// <param name="msFuelSystem">Fuel monitoring system.</param>
    /// <returns>A DateTime, on a whole hour, for the earliest possible start of the baseline.</returns>
    private static DateTime GetEarliestPossibleDateOfBaseline(Lantarel.Breeze.JsonQA.TestSummary latestAccuracyTest, Lantarel.Breeze.JsonMonPlan.IMonitoringSystem msFuelSystem)
    {
      // Default return is the accuracy test's end time, as an output value
      DateTime possibleTime = (DateTime)latestAccuracyTest.EndDateHourMinute_;

      // A later reinstallation time replaces the accuracy test's end time.
      DateTime? reinstallTime = null;
      reinstallTime = GetReinstallationTime(latestAccuracyTest);
      // A reinstallation time later than the accuracy test end moves the earliest start forward.
      // An earlier one is ignored.
      if (reinstallTime.HasValue && (reinstallTime.GetValueOrDefault() > possibleTime))
      {
        possibleTime = (DateTime)reinstallTime;
      }

      // Find the earliest start of component data for the accuracy test component that is still active at that time.
      DateTime? newComponentDataTime = null;
      foreach (JsonMonPlan.MonitoringSystemComponentData msCompData in msFuelSystem.MonitoringSystemComponentData)
      {
        // Among the test component's records still active at that time, the earliest begin hour
        // wins, and it is used only if it is later than the current time.
        if ((msCompData.ComponentId ?? "") == (latestAccuracyTest.ComponentId ?? "") && msCompData.EndDateHour_ >= possibleTime)
        {
          if((newComponentDataTime == null) || (msCompData.BeginDateHour_ < newComponentDataTime))
            newComponentDataTime = msCompData.BeginDateHour_;
        }
      }

      // Use the later of the two times, rounded up to the next whole hour.
      DateTime retTime = possibleTime;
      if (newComponentDataTime > possibleTime)
      {
        retTime = (DateTime)newComponentDataTime;
      }

      // A time not on the hour is truncated to its hour and moved forward one hour. For example,
      // 10:15 becomes 11:00, while 10:00 stays as it is.
      if (retTime.Minute != 0)
      {
        DateTime ct = CalendarRoutines.CurrentIntegralTime(retTime, 3600, false);
        retTime = ct.AddHours(1);
      }

      return retTime;
    }

    /// <summary>
    /// From supplied latest accuracy test, returns reinstallation time. Messages raised for ill data.
    /// </summary>
    /// <param name="latestAccuracyTest">Latest flowmeter accuracy test.</param>
    /// <returns>Time of reinstallation of accuracy test, or null if none or if messages raised.</returns>
    static DateTime? GetReinstallationTime(TestSummary latestAccuracyTest)
    {
      // Only QC3 tests carry reinstallation data. ACC tests and any path that raises a message
      // give null, which leaves the test end time as the start.
      if (latestAccuracyTest.TestTypeCode == TestTypeCodeType.QC3)
      {
        // Get and verify the flow meter accuracy test stuff
        FuelFlowmeterAccuracy fmAccTestData = null;

        //Was a test actually done?
        if (latestAccuracyTest.FuelFlowmeterAccuracyData.Count == 0)
        {
          //raise a message that no test is present
          MessageRaising.RaiseMessage(SeverityLevel.Severe, "BQAM-0310", string.Format("No fuel meter accuracy test data is provided in test '{0}'.", latestAccuracyTest.TestNumber));
          return null;
        }

        // If somehow there's more than the required single FFmeterAccuracyData loaded for a FC3, use only the first
        if (latestAccuracyTest.FuelFlowmeterAccuracyData.Count > 1)
        {
          MessageRaising.RaiseMessage(SeverityLevel.Major, "BQAM-0311", string.Format("Fuel Meter accuracy test '{0}' has {1} entries, only the first entry will be used.",
            latestAccuracyTest.TestNumber, latestAccuracyTest.FuelFlowmeterAccuracyData.Count));
        }

        fmAccTestData = latestAccuracyTest.FuelFlowmeterAccuracyData[0];

        if (fmAccTestData == null)
        {
          MessageRaising.RaiseMessage(SeverityLevel.Critical, "BQAM-0312", string.Format("Invalid type casting for flow meter accuracy test data in test '{0}'.", latestAccuracyTest.TestNumber));
          return null;
        }

        // Fail if only one of these is provided
        if ((fmAccTestData.ReinstallationDate == null) ^ (fmAccTestData.ReinstallationHour == null))
        {
          MessageRaising.RaiseMessage(SeverityLevel.Critical, "BQAM-1313", string.Format("Cannot determine reinstallation time for fuel meter accuracy test '{0}'.", latestAccuracyTest.TestNumber));
          return null;
        }

        if (fmAccTestData.ReinstallationDate != null)
        {
          if ((fmAccTestData.ReinstallationHour != null) && fmAccTestData.ReinstallationHour.HasValue)
          {
            return ((DateTime)fmAccTestData.ReinstallationDate).AddHours(fmAccTestData.ReinstallationHour.Value);
          }

          MessageRaising.RaiseMessage(SeverityLevel.Critical, "BQAM-0314", string.Format("Error in parsing reinstallation time for fuel meter accuracy test '{0}'.", latestAccuracyTest.TestNumber));
          return null;
        }
      }

      return null;
    }

    /// <summary>
    /// This is the number of qualifying hours that must be averaged for a complete baseline.
    /// </summary>
    private const int HOURS_FOR_BASELINE_CALC = 168;


    /// <summary>
    /// Given it all, this creates an average fuel flow, load, gross heat rate, maybe other stuff
    /// </summary>
    /// <param name="dataDictionary">Dictionary of numeric and boolean series, as above in  FindFuelFlowToLoadData_ForBaseline().</param>
    /// <param name="oris">ORIS code of unit for which we need data.</param>
    /// <param name="uspID">USP ID of unit for which we need data</param>
    /// <param name="systemFuel">Fuel system for data to extract.</param>
    /// <param name="excludeCoFire">Exclude CoFire?</param>
    /// <param name="excludeRamping">Exclude Ramping?</param>
    /// <param name="excludeLowLoad">Exclude Low Loads?</param>
    /// <param name="baselineType">Type of baseline, Fuel Flow to Load, or Gross Heat Rate ratio.</param>
    /// <param name="baselineFinish">Ending point for baseline.</param>
    /// <returns>Summary of the baseline data, or null if the data cannot be evaluated.</returns>
    static public FuelFlowBaselineDataSummary? FuelFlowBaselineFromData(DPADictionary dataDictionary, int oris, string uspID, SystemFuelCodeType systemFuel,
      bool excludeCoFire, bool excludeRamping, bool excludeLowLoad, BaselineRatioType baselineType,
      DateTime? baselineFinish)
    {
      // Sanity checks
      if (dataDictionary == null)
      {
        MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BQAM-0328", "Data dictionary is not supplied to evaluate Fuel Flow-to-Load baseline.");
        return null;
      }

      // Get the memory pointers to all the data
      string keyFlow = AssembleFFTLDataKey(oris, uspID, systemFuel, FuelFlowBaselineParamEnum.FlowValue);
      string keyHeatRate = AssembleFFTLDataKey(oris, uspID, systemFuel, FuelFlowBaselineParamEnum.HeatRateValue);
      string keyFlowMODC = AssembleFFTLDataKey(oris, uspID, systemFuel, FuelFlowBaselineParamEnum.FlowMODC);
      string keyLoad = AssembleFFTLDataKey(oris, uspID, systemFuel, FuelFlowBaselineParamEnum.LoadValue);
      string keyCoFire = AssembleFFTLDataKey(oris, uspID, systemFuel, FuelFlowBaselineParamEnum.IsCoFire);
      string keyRamping = AssembleFFTLDataKey(oris, uspID, systemFuel, FuelFlowBaselineParamEnum.IsRamping);
      string keyLowLoad = AssembleFFTLDataKey(oris, uspID, systemFuel, FuelFlowBaselineParamEnum.IsLowLoad);

      // Every one of the seven keys must be present and of the expected type, or no summary is
      // produced. The keys are rebuilt from oris, uspID and fuel, so they must match the values
      // used when the data was bundled.
      if (!dataDictionary.ContainsKey(keyFlow) || !dataDictionary.ContainsKey(keyHeatRate) || !dataDictionary.ContainsKey(keyFlowMODC) ||
            !dataDictionary.ContainsKey(keyLoad) || !dataDictionary.ContainsKey(keyCoFire) || !dataDictionary.ContainsKey(keyRamping) ||
            !dataDictionary.ContainsKey(keyLowLoad))
      {
        MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BQAM-0329",
          string.Format("Key not found in supplied data to evaluate Fuel Flow-to-Load summary for ORIS {0}, USPID '{1}', Fuel '{2}'.",
            oris, uspID, systemFuel.ToString()));
        return null;
      }

      DPANumeric<TermiteDecimal> dpaFlow = dataDictionary[keyFlow] as DPANumeric<TermiteDecimal>;
      DPANumeric<TermiteDecimal> dpaHeatRate = dataDictionary[keyHeatRate] as DPANumeric<TermiteDecimal>;
      DPANumeric<TermiteDecimal> dpaFlowMODC = dataDictionary[keyFlowMODC] as DPANumeric<TermiteDecimal>;
      DPANumeric<TermiteDecimal> dpaLoad = dataDictionary[keyLoad] as DPANumeric<TermiteDecimal>;
      DPA<bool> dpaIsCoFire = dataDictionary[keyCoFire] as DPA<bool>;
      DPA<bool> dpaIsRamping = dataDictionary[keyRamping] as DPA<bool>;
      DPA<bool> dpaIsLowLoad = dataDictionary[keyLowLoad] as DPA<bool>;

      if ((dpaFlow == null) || (dpaHeatRate == null) || (dpaFlowMODC == null) ||
            (dpaLoad == null) || (dpaIsCoFire == null) || (dpaIsRamping == null) || (dpaIsLowLoad == null))
      {
        MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BQAM-0330",
          string.Format("Error in typecasting data supplied to evaluate Fuel Flow-to-Load baseline data for ORIS {0}, USPID '{1}', Fuel '{2}'.",
            oris, uspID, systemFuel.ToString()));
        return null;
      }

      /**
       * Step through the series from the start, accumulate values until it's time to stop.
       * Skip/exclude points which are indicated to be excluded, and do the indicated calculations/evaluations.
       **/
      int exCoF = 0, exRamp = 0, exLowLoad = 0, used = 0;
      decimal flowSum = 0, hrSum = 0, loadSum = 0;
      DateTime hour = DateTime.MinValue;

      int i = 0;
      // The loop is bounded by the first item's count and its timestamps. It assumes every series
      // in the dictionary shares that start, length and interval, as
      // FindFuelFlowToLoadData_ForBaseline builds them.
      for (; i <= (dataDictionary.FirstItem.Count - 1); ++i)
      {
        // An hour counts only when its flow MODC is present and zero. An hour with any other MODC,
        // or none, is skipped without adding to any exclusion count.
        TermiteDecimal td = dpaFlowMODC.GetValue(i);
        if (td.HasValue)
        {
          // Only hours with a flow MODC of zero are considered.
          if (td.GetValueOrDefault() == 0)
          {
            // The exclusions are checked in a fixed order: cofire, then ramping, then low load. An
            // hour flagged for several is counted only under the first enabled flag, so the three
            // counts never overlap.
            if (excludeCoFire && dpaIsCoFire.GetValue(i))
            {
              ++exCoF;
            }
            else
            {
              if (excludeRamping && dpaIsRamping.GetValue(i))
              {
                ++exRamp;
              }
              else
              {
                if (excludeLowLoad && dpaIsLowLoad.GetValue(i))
                {
                  ++exLowLoad;
                }
                else
                {
                  // An hour that passes every exclusion but has no flow value is neither used nor
                  // excluded. Heat rate and load still go in as zero when their own value is
                  // missing.
                  if (dpaFlow.GetValue(i).HasValue)
                  {
                    ++used;
                    flowSum += dpaFlow.GetValue(i).GetValueOrDefault();
                    hrSum += dpaHeatRate.GetValue(i).GetValueOrDefault();
                    loadSum += dpaLoad.GetValue(i).GetValueOrDefault();
                  }
                }
              }
            }
          }
        }

        // Stop the loop if we go past the end time for the baseline. Baseline end (if given) beats the lack of 168 hours worth of data.
        hour = dataDictionary.FirstItem.TimestampForIndex(i);
        // With a finish hour given, the loop runs on past 168 used hours until that hour is
        // reached, so more than 168 hours can be averaged. Without one it stops as soon as 168
        // hours are used. Either way, a series shorter than 168 qualifying hours ends the loop at
        // its last index.
        if (((baselineFinish != null) && (hour >= baselineFinish.Value) && (used >= HOURS_FOR_BASELINE_CALC)) ||
             ((baselineFinish == null) && (used >= HOURS_FOR_BASELINE_CALC)))
        {
          break;
        }
      }

      // Evaluate the results, fill out the return values.
      FuelFlowBaselineDataSummary ret = new FuelFlowBaselineDataSummary();
      ret.HoursUsed = used;
      ret.CoFireExclusionCount = exCoF;
      ret.RampingExclusionCount = exRamp;
      ret.LowLoadExclusionCount = exLowLoad;

      // With fewer than 168 used hours the averages and end hour stay null, but the exclusion
      // counts are still returned so the caller can report them.
      if (used < HOURS_FOR_BASELINE_CALC)
      {
        MessageRaising.RaiseMessage(SeverityLevel.Minor, "BQAM-0594",
          string.Format("Not enough op hours to create Fuel Flow-to-Load Baseline. Need 168 hours; only {0} hours available; excluded {1} ramping hours; excluded {2} low load hours; excluded {3} cofire hours",
            used, exRamp, exLowLoad, exCoF));
        ret.AverageFuelFlow = null;
        ret.AverageHeatRate = null;
        ret.AverageLoad = null;
        ret.EndDateHour = null;
      }
      else
      {
        ret.AverageFuelFlow = flowSum / used;
        ret.AverageHeatRate = hrSum / used;
        // The average load is truncated to an int, not rounded. For example, a load sum of 16,900
        // over 168 hours is 100.6, which becomes 100.
        ret.AverageLoad = (int)(loadSum / used);
        // The end hour is the timestamp of the last index read, which can be a later
        // non-qualifying hour when a finish hour forces the loop to run on.
        ret.EndDateHour = hour;
      }

      return ret;
    }


    /// <summary>
    /// The averages and end hour are null when HoursUsed is below 168. The exclusion counts are
    /// always filled.
    /// </summary>
    public struct FuelFlowBaselineDataSummary
    {
      public int? AverageLoad;
      public decimal? AverageFuelFlow;
      public decimal? AverageHeatRate;
      public int HoursUsed;
      public int CoFireExclusionCount;
      public int RampingExclusionCount;
      public int LowLoadExclusionCount;
      public DateTime? EndDateHour;
    };
  }
}
