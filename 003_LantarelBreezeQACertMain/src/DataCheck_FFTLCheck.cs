/*
 * Validates Fuel Flow-to-Load (FFTL) quarterly test summaries against a monitoring plan and flags
 * FFTL tests submitted for units with no operating hours. CheckFFTLAnalysis keeps each gas or oil
 * flow system's FFTL tests and pairs each one with a baseline test from
 * FindBaselineTestSummaryForAnalysis. It then runs CheckAnalysisOneTest on every pair, and
 * afterwards checks for repeated test numbers and failed results. CheckForExtraneousFFTLAnalysis
 * counts each unit's operating hours through FindOperatingHours. Every problem raises a coded
 * message, and when the caller passes an errors list, a matching FFTLConflicts entry is added to
 * it. Each public entry point clears that list first.
 */
using System;
using System.Collections.Generic;
using Lantarel.Breeze.JsonMonPlan;
using Lantarel.Breeze.JsonQA;
using Lantarel.Common.General;
using Lantarel.Breeze.DataImport;
using Lantarel.SharedModels.Breeze;
using FFTLConflicts = Lantarel.Breeze.QACertMain.DataCheck_FFTLCommon.FFTLConflicts;

namespace Lantarel.Breeze.QACertMain
{
    /// <summary>
    /// Stateless set of FFTL checks. Each public method returns true only if none of its
    /// result-affecting checks failed, and it reports details through MessageRaising and the
    /// optional errors list.
    /// </summary>
    public static class DataCheck_FFTLCheck
    {
        private static readonly decimal
            MCONST_ERRORLIMIT_LARGE = 10m,
            MCONST_ERRORLIMIT_SMALL = 15m;

        /// <summary>
        /// Returns false on a null plan, a misplaced or unmatched test, a duplicate test number, a
        /// Failed result, or any failure reported by CheckAnalysisOneTest. A null or empty test
        /// list gives an empty candidate set, so the method returns true.
        /// </summary>
        public static bool CheckFFTLAnalysis(MonitoringPlan mpMonPlan, List<TestSummary>? tsdFFTLTests, List<TestSummary>? tsdFFTLBaselines, List<FFTLConflicts>? errors = null)
        {
            bool IsSuccessful = true;
            string strUiDisplay;
            // Keys are the accepted FFTL analysis tests. Each value is the matching baseline test,
            // left null at first and filled in after the first loop.
            Dictionary<TestSummary,TestSummary> dicAnalysisTests = new Dictionary<TestSummary, TestSummary>();

            // Clearing the list at the start means it holds only this call's conflicts, even on
            // the early return for a missing plan.
            if (errors != null)
            {
                errors.Clear();
            }

            if (mpMonPlan is null )
            {
                MessageRaising.RaiseMessage(SeverityLevel.Critical, "BQAM-0148", "Cannot check FFTL data without supplying a Monitoring Plan.");
                return false;
            }

            // A null test list skips collection entirely, so none of the later loops has anything
            // to check.
            if (tsdFFTLTests is not null)
            {
                foreach(TestSummary tsdIndv in tsdFFTLTests)
                {
                    if (tsdIndv.TestTypeCode == TestTypeCodeType.FuelFlowtoLoadTest)
                    {
                        // The system is looked up by the test's unit and monitoring system ids. A
                        // missing system gives null and goes to the Serious conflict branch below.
                        IMonitoringSystem msd = DataCheck_FFTLCommon.FindSystem(mpMonPlan, tsdIndv.UnitId, tsdIndv.MonitoringSystemId)!;
                        if (msd is not null)
                        {
                            // Only gas or oil flow systems may carry an FFTL test. Any other
                            // system type is reported as an Error message but recorded as a
                            // Warning conflict.
                            if (msd.IsGasFlowSystem_ || msd.IsOilFlowSystem_) 
                            {
                                // A test that matches an existing key under TestSummary's equality
                                // is not added again. This raises only a Critical message and does
                                // not change the return value or add a conflict.
                                if (! dicAnalysisTests.ContainsKey(tsdIndv))
                                {
                                    dicAnalysisTests.Add(tsdIndv, null);
                                }
                                else
                                {
                                    MessageRaising.RaiseMessage(SeverityLevel.Critical, "BQAM-0149", string.Format("Unable to add test '{0}' for system '{1}' to test collection because of duplication of entries.", tsdIndv.TestNumber, tsdIndv.MonitoringSystemId));
                                }
                            } 
                            else 
                            {
                                // The system type's enum name is written into the message so the
                                // user can see which system type was found.
                                string strMsg = "Test '{0}' for system '{1}' is of type '{2}' and should not have a Fuel Flow-to-Load Test.";
                                strMsg = string.Format(strMsg, tsdIndv.TestNumber, tsdIndv.MonitoringSystemId, msd.SystemTypeCode.ToString());
                                MessageRaising.RaiseMessage(SeverityLevel.Error, "BQAM-0150", strMsg);

                                if (errors != null)
                                {
                                    strUiDisplay = strMsg;
                                    errors.Add(new FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdIndv.UnitId, tsdIndv.MonitoringSystemId, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strUiDisplay));
                                }

                                IsSuccessful = false;
                            }
                        }
                        else
                        {
                            // A test whose system is missing from the plan fails the whole call
                            // and is never added to the candidate set.
                            string strMsg = string.Format("Cannot find System '{0}' for Unit/Pipe '{1}' in Monitoring Plan.", tsdIndv.MonitoringSystemId, tsdIndv.UnitId);
                            MessageRaising.RaiseMessage(SeverityLevel.Error, "BQAM-0151", strMsg);

                            if (errors != null)
                            {
                                strUiDisplay = strMsg;
                                errors.Add(new FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Serious, tsdIndv.UnitId, tsdIndv.MonitoringSystemId, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strUiDisplay));
                            }

                            IsSuccessful = false;
                        }
                    }
                    else
                    {
                        // Tests of any other type are logged for information only. They never
                        // enter the dictionary, so no further check sees them.
                        MessageRaising.RaiseMessage(SeverityLevel.Information, "BQAM-0152", string.Format("Ignoring test type '{0}' of test '{1}' for Fuel Flow-to-Load Test.", tsdIndv.TestTypeCode.ToString(), tsdIndv.TestNumber)); 
                    }
                }
            }

