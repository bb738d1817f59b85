/*
 * Summarizes one QA and certification history document for lookup and ordering. The constructor
 * replaces a missing record date with MinValue and a blank name with the record id, then Parse
 * loads the content. XML content is converted to the JSON model and other content is read as JSON.
 * Parse then records the format, ORIS code, unit/stack/pipe ids, the span of test dates and
 * whether reference data is present. Key joins the record date and id, and both CompareTo forms
 * order documents by it, while GetTestSummaryData returns parsed summaries for one ORIS and unit.
 */
using System;
using System.Collections.Generic;
using Lantarel.Breeze.JsonQA;
using Lantarel.Common.General;

namespace Lantarel.Breeze.OfficialData
{

    public class HistoryQACertDoc : System.IComparable, IComparable<HistoryQACertDoc>
    {
        readonly System.Guid mRecordId;
        readonly string mDocName;
        HistoryDocFormatVersion mDocFormat;
        readonly System.DateTime mRecordDate;
        int mORIS;
        /// <summary>
        /// Filled only by a successful Parse and null otherwise. ContainsUSPID therefore needs a
        /// successful parse, since Array.IndexOf throws on a null array.
        /// </summary>
        string[] mUSPIDs;
        /// <summary>
        /// The span starts inverted, at MaxValue and MinValue, so the first dated test narrows it.
        /// A document with no dated tests keeps EarliestTestDate later than LatestTestDate.
        /// </summary>
        System.DateTime mFirstTestDateTime = System.DateTime.MaxValue;
        System.DateTime mLastTestDateTime = System.DateTime.MinValue;
        bool mHasReferenceData;
        
        /// <summary>
        /// Holds the parsed model, or null when loading failed; every Parse run assigns it at its
        /// end.
        /// </summary>
        public QualityAssuranceAndCert QACertData { get; private set; }

        internal HistoryQACertDoc(Guid recordId, string docName, DateTime? recordDate, string docContent)
        {
            mRecordId = recordId;
            if (recordDate.HasValue)
            {
                mRecordDate = recordDate.GetValueOrDefault();
            }
            else
            {
                mRecordDate = System.DateTime.MinValue;
            }
            mDocName = docName;
            if (string.IsNullOrWhiteSpace(mDocName))
            {
                // The record id's text also names the document in messages raised while loading.
                mDocName = recordId.ToString();
            }
            // Parse runs with error messages enabled. On failure the object is still built and
            // reports Unknown format.
            if (!Parse(mDocName, docContent, true))
            {
                mDocFormat = HistoryDocFormatVersion.Unknown;
            }
        }



        public Guid RecordId
        {
            get { return mRecordId; }
        }
        public DateTime RecordDate
        {
            get { return mRecordDate; }
        }
        public HistoryDocFormatVersion DocFormat
        {
            get { return mDocFormat; }
        }
        internal string Key
        {
            // The key is a fourteen-digit year-to-second stamp, a colon, then the record id.
            // String order therefore follows the record date, and the id breaks ties within the
            // same second. Undated documents use MinValue and sort before dated ones.
            get { return string.Format("{0:yyyyMMddHHmmss}:{1}", mRecordDate, mRecordId); }
        }
        public int ORIS
        {
            get { return mORIS; }
        }
        public string[] UnitStackPipeIDs
        {
            get { return mUSPIDs; }
        }
        public DateTime EarliestTestDate
        {
            get { return mFirstTestDateTime; }
        }
        public DateTime LatestTestDate
        {
            get { return mLastTestDateTime; }
        }
        public bool HasReferenceData
        {
            get { return mHasReferenceData; }
        }
        public bool ContainsUSPID(string uspID)
        {
            // The match is exact and case-sensitive against the ids gathered by Parse.
            return !(Array.IndexOf(mUSPIDs, uspID) == -1);
        }


