/*
 * Validates fuel flow-to-load baseline test summaries against a monitoring plan and against the
 * accuracy/transmitter and PEI tests they cite. Each problem is reported through MessageRaising
 * and, when a list is supplied, also added to it as an FFTLConflicts entry. The list-taking
 * CheckFFTLBaseline keeps only baselines on gas or oil flow systems and links each one to the
 * tests named in its first baseline record. It then runs CheckBaselineOneTest on every kept
 * baseline and scans for repeated test numbers. The single-test overload wraps its argument in a
 * list and delegates. All checks feed one flag, which is true only if none of them cleared it.
 */
using System;
using System.Collections.Generic;
using Lantarel.Common.General;
using Lantarel.Breeze.JsonQA;
using Lantarel.Breeze.JsonMonPlan;

namespace Lantarel.Breeze.QACertMain
{
    /// <summary>
    /// This is a part of the pre-import checking for fuel flow-to-load baseline setups.
    /// </summary>
    public static class DataCheck_FFTLBaseline
    {
        /// <summary>
        /// Check the fuel flow-to-load baseline data.
        /// </summary>
        /// <returns>A value of true if the data is OK, and also false if there have been warnings.</returns>
        public static bool CheckFFTLBaseline(MonitoringPlan mpMonPlan, List<TestSummary> tsdFFTLBases, List<TestSummary> tsdAccuracyTests, List<TestSummary> tsdPEITests, List<DataCheck_FFTLCommon.FFTLConflicts> errors = null)
        {
            // The flag starts true and is only ever cleared. Every failing check sets it false and
            // nothing sets it back, so the result is the conjunction of all the checks below.
            bool pblnReturnCode = true;
            string pstrMessage = "";

            // Maps each accepted baseline to the tests it depends on, under the keys
            // "AccuracyTest" and "PEITest". CheckBaselineOneTest reads the same two keys, so the
            // strings must stay in step. Keys use TestSummary equality, so listing the same test
            // twice is caught at the ContainsKey test below.
            var dicAddToTestOneAtaTimeWithTests = new Dictionary<TestSummary, Dictionary<string, TestSummary>>();

            if (errors != null)
            {
                // The caller's list is emptied first, so after the call it holds only this run's
                // conflicts. This also holds when the plan is absent and the method returns at
                // once.
                errors.Clear();
            }

            if (mpMonPlan == null)
            {
                // This is the only path that returns before any test is examined. It raises a
                // critical message but adds nothing to the conflict list.
                MessageRaising.RaiseMessage(SeverityLevel.Critical, "BQAM-0338", "Cannot check FFTL baseline without supplying a Monitoring Plan.");
                return false;
            }

            if (tsdFFTLBases != null)
            {
                // A null baseline list collects nothing. The later loops then run over an empty
                // dictionary and the method returns true. Items in the list are read without a
                // null check.
                foreach (TestSummary tsdTest in tsdFFTLBases)
                {
                    // Other test types are not treated as errors here. They reach the debug
                    // message below and leave the result unchanged.
                    if (tsdTest.TestTypeCode == TestTypeCodeType.FFTLBaseline)
                    {
                        // FindSystem is given the unit id and the system id. A null result is
                        // taken to mean the system is not in the plan.
                        IMonitoringSystem mssMonSys = DataCheck_FFTLCommon.FindSystem(mpMonPlan, tsdTest.UnitId, tsdTest.MonitoringSystemId);
                        if (mssMonSys != null)
                        {
                            // Only gas or oil flow systems get an entry. Any other system type is
                            // a warning, and the test is excluded from every later check,
                            // including the duplicate-number scan.
                            if (mssMonSys.IsGasFlowSystem_ || mssMonSys.IsOilFlowSystem_)
                            {
                                // A repeated equal TestSummary is reported as critical but does
                                // not clear the result. The first entry is kept along with its
                                // empty dependency map.
                                if (!dicAddToTestOneAtaTimeWithTests.ContainsKey(tsdTest))
                                {
                                    dicAddToTestOneAtaTimeWithTests.Add(tsdTest, new Dictionary<string, TestSummary>());
                                }
                                else
                                {
                                    MessageRaising.RaiseMessage(SeverityLevel.Critical, "BQAM-0339", string.Format("Unable to add test '{0}' for system '{1}' to test collection because of duplication of entries.", tsdTest.TestNumber, tsdTest.MonitoringSystemId));
                                }
                            }
                            else
                            {
                                pstrMessage = string.Format("Test '{0}' for system '{1}' is of type '{2}' and should not have a Fuel Flow-to-Load baseline.", tsdTest.TestNumber, tsdTest.MonitoringSystemId, mssMonSys.SystemTypeCode.ToString());
                                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0340", pstrMessage);
                                if (errors != null)
                                {
                                    errors.Add(new DataCheck_FFTLCommon.FFTLConflicts(DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdTest.UnitId, tsdTest.MonitoringSystemId, DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, pstrMessage));
                                }
                                pblnReturnCode = false;
                            }
                        }
                        else
                        {
                            // A system absent from the plan is recorded as a Serious conflict. As
                            // in the wrong-type case, the test takes no further part in checking.
                            pstrMessage = string.Format("Cannot find system '{0}' for Unit/Pipe '{1}' in Monitoring Plan.", tsdTest.MonitoringSystemId, tsdTest.UnitId);
                            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0341", pstrMessage);
                            if (errors != null)
                            {
                                errors.Add(new DataCheck_FFTLCommon.FFTLConflicts(DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictSeverityEnum.Serious, tsdTest.UnitId, tsdTest.MonitoringSystemId, DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, pstrMessage));
                            }
                            pblnReturnCode = false;
                        }
                    }
                    else
                    {
                        MessageRaising.RaiseMessage(SeverityLevel.Debug, "BQAM-0342", string.Format("Ignoring test type '{0}' of test '{1}' for Fuel Flow-to-Load baseline checking.", tsdTest.TestTypeCode.ToString(), tsdTest.TestNumber));
                    }
                }
            }


           

            // Iterates over a copied array of the keys. Only the inner maps change inside the
            // loop, so the outer dictionary keeps the same set of keys throughout.
            TestSummary[] arrTempDestroy = new TestSummary[dicAddToTestOneAtaTimeWithTests.Keys.Count];
            dicAddToTestOneAtaTimeWithTests.Keys.CopyTo(arrTempDestroy, 0);
            foreach (TestSummary tsdKey in arrTempDestroy)
            {
                FuelFlowToLoadBaseline ffbData = null;
                // Only the first baseline record is used to link tests, so a baseline with no
                // records links nothing. CheckBaselineOneTest then reports both its record count
                // and its unreadable data for that baseline.
                if (tsdKey.FuelFlowToLoadBaselineData.Count > 0)
                {
                    ffbData = tsdKey.FuelFlowToLoadBaselineData[0];
                }
                if (ffbData != null)
                {
                    // Both dependency lists are walked with no null check on the list itself.
                    // Callers must therefore pass lists, possibly empty, whenever an accepted
                    // baseline has a record. Null entries inside the lists are skipped.
                    foreach (TestSummary tsdAccuracy in tsdAccuracyTests)
                    {
                        if (tsdAccuracy != null)
                        {
                            // Null and empty test numbers are folded to the empty string before
                            // comparing. A baseline with a blank accuracy number therefore links
                            // to any accuracy test that also has no number. The comparison is
                            // ordinal and case-sensitive, so "A1" and "a1" do not match.
                            if ((ffbData.AccuracyTestNumber ?? "") == (tsdAccuracy.TestNumber ?? ""))
                            {
                                // The first matching test in list order wins. Later tests with the
                                // same number are ignored rather than reported.
                                if (!dicAddToTestOneAtaTimeWithTests[tsdKey].ContainsKey("AccuracyTest"))
                                {
                                    dicAddToTestOneAtaTimeWithTests[tsdKey].Add("AccuracyTest", tsdAccuracy);
                                }
                            }
                        }
                    }

                    // PEI tests are linked the same way, by the record's PEI test number, whether
                    // or not the system turns out to need one. CheckBaselineOneTest decides
                    // whether the link is used.
                    foreach (TestSummary tsdPreq in tsdPEITests)
                    {
                        if (tsdPreq != null)
                        {
                            if ((ffbData.PeiTestNumber ?? "") == (tsdPreq.TestNumber ?? ""))
                            {
                                if (!dicAddToTestOneAtaTimeWithTests[tsdKey].ContainsKey("PEITest"))
                                {
                                    dicAddToTestOneAtaTimeWithTests[tsdKey].Add("PEITest", tsdPreq);
                                }
                            }
                        }
                    }
                }
            }

            foreach (TestSummary tsdBaseline in dicAddToTestOneAtaTimeWithTests.Keys)
            {
                // The non-short-circuit & makes CheckBaselineOneTest run for every baseline, so
                // each one's conflicts are recorded even after an earlier baseline failed. With &&
                // the remaining calls would be skipped once the flag is false.
                pblnReturnCode = pblnReturnCode & CheckBaselineOneTest(mpMonPlan, tsdBaseline, dicAddToTestOneAtaTimeWithTests[tsdBaseline], errors);
            }

            ///
            /// Now for running them together we just check id's one after another
            ///
            string tstrTestIDs = "|@|";
            // Each test number is appended to a running string, followed by the "|@|" separator. A
            // number is a repeat if the string already holds it framed by separators on both
            // sides. With numbers B1, B2, B1, the string grows from "|@|" to "|@|B1|@|" to
            // "|@|B1|@|B2|@|", and the third search for "|@|B1|@|" succeeds. The framing stops
            // "B1" from matching inside "XB1". Which occurrence gets reported follows the
            // dictionary's enumeration order.
            foreach (TestSummary tsdBaseline in dicAddToTestOneAtaTimeWithTests.Keys)
            {
                string tstrID = tsdBaseline.TestNumber + "|@|";
                if (tstrTestIDs.Contains("|@|" + tstrID))
                {
                    pstrMessage = string.Format("Duplicate Fuel Flow-to-Load Baseline ID '{0}' found for system '{1}'.", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemId);
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BQAM-0343", pstrMessage);
                    if (errors != null)
                    {
                        errors.Add(new DataCheck_FFTLCommon.FFTLConflicts(DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictSeverityEnum.Serious, tsdBaseline.UnitId, tsdBaseline.MonitoringSystemId, DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, pstrMessage));
                    }
                    pblnReturnCode = false;
                }
                tstrTestIDs = tstrTestIDs + tstrID;
            }

            // The method returns true for a null or empty baseline list, or when every accepted
            // baseline passed all of its checks.
            return pblnReturnCode;
        }