            //CopyTo is the fastest, but you have to make sure you have enough space!
            TestSummary[] atsdCandidates = new TestSummary[dicAnalysisTests.Keys.Count]; 
            // The keys are copied into an array before values are assigned, so the next loop
            // writes into the dictionary without also enumerating it.
            dicAnalysisTests.Keys.CopyTo(atsdCandidates, 0);
            foreach(TestSummary tsdIndv in atsdCandidates)
            {
                // The value stays null when no baseline qualifies. CheckAnalysisOneTest then
                // raises BQAM-0158, but that message does not change the result on its own.
                dicAnalysisTests[tsdIndv] = FindBaselineTestSummaryForAnalysis(tsdIndv, tsdFFTLBaselines);
            }

            foreach (TestSummary tsdAnalysis in dicAnalysisTests.Keys)
            {
                // The non-short-circuit & runs CheckAnalysisOneTest for every test even after an
                // earlier failure, so each test's messages and conflicts are all reported.
                IsSuccessful = IsSuccessful & CheckAnalysisOneTest(mpMonPlan, tsdAnalysis, dicAnalysisTests[tsdAnalysis], errors);
            }

            // Test numbers seen so far are kept in one string, each followed by the delimiter. The
            // string starts with the delimiter too, so every entry is bracketed on both sides.
            string strBigList = "|@|";
            foreach (TestSummary tsdAnalysis in dicAnalysisTests.Keys)
            {
                string strTest = tsdAnalysis.TestNumber + "|@|";

                // For example, after T1 the list is "|@|T1|@|". A second T1 searches for
                // "|@|T1|@|" and is found, but XT1 searches for "|@|XT1|@|" and is not. The check
                // covers test numbers across all systems.
                if (strBigList.Contains("|@|" + strTest))
                {
                    string strMsg = string.Format("Duplicate Fuel Flow-to-Load Test ID '{0}' found for system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemId);

                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0153", strMsg);

                    if (errors != null)
                    {
                        strUiDisplay = strMsg;
                        errors.Add(new FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Serious, tsdAnalysis.UnitId, tsdAnalysis.MonitoringSystemId, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strUiDisplay));
                    }

                    IsSuccessful = false;
                }
                else
                {
                    strBigList = strBigList + strTest;
                }

            }

            foreach (TestSummary tsdAnalysis in dicAnalysisTests.Keys)
            {
                // A Failed result is still a valid test, but it makes the call return false and
                // adds a Failed-severity conflict.
                if (tsdAnalysis.TestResultCode == TestSummaryTestResultCodeType.Failed)
                {
                    string strMsg = string.Format("Fuel Flow-to-Load test '{0}' system '{1}' failed to pass.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemId);

                    MessageRaising.RaiseMessage(SeverityLevel.Information, "BQAM-0154", strMsg);

                    if (errors != null)
                    {
                        strUiDisplay = strMsg;
                        errors.Add(new FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Failed, tsdAnalysis.UnitId, tsdAnalysis.MonitoringSystemId, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strUiDisplay));
                    }

                    IsSuccessful = false;
                }
            }