        /// <summary>
        /// Loads the document content as XmlQACert (converted to ECMPS JSON) when it starts with '&lt;', otherwise as ECMPS JSON,
        /// then gathers the ORIS code, the unit/stack/pipe ids and the range of test dates.
        /// </summary>
        bool Parse(string docName, string docContent, bool raiseErrorMsgs)
        {
            bool returnVal;
            bool wasConvertedFromXml = false;

            // These are reset before loading, so a failed load leaves Unknown format and no
            // reference data.
            mDocFormat = HistoryDocFormatVersion.Unknown;
            mHasReferenceData = false;

            string testDocStr = (docContent == null) ? "" : docContent;
            string firstChar;
            QualityAssuranceAndCert theData = null;
            
            // Only the first character picks the route. Null or empty content, or whitespace
            // before '<', goes to the JSON loader.
            firstChar = testDocStr.Length > 0 ? testDocStr.Substring(0, 1) : "";
            if (firstChar == "<")
            {  //it is XML, should be XmlQACert
                returnVal = LoadDataFromXmlDoc(docName, docContent, out theData, raiseErrorMsgs);
                wasConvertedFromXml = true;

            }
            else
            {  //it should be an ECMPS JSON
                returnVal = LoadDataFromJsonDoc(docName, docContent, out theData, raiseErrorMsgs);


            }
          
            if (returnVal)
            {
                // Only schema V1_0 gets its own format, even when it arrived through the XML
                // conversion. Any other version is labelled by the route it came through.
                switch (theData.Version_)
                {
                    case QualityAssuranceAndCert.QASchemaVersionType_.V1_0:
                        mDocFormat = HistoryDocFormatVersion.ECMPS_Json_QA_v1_0_0;
                        break;
                    default:
                        if (wasConvertedFromXml)
                        {
                            mDocFormat = HistoryDocFormatVersion.ECMPS_Json_QA_ConvertedFromXml;
                        }
                        else
                        {
                            mDocFormat = HistoryDocFormatVersion.ECMPS_Json_QA_vUnknown;
                        }
                        break;
                }
                
                mORIS = Microsoft.VisualBasic.CompilerServices.Conversions.ToInteger(theData.OrisCode);
                List<string> usps = new List<string>();
                // Unit ids are gathered without duplicates, in first-seen order across test
                // summaries, certification events and extension exemptions.
                foreach (TestSummary tSummary in theData.TestSummaryData)
                {
                    if (!usps.Contains(tSummary.UnitId))
                    {
                        usps.Add(tSummary.UnitId);
                    }

                    switch (tSummary.TestTypeCode)
                    {
                        case TestTypeCodeType.ONLINE:  //6
                        case TestTypeCodeType.UNOONLINE:  //9

                            // An online test covers its whole quarter: the span runs from the
                            // quarter's first date to the last date-time of that quarter from
                            // CalendarRoutines.
                            if (tSummary.FirstDateInQuarter_.HasValue)
                            {
                                if (tSummary.FirstDateInQuarter_.Value < mFirstTestDateTime)
                                {
                                    mFirstTestDateTime = tSummary.FirstDateInQuarter_.Value;
                                }
                                if (CalendarRoutines.GetLastDateTimeInQuarter(tSummary.FirstDateInQuarter_.Value) > mLastTestDateTime)
                                {
                                    mLastTestDateTime = CalendarRoutines.GetLastDateTimeInQuarter(tSummary.FirstDateInQuarter_.Value);
                                }
                            }
                            break;

                        case TestTypeCodeType.OFFLINE:  //8
                            // Offline tests always mark reference data, even when neither hour is
                            // present.
                            mHasReferenceData = true;

                            if (tSummary.BeginDateHour_.HasValue)
                            {
                                if (tSummary.BeginDateHour_.Value < mFirstTestDateTime)
                                {
                                    mFirstTestDateTime = tSummary.BeginDateHour_.Value;
                                }
                            }
                            if (tSummary.EndDateHour_.HasValue)
                            {
                                if (tSummary.EndDateHour_.Value > mLastTestDateTime)
                                {
                                    mLastTestDateTime = tSummary.EndDateHour_.Value;
                                }
                            }
                            break;

                        case TestTypeCodeType.PEI:  //7
                        case TestTypeCodeType.ONOFFLINE:  //10
                        case TestTypeCodeType.RETEST:  //11
                        case TestTypeCodeType.AFC_LO:  //19
                            // These types carry only an end time, so that one value can move
                            // either end of the span.
                            if (tSummary.EndDateHourMinute_.HasValue)
                            {
                                if (tSummary.EndDateHourMinute_.Value > mLastTestDateTime)
                                {
                                    mLastTestDateTime = tSummary.EndDateHourMinute_.Value;
                                }
                                if (tSummary.EndDateHourMinute_.Value < mFirstTestDateTime)
                                {
                                    mFirstTestDateTime = tSummary.EndDateHourMinute_.Value;
                                }
                            }

                            // Of this group only PEI marks reference data.
                            if (tSummary.TestTypeCode == TestTypeCodeType.PEI)
                            {
                                mHasReferenceData = true;
                            }
                            else if (tSummary.TestTypeCode == TestTypeCodeType.ONOFFLINE)
                            {
                                if (tSummary.EndDateHourMinute_.HasValue)
                                {
                                    FuelFlowmeterAccuracy ffAccCert = null;
                                    // Only the first fuel flowmeter accuracy record is used, and
                                    // its reinstallation hour moves the span. When that hour is
                                    // missing MinValue is used, which pulls EarliestTestDate down
                                    // to MinValue.
                                    if (tSummary.FuelFlowmeterAccuracyData.Count > 0)
                                    {
                                        ffAccCert = tSummary.FuelFlowmeterAccuracyData[0];
                                    }
                                    if (!(ffAccCert == null))
                                    {
                                        System.DateTime testTime = ffAccCert.ReinstallationDateHour_ == null ? DateTime.MinValue : ffAccCert.ReinstallationDateHour_.GetValueOrDefault();
                                        if (testTime > mLastTestDateTime)
                                        {
                                            mLastTestDateTime = testTime;
                                        }
                                        if (testTime < mFirstTestDateTime)
                                        {
                                            mFirstTestDateTime = testTime;
                                        }
                                    }
                                }
                            }
                            break;

                        case TestTypeCodeType.GAS:  //1
                        case TestTypeCodeType.RATA:  //15
                        case TestTypeCodeType.MPC:  //22
                            // These types supply separate begin and end minutes, so the begin only
                            // lowers the start and the end only raises the finish.
                            if (tSummary.BeginDateHourMinute_.HasValue)
                            {
                                if (tSummary.BeginDateHourMinute_.Value < mFirstTestDateTime)
                                {
                                    mFirstTestDateTime = tSummary.BeginDateHourMinute_.Value;
                                }
                            }
                            if (tSummary.EndDateHourMinute_.HasValue)
                            {
                                if (tSummary.EndDateHourMinute_.Value > mLastTestDateTime)
                                {
                                    mLastTestDateTime = tSummary.EndDateHourMinute_.Value;
                                }
                            }

                            break;

                        // Other test types still contribute their unit id but no dates, and each
                        // one raises BOD-0086.
                        default:
                            MessageRaising.RaiseMessage(SeverityLevel.QaFatalLibraryBug, UserDisplayLevel.Normal, "BOD-0086", "Software is not prepared to parse time for test type '" + tSummary.TestTypeCode + "'.");
                            break;

                    }
                }
                foreach (QaCertificationEvent qaEvent in theData.CertificationEventData)
                {
                    if (!usps.Contains(qaEvent.UnitId))
                    {
                        usps.Add(qaEvent.UnitId);
                    }
                    // Each certification event adds only its unit id and raises BOD-0087; event
                    // times never affect the test date span.
                    MessageRaising.RaiseMessage(SeverityLevel.QaFatalLibraryBug, UserDisplayLevel.Normal, "BOD-0087", "Software is not prepared to parse times for qa event data.");
                }
                foreach (TestExtensionExemption tExt in theData.TestExtensionExemptionData)
                {
                    if (!usps.Contains(tExt.UnitId))
                    {
                        usps.Add(tExt.UnitId);
                    }
                    // Each extension or exemption adds only its unit id and raises BOD-0088, with
                    // no effect on the dates.
                    MessageRaising.RaiseMessage(SeverityLevel.QaFatalLibraryBug, UserDisplayLevel.Normal, "BOD-0088", "Software is not prepared to parse times for test exemption data.");
                }
                mUSPIDs = usps.ToArray();
            }
            // This is assigned on failure too, so QACertData becomes null when loading failed.
            QACertData = theData;
            return returnVal;
        }