        /// <summary>
        /// Check the Fuel Flow-to-Load baseline data.
        /// </summary>
        public static bool CheckFFTLBaseline(MonitoringPlan mpMonPlan, TestSummary tsdFFTLBase, List<TestSummary> tsdAccuracyTests, List<TestSummary> tsdPEITests, List<DataCheck_FFTLCommon.FFTLConflicts> errors = null)
        {
            // The test must not be null, because the list overload reads its TestTypeCode
            // directly. With a single test, the duplicate-number scan can never fire.
            var tlstFFTLBases = new List<TestSummary>
            {
                tsdFFTLBase
            };
            return CheckFFTLBaseline(mpMonPlan, tlstFFTLBases, tsdAccuracyTests, tsdPEITests, errors);
        }


        /// <summary>
        /// Check one fuel flow-to-load baseline.
        /// </summary>
        private static bool CheckBaselineOneTest(MonitoringPlan mp, TestSummary tsdBaseline, Dictionary<string, TestSummary> dicComponentQA, List<DataCheck_FFTLCommon.FFTLConflicts> errors)
        {
            bool pblnReturnCode = true;
            string pstrMessage;

            // The unit object is kept here because the PEI step below resolves each component
            // definition through it with FindComponent_.
            IUnitStackPipe uspUSP = mp.FindUnitStackPipe_(tsdBaseline.UnitId);
            IMonitoringSystem mssMonSys = null;
            if (uspUSP != null)
            {
                mssMonSys = uspUSP.FindMonSystem_(tsdBaseline.MonitoringSystemId);
            }
            // If either the unit or the system is not found, the check stops at once and returns
            // false. No conflict is added, since every later step needs the system's component
            // list.
            if ((uspUSP == null) || (mssMonSys == null))
            {
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BQAM-0344", string.Format("Unable to find system '{0}' is monitoring plan.", tsdBaseline.MonitoringSystemId));
                return false;
            }

            // Exactly one baseline record is expected. With two or more, the count is reported
            // here and the first record is still checked. With zero, it is reported here and again
            // at BQAM-0346 below, so an empty list yields two Serious conflicts.
            if (tsdBaseline.FuelFlowToLoadBaselineData.Count != 1)
            {
                pstrMessage = string.Format("Fuel Flow-to-Load Summary tests require one Fuel-to-Load Baseline, test '{0}' has {1} checks.", tsdBaseline.TestNumber, tsdBaseline.FuelFlowToLoadBaselineData.Count);
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BQAM-0345", pstrMessage);
                if (errors != null)
                {
                    errors.Add(new DataCheck_FFTLCommon.FFTLConflicts(DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictSeverityEnum.Serious, tsdBaseline.UnitId, tsdBaseline.MonitoringSystemId, DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, pstrMessage));
                }
                pblnReturnCode = false;
            }

            // ffbData stays null when the record list is empty or its first entry is null. In that
            // case all the record-field checks at the end of the method are skipped.
            FuelFlowToLoadBaseline ffbData = null;
            if (tsdBaseline.FuelFlowToLoadBaselineData.Count > 0)
            {
                ffbData = tsdBaseline.FuelFlowToLoadBaselineData[0];
            }
            if (ffbData == null)
            {
                pstrMessage = string.Format("Fuel Flow-to-Load baseline data is unreadable for test '{0}' system '{1}'.", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemId);
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BQAM-0346", pstrMessage);
                if (errors != null)
                {
                    errors.Add(new DataCheck_FFTLCommon.FFTLConflicts(DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictSeverityEnum.Serious, tsdBaseline.UnitId, tsdBaseline.MonitoringSystemId, DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, pstrMessage));
                }
                pblnReturnCode = false;
            }



            // tdtLatestFound collects the latest moment any supporting QA test finished. It starts
            // as the accuracy test's end, may move later to a reinstallation time, and then to the
            // PEI test's end. It stays null when no usable date is found, and the begin-time check
            // is then skipped.
            TestSummary tsdAccuracy = null;
            TestSummary tsdPQ = null;
            System.DateTime? tdtLatestFound = null;

            ///
            /// Find the last QA of anything used for this period.
            /// 
            if ((dicComponentQA == null) || (!dicComponentQA.ContainsKey("AccuracyTest")))
            {
                // A missing accuracy link only raises a message. It adds no conflict, does not
                // clear the result flag, and leaves tdtLatestFound null.
                MessageRaising.RaiseMessage(SeverityLevel.Critical, "BQAM-0347", string.Format("Accuracy/Transmitter test not found for test '{0}' system '{1}'.", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemId));
            }
            else
            {
                tsdAccuracy = dicComponentQA["AccuracyTest"];
                // The linked test must be an accuracy test or a transmitter calibration test. Any
                // other type, or a null entry, is treated as unreadable and contributes no date.
                if ((tsdAccuracy == null) || (
                        (tsdAccuracy.TestTypeCode != TestTypeCodeType.FFTLAccuracy)
                        & (tsdAccuracy.TestTypeCode != TestTypeCodeType.FFTLTransmitterCalibration)
                    )
                   )
                {
                    MessageRaising.RaiseMessage(SeverityLevel.Critical, "BQAM-0348", string.Format("Accuracy/Transmitter test data is unreadable for test '{0}' system '{1}'.", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemId));
                }
                else
                {
                    if (tsdAccuracy.FuelFlowmeterAccuracyData.Count != 1)
                    {
                        // A wrong number of results is only reported. The flowmeter branch below
                        // still reads entry [0] when there is at least one result.
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BQAM-0349", (string.Format("Accuracy/Transmitter Summary tests require one test result, test '{0}' has '{1}' results.", tsdAccuracy.TestNumber, tsdAccuracy.FuelFlowmeterAccuracyData.Count)));
                    }


                    // The accuracy test's component must appear among the system's components. The
                    // match ignores the components' date ranges, and null and empty ids count as
                    // equal.
                    bool IsAccuracyComponentVerified;
                    IsAccuracyComponentVerified = false;
                    ///
                    /// Check to see if Accuracy test's component is in both the FFTL and the Monitoring Plan
                    /// 
                    foreach (MonitoringSystemComponentData mscdTemp in mssMonSys.MonitoringSystemComponentData)
                    {
                        if (((mscdTemp.ComponentId ?? "") == (tsdAccuracy.ComponentId ?? "")))
                        {
                            IsAccuracyComponentVerified = true;
                        }
                    }

                    if (!IsAccuracyComponentVerified)
                    {
                        pstrMessage = string.Format("The Component ID '{0}' for Accuracy/Transmitter Test '{1}' is not part of monitoring system '{2}' for test '{3}'.", tsdAccuracy.ComponentId, tsdAccuracy.TestNumber, tsdBaseline.MonitoringSystemId, tsdBaseline.TestNumber);
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BQAM-0350", pstrMessage);
                        if (errors != null) 
                        {
                            // This is recorded as a Warning conflict, and no date is taken from
                            // the test. The begin-time check then depends only on the PEI test, if
                            // one is required.
                            errors.Add(new DataCheck_FFTLCommon.FFTLConflicts(DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.UnitId, tsdBaseline.MonitoringSystemId, DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, pstrMessage));
                         }
                        pblnReturnCode = false;
                    }
                    else
                    {
                        ///
                        /// Copy check values if ok
                        /// 

                        tdtLatestFound = tsdAccuracy.EndDateHourMinute_;

                        ///
                        /// If this is a flowmeter accuracy test then there may be a reinstallation date
                        /// which we need to use as the quarantine end of that system.  
                        ///
                        if (tsdAccuracy.TestTypeCode == TestTypeCodeType.FFTLAccuracy)
                        {
                            // Only flowmeter accuracy tests are searched for a reinstallation
                            // date. Transmitter calibration tests keep their end time as the
                            // latest date.
                            FuelFlowmeterAccuracy ffaData = null;
                            if (tsdAccuracy.FuelFlowmeterAccuracyData.Count > 0)
                            {
                                ffaData = tsdAccuracy.FuelFlowmeterAccuracyData[0];
                            }

                            if (ffaData == null)
                            {
                                MessageRaising.RaiseMessage(SeverityLevel.Error, "BQAM-0351", "Accuracy Summary test data is unreadable for test '{0}' component '{1}'.", new string[] { tsdAccuracy.TestNumber, tsdAccuracy.ComponentId });
                            }
                            else
                            {
                                if (ffaData.ReinstallationDate.HasValue)
                                {
                                    DateTime dteTemporaryVar;
                                    dteTemporaryVar = ffaData.ReinstallationDate.Value;
                                    int? reinstallationHour = ffaData.ReinstallationHour;
                                    // The reinstallation moment is the date plus its hour, with a
                                    // null hour taken as 0. Example: a test ending at hour 14 of
                                    // day D, with reinstallation on day D+1 at hour 3, moves the
                                    // latest date to day D+1 hour 3. A reinstallation on day D
                                    // with no hour is midnight, earlier than hour 14, and changes
                                    // nothing.
                                    DateTime tdtTest1 = dteTemporaryVar.AddHours((double)(reinstallationHour.GetValueOrDefault()));
                                    // The reinstallation time is used only when the test's own end
                                    // time is known. If the end time is null, the reinstallation
                                    // date is ignored and the latest date stays null.
                                    if ((tdtLatestFound.HasValue) && (tdtTest1 > tdtLatestFound.Value))
                                    {
                                        tdtLatestFound = tdtTest1;
                                    }
                                }
                            }
                        }
                    }
                }
            }

            ///
            /// We need to find the latest PEI tests now, if required.
            /// 
            bool IsPEITestinComponentList = false;
            // A PEI test is required when any system component active at the baseline's begin hour
            // has one of the three acquisition methods listed below. The range check includes both
            // ends. A null begin hour is compared as default(DateTime).
            foreach (MonitoringSystemComponentData mscdTemp in mssMonSys.MonitoringSystemComponentData)
            {
                System.DateTime dteTemporaryDate = tsdBaseline.BeginDateHour_ ?? new System.DateTime();
                if ((dteTemporaryDate <= mscdTemp.EndDateHour_) && (dteTemporaryDate >= mscdTemp.BeginDateHour_))
                {
                    // The component must be found in the unit. A component listed on the system
                    // but missing from the unit is reported as a conflict.
                    ComponentData cdTest = uspUSP.FindComponent_(mscdTemp.ComponentId);
                    // A component that is active on the system but not defined on the unit is
                    // recorded as a Serious conflict without a raised message. Such a component
                    // cannot make a PEI test required.
                    if (cdTest == null)
                    {
                        pstrMessage = string.Format("Component '{0}' of system '{1}' for test '{2}' is not defined for Unit/Pipe '{3}'.", mscdTemp.ComponentId, tsdBaseline.MonitoringSystemId, tsdBaseline.TestNumber, tsdBaseline.UnitId);
                        if (errors != null)
                        {
                            errors.Add(new DataCheck_FFTLCommon.FFTLConflicts(DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictSeverityEnum.Serious, tsdBaseline.UnitId, tsdBaseline.MonitoringSystemId, DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, pstrMessage));
                        }
                        pblnReturnCode = false;
                    }
                    else if ((cdTest.SampleAcquisitionMethodCode == AcquisitionMethodCodeType.MSPROPOSED)
                        || (cdTest.SampleAcquisitionMethodCode == AcquisitionMethodCodeType.MSPSTACK)
                        || (cdTest.SampleAcquisitionMethodCode == AcquisitionMethodCodeType.MSPPIPE)
                       )
                    {
                        IsPEITestinComponentList = true;
                    }
                }
            }

            if (IsPEITestinComponentList)
            {
                // As with the accuracy link, a required PEI link that is missing, or lacks an end
                // time, only raises a message. It leaves the result flag and the latest date
                // untouched.
                if ((dicComponentQA == null) || (!dicComponentQA.ContainsKey("PEITest")))
                {
                    MessageRaising.RaiseMessage(SeverityLevel.Critical, "BQAM-0352", string.Format("Required PEI test not found for test '{0}' system '{1}'.", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemId));
                }
                else
                {
                    tsdPQ = dicComponentQA["PEITest"];
                    if ((tsdPQ == null) || (tsdPQ.EndDateHourMinute_ == null))
                    {
                        MessageRaising.RaiseMessage(SeverityLevel.Critical, "BQAM-0353", string.Format("Required PEI test is unreadable for test '{0}' system '{1}'.", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemId));
                    }
                    else
                    {

                        bool IsPEIComponentVerified = false;
                        // Membership uses the same rule as for the accuracy component: the id must
                        // match, null equals empty, and date ranges are ignored.
                        foreach (MonitoringSystemComponentData mscdTemp in mssMonSys.MonitoringSystemComponentData)
                        {
                            if (((mscdTemp.ComponentId ?? "") == (tsdPQ.ComponentId ?? "")))
                            {
                                IsPEIComponentVerified = true;
                            }
                        }

                        // A PEI test on a component outside the system is recorded as a Warning
                        // conflict and contributes no date.
                        if (!IsPEIComponentVerified)
                        {
                            pstrMessage = string.Format("The Component ID '{0}' for the PEI Test '{1}' is not part of monitoring system '{2}' for test '{3}'.", tsdPQ.ComponentId, tsdPQ.TestNumber, tsdBaseline.MonitoringSystemId, tsdBaseline.TestNumber);
                            MessageRaising.RaiseMessage(SeverityLevel.Error, "BQAM-0354", pstrMessage);
                            if (errors != null)
                            {
                                errors.Add(new DataCheck_FFTLCommon.FFTLConflicts(DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.UnitId, tsdBaseline.MonitoringSystemId, DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, pstrMessage));
                            }
                            pblnReturnCode = false;
                        }
                        else
                        {
                            // The PEI end time replaces the latest date when none was found yet or
                            // when the PEI end is later. Example: an accuracy end at hour 8 and a
                            // PEI end at hour 11 on the same day give hour 11. With the two
                            // reversed, hour 8 remains.
                            if ((tdtLatestFound == null) || (tdtLatestFound < tsdPQ.EndDateHourMinute_))
                            {
                                tdtLatestFound = tsdPQ.EndDateHourMinute_.GetValueOrDefault();
                            }
                        }
                    }
                }
            }

            /// Now to check the baseline knowing the last QA

            if ((tsdBaseline != null) && (tdtLatestFound != null))
            {
                ///
                ///  This is separated in order to not show a warning with both first and last when just one is fine.
                ///
                if (tsdBaseline.BeginDateHour_ != null)
                {
                    // The baseline must begin strictly after the latest supporting QA time, so a
                    // begin equal to it is also flagged. With the latest QA at hour 11, a begin at
                    // hour 11 fails and a begin at hour 12 passes. A null begin hour skips this
                    // check.
                    if (tsdBaseline.BeginDateHour_.GetValueOrDefault() <= tdtLatestFound.GetValueOrDefault())
                    {
                        pstrMessage = string.Format("The baseline start time for test '{0}' system '{1}' of {2} is not consistent with the latest component QA testing of {3}.", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemId, tsdBaseline.BeginDateHour_.GetValueOrDefault().ToString(), tdtLatestFound.GetValueOrDefault().ToString());
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0355", pstrMessage);
                        if (errors != null)
                        {
                            errors.Add(new DataCheck_FFTLCommon.FFTLConflicts(DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictSeverityEnum.Serious, tsdBaseline.UnitId, tsdBaseline.MonitoringSystemId, DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, pstrMessage));
                        }
                        pblnReturnCode = false;
                    }
                }
            }

            // Each check from here on stands alone and none returns early, so one baseline can
            // collect several conflicts in a single pass. This check requires a test number, which
            // is also the value the duplicate scan in CheckFFTLBaseline compares.
            if (string.IsNullOrEmpty(tsdBaseline.TestNumber))
            {
                pstrMessage = string.Format("Test number cannot be blank for system '{0}'.", tsdBaseline.MonitoringSystemId);
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0356", pstrMessage);
                if (errors != null)
                {
                    errors.Add(new DataCheck_FFTLCommon.FFTLConflicts(DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.UnitId, tsdBaseline.MonitoringSystemId, DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, pstrMessage));
                }
                pblnReturnCode = false;
            }

            // The following summary fields must be empty on a baseline: component id, span scale,
            // reason, description, result, begin and end minutes, grace period, year and quarter.
            // Coded fields count as blank at their Undefined or Unknown value; nullable fields
            // count as blank at null.
            if (!string.IsNullOrEmpty(tsdBaseline.ComponentId))
            {
                pstrMessage = string.Format("Component ID must be blank for test '{0}' system '{1}'.", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemId);
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0357", pstrMessage);
                if (errors != null)
                {
                    errors.Add(new DataCheck_FFTLCommon.FFTLConflicts(DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.UnitId, tsdBaseline.MonitoringSystemId, DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, pstrMessage));
                }
                pblnReturnCode = false;
            }

            if (tsdBaseline.SpanScaleCode != SpanScaleCodeType.Undefined)
            {
                pstrMessage = string.Format("Span Scale Code must be blank for test '{0}' system '{1}'.", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemId);
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0358", pstrMessage);
                if (errors != null)
                {
                    errors.Add(new DataCheck_FFTLCommon.FFTLConflicts(DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.UnitId, tsdBaseline.MonitoringSystemId, DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, pstrMessage));
                }
                pblnReturnCode = false;
            }

            if (tsdBaseline.TestReasonCode != TestReasonCodeType.Undefined)
            {
                pstrMessage = string.Format("Test Reason Code must be blank for test '{0}' system '{1}'.", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemId);
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0359", pstrMessage);
                if (errors != null)
                {
                    errors.Add(new DataCheck_FFTLCommon.FFTLConflicts(DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.UnitId, tsdBaseline.MonitoringSystemId, DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, pstrMessage));
                }
                pblnReturnCode = false;
            }

            if (!string.IsNullOrEmpty(tsdBaseline.TestDescription))
            {
                pstrMessage = string.Format("Test description must be blank for test '{0}' system '{1}'.", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemId);
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0360", pstrMessage);
                if (errors != null)
                {
                    errors.Add(new DataCheck_FFTLCommon.FFTLConflicts(DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.UnitId, tsdBaseline.MonitoringSystemId, DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, pstrMessage));
                }
                pblnReturnCode = false;
            }

            if (tsdBaseline.TestResultCode != TestSummaryTestResultCodeType.Undefined)
            {
                pstrMessage = string.Format("Test Result Code must be blank for test '{0}' system '{1}'.", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemId);
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0361", pstrMessage);
                if (errors != null)
                {
                    errors.Add(new DataCheck_FFTLCommon.FFTLConflicts(DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.UnitId, tsdBaseline.MonitoringSystemId, DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, pstrMessage));
                }
                pblnReturnCode = false;
            }

            if ((tsdBaseline.BeginMinute != null) || (tsdBaseline.EndMinute != null))
            {
                pstrMessage = string.Format("Begin/End minutes must be blank for test '{0}' system '{1}'.", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemId);
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0362", pstrMessage);
                if (errors != null)
                {
                    errors.Add(new DataCheck_FFTLCommon.FFTLConflicts(DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.UnitId, tsdBaseline.MonitoringSystemId, DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, pstrMessage));
                }
                pblnReturnCode = false;
            }
               
            if (tsdBaseline.GracePeriodIndicator != TristateIndicator.Unknown)
            {

                pstrMessage = string.Format("Grace Period Indicator must be blank for test '{0}' system '{1}'.", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemId);
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0363", pstrMessage);
                if (errors != null)
                {
                    errors.Add(new DataCheck_FFTLCommon.FFTLConflicts(DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.UnitId, tsdBaseline.MonitoringSystemId, DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, pstrMessage));
                }
                pblnReturnCode = false;
            }

            if (tsdBaseline.Year != null)
            {
                pstrMessage = string.Format("Year must be blank for test '{0}' system '{1}'.", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemId);
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0364", pstrMessage);
                if (errors != null)
                {
                    errors.Add(new DataCheck_FFTLCommon.FFTLConflicts(DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.UnitId, tsdBaseline.MonitoringSystemId, DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, pstrMessage));
                }
                pblnReturnCode = false;
            }

            if (tsdBaseline.Quarter != null)
            {
                pstrMessage = string.Format("Quarter must be blank for test '{0}' system '{1}'.", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemId);
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0365", pstrMessage);
                if (errors != null)
                {
                    errors.Add(new DataCheck_FFTLCommon.FFTLConflicts(DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.UnitId, tsdBaseline.MonitoringSystemId, DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, pstrMessage));
                }
                pblnReturnCode = false;
            }

            // The remaining checks read the first baseline record. They are skipped entirely when
            // ffbData is null, a case already reported above.
            if (ffbData != null)
            {
                // An accuracy test number is always required. The PEI number, by contrast, must be
                // present exactly when the component scan above found a component that requires a
                // PEI test, and must be absent otherwise.
                if (string.IsNullOrEmpty(ffbData.AccuracyTestNumber))
                {
                    pstrMessage = string.Format("Accuracy test number cannot be blank for test '{0}' system '{1}'.", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemId);
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0366", pstrMessage);
                    if (errors != null)
                    {
                        errors.Add(new DataCheck_FFTLCommon.FFTLConflicts(DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.UnitId, tsdBaseline.MonitoringSystemId, DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, pstrMessage));
                    }
                    pblnReturnCode = false;
                }

                if (IsPEITestinComponentList)
                {
                    if (string.IsNullOrEmpty(ffbData.PeiTestNumber))
                    {
                        pstrMessage = string.Format("PEI test number cannot be blank for test '{0}' system '{1}'.", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemId);
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0367", pstrMessage);
                        if (errors != null)
                        {
                            errors.Add(new DataCheck_FFTLCommon.FFTLConflicts(DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.UnitId, tsdBaseline.MonitoringSystemId, DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, pstrMessage));
                        }
                        pblnReturnCode = false;
                    }
                }
                else if (!string.IsNullOrEmpty(ffbData.PeiTestNumber))
                {
                    pstrMessage = string.Format("PEI test number must be blank for test '{0}' system '{1}'.", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemId);
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0368", pstrMessage);
                    if (errors != null)
                    {
                        errors.Add(new DataCheck_FFTLCommon.FFTLConflicts(DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.UnitId, tsdBaseline.MonitoringSystemId, DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, pstrMessage));
                    }
                    pblnReturnCode = false;
                }
                     
                // The average load is required whether or not any units code is set.
                if (ffbData.AverageLoad == null)
                {
                    pstrMessage = string.Format("The Average Load cannot be blank for test '{0}' system '{1}'.", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemId);
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0369", pstrMessage);
                    if (errors != null)
                    {
                        errors.Add(new DataCheck_FFTLCommon.FFTLConflicts(DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.UnitId, tsdBaseline.MonitoringSystemId, DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, pstrMessage));
                    }
                    pblnReturnCode = false;
                }

                // Whether a flow-to-load units code is set decides the rules for the rate and
                // ratio fields. With a code set, both values are required and the code must suit
                // the system. With no code, both must be blank. Conflicts in this block and in the
                // heat-rate block go only to the errors list; no message is raised for them.
                if (ffbData.FuelFlowToLoadUnitsOfMeasureCode != FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Undefined)
                {
                    if (ffbData.AverageFuelFlowRate == null)
                    {
                        pstrMessage = string.Format("The Average Fuel Flow Rate cannot be blank for test '{0}' system '{1}'", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemId);
                        if (errors != null)
                        {
                            errors.Add(new DataCheck_FFTLCommon.FFTLConflicts(DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.UnitId, tsdBaseline.MonitoringSystemId, DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, pstrMessage));
                        }
                        pblnReturnCode = false;
                    }
                    if (ffbData.BaselineFuelFlowToLoadRatio == null)
                    {
                        pstrMessage = string.Format("The Baseline Fuel Flow-to-Load Ratio cannot be blank for test '{0}' system '{1}'", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemId);
                        if (errors != null)
                        {
                            errors.Add(new DataCheck_FFTLCommon.FFTLConflicts(DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.UnitId, tsdBaseline.MonitoringSystemId, DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, pstrMessage));
                        }
                        pblnReturnCode = false;
                    }

                    // Gas flow systems accept only the three gas codes listed; any other defined
                    // code is recorded as a conflict.
                    if (mssMonSys.IsGasFlowSystem_)
                    {
                        switch (ffbData.FuelFlowToLoadUnitsOfMeasureCode)
                        {
                            case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.SCFD_MWH:
                            case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.SCFH_MWH:
                            case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.SCF_MLB:
                                break;
                            default:
                                pstrMessage = string.Format("The units of measurement for the Fuel Flow-to-Load ratio for test '{0}' system '{1}' are incorrect.", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemId);
                                if (errors != null)
                                {
                                    errors.Add(new DataCheck_FFTLCommon.FFTLConflicts(DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.UnitId, tsdBaseline.MonitoringSystemId, DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, pstrMessage));
                                }
                                pblnReturnCode = false;
                                break;
                        }
                    }
                    else if ((mssMonSys.IsOilFlowSystem_) && (mssMonSys.SystemTypeCode == SystemTypeCodeType.LME) && (!mp.ReportsAcidRainProgram_))
                    {
                        // This branch handles an LME oil system in a plan whose
                        // ReportsAcidRainProgram_ is false. It accepts only the three codes listed
                        // and records a conflict for any other.
                        switch (ffbData.FuelFlowToLoadUnitsOfMeasureCode)
                        {
                            case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.MLB_MWH:
                            case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.KLB_MLB:
                            case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.T_HR:
                                break;
                            default:
                                pstrMessage = string.Format("The units of measurement for the Fuel Flow-to-Load ratio for test '{0}' system '{1}' are incorrect.", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemId);
                                if (errors != null)
                                {
                                    errors.Add(new DataCheck_FFTLCommon.FFTLConflicts(DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.UnitId, tsdBaseline.MonitoringSystemId, DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, pstrMessage));
                                }
                                pblnReturnCode = false;
                                break;
                        }
                    }
                    else
                    {
                        // All other systems reject the three gas codes and accept any other
                        // defined code, since this switch has no default branch. For example, an
                        // oil system in a plan that reports the Acid Rain Program passes with
                        // MLB_MWH but fails with SCFH_MWH.
                        switch (ffbData.FuelFlowToLoadUnitsOfMeasureCode)
                        {
                            case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.SCFD_MWH:
                            case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.SCFH_MWH:
                            case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.SCF_MLB:
                                pstrMessage = string.Format("The units of measurement for the Fuel Flow-to-Load ratio for test '{0}' system '{1}' are incorrect.", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemId);
                                if (errors != null)
                                {
                                    errors.Add(new DataCheck_FFTLCommon.FFTLConflicts(DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.UnitId, tsdBaseline.MonitoringSystemId, DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, pstrMessage));
                                }
                                pblnReturnCode = false;
                                break;
                        }
                    }
                }
                else
                {
                    // With no units code, any value in the rate or ratio field is a conflict, and
                    // each of the two fields is reported separately.
                    if (ffbData.AverageFuelFlowRate != null)
                    {
                        pstrMessage = string.Format("The Average Fuel Flow Rate must be blank for test '{0}' system '{1}'", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemId);
                        if (errors != null)
                        {
                            errors.Add(new DataCheck_FFTLCommon.FFTLConflicts(DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.UnitId, tsdBaseline.MonitoringSystemId, DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, pstrMessage));
                        }
                        pblnReturnCode = false;
                    }
                    if (ffbData.BaselineFuelFlowToLoadRatio != null)
                    {
                        pstrMessage = string.Format("The Baseline Fuel Flow-to-Load Ratio must be blank for test '{0}' system '{1}'", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemId);
                        if (errors != null)
                        {
                            errors.Add(new DataCheck_FFTLCommon.FFTLConflicts(DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.UnitId, tsdBaseline.MonitoringSystemId, DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, pstrMessage));
                        }
                        pblnReturnCode = false;
                    }
                }

                // The heat-rate pair follows the same rule as the flow pair. A defined GHR units
                // code requires both the average heat input rate and the baseline GHR, and an
                // Undefined code requires both to be blank. The GHR code value itself is not
                // checked against the system.
                if (ffbData.GhrUnitsOfMeasureCode != GHRUnitsOfMeasureCodeType.Undefined)
                {
                    if (ffbData.AverageHourlyHeatInputRate == null)
                    {
                        pstrMessage = string.Format("The Average Heat Rate cannot be blank for test '{0}' system '{1}'", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemId);
                        if (errors != null)
                        {
                            errors.Add(new DataCheck_FFTLCommon.FFTLConflicts(DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.UnitId, tsdBaseline.MonitoringSystemId, DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, pstrMessage));
                        }
                        pblnReturnCode = false;
                    }
                    if (ffbData.BaselineGhr == null)
                    {
                        pstrMessage = string.Format("The Baseline GHR cannot be blank for test '{0}' system '{1}'", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemId);
                        if (errors != null)
                        {
                            errors.Add(new DataCheck_FFTLCommon.FFTLConflicts(DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.UnitId, tsdBaseline.MonitoringSystemId, DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, pstrMessage));
                        }
                        pblnReturnCode = false;
                    }

                }
                else
                {
                    if (ffbData.AverageHourlyHeatInputRate != null)
                    {
                        pstrMessage = string.Format("The Average Heat Rate must be blank for test '{0}' system '{1}'", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemId);
                        if (errors != null)
                        {
                            errors.Add(new DataCheck_FFTLCommon.FFTLConflicts(DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.UnitId, tsdBaseline.MonitoringSystemId, DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, pstrMessage));
                        }
                        pblnReturnCode = false;
                    }
                    if (ffbData.BaselineGhr != null)
                    {
                        pstrMessage = string.Format("The Baseline GHR must be blank for test '{0}' system '{1}'", tsdBaseline.TestNumber, tsdBaseline.MonitoringSystemId);
                        if (errors != null)
                        {
                            errors.Add(new DataCheck_FFTLCommon.FFTLConflicts(DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictSeverityEnum.Warning, tsdBaseline.UnitId, tsdBaseline.MonitoringSystemId, DataCheck_FFTLCommon.FFTLConflicts.FFTLConflictUserDisplayEnum.Yes, pstrMessage));
                        }
                        pblnReturnCode = false;
                    }

                }
            }

            // The result is false if any check above cleared the flag. Some reported problems
            // leave it unchanged: a missing or unreadable accuracy or PEI link, and a wrong
            // accuracy result count.
            return pblnReturnCode;
        }


    }
}