            return IsSuccessful;
        }

        /// <summary>
        /// Wraps one test in a list and calls the list overload, so all collection, baseline
        /// matching and duplicate checks apply the same way.
        /// </summary>
        public static bool CheckFFTLAnalysis(MonitoringPlan mpMonPlan, TestSummary tsdFFTLTest, List<TestSummary> tsdFFTLBaselines, List<FFTLConflicts> errors = null)
        {
            List<TestSummary> ltsdAnalysis = new List<TestSummary>();

            ltsdAnalysis.Add(tsdFFTLTest);

            return CheckFFTLAnalysis(mpMonPlan, ltsdAnalysis, tsdFFTLBaselines, errors);

        }

        /// <summary>
        /// Checks one analysis test and its chosen baseline, which may be null. Each check raises
        /// its own code. Some checks set the result to false. Others only raise a message or add a
        /// Warning conflict: the baseline count and readability checks, the test reason checks,
        /// span scale, description, begin and end times, grace period, and BQAM-0337.
        /// </summary>
        private static bool CheckAnalysisOneTest(MonitoringPlan mp, TestSummary tsdAnalysis, TestSummary tsdBaseline, List<FFTLConflicts>? errors)
        {
            bool IsSuccessful = true;
            string strMsg;
            FuelFlowToLoadCheck ffloAnalysis;
            FuelFlowToLoadBaseline fcaBaseline = null;
            string strUiDisplay;

            // While the test result is Baseline, the test must carry no analysis record. Any other
            // result needs exactly one, which is checked in the next branch.
            if (tsdAnalysis.TestResultCode == TestSummaryTestResultCodeType.Baseline && tsdAnalysis.FuelFlowToLoadTestData.Count != 0)
            { 
                strMsg = string.Format("Fuel Flow-to-Load Summary tests cannot have any data while the Baseline is in progress, test '{0}'.", tsdAnalysis.TestNumber);                               
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0155", strMsg);

                if (errors != null)
                {
                    strUiDisplay = strMsg;
                    errors.Add(new FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Serious, tsdAnalysis.UnitId, tsdAnalysis.MonitoringSystemId, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strUiDisplay));
                }

                IsSuccessful = false;
            }
            else if (tsdAnalysis.TestResultCode != TestSummaryTestResultCodeType.Baseline && tsdAnalysis.FuelFlowToLoadTestData.Count != 1)
            {                                
                // Reached only for non-Baseline results with zero or several analysis records.
                // With several, the first record is still used below.
                strMsg = string.Format("Fuel Flow-to-Load Summary tests require one Flow-to-Load Analysis, test '{0}' has {1} checks.", tsdAnalysis.TestNumber, tsdAnalysis.FuelFlowToLoadTestData.Count);
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0156", strMsg);

                if (errors != null)
                {
                    strUiDisplay = strMsg;
                    errors.Add(new FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Serious, tsdAnalysis.UnitId, tsdAnalysis.MonitoringSystemId, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strUiDisplay));
                }

                IsSuccessful = false;
            }

            // The first analysis record is the one used by all later checks, whatever the count.
            if (tsdAnalysis.FuelFlowToLoadTestData.Count > 0)
            {
                ffloAnalysis = tsdAnalysis.FuelFlowToLoadTestData[0];
            }
            else
            {
                ffloAnalysis = null;
            }

            // For a non-Baseline test with no records, this fires together with BQAM-0156, so the
            // same test gets two Serious conflicts.
            if (ffloAnalysis == null && tsdAnalysis.TestResultCode != TestSummaryTestResultCodeType.Baseline)
            {
                strMsg = string.Format("Fuel Flow-to-Load analysis data is unreadable for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemId);
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0157", strMsg);


                if (errors != null)
                {
                    strUiDisplay = strMsg;
                    errors.Add(new FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Serious, tsdAnalysis.UnitId, tsdAnalysis.MonitoringSystemId, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strUiDisplay));
                }

                IsSuccessful = false;
            }

            // The baseline must exist and hold at least one baseline record. The first record is
            // used, even if there are more.
            if (tsdBaseline is not null && tsdBaseline.FuelFlowToLoadBaselineData.Count != 0)
            {

                fcaBaseline = tsdBaseline.FuelFlowToLoadBaselineData[0];

                // An extra baseline record raises a Warning message only. It adds no conflict and
                // does not change the result.
                if (tsdBaseline.FuelFlowToLoadBaselineData.Count != 1)
                {
                    strMsg = string.Format("Fuel Flow-to-Load Summary tests require one Fuel Flow-to-Load baseline, test '{0}' has {1} baselines.", tsdBaseline.TestNumber, tsdBaseline.FuelFlowToLoadBaselineData.Count);
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0159", strMsg);
                }

                // This catches a list that contains a null first element. It raises a message
                // only.
                if (fcaBaseline == null)
                {                   
                    strMsg = string.Format("Fuel Flow-to-Load baseline data is unreadable for test '{0}' system '{1}'.", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemId);
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0160", strMsg);
                }
            }
            else
            {
                // A missing or empty baseline raises a Critical message but no conflict, and the
                // result is left unchanged.
                MessageRaising.RaiseMessage(SeverityLevel.Critical, "BQAM-0158", string.Format("Fuel Flow-to-Load baseline data is unreadable for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemId));
            }

            // The analysis basis decides which baseline value must be present. Basis codes other
            // than these two are not checked here.
            if (fcaBaseline != null && ffloAnalysis != null)
            {
                switch (ffloAnalysis.TestBasisCode)
                {
                    case TestBasisCodeType.HeatRateBasis:
                        // A heat-rate basis test needs the baseline's gross heat rate.
                        if (!fcaBaseline.BaselineGhr.HasValue)
                        {
                            strMsg = string.Format("Fuel Flow-to-Load Test for test number '{0}' system '{1}' indicates a Gross Heat Rate Ratio is required but GHR value is blank.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemId);
                            MessageRaising.RaiseMessage(SeverityLevel.Error, "BQAM-0161", strMsg);

                            if (errors != null)
                            {
                                strUiDisplay = strMsg;
                                errors.Add(new FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Serious, tsdAnalysis.UnitId, tsdAnalysis.MonitoringSystemId, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strUiDisplay));
                            }

                            IsSuccessful = false;
                        }
                        break;

                    case TestBasisCodeType.FuelFlowBasis:

                        // A fuel-flow basis test needs the baseline's fuel flow-to-load ratio.
                        if (!fcaBaseline.BaselineFuelFlowToLoadRatio.HasValue)
                        {
                            strMsg = string.Format("Fuel Flow-to-Load Test for test number '{0}' system '{1}' indicates a Fuel Flow-to-Load Ratio is required but no baseline is found.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemId);
                            MessageRaising.RaiseMessage(SeverityLevel.Error, "BQAM-0162", strMsg);

                            if (errors != null)
                            {
                                strUiDisplay = strMsg;
                                errors.Add(new FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Serious, tsdAnalysis.UnitId, tsdAnalysis.MonitoringSystemId, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strUiDisplay));
                            }

                            IsSuccessful = false;
                        }
                        break;
                }
            }

            // A null or empty test number fails the test.
            if (string.IsNullOrEmpty(tsdAnalysis.TestNumber))
            {
                strMsg = string.Format("Test Number cannot be blank for system '{0}'.", tsdAnalysis.MonitoringSystemId);
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BQAM-0163", strMsg);

                if (errors != null)
                {
                    strUiDisplay = strMsg;
                    errors.Add(new FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdAnalysis.UnitId, tsdAnalysis.MonitoringSystemId, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strUiDisplay));
                }

                IsSuccessful = false;
            }

            // Unknown counts as a blank reason. The two rejected reasons, and a blank reason, add
            // Warning conflicts but do not set the result to false.
            if (tsdAnalysis.TestReasonCode != TestReasonCodeType.Unknown)
            {
                if (tsdAnalysis.TestReasonCode == TestReasonCodeType.CalibrationErrorTestorAudit || tsdAnalysis.TestReasonCode == TestReasonCodeType.RuleRequirementRetest)
                {
                    strMsg = string.Format("Test Reason '{0}' is not a valid reason for Fuel Flow-to-Load Test '{1}' system '{2}'.", tsdAnalysis.TestReasonCode.ToString(), tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemId);
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BQAM-0164", strMsg);

                    if (errors != null)
                    {
                        strUiDisplay = strMsg;
                        errors.Add(new FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdAnalysis.UnitId, tsdAnalysis.MonitoringSystemId, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strUiDisplay));
                    }
                }
            }
            else
            {
                strMsg = string.Format("Test Reason cannot be blank for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemId);
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BQAM-0165", strMsg);

                if (errors != null)
                {
                    strUiDisplay = strMsg;
                    errors.Add(new FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdAnalysis.UnitId, tsdAnalysis.MonitoringSystemId, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strUiDisplay));
                }

            }

            // A non-empty component id fails the test.
            if (!string.IsNullOrEmpty(tsdAnalysis.ComponentId))
            {
                strMsg = string.Format("Component ID must be blank for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemId);
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BQAM-0166", strMsg);

                if (errors != null)
                {
                    strUiDisplay = strMsg;
                    errors.Add(new FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdAnalysis.UnitId, tsdAnalysis.MonitoringSystemId, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strUiDisplay));
                }

                IsSuccessful = false;
            }


            // The span scale, description, begin and end date/time, and grace period checks all
            // add Warning conflicts without setting the result to false.
            if (tsdAnalysis.SpanScaleCode != SpanScaleCodeType.NoScaleSpecified)
            {
                strMsg = string.Format("Span Scale Code must be blank for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemId);
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BQAM-0167", strMsg);

                if (errors != null)
                {
                    strUiDisplay = strMsg;
                    errors.Add(new FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdAnalysis.UnitId, tsdAnalysis.MonitoringSystemId, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strUiDisplay));
                }
            }

            if (!string.IsNullOrEmpty(tsdAnalysis.TestDescription))
            {
                strMsg = string.Format("Test description must be blank for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemId);
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BQAM-0168", strMsg);

                if (errors != null)
                {
                    strUiDisplay = strMsg;
                    errors.Add(new FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdAnalysis.UnitId, tsdAnalysis.MonitoringSystemId, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strUiDisplay));
                }
            }

            // Unknown counts as a blank result and fails the test. NoneReqd and NotAppl are
            // rejected. Baseline, NotVal, Aborted, Passed and Failed pass this check.
            if (tsdAnalysis.TestResultCode != TestSummaryTestResultCodeType.Unknown)
            {
                if (tsdAnalysis.TestResultCode == TestSummaryTestResultCodeType.NoneReqd || tsdAnalysis.TestResultCode == TestSummaryTestResultCodeType.NotAppl)
                {
                    strMsg = string.Format("Test reason '{0}' is not a valid Fuel Flow-to-Load entry for test '{1}' system '{2}'.", tsdAnalysis.TestReasonCode.ToString(), tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemId);
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BQAM-0169", strMsg);

                    if (errors != null)
                    {
                        strUiDisplay = strMsg;
                        errors.Add(new FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdAnalysis.UnitId, tsdAnalysis.MonitoringSystemId, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strUiDisplay));
                    }
                    IsSuccessful = false;
                }
            }
            else
            {
                strMsg = string.Format("Test reason must not be blank for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemId);
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BQAM-0170", strMsg);

                if (errors != null)
                {
                    strUiDisplay = strMsg;
                    errors.Add(new FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdAnalysis.UnitId, tsdAnalysis.MonitoringSystemId, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strUiDisplay));
                }

                IsSuccessful = false;
            }

            // Setting any one of date, hour or minute is enough to raise the message.
            if (tsdAnalysis.BeginDate.HasValue || tsdAnalysis.BeginHour.HasValue || tsdAnalysis.BeginMinute.HasValue)
            {
                strMsg = string.Format("Begin Date/Time must be blank for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemId);
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BQAM-0171", strMsg);

                if (errors != null)
                {
                    strUiDisplay = strMsg;
                    errors.Add(new FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdAnalysis.UnitId, tsdAnalysis.MonitoringSystemId, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strUiDisplay));
                }
            }

            if (tsdAnalysis.EndDate.HasValue || tsdAnalysis.EndHour.HasValue || tsdAnalysis.EndMinute.HasValue)
            {
                strMsg = string.Format("End Date/Time must be blank for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemId);
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BQAM-0172", strMsg);

                if (errors != null)
                {
                    strUiDisplay = strMsg;
                    errors.Add(new FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdAnalysis.UnitId, tsdAnalysis.MonitoringSystemId, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strUiDisplay));
                }
            }

            // Only Unspecified is accepted, so an explicit true or false is reported.
            if (tsdAnalysis.GracePeriodIndicator != TristateIndicator.Unspecified)
            {
                strMsg = string.Format("Grace Period Indicator must be blank for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemId);
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BQAM-0173", strMsg);

                if (errors != null)
                {
                    strUiDisplay = strMsg;
                    errors.Add(new FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdAnalysis.UnitId, tsdAnalysis.MonitoringSystemId, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strUiDisplay));
                }
            }

            // These field rules depend on the result code and need an analysis record. Baseline
            // and other result codes get no checks here.
            if (ffloAnalysis != null)
            {
                switch(tsdAnalysis.TestResultCode)
                {
                    case TestSummaryTestResultCodeType.NotVal:
                    case TestSummaryTestResultCodeType.Aborted:

                        // NotVal and Aborted tests must leave the basis code, average difference
                        // and hours used empty. Each value that is present fails the test.
                        if (ffloAnalysis.TestBasisCode !=TestBasisCodeType.Unknown)
                        {
                            strMsg = string.Format("Test basis code must be blank for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemId);
                            MessageRaising.RaiseMessage(SeverityLevel.Error, "BQAM-0174", strMsg);

                            if (errors != null)
                            {
                                strUiDisplay = strMsg;
                                errors.Add(new FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdAnalysis.UnitId, tsdAnalysis.MonitoringSystemId, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strUiDisplay));
                            }
                            IsSuccessful = false;
                        }

                        if (ffloAnalysis.AverageDifference.HasValue)
                        {
                            strMsg = string.Format("Average Difference must be blank for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemId);
                            MessageRaising.RaiseMessage(SeverityLevel.Error, "BQAM-0178", strMsg);

                            if (errors != null)
                            {
                                strUiDisplay = strMsg;
                                errors.Add(new FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdAnalysis.UnitId, tsdAnalysis.MonitoringSystemId, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strUiDisplay));
                            }
                            IsSuccessful = false;                            
                        }

                        if (ffloAnalysis.NumberOfHoursUsed.HasValue)
                        {
                            strMsg = string.Format("Hours used must be blank for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemId);
                            MessageRaising.RaiseMessage(SeverityLevel.Error, "BQAM-0179", strMsg);

                            if (errors != null)
                            {
                                strUiDisplay = strMsg;
                                errors.Add(new FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdAnalysis.UnitId, tsdAnalysis.MonitoringSystemId, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strUiDisplay));
                            }
                            IsSuccessful = false;
                        }

                        // NotVal additionally requires the cofiring, ramping and low-range
                        // exclusion hour counts to be empty. Aborted does not check them.
                        if (tsdAnalysis.TestResultCode == TestSummaryTestResultCodeType.NotVal)
                        {
                            if (ffloAnalysis.NumberOfHoursExcludedCofiring.HasValue)
                            {
                                strMsg = string.Format("Cofiring exclusions must be blank for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemId);
                                MessageRaising.RaiseMessage(SeverityLevel.Error, "BQAM-0180", strMsg);

                                if (errors != null)
                                {
                                    strUiDisplay = strMsg;
                                    errors.Add(new FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdAnalysis.UnitId, tsdAnalysis.MonitoringSystemId, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strUiDisplay));
                                }
                                IsSuccessful = false;
                            }

                            if (ffloAnalysis.NumberOfHoursExcludedRamping.HasValue)
                            {
                                strMsg = string.Format("Ramping exclusions must be blank for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemId);
                                MessageRaising.RaiseMessage(SeverityLevel.Error, "BQAM-0181", strMsg);

                                if (errors != null)
                                {
                                    strUiDisplay = strMsg;
                                    errors.Add(new FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdAnalysis.UnitId, tsdAnalysis.MonitoringSystemId, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strUiDisplay));
                                }
                                IsSuccessful = false;
                            }

                            if (ffloAnalysis.NumberOfHoursExcludedLowRange.HasValue)
                            {
                                strMsg = string.Format("Low load exclusions must be blank for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemId);
                                MessageRaising.RaiseMessage(SeverityLevel.Error, "BQAM-0182", strMsg);

                                if (errors != null)
                                {
                                    strUiDisplay = strMsg;
                                    errors.Add(new FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdAnalysis.UnitId, tsdAnalysis.MonitoringSystemId, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strUiDisplay));
                                }
                                IsSuccessful = false;
                            }
                        }
                        break;

                    case TestSummaryTestResultCodeType.Failed:
                    case TestSummaryTestResultCodeType.Passed:

                        // Passed and Failed tests must supply a basis code, an average difference
                        // and hours used. Each one that is missing fails the test.
                        if (ffloAnalysis.TestBasisCode == TestBasisCodeType.Unknown)
                        {
                            strMsg = string.Format("Test basis code cannot be blank for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemId);
                            MessageRaising.RaiseMessage(SeverityLevel.Error, "BQAM-0183", strMsg);

                            if (errors != null)
                            {
                                strUiDisplay = strMsg;
                                errors.Add(new FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdAnalysis.UnitId, tsdAnalysis.MonitoringSystemId, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strUiDisplay));
                            }
                            IsSuccessful = false;
                        }

                        if (ffloAnalysis.AverageDifference == null)
                        {                            
                            strMsg = string.Format("Average Difference cannot be blank for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemId);
                            MessageRaising.RaiseMessage(SeverityLevel.Error, "BQAM-0184", strMsg);

                            if (errors != null)
                            {
                                strUiDisplay = strMsg;
                                errors.Add(new FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdAnalysis.UnitId, tsdAnalysis.MonitoringSystemId, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strUiDisplay));
                            }
                            IsSuccessful = false;
                        }

                        if (ffloAnalysis.NumberOfHoursUsed == null)
                        {
                            strMsg = string.Format("Hours used cannot be blank for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemId);
                            MessageRaising.RaiseMessage(SeverityLevel.Error, "BQAM-0185", strMsg);

                            if (errors != null) 
                            {
                                strUiDisplay = strMsg;
                                errors.Add(new FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdAnalysis.UnitId, tsdAnalysis.MonitoringSystemId, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strUiDisplay));
                            }
                            IsSuccessful = false;
                        }
                        break;
                }
            }

            //Baseline vs analysis comparison
            if (tsdAnalysis.FirstDateInQuarter_.HasValue)
            {
                if (tsdBaseline != null)
                {
                    if (tsdBaseline.BeginDateHour_.HasValue)
                    {
                        // Sixty months is 20 quarters. If the baseline begins in quarter Q, any
                        // analysis in quarter Q+20 or later fails. The analysis's first quarter
                        // date is compared against the start of that quarter.
                        if ( CalendarRoutines.GetFirstDateInQuarter(tsdBaseline.BeginDateHour_.Value).AddMonths(60) <= tsdAnalysis.FirstDateInQuarter_.Value )
                        {                    
                            strMsg = string.Format("Fuel Flow-to-Load analysis cannot extend 20 quarters after baseline has started for test '{0}' system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemId);
                            MessageRaising.RaiseMessage(SeverityLevel.Error, "BQAM-0254", strMsg);

                            if (errors != null)
                            {
                                strUiDisplay = strMsg;
                                errors.Add(new FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Serious, tsdAnalysis.UnitId, tsdAnalysis.MonitoringSystemId, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strUiDisplay));
                            }

                            IsSuccessful = false;
                        }
                        else if ( CalendarRoutines.GetFirstDateInPreviousQuarter(tsdBaseline.BeginDateHour_.Value).AddMonths(57) <= tsdAnalysis.FirstDateInQuarter_.Value )
                        {
                            MessageRaising.RaiseMessage(SeverityLevel.Error, "BQAM-0337", string.Format("Fuel Flow-to-Load analysis cannot extend 20 quarters after baseline has started for test '{0}', QA needs to be done for system '{1}'.", tsdAnalysis.TestNumber, tsdAnalysis.MonitoringSystemId));
                        }
                    }
                }
            }

            // True only if none of the result-affecting checks above failed.
            return IsSuccessful;
        }

        /// <summary>
        /// Flags every test in tsdFFTLChecks whose unit has no positive operating hours in the raw
        /// data. Tests are matched by unit id only, whatever their test type.
        /// </summary>
        public static bool CheckForExtraneousFFTLAnalysis(MonitoringPlan mpMonPlan, List<TestSummary> tsdFFTLChecks, DPADictionary dpasRawData, List<FFTLConflicts>? errors = null)
        {
            bool IsSuccessful = true;
            bool HasOperatingHours;

            // Clearing the list at the start means it holds only this call's conflicts, even on
            // the early returns below.
            if (errors != null)
            {
                errors.Clear();
            }


            if (mpMonPlan is null)
            {
                MessageRaising.RaiseMessage(SeverityLevel.Critical, "BQAM-0186", "Cannot check for extra Fuel Flow-to-Load Tests without supplying a Monitoring Plan.");
                return false;
            }

            // Without raw data no unit's hours can be counted, so the call fails immediately.
            if (dpasRawData is null)
            {
                MessageRaising.RaiseMessage(SeverityLevel.Critical, "BQAM-0187", "Cannot check for extra Fuel Flow-to-Load Tests without supplying operational data.");
                return false;
            }

            // Each unit, stack or pipe in the plan is checked on its own. The flag is reset on
            // every pass.
            foreach(IUnitStackPipe usp in mpMonPlan.UnitsStacksPipes_())
            {
                HasOperatingHours = false;

                // A null count (data missing or of the wrong type) is treated the same as zero
                // hours, so that unit's tests are flagged.
                int? hoursOperating = FindOperatingHours(mpMonPlan, usp.Id_, dpasRawData);
                if (hoursOperating.HasValue && hoursOperating.Value > 0)
                {
                    HasOperatingHours = true;
                }

                if (! HasOperatingHours)
                {
                    foreach (TestSummary tsdIndv in tsdFFTLChecks)
                    {
                        // Null ids compare as empty strings, so a test with no unit id matches a
                        // plan entry whose id is also null or empty.
                        if ((tsdIndv.UnitId ?? "") == (usp.Id_ ?? ""))
                        {
                            string strMsg = string.Format("Fuel Flow-to-Load test '{0}' for system '{1}' should not be submitted in a non-operating quarter.", tsdIndv.TestNumber, tsdIndv.MonitoringSystemId);
                            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0188", strMsg);

                            if (errors is not null)
                            {
                                errors.Add(new FFTLConflicts(FFTLConflicts.FFTLConflictSeverityEnum.Serious, tsdIndv.UnitId, tsdIndv.MonitoringSystemId, FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, strMsg));
                            }

                            IsSuccessful = false;
                        }
                    }
                }
            
            }

            return IsSuccessful;

        }

        /// <summary>
        /// Picks the baseline for an analysis test: same monitoring system id, baseline test type,
        /// not ended at or after the analysis quarter's end, and both sides holding data. Among
        /// those, the latest begin time wins.
        /// </summary>
        private static TestSummary? FindBaselineTestSummaryForAnalysis(TestSummary tsdAnalysis, List<TestSummary> tsdBaselines)
        {
            TestSummary tsdMatching = null;
            DateTime dtThreshold = new DateTime();
            FuelFlowToLoadCheck ffloAnalysis;
            FuelFlowToLoadBaseline fcaBaseline;

            // A test that is not an FFTL test, or has no quarter date, gets no baseline.
            if (tsdAnalysis.TestTypeCode != TestTypeCodeType.FuelFlowtoLoadTest || tsdAnalysis.FirstDateInQuarter_.HasValue == false)
            {
                return null;
            }

            // The cutoff is the last moment of the analysis test's quarter. A baseline ending at
            // or after it is skipped.
            dtThreshold = CalendarRoutines.GetLastDateTimeInQuarter(tsdAnalysis.FirstDateInQuarter_.Value);

            foreach (TestSummary tsdIndv in tsdBaselines ?? new List<TestSummary>())
            {
                // Null system ids compare as empty strings. A null baseline list is treated as
                // empty, so the method returns null.
                if ((tsdAnalysis.MonitoringSystemId ?? "") == (tsdIndv.MonitoringSystemId ?? "") && tsdIndv.TestTypeCode == TestTypeCodeType.FuelFlowtoLoadBaseline )
                {
                    // A baseline with no end date is kept.
                    if (tsdIndv.EndDateHour_.HasValue && tsdIndv.EndDateHour_.Value >= dtThreshold)
                    {
                        continue;
                    }

                    ffloAnalysis = null;
                    fcaBaseline = null;

                    if (tsdAnalysis.FuelFlowToLoadTestData.Count > 0)
                    {
                        ffloAnalysis = tsdAnalysis.FuelFlowToLoadTestData[0];
                    }
                    if (tsdIndv.FuelFlowToLoadBaselineData.Count > 0)
                    {
                        fcaBaseline = tsdIndv.FuelFlowToLoadBaselineData[0];
                    }

                    // If the analysis test has no records, no baseline can qualify and the method
                    // returns null.
                    if (ffloAnalysis is not null && fcaBaseline is not null)
                    {
                        if (tsdMatching is not null)
                        {
                            // A missing begin time counts as DateTime's default, the minimum.
                            // Because the comparison is strict, equal begin times let the later
                            // list entry replace the earlier one.
                            if (tsdIndv.BeginDateHour_.GetValueOrDefault() < tsdMatching.BeginDateHour_.GetValueOrDefault())
                            {
                                continue;
                            }
                        }

                        tsdMatching = tsdIndv;
                    }
                }

            }

            return tsdMatching;
        }

        /// <summary>
        /// Returns how many hourly values for the unit are above zero, not the sum of operating
        /// time. It returns null when the data is missing or has another type.
        /// </summary>
        private static int? FindOperatingHours(MonitoringPlan mp, string strUSPID, DPADictionary dpaRawData)     
        {
            BreezeHourlyParameterEnum _hourlyParam;

            _hourlyParam = BreezeHourlyParameterEnum.UnitOperatingTime;

            // The raw-data key is built from the plan's ORIS code, the unit id and the unit
            // operating time parameter.
            string mstrKeyBuilder = HourlyParameterFunctions.AssembleItemName(mp.OrisCode, strUSPID, _hourlyParam, null);

            //1.) validate data type
            if (HourlyParameterFunctions.ExpectedDataTypeForBreezeHourlyParam(_hourlyParam) != typeof(TermiteDecimal))
            {
                // A mismatch raises a Critical message but does not stop the method. Retrieval
                // below is still attempted.
                MessageRaising.RaiseMessage(SeverityLevel.Critical, "BQAM-0189", string.Format("Invalid Breeze data type specified for time data retrieval of USP '{0}'.", strUSPID));
            }

            //2.) retrieve data
            DPANumeric<TermiteDecimal> oActive = dpaRawData.get_ItemOrNothing(mstrKeyBuilder) as DPANumeric<TermiteDecimal>;

            //3.) validate object
            if (oActive is null)
            {
                // Returning null here makes CheckForExtraneousFFTLAnalysis treat the unit as
                // non-operating.
                MessageRaising.RaiseMessage(SeverityLevel.Critical, "BQAM-0190", string.Format("Unable to retrieve operating time data for USP '{0}', invalid type casting of raw data.", strUSPID));
                return null;
            }

            //4.) perform checks
            int intHours = 0;

            // The loop visits every index from 0 to Count-1. Empty data gives zero hours.
            for (int intIndex = 0; intIndex <= oActive.Count - 1; intIndex += 1)
            {
                var actValue = oActive.GetValue(intIndex);
                // A null value counts as zero. For example, values 1.0, 0.25, null and 0 give 2
                // hours.
                if (actValue.GetValueOrDefault() > 0.0M)
                {
                    intHours += 1;
                }
            }

            // The count of hours with any positive operating time. The caller treats a count of
            // zero as a non-operating quarter.
            return intHours;
        }
    }
}
