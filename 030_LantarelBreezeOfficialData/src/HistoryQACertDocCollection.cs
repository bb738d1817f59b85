using Lantarel.Breeze.JsonEmissions;
using Lantarel.Breeze.JsonQA;
using System;
using System.Collections.Generic;
using Lantarel.Common.General;
using Lantarel.Breeze.JsonMonPlan;
using Lantarel.Breeze.General;
using Microsoft.VisualBasic.CompilerServices;

namespace Lantarel.Breeze.OfficialData
{
    /// <summary>
    /// Collection of history QA/cert documents, stored by each document's Key. The query methods
    /// build their results fresh on every call and never change the stored documents.
    /// </summary>
    public class HistoryQACertDocCollection : ICollection<HistoryQACertDoc>
    {
        #region Items
        private SortedList<string, HistoryQACertDoc> mMySortedList = new SortedList<string, HistoryQACertDoc>();

        /// <summary>
        /// Gets all of the current test summaries from the collection of documents according to the set of passed parameters.
        /// </summary>
        /// <param name="oris">The oris ID of the facility that the test summaries are to be retreived for.
        /// This parameter is required, and sould not be empty.</param>
        /// <param name="uspID">The source ID (typical Unit/Stack/Pipe ID) in which the source busines operates.
        /// If this parameter is an empty string then all test summmaries for all source ID's will be selected.</param>
        /// <param name="mID">The monitoring system ID (MID) within which the source operates and is performed to.
        /// If this parameter is an empty string then all MIDs within the source will be selected.</param>
        /// <param name="cID">The component ID (CID) to select from within the monitoring system and source entities.
        /// If this parameter is an empty string then all CIDs will be selected.</param>
        /// <param name="testType">The test type code for the test summaries to be selected.
        /// This parameter is required, and should be defined.</param>
        /// <param name="startTime">The earliest date/time to select the test summmaries from.
        /// If this parameter is null, the beginning of time will be assumed.</param>
        /// <param name="endTime">The latest date/time to select the test summaries from.
        /// If this parameter is null, the end of time will be assumed.</param>
        /// <param name="returnOption">Determines whether all selected test summaries will be returned (default), or whether only the earliest or
        /// only the latest test summaries will be returned.  If a specific unique test type is selected (such as RATAs), only ReturnAll or ReturnLatest
        /// are appropriate.</param>
        /// <returns>A list of the selected test summaries.</returns>
        public SortedList<string, TestSummary> GetTestSummarySortedList(int oris, string uspID, string mID, string cID, TestTypeCodeType testType, DateTime startTime, DateTime endTime, QATestReturnOptions returnOption = QATestReturnOptions.ReturnAll)
        {
            SortedList<string, TestSummary> tempSL;

            tempSL = new SortedList<string, TestSummary>();            
            DateTime tempStartTime, tempEndTime, tempOtherStartTime, tempOtherEndTime;
            tempStartTime = new DateTime();
            tempEndTime = new DateTime();
            tempOtherStartTime = new DateTime();
            tempOtherEndTime = new DateTime();
            TestSummary tempOtherTest;

            foreach (HistoryQACertDoc thisItem in mMySortedList.Values)
            {
                try
                {
                    if (thisItem.ORIS == oris)
                    {
                        if (string.IsNullOrEmpty(uspID) || thisItem.ContainsUSPID(uspID))
                        {
                            // Whole documents are skipped when their test date range lies entirely
                            // outside the window. Equal bounds still overlap, since the
                            // comparisons are strict.
                            if (!(thisItem.EarliestTestDate > endTime || thisItem.LatestTestDate < startTime))
                            {
                                // For fuel flowmeter accuracy types, a document without reference
                                // data is skipped whole, even if it holds matching test summaries.
                                if((testType == TestTypeCodeType.FuelFlowmeterAccuracyTest || testType == TestTypeCodeType.FuelFlowmeterAccuracyCertification)
                                    && !thisItem.HasReferenceData)
                                {
                                    // This record does not have reference data, so since this report has not been qualificed with half of the FF/FFA reports, do nothing.
                                }
                                else
                                {
                                    foreach (TestSummary thisTS in thisItem.QACertData.TestSummaryData)
                                    {
                                        if (thisTS.TestTypeCode == testType)
                                        {
                                            if (!string.IsNullOrEmpty(uspID))
                                            {
                                                if (uspID != thisTS.UnitId)
                                                {
                                                    continue;
                                                }
                                            }

                                            if (!string.IsNullOrEmpty(mID))
                                            {
                                                if (mID != thisTS.MonitoringSystemId)
                                                {
                                                    continue;
                                                }
                                            }

                                            if (!string.IsNullOrEmpty(cID))
                                            {
                                                if (cID != thisTS.ComponentId)
                                                {
                                                    continue;
                                                }
                                            }

                                            // The temp times are not reset for each test. For a
                                            // test type that SetStartEndTimesFromTest does not
                                            // handle, or one with a missing date, the window test
                                            // below uses the previous test's times.
                                            SetStartEndTimesFromTest(thisTS, ref tempStartTime, ref tempEndTime);

                                            // Only tests that fall entirely inside the window are
                                            // kept. A RATA that begins before startTime is
                                            // excluded even if it ends inside it.
                                            if (tempStartTime >= startTime && tempEndTime <= endTime)
                                            {
                                                tempOtherTest = null;

                                                // Determine if there is another test that is important to consider known.
                                                switch (returnOption)
                                                {
                                                    case QATestReturnOptions.ReturnEarliest:
                                                    case QATestReturnOptions.ReturnLatest:
                                                        // The loop does not stop at the first match. If
                                                        // several kept tests share the unit, system,
                                                        // component and span scale, tempOtherTest ends up as
                                                        // the last of them in key order, and only that one
                                                        // is compared and can be removed.
                                                        foreach (TestSummary otheTest in tempSL.Values)
                                                        {
                                                            string thisUSPID = thisTS.UnitId ?? "";
                                                            string thatUSPID = otheTest.UnitId ?? "";
                                                            if (thisUSPID == thatUSPID)
                                                            {
                                                                string thisMID = thisTS.MonitoringSystemId ?? "";
                                                                string thatMID = otheTest.MonitoringSystemId ?? "";
                                                                if (thisMID == thatMID)
                                                                {
                                                                    string thisCID = thisTS.ComponentId ?? "";
                                                                    string thatCID = otheTest.ComponentId ?? "";
                                                                    if (thisCID == thatCID)
                                                                    {
                                                                        if (thisTS.SpanScaleCode == otheTest.SpanScaleCode)
                                                                        {
                                                                            // For fuel flowmeter accuracy tests, two tests count
                                                                            // as the same test only when each has a first
                                                                            // Flow-to-Load reference record and both share its
                                                                            // operating level code. Without those references the
                                                                            // new test is treated as unmatched and is added
                                                                            // alongside.
                                                                            if (testType == TestTypeCodeType.FuelFlowmeterAccuracyTest)
                                                                            {
                                                                                FlowToLoadReference thisFLReference = null;
                                                                                FlowToLoadReference otherFLReference = null;

                                                                                if (thisTS.FlowToLoadReferenceData.Count == 0)
                                                                                {
                                                                                    MessageRaising.RaiseMessage(SeverityLevel.Minor, UserDisplayLevel.UserOption, "BOD-0071", string.Format("QA/Cert test ID '{0}' is does not have any Flow-to-Load reference data.", thisTS.TestNumber));
                                                                                }
                                                                                else if (thisTS.FlowToLoadReferenceData.Count == 1)
                                                                                {
                                                                                    thisFLReference = thisTS.FlowToLoadReferenceData[0];
                                                                                    if ((object)thisFLReference == null)
                                                                                    {
                                                                                        MessageRaising.RaiseMessage(SeverityLevel.Minor, UserDisplayLevel.UserOption, "BOD-0072", string.Format("Unable to determine Flow-to-Load reference data for test '{0}'.", thisTS.TestNumber));
                                                                                    }
                                                                                }
                                                                                else
                                                                                {
                                                                                    MessageRaising.RaiseMessage(SeverityLevel.Minor, UserDisplayLevel.UserOption, "BOD-0085", string.Format("QA/Cert test ID '{0}' contains to many Flow-to-Load reference records.", thisTS.TestNumber));
                                                                                    thisFLReference = thisTS.FlowToLoadReferenceData[0];
                                                                                    if ((object)thisFLReference == null)
                                                                                    {
                                                                                        MessageRaising.RaiseMessage(SeverityLevel.Minor, UserDisplayLevel.UserOption, "BOD-0073", string.Format("Unable to determine Flow-to-Load reference data for test '{0}'.", thisTS.TestNumber));
                                                                                    }
                                                                                }

                                                                                if (otheTest.FlowToLoadReferenceData.Count == 0)
                                                                                {
                                                                                    MessageRaising.RaiseMessage(SeverityLevel.Minor, UserDisplayLevel.UserOption, "BOD-0074", string.Format("QA/Cert test ID '{0}' is does not have any Flow-to-Load reference data.", otheTest.TestNumber));
                                                                                }
                                                                                else if (otheTest.FlowToLoadReferenceData.Count == 1)
                                                                                {
                                                                                    otherFLReference = otheTest.FlowToLoadReferenceData[0];
                                                                                    if ((object)otherFLReference == null)
                                                                                    {
                                                                                        MessageRaising.RaiseMessage(SeverityLevel.Minor, UserDisplayLevel.UserOption, "BOD-0075", string.Format("Unable to determine Flow-to-Load reference data for test '{0}'.", otheTest.TestNumber));
                                                                                    }
                                                                                }
                                                                                else
                                                                                {
                                                                                    MessageRaising.RaiseMessage(SeverityLevel.Minor, UserDisplayLevel.UserOption, "BOD-0076", string.Format("QA/Cert test ID '{0}' contains to many Flow-to-Load reference records.", otheTest.TestNumber));
                                                                                    otherFLReference = otheTest.FlowToLoadReferenceData[0];
                                                                                    if ((object)otherFLReference == null)
                                                                                    {
                                                                                        MessageRaising.RaiseMessage(SeverityLevel.Minor, UserDisplayLevel.UserOption, "BOD-0077", string.Format("Unable to determine Flow-to-Load reference data for test '{0}'.", otheTest.TestNumber));
                                                                                    }
                                                                                }

                                                                                // only consider these tests the same if the reference data is the same.
                                                                                if ((object)thisFLReference != null && (object)otherFLReference != null)
                                                                                {
                                                                                    if (thisFLReference.OperatingLevelCode == otherFLReference.OperatingLevelCode)
                                                                                    {
                                                                                        tempOtherTest = otheTest;
                                                                                        SetStartEndTimesFromTest(tempOtherTest, ref tempOtherStartTime, ref tempOtherEndTime);
                                                                                    }
                                                                                }
                                                                            }
                                                                            else
                                                                            {
                                                                                tempOtherTest = otheTest;
                                                                                SetStartEndTimesFromTest(tempOtherTest, ref tempOtherStartTime, ref tempOtherEndTime);
                                                                            }
                                                                        }
                                                                    }
                                                                }
                                                            }
                                                        }
                                                        break;
                                                }

                                                // Selecting tests
                                                switch (returnOption)
                                                {
                                                    case QATestReturnOptions.ReturnAll:
                                                        // Results are keyed as UnitId + " " + TestNumber.
                                                        // The same test number under another unit is a
                                                        // separate entry, but the same pair in a later
                                                        // document replaces the earlier one, and the
                                                        // document that comes last in key order wins.
                                                        if (tempSL.Keys.Contains(thisTS.UnitId + " " + thisTS.TestNumber))
                                                        {
                                                            tempSL[thisTS.UnitId + " " + thisTS.TestNumber] = thisTS;
                                                            MessageRaising.RaiseMessage(SeverityLevel.ForInformationOnly, UserDisplayLevel.None, "BOD-0078", string.Format("QA/Cert test ID '{0}' is defined multiple times.  Using data from document '{1}'.", thisTS.TestNumber, thisItem.RecordId));
                                                        }
                                                        else
                                                        {
                                                            tempSL.Add(thisTS.UnitId + " " + thisTS.TestNumber, thisTS);
                                                        }
                                                        break;

                                                    // Latest: a new test replaces its matching kept test
                                                    // when it ends at or after it. If it ends earlier it
                                                    // is dropped. With no matching test it is simply
                                                    // added.
                                                    case QATestReturnOptions.ReturnLatest:
                                                        if ((object)tempOtherTest != null)
                                                        {
                                                            if(tempOtherEndTime <= tempEndTime)
                                                            {
                                                                tempSL.Remove(tempOtherTest.UnitId + " " + tempOtherTest.TestNumber);

                                                                if (tempSL.Keys.Contains(thisTS.UnitId + " " + thisTS.TestNumber))
                                                                {
                                                                    tempSL[thisTS.UnitId + " " + thisTS.TestNumber] = thisTS;
                                                                    MessageRaising.RaiseMessage(SeverityLevel.ForInformationOnly, UserDisplayLevel.None, "BOD-0079", string.Format("QA/Cert test ID '{0}' is defined multiple times.  Using data from document '{1}'.", thisTS.TestNumber, thisItem.RecordId));
                                                                }
                                                                else
                                                                {
                                                                    tempSL.Add(thisTS.UnitId + " " + thisTS.TestNumber, thisTS);
                                                                }
                                                            }
                                                        }
                                                        else
                                                        {
                                                            if (tempSL.Keys.Contains(thisTS.UnitId + " " + thisTS.TestNumber))
                                                            {
                                                                tempSL[thisTS.UnitId + " " + thisTS.TestNumber] = thisTS;
                                                                MessageRaising.RaiseMessage(SeverityLevel.ForInformationOnly, UserDisplayLevel.None, "BOD-0080", string.Format("QA/Cert test ID '{0}' is defined multiple times.  Using data from document '{1}'.", thisTS.TestNumber, thisItem.RecordId));
                                                            }
                                                            else
                                                            {
                                                                tempSL.Add(thisTS.UnitId + " " + thisTS.TestNumber, thisTS);
                                                            }
                                                        }
                                                        break;

                                                    // Earliest is the mirror of Latest: a new test
                                                    // replaces its match only when it ends at or before
                                                    // it.
                                                    case QATestReturnOptions.ReturnEarliest:

                                                        if ((object)tempOtherTest != null)
                                                        {
                                                            if(tempOtherEndTime >= tempEndTime)
                                                            {
                                                                tempSL.Remove(tempOtherTest.UnitId + " " + tempOtherTest.TestNumber);

                                                                if (tempSL.Keys.Contains(thisTS.UnitId + " " + thisTS.TestNumber))
                                                                {
                                                                    tempSL[thisTS.UnitId + " " + thisTS.TestNumber] = thisTS;
                                                                    MessageRaising.RaiseMessage(SeverityLevel.ForInformationOnly, UserDisplayLevel.None, "BOD-0081", string.Format("QA/Cert test ID '{0}' is defined multiple times.  Using data from document '{1}'.", thisTS.TestNumber, thisItem.RecordId));
                                                                }
                                                                else
                                                                {
                                                                    tempSL.Add(thisTS.UnitId + " " + thisTS.TestNumber, thisTS);
                                                                }
                                                            }                                                            
                                                        }
                                                        else
                                                        {
                                                            if (tempSL.Keys.Contains(thisTS.UnitId + " " + thisTS.TestNumber))
                                                            {
                                                                tempSL[thisTS.UnitId + " " + thisTS.TestNumber] = thisTS;
                                                                MessageRaising.RaiseMessage(SeverityLevel.ForInformationOnly, UserDisplayLevel.None, "BOD-0082", string.Format("QA/Cert test ID '{0}' is defined multiple times.  Using data from document '{1}'.", thisTS.TestNumber, thisItem.RecordId));
                                                            }
                                                            else
                                                            {
                                                                tempSL.Add(thisTS.UnitId + " " + thisTS.TestNumber, thisTS);
                                                            }
                                                        }
                                                        break;
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
                catch (Exception e)
                {
                    // A failure inside one document is reported and processing moves on to the
                    // next document. Summaries already added from the failing document stay in the
                    // result.
                    MessageRaising.RaiseMessage(SeverityLevel.Critical, "BOD-0083", e.Message);
                }

            }

            return tempSL;
        }

        /// <summary>
        /// Gets all of the current test summaries from the collection of documents according to the set of passed parameters.
        /// </summary>
        /// <param name="oris">The oris ID of the facility that the test summaries are to be retreived for.
        /// This parameter is required, and sould not be empty.</param>
        /// <param name="uspID">The source ID (typical Unit/Stack/Pipe ID) in which the source busines operates.
        /// If this parameter is an empty string then all test summmaries for all source ID's will be selected.</param>
        /// <param name="mID">The monitoring system ID (MID) within which the source operates and is performed to.
        /// If this parameter is an empty string then all MIDs within the source will be selected.</param>
        /// <param name="cID">The component ID (CID) to select from within the monitoring system and source entities.
        /// If this parameter is an empty string then all CIDs will be selected.</param>
        public SortedList<string, TestSummary> GetTestSummarySortedList(int oris, string uspID, string mID, string cID, TestTypeCodeType testType, DateTime endTime, QATestReturnOptions returnOption = QATestReturnOptions.ReturnAll)
        {
            // Passing DateTime.MinValue as the start means there is no lower bound.
            return GetTestSummarySortedList(oris, uspID, mID, cID, testType, DateTime.MinValue, endTime, returnOption);
        }

        /// <summary>
        /// Gets all of the current test summaries from the collection of documents according to the set of passed parameters.
        /// MID & CID are not used to sort retrun values
        /// </summary>
        /// <param name="oris">The oris ID of the facility that the test summaries are to be retreived for.
        /// This parameter is required, and sould not be empty.</param>
        /// <param name="uspID">The source ID (typical Unit/Stack/Pipe ID) in which the source busines operates.
        /// If this parameter is an empty string then all test summmaries for all source ID's will be selected.</param>
        /// <param name="testType">The test type code for the test summaries to be selected.
        /// This parameter is required, and should be defined.</param>
        /// <param name="startTime">The earliest date/time to select the test summmaries from.
        /// If this parameter is null, the beginning of time will be assumed.</param>
        /// <param name="endTime">The latest date/time to select the test summaries from.
        /// If this parameter is null, the end of time will be assumed</param>
        public SortedList<string, TestSummary> GetTestSummarySortedList(int oris, string uspID, TestTypeCodeType testType, DateTime startTime, DateTime endTime, QATestReturnOptions returnOption = QATestReturnOptions.ReturnAll)
        {
            return GetTestSummarySortedList(oris, uspID, "", "", testType, startTime, endTime, returnOption);
        }

        /// <summary>
        /// Gets all of the current test summaries from the collection of documents according to the set of passed parameters.
        /// MID & CID are not used to sort retrun values
        /// </summary>
        /// <param name="oris">The oris ID of the facility that the test summaries are to be retreived for.
        /// This parameter is required, and sould not be empty.</param>
        /// <param name="uspID">The source ID (typical Unit/Stack/Pipe ID) in which the source busines operates.
        /// If this parameter is an empty string then all test summmaries for all source ID's will be selected.</param>
        /// <param name="testType">The test type code for the test summaries to be selected.
        /// This parameter is required, and should be defined.</param>
        /// <param name="endTime">The latest date/time to select the test summaries from.
        /// If this parameter is null, the end of time will be assumed</param>
        public SortedList<string, TestSummary> GetTestSummarySortedList(int oris, string uspID, TestTypeCodeType testType, DateTime endTime, QATestReturnOptions returnOption = QATestReturnOptions.ReturnAll)
        {
            return GetTestSummarySortedList(oris, uspID, testType, DateTime.MinValue, endTime, returnOption);
        }

        /// <summary>
        /// Gets all of the current test summaries from the collection of documents according to the set of passed parameters.
        /// MID & CID are not used to sort retrun values and ignores source ID argument (using all)
        /// </summary>
        /// <param name="oris">The oris ID of the facility that the test summaries are to be retreived for.
        /// This parameter is required, and sould not be empty.</param>
        /// <param name="testType">The test type code for the test summaries to be selected.
        /// This parameter is required, and should be defined.</param>
        /// <param name="endTime">The latest date/time to select the test summaries from.
        /// If this parameter is null, the end of time will be assumed.</param>
        public SortedList<string, TestSummary> GetTestSummarySortedList(int oris, TestTypeCodeType testType, DateTime endTime, QATestReturnOptions returnOption = QATestReturnOptions.ReturnAll)
        {
            return GetTestSummarySortedList(oris, "", "", "", testType, endTime, returnOption);
        }

        /// <summary>
        /// Gets all of the current test summaries from the collection of documents according to the set of passed parameters.
        /// MID & CID are not used to sort retrun values and ignores source ID argument (using all)
        /// </summary>
        /// <param name="oris">The oris ID of the facility that the test summaries are to be retreived for.
        /// This parameter is required, and sould not be empty.</param>
        /// <param name="testType">The test type code for the test summaries to be selected.
        /// This parameter is required, and should be defined.</param>
        /// <param name="startTime">The earliest date/time to select the test summmaries from.
        /// If this parameter is null, the beginning of time will be assumed.</param>
        /// <param name="endTime">The latest date/time to select the test summaries from.
        /// If this parameter is null, the end of time will be assumed.</param>
        public SortedList<string, TestSummary> GetTestSummarySortedList(int oris, TestTypeCodeType testType, DateTime startTime, DateTime endTime, QATestReturnOptions returnOption = QATestReturnOptions.ReturnAll)
        {
            return GetTestSummarySortedList(oris, "", "", "", testType, startTime, endTime, returnOption);
        }

        /// <summary>
        /// Gets the Appendix E Correlation data
        /// </summary>
        /// <param name="anyDateInQtr">A time within the quarter to determine Appendix E Correlation data for.</param>
        /// <param name="oris">The oris ID of the facility that the test summaries are to be retreived for.
        /// This parameter is required, and sould not be empty.</param>
        /// <param name="uspID">The source ID (typical Unit/Stack/Pipe ID) in which the source busines operates.
        /// If this parameter is an empty string then all test summmaries for all source ID's will be selected.</param>
        /// <param name="MID">The monitoring system ID (MID) within which the source operates and is performed to.
        /// If this parameter is an empty string then all MIDs within the source will be selected.</param>
        /// <returns>A collection holding, for each hour of the quarter, the Appendix E Correlation test summary in effect.</returns>
        public DPA<TestSummary> GetAppECorrelationDPAForQuarter(DateTime anyDateInQtr, int oris, string uspID, string MID)
        {
            DPA<TestSummary> ret;

            ret = new DPA<TestSummary>("Appendix E Correlation: " + MID, CalendarRoutines.GetFirstDateInQuarter(anyDateInQtr));

            SortedList<string, TestSummary> tempTestSummaries;

            tempTestSummaries = GetTestSummarySortedList(oris, uspID, TestTypeCodeType.AppendixEFuelFlowToLoadTest, CalendarRoutines.GetLastDateTimeInQuarter(anyDateInQtr), QATestReturnOptions.ReturnAll);

            // Remove tests that are for the wrong MID.
            for (int iTest = tempTestSummaries.Count - 1; iTest >= 0; iTest--)
            {
                // Null and empty MIDs are treated as equal here, so a null MID argument keeps the
                // tests that have no system ID.
                if ((tempTestSummaries.Values[iTest].MonitoringSystemId ?? "") != (MID ?? ""))
                {
                    tempTestSummaries.RemoveAt(iTest);
                }
            }

            SortedList<DateTime, string> dateTimeSort;
            dateTimeSort = new SortedList<DateTime, string>();
            foreach(string key in tempTestSummaries.Keys)
            {
                // Tests are ordered by completion time. SortedList.Add throws if two tests share
                // the same end time, and a missing end time is mapped to default(DateTime), so two
                // undated tests also collide.
                dateTimeSort.Add(tempTestSummaries[key].EndDateHourMinute_ ?? new DateTime(), key);
            }

            int index;
            index = dateTimeSort.Count - 1;
            if (index < 0)
            {
                // No tests found.  Stop processing.

                MessageRaising.RaiseMessage(SeverityLevel.ForInformationOnly, UserDisplayLevel.None, "BOD-0067", string.Format("No Appendix E Correlation data found in official data folder."));

                return ret;
            }

            TestSummary theTest;
            DateTime thisTimestmap;
            theTest = tempTestSummaries[dateTimeSort.Values[index]];

            // Tests that complete at or after the quarter's last hour are skipped, so the walk
            // starts from the newest test finished before the quarter ends.
            while (theTest != null && (theTest.EndDateHourMinute_ ?? new DateTime()) >= ret.EndDate)
            {
                index--;
                if (index >= 0)
                {
                    theTest = tempTestSummaries[dateTimeSort.Values[index]];
                }
                else
                {
                    theTest = null;
                }
            }

            thisTimestmap = ret.EndDate;
            // The outer loop only requires the test to complete in this quarter or an earlier one.
            // Tests completed inside the quarter still cover the hours from their end time onward.
            while (theTest != null && CalendarRoutines.GetFirstDateInQuarter(theTest.EndDateHourMinute_.GetValueOrDefault()) <= ret.BeginDate)
            {
                // Hours are filled from the quarter end backwards while they are at or after this
                // test's end time. Each hour gets the most recent test completed by that hour.
                while (thisTimestmap >= ret.BeginDate && thisTimestmap >= (theTest.EndDateHourMinute_ ?? new DateTime()))
                {
                    ret.SetValue(thisTimestmap, theTest);

                    thisTimestmap = thisTimestmap.AddHours(-1); // Enumerate last to first.
                }

                if (thisTimestmap < ret.BeginDate)
                {
                    break;
                }

                index--;
                if (index >= 0)
                {
                    theTest = tempTestSummaries[dateTimeSort.Values[index]];
                    // An older test whose end time is not before the next unfilled hour overlaps
                    // the span already assigned, so it is reported as a conflict but processing
                    // continues.
                    if ((theTest.EndDateHourMinute_ ?? DateTime.MinValue) >= thisTimestmap)
                    {
                        MessageRaising.RaiseMessage(SeverityLevel.Fatal, UserDisplayLevel.None, "BOD-0068", string.Format("Appendix E Correlation test summary '{0}' has a completion date that conflicts with other tests.", theTest.EndDateHourMinute_.GetValueOrDefault()));
                    }
                }
                else
                {
                    theTest = null;
                }
            }

            return ret;
        }

        /// <summary>
        /// Gets the Appendix E Correlation data
        /// </summary>
        /// <param name="anyDateInQtr">A time within the quarter to determine Appendix E Correlation data for.</param>
        /// <param name="mp">The monitoring plan that the Appendix E Correlation tests are specified in.</param>
        /// <param name="uspID">The source ID (typical Unit/Stack/Pipe ID) in which the source busines operates.
        /// If this parameter is an empty string then all test summmaries for all source ID's will be selected.</param>
        /// <param name="fuel">The fueld code of the monitoring system the Appendix E Correlation data is to be determined in.</param>
        /// <returns>A collection holding, for each hour of the quarter, the Appendix E Correlation test summary in effect.</returns>
        public DPA<TestSummary> GetAppECorrelationDPAForQuarter(DateTime anyDateInQtr, MonitoringPlan mp, string uspID, string fuel)
        {
            DateTime firstDayOfQtr, lastDayOfQtr;
            firstDayOfQtr = CalendarRoutines.GetFirstDateInQuarter(anyDateInQtr);
            lastDayOfQtr = CalendarRoutines.GetLastDateTimeInQuarter(anyDateInQtr);

            DPA<TestSummary> ret;
            ret = new DPA<TestSummary>("Appendix E Correlation: " + fuel, CalendarRoutines.GetFirstDateInQuarter(anyDateInQtr));

            if ((object)mp == null)
            {
                MessageRaising.RaiseMessage(SeverityLevel.Major, UserDisplayLevel.None, "BOD-0092", string.Format("Cannot find Appendix E correlation data without supplying a monitoring plan.", uspID));
                return ret;
            }

            IUnitStackPipe unitStackPipe;
            unitStackPipe = mp.FindUnitStackPipe_(uspID);
            if ((object)unitStackPipe == null)
            {
                MessageRaising.RaiseMessage(SeverityLevel.Major, UserDisplayLevel.None, "BOD-0093", string.Format("Cannot find Unit/Stack/Pipe '{0}' definition in supplied monitoring plan.", uspID));
                return ret;
            }
            SystemFuelCodeType fuelCode;

            SortedList<string, TestSummary> tempTestSummaries;
            tempTestSummaries = GetTestSummarySortedList(mp.OrisCode, uspID, TestTypeCodeType.AppendixEFuelFlowToLoadTest, CalendarRoutines.GetLastDateTimeInQuarter(anyDateInQtr), QATestReturnOptions.ReturnAll);

            // The name is checked first so that Enum.Parse cannot throw on an unknown fuel string.
            // Matching is case-sensitive.
            if (System.Array.IndexOf(Enum.GetNames(typeof(SystemFuelCodeType)), fuel) >= 0)
            {
                fuelCode = (SystemFuelCodeType)Conversions.ToInteger(Enum.Parse(typeof(SystemFuelCodeType), fuel));
                switch (fuelCode)
                {
                    // A combined fuel code cannot be matched to a single fuel flow system, so
                    // processing stops with an empty result.
                    case SystemFuelCodeType.NONE_COMBINED_FUEL_CODE:
                        MessageRaising.RaiseMessage(SeverityLevel.Major, UserDisplayLevel.None, "BOD-0094", "Software is not prepared to handle mixed Appendix E correlation curves.");
                        return ret;
                }
            }
            else
            {
                MessageRaising.RaiseMessage(SeverityLevel.Major, UserDisplayLevel.None, "BOD-0095", string.Format("Fuel {0} is not valid fuel code type.", fuel));
                return ret;
            }

            int index;
            index = tempTestSummaries.Count - 1;
            string correlationMID;
            TestSummary thisTest;
            bool removeCorrelation;
            bool foundThis;
            IMonitoringSystem monSystem;
            SystemTypeCodeType systemType;
            IUnitStackPipe unitStackPipeMatch;

            // The loop walks from the end so that RemoveAt(index) does not shift entries that are
            // still to be checked.
            while (index >= 0)
            {
                thisTest = tempTestSummaries.Values[index];

                // Determine the MID  that the correlation data is for, and eliminate if it isn't for this system.

                correlationMID = "";
                // The system ID is taken from the first heat input record of the first run that
                // has one. Later runs that name a different system are reported, and their ID is
                // ignored.
                foreach (AppendixECorrelationTestSummary test in thisTest.AppendixECorrelationTestSummaryData)
                {
                    foreach (AppendixECorrelationTestRun run in test.AppendixECorrelationTestRunData)
                    {
                        switch (fuelCode)
                        {
                            case SystemFuelCodeType.DistillateOIL:
                            case SystemFuelCodeType.OTHERoil:
                            case SystemFuelCodeType.ResidualOIL:
                                if (run?.AppendixEHeatInputFromOilData?.Count > 0)
                                {
                                    if (string.IsNullOrEmpty(correlationMID))
                                    {
                                        correlationMID = run.AppendixEHeatInputFromOilData[0].MonitoringSystemId;
                                    }
                                    else if (run.AppendixEHeatInputFromOilData[0].MonitoringSystemId != correlationMID)
                                    {
                                        MessageRaising.RaiseMessage(SeverityLevel.Critical, UserDisplayLevel.None, "BOD-0096", string.Format("Multiple oil fuel flow system MIDs ({0}, {1}) are defined for the Appendix E heat input data of test '{2}'; MID {1} will be ignored.", correlationMID, run.AppendixEHeatInputFromOilData[0].MonitoringSystemId, thisTest.TestNumber));
                                    }
                                }
                                break;

                            default:
                                if (run?.AppendixEHeatInputFromGasData?.Count > 0)
                                {
                                    if (string.IsNullOrEmpty(correlationMID))
                                    {
                                        correlationMID = run.AppendixEHeatInputFromGasData[0].MonitoringSystemId;
                                    }
                                    else if (run.AppendixEHeatInputFromGasData[0].MonitoringSystemId != correlationMID)
                                    {
                                        MessageRaising.RaiseMessage(SeverityLevel.Critical, UserDisplayLevel.None, "BOD-0097", string.Format("Two gas fuel flow system MIDs ({0}, {1}) are defined for the Appendix E heat input data of test '{2}'; MID {1} will be ignored.", correlationMID, run.AppendixEHeatInputFromGasData[0].MonitoringSystemId, thisTest.TestNumber));
                                    }
                                }
                                break;
                        }
                    }
                }

                // A test stays only when its system is found, has this fuel, and is a gas, oil
                // mass or oil volumetric fuel flow system. A test with no system ID is always
                // removed.
                removeCorrelation = true; // Stays true unless below the test is found to belong to a fuel flow system of this fuel.

                if (!string.IsNullOrEmpty(correlationMID))
                {
                    monSystem = unitStackPipe.FindMonSystem_(correlationMID);
                    if ((object)monSystem != null)
                    {
                        if (monSystem.FuelCode == fuelCode)
                        {
                            systemType = monSystem.SystemTypeCode;
                            if (systemType == SystemTypeCodeType.GAS_FUEL_FLOW_SYSTEM || systemType == SystemTypeCodeType.OIL_MASS_FUEL_FLOW_SYSTEM || systemType == SystemTypeCodeType.OIL_VOLUMETRIC_FUEL_FLOW_SYSTEM)
                            {
                                removeCorrelation = false;
                            }
                        }
                    }

                    // Find the alternate monitoring systems, since they may be defined under the common stack pipe rather than the unit.
                    if (removeCorrelation && unitStackPipe.IsUnit_ && !mp.IsSimplex_())
                    {
                        foreach (UnitStackConfigurationData unitStackConfigurationData in mp.UnitStackConfigurationData)
                        {
                            if (unitStackConfigurationData.IsConfigurationActive_(firstDayOfQtr) || unitStackConfigurationData.IsConfigurationActive_(lastDayOfQtr))
                            {
                                // The unit ID comparison ignores case.
                                if (string.Compare(unitStackConfigurationData.UnitId, unitStackPipe.Id_, true) == 0)
                                {
                                    unitStackPipeMatch = mp.FindStackPipe_(unitStackConfigurationData.StackPipeId);
                                    if ((object)unitStackPipeMatch != null && UnitStackPipeIDFunctions.IsCommonPipeID(unitStackConfigurationData.StackPipeId))
                                    {
                                        monSystem = unitStackPipeMatch.FindMonSystem_(correlationMID);
                                        if ((object)monSystem != null)
                                        {
                                            if (monSystem.FuelCode == fuelCode)
                                            {
                                                foundThis = false;
                                                systemType = monSystem.SystemTypeCode;
                                                if (systemType == SystemTypeCodeType.GAS_FUEL_FLOW_SYSTEM || systemType == SystemTypeCodeType.OIL_MASS_FUEL_FLOW_SYSTEM || systemType == SystemTypeCodeType.OIL_VOLUMETRIC_FUEL_FLOW_SYSTEM)
                                                {
                                                    removeCorrelation = false;
                                                    foundThis = true;
                                                }

                                                if (foundThis)
                                                {
                                                    // The search stops at the first common pipe that
                                                    // yields a matching fuel flow system.
                                                    break;
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }

                if (removeCorrelation)
                {
                    tempTestSummaries.RemoveAt(index);
                }

                index--;
            }

            SortedList<DateTime, string> dateTimeSort;
            dateTimeSort = new SortedList<DateTime, string>();
            foreach (string key in tempTestSummaries.Keys)
            {
                dateTimeSort.Add(tempTestSummaries[key].EndDateHourMinute_ ?? new DateTime(), key);
            }

            index = dateTimeSort.Count - 1;
            if (index < 0)
            {
                // No tests found.  Stop processing.

                MessageRaising.RaiseMessage(SeverityLevel.ForInformationOnly, UserDisplayLevel.None, "BOD-0090", string.Format("No Appendix E Correlation data found in official data folder."));

                return ret;
            }

            TestSummary theTest;
            DateTime thisTimestmap;
            theTest = tempTestSummaries[dateTimeSort.Values[index]];

            while (theTest != null && (theTest.EndDateHourMinute_ ?? new DateTime()) >= ret.EndDate)
            {
                index--;
                if (index >= 0)
                {
                    theTest = tempTestSummaries[dateTimeSort.Values[index]];
                }
                else
                {
                    theTest = null;
                }
            }

            // Filling starts at the timestamp of the last slot in the array, which is the final
            // hour of the quarter.
            thisTimestmap = ret.TimestampForIndex(ret.Count - 1);
            // This check only requires the test to complete in this quarter or an earlier one.
            // Tests completed inside the quarter still cover the hours from their end time onward.
            while (theTest != null && CalendarRoutines.GetFirstDateInQuarter(theTest.EndDateHourMinute_.GetValueOrDefault()) <= ret.BeginDate)
            {
                while (thisTimestmap >= ret.BeginDate && thisTimestmap >= (theTest.EndDateHourMinute_ ?? new DateTime()))
                {
                    ret.SetValue(thisTimestmap, theTest);

                    thisTimestmap = thisTimestmap.AddHours(-1); // Enumerate last to first.
                }

                if (thisTimestmap < ret.BeginDate)
                {
                    break;
                }

                index--;
                if (index >= 0)
                {
                    theTest = tempTestSummaries[dateTimeSort.Values[index]];
                    if ((theTest.EndDateHourMinute_ ?? DateTime.MinValue) >= thisTimestmap)
                    {
                        MessageRaising.RaiseMessage(SeverityLevel.Fatal, UserDisplayLevel.None, "BOD-0091", string.Format("Appendix E Correlation test summary '{0}' has a completion date that conflicts with other tests.", theTest.EndDateHourMinute_.GetValueOrDefault()));
                    }
                }
                else
                {
                    theTest = null;
                }
            }

            return ret;
        }

        /// <summary>
        /// Gets the system bias factor(s) data
        /// </summary>
        /// <param name="anyDateInQtr">A time within the quarter to determine bias factor data for.</param>
        /// <param name="oris">The oris ID of the facility that the test summaries are to be retreived for.
        /// This parameter is required, and sould not be empty.</param>
        /// <param name="uspID">The source ID (typical Unit/Stack/Pipe ID) in which the source busines operates.
        /// If this parameter is an empty string then all test summmaries for all source ID's will be selected.</param>
        /// <param name="MID">The monitoring system ID (MID) within which the source operates and is performed to.
        /// If this parameter is an empty string then all MIDs within the source will be selected.</param>
        /// <returns>A collection holding, for each hour of the quarter, the bias adjustment factor of the RATA in effect.</returns>
        public DPA<TermiteDecimal> GetBiasFactorsDPAForQuarter(DateTime anyDateInQtr, int oris, string uspID, string MID)
        {
            DPA<TermiteDecimal> ret;

            ret = new DPA<TermiteDecimal>("System Bias Factor: " + MID, CalendarRoutines.GetFirstDateInQuarter(anyDateInQtr));

            SortedList<string, TestSummary> tempTestSummaries;

            // Only RATAs are searched, filtered by MID but not by component. Abbreviated RATAs are
            // not included.
            tempTestSummaries = GetTestSummarySortedList(oris, uspID, MID, "", TestTypeCodeType.RATA, CalendarRoutines.GetLastDateTimeInQuarter(anyDateInQtr), QATestReturnOptions.ReturnAll);

            SortedList<DateTime, string> dateTimeSort;
            dateTimeSort = new SortedList<DateTime, string>();
            foreach (string key in tempTestSummaries.Keys)
            {
                dateTimeSort.Add(tempTestSummaries[key].EndDateHourMinute_ ?? new DateTime(), key);
            }

            TestSummary theTest;
            TermiteDecimal lastValue;
            // The factor defaults to 0 until a test supplies one.
            lastValue = new TermiteDecimal(0m);

            int index;
            index = dateTimeSort.Count - 1;
            if (index < 0)
            {
                // No tests found.  Stop processing.

                MessageRaising.RaiseMessage(SeverityLevel.ForInformationOnly, "BOD-0125", string.Format("Unable to find any RATAs to determine Bias factors for '{0}' in official data folder.", MID));

                return ret;
            }

            theTest = tempTestSummaries[dateTimeSort.Values[index]];
            // The newest test's factor is read first. The skip loop below replaces it with each
            // older test's factor, so lastValue always belongs to the current theTest.
            if (theTest.RataData.Count > 0 && (object)theTest.RataData[0] != null)
            {
                lastValue = theTest.RataData[0].OverallBiasAdjustmentFactor;
            }

            // Skip RATAs completed at or after the quarter end, keeping the factor of the first
            // one that completes before it.
            while (theTest != null && (theTest.EndDateHourMinute_ ?? new DateTime()) >= ret.EndDate)
            {
                index--;
                if (index >= 0)
                {
                    theTest = tempTestSummaries[dateTimeSort.Values[index]];
                    if (theTest.RataData.Count == 0)
                    {
                        MessageRaising.RaiseMessage(SeverityLevel.Critical, "BOD-0126", string.Format("RATA Test '{0}' does not contain any RATA Data entries, unable to determine Bias factor.", theTest.TestNumber));
                    }
                    else
                    {
                        Rata thisRata;

                        thisRata = theTest.RataData[0];
                        if ((object)thisRata != null)
                        {
                            lastValue = thisRata.OverallBiasAdjustmentFactor;
                        }
                        else
                        {
                            MessageRaising.RaiseMessage(SeverityLevel.Major, "BOD-0127", string.Format("Error in typecasting RATAData of RATA Test '{0}', unable to determine Bias factor.", theTest.TestNumber));
                        }

                        if (theTest.RataData.Count > 1)
                        {
                            MessageRaising.RaiseMessage(SeverityLevel.ForInformationOnly, "BOD-0128", string.Format("RATA Test '{0}' has multiple RATA Data entries, only first entry will be used.", theTest.TestNumber));
                        }
                    }
                }
                else
                {
                    theTest = null;
                }
            }

            DateTime thisTimestmap;
            thisTimestmap = ret.TimestampForIndex(ret.Count - 1);
            while (theTest != null && CalendarRoutines.GetFirstDateInQuarter(theTest.EndDateHourMinute_.GetValueOrDefault()) <= ret.BeginDate)
            {
                while (thisTimestmap >= ret.BeginDate && thisTimestmap >= (theTest.EndDateHourMinute_ ?? new DateTime()))
                {
                    // Every hour from the quarter end back to this RATA's end time gets its
                    // overall bias adjustment factor. Earlier hours take the factor of older
                    // RATAs.
                    ret.SetValue(thisTimestmap, lastValue);

                    thisTimestmap = thisTimestmap.AddHours(-1); // Enumerate last to first.
                }

                if (thisTimestmap < ret.BeginDate)
                {
                    break;
                }

                index--;
                if (index >= 0)
                {
                    theTest = tempTestSummaries[dateTimeSort.Values[index]];
                    if (theTest.RataData.Count == 0)
                    {
                        MessageRaising.RaiseMessage(SeverityLevel.Critical, "BOD-0129", string.Format("RATA Test '{0}' does not contain any RATA Data entries, unable to determine Bias factor.", theTest.TestNumber));
                        // A RATA without usable data resets the factor to a default value instead
                        // of carrying the previous test's factor into earlier hours.
                        lastValue = new TermiteDecimal();
                    }
                    else
                    {
                        Rata thisRata;

                        thisRata = theTest.RataData[0];
                        if ((object)thisRata != null)
                        {
                            lastValue = thisRata.OverallBiasAdjustmentFactor;
                        }
                        else
                        {
                            MessageRaising.RaiseMessage(SeverityLevel.Major, "BOD-0130", string.Format("Error in typecasting RATAData of RATA Test '{0}', unable to determine Bias factor.", theTest.TestNumber));
                            lastValue = new TermiteDecimal();
                        }

                        if (theTest.RataData.Count > 1)
                        {
                            MessageRaising.RaiseMessage(SeverityLevel.ForInformationOnly, "BOD-0131", string.Format("RATA Test '{0}' has multiple RATA Data entries, only first entry will be used.", theTest.TestNumber));
                        }
                    }
                }
                else
                {
                    theTest = null;
                }
            }

            return ret;
        }

        #endregion

        #region Utilities
        /// <summary>
        /// Sets the active window of a test based on its type. Most types are treated as a single
        /// instant at their end time. Quarterly checks cover their whole quarter. Accuracy
        /// certifications use their begin hour, and RATAs run from begin to end. When a required
        /// date is missing, the ref values are left unchanged and an error is raised.
        /// </summary>
        private void SetStartEndTimesFromTest(TestSummary test, ref DateTime startTime, ref DateTime endTime)
        {
            bool error;
            error = false;

            switch (test.TestTypeCode)
            {
                case TestTypeCodeType.AppendixEFuelFlowToLoadTest:
                    if (test.EndDateHourMinute_ != null)
                    {
                        startTime = test.EndDateHourMinute_.Value;
                        endTime = test.EndDateHourMinute_.Value;
                    }
                    else
                    {
                        error = true;
                    }
                    break;

                case TestTypeCodeType.QuarterlyFuelFlowMeterSystemIntegrityCheck:
                case TestTypeCodeType.QuarterlyFlowToLoadCheck:
                    if (test.FirstDateInQuarter_ != null)
                    {
                        startTime = test.FirstDateInQuarter_.Value;
                        endTime = CalendarRoutines.GetLastDateTimeInQuarter(startTime);
                    }
                    else
                    {
                        error = true;
                    }
                    break;

                case TestTypeCodeType.FuelFlowmeterAccuracyCertification:
                    if (test.BeginDateHour_ != null)
                    {
                        startTime = test.BeginDateHour_.Value;
                        endTime = test.BeginDateHour_.Value;
                    }
                    else
                    {
                        error = true;
                    }
                    break;

                case TestTypeCodeType.MonitoringSystemRepairReplacement:
                    if (test.EndDateHourMinute_ != null)
                    {
                        startTime = test.EndDateHourMinute_.Value;
                        endTime = test.EndDateHourMinute_.Value;
                        // A reinstallation hour later than the repair's end moves both times to
                        // that hour, so the repair counts as complete only once the reinstalled
                        // meter is back.
                        if (test.FuelFlowmeterAccuracyData.Count > 0)
                        {
                            DateTime fuelReinstallationDate;
                            fuelReinstallationDate = test.FuelFlowmeterAccuracyData[0].ReinstallationDateHour_ ?? DateTime.MinValue;
                            if (fuelReinstallationDate > endTime)
                            {
                                // Note in RATA issue document Example 1 - a single certification issue.  Here it is recognized that the repair is technically not complete when the certification is successful in the qtr, 
                                // but is rather complete when this certification is completed.
                                startTime = fuelReinstallationDate;
                                endTime = fuelReinstallationDate;
                            }
                        }
                    }
                    else
                    {
                        error = true;
                    }
                    break;

                case TestTypeCodeType.AbbreviatedRATA:
                case TestTypeCodeType.RATA:
                    if (test.BeginDateHourMinute_ != null)
                    {
                        startTime = test.BeginDateHourMinute_.Value;
                    }
                    else
                    {
                        error = true;
                    }

                    if (test.EndDateHourMinute_ != null)
                    {
                        endTime = test.EndDateHourMinute_.Value;
                    }
                    else
                    {
                        error = true;
                    }
                    break;

                case TestTypeCodeType.FuelFlowmeterAccuracyTest:
                    if (test.EndDateHourMinute_ != null)
                    {
                        startTime = test.EndDateHourMinute_.Value;
                        endTime = test.EndDateHourMinute_.Value;
                    }
                    else
                    {
                        error = true;
                    }
                    break;

                case TestTypeCodeType.NoxConversionTest:
                    if (test.EndDateHourMinute_ != null)
                    {
                        startTime = test.EndDateHourMinute_.Value;
                        endTime = test.EndDateHourMinute_.Value;
                    }
                    else
                    {
                        error = true;
                    }
                    break;

                case TestTypeCodeType.PolynomialCoefficientsforO2DiluentorCO2DiluentMonitors:
                    if (test.EndDateHourMinute_ != null)
                    {
                        startTime = test.EndDateHourMinute_.Value;
                        endTime = test.EndDateHourMinute_.Value;
                    }
                    else
                    {
                        error = true;
                    }
                    break;

                default:
                    MessageRaising.RaiseMessage(SeverityLevel.Debug, UserDisplayLevel.None, "BOD-0069", string.Format("Software is not prepared to parse time for test type '{0}'.", test.TestTypeCode));
                    error = true;
                    break;
            }

            if (error)
            {
                MessageRaising.RaiseMessage(SeverityLevel.Critical, UserDisplayLevel.None, "BOD-0070", string.Format("Test type '{0}' required time field not found for test number '{1}'.", test.TestTypeCode, test.TestNumber));
            }
        }
        #endregion

        #region ICollection Members

        public void Add(HistoryQACertDoc item)
        {
            // SortedList.Add throws if a document with the same Key is already present.
            mMySortedList.Add(item.Key, item);
        }

        public void Clear()
        {
            mMySortedList.Clear();
        }

        public bool Contains(HistoryQACertDoc item)
        {
            // This is a linear search through the values, using the documents' equality.
            return mMySortedList.Values.Contains(item);
        }

        public void CopyTo(HistoryQACertDoc[] array, int arrayIndex)
        {
            mMySortedList.Values.CopyTo(array, arrayIndex);
        }

        public int Count
        {
            get { return mMySortedList.Values.Count; }
        }

        public bool IsReadOnly
        {
            get { return mMySortedList.Values.IsReadOnly; }
        }

        public bool Remove(HistoryQACertDoc item)
        {
            // Removal is by the item's Key, so any document with that key is removed, not only
            // this instance.
            return mMySortedList.Remove(item.Key);
        }

        #endregion

        #region IEnumerable<HistoryQACertDoc> Members

        public System.Collections.Generic.IEnumerator<HistoryQACertDoc> GetEnumerator()
        {
            return mMySortedList.Values.GetEnumerator();
        }

        #endregion

        #region IEnumerable Members

        public System.Collections.IEnumerator GetEnumerator1()
        {
            return mMySortedList.Values.GetEnumerator();
        }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return GetEnumerator1();
        }

        #endregion

        public enum QATestReturnOptions : int
        {
            ReturnAll = 0,
            ReturnEarliest = 1,
            ReturnLatest = 2,
        }
    }
}
