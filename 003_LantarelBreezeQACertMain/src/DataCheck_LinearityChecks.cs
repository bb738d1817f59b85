using System;
using System.Collections.Generic;
using Lantarel.Breeze.General;
using Lantarel.Breeze.JsonMonPlan;
using Lantarel.Breeze.JsonQA;
using Lantarel.Common.General;
using Lantarel.SharedModels.Breeze;
using Lantarel.Breeze.DataImport;
using SpanScaleCodeType = Lantarel.Breeze.JsonQA.SpanScaleCodeType;
using MonPlanSpanScaleCodeType = Lantarel.Breeze.JsonMonPlan.SpanScaleCodeType;
using ComponentTypeCodeType = Lantarel.Breeze.JsonMonPlan.ComponentTypeCodeType;

namespace Lantarel.Breeze.QACertMain
{
    /// <summary>
    /// Static and holding no state between calls apart from one constant, so every check gets its
    /// data through parameters and reports through the return value, MessageRaising and the
    /// optional errors list.
    /// </summary>
    public static class DataCheck_LinearityChecks
    {
        /// <summary>
        /// Minimum number of hourly entries in which a component must appear on one span scale
        /// before FindRequiredLinearityChecks lists a linearity test for that scale as required;
        /// the comparison is &gt;=, so exactly 168 matching hours already makes the test required.
        /// </summary>
        private const int MCONST_OPHOURS_LINEARITY = 168;

        #region Structures

        /// <summary>
        /// One finding from a check in this class: the unit and component it concerns, how serious
        /// it is, how it should be shown, and the same text that was raised through MessageRaising.
        /// Instances are only built through the internal constructor, so code outside the assembly
        /// can use them but not construct them.
        /// </summary>
        public class LinearityConflicts
        {
            // Determines how serious or whether info, such as a blank test reason, is being flagged because it works anyway
            public enum LinConflictSeverityEnum
            {
                /// <summary>
                /// Not produced by any check in this class; the lowest severity.
                /// </summary>
                Info = 0,
                Warning = 1,         // Warning means won't run, but could
                Serious = 2,         // Serious means won't run at all.
                /// <summary>
                /// Set only by CheckOnlineStatus, when the hourly data shows the component was not
                /// running, or was not the reporting component, at the test's begin hour.
                /// </summary>
                Offline = 3,
                /// <summary>
                /// Set only for tests whose reported result code is Fail, and always paired with
                /// the YesWithMsgBox display level.
                /// </summary>
                Failed = 4
            }

            // Determines the action taken when the severity is at least this level
            public enum LinConflictUserDisplayLevelEnum
            {
                /// <summary>
                /// Used only for gas code parse errors in CheckProtocolOneGas, whose individual
                /// parse errors are raised as separate messages.
                /// </summary>
                No = 0,
                Yes = 1,
                /// <summary>
                /// Used only together with the Failed severity.
                /// </summary>
                YesWithMsgBox = 2
            }

            public LinearityConflicts.LinConflictSeverityEnum Severity;
            /// <summary>
            /// Unit/stack id and component id copied from the test summary, or from the
            /// RequiredLinearity entry when a required test is missing; either may be null if its
            /// source was.
            /// </summary>
            public string USPID;
            public string CID;
            public LinearityConflicts.LinConflictUserDisplayLevelEnum UserDisplay;
            public string Description;

            #region Constructors

            /// <summary>
            /// Closes off construction without arguments; only the five-argument internal
            /// constructor below is used.
            /// </summary>
            private LinearityConflicts() { }

            /// <summary>
            /// Stores the arguments unchanged; nothing is checked, so null ids or a null
            /// description pass straight through.
            /// </summary>
            internal LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum lvl, string unit, string component, LinearityConflicts.LinConflictUserDisplayLevelEnum display, string dsc)
            {
                Severity = lvl;
                USPID = unit;
                CID = component;
                UserDisplay = display;
                Description = dsc;
            }

            #endregion

        }

        /// <summary>
        /// One unit, component and span scale for which FindRequiredLinearityChecks found enough
        /// operating hours to need a linearity test; CheckForMissingLinearityChecks then searches
        /// the reported tests for one matching all three.
        /// </summary>
        internal class RequiredLinearity
        {
            public string USPID = "";
            public string CID = "";
            /// <summary>
            /// Held in the QA span scale type rather than the monitoring plan one, so it compares
            /// directly with TestSummary.SpanScaleCode; only AutoRangeLow and AutoRangeHigh are
            /// ever stored here.
            /// </summary>
            public SpanScaleCodeType Range;

            #region Constructors

            private RequiredLinearity() { }

            internal RequiredLinearity(string strUSPID, string strCID, SpanScaleCodeType intRange)
            {
                USPID = strUSPID;
                CID = strCID;
                Range = intRange;
            }

            #endregion

        }

        #endregion
        #region Public Methods