        /// <summary>
        /// The JSON path deserializes through the wrapper and returns its raw data. On failure
        /// theData is null and the result is false.
        /// </summary>
        static bool LoadDataFromJsonDoc(string docName, string docContent, out QualityAssuranceAndCert theData, bool raiseErrorMsgs = true)
        {
            QualityAssuranceAndCertWrapper jsonWrap = new QualityAssuranceAndCertWrapper();
            bool returnVal;

            returnVal = jsonWrap.DeserializeFromString(docName, docContent, raiseErrorMsgs);
            if (returnVal)
            {
                theData = jsonWrap.RawQACertData;
                return returnVal;
            }
            else
            {
                theData = null;
                return false;
            }
        }
        /// <summary>
        /// The XML path needs two steps to succeed: reading the XML wrapper, then converting its
        /// raw data to the JSON model. If either fails, theData is null and the result is false.
        /// </summary>
        bool LoadDataFromXmlDoc(string docIdOrName, string docContent, out QualityAssuranceAndCert theData, bool raiseErrorMsgs = true)
        {
            XmlQACert.QACertWrapper wrapper = new XmlQACert.QACertWrapper();
            if (wrapper.ReadFromDoc(docIdOrName, docContent, raiseErrorMsgs))
            {
                if (Breeze.Shared.DocumentConversionFunctions.ConvertXmlQAToJsonQA(docIdOrName, wrapper.RawQACert, out theData))
                {
                    return true;
                }
            }

            theData = null;
            return false;
        }