        /// <summary>
        /// Returns true only if every supplied linearity test passes every check. The errors list,
        /// when given, is emptied first and then collects the findings that carry a conflict entry.
        /// A null plan stops at once with false, while a null or empty test list leaves nothing to
        /// check and gives true. dpasRawData switches on the online-status check and LKUsageData
        /// the like-kind component check; both are skipped when null.
        /// </summary>
        public static bool CheckLinearityChecks(MonitoringPlan mpMonPlan, List<TestSummary> tsdLinTests, List<LinearityConflicts> errors = null, DPADictionary dpasRawData = null, List<ILKAnalyzerUsagePeriod> LKUsageData = null)
        {
            bool blnPassed = true;
            // Reused for the text of each finding, which goes both to MessageRaising and into the
            // conflict entry.
            string strChkMsg = "";
            Dictionary<TestSummary, ComponentData> colTests = new Dictionary<TestSummary, ComponentData>(); // The second item in this dictionary would seem to be redundant, but it saves us many calls to the monitoring plan

            if ((errors != null))
            {
                // Entries left on the same list by an earlier call are dropped before any new
                // finding is added.
                errors.Clear();
            }

            if ((mpMonPlan == null))
            {
                // No conflict entry is added for a missing plan; the message alone reports it.
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BQAM-0001", "Cannot check Linearity data without supplying a Monitoring Plan.");
                return false;
            }

            if ((tsdLinTests != null))
            {
                foreach (TestSummary tsdTest in tsdLinTests)
                {
                    // Only LinearityCheck tests go on; any other type drops to the Detail message
                    // at the end of this branch and has no effect on the result.
                    if ((tsdTest.TestTypeCode == TestTypeCodeType.LinearityCheck))
                    {                        
                        // A unit missing from the plan leaves cdComponent null, so it is reported
                        // by the same 'cannot find component' branch as a missing component.
                        IUnitStackPipe usdUnit = mpMonPlan.FindUnitStackPipe_(tsdTest.UnitId);
                        ComponentData cdComponent = null;
                        if ((usdUnit != null))
                        {
                            cdComponent = usdUnit.FindComponent_(tsdTest.ComponentId);
                        }

                        if ((cdComponent != null))
                        {
                            // Only the four component types accepted by IsEmissionComponent reach
                            // the per-test checks; a test on any other type is reported and fails
                            // the call.
                            if (IsEmissionComponent(cdComponent))
                            {
                                // A test object already in the dictionary is raised as an error
                                // only: it adds no conflict entry, leaves blnPassed unchanged, and
                                // is checked once, not twice.
                                if (!colTests.ContainsKey(tsdTest))
                                {
                                    colTests.Add(tsdTest, cdComponent);
                                }
                                else
                                {
                                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BQAM-0002", string.Format("Unable to add test '{0}' for component '{1}' to Linearity collection because of duplication of entries.", tsdTest.TestNumber, tsdTest.ComponentId));
                                }
                            }
                            else
                            {
                                // Raised at Info level while the conflict entry is a Warning;
                                // blnPassed is still cleared.
                                strChkMsg = string.Format("Test '{0}' for component '{1}' is of type '{2}' and does not require a Linearity.", tsdTest.TestNumber, tsdTest.ComponentId, cdComponent.ComponentTypeCode.ToString());
                                MessageRaising.RaiseMessage(SeverityLevel.Info, "BQAM-0003", strChkMsg);
                                if ((errors != null))
                                {
                                    errors.Add(new LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Warning, tsdTest.UnitId, tsdTest.ComponentId, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strChkMsg));
                                }

                                blnPassed = false;
                            }
                        }
                        else
                        {
                            // Raised at Info level but recorded as a Serious conflict; this test
                            // never reaches the per-test checks.
                            strChkMsg = string.Format("Cannot find component '{0}' for Unit/Stack '{1}' in Monitoring Plan.", tsdTest.ComponentId, tsdTest.UnitId);
                            MessageRaising.RaiseMessage(SeverityLevel.Info, "BQAM-0004", strChkMsg);
                            if ((errors != null))
                            {
                                errors.Add(new LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Serious, tsdTest.UnitId, tsdTest.ComponentId, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strChkMsg));
                            }

                            blnPassed = false;
                        }
                    }
                    else
                    {
                        MessageRaising.RaiseMessage(SeverityLevel.Detail, "BQAM-0005", string.Format("Ignoring test type '{0}' of test '{1}' for Linearity checking.", tsdTest.TestTypeCode.ToString(), tsdTest.TestNumber));
                    }
                }
            }

            foreach (TestSummary tsdTest in colTests.Keys)
            {
                // The & operator still evaluates CheckLinearityOneTest after blnPassed turns
                // false, so every test is fully checked and all its conflicts are collected.
                blnPassed = blnPassed & CheckLinearityOneTest(mpMonPlan, tsdTest, colTests[tsdTest], errors);
            }

            if (dpasRawData != null)
            {
                foreach (var tsd in colTests.Keys)
                {
                    // Each collected test is checked against the hourly component-id and
                    // operating-time arrays at its begin hour; see CheckOnlineStatus.
                    blnPassed = blnPassed & CheckOnlineStatus(mpMonPlan, tsd, colTests[tsd], dpasRawData, errors);
                }
            }

            if ((LKUsageData != null) && LKUsageData.Count > 0)
            {

                string replacementCID = null;

                foreach (var thisTest in colTests.Keys)
                {
                    // LKCIDReplacement returns an empty string when no usage period covers the
                    // test's end time, so only an actual replacement id produces a finding.
                    replacementCID = LKCIDReplacement(thisTest, LKUsageData);
                    if (!string.IsNullOrEmpty(replacementCID))
                    {
                        strChkMsg = string.Format("LK analyzer usage indicates Linearity Test ID '{0}' should be for component '{1}' instead of '{2}'.", thisTest.TestNumber, replacementCID, thisTest.ComponentId);
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0413", strChkMsg);
                        if ((errors != null))
                        {
                            // The conflict is filed under the component the test reports, not
                            // under the replacement id named in the message.
                            errors.Add(new LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Warning, thisTest.UnitId, thisTest.ComponentId, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strChkMsg));
                        }

                        blnPassed = false;
                    }
                }
            }

            // Test numbers are joined into one delimited string, and each new number is searched
            // for with the delimiter on both sides. For tests numbered A1, B2, A1 in that order
            // the string grows to |@|A1|@|B2|@|, and the third test finds |@|A1|@| in it, so only
            // the later copy is flagged; the delimiters stop A1 from matching inside XA1. A null
            // or empty number becomes just the delimiter, so two such tests are reported as
            // duplicates of each other.
            string strIDs = "|@|";
            foreach (TestSummary tsdTest in colTests.Keys)
            {
                string strTestID = tsdTest.TestNumber + "|@|";
                if (strIDs.Contains("|@|" + strTestID))
                {
                    strChkMsg = string.Format("Duplicate Linearity Test ID '{0}' found for component '{1}'.", tsdTest.TestNumber, tsdTest.ComponentId);
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0006", strChkMsg);
                    if ((errors != null))
                    {
                        errors.Add(new LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Serious, tsdTest.UnitId, tsdTest.ComponentId, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strChkMsg));
                    }

                    blnPassed = false;
                }
                else
                {
                    strIDs = strIDs + strTestID;
                }
            }

            foreach (TestSummary tsdTest in colTests.Keys)
            {
                // Any test whose reported result is Fail fails the call whatever the other checks
                // found; the message is only Detail level, but the conflict is Failed with
                // YesWithMsgBox display.
                if (tsdTest.TestResultCode == TestSummaryTestResultCodeType.Fail)
                {
                    strChkMsg = string.Format("Linearity test '{0}' component '{1}' failed to pass.", tsdTest.TestNumber, tsdTest.ComponentId);
                    MessageRaising.RaiseMessage(SeverityLevel.Detail, "BQAM-0007", strChkMsg);
                    if ((errors != null))
                    {
                        errors.Add(new LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Failed, tsdTest.UnitId, tsdTest.ComponentId, LinearityConflicts.LinConflictUserDisplayLevelEnum.YesWithMsgBox, strChkMsg));
                    }

                    blnPassed = false;
                }
            }

            // True only if no step above cleared blnPassed.
            return blnPassed;
        }

        public static bool CheckLinearityChecks(MonitoringPlan mpMonPlan, TestSummary tsdLinTest, List<LinearityConflicts> errors = null, DPADictionary dpasRawData = null, List<ILKAnalyzerUsagePeriod> LKUsageData = null)
        {
            List<TestSummary> tsdTests = new List<TestSummary>();
            tsdTests.Add(tsdLinTest);
            // Wraps the single test in a one-item list and delegates with the same optional
            // arguments, so the result and the errors list behave as for the list form.
            return CheckLinearityChecks(mpMonPlan, tsdTests, errors, dpasRawData, LKUsageData);
        }

        /// <summary>
        /// Returns false when any linearity test that the hourly data makes necessary has no
        /// matching reported test, adding one Serious conflict per missing entry. The plan and the
        /// raw data are both required; either being null ends the call with false and no conflict
        /// entry. Only the presence of a test is checked here, not its contents.
        /// </summary>
        public static bool CheckForMissingLinearityChecks(MonitoringPlan mpMonPlan, List<TestSummary> tsdLinTests, DPADictionary dpasRawData, List<LinearityConflicts> errors = null)
        {
            bool blnPassed = true;

            if ((errors != null))
            {
                // Cleared here as well, so a list shared with CheckLinearityChecks loses that
                // method's entries when this method runs after it.
                errors.Clear();
            }

            if ((mpMonPlan == null))
            {
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BQAM-0008", "Cannot check for missing Linearity Checks without supplying a Monitoring Plan.");
                return false;
            }

            if ((dpasRawData == null))
            {
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BQAM-0009", "Cannot check for missing Linearity Checks without supplying operational data.");
                return false;
            }


            // Required entries come only from the hourly data: a component appears here only if it
            // ran at least MCONST_OPHOURS_LINEARITY hours on a scale in the arrays read by
            // FindRequiredLinearityChecks.
            List<RequiredLinearity> colRequired = FindRequiredLinearityChecks(mpMonPlan, dpasRawData);
            // The window a matching test must fall inside is taken from the first array in the
            // dictionary alone.
            DateTime dtmRawBegin = dpasRawData.FirstItem.BeginDate;
            DateTime dtmRawEnd = dpasRawData.FirstItem.EndDate;


            foreach (var reqLin in colRequired)
            {

                bool blnFound = false;

                // Every reported test is compared with each required entry; the scan runs to the
                // end of the list even after a match.
                foreach (var tsdTest in tsdLinTests)
                {
                    if ((tsdTest.TestTypeCode == TestTypeCodeType.LinearityCheck))
                    {
                        // Ids are compared with null turned into an empty string, so a null id and
                        // an empty one count as equal.
                        if ((tsdTest.UnitId ?? "") == (reqLin.USPID ?? ""))
                        {
                            if ((tsdTest.ComponentId ?? "") == (reqLin.CID ?? ""))
                            {
                                // The span scale must match exactly: a test reported with scale
                                // NONE never satisfies a required AutoRangeLow or AutoRangeHigh
                                // entry.
                                if ((tsdTest.SpanScaleCode == reqLin.Range))
                                {
                                    // The whole test must lie inside the data window. A null begin
                                    // time becomes DateTime.MinValue and so falls before any later
                                    // window start, while a null end time also becomes
                                    // DateTime.MinValue and always passes the end test.
                                    if ((tsdTest.BeginDateHourMinute_.GetValueOrDefault() >= dtmRawBegin && tsdTest.EndDateHourMinute_.GetValueOrDefault() <= dtmRawEnd))
                                    {
                                        // One matching test is enough; later tests cannot unset
                                        // the flag.
                                        blnFound = true;
                                    }
                                }
                            }
                        }
                    }
                }

                if (!blnFound)
                {
                    string strChkMsg = string.Format("Required Linearity test for component '{0}' range '{1}' not found.", reqLin.CID, reqLin.Range.ToString());
                    // Raised as Critical with Quiet display, while the conflict entry asks for
                    // display.
                    MessageRaising.RaiseMessage(SeverityLevel.Critical, UserDisplayLevel.Quiet, "BQAM-0010", strChkMsg);
                    if ((errors != null))
                    {
                        errors.Add(new LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Serious, reqLin.USPID, reqLin.CID, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strChkMsg));
                    }

                    blnPassed = false;
                }

            }

            return blnPassed;
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Runs all content checks for one linearity test and returns false if any fails.
        /// FindSpanValues must run first: its span value feeds the reference range checks of every
        /// level, and its scale feeds the reported-versus-recalculated comparison. A span that
        /// cannot be found is reported here once and then passed on as null, which makes
        /// CheckInjectionEntries skip its range tests rather than report them again.
        /// </summary>
        private static bool CheckLinearityOneTest(MonitoringPlan mp, TestSummary tsd, ComponentData cd, List<LinearityConflicts> errors)
        {
            bool blnPassed = true;
            string strChkMsg;
            LinearityFunctions.LinearityTestSummarySummaryResult tluCheckResults;
            bool blnFlag;
            // Both start empty; FindSpanValues overwrites them through ref and leaves them null
            // and NONE when no span record fits.
            decimal? decSpan = null;
            SpanScaleCodeType codeSpan = SpanScaleCodeType.NONE;

            FindSpanValues(mp, tsd, cd, ref codeSpan, ref decSpan);
            if (decSpan == null)
            {
                // The message shows the begin time the span was looked up for.
                strChkMsg = string.Format("Unable to determine instrument span for component '{0}' of Unit/Stack '{1}' during '{2}'.", tsd.ComponentId, tsd.UnitId, tsd.BeginDateHourMinute_);
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0011", strChkMsg);
                if ((errors != null))
                {
                    errors.Add(new LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Serious, tsd.UnitId, tsd.ComponentId, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strChkMsg));
                }

                blnPassed = false;
            }

            // Counts the summaries without looking at their levels, so four summaries fail here
            // even if Low, MidRange and High are all present; the checks below catch a level that
            // is absent.
            if ((tsd.LinearitySummaryData.Count != 3))
            {
                strChkMsg = string.Format("Linearity Checks require one gas summary for each of three levels, test '{0}' has '{1}' gas summaries.", tsd.TestNumber, tsd.LinearitySummaryData.Count);
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0012", strChkMsg);
                if ((errors != null))
                {
                    errors.Add(new LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Serious, tsd.UnitId, tsd.ComponentId, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strChkMsg));
                }

                blnPassed = false;
            }

            // Each level is fetched by code and checked on its own, so a test missing two levels
            // gets two findings, each with its own message code.
            LinearitySummary lsdRefLevel = tsd.GetLinearityGasSummary_(GasLevelCodeType.Low);
            if (lsdRefLevel != null)
            {
                blnPassed = blnPassed & CheckSummaryOneLevel(tsd, cd, lsdRefLevel, GasLevelCodeType.Low, decSpan, errors);
            }
            else
            {
                strChkMsg = string.Format("There is no '{0}' gas summary for Linearity '{1}'.", GasLevelCodeType.Low.ToString(), tsd.TestNumber);
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0013", strChkMsg);
                if ((errors != null))
                {
                    errors.Add(new LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Serious, tsd.UnitId, tsd.ComponentId, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strChkMsg));
                }

                blnPassed = false;
            }

            lsdRefLevel = tsd.GetLinearityGasSummary_(GasLevelCodeType.MidRange);
            if (lsdRefLevel != null)
            {
                blnPassed = blnPassed & CheckSummaryOneLevel(tsd, cd, lsdRefLevel, GasLevelCodeType.MidRange, decSpan, errors);
            }
            else
            {
                strChkMsg = string.Format("There is no '{0}' gas summary for Linearity '{1}'.", GasLevelCodeType.MidRange.ToString(), tsd.TestNumber);
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0014", strChkMsg);
                if ((errors != null))
                {
                    errors.Add(new LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Serious, tsd.UnitId, tsd.ComponentId, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strChkMsg));
                }

                blnPassed = false;
            }

            lsdRefLevel = tsd.GetLinearityGasSummary_(GasLevelCodeType.High);
            if (lsdRefLevel != null)
            {
                blnPassed = blnPassed & CheckSummaryOneLevel(tsd, cd, lsdRefLevel, GasLevelCodeType.High, decSpan, errors);
            }
            else
            {
                strChkMsg = string.Format("There is no '{0}' gas summary for Linearity '{1}'.", GasLevelCodeType.High.ToString(), tsd.TestNumber);
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0015", strChkMsg);
                if ((errors != null))
                {
                    errors.Add(new LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Serious, tsd.UnitId, tsd.ComponentId, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strChkMsg));
                }

                blnPassed = false;
            }

            // Computes a minimum time, maximum time and overall result from the level summaries
            // and the component type; these are compared with the test's reported values below.
            tluCheckResults = LinearityFunctions.CalculateTestSummarySummary(cd.ComponentTypeCode, tsd.LinearitySummaryData);

            // The four comparisons stop at the first mismatch, but the message below always prints
            // all four reported and recalculated pairs, so every difference is visible at once.
            blnFlag = false;
            // GetValueOrDefault on both sides means two missing times compare equal and raise no
            // mismatch.
            if ((tsd.BeginDateHourMinute_.GetValueOrDefault() != tluCheckResults.MinimumTime.GetValueOrDefault()))
            {
                blnFlag = true;
            }

            if (!blnFlag)
            {
                if ((tsd.EndDateHourMinute_.GetValueOrDefault() != tluCheckResults.MaximumTime.GetValueOrDefault()))
                {
                    blnFlag = true;
                }
            }

            if (!blnFlag)
            {
                // codeSpan is the scale of the plan span record FindSpanValues used; when no
                // record was found it is NONE, so a test reporting a scale is flagged here as
                // well.
                if ((tsd.SpanScaleCode != codeSpan))
                {
                    blnFlag = true;
                }
            }

            // A reported result of NotApplicable is never compared with the recalculated result.
            if ((tsd.TestResultCode != TestSummaryTestResultCodeType.NotApplicable))
            {
                if (!blnFlag)
                {
                    if ((tsd.TestResultCode != tluCheckResults.Result))
                    {
                        blnFlag = true;
                    }
                }
            }

            if ((blnFlag == true))
            {
                strChkMsg = string.Format("Reported vs recalculated Linearity summary results for test '{0}' component '{1}' do not match.  Begin Time: {2} vs {3}, End Time: {4} vs {5}, Span Code: {6} vs {7}, Results: {8} vs {9}.", tsd.TestNumber, tsd.ComponentId, tsd.BeginDateHourMinute_.GetValueOrDefault(), tluCheckResults.MinimumTime.GetValueOrDefault(), tsd.EndDateHourMinute_.GetValueOrDefault(), tluCheckResults.MaximumTime.GetValueOrDefault(), tsd.SpanScaleCode.ToString(), codeSpan.ToString(), tsd.TestResultCode.ToString(), tluCheckResults.Result.ToString());
                MessageRaising.RaiseMessage(SeverityLevel.Info, "BQAM-0016", strChkMsg);
                if ((errors != null))
                {
                    errors.Add(new LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Warning, tsd.UnitId, tsd.ComponentId, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strChkMsg));
                }

                blnPassed = false;
            }

            // Protocol gas bottles are checked after the summaries; see CheckProtocolGasses.
            blnPassed = blnPassed & CheckProtocolGasses(tsd, cd, tsd.ProtocolGasData, errors);

            // The remaining checks cover header fields: a test number and a reason are required,
            // while monitoring system id, description, year and quarter must be empty. Each raises
            // an Info message with a Warning conflict.
            if (string.IsNullOrEmpty(tsd.TestNumber))
            {
                strChkMsg = string.Format("Test Number cannot be blank for component '{0}'.", tsd.ComponentId);
                MessageRaising.RaiseMessage(SeverityLevel.Info, "BQAM-0017", strChkMsg);
                if ((errors != null))
                {
                    errors.Add(new LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Warning, tsd.UnitId, tsd.ComponentId, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strChkMsg));
                }

                blnPassed = false;
            }

            // NONE is the value treated as a blank reason.
            if ((tsd.TestReasonCode == TestReasonCodeType.NONE))
            {
                strChkMsg = string.Format("Test reason code cannot be blank for test '{0}' component '{1}'.", tsd.TestNumber, tsd.ComponentId);
                MessageRaising.RaiseMessage(SeverityLevel.Info, "BQAM-0018", strChkMsg);
                if ((errors != null))
                {
                    errors.Add(new LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Warning, tsd.UnitId, tsd.ComponentId, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strChkMsg));
                }

                blnPassed = false;
            }

            // Any non-empty text fails, including text made only of spaces.
            if (!string.IsNullOrEmpty(tsd.MonitoringSystemId))
            {
                strChkMsg = string.Format("Monitoring system ID must be blank for test '{0}' component '{1}'.", tsd.TestNumber, tsd.ComponentId);
                MessageRaising.RaiseMessage(SeverityLevel.Info, "BQAM-0019", strChkMsg);
                if ((errors != null))
                {
                    errors.Add(new LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Warning, tsd.UnitId, tsd.ComponentId, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strChkMsg));
                }

                blnPassed = false;
            }

            if (!string.IsNullOrEmpty(tsd.TestDescription))
            {
                strChkMsg = string.Format("Test description must be blank for test '{0}' component '{1}'.", tsd.TestNumber, tsd.ComponentId);
                MessageRaising.RaiseMessage(SeverityLevel.Info, "BQAM-0019", strChkMsg);
                if ((errors != null))
                {
                    errors.Add(new LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Warning, tsd.UnitId, tsd.ComponentId, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strChkMsg));
                }

                blnPassed = false;
            }

            // Either field being set is enough to fail; both are reported in one finding.
            if (((tsd.Year != null) || (tsd.Quarter != null)))
            {
                strChkMsg = string.Format("Year/quarter must be blank for test '{0}' component '{1}'.", tsd.TestNumber, tsd.ComponentId);
                MessageRaising.RaiseMessage(SeverityLevel.Info, "BQAM-0020", strChkMsg);
                if ((errors != null))
                {
                    errors.Add(new LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Warning, tsd.UnitId, tsd.ComponentId, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strChkMsg));
                }

                blnPassed = false;
            }

            return blnPassed;
        }

        /// <summary>
        /// Checks one gas level: its injection entries first, then the means and error recalculated
        /// from those injections against the values reported on the summary. Findings from
        /// CheckInjectionEntries are kept even when the later comparison passes, because the
        /// results are joined with &amp;.
        /// </summary>
        private static bool CheckSummaryOneLevel(TestSummary tsd, ComponentData cd, LinearitySummary lsd, GasLevelCodeType lvl, decimal? decSpan, List<LinearityConflicts> errors)
        {
            string strChkMsg = "";
            bool blnPassed = true;

            blnPassed = blnPassed & CheckInjectionEntries(tsd, lsd, lvl, decSpan, errors);

            // The means come from the injection rows themselves, and the error result from those
            // means and the component type, so a mismatch below means the reported summary
            // disagrees with its own injections.
            LinearityFunctions.LinearityInjectionSummaryResult lirCalcReal = LinearityFunctions.CalculateInjectionSummary(lsd.LinearityInjectionData);
            LinearityFunctions.LinearityInjectionErrorResult lirCalcReal2 = LinearityFunctions.CalculateInjectionErrors(cd.ComponentTypeCode, lirCalcReal.ReferenceMean, lirCalcReal.MeasuredMean);
            // Only both means being null counts as undeterminable. If only the reference mean is
            // null, GetValueOrDefault turns it into zero and the next branch reports a zero
            // reference mean instead; a null measured mean alone raises neither finding here.
            if ((lirCalcReal.ReferenceMean == null && lirCalcReal.MeasuredMean == null))
            {
                strChkMsg = string.Format("The reference and/or measured means cannot be determined for Linearity test '{0}' component '{1}' level '{2}'.", tsd.TestNumber, tsd.ComponentId, lvl.ToString());
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0021", strChkMsg);
                if ((errors != null))
                {
                    errors.Add(new LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Serious, tsd.UnitId, tsd.ComponentId, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strChkMsg));
                }

                blnPassed = false;
            }
            else if ((lirCalcReal.ReferenceMean.GetValueOrDefault() == 0))
            {
                strChkMsg = string.Format("The reference mean cannot be zero for a Linearity test, test '{0}' component '{1}' level '{2}'.", tsd.TestNumber, tsd.ComponentId, lvl.ToString());
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0022", strChkMsg);
                if ((errors != null))
                {
                    errors.Add(new LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Serious, tsd.UnitId, tsd.ComponentId, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strChkMsg));
                }

                blnPassed = false;
            }

            // The recalculated values become text: means rounded to three decimal places and
            // percent error to one, so 25.12345 becomes 25.123. Math.Round defaults to rounding
            // halves to even, so an error of 12.25 becomes 12.2, not 12.3. A value that could not
            // be calculated stays an empty string.
            string strRefMeanR = "";
            string strMeasMeanR = "";
            string strErrorR = "";
            TristateIndicator intApsRecalc = TristateIndicator.No;

            if ((lirCalcReal.ReferenceMean != null))
            {
                strRefMeanR = Math.Round(lirCalcReal.ReferenceMean.Value, 3).ToString() ?? "";
            }

            if ((lirCalcReal.MeasuredMean != null))
            {
                strMeasMeanR = Math.Round(lirCalcReal.MeasuredMean.Value, 3).ToString() ?? "";
            }

            if ((lirCalcReal2.ReportedError != null))
            {
                strErrorR = Math.Round(lirCalcReal2.ReportedError.Value, 1).ToString() ?? "";
            }

            // The recalculated APS indicator is Yes only when PassesLE equals false and PassesAPS
            // equals true; otherwise it stays No. In that case, for
            // NxDilutionExtractiveDRTanalyzer and Sulfur_Dioxide_Pollutant_Ext_CEMS components,
            // the error is rounded to a whole number instead, so 3.6 becomes 4.
            if ((lirCalcReal2.PassesLE == false && lirCalcReal2.PassesAPS == true))
            {
                intApsRecalc = TristateIndicator.Yes;
                if (lirCalcReal2.ReportedError != null)
                {
                    if ((cd.ComponentTypeCode == ComponentTypeCodeType.NxDilutionExtractiveDRTanalyzer || cd.ComponentTypeCode == ComponentTypeCodeType.Sulfur_Dioxide_Pollutant_Ext_CEMS))
                    {
                        strErrorR = Math.Round(lirCalcReal2.ReportedError.Value, 0).ToString() ?? "";
                    }
                }
            }

            // The comparison is on text: each reported value is formatted with ToString and must
            // equal the rounded recalculated string exactly. A null reported value counts as an
            // empty string and so matches a value that could not be recalculated. Any one of the
            // four differing gives a single Warning conflict naming all four pairs.
            if (((strRefMeanR ?? "") != ((lsd.MeanReferenceValue.HasValue ? lsd.MeanReferenceValue.Value.ToString() : null) ?? ""))
                        || ((strMeasMeanR ?? "") != ((lsd.MeanMeasuredValue.HasValue ? lsd.MeanMeasuredValue.Value.ToString() : null) ?? ""))
                        || ((strErrorR ?? "") != ((lsd.PercentError.HasValue ? lsd.PercentError.Value.ToString() : null) ?? ""))
                        || (intApsRecalc != lsd.ApsIndicator))
            {
                strChkMsg = string.Format("Reported vs recalculated Linearity test results for test '{0}' component '{1}' level '{2}' do not match.  Measured: {3} vs {4}, Reference: {5} vs {6}, Error: {7} vs {8}, APS: {9} vs {10}.", tsd.TestNumber, tsd.ComponentId, lvl.ToString(), lsd.MeanMeasuredValue, strMeasMeanR, lsd.MeanReferenceValue, strRefMeanR, lsd.PercentError, strErrorR, lsd.ApsIndicator.ToString(), intApsRecalc.ToString());
                MessageRaising.RaiseMessage(SeverityLevel.Info, "BQAM-0023", strChkMsg);
                if ((errors != null))
                {
                    errors.Add(new LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Warning, tsd.UnitId, tsd.ComponentId, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strChkMsg));
                }

                blnPassed = false;
            }

            return blnPassed;
        }

        /// <summary>
        /// Checks the injections of one level. Each injection is tested for a time, a measured
        /// value and a reference value; a present reference is also checked against the band
        /// FindValidConcentrationRanges gives for this level, but only when a span is known. With a
        /// span of 100 at the Low level the band is 20 to 30, so references of 20 and 30 pass and
        /// 19.9 is a Serious finding.
        /// </summary>
        private static bool CheckInjectionEntries(TestSummary tsd, LinearitySummary lsd, GasLevelCodeType lvl, decimal? decSpan, List<LinearityConflicts> errors)
        {
            string strChkMsg = "";
            bool blnPassed = true;
            decimal decSpanMin = 0;
            decimal decSpanMax = 0;
            // Without a span the limits stay zero, but they are only read when a span exists.
            if (decSpan != null)
            {
                FindValidConcentrationRanges(decSpan.Value, lvl, ref decSpanMin, ref decSpanMax);
            }

            // The count is checked apart from the per-injection loop, so a level with two
            // injections gives one count finding and still has the fields of both injections
            // checked.
            if ((lsd.LinearityInjectionData.Count != 3))
            {
                strChkMsg = string.Format("Three gas injections are required at each gas level, test '{0}' has '{1}' injections for the '{2}' gas.", tsd.TestNumber, lsd.LinearityInjectionData.Count, lvl.ToString());
                MessageRaising.RaiseMessage(SeverityLevel.Info, "BQAM-0024", strChkMsg);
                if ((errors != null))
                {
                    errors.Add(new LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Warning, tsd.UnitId, tsd.ComponentId, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strChkMsg));
                }

                blnPassed = false;
            }

            foreach (var lid in lsd.LinearityInjectionData)
            {
                // A missing time, measured value and reference each add their own Warning, so one
                // injection can produce three findings.
                if ((lid.InjectionDateHourMinute_ == null))
                {
                    strChkMsg = string.Format("Missing injection time for '{0}' Linearity test '{1}' component '{2}'.", lvl.ToString(), tsd.TestNumber, tsd.ComponentId);
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0025", strChkMsg);
                    if ((errors != null))
                    {
                        errors.Add(new LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Warning, tsd.UnitId, tsd.ComponentId, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strChkMsg));
                    }

                    blnPassed = false;
                }

                if ((lid.MeasuredValue == null))
                {
                    strChkMsg = string.Format("Missing injection response for '{0}' Linearity test '{1}' component '{2}'.", lvl.ToString(), tsd.TestNumber, tsd.ComponentId);
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0026", strChkMsg);
                    if ((errors != null))
                    {
                        errors.Add(new LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Warning, tsd.UnitId, tsd.ComponentId, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strChkMsg));
                    }

                    blnPassed = false;
                }

                if ((lid.ReferenceValue == null))
                {
                    strChkMsg = string.Format("Missing injection reference for '{0}' Linearity test '{1}' component '{2}'.", lvl.ToString(), tsd.TestNumber, tsd.ComponentId);
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0027", strChkMsg);
                    if ((errors != null))
                    {
                        errors.Add(new LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Warning, tsd.UnitId, tsd.ComponentId, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strChkMsg));
                    }

                    blnPassed = false;
                }
                else if ((decSpan != null))
                {
                    // Both band limits are inclusive; an in-range reference moves straight to the
                    // next injection.
                    if (!(lid.ReferenceValue.Value < decSpanMin || lid.ReferenceValue.Value > decSpanMax))
                    {
                        continue;
                    }

                    strChkMsg = string.Format("Injection reference for '{0}' Linearity test '{1}' component '{2}' of {3} is out of range, expected value is between {4} and {5}.", lvl.ToString(), tsd.TestNumber, tsd.ComponentId, lid.ReferenceValue, decSpanMin, decSpanMax);
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0028", strChkMsg);
                    if ((errors != null))
                    {
                        errors.Add(new LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Serious, tsd.UnitId, tsd.ComponentId, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strChkMsg));
                    }

                    blnPassed = false;
                }
                // Otherwise span wasn't found and we already know that.
            }

            return blnPassed;
        }

        /// <summary>
        /// Counts bottles per gas level while checking each one, then requires every
        /// GasLevelCodeType value except NONE to have between one and three bottles. A null list
        /// skips the per-bottle checks, so every such level is reported as missing. Bottles with
        /// level NONE are counted and checked individually but never tested against a limit.
        /// </summary>
        private static bool CheckProtocolGasses(TestSummary tsd, ComponentData cd, List<ProtocolGas> pgs, List<LinearityConflicts> errors)
        {
            string strChkMsg;
            bool blnPassed = true;
            Dictionary<GasLevelCodeType, int> colFound = new Dictionary<GasLevelCodeType, int>();

            if ((pgs != null))
            {
                foreach (var pgd in pgs)
                {
                    if (!colFound.ContainsKey(pgd.GasLevelCode))
                    {
                        colFound.Add(pgd.GasLevelCode, 1);
                    }
                    else
                    {
                        colFound[pgd.GasLevelCode] = colFound[pgd.GasLevelCode] + 1;
                    }
                    // The & keeps CheckProtocolOneGas running for every bottle even after a
                    // failure.
                    blnPassed = blnPassed & CheckProtocolOneGas(tsd, cd, pgd, errors);
                }
            }

            // Enum.GetValues walks every value of GasLevelCodeType, so a value added to that type
            // becomes a level every test must supply.
            foreach (object val in Enum.GetValues(typeof(GasLevelCodeType)))
            {
                GasLevelCodeType lvl = (GasLevelCodeType)val;
                if (lvl != GasLevelCodeType.NONE)
                {
                    if (!colFound.ContainsKey(lvl))
                    {
                        strChkMsg = string.Format("Linearity test '{0}' for component '{1}' is missing protocol gas data for level '{2}'.", tsd.TestNumber, tsd.ComponentId, lvl.ToString());
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0416", strChkMsg);
                        if ((errors != null))
                        {
                            errors.Add(new LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Serious, tsd.UnitId, tsd.ComponentId, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strChkMsg));
                        }

                        blnPassed = false;
                    }
                    else if ((colFound[lvl] > 3))
                    {
                        // Four or more bottles at one level fail; exactly three is allowed.
                        strChkMsg = string.Format("Linearity test '{0}' for component '{1}' has too many gas bottles for level '{2}'.", tsd.TestNumber, tsd.ComponentId, lvl.ToString());
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0417", strChkMsg);
                        if ((errors != null))
                        {
                            errors.Add(new LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Serious, tsd.UnitId, tsd.ComponentId, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strChkMsg));
                        }

                        blnPassed = false;
                    }
                }
            }

            return blnPassed;
        }

        /// <summary>
        /// Validates one protocol gas bottle; a null bottle passes. The gas code is parsed first,
        /// and then its text decides which cylinder fields are allowed: the NONE code forbids all
        /// cylinder data, the five codes marked as correction gas forbid a vendor id but need a
        /// cylinder id and expiration date, and any other code needs all three, with a vendor id of
        /// at most 8 and a cylinder id of at most 25 characters. Expiration and consistency with
        /// the component type are checked for every bottle.
        /// </summary>
        private static bool CheckProtocolOneGas(TestSummary tsd, ComponentData cd, ProtocolGas pg, List<LinearityConflicts> errors)
        {
            bool blnPassed = true;
            string strChkMsg = "";

            if ((pg != null))
            {
                string strGas = pg.GasTypeCode;
                // Parse errors are raised as one Critical summary message plus one Critical
                // message per error; the conflict entry uses display level No.
                List<string> colErrors = GasTypeCodeUtilities.FindGasTypeCodeErrors(strGas);
                if ((colErrors != null && colErrors.Count > 0))
                {
                    blnPassed = false;
                    strChkMsg = string.Format("Errors found parsing Gas Code '{0}', test '{1}' component '{2}'.", strGas, tsd.TestNumber, cd.ComponentId);
                    MessageRaising.RaiseMessage(SeverityLevel.Critical, "BQAM-0587", strChkMsg);
                    foreach ( string strError in colErrors)
                    {
                        MessageRaising.RaiseMessage(SeverityLevel.Critical, "BQAM-0588", strError);
                    }

                    if ((errors != null))
                    {
                        errors.Add(new LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Serious, tsd.UnitId, tsd.ComponentId, LinearityConflicts.LinConflictUserDisplayLevelEnum.No, strChkMsg));
                    }
                }

                // Codes are compared as strings with the enum names, so a code must equal a name
                // such as O2SO2 exactly, including case.
                if ((strGas ?? "") == (GasTypeCodeUtilities.CylinderGasComponentsEnum.NONE.ToString() ?? ""))
                {
                    if (!(string.IsNullOrEmpty(pg.CylinderIdentifier) && string.IsNullOrEmpty(pg.VendorIdentifier) && (pg.ExpirationDate == null)))
                    {
                        strChkMsg = string.Format("'{0}' gas types cannot have cylinder information, test '{1}' component '{2}.", pg.GasTypeCode.ToString(), tsd.TestNumber, cd.ComponentId);
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0418", strChkMsg);
                        if ((errors != null))
                        {
                            errors.Add(new LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Warning, tsd.UnitId, tsd.ComponentId, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strChkMsg));
                        }

                        blnPassed = false;
                    }
                }
                else if (((strGas ?? "") == (GasTypeCodeUtilities.CylinderGasComponentsEnum.O2SO2.ToString() ?? ""))
                            || ((strGas ?? "") == (GasTypeCodeUtilities.CylinderGasComponentsEnum.O2NO.ToString() ?? ""))
                            || ((strGas ?? "") == (GasTypeCodeUtilities.CylinderGasComponentsEnum.O2NONOx.ToString() ?? ""))
                            || ((strGas ?? "") == (GasTypeCodeUtilities.CylinderGasComponentsEnum.O2NOx.ToString() ?? ""))
                            || ((strGas ?? "") == (GasTypeCodeUtilities.CylinderGasComponentsEnum.O2CO2.ToString() ?? "")))
                {
                    // Correction gas         
                    if ((!string.IsNullOrEmpty(pg.VendorIdentifier)))
                    {
                        strChkMsg = string.Format("'{0}' gas types cannot have cylinder vendor ID, test '{1}' component '{2}.", pg.GasTypeCode, tsd.TestNumber, cd.ComponentId);
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0419", strChkMsg);
                        if ((errors != null))
                        {
                            errors.Add(new LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Warning, tsd.UnitId, tsd.ComponentId, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strChkMsg));
                        }

                        blnPassed = false;
                    }

                    // A missing cylinder id or a missing expiration date alone is enough to fail.
                    if (string.IsNullOrEmpty(pg.CylinderIdentifier) || (pg.ExpirationDate == null))
                    {
                        strChkMsg = string.Format("'{0}' gas types cannot have blank cylinder ID or expiration date, test '{1}' component '{2}.", pg.GasTypeCode, tsd.TestNumber, cd.ComponentId);
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0585", strChkMsg);
                        if ((errors != null))
                        {
                            errors.Add(new LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Warning, tsd.UnitId, tsd.ComponentId, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strChkMsg));
                        }

                        blnPassed = false;
                    }

                }
                else
                {
                    // Diluent, CO2, or anything else.
                    if (string.IsNullOrEmpty(pg.VendorIdentifier) || string.IsNullOrEmpty(pg.CylinderIdentifier) || (pg.ExpirationDate == null))
                    {
                        strChkMsg = string.Format("'{0}' gas types cannot have blank cylinder information, test '{1}' component '{2}.", pg.GasTypeCode, tsd.TestNumber, cd.ComponentId);
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0420", strChkMsg);
                        if ((errors != null))
                        {
                            errors.Add(new LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Warning, tsd.UnitId, tsd.ComponentId, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strChkMsg));
                        }

                        blnPassed = false;
                    }

                    if ((!string.IsNullOrEmpty(pg.VendorIdentifier)))
                    {
                        if ((pg.VendorIdentifier.Length > 8))
                        {
                            strChkMsg = string.Format("Vendor ID {0} exceeds 8 characters, test '{1}' component '{2}.", pg.VendorIdentifier, tsd.TestNumber, cd.ComponentId);
                            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0421", strChkMsg);
                            if ((errors != null))
                            {
                                errors.Add(new LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Warning, tsd.UnitId, tsd.ComponentId, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strChkMsg));
                            }

                            blnPassed = false;
                        }
                    }

                    if ((!string.IsNullOrEmpty(pg.CylinderIdentifier)))
                    {
                        if ((pg.CylinderIdentifier.Length > 25))
                        {
                            strChkMsg = string.Format("Cylinder ID {0} exceeds 25 characters, test '{1}' component '{2}.", pg.CylinderIdentifier, tsd.TestNumber, cd.ComponentId);
                            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0422", strChkMsg);
                            if ((errors != null))
                            {
                                errors.Add(new LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Warning, tsd.UnitId, tsd.ComponentId, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strChkMsg));
                            }

                            blnPassed = false;
                        }
                    }
                }

                if ((pg.ExpirationDate != null))
                {
                    DateTime dtmExpire = pg.ExpirationDate.Value;
                    if ((tsd.BeginDateHourMinute_ != null))
                    {
                        DateTime dtmTest = tsd.BeginDateHourMinute_.Value;
                        // Only the calendar date of the test begin is compared, so a test
                        // beginning at any hour of the expiration day passes when the expiration
                        // has no time part, and one beginning the next day fails. A test with no
                        // begin time gets no expiration check.
                        if ((dtmTest.Date > dtmExpire))
                        {
                            strChkMsg = string.Format("Cylinder ID {0} has expired, test '{1}' component '{2}.", pg.CylinderIdentifier, tsd.TestNumber, cd.ComponentId);
                            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0423", strChkMsg);
                            if ((errors != null))
                            {
                                errors.Add(new LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Warning, tsd.UnitId, tsd.ComponentId, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strChkMsg));
                            }

                            blnPassed = false;
                        }
                    }
                }

                // blnGoodGas starts true, so component types outside the four cases accept any gas
                // code; for the four it depends on the matching GasTypeCodeUtilities test.
                bool blnGoodGas = true;
                switch (cd.ComponentTypeCode)
                {
                    case ComponentTypeCodeType.CO2Effluent:
                        blnGoodGas = GasTypeCodeUtilities.GasCodeContainsCO2(strGas);
                        break;

                    case ComponentTypeCodeType.NxDilutionExtractiveDRTanalyzer:
                        blnGoodGas = GasTypeCodeUtilities.GasCodeContainsNX(strGas);
                        break;

                    case ComponentTypeCodeType.NOxNH3ConverterEfficiency:
                        blnGoodGas = GasTypeCodeUtilities.GasCodeContainsO2(strGas);
                        break;

                    case ComponentTypeCodeType.Sulfur_Dioxide_Pollutant_Ext_CEMS:
                        blnGoodGas = GasTypeCodeUtilities.GasCodeContainsSO2(strGas);
                        break;

                    default:
                        break;
                }
                if (!blnGoodGas)
                {
                    strChkMsg = string.Format("Gas Code '{0}' is inconsistent with a {1} component for test '{2}'.", strGas, cd.ComponentTypeCode.ToString(), tsd.TestNumber);
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0589", strChkMsg);
                    if ((errors != null))
                    {
                        errors.Add(new LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Warning, tsd.UnitId, tsd.ComponentId, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, strChkMsg));
                    }
                }
            }

            return blnPassed;
        }

        /// <summary>
        /// Checks that the component was in use at the test's begin hour, using two hourly arrays
        /// from the raw data: the reporting component id for the component's parameter, and the
        /// operating time. Component types outside the four emission types, an unexpected declared
        /// data type, or an array of the wrong type each end the check with false and an error
        /// message but no conflict entry.
        /// </summary>
        private static bool CheckOnlineStatus(MonitoringPlan mp, TestSummary tsd, ComponentData cd, DPADictionary rawdata, List<LinearityConflicts> errors)
        {
            bool blnPassed = true;
            BreezeHourlyParameterEnum intCIDKey;
            BreezeHourlyParameterEnum intTimeSumKey;
            switch (cd.ComponentTypeCode)
            {
                case ComponentTypeCodeType.NxDilutionExtractiveDRTanalyzer:
                    intCIDKey = BreezeHourlyParameterEnum.ComponentIDDilutionExtractiveDRT;
                    break;

                case ComponentTypeCodeType.NOxNH3ConverterEfficiency:
                    if ((cd.BasisCode == BasisCodeType.Wet))
                    {
                        intCIDKey = BreezeHourlyParameterEnum.ComponentIDConverterEfficiencyWet;
                    }
                    else
                    {
                        intCIDKey = BreezeHourlyParameterEnum.ComponentIDConverterEfficiencyDry;
                    }

                    break;

                case ComponentTypeCodeType.Sulfur_Dioxide_Pollutant_Ext_CEMS:
                    intCIDKey = BreezeHourlyParameterEnum.ComponentIDSO2DilEx;
                    break;

                case ComponentTypeCodeType.CO2Effluent:
                    intCIDKey = BreezeHourlyParameterEnum.ComponentIDCO2;
                    break;

                default:
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BQAM-0029", string.Format("Unable to determine CID operating usage for test '{0}' component '{1}'.", tsd.TestNumber, tsd.ComponentId));
                    return false;
            }

            intTimeSumKey = BreezeHourlyParameterEnum.OperatingTime;
            // Both keys combine the plan's OrisCode, the test's unit id and the parameter, in the
            // same form FindCIDUsage uses.
            string strKey = HourlyParameterFunctions.AssembleItemName(mp.OrisCode, tsd.UnitId, intCIDKey, null);
            Type objType = HourlyParameterFunctions.ExpectedDataTypeForBreezeHourlyParam(intCIDKey);
            string strSumKey = HourlyParameterFunctions.AssembleItemName(mp.OrisCode, tsd.UnitId, intTimeSumKey, null);
            if (((HourlyParameterFunctions.ExpectedDataTypeForBreezeHourlyParam(intTimeSumKey) != typeof(TermiteDecimal)) && (objType == typeof(string))))
            {
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BQAM-0029", string.Format("Unable to determine CID operating usage for test '{0}' component '{1}', invalid Breeze data types specified for OpTimes and CIDs.", tsd.TestNumber, tsd.ComponentId));
                return false;
            }

            // The as-casts give null rather than throwing when the stored array is of another
            // type.
            DPA<string> dpaCID = rawdata.get_ItemOrNothing(strKey) as DPA<string>;
            DPANumeric<TermiteDecimal> dpaSumTime = rawdata.get_ItemOrNothing(strSumKey) as DPANumeric<TermiteDecimal>;
            if ((dpaCID == null || dpaSumTime == null))
            {
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BQAM-0030", string.Format("Unable to determine CID operating usage for test '{0}' component '{1}', invalid type casting for OpTimes and CIDs.", tsd.TestNumber, tsd.ComponentId));
                return false;
            }

            // Check the operating time
            if (tsd.BeginDateHourMinute_ != null)
            {
                DateTime dtmBegin = tsd.BeginDateHourMinute_.Value;
                // Values are read at the test's begin time only, not across the test's whole
                // duration.
                if (dtmBegin >= dpaCID.BeginDate && dtmBegin <= dpaCID.EndDate && dtmBegin >= dpaSumTime.BeginDate && dtmBegin <= dpaCID.EndDate)
                {
                    // A missing operating-time value becomes zero through GetValueOrDefault and so
                    // counts as not operating.
                    decimal? decOpTime = (decimal?)dpaSumTime.GetValue(dtmBegin);
                    string strCID = dpaCID.GetValue(dtmBegin);
                    // A test is suspect when the hour had no operating time or another component
                    // was reporting. A different reporting component clears the suspicion only if
                    // it is among the unit's same-type components in use at that time and the
                    // operating time is nonzero. If the data names component B at the hour of a
                    // test on A with operating time 1, and B is in use, the test is not offline;
                    // with operating time 0 it is offline whatever component was reporting.
                    if (decOpTime.GetValueOrDefault() == 0 || (strCID ?? "") != (tsd.ComponentId ?? ""))
                    {
                        bool blnOffline = true;
                        if ((strCID ?? "") != (tsd.ComponentId ?? ""))
                        {
                            IUnitStackPipe usdUnit = mp.FindUnitStackPipe_(tsd.UnitId);
                            IList<ComponentData> colComp = null;
                            if ((usdUnit != null))
                            {
                                // Components in use are looked up for the test's begin time and
                                // the tested component's own type.
                                colComp = usdUnit.FindComponentsInUse_(tsd.BeginDateHourMinute_.GetValueOrDefault(), cd.ComponentTypeCode);
                            }

                            if ((colComp != null))
                            {
                                foreach (var cdData in colComp)
                                {
                                    if ((strCID ?? "") == (cdData.ComponentId ?? "") && (decOpTime.GetValueOrDefault() != 0)) 
                                    {
                                        blnOffline = false;
                                    }
                                }
                            }
                        }
                        
                        if (blnOffline)
                        {
                            // Raised as Critical, with an Offline conflict entry.
                            MessageRaising.RaiseMessage(SeverityLevel.Critical, "BQAM-0031", string.Format("Offline Linearity test ran for test '{0}' component '{1}'.", tsd.TestNumber, tsd.ComponentId));
                            if ((errors != null))
                            {
                                errors.Add(new LinearityConflicts(LinearityConflicts.LinConflictSeverityEnum.Offline, tsd.UnitId, tsd.ComponentId, LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes, string.Format("Offline Linearity test ran for test '{0}' component '{1}'.", tsd.TestNumber, tsd.ComponentId)));
                            }

                            blnPassed = false;
                        }
                    }
                }
                else
                {
                    // A begin time outside the data raises an error and fails the check but adds
                    // no conflict entry.
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BQAM-0032", string.Format("Unable to determine CID operating usage for test '{0}' component '{1}', data supplied does not contain Linearity test time {2}:  Operating Times: {3}-{4}  CID Times: {5}-{6}.", tsd.TestNumber, tsd.ComponentId, tsd.BeginDateHourMinute_.GetValueOrDefault(), dpaSumTime.BeginDate, dpaSumTime.EndDate, dpaCID.BeginDate, dpaCID.EndDate));
                    blnPassed = false;
                }
            }
            else
            {
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BQAM-0033", string.Format("Unable to determine CID operating usage for test '{0}' component '{1}'.", tsd.TestNumber, tsd.ComponentId));
                blnPassed = false;
            }

            return blnPassed;
        }

        #endregion
        #region Helper Functions

        /// <summary>
        /// The four component types accepted here are the same four handled by the switches in
        /// FindSpanValues, CheckOnlineStatus, FindCIDUsage and FindRequiredLinearityChecks; a type
        /// added here reaches those switches' default branches unless they are extended too.
        /// </summary>
        private static bool IsEmissionComponent(ComponentData cd)
        {
            switch (cd.ComponentTypeCode)
            {
                case ComponentTypeCodeType.CO2Effluent:
                case ComponentTypeCodeType.NxDilutionExtractiveDRTanalyzer:
                case ComponentTypeCodeType.NOxNH3ConverterEfficiency:
                case ComponentTypeCodeType.Sulfur_Dioxide_Pollutant_Ext_CEMS:
                    return true;

                default:
                    return false;
            }
        }


        /// <summary>
        /// Finds the span for the specified component and test as well as the type used (i.e., high or low span).
        /// </summary>
        private static void FindSpanValues(MonitoringPlan mp, TestSummary tsd, ComponentData cd, ref SpanScaleCodeType codeSpan, ref decimal? decSpan)
        {

            // Outputs are reset first, so each early return below leaves the scale NONE and the
            // span null, which the caller reports as an unknown span.
            codeSpan = SpanScaleCodeType.NONE;
            decSpan = null;

            if (tsd.BeginDateHourMinute_ == null)
            {
                return;
            }

            DateTime dtmTime = tsd.BeginDateHourMinute_.GetValueOrDefault();
            MonPlanSpanScaleCodeType intSpan;
            // A reported scale other than AutoRangeHigh or AutoRangeLow becomes Unknown, which the
            // search below lets match a span record of any scale.
            switch (tsd.SpanScaleCode)
            {
                case SpanScaleCodeType.AutoRangeHigh:
                    intSpan = MonPlanSpanScaleCodeType.AutoRangeHigh;
                    break;

                case SpanScaleCodeType.AutoRangeLow:
                    intSpan = MonPlanSpanScaleCodeType.AutoRangeLow;
                    break;

                default:
                    intSpan = MonPlanSpanScaleCodeType.Unknown;
                    break;
            }

            SpanComponentTypeCodeType intType;
            // Component types outside the four emission types return with no span.
            switch (cd.ComponentTypeCode)
            {
                case ComponentTypeCodeType.CO2Effluent:
                    intType = SpanComponentTypeCodeType.CO2;
                    break;

                case ComponentTypeCodeType.NxDilutionExtractiveDRTanalyzer:
                    intType = SpanComponentTypeCodeType.NOx;
                    break;

                case ComponentTypeCodeType.NOxNH3ConverterEfficiency:
                    intType = SpanComponentTypeCodeType.NOxConsv;
                    break;

                case ComponentTypeCodeType.Sulfur_Dioxide_Pollutant_Ext_CEMS:
                    intType = SpanComponentTypeCodeType.SO2;
                    break;

                default:
                    return;
            }

            // The first span record of the test's unit whose period strictly contains the begin
            // time and whose type matches is used; a test beginning exactly at a record's begin
            // hour does not match that record. codeSpan comes from the record found rather than
            // from the test, so with an Unknown request it shows which scale was actually used.
            foreach (IUnitStackPipe usd in mp.UnitsStacksPipes_())
            {
                if ((usd.Id_ ?? "") == (tsd.UnitId ?? ""))
                {
                    foreach (MonitoringSpanData msd in usd.MonitoringSpanData)
                    {
                        if ((msd.BeginDateHour_ < dtmTime && msd.EndDateHour_ > dtmTime && msd.ComponentTypeCode == intType))
                        {
                            if ((msd.SpanScaleCode == intSpan || intSpan == MonPlanSpanScaleCodeType.Unknown))
                            {
                                decSpan = msd.SpanValue;
                                switch (msd.SpanScaleCode)
                                {
                                    case MonPlanSpanScaleCodeType.AutoRangeHigh:
                                        codeSpan = SpanScaleCodeType.AutoRangeHigh;
                                        break;

                                    case MonPlanSpanScaleCodeType.AutoRangeLow:
                                        codeSpan = SpanScaleCodeType.AutoRangeLow;
                                        break;

                                    default:
                                        codeSpan = SpanScaleCodeType.NONE;
                                        break;
                                }

                                // Returns on the first usable record, so later overlapping records
                                // are ignored.
                                return;
                            }
                        }
                    }
                }
            }
        }

        // decSpan = the span value, in ppm, at which the linearity check was operating at.
        private static void FindValidConcentrationRanges(decimal decSpan, GasLevelCodeType lvl, ref decimal decLowLimit, ref decimal decHighLimit)
        {
            // Bands are fractions of the span: High 80 to 100 percent, MidRange 50 to 60, Low 20
            // to 30. A span of 500 gives 400 to 500, 250 to 300 and 100 to 150. Any other level
            // leaves both limits as the caller set them.
            switch (lvl)
            {
                case GasLevelCodeType.High:
                    decLowLimit = ((decimal)(0.8) * decSpan);
                    decHighLimit = decSpan;
                    break;

                case GasLevelCodeType.Low:
                    decLowLimit = ((decimal)(0.2) * decSpan);
                    decHighLimit = ((decimal)(0.3) * decSpan);
                    break;
                case GasLevelCodeType.MidRange:
                    decLowLimit = ((decimal)(0.5) * decSpan);
                    decHighLimit = ((decimal)(0.6) * decSpan);
                    break;
            }
        }

        /// <summary>
        /// Builds the list of required linearity tests from hourly data. For each unit it walks the
        /// emission components, fetches that type's hourly reporting component ids and a per-hour
        /// span scale array, and counts the hours in which this component was reporting while the
        /// scale was low or high. A count of at least MCONST_OPHOURS_LINEARITY adds a required
        /// entry for that scale, except that NxDilutionExtractiveDRTanalyzer and
        /// Sulfur_Dioxide_Pollutant_Ext_CEMS components are exempt unless a matching span record
        /// exceeds 30.
        /// </summary>
        private static List<RequiredLinearity> FindRequiredLinearityChecks(MonitoringPlan mp, DPADictionary dpaRawData)
        {
            List<RequiredLinearity> colReturn = new List<RequiredLinearity>();

            foreach (var mpUnit in mp.UnitsStacksPipes_())
            {
                // These array pairs are declared per unit and filled on first use, so components
                // of the same type on one unit share one lookup; NOxNH3ConverterEfficiency
                // components keep separate wet and dry pairs. A lookup that returned null is tried
                // again for the next component of that type.
                DPA<string> dpaCID = null;
                DPA<MonPlanSpanScaleCodeType> dpaHSpan = null;
                DPA<string> dpaCIDDilEx = null;
                DPA<MonPlanSpanScaleCodeType> dpaHSpanDilEx = null;

                DPA<string> dpaCIDNOx = null;
                DPA<MonPlanSpanScaleCodeType> dpaHSpanNOx = null;

                DPA<string> dpaCIDNOxWet = null;
                DPA<MonPlanSpanScaleCodeType> dpaHSpanNOxWet = null;

                DPA<string> dpaCIDSO2 = null;
                DPA<MonPlanSpanScaleCodeType> dpaHSpanSO2 = null;

                DPA<string> dpaCIDCO2 = null; 
                DPA<MonPlanSpanScaleCodeType> dpaHSpanCO2 = null; 

                foreach (ComponentData cdComponent in mpUnit.ComponentData)
                {
                    if (IsEmissionComponent(cdComponent))
                    {
                        switch (cdComponent.ComponentTypeCode)
                        {
                            case ComponentTypeCodeType.NxDilutionExtractiveDRTanalyzer:
                                if (dpaCIDDilEx == null)
                                {
                                    dpaCIDDilEx = FindCIDUsage(mp, mpUnit.Id_, dpaRawData, cdComponent);
                                }

                                if ((dpaHSpanDilEx == null))
                                {
                                    dpaHSpanDilEx = FindSpanUsage(mp, mpUnit.Id_, dpaRawData, SpanComponentTypeCodeType.NOx);
                                }

                                dpaCID = dpaCIDDilEx;
                                dpaHSpan = dpaHSpanDilEx;

                                break;

                            case ComponentTypeCodeType.NOxNH3ConverterEfficiency:
                                if (cdComponent.BasisCode == BasisCodeType.Wet)
                                {
                                    if ((dpaCIDNOxWet == null))
                                    {
                                        dpaCIDNOxWet = FindCIDUsage(mp, mpUnit.Id_, dpaRawData, cdComponent);
                                    }

                                    if ((dpaHSpanNOxWet == null))
                                    {
                                        dpaHSpanNOxWet = FindSpanUsage(mp, mpUnit.Id_, dpaRawData, SpanComponentTypeCodeType.NOxConsv, true);
                                    }

                                    dpaCID = dpaCIDNOxWet;
                                    dpaHSpan = dpaHSpanNOxWet;
                                    break;
                                }

                                if ((dpaCIDNOx == null))
                                {
                                    dpaCIDNOx = FindCIDUsage(mp, mpUnit.Id_, dpaRawData, cdComponent);
                                }

                                if ((dpaHSpanNOx == null))
                                {
                                    dpaHSpanNOx = FindSpanUsage(mp, mpUnit.Id_, dpaRawData, SpanComponentTypeCodeType.NOxConsv);
                                }

                                dpaCID = dpaCIDNOx;
                                dpaHSpan = dpaHSpanNOx;
                                break;

                            case ComponentTypeCodeType.Sulfur_Dioxide_Pollutant_Ext_CEMS:
                                if ((dpaCIDSO2 == null))
                                {
                                    dpaCIDSO2 = FindCIDUsage(mp, mpUnit.Id_, dpaRawData, cdComponent);
                                }

                                if ((dpaHSpanSO2 == null))
                                {
                                    dpaHSpanSO2 = FindSpanUsage(mp, mpUnit.Id_, dpaRawData, SpanComponentTypeCodeType.SO2);
                                }

                                dpaCID = dpaCIDSO2;
                                dpaHSpan = dpaHSpanSO2;
                                break;

                            case ComponentTypeCodeType.CO2Effluent:
                                if ((dpaCIDCO2 == null))
                                {
                                    dpaCIDCO2 = FindCIDUsage(mp, mpUnit.Id_, dpaRawData, cdComponent);
                                }

                                if ((dpaHSpanCO2 == null))
                                {
                                    dpaHSpanCO2 = FindSpanUsage(mp, mpUnit.Id_, dpaRawData, SpanComponentTypeCodeType.CO2);
                                }

                                dpaCID = dpaCIDCO2;
                                dpaHSpan = dpaHSpanCO2;
                                break;

                            default:
                                dpaCID = null;
                                dpaHSpan = null;
                                break;
                        }

                        // An unavailable array skips the component silently here; the lookup
                        // helpers have already raised the error.
                        if ((dpaCID != null && dpaHSpan != null))
                        {
                            int intCountHighSpan = 0;
                            int intCountLowSpan = 0;

                            // Both arrays are read at the same index, with the span array's length
                            // as the limit; an hour where the component id differs, or the scale
                            // is Unknown, counts toward neither total.
                            for (int intCount = 0; intCount <= dpaHSpan.Count - 1; intCount++)
                            {
                                if ((cdComponent.ComponentId ?? "") == (dpaCID.GetValue(intCount) ?? ""))
                                {
                                    switch (dpaHSpan.GetValue(intCount))
                                    {
                                        case MonPlanSpanScaleCodeType.AutoRangeHigh:
                                            intCountHighSpan = intCountHighSpan + 1;
                                            break;

                                        case MonPlanSpanScaleCodeType.AutoRangeLow:
                                            intCountLowSpan = intCountLowSpan + 1;
                                            break;
                                    }
                                }
                            }

                            // For example, 200 low-scale hours on a
                            // Sulfur_Dioxide_Pollutant_Ext_CEMS component start exempt; if any
                            // low-scale record returned for the span array's begin date has a span
                            // value above 30, the exemption ends and an AutoRangeLow entry is
                            // added, otherwise nothing is added. Other component types are never
                            // exempt.
                            if ((intCountLowSpan >= MCONST_OPHOURS_LINEARITY))
                            {
                                bool blnExempt = cdComponent.ComponentTypeCode == ComponentTypeCodeType.NxDilutionExtractiveDRTanalyzer || cdComponent.ComponentTypeCode == ComponentTypeCodeType.Sulfur_Dioxide_Pollutant_Ext_CEMS;
                                if (blnExempt)
                                {
                                    // Records or span values that are null are passed over; the
                                    // loop stops at the first value above 30.
                                    foreach (MonitoringSpanData msd in mpUnit.GetMonitoringSpanDPAForQuarterByComponentType_(dpaHSpan.BeginDate, cdComponent.ComponentTypeCode, MonPlanSpanScaleCodeType.AutoRangeLow))
                                    {
                                        if ((msd != null))
                                        {
                                            if ((msd.SpanValue != null))
                                            {
                                                if (msd.SpanValue.GetValueOrDefault() > 30)
                                                {
                                                    blnExempt = false;
                                                    break;
                                                }
                                            }
                                        }
                                    }
                                }
                                if (!blnExempt)
                                {
                                    // The entry uses the unit id and the component's own id, which
                                    // CheckForMissingLinearityChecks matches against the reported
                                    // tests.
                                    colReturn.Add(new RequiredLinearity(mpUnit.Id_, cdComponent.ComponentId, SpanScaleCodeType.AutoRangeLow));
                                }
                            }

                            // The high scale is handled the same way and independently, so one
                            // component can need both a low and a high test.
                            if (intCountHighSpan >= MCONST_OPHOURS_LINEARITY)
                            {
                                bool blnExempt = cdComponent.ComponentTypeCode == ComponentTypeCodeType.NxDilutionExtractiveDRTanalyzer || cdComponent.ComponentTypeCode == ComponentTypeCodeType.Sulfur_Dioxide_Pollutant_Ext_CEMS;
                                if (blnExempt)
                                {
                                    foreach (MonitoringSpanData msd in mpUnit.GetMonitoringSpanDPAForQuarterByComponentType_(dpaHSpan.BeginDate, cdComponent.ComponentTypeCode, MonPlanSpanScaleCodeType.AutoRangeHigh))
                                    {
                                        if ((msd != null))
                                        {
                                            if ((msd.SpanValue != null))
                                            {
                                                if (msd.SpanValue.GetValueOrDefault() > 30)
                                                {
                                                    blnExempt = false;
                                                    break;
                                                }
                                            }
                                        }
                                    }
                                }
                                if (!blnExempt)
                                {
                                    colReturn.Add(new RequiredLinearity(mpUnit.Id_, cdComponent.ComponentId, SpanScaleCodeType.AutoRangeHigh));
                                }
                            }
                        }
                    }
                }
            }

            return colReturn;
        }

        /// <summary>
        /// Returns the hourly array of reporting component ids for the component's type, picking
        /// the wet or dry parameter for NOxNH3ConverterEfficiency components by basis code. It
        /// returns null, after raising an error, for any other type, for a parameter not declared
        /// as string, or when the stored item is not a DPA&lt;string&gt;.
        /// </summary>
        private static DPA<string> FindCIDUsage(MonitoringPlan mp, string strUSPID, DPADictionary dpaRawData, ComponentData cdComponent)
        {
            BreezeHourlyParameterEnum intCID;
            switch (cdComponent.ComponentTypeCode)
            {
                case ComponentTypeCodeType.NxDilutionExtractiveDRTanalyzer:
                    intCID = BreezeHourlyParameterEnum.ComponentIDDilutionExtractiveDRT;
                    break;

                case ComponentTypeCodeType.NOxNH3ConverterEfficiency:
                    if ((cdComponent.BasisCode == BasisCodeType.Wet))
                    {
                        intCID = BreezeHourlyParameterEnum.ComponentIDConverterEfficiencyWet;
                    }
                    else
                    {
                        intCID = BreezeHourlyParameterEnum.ComponentIDConverterEfficiencyDry;
                    }

                    break;

                case ComponentTypeCodeType.Sulfur_Dioxide_Pollutant_Ext_CEMS:
                    intCID = BreezeHourlyParameterEnum.ComponentIDSO2DilEx;
                    break;

                case ComponentTypeCodeType.CO2Effluent:
                    intCID = BreezeHourlyParameterEnum.ComponentIDCO2;
                    break;

                default:
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BQAM-0034", string.Format("Invalid component type specified for span data retrieval of '{0}'.", cdComponent.ComponentTypeCode.ToString()));
                    return null;
            }

            string strKey = HourlyParameterFunctions.AssembleItemName(mp.OrisCode, strUSPID, intCID, null);
            if ((HourlyParameterFunctions.ExpectedDataTypeForBreezeHourlyParam(intCID) != typeof(string)))
            {
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BQAM-0035", string.Format("Invalid Breeze data type specified for CID data retrieveal of '{0}'.", cdComponent.ComponentTypeCode.ToString()));
                return null;
            }

            DPA<string> dpaCID = dpaRawData.get_ItemOrNothing(strKey) as DPA<string>;
            if (dpaCID != null)
            {
                return dpaCID;
            }
            else
            {
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BQAM-0036", string.Format("Unable to retrieve component data for '{0}', invalid type casting for parameter.", cdComponent.ComponentTypeCode.ToString()));
                return null;
            }
        }

        /// <summary>
        /// Returns the like-kind component id from the first usage period for the same unit and
        /// original component that covers the test's end time, or an empty string on null or empty
        /// input or when no period matches. A missing end time becomes DateTime.MinValue.
        /// </summary>
        private static string LKCIDReplacement(TestSummary tsd, List<ILKAnalyzerUsagePeriod> LKUsage)
        {
            string retCID = "";
            if (LKUsage == null || LKUsage.Count == 0 || tsd == null)
            {
                return retCID;
            }

            DateTime testDate = tsd.EndDateHourMinute_.GetValueOrDefault();
            foreach(var LKItem in LKUsage)
            {
                // Ids are compared with null treated as empty; the period start is inclusive and
                // its end exclusive, so a test ending exactly at LastDateHour is outside that
                // period.
                if ((LKItem.UnitStackID ?? "") == (tsd.UnitId ?? "") && (LKItem.OriginalCID ?? "") == (tsd.ComponentId ?? "") && testDate >= LKItem.FirstDateHour && testDate < LKItem.LastDateHour)
                {
                    retCID = LKItem.LikeKindCID;
                    break;
                }
            }

            return retCID;
        }

        /// <summary>
        /// Turns an hourly concentration array into a per-hour span scale array with the same
        /// begin, length and interval. Hours whose monitor code is down or that have no value stay
        /// Unknown. Other hours become AutoRangeLow when the value is below the low record's scale
        /// transition point or at most its span value, otherwise AutoRangeHigh when a high record
        /// covers the hour and has no DefaultHighRange. With a low span of 50 and a transition
        /// point of 45, a value of 48 is low through the span test.
        /// </summary>
        private static DPA<MonPlanSpanScaleCodeType> FindSpanUsage(MonitoringPlan mp, string strUSPID, DPADictionary dpaRawData, SpanComponentTypeCodeType intCompType, bool blnWetBasis = false)
        {
            BreezeHourlyParameterEnum intSpan;
            // Only the four span component types map to a concentration parameter, with wet or dry
            // chosen for NOxConsv by blnWetBasis; any other type returns null after an error.
            switch (intCompType)
            {
                case SpanComponentTypeCodeType.NOx:
                    intSpan = BreezeHourlyParameterEnum.NOxPpmCemsDilEx00200;
                    break;

                case SpanComponentTypeCodeType.NOxConsv:
                    if ((blnWetBasis))
                    {
                        intSpan = BreezeHourlyParameterEnum.NOxPpmConsvcConverterEff00200Wet;
                    }
                    else
                    {
                        intSpan = BreezeHourlyParameterEnum.NOxPpmConsvcConverterEff00200Dry;
                    }

                    break;

                case SpanComponentTypeCodeType.SO2:
                    intSpan = BreezeHourlyParameterEnum.SO2PpmDealEx00200;
                    break;

                case SpanComponentTypeCodeType.CO2:
                    intSpan = BreezeHourlyParameterEnum.CO2ConcentrationPercentSpan00200;
                    break;

                default:
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BQAM-0037", string.Format("Invalid span component type specified for span data retrieveal of '{0}'.", intCompType.ToString()));
                    return null;
            }

            string strKey = HourlyParameterFunctions.AssembleItemName(mp.OrisCode, strUSPID, intSpan, null);
            // The parameter must be declared as TermiteDecimalMC, since the loop reads each hour's
            // value together with its monitor code.
            if ((HourlyParameterFunctions.ExpectedDataTypeForBreezeHourlyParam(intSpan) != typeof(TermiteDecimalMC)))
            {
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BQAM-0038", string.Format("Invalid Breeze data type specified for span data retrieveal of '{0}'.", intCompType.ToString()));
                return null;
            }

            DPANumeric<TermiteDecimalMC> dpaSpan = dpaRawData.get_ItemOrNothing(strKey) as DPANumeric<TermiteDecimalMC>;
            if ((dpaSpan == null))
            {
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BQAM-0039", string.Format("Unable to retrieve span data for '{0}', invalid type casting for parameter.", intCompType.ToString()));
                return null;
            }

            // The new array copies the begin date, count and interval of the concentration array,
            // and the loop treats index i in both as the same hour.
            DPA<MonPlanSpanScaleCodeType> mpSpan = new DPA<MonPlanSpanScaleCodeType>("Span Usage", dpaSpan.BeginDate, dpaSpan.Count, dpaSpan.Interval, intCompType.ToString());
            // Filled with Unknown first, so any hour the loop skips or cannot classify stays
            // Unknown and counts toward neither scale in FindRequiredLinearityChecks.
            mpSpan.SetAllValues(MonPlanSpanScaleCodeType.Unknown, true);

            // The low and high records are found once for the first hour and looked up again only
            // when the held record no longer covers the current hour, so a record lasting many
            // hours is found once; a null record is looked up again every hour.
            MonitoringSpanData msdLow = FindSpanData(mp, strUSPID, intCompType, MonPlanSpanScaleCodeType.AutoRangeLow, mpSpan.BeginDate);
            MonitoringSpanData msdHigh = FindSpanData(mp, strUSPID, intCompType, MonPlanSpanScaleCodeType.AutoRangeHigh, mpSpan.BeginDate);

            for (int intCount = 0; intCount <= mpSpan.Count - 1; intCount++)
            {
                DateTime dtmLoop = mpSpan.TimestampForIndex(intCount);
                TermiteDecimalMC decVal = dpaSpan.GetVMC_DecimalMC(intCount);

                if ((msdLow == null || (dtmLoop < msdLow.BeginDateHour_ || dtmLoop >= msdLow.EndDateHour_)))
                {
                    msdLow = FindSpanData(mp, strUSPID, intCompType, MonPlanSpanScaleCodeType.AutoRangeLow, dtmLoop);
                }

                if ((msdHigh == null || (dtmLoop < msdHigh.BeginDateHour_ || dtmLoop >= msdHigh.EndDateHour_)))
                {
                    msdHigh = FindSpanData(mp, strUSPID, intCompType, MonPlanSpanScaleCodeType.AutoRangeHigh, dtmLoop);
                }

                // Skips hours whose monitor code counts as down or that carry no value.
                if (!(!MCFunctions.IsMonitorCodeDown(decVal.MC) && decVal.HasValue))
                {
                    continue;
                }

                // Each half of the low test applies only when its field is present, so a low
                // record with neither a transition point nor a span value never classifies an hour
                // as low.
                if ((msdLow != null && (msdLow.ScaleTransitionPoint != null && decVal.ValueOrZero < msdLow.ScaleTransitionPoint.GetValueOrDefault())) || (msdLow != null && (msdLow.SpanValue != null && decVal.ValueOrZero <= msdLow.SpanValue.GetValueOrDefault())))
                {
                    mpSpan.SetValue(intCount, MonPlanSpanScaleCodeType.AutoRangeLow);
                }
                else if ((msdHigh != null) && (msdHigh.DefaultHighRange == null))
                {
                    // An hour that is not low stays Unknown when no high record covers it or that
                    // record has DefaultHighRange set.
                    mpSpan.SetValue(intCount, MonPlanSpanScaleCodeType.AutoRangeHigh);
                }
            }

            return mpSpan;
        }

        /// <summary>
        /// Returns the first span record for the unit, span component type and scale whose period
        /// contains dtmDate, or null when none does. Both ends are inclusive here, unlike the
        /// half-open test FindSpanUsage uses to decide when to look again.
        /// </summary>
        public static MonitoringSpanData FindSpanData(MonitoringPlan mp, string strUSPID, SpanComponentTypeCodeType intCompType, MonPlanSpanScaleCodeType intSpanScale, DateTime dtmDate)
        {
            MonitoringSpanData retItem;

            foreach (IUnitStackPipe usdItem in mp.UnitsStacksPipes_())
            {
                if ((usdItem.Id_ ?? "") == (strUSPID ?? ""))
                {
                    foreach (MonitoringSpanData msdItem in usdItem.MonitoringSpanData)
                    {
                        if (msdItem.ComponentTypeCode == intCompType && msdItem.SpanScaleCode == intSpanScale)
                        {
                            // Record order decides which of several overlapping records is
                            // returned.
                            if (msdItem.BeginDateHour_ <= dtmDate && msdItem.EndDateHour_ >= dtmDate)
                            {
                                retItem = msdItem;
                                return retItem;
                            }
                        }
                    }
                }
            }

            return null;

        }
        #endregion
    }
}