        /// <summary>
        /// Returns a new list on every call, empty when nothing was parsed or the ORIS differs.
        /// Null and empty unit ids count as equal.
        /// </summary>
        public List<Lantarel.Breeze.JsonQA.TestSummary> GetTestSummaryData(int oris, string uspID)
        {
            List<Lantarel.Breeze.JsonQA.TestSummary> results = new List<Lantarel.Breeze.JsonQA.TestSummary>();
            QualityAssuranceAndCert qarq = this.QACertData;
            if (qarq == null)
            {
                return results;
            }
            if (qarq.OrisCode != oris)
            {
                return results;
            }
            foreach (TestSummary tSummary in qarq.TestSummaryData)
            {
                if ((tSummary.UnitId ?? "") == (uspID ?? ""))
                {
                    results.Add(tSummary);
                }
            }

            return results;            
        }

        /// <summary>
        /// A null argument sorts before this document. A string is compared with Key using a binary
        /// StrComp, and any other type throws ArgumentException with code BOD-0089.
        /// </summary>
        public int CompareTo1(object obj)
        {
            if (obj == null)
            {
                return 1;
            }

            if (obj is HistoryQACertDoc theOther)
            {
                return CompareTo(theOther);
            }
            else if (obj is string)
            {
                return Microsoft.VisualBasic.Strings.StrComp(this.Key, Microsoft.VisualBasic.CompilerServices.Conversions.ToString(obj), Microsoft.VisualBasic.CompareMethod.Binary);
            }
            else
            {
                throw new ArgumentException("Object is not a HistoryQACertDoc or string [BOD-0089]");
            }
        }
        int IComparable.CompareTo(object obj)
        {
            return CompareTo1(obj);
        }
        /// <summary>
        /// Ordering uses Key alone, so documents with the same record date to the second and the
        /// same id compare equal.
        /// </summary>
        public int CompareTo(HistoryQACertDoc other)
        {
            return this.Key.CompareTo(other.Key);
        }

    }
}
