/*
 * Converts a QA document that has already been read from XML into the object model used for JSON
 * output, walking the XML object tree from the root down and building a matching JSON object at
 * each level. ConvertXmlQAToJsonQA handles the root and hands each certification event, extension
 * or exemption, and test summary to a private converter. Each of those converters creates a fresh
 * JSON object, copies plain values, and turns codes, numeric strings, date strings and indicators
 * into typed values through the shared helpers at the end of the class. A single ok flag is passed
 * by ref through every level and is cleared whenever a fatal message is raised, while conversion
 * carries on. Spur kinds that are not converted are collected into a de-duplicated list and
 * reported once as a warning.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using Lantarel.Breeze.General;
using Lantarel.Common.General;

using XmlQA = Lantarel.Breeze.XmlQACert;
using JsonQA = Lantarel.Breeze.JsonQA;

namespace Lantarel.Breeze.Shared
{
    /// <summary>
    /// Contains member functions to convert between json and Xml documents.
    /// </summary>
    static class DocumentConversionFunctions
    {
        //
        // QA
        //
        // The root of a QA product is a QualityAssuranceAndCert element
        // There are three main types of child elements
        //   1) QACertificationEventData.
        //      This describes events that affect the qualification of the monitoring system.
        //   2) TestExtensionExemptionData
        //      QA Test Extensions and Exemptions
        //   3) TestSummaryData
        //      This is the biggest and most complex part of a QA document.
        //      It describes actual test records.
        //      (Test summary also has a large number of child spurs that represent the details of the tests)
        //
        #region Main functions
        #region "XML => JSON" functions

        /// <summary>
        /// Converts an entire QA Xml Document to an QA Json Document (which are .net objects (including JSON so it can be written out to JSON at the caller's leisure).
        /// </summary>
        /// <param name="docIdOrName">Document ID or name, used for error messages</param>
        /// <param name="xmlQAData">Breeeze QA Xml Document </param>
        /// <param name="jsonQAData">Output Breeze JSON format QA document</param>
        /// <returns>true there was no issue with the conversion</returns>
        internal static bool ConvertXmlQAToJsonQA(string docIdOrName, XmlQA.QualityAssuranceAndCert xmlQAData, out JsonQA.QualityAssuranceAndCert jsonQAData)
        {
            // The flag starts true and is only ever set to false, either here or inside a
            // converter that receives it by ref. One bad field therefore marks the whole document
            // as failed, but the walk does not stop, so every problem in the document is reported
            // in a single pass.
            bool ok = true;

            // The out parameter is assigned before any check, so callers always get a document
            // back, even when false is returned and some fields are still at their defaults.
            jsonQAData = new JsonQA.QualityAssuranceAndCert();

            //
            // Root level field ORISCode
            //
            Int32 oris;
            // Int32.TryParse rejects null, empty text, fractions and values beyond the Int32
            // range. For example, "3954" gives 3954, while "39A4" and "12.5" both fall to the
            // fatal branch.
            if(Int32.TryParse(xmlQAData.ORISCode, out oris))
            {
                jsonQAData.OrisCode = oris;
            }
            else
            {
                // On failure OrisCode keeps its default value and a fatal BZZ-0001 message names
                // the offending text. The rest of the document is still converted.
                MessageRaising.RaiseMessage(SeverityLevel.Fatal, "BZZ-0001",
                                            "Document '" + docIdOrName + "': ORIS Code '" + xmlQAData.ORISCode + "' is not an integer");
                // Clearing ok here is what makes the method return false. The certification,
                // extension and test loops below can also clear it, but none of them can set it
                // back to true.
                ok = false;
            }

            //
            // qacert_event elements go straight across (except reporting quarter which is missing @ qacert_event)
            //
            foreach (XmlQA.QACertificationEventData qaCertXmlQaEvent in xmlQAData.QACertificationEventData)
            {
                // ok is passed by ref, so an unmatched code inside the event clears the
                // document-wide flag. Only non-null results are added to the output list.
                JsonQA.QaCertificationEvent qaCert = ConvertXmlQACertificationEventData(docIdOrName, qaCertXmlQaEvent, ref ok);
                if (qaCert != null)
                {
                    jsonQAData.CertificationEventData.Add(qaCert);
                }
            }

            //
            // Test Extension Exemption elements go straight across
            //
            foreach(XmlQA.TestExtensionExemptionData testExtExempData in xmlQAData.TestExtensionExemptionData)
            {
                // Extensions and exemptions follow the same pattern as the certification events.
                // Their Year and Quarter are parsed as required values, so bad text there raises a
                // fatal message and clears ok.
                JsonQA.TestExtensionExemption jsonExtEempt = ConvertXmlTestExtensionExemptionData(docIdOrName, testExtExempData, ref ok);
                if(jsonExtEempt != null)
                {
                    jsonQAData.TestExtensionExemptionData.Add(jsonExtEempt);
                }
            }

            //
            // convert the list of TestSummaryData. Keep track of the TestData that cannot be converted
            //
            List<string> unconvertedTestDescriptions = new List<string>();
            foreach (XmlQA.TestSummaryData xmlQATest in xmlQAData.TestSummaryData)
            {
                // This calls the private overload that accepts the shared list. The public
                // overload would create its own list and raise a warning per summary instead.
                JsonQA.TestSummary jsonQATest = ConvertXmlTestSummary(docIdOrName, xmlQATest, unconvertedTestDescriptions, ref ok);
                if (jsonQATest != null)
                {
                    jsonQAData.TestSummaryData.Add(jsonQATest);
                }
            }

            //
            // If any child spurs cannot be converted, just say so for the whole document
            //
            if (unconvertedTestDescriptions.Count != 0)
            {
                // The descriptions are joined in the order they were first seen. For example,
                // ["HgSummaryData", "UnitDefaultTestData"] becomes "HgSummaryData,
                // UnitDefaultTestData".
                string strUnconvertedTestDescriptions = string.Join(", ", unconvertedTestDescriptions.ToArray());
                // This is a warning, not a fatal message, and ok is left untouched, so skipped
                // spurs alone never make the conversion return false.
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BZZ-0005",
                                            "Document '" + docIdOrName + "': Will not convert " + strUnconvertedTestDescriptions + " from xml to json");
            }

            // Returns false only if some fatal message was raised at any depth of the tree.
            return ok;
        }

        /// <summary>
        /// Gets a Json test summary representing the correllary of a Breeze Xml test summary.
        /// All of the data in the xml test summary will be represented in the json test summary.
        /// </summary>
        /// <param name="docIdOrName">Document ID or name, used for error messages</param>
        /// <param name="xmlQATest">Breeeze QA Xml format test summary</param>
        /// <param name="jsonQATest">Output json object test summary</param>
        /// <returns>true there was no issue with the conversion</returns>
        public static bool ConvertXmlTestSummary(string docIdOrName, XmlQA.TestSummaryData xmlQATest, out JsonQA.TestSummary jsonQATest)
        {
            // This is the single-test entry point: it runs the same conversion as the document
            // path, but with its own ok flag and its own list of unconverted descriptions.
            bool ok = true;
            List<string> unconvertedTestDescriptions = new List<string>();

            // The private overload shown constructs and returns a new object, so the out value is
            // filled even when ok comes back false.
            jsonQATest = ConvertXmlTestSummary(docIdOrName, xmlQATest, unconvertedTestDescriptions, ref ok);

            //
            // If any child spur cannot be converted, just say so for the test summary
            //
            if (unconvertedTestDescriptions.Count != 0)
            {
                string strUnconvertedTestDescriptions = string.Join(", ", unconvertedTestDescriptions.ToArray());
                // The message code BZZ-0015 sets this per-test report apart from the
                // document-level BZZ-0005 report raised by ConvertXmlQAToJsonQA.
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BZZ-0015",
                                            "Document '" + docIdOrName + "': Will not convert " + strUnconvertedTestDescriptions + " from xml to json");
            }
            return ok;
        }
        #endregion "XML => JSON" functions
        #endregion

        #region =========================================================================================================== 
        #region "Convert each type of xml spur" functions (almost) Private          
        /// <summary>
        /// Copies the summary's scalar fields, then sorts each entry of the mixed Items collection
        /// by its runtime type into the matching JSON list, and finally converts the three typed
        /// child lists. Spur kinds it cannot convert are recorded in unconvertedTestDescriptions
        /// rather than raised here, so the caller decides how and when to report them.
        /// </summary>
        private static JsonQA.TestSummary ConvertXmlTestSummary(string docIdOrName, XmlQA.TestSummaryData xmlQATest, List<string> unconvertedTestDescriptions, ref bool ok)
        {
            JsonQA.TestSummary jsonQATest = new JsonQA.TestSummary();
            // The minute-precision begin value takes precedence. The hour-only value is copied
            // only when the minute value is absent, so at most one of the pair is set. For
            // example, a test with only BeginDateHour_ ends up with BeginDateHourMinute_ null and
            // BeginDateHour_ filled.
            jsonQATest.BeginDateHourMinute_ = xmlQATest.BeginDateTime_;
            if(!jsonQATest.BeginDateHourMinute_.HasValue)
            {
                jsonQATest.BeginDateHour_ = xmlQATest.BeginDateHour_;
            }
            // End times follow the same rule as the begin times: the hour-only field is used only
            // when the minute-precision value has no value.
            jsonQATest.EndDateHourMinute_ = xmlQATest.EndDateTime_;
            if (!jsonQATest.EndDateHourMinute_.HasValue)
            {
                jsonQATest.EndDateHour_ = xmlQATest.EndDateHour_;
            }
            jsonQATest.ComponentId = xmlQATest.ComponentID;
            // Indicators that are neither Item0 nor Item1 become Unknown; this never raises a
            // message.
            jsonQATest.GracePeriodIndicator = ConvertTristateIndicator(xmlQATest.GracePeriodIndicator);
            // Every code goes through the attribute-based lookup. A code that matches no target
            // member raises fatal BZZ-0016, clears ok and leaves the field at the target enum's
            // default value.
            jsonQATest.InjectionProtocolCode = ConvertCodeUsingEnumMember<JsonQA.InjectionProtocolCodeType>(docIdOrName, "InjectionProtocolCode", xmlQATest.InjectionProtocolCode, ref ok);
            jsonQATest.MonitoringSystemId = xmlQATest.MonitoringSystemID;
            jsonQATest.SpanScaleCode = ConvertCodeUsingEnumMember<JsonQA.SpanScaleCodeType>(docIdOrName, "SpanScaleCode", xmlQATest.SpanScaleCode, ref ok);
            // USPID is a choice element: USPIDElementName records which identifier it holds.
            // StackPipeId receives it only for StackPipeID, and UnitId (below) only for UnitID, so
            // the other one stays null. Certification events make the same split by inspecting the
            // identifier text instead.
            jsonQATest.StackPipeId = (xmlQATest.USPIDElementName == XmlQA.USPIDChoiceType.StackPipeID ? xmlQATest.USPID : null);
            jsonQATest.TestComment = xmlQATest.TestComment;
            jsonQATest.TestDescription = xmlQATest.TestDescription;
            jsonQATest.TestNumber = xmlQATest.TestNumber;
            jsonQATest.TestReasonCode = ConvertCodeUsingEnumMember<JsonQA.TestReasonCodeType>(docIdOrName, "TestReasonCode", xmlQATest.TestReasonCode, ref ok);
            jsonQATest.TestResultCode = ConvertCodeUsingEnumMember<JsonQA.TestSummaryTestResultCodeType>(docIdOrName, "TestResultCode", xmlQATest.TestResultCode, ref ok);
            jsonQATest.TestTypeCode = ConvertCodeUsingEnumMember<JsonQA.TestTypeCodeType>(docIdOrName, "TestTypeCode", xmlQATest.TestTypeCode, ref ok);
            jsonQATest.UnitId = (xmlQATest.USPIDElementName == XmlQA.USPIDChoiceType.UnitID ? xmlQATest.USPID : null);
            // Year and Quarter are parsed with required false, so missing or non-numeric text
            // silently becomes null without touching ok. Extensions and exemptions, by contrast,
            // treat these as required.
            jsonQATest.Year = ConvertStringToInt(docIdOrName, "Year", xmlQATest.Year, false, ref ok);
            jsonQATest.Quarter = ConvertStringToInt(docIdOrName, "Quarter", xmlQATest.Quarter, false, ref ok);

            //
            // For each item in the TestSummaryType, determine the actual spur type and call the appropriate conversion function.
            // Unfortunately there's no other way to do this except to figure out what kind of object is being presnted.
            //
            foreach (var item in xmlQATest.Items)
            {
                XmlQA.AppECorrelationTestSummaryData xmlAppECorrelationTest = item as XmlQA.AppECorrelationTestSummaryData;
                if (xmlAppECorrelationTest != null)
                {
                    // Each branch converts the item with ok passed by ref and appends it to the
                    // list of the same kind. Several branches may fire across the loop, so a test
                    // can hold items of several kinds at once.
                    jsonQATest.AppendixECorrelationTestSummaryData.Add(ConvertXmlAppECorrelationTestSummaryData(docIdOrName, xmlAppECorrelationTest, ref ok));
                    continue;
                }
                XmlQA.CalibrationInjectionData xmlCalInjection = item as XmlQA.CalibrationInjectionData;
                if (xmlCalInjection != null)
                {
                    // Calibration injections parse both of their injection dates with
                    // ConvertStringToDate, so only the date part of each reaches the JSON object.
                    jsonQATest.CalibrationInjectionData.Add(ConvertCalibrationInjectionData(docIdOrName, xmlCalInjection, ref ok));
                    continue;
                }
         
                XmlQA.CycleTimeSummaryData xmlCycleTimeSum = item as XmlQA.CycleTimeSummaryData;
                if (xmlCycleTimeSum != null)
                {
                    jsonQATest.CycleTimeSummaryData.Add(ConvertXmlCycleTimeSummaryData(docIdOrName, xmlCycleTimeSum, ref ok));
                    continue;
                }
                XmlQA.FlowToLoadCheckData xmlFlowToLoadCheck = item as XmlQA.FlowToLoadCheckData;
                if (xmlFlowToLoadCheck != null)
                {
                    // Flow-to-load checks and references are handled separately; each has its own
                    // converter and its own target list.
                    jsonQATest.FlowToLoadCheckData.Add(ConvertFlowToLoadCheckData(docIdOrName, xmlFlowToLoadCheck, ref ok));
                    continue;
                }
                XmlQA.FlowToLoadReferenceData xmlFlowToLoadRef = item as XmlQA.FlowToLoadReferenceData;
                if (xmlFlowToLoadRef != null)
                {
                    jsonQATest.FlowToLoadReferenceData.Add(ConvertFlowToLoadReferenceData(docIdOrName, xmlFlowToLoadRef, ref ok));
                    continue;
                }

                XmlQA.FuelFlowmeterAccuracyData xmlFuelFlowmeterAccuracy = item as XmlQA.FuelFlowmeterAccuracyData;
                if (xmlFuelFlowmeterAccuracy != null)
                {
                    jsonQATest.FuelFlowmeterAccuracyData.Add(ConvertFuelFlowmeterAccuracyData(docIdOrName, xmlFuelFlowmeterAccuracy, ref ok));
                    continue;
                }

                XmlQA.FuelFlowToLoadBaselineData xmlFuelFlowToLoadBaseline = item as XmlQA.FuelFlowToLoadBaselineData;
                if (xmlFuelFlowToLoadBaseline != null)
                {
                    jsonQATest.FuelFlowToLoadBaselineData.Add(ConvertFuelFlowToLoadBaselineData(docIdOrName, xmlFuelFlowToLoadBaseline, ref ok));
                    continue;
                }

                XmlQA.FuelFlowToLoadTestData xmlFuelFlowToLoadTest = item as XmlQA.FuelFlowToLoadTestData;
                if (xmlFuelFlowToLoadTest != null)
                {
                    // The fuel flow-to-load test item is converted into a FuelFlowToLoadCheck
                    // object and stored in the FuelFlowToLoadTestData list.
                    jsonQATest.FuelFlowToLoadTestData.Add(ConvertFuelFlowToLoadTestData(docIdOrName, xmlFuelFlowToLoadTest, ref ok));
                    continue;
                }

                XmlQA.HgSummaryData xmlHgSummaryData = item as XmlQA.HgSummaryData;
                if (xmlHgSummaryData != null)
                {
                    // Mercury summary items are not converted: their contents are dropped, and
                    // only the name is recorded so that the caller's warning mentions them.
                    // Several such items still add just one entry.
                    AddToList(unconvertedTestDescriptions, "HgSummaryData");
                    continue;
                }

                XmlQA.LinearitySummaryData xmlLinearitySummary = item as XmlQA.LinearitySummaryData;
                if (xmlLinearitySummary != null)
                {
                    // Linearity summaries carry their own injection list, which is converted one
                    // level further down.
                    jsonQATest.LinearitySummaryData.Add(ConvertLinearitySummaryData(docIdOrName, xmlLinearitySummary, ref ok));
                    continue;
                }

                XmlQA.OnlineOfflineCalibrationData xmlOnlineOffline = item as XmlQA.OnlineOfflineCalibrationData;
                if (xmlOnlineOffline != null)
                {
                    jsonQATest.OnlineOfflineCalibrationData.Add(ConvertOnlineOfflineCalibrationData(docIdOrName, xmlOnlineOffline, ref ok));
                    continue;
                }

                XmlQA.RATAData xmlRataData = item as XmlQA.RATAData;
                if(xmlRataData != null)
                {
                    // RATA items start the deepest chain in this class: summary, then run, then
                    // flow run, then traverse, with ok threaded through every level.
                    jsonQATest.RataData.Add(ConvertRataData(docIdOrName, xmlRataData, ref ok));
                    continue;
                }

                XmlQA.TransmitterTransducerData xmlTransmitterTransducer = item as XmlQA.TransmitterTransducerData;
                if (xmlTransmitterTransducer != null)
                {
                    jsonQATest.TransmitterTransducerData.Add(ConvertTransmitterTransducerData(docIdOrName, xmlTransmitterTransducer, ref ok));
                    continue;
                }

                XmlQA.UnitDefaultTestData xmlUnitDefaultData = item as XmlQA.UnitDefaultTestData;
                if (xmlUnitDefaultData != null)
                {
                    // Unit default test items are dropped in the same way as the mercury
                    // summaries, leaving a single description for the warning.
                    AddToList(unconvertedTestDescriptions, "UnitDefaultTestData");
                    continue;
                }

                // The text of this label, including the BZZ-0004 code, only appears inside the
                // joined warning; no separate message is raised, and ok is not cleared.
                AddToList(unconvertedTestDescriptions, "ERROR-other unidentified data [BZZ-0004]");
            }

            // These three child lists are typed collections outside Items, so each entry is
            // converted directly without any type test.
            foreach (XmlQA.AirEmissionTestingData xmlAirEmissionTestingData in xmlQATest.AirEmissionTestingData)
            {
                jsonQATest.AirEmissionTestingData.Add(ConvertAirEmissionTestingData(docIdOrName, xmlAirEmissionTestingData, ref ok));
            }

            foreach (XmlQA.ProtocolGasData xmlProtocolGasData in xmlQATest.ProtocolGasData)
            {
                jsonQATest.ProtocolGasData.Add(ConvertProtocolGasData(docIdOrName, xmlProtocolGasData, ref ok));
            }

            foreach (XmlQA.TestQualificationData xmlTestQualificationData in xmlQATest.TestQualificationData)
            {
                jsonQATest.TestQualificationData.Add(ConvertTestQualificationData(docIdOrName, xmlTestQualificationData, ref ok));
            }

            // The object is returned even if some children failed; failures show only through ok
            // and the messages raised.
            return jsonQATest;
        }
        #endregion

        #region "TestSummary child spur ConvertFuelFlowmeterAccuracyData"
        /// <summary>
        /// The accuracy values arrive as strings and are parsed as optional decimals, so
        /// non-numeric text becomes null without any message. The test method code uses the
        /// attribute lookup and can clear ok.
        /// </summary>
        private static JsonQA.FuelFlowmeterAccuracy ConvertFuelFlowmeterAccuracyData(string docIdOrName, XmlQA.FuelFlowmeterAccuracyData xmlTestData, ref bool ok)
        {
            JsonQA.FuelFlowmeterAccuracy jsonTestData = new JsonQA.FuelFlowmeterAccuracy();
            jsonTestData.AccuracyTestMethodCode = ConvertCodeUsingEnumMember<JsonQA.AccuracyTestMethodCodeType>(docIdOrName, "AccuracyTestMethodCode", xmlTestData.AccuracyTestMethodCode, ref ok);
            jsonTestData.HighFuelAccuracy = ConvertStringToDecimal(docIdOrName, "HighFuelAccuracy", xmlTestData.HighFuelAccuracy, false, ref ok);
            jsonTestData.LowFuelAccuracy = ConvertStringToDecimal(docIdOrName, "LowFuelAccuracy", xmlTestData.LowFuelAccuracy, false, ref ok);
            jsonTestData.MidFuelAccuracy = ConvertStringToDecimal(docIdOrName, "MidFuelAccuracy", xmlTestData.MidFuelAccuracy, false, ref ok);
            // The reinstallation value is copied as it stands, with no parsing.
            jsonTestData.ReinstallationDateHour_ = xmlTestData.ReinstallationDateHour_;
            return jsonTestData;
        }
        #endregion

        #region "TestSummary child spur ConvertFuelFlowToLoadBaselineData"
        /// <summary>
        /// Values whose names end in an underscore are copied straight across, while the hour
        /// counts and the integer-valued load and heat rate are explicitly cast to int?, so a
        /// missing value stays null rather than becoming 0.
        /// </summary>
        private static JsonQA.FuelFlowToLoadBaseline ConvertFuelFlowToLoadBaselineData(string docIdOrName, XmlQA.FuelFlowToLoadBaselineData xmlTestData, ref bool ok)
        {
            JsonQA.FuelFlowToLoadBaseline jsonTestData = new JsonQA.FuelFlowToLoadBaseline();
            jsonTestData.AccuracyTestNumber = xmlTestData.AccuracyTestNumber;
            jsonTestData.AverageFuelFlowRate = xmlTestData.AverageFuelFlowRate_;
            jsonTestData.AverageHourlyHeatInputRate = xmlTestData.AverageHourlyHeatInputRate_;
            jsonTestData.AverageLoad = xmlTestData.AverageLoad_.HasValue ? (int?)xmlTestData.AverageLoad_ : null;
            jsonTestData.BaselineFuelFlowToLoadRatio = xmlTestData.BaselineFuelFlowToLoadRatio_;
            jsonTestData.BaselineGhr = xmlTestData.BaselineGHR_.HasValue ? (int?)xmlTestData.BaselineGHR_ : null;
            jsonTestData.FuelFlowToLoadUnitsOfMeasureCode = ConvertCodeUsingEnumMember<JsonQA.FuelFlowToLoadBaselineUnitsOfMeasureCodeType>(docIdOrName, "FuelFlowToLoadUnitsOfMeasureCode", xmlTestData.FuelFlowToLoadUOMCode, ref ok);
            // The label passed here only appears in the text of a fatal message, so it does not
            // affect which member is matched.
            jsonTestData.GhrUnitsOfMeasureCode = ConvertCodeUsingEnumMember<JsonQA.GHRUnitsOfMeasureCodeType>(docIdOrName, "GHRUnitsOfMeasureCodeType", xmlTestData.GHRUnitsOfMeasureCode, ref ok);
            jsonTestData.NumberOfHoursExcludedCofiring = xmlTestData.NumberOfHoursExcludedCofiring_.HasValue ? (int?)xmlTestData.NumberOfHoursExcludedCofiring_ : null;
            jsonTestData.NumberOfHoursExcludedLowRange = xmlTestData.NumberOfHoursExcludedLowRange_.HasValue ? (int?)xmlTestData.NumberOfHoursExcludedLowRange_ : null;
            jsonTestData.NumberOfHoursExcludedRamping = xmlTestData.NumberOfHoursExcludedRamping_.HasValue ? (int?)xmlTestData.NumberOfHoursExcludedRamping_ : null;
            jsonTestData.PeiTestNumber = xmlTestData.PEITestNumber;
            return jsonTestData;
        }
        #endregion

        #region "TestSummary child spur ConvertFuelFlowToLoadTestData"
        /// <summary>
        /// The XML test item is mapped onto the JSON FuelFlowToLoadCheck type. The hour counts keep
        /// null when absent, and only the test basis code can clear ok.
        /// </summary>
        private static JsonQA.FuelFlowToLoadCheck ConvertFuelFlowToLoadTestData(string docIdOrName, XmlQA.FuelFlowToLoadTestData xmlTestData, ref bool ok)
        {
            JsonQA.FuelFlowToLoadCheck jsonTestData = new JsonQA.FuelFlowToLoadCheck();
            jsonTestData.AverageDifference = xmlTestData.AverageDifference_;
            jsonTestData.NumberOfHoursExcludedCofiring = xmlTestData.NumberOfHoursExcludedCofiring_.HasValue ? (int?)xmlTestData.NumberOfHoursExcludedCofiring_ : null;
            jsonTestData.NumberOfHoursExcludedLowRange = xmlTestData.NumberOfHoursExcludedLowRange_.HasValue ? (int?)xmlTestData.NumberOfHoursExcludedLowRange_ : null;
            jsonTestData.NumberOfHoursExcludedRamping = xmlTestData.NumberOfHoursExcludedRamping_.HasValue ? (int?)xmlTestData.NumberOfHoursExcludedRamping_ : null;
            jsonTestData.NumberOfHoursUsed = xmlTestData.NumberOfHoursUsed_.HasValue ? (int?)xmlTestData.NumberOfHoursUsed_ : null;
            jsonTestData.TestBasisCode = ConvertCodeUsingEnumMember<JsonQA.TestBasisCodeType>(docIdOrName, "TestBasisCode", xmlTestData.TestBasisCode, ref ok);
            return jsonTestData;
        }
        #endregion

        #region "TestSummary child spur ConvertTransmitterTransducerData"
        /// <summary>
        /// The three accuracy levels each pair an optional decimal parse with a spec code lookup.
        /// Only the code lookups can clear ok; an unparseable accuracy simply becomes null.
        /// </summary>
        private static JsonQA.TransmitterTransducer ConvertTransmitterTransducerData(string docIdOrName, XmlQA.TransmitterTransducerData xmlTestData, ref bool ok)
        {
            JsonQA.TransmitterTransducer jsonTestData = new JsonQA.TransmitterTransducer();
            jsonTestData.HighLevelAccuracy = ConvertStringToDecimal(docIdOrName, "HighLevelAccuracy", xmlTestData.HighLevelAccuracy, false, ref ok);
            jsonTestData.HighLevelAccuracySpecCode = ConvertCodeUsingEnumMember<JsonQA.AccuracyMethodCodeType>(docIdOrName, "HighLevelAccuracySpecCode", xmlTestData.HighLevelAccuracySpecCode, ref ok);
            jsonTestData.LowLevelAccuracy = ConvertStringToDecimal(docIdOrName, "LowLevelAccuracy", xmlTestData.LowLevelAccuracy, false, ref ok);
            jsonTestData.LowLevelAccuracySpecCode = ConvertCodeUsingEnumMember<JsonQA.AccuracyMethodCodeType>(docIdOrName, "LowLevelAccuracySpecCode", xmlTestData.LowLevelAccuracySpecCode, ref ok);
            jsonTestData.MidLevelAccuracy = ConvertStringToDecimal(docIdOrName, "MidLevelAccuracy", xmlTestData.MidLevelAccuracy, false, ref ok);
            jsonTestData.MidLevelAccuracySpecCode = ConvertCodeUsingEnumMember<JsonQA.AccuracyMethodCodeType>(docIdOrName, "MidLevelAccuracySpecCode", xmlTestData.MidLevelAccuracySpecCode, ref ok);
            return jsonTestData;
        }
        #endregion

        #region "TestSummary child spur ConvertRataData"
        /// <summary>
        /// The RATA scalars are copied, the frequency code is mapped, and then each summary is
        /// converted in order, so the order of the output list matches the input.
        /// </summary>
        private static JsonQA.Rata ConvertRataData(string docIdOrName, XmlQA.RATAData xmlTestData, ref bool ok)
        {
            JsonQA.Rata jsonTestData = new JsonQA.Rata();
            jsonTestData.NumberOfLoadLevels = xmlTestData.NumberOfLoadLevels_;
            jsonTestData.OverallBiasAdjustmentFactor = xmlTestData.OverallBiasAdjustmentFactor_;
            jsonTestData.RataFrequencyCode = ConvertCodeUsingEnumMember<JsonQA.RATAFrequencyCodeType>(docIdOrName, "RATAFrequencyCode", xmlTestData.RATAFrequencyCode, ref ok);
            jsonTestData.RelativeAccuracy = xmlTestData.RelativeAccuracy_;

            foreach (XmlQA.RATASummaryData xmlRataSummaryData in xmlTestData.RATASummaryData)
            {
                jsonTestData.RataSummaryData.Add(ConvertRataSummaryData(docIdOrName, xmlRataSummaryData, ref ok));
            }

            return jsonTestData;
        }
        #endregion

        #region "RataSummaryData" ConvertRataSummaryData
        /// <summary>
        /// The "(RATASummaryData)" prefix in the label tells this APS code apart from other APS
        /// codes in failure messages. All other numeric values are copied without parsing.
        /// </summary>
        private static JsonQA.RataSummary ConvertRataSummaryData(string docIdOrName, XmlQA.RATASummaryData xmlTestData, ref bool ok)
        {
            JsonQA.RataSummary jsonTestData = new JsonQA.RataSummary();
            jsonTestData.ApsCode = ConvertCodeUsingEnumMember<JsonQA.APSCodeType>(docIdOrName, "(RATASummaryData)APSCode", xmlTestData.APSCode, ref ok);
            jsonTestData.ApsIndicator = ConvertTristateIndicator(xmlTestData.APSIndicator);
            jsonTestData.AverageGrossUnitLoad = xmlTestData.AverageGrossUnitLoad_;
            jsonTestData.BiasAdjustmentFactor = xmlTestData.BiasAdjustmentFactor_;
            jsonTestData.CalculatedWaf = xmlTestData.CalculatedWAF_;
            jsonTestData.CO2OrO2ReferenceMethodCode = ConvertCodeUsingEnumMember<JsonQA.CO2OrO2ReferenceMethodCodeType>(docIdOrName, "CO2OrO2ReferenceMethodCode", xmlTestData.CO2OrO2ReferenceMethodCode, ref ok);
            jsonTestData.ConfidenceCoefficient = xmlTestData.ConfidenceCoefficient_;
            jsonTestData.DefaultWaf = xmlTestData.DefaultWAF_;
            jsonTestData.MeanCemValue = xmlTestData.MeanCEMValue_;
            jsonTestData.MeanDifference = xmlTestData.MeanDifference_;
            jsonTestData.MeanRataReferenceValue = xmlTestData.MeanRATAReferenceValue_;
            jsonTestData.NumberOfTraversePoints = xmlTestData.NumberOfTraversePoints_;
            jsonTestData.OperatingLevelCode = ConvertCodeUsingEnumMember<JsonQA.OperatingLevelCodeType>(docIdOrName, "OperatingLevelCode", xmlTestData.OperatingLevelCode, ref ok);
            jsonTestData.ReferenceMethodCode = ConvertCodeUsingEnumMember<JsonQA.RefMethodCodeType>(docIdOrName, "ReferenceMethodCode", xmlTestData.ReferenceMethodCode, ref ok);
            jsonTestData.RelativeAccuracy = xmlTestData.RelativeAccuracy_;
            jsonTestData.StackArea = xmlTestData.StackArea_;
            jsonTestData.StackDiameter = xmlTestData.StackDiameter_;
            jsonTestData.StandardDeviationDifference = xmlTestData.StandardDeviationDifference_;
            jsonTestData.TValue = xmlTestData.TValue_;

            // Each run is converted with the same ok flag, so a bad run status code deep in the
            // tree still fails the whole document.
            foreach (XmlQA.RATARunData xmlRataRun in xmlTestData.RATARunData)
            {
                jsonTestData.RataRunData.Add(ConvertRataRunData(docIdOrName, xmlRataRun, ref ok));
            }

            return jsonTestData;
        }
        #endregion

        #region "RataSummaryData" ConvertRataRunData
        /// <summary>
        /// The begin and end hours and minutes are held as strings and parsed as optional integers,
        /// so text such as "07" gives 7 and non-numeric text gives null silently. The "(RataRun)"
        /// prefix only labels messages.
        /// </summary>
        private static JsonQA.RataRun ConvertRataRunData(string docIdOrName, XmlQA.RATARunData xmlTestData, ref bool ok)
        {
            JsonQA.RataRun jsonTestData = new JsonQA.RataRun();
            jsonTestData.BeginDate = xmlTestData.BeginDate;
            jsonTestData.BeginHour = ConvertStringToInt(docIdOrName, "(RataRun)BeginHour", xmlTestData.BeginHour, false, ref ok);
            jsonTestData.BeginMinute = ConvertStringToInt(docIdOrName, "(RataRun)BeginMinute", xmlTestData.BeginMinute, false, ref ok);
            jsonTestData.CemValue = xmlTestData.CemValue_;
            jsonTestData.EndDate = xmlTestData.EndDate;
            jsonTestData.EndHour = ConvertStringToInt(docIdOrName, "(RataRun)EndHour", xmlTestData.EndHour, false, ref ok);
            jsonTestData.EndMinute = ConvertStringToInt(docIdOrName, "(RataRun)EndMinute", xmlTestData.EndMinute, false, ref ok);
            jsonTestData.GrossUnitLoad = xmlTestData.GrossUnitLoad_;
            jsonTestData.RataReferenceValue = xmlTestData.RATAReferenceValue_;
            jsonTestData.RunNumber = xmlTestData.RunNumber;
            jsonTestData.RunStatusCode = ConvertCodeUsingEnumMember<JsonQA.RunStatusCodeType>(docIdOrName, "RunStatusCode", xmlTestData.RunStatusCode, ref ok);

            // FlowRATARunData is a single optional element, while the JSON side holds a list, so
            // the list ends up with either zero entries or one.
            if (xmlTestData.FlowRATARunData != null)
            {
                jsonTestData.FlowRataRunData.Add(ConvertFlowRataRunData(docIdOrName, xmlTestData.FlowRATARunData, ref ok));
            }

            return jsonTestData;
        }
        #endregion

        #region "Rata Run" ConvertFlowRataRunData
        /// <summary>
        /// The flow run values are copied one to one. Only the nested traverse conversion below can
        /// involve ok, through its code lookups.
        /// </summary>
        private static JsonQA.FlowRataRun ConvertFlowRataRunData(string docIdOrName, XmlQA.FlowRATARunData xmlTestData, ref bool ok)
        {
            JsonQA.FlowRataRun jsonTestData = new JsonQA.FlowRataRun();
            jsonTestData.AverageStackFlowRate = xmlTestData.AverageStackFlowRate_;
            // The source property is named AvgVelocityWithoutWallEffects_, while the target uses
            // the full spelled-out name; the value itself is copied unchanged.
            jsonTestData.AverageVelocityWithoutWallEffects = xmlTestData.AvgVelocityWithoutWallEffects_;
            jsonTestData.AverageVelocityWithWallEffects = xmlTestData.AverageVelocityWithWallEffects_;
            jsonTestData.BarometricPressure = xmlTestData.BarometricPressure_;
            jsonTestData.CalculatedWaf = xmlTestData.CalculatedWAF_;
            jsonTestData.DryMolecularWeight = xmlTestData.DryMolecularWeight_;
            jsonTestData.NumberOfTraversePoints = xmlTestData.NumberOfTraversePoints_;
            jsonTestData.PercentCO2 = xmlTestData.PercentCO2_;
            jsonTestData.PercentMoisture = xmlTestData.PercentMoisture_;
            jsonTestData.PercentO2 = xmlTestData.PercentO2_;
            jsonTestData.StaticStackPressure = xmlTestData.StaticStackPressure_;
            jsonTestData.WetMolecularWeight = xmlTestData.WetMolecularWeight_;

            // The traverse points are converted in input order into RataTraverseData.
            foreach (XmlQA.RATATraverseData xmlTraverseData in xmlTestData.RATATraverseData)
            {
                jsonTestData.RataTraverseData.Add(ConvertRataTraverseData(docIdOrName, xmlTraverseData, ref ok));
            }

            return jsonTestData;
        }
        #endregion

        #region "RataTraverse" ConvertRataTraverseData
        /// <summary>
        /// The traverse point's numeric values are copied directly. The pressure measure code and
        /// probe type code go through the lookup and can clear ok, while PointUsedIndicator maps to
        /// Unknown when it is neither Item0 nor Item1.
        /// </summary>
        private static JsonQA.RataTraverse ConvertRataTraverseData(string docIdOrName, XmlQA.RATATraverseData xmlTestData, ref bool ok)
        {
            JsonQA.RataTraverse jsonTestData = new JsonQA.RataTraverse();
            jsonTestData.AverageSquareVelocityDifferencePressure = xmlTestData.AvgSquareVelDiffPressure_;
            jsonTestData.AverageVelocityDifferencePressure = xmlTestData.AvgVelDiffPressure_;
            jsonTestData.CalculatedVelocity = xmlTestData.CalculatedVelocity_;
            jsonTestData.LastProbeDate = xmlTestData.LastProbeDate_;
            jsonTestData.MethodTraversePointId = xmlTestData.MethodTraversePointID;
            jsonTestData.NumberWallEffectsPoints = xmlTestData.NumberWallEffectsPoints_;
            jsonTestData.PitchAngle = xmlTestData.PitchAngle_;
            jsonTestData.PointUsedIndicator = ConvertTristateIndicator(xmlTestData.PointUsedIndicator);
            jsonTestData.PressureMeasureCode = ConvertCodeUsingEnumMember<JsonQA.PressureMeasureCodeType>(docIdOrName, "PressureMeasureCode", xmlTestData.PressureMeasureCode, ref ok);
            jsonTestData.ProbeId = xmlTestData.ProbeID;
            jsonTestData.ProbeTypeCode = ConvertCodeUsingEnumMember<JsonQA.ProbeTypeCodeType>(docIdOrName, "ProbeTypeCode", xmlTestData.ProbeTypeCode, ref ok);
            jsonTestData.ReplacementVelocity = xmlTestData.ReplacementVelocity_;
            jsonTestData.TStackTemperature = xmlTestData.TStackTemperature_;
            jsonTestData.VelocityCalibrationCoefficient = xmlTestData.VelocityCalibrationCoefficient_;
            jsonTestData.YawAngle = xmlTestData.YawAngle_;

            return jsonTestData;
        }
        #endregion

        #region "AirEmissionTestingData" ConvertAirEmissionTestingDataData
        /// <summary>
        /// All of these values are plain copies and nothing is parsed or looked up, so this
        /// converter never changes ok or raises a message.
        /// </summary>
        private static JsonQA.AirEmissionTesting ConvertAirEmissionTestingData(string docIdOrName, XmlQA.AirEmissionTestingData xmlTestData, ref bool ok)
        {
            JsonQA.AirEmissionTesting jsonTestData = new JsonQA.AirEmissionTesting();
            jsonTestData.AetbEmail = xmlTestData.AETBEmail;
            jsonTestData.AetbName = xmlTestData.AETBName;
            jsonTestData.AetbPhoneNumber = xmlTestData.AETBPhoneNumber;
            jsonTestData.ExamDate = xmlTestData.ExamDate;
            jsonTestData.ProviderEmail = xmlTestData.ProviderEmail;
            jsonTestData.ProviderName = xmlTestData.ProviderName;
            jsonTestData.QiFirstName = xmlTestData.QIFirstName;
            jsonTestData.QiLastName = xmlTestData.QILastName;
            jsonTestData.QiMiddleInitial = xmlTestData.QIMiddleInitial;
            return jsonTestData;
        }
        #endregion

        #region "ProtocolGasData" ConvertProtocolGasData
        /// <summary>
        /// Only GasLevelCode is mapped through the enum lookup; GasTypeCode is copied as it stands,
        /// so its value reaches the output unchanged.
        /// </summary>
        private static JsonQA.ProtocolGas ConvertProtocolGasData(string docIdOrName, XmlQA.ProtocolGasData xmlTestData, ref bool ok)
        {
            JsonQA.ProtocolGas jsonTestData = new JsonQA.ProtocolGas();
            jsonTestData.CylinderIdentifier = xmlTestData.CylinderIdentifier;
            jsonTestData.ExpirationDate = xmlTestData.ExpirationDate_;
            jsonTestData.GasLevelCode = ConvertCodeUsingEnumMember<JsonQA.GasLevelCodeType>(docIdOrName, "GasLevelCode", xmlTestData.GasLevelCode, ref ok);
            jsonTestData.GasTypeCode = xmlTestData.GasTypeCode;
            jsonTestData.Tag = xmlTestData.Tag;
            jsonTestData.VendorIdentifier = xmlTestData.VendorIdentifier;
            return jsonTestData;
        }
        #endregion

        #region "AppendixEcorrelation (Appendix E Summary)" ConvertXmlAppECorrelationTestSummaryData
        /// <summary>
        /// The Appendix E summary holds its numbers as strings, which are parsed as optional
        /// values: failed parses become null without a message. The run list below then inherits
        /// the same ok flag.
        /// </summary>
        private static JsonQA.AppendixECorrelationTestSummary ConvertXmlAppECorrelationTestSummaryData(string docIdOrName, XmlQA.AppECorrelationTestSummaryData xmlData, ref bool ok)
        {
            JsonQA.AppendixECorrelationTestSummary jsonData = new JsonQA.AppendixECorrelationTestSummary();
            jsonData.AverageHourlyHeatInputRate = ConvertStringToDecimal(docIdOrName, "AverageHourlyHeatInputRate", xmlData.AverageHourlyHeatInputRate, false, ref ok);
            jsonData.FFactor = ConvertStringToDecimal(docIdOrName, "FFactor", xmlData.FFactor, false, ref ok);
            jsonData.MeanReferenceValue = ConvertStringToDecimal(docIdOrName, "MeanReferenceValue", xmlData.MeanReferenceValue, false, ref ok);
            jsonData.OperatingLevelForRun = ConvertStringToInt(docIdOrName, "OperatingLevelForRun", xmlData.OperatingLevelForRun, false, ref ok);

            foreach (XmlQA.AppECorrelationTestRunData xmlRunData in xmlData.AppECorrelationTestRunData)
            {
                jsonData.AppendixECorrelationTestRunData.Add(ConvertAppECorrelationTestSummaryData(docIdOrName, xmlRunData, ref ok));
            }

            return jsonData;
        }

        /// <summary>
        /// Despite its name, this method converts one Appendix E run rather than a summary. The
        /// hour, minute and response time strings become optional integers, and the heat and
        /// reference values become optional decimals.
        /// </summary>
        private static JsonQA.AppendixECorrelationTestRun ConvertAppECorrelationTestSummaryData(string docIdOrName, XmlQA.AppECorrelationTestRunData xmlData, ref bool ok)
        {
            JsonQA.AppendixECorrelationTestRun jsonData = new JsonQA.AppendixECorrelationTestRun();
            jsonData.BeginDate = xmlData.BeginDate;
            jsonData.BeginHour = ConvertStringToInt(docIdOrName, "BeginHour", xmlData.BeginHour, false, ref ok);
            jsonData.BeginMinute = ConvertStringToInt(docIdOrName, "BeginMinute", xmlData.BeginMinute, false, ref ok);
            jsonData.EndDate = xmlData.EndDate;
            jsonData.EndHour = ConvertStringToInt(docIdOrName, "EndHour", xmlData.EndHour, false, ref ok);
            jsonData.EndMinute = ConvertStringToInt(docIdOrName, "EndMinute", xmlData.EndMinute, false, ref ok);
            jsonData.HourlyHeatInputRate = ConvertStringToDecimal(docIdOrName, "HourlyHeatInputRate", xmlData.HourlyHeatInputRate, false, ref ok);
            jsonData.ReferenceValue = ConvertStringToDecimal(docIdOrName, "ReferenceValue", xmlData.ReferenceValue, false, ref ok);
            jsonData.ResponseTime = ConvertStringToInt(docIdOrName, "ResponseTime", xmlData.ResponseTime, false, ref ok);
            // RunNumber is converted with an explicit int cast rather than a string parse, so it
            // never raises a message from this method.
            jsonData.RunNumber = (int)xmlData.RunNumber;
            jsonData.TotalHeatInput = ConvertStringToDecimal(docIdOrName, "TotalHeatInput", xmlData.TotalHeatInput, false, ref ok);

            // The gas and oil heat input elements are each optional single objects on the XML
            // side. Each becomes a JSON list holding either zero entries or one, and both can be
            // present for the same run.
            if (xmlData.AppendixEHeatInputFromGasData != null)
            {
                jsonData.AppendixEHeatInputFromGasData.Add(ConvertAppendixEHeatInputFromGasData(docIdOrName, xmlData.AppendixEHeatInputFromGasData, ref ok));
            }

            if (xmlData.AppendixEHeatInputFromOilData != null)
            {
                jsonData.AppendixEHeatInputFromOilData.Add(ConvertAppendixEHeatInputFromOilData(docIdOrName, xmlData.AppendixEHeatInputFromOilData, ref ok));
            }

            return jsonData;
        }

        /// <summary>
        /// The three gas values are parsed as optional decimals, and the monitoring system ID is
        /// copied. Nothing here can clear ok.
        /// </summary>
        private static JsonQA.AppendixEHeatInputFromGas ConvertAppendixEHeatInputFromGasData(string docIdOrName,XmlQA.AppendixEHeatInputFromGasData xmlData, ref bool ok)
        {
            JsonQA.AppendixEHeatInputFromGas jsonData = new JsonQA.AppendixEHeatInputFromGas();
            jsonData.GasGcv = ConvertStringToDecimal(docIdOrName, "GasGCV", xmlData.GasGCV, false, ref ok);
            jsonData.GasHeatInput = ConvertStringToDecimal(docIdOrName, "GasHeatInput", xmlData.GasHeatInput, false, ref ok);
            jsonData.GasVolume = ConvertStringToDecimal(docIdOrName, "GasVolume", xmlData.GasVolume, false, ref ok);
            jsonData.MonitoringSystemId = xmlData.MonitoringSystemID;
            return jsonData;
        }

        /// <summary>
        /// The oil masses, volumes, densities and heat values are parsed as optional decimals. The
        /// three unit-of-measure codes go through the lookup, and only they can clear ok.
        /// </summary>
        private static JsonQA.AppendixEHeatInputFromOil ConvertAppendixEHeatInputFromOilData(string docIdOrName, XmlQA.AppendixEHeatInputFromOilData xmlData, ref bool ok)
        {
            JsonQA.AppendixEHeatInputFromOil jsonData = new JsonQA.AppendixEHeatInputFromOil();
            jsonData.MonitoringSystemId = xmlData.MonitoringSystemID;
            jsonData.OilMass = ConvertStringToDecimal(docIdOrName, "OilMass", xmlData.OilMass, false, ref ok);
            jsonData.OilGcv = ConvertStringToDecimal(docIdOrName, "OilGCV", xmlData.OilGCV, false, ref ok);
            jsonData.OilGcvUnitsOfMeasureCode = ConvertCodeUsingEnumMember<JsonQA.GCVUnitsOfMeasureCodeType>(docIdOrName, "OilGCVUnitsOfMeasureCode", xmlData.OilGCVUnitsOfMeasureCode,ref ok);
            jsonData.OilHeatInput = ConvertStringToDecimal(docIdOrName, "OilHeatInput", xmlData.OilHeatInput, false, ref ok);
            jsonData.OilVolume = ConvertStringToDecimal(docIdOrName, "OilVolume", xmlData.OilVolume, false, ref ok);
            jsonData.OilVolumeUnitsOfMeasureCode = ConvertCodeUsingEnumMember<JsonQA.VolumeUnitsOfMeasureCodeType>(docIdOrName, "OilVolumeUnitsOfMeasureCode", xmlData.OilVolumeUnitsOfMeasureCode,ref ok);
            jsonData.OilDensity = ConvertStringToDecimal(docIdOrName, "OilDensity", xmlData.OilDensity, false, ref ok);
            jsonData.OilDensityUnitsOfMeasureCode = ConvertCodeUsingEnumMember<JsonQA.DensityUnitsOfMeasureCodeType>(docIdOrName,"OilDensityUnitsOfMeasureCode", xmlData.OilDensityUnitsOfMeasureCode, ref ok);
            return jsonData;
        }
        #endregion

        #region "Calibration" ConvertCalibrationInjectionData
        /// <summary>
        /// The upscale and zero groups are converted the same way. Indicators map to the tristate
        /// form, numbers are optional parses, and the injection dates pass through
        /// ConvertStringToDate, so any time of day in the text is dropped and the date is kept.
        /// </summary>
        private static JsonQA.CalibrationInjection ConvertCalibrationInjectionData(string docIdOrName, XmlQA.CalibrationInjectionData xmlData, ref bool ok)
        {
            JsonQA.CalibrationInjection jsonData = new JsonQA.CalibrationInjection();
            jsonData.OnlineOfflineIndicator = ConvertTristateIndicator(xmlData.OnLineOffLineIndicator);
            jsonData.UpscaleApsIndicator = ConvertTristateIndicator(xmlData.UpscaleAPSIndicator);
            jsonData.UpscaleCalibrationError = ConvertStringToDecimal(docIdOrName, "UpscaleCalibrationError", xmlData.UpscaleCalibrationError, false, ref ok);
            jsonData.UpscaleGasLevelCode = ConvertCodeUsingEnumMember<JsonQA.UpscaleGasLevelCodeType>(docIdOrName, "UpscaleGasLevelCode", xmlData.UpscaleGasLevelCode, ref ok);
            jsonData.UpscaleInjectionDate = ConvertStringToDate(docIdOrName, "UpscaleInjectionDate", xmlData.UpscaleInjectionDate, false, ref ok);
            jsonData.UpscaleInjectionHour = ConvertStringToInt(docIdOrName, "UpscaleInjectionHour", xmlData.UpscaleInjectionHour, false, ref ok);
            jsonData.UpscaleInjectionMinute = ConvertStringToInt(docIdOrName, "UpscaleInjectionMinute", xmlData.UpscaleInjectionMinute, false, ref ok);
            jsonData.UpscaleMeasuredValue = ConvertStringToDecimal(docIdOrName, "UpscaleMeasuredValue", xmlData.UpscaleMeasuredValue, false, ref ok);
            jsonData.UpscaleReferenceValue = ConvertStringToDecimal(docIdOrName, "UpscaleReferenceValue", xmlData.UpscaleReferenceValue, false, ref ok);
            jsonData.ZeroApsIndicator = ConvertTristateIndicator(xmlData.ZeroAPSIndicator);
            jsonData.ZeroCalibrationError = ConvertStringToDecimal(docIdOrName, "ZeroCalibrationError", xmlData.ZeroCalibrationError, false, ref ok);
            jsonData.ZeroInjectionDate = ConvertStringToDate(docIdOrName, "ZeroInjectionDate", xmlData.ZeroInjectionDate, false, ref ok);
            jsonData.ZeroInjectionHour = ConvertStringToInt(docIdOrName, "ZeroInjectionHour", xmlData.ZeroInjectionHour, false, ref ok);
            jsonData.ZeroInjectionMinute = ConvertStringToInt(docIdOrName, "ZeroInjectionMinute", xmlData.ZeroInjectionMinute, false, ref ok);
            jsonData.ZeroMeasuredValue = ConvertStringToDecimal(docIdOrName, "ZeroMeasuredValue", xmlData.ZeroMeasuredValue, false, ref ok);
            jsonData.ZeroReferenceValue = ConvertStringToDecimal(docIdOrName, "ZeroReferenceValue", xmlData.ZeroReferenceValue, false, ref ok);
            return jsonData;
        }
        #endregion

        #region "CycleTimeSummary" ConvertXmlCycleTimeSummaryData
        /// <summary>
        /// TotalTime is an optional integer parse. The injections are converted in input order with
        /// the same ok flag.
        /// </summary>
        private static JsonQA.CycleTimeSummary ConvertXmlCycleTimeSummaryData(string docIdOrName, XmlQA.CycleTimeSummaryData xmlData, ref bool ok)
        {
            JsonQA.CycleTimeSummary jsonData = new JsonQA.CycleTimeSummary();
            jsonData.TotalTime = ConvertStringToInt(docIdOrName, "TotalTime", xmlData.TotalTime, false, ref ok);

            foreach (XmlQA.CycleTimeInjectionData xmlInjectionData in xmlData.CycleTimeInjectionData)
            {
                jsonData.CycleTimeInjectionData.Add(ConvertCycleTimeInjectionData(docIdOrName, xmlInjectionData, ref ok));
            }

            return jsonData;
        }

        /// <summary>
        /// The begin and end dates are copied unchanged, while the hours, minutes and monitor
        /// values are parsed from text. InjectionCycleTime is already numeric, so it is only cast
        /// to int?, with null preserved.
        /// </summary>
        private static JsonQA.CycleTimeInjection ConvertCycleTimeInjectionData(string docIdOrName, XmlQA.CycleTimeInjectionData xmlData, ref bool ok)
        {
            JsonQA.CycleTimeInjection jsonData = new JsonQA.CycleTimeInjection();
            jsonData.BeginDate = xmlData.BeginDate;
            jsonData.BeginHour = ConvertStringToInt(docIdOrName, "BeginHour", xmlData.BeginHour, false, ref ok);
            jsonData.BeginMinute = ConvertStringToInt(docIdOrName, "BeginMinute", xmlData.BeginMinute, false, ref ok);
            jsonData.BeginMonitorValue = ConvertStringToDecimal(docIdOrName, "BeginMonitorValue", xmlData.BeginMonitorValue, false, ref ok);
            jsonData.CalibrationGasValue = ConvertStringToDecimal(docIdOrName, "CalibrationGasValue", xmlData.CalibrationGasValue, false, ref ok);
            jsonData.EndDate = xmlData.EndDate;
            jsonData.EndHour = ConvertStringToInt(docIdOrName, "EndHour", xmlData.EndHour, false, ref ok);
            jsonData.EndMinute = ConvertStringToInt(docIdOrName, "EndMinute", xmlData.EndMinute, false, ref ok);
            jsonData.EndMonitorValue = ConvertStringToDecimal(docIdOrName, "EndMonitorValue", xmlData.EndMonitorValue, false, ref ok);
            jsonData.GasLevelCode = ConvertCodeUsingEnumMember<JsonQA.CycleTimeInjectionGasLevelCodeType>(docIdOrName, "GasLevelCode", xmlData.GasLevelCode, ref ok);
            jsonData.InjectionCycleTime = xmlData.InjectionCycleTime.HasValue ? (int?)xmlData.InjectionCycleTime : null;
            return jsonData;
        }
        #endregion

        #region "FlowToLoadCheck" ConvertFlowToLoadCheckData
        /// <summary>
        /// The hour counts are already nullable numbers, so they are only cast to int?, with null
        /// kept as null. The operating level and test basis codes are the only fields that can
        /// clear ok.
        /// </summary>
        private static JsonQA.FlowToLoadCheck ConvertFlowToLoadCheckData(string docIdOrName, XmlQA.FlowToLoadCheckData xmlData, ref bool ok)
        {
            JsonQA.FlowToLoadCheck jsonData = new JsonQA.FlowToLoadCheck();
            jsonData.AverageAbsolutePercentDifference = xmlData.AvgAbsolutePercentDiff_;
            jsonData.BiasAdjustedIndicator = ConvertTristateIndicator(xmlData.BiasAdjustedIndicator);
            jsonData.NumberOfHours = xmlData.NumberOfHours_.HasValue ? (int?)xmlData.NumberOfHours_ : null;
            jsonData.NumberOfHoursExcludedBypass = xmlData.NumberOfHoursExcludedBypass_.HasValue ? (int?)xmlData.NumberOfHoursExcludedBypass_ : null;
            jsonData.NumberOfHoursExcludedForFuel = xmlData.NumberOfHoursExcludedForFuel_.HasValue ? (int?)xmlData.NumberOfHoursExcludedForFuel_ : null;
            jsonData.NumberOfHoursExcludedMainBypass = xmlData.NumberOfHoursExcludedBypass_.HasValue ? (int?)xmlData.NumberOfHoursExcludedBypass_ : null;
            jsonData.NumberOfHoursExcludedPreRata = xmlData.NumberOfHoursExcludedPreRATA_.HasValue ? (int?)xmlData.NumberOfHoursExcludedPreRATA_ : null;
            jsonData.NumberOfHoursExcludedRamping = xmlData.NumberOfHoursExcludedRamping_.HasValue ? (int?)xmlData.NumberOfHoursExcludedRamping_ : null;
            jsonData.NumberOfHoursExcludedTest = xmlData.NumberOfHoursExcludedTest_.HasValue ? (int?)xmlData.NumberOfHoursExcludedTest_ : null;
            jsonData.OperatingLevelCode = ConvertCodeUsingEnumMember<JsonQA.FlowToLoadCheckOperatingLevelCodeType>(docIdOrName, "OperatingLevelCode", xmlData.OperatingLevelCode, ref ok);
            jsonData.TestBasisCode = ConvertCodeUsingEnumMember<JsonQA.TestBasisCodeType>(docIdOrName, "TestBasisCode", xmlData.TestBasisCode, ref ok);
            return jsonData;
        }
        #endregion

        #region "FlowToLoadReference" ConvertFlowToLoadReferenceData
        /// <summary>
        /// The average gross unit load and the reference gross heat rate become int?. The other
        /// values are copied directly, and only the operating level code can fail.
        /// </summary>
        private static JsonQA.FlowToLoadReference ConvertFlowToLoadReferenceData(string docIdOrName, XmlQA.FlowToLoadReferenceData xmlData, ref bool ok)
        {
            JsonQA.FlowToLoadReference jsonData = new JsonQA.FlowToLoadReference();
            jsonData.AverageGrossUnitLoad = xmlData.AverageGrossUnitLoad_.HasValue ? (int?)xmlData.AverageGrossUnitLoad_ : null;
            jsonData.AverageHourlyHeatInputRate = xmlData.AverageHourlyHeatInputRate_;
            jsonData.AverageReferenceMethodFlow = xmlData.AverageReferenceMethodFlow_;
            jsonData.CalculatedSeparateReferenceIndicator = ConvertTristateIndicator(xmlData.CalcSeparateReferenceIndicator);
            jsonData.OperatingLevelCode = ConvertCodeUsingEnumMember<JsonQA.OperatingLevelCodeType>(docIdOrName, "OperatingLevelCode", xmlData.OperatingLevelCode, ref ok);
            jsonData.RataTestNumber = xmlData.RATATestNumber;
            jsonData.ReferenceFlowLoadRatio = xmlData.ReferenceFlowLoadRatio_;
            jsonData.ReferenceGrossHeatRate = xmlData.ReferenceGrossHeatRate_.HasValue ? (int?)xmlData.ReferenceGrossHeatRate_ : null;
            return jsonData;
        }
        #endregion

        #region "LinearitySummaryData" ConvertLinearitySummaryData
        /// <summary>
        /// The linearity summary copies its mean and error values, maps the APS indicator and the
        /// gas level code, and then converts each injection in order.
        /// </summary>
        private static JsonQA.LinearitySummary ConvertLinearitySummaryData(string docIdOrName, XmlQA.LinearitySummaryData xmlData, ref bool ok)
        {
            JsonQA.LinearitySummary jsonData = new JsonQA.LinearitySummary();
            jsonData.ApsIndicator = ConvertTristateIndicator(xmlData.APSIndicator);
            jsonData.GasLevelCode = ConvertCodeUsingEnumMember<JsonQA.GasLevelCodeType>(docIdOrName, "GasLevelCode", xmlData.GasLevelCode, ref ok);
            jsonData.MeanMeasuredValue = xmlData.MeanMeasuredValue_;
            jsonData.MeanReferenceValue = xmlData.MeanReferenceValue_;
            jsonData.PercentError = xmlData.PercentError_;

            foreach (XmlQA.LinearityInjectionData xmlLinearityInjectionData in xmlData.LinearityInjectionData)
            {
                jsonData.LinearityInjectionData.Add(ConvertLinearityInjectionData(docIdOrName, xmlLinearityInjectionData, ref ok));
            }

            return jsonData;
        }
        #endregion

        #region "LinearityInjectionData" ConvertLinearityInjectionData
        /// <summary>
        /// The injection date is copied unchanged, while the hour and minute are parsed from text
        /// as optional integers.
        /// </summary>
        private static JsonQA.LinearityInjection ConvertLinearityInjectionData(string docIdOrName, XmlQA.LinearityInjectionData xmlData, ref bool ok)
        {
            JsonQA.LinearityInjection jsonData = new JsonQA.LinearityInjection();
            jsonData.InjectionDate = xmlData.InjectionDate;
            jsonData.InjectionHour = ConvertStringToInt(docIdOrName, "InjectionHour", xmlData.InjectionHour, false, ref ok);
            jsonData.InjectionMinute = ConvertStringToInt(docIdOrName, "InjectionMinute", xmlData.InjectionMinute, false, ref ok);
            jsonData.MeasuredValue = xmlData.MeasuredValue_;
            jsonData.ReferenceValue = xmlData.ReferenceValue_;
            return jsonData;
        }
        #endregion

        #region "OnlineOfflineCalibrationData" ConvertOnlineOfflineCalibrationData
        /// <summary>
        /// Calibration values come in four groups: offline and online, each split into upscale and
        /// zero. Every group maps an APS indicator, an error, a date, an hour, a measured value and
        /// a reference value in the same way. No minute fields are set, and the single upscale gas
        /// level code is the only lookup.
        /// </summary>
        private static JsonQA.OnlineOfflineCalibration ConvertOnlineOfflineCalibrationData(string docIdOrName, XmlQA.OnlineOfflineCalibrationData xmlData, ref bool ok)
        {
            JsonQA.OnlineOfflineCalibration jsonData = new JsonQA.OnlineOfflineCalibration();
            jsonData.OfflineUpscaleApsIndicator = ConvertTristateIndicator(xmlData.OfflineUpscaleAPSIndicator);
            jsonData.OfflineUpscaleCalibrationError = ConvertStringToDecimal(docIdOrName, "OfflineUpscaleCalibrationError", xmlData.OfflineUpscaleCalibrationError, false, ref ok);
            jsonData.OfflineUpscaleInjectionDate = ConvertStringToDate(docIdOrName, "OfflineUpscaleInjectionDate", xmlData.OfflineUpscaleInjectionDate, false, ref ok);
            jsonData.OfflineUpscaleInjectionHour = ConvertStringToInt(docIdOrName, "OfflineUpscaleInjectionHour", xmlData.OfflineUpscaleInjectionHour, false, ref ok);
            jsonData.OfflineUpscaleMeasuredValue = ConvertStringToDecimal(docIdOrName, "OfflineUpscaleMeasuredValue", xmlData.OfflineUpscaleMeasuredValue, false, ref ok);
            jsonData.OfflineUpscaleReferenceValue = ConvertStringToDecimal(docIdOrName, "OfflineUpscaleReferenceValue", xmlData.OfflineUpscaleReferenceValue, false, ref ok);
            jsonData.OfflineZeroApsIndicator = ConvertTristateIndicator(xmlData.OfflineZeroAPSIndicator);
            jsonData.OfflineZeroCalibrationError = ConvertStringToDecimal(docIdOrName, "OfflineZeroCalibrationError", xmlData.OfflineZeroCalibrationError, false, ref ok);
            jsonData.OfflineZeroInjectionDate = ConvertStringToDate(docIdOrName, "OfflineZeroInjectionDate", xmlData.OfflineZeroInjectionDate, false, ref ok);
            jsonData.OfflineZeroInjectionHour = ConvertStringToInt(docIdOrName, "OfflineZeroInjectionHour", xmlData.OfflineZeroInjectionHour, false, ref ok);
            jsonData.OfflineZeroMeasuredValue = ConvertStringToDecimal(docIdOrName, "OfflineZeroMeasuredValue", xmlData.OfflineZeroMeasuredValue, false, ref ok);
            jsonData.OfflineZeroReferenceValue = ConvertStringToDecimal(docIdOrName, "OfflineZeroReferenceValue", xmlData.OfflineZeroReferenceValue, false, ref ok);
            jsonData.OnlineUpscaleApsIndicator = ConvertTristateIndicator(xmlData.OnlineUpscaleAPSIndicator);
            jsonData.OnlineUpscaleCalibrationError = ConvertStringToDecimal(docIdOrName, "OnlineUpscaleCalibrationError", xmlData.OnlineUpscaleCalibrationError, false, ref ok);
            jsonData.OnlineUpscaleInjectionDate = ConvertStringToDate(docIdOrName, "OnlineUpscaleInjectionDate", xmlData.OnlineUpscaleInjectionDate, false, ref ok);
            jsonData.OnlineUpscaleInjectionHour = ConvertStringToInt(docIdOrName, "OnlineUpscaleInjectionHour", xmlData.OnlineUpscaleInjectionHour, false, ref ok);
            jsonData.OnlineUpscaleMeasuredValue = ConvertStringToDecimal(docIdOrName, "OnlineUpscaleMeasuredValue", xmlData.OnlineUpscaleMeasuredValue, false, ref ok);
            jsonData.OnlineUpscaleReferenceValue = ConvertStringToDecimal(docIdOrName, "OnlineUpscaleReferenceValue", xmlData.OnlineUpscaleReferenceValue, false, ref ok);
            jsonData.OnlineZeroApsIndicator = ConvertTristateIndicator(xmlData.OnlineZeroAPSIndicator);
            jsonData.OnlineZeroCalibrationError = ConvertStringToDecimal(docIdOrName, "OnlineZeroCalibrationError", xmlData.OnlineZeroCalibrationError, false, ref ok);
            jsonData.OnlineZeroInjectionDate = ConvertStringToDate(docIdOrName, "OnlineZeroInjectionDate", xmlData.OnlineZeroInjectionDate, false, ref ok);
            jsonData.OnlineZeroInjectionHour = ConvertStringToInt(docIdOrName, "OnlineZeroInjectionHour", xmlData.OnlineZeroInjectionHour, false, ref ok);
            jsonData.OnlineZeroMeasuredValue = ConvertStringToDecimal(docIdOrName, "OnlineZeroMeasuredValue", xmlData.OnlineZeroMeasuredValue, false, ref ok);
            jsonData.OnlineZeroReferenceValue = ConvertStringToDecimal(docIdOrName, "OnlineZeroReferenceValue", xmlData.OnlineZeroReferenceValue, false, ref ok);
            jsonData.UpscaleGasLevelCode = ConvertCodeUsingEnumMember<JsonQA.UpscaleGasLevelCodeType>(docIdOrName, "UpscaleGasLevelCode",xmlData.UpscaleGasLevelCode, ref ok);
            return jsonData;
        }
        #endregion

        #region "TestQualification" ConvertTestQualificationData
        /// <summary>
        /// The qualification begin and end dates are parsed, and their time part is dropped. The
        /// load percentages are copied, and the claim code can clear ok.
        /// </summary>
        private static JsonQA.TestQualification ConvertTestQualificationData(string docIdOrName, XmlQA.TestQualificationData xmlData, ref bool ok)
        {
            JsonQA.TestQualification jsonData = new JsonQA.TestQualification();
            jsonData.BeginDate = ConvertStringToDate(docIdOrName, "BeginDate", xmlData.BeginDate, false, ref ok);
            jsonData.EndDate = ConvertStringToDate(docIdOrName, "EndDate", xmlData.EndDate, false, ref ok);
            jsonData.HighLoadPercentage = xmlData.HighLoadPercentage_;
            jsonData.LowLoadPercentage = xmlData.LowLoadPercentage_;
            jsonData.MidLoadPercentage = xmlData.MidLoadPercentage_;
            jsonData.TestClaimCode = ConvertCodeUsingEnumMember<JsonQA.TestClaimCodeType>(docIdOrName, "TestClaimCode", xmlData.TestClaimCode, ref ok);
            return jsonData;
        }
        #endregion

        #region "QaCertificationEventData" ConvertXmlQACertificationEventData
        /// <summary>
        /// The completion and conditional dates are parsed from text, while QACertEventDate is
        /// copied unchanged. The hours are optional integer parses. Because this element has no
        /// choice marker, the identifier text itself decides where it goes.
        /// </summary>
        private static JsonQA.QaCertificationEvent ConvertXmlQACertificationEventData(string docIdOrName, XmlQA.QACertificationEventData xmlData, ref bool ok)
        {
            JsonQA.QaCertificationEvent jsonData = new JsonQA.QaCertificationEvent();
            jsonData.CompletionTestDate = ConvertStringToDate(docIdOrName, "CompletionTestDate", xmlData.CompletionTestDate, false, ref ok);
            jsonData.CompletionTestHour = ConvertStringToInt(docIdOrName, "CompletionTestHour", xmlData.CompletionTestHour, false, ref ok);
            jsonData.ComponentId = xmlData.ComponentID;
            jsonData.ConditionalBeginDate = ConvertStringToDate(docIdOrName, "ConditionalBeginDate", xmlData.ConditionalBeginDate, false, ref ok);
            jsonData.ConditionalBeginHour = ConvertStringToInt(docIdOrName, "ConditionalBeginHour", xmlData.ConditionalBeginHour, false, ref ok);
            jsonData.MonitoringSystemId = xmlData.MonitoringSystemID;
            jsonData.QaCertEventCode = ConvertCodeUsingEnumMember<JsonQA.QACertEventCodeType>(docIdOrName, "QACertEventCode", xmlData.QACertEventCode, ref ok);
            jsonData.QaCertEventDate = xmlData.QACertEventDate;
            jsonData.QaCertEventHour = ConvertStringToInt(docIdOrName, "QaCertEventHour", xmlData.QACertEventHour, false, ref ok);
            jsonData.RequiredTestCode = ConvertCodeUsingEnumMember<JsonQA.RequiredTestCodeType>(docIdOrName, "RequiredTestCode", xmlData.RequiredTestCode, ref ok);
            // IsStackOrPipeID classifies the identifier text. Exactly one of StackPipeId or UnitId
            // receives it, and the other keeps its default value.
            if (UnitStackPipeIDFunctions.IsStackOrPipeID(xmlData.USPID))
            {
                jsonData.StackPipeId = xmlData.USPID;
            }
            else
            {
                jsonData.UnitId = xmlData.USPID;
            }
            return jsonData;
        }
        #endregion

        #region "TestExtensionExemption" ConvertXmlTestExtensionExemptionData
        /// <summary>
        /// Unlike the other converters, this one parses Year and Quarter as required values, so bad
        /// text raises fatal BZZ-0007 and clears ok. GetValueOrDefault then stores 0 in place of
        /// null.
        /// </summary>
        private static JsonQA.TestExtensionExemption ConvertXmlTestExtensionExemptionData(string docIdOrName, XmlQA.TestExtensionExemptionData xmlData, ref bool ok)
        {
            JsonQA.TestExtensionExemption jsonData = new JsonQA.TestExtensionExemption();
            jsonData.ComponentId = xmlData.ComponentID;
            jsonData.ExtensionOrExemptionCode = ConvertCodeUsingEnumMember<JsonQA.ExtensionExemptionCodeType>(docIdOrName, "ExtensionOrExemptionCode",xmlData.ExtensionOrExemptionCode,ref ok);
            jsonData.FuelCode = ConvertCodeUsingEnumMember<JsonQA.TestExtensionExemptionFuelCodeType>(docIdOrName, "FuelCode", xmlData.FuelCode, ref ok);
            jsonData.HoursUsed = ConvertStringToInt(docIdOrName, "HoursUsed", xmlData.HoursUsed, false, ref ok);
            jsonData.MonitoringSystemId = xmlData.MonitoringSystemID;
            // Quarter is an enum on the XML side. Its EnumMember text (or its member name) is
            // parsed as an integer. For example, a member whose EnumMember value is "3" gives 3,
            // while a member whose text is not numeric gives a fatal message and 0.
            jsonData.Quarter = ConvertStringToInt(docIdOrName, "Quarter", ConvertCodeToStringUsingEnumMember(xmlData.Quarter), true, ref ok).GetValueOrDefault();
            jsonData.SpanScaleCode = ConvertCodeUsingEnumMember<JsonQA.SpanScaleCodeType>(docIdOrName, "SpanScaleCode", xmlData.SpanScaleCode, ref ok);
            // The unit or stack/pipe split uses the same identifier-text test as the certification
            // events.
            if (UnitStackPipeIDFunctions.IsStackOrPipeID(xmlData.USPID))
            {
                jsonData.StackPipeId = xmlData.USPID;
            }
            else
            {
                jsonData.UnitId = xmlData.USPID;
            }
            // A year such as "abc" raises BZZ-0007, clears ok and leaves Year at 0.
            jsonData.Year = ConvertStringToInt(docIdOrName, "Year",xmlData.Year, true, ref ok).GetValueOrDefault();
            return jsonData;
        }
        #endregion

        #region Helper Private Functions (not all of which require all the parameters)
        /// <summary>
        /// Records fieldDesc only when the list has at least one entry. For example, a null list or
        /// one with 0 items adds nothing, while 2 items add one entry, because AddToList
        /// de-duplicates.
        /// </summary>
        private static void CheckListForDataThatWillNotBeConverted<T>(List<string> unconvertedTestDataDesc, string fieldDesc, IList<T> list)
        {
            if (list == null || list.Count == 0)
            {
                return;
            }
            AddToList(unconvertedTestDataDesc, fieldDesc);
        }

        /// <summary>
        /// The List&lt;string&gt; Contains check compares text exactly and is case-sensitive, and
        /// insertion order is kept. The joined warnings therefore name each kind once, in the order
        /// the kinds were first met.
        /// </summary>
        private static void AddToList(List<string> unconvertedTestDataDesc, string fieldDesc)
        {
            if (!unconvertedTestDataDesc.Contains(fieldDesc))
            {
                unconvertedTestDataDesc.Add(fieldDesc);
            }
        }
        /// <summary>
        /// Returns the value of the EnumMember attribute of the given enum value,
        /// or the enum value's name if it has no such attribute.
        /// </summary>
        public static string ConvertCodeToStringUsingEnumMember(System.Enum enumValue)
        {
            // enumValue must not be null, because GetType on a null reference throws.
            Type enumType = enumValue.GetType();

            // For a value with no named member, ToString returns the number, so GetMember finds
            // nothing and that number text is returned. For example, an undefined value 7 gives
            // "7".
            string enumName = enumValue.ToString();

            System.Reflection.MemberInfo[] enumMembers = enumType.GetMember(enumName);
            if (enumMembers != null && enumMembers.Length > 0)
            {
                // Look for our string value associated with fields in this enum
                object[] valueAttributes = enumMembers[0].GetCustomAttributes(typeof(System.Runtime.Serialization.EnumMemberAttribute), false);
                if (valueAttributes != null && valueAttributes.Length > 0)
                {
                    // If the attribute's Value is null, ConvertCodeUsingEnumMember skips both of
                    // its attribute and text passes and goes straight to matching by member name.
                    return ((System.Runtime.Serialization.EnumMemberAttribute)valueAttributes[0]).Value;
                }
            }

            return enumName;
        }

        /// <summary>
        /// ECMPS 2.0 enums use attributes to coerce ECMPS 1.0 codes into something valid. For example:
        /// ECMPS 1.0 codes such as 0.94 for test reason code must be converted to a valid name like 9_POINT_4, and ECMPS 1.0 test codes, which
        /// are, frequently, real enums (not caps or numbers) must be converted to a valid name that's caps, as required by json conversion. 
        /// Also some codes in ECMPS 1.0 might be empty, which 2.0 does not allow. 
        /// A few 2.0 codes were changed, so we need to look at the 2.0 enums to see what was converted from 1.0 to 2.0.
        /// So the appropriate 1.0 enum member can be associated with each 2.0 enum member as an enum attribute (like an xml::type).
        /// So given a 2.0 enum class and a 1.0 enum member, this function will use the appropriate 1.0 enum member to look for a corresponding 2.0 enum member and then return it. 
        /// If nothing matches, a fatal message is raised and the default value is returned.
        /// </summary>
        private static T ConvertCodeUsingEnumMember<T>(string docIdOrName, string fieldDesc, Enum inputValue, ref bool ok) where T : struct, Enum
        {
            // result holds default(T), the enum value with numeric value zero. It is what callers
            // receive whenever no match is found.
            T result = new T();

            if(!(typeof(T).IsEnum))
            {
                ok = false;
                return result;
            }

            // The lookup key is the input's EnumMember text when it has one, or otherwise its
            // member name, so the target enum is searched by the wire text rather than by the
            // source member's name.
            string enumName = ConvertCodeToStringUsingEnumMember(inputValue);

            if (enumName != null)
            {
                // iterate through the members looking for a match with the attribute
                var fields = typeof(T).GetFields();
                // The first target field whose EnumMember value equals the key exactly (ordinal,
                // so case-sensitive) wins. Fields without the attribute are skipped.
                for (int i = 0; i < fields.Length; i++)
                {
                    FieldInfo fi = fields[i];
                    var attr = Attribute.GetCustomAttribute(fi, typeof(System.Runtime.Serialization.EnumMemberAttribute)) as System.Runtime.Serialization.EnumMemberAttribute;
                    if (attr != null && String.Equals(attr.Value, enumName, StringComparison.Ordinal))
                    {
                        // GetValue(null) reads the static enum field, and the boxed result is
                        // unboxed to T.
                        result = (T)fi.GetValue(null);
                        return result;
                    }
                }

                //
                // Next try to convert assuming the xml is an appropriate JSON name (TimeShare/time_share)
                //
                T result1;
                // Enum.TryParse is case-sensitive by name here, and it also accepts numeric text.
                // For example, a key of "2" with no matching attribute yields the value 2, even if
                // T defines no member with that value.
                if (Enum.TryParse(enumName, out result1))
                {
                    return result1;
                }
            }

            //
            // Next try to convert using the name of the xml enum member
            //
            T result2;
            // This fallback differs from the one before only when the input carried an EnumMember
            // attribute: it then retries using the input's own member name.
            if (Enum.TryParse(inputValue.ToString(), out result2))
            {
                return result2;
            }

            //
            // Didn't find anything, so raise the message
            //
            MessageRaising.RaiseMessage(SeverityLevel.Fatal, "BZZ-0016",
                                        "Document '" + docIdOrName + "': Cannot convert ECMPS 1.0 (xml) code '" + inputValue.ToString() + "' for '" + fieldDesc + "' to ECMPS 2.0 (json)");
            ok = false;
            // Returning default(T) with ok cleared lets the caller store a value and keep
            // converting.
            return result;
        }

        /// <summary>
        /// A null, empty or non-numeric string gives null. Only required callers get a fatal
        /// BZZ-0007 message and a cleared ok. Int32.TryParse with the current culture accepts
        /// surrounding white space and a leading sign, so " -3 " gives -3, while "7.0" gives null.
        /// </summary>
        private static int? ConvertStringToInt(string docIdOrName, string fieldDesc, string stringValue, bool required, ref bool ok)
        {
            int value;
            if (Int32.TryParse(stringValue, out value))
            {
                return value;
            }
            if (required)
            {
                MessageRaising.RaiseMessage(SeverityLevel.Fatal, "BZZ-0007",
                                            "Document '" + docIdOrName + "': " + fieldDesc + " '" + stringValue + "' is not an integer");
                ok = false;
            }
            return null;
        }

        /// <summary>
        /// Decimal.TryParse uses the current culture, so the decimal separator and the grouping
        /// separator both depend on it. For example, under a culture that uses "." and ",", the
        /// text "1,000.5" gives 1000.5. Empty or unparseable text gives null, and a message is
        /// raised only when required.
        /// </summary>
        private static decimal? ConvertStringToDecimal(string docIdOrName, string fieldDesc, string stringValue, bool required, ref bool ok)
        {
            decimal value;
            if (Decimal.TryParse(stringValue, out value))
            {
                return value;
            }
            if (required)
            {
                MessageRaising.RaiseMessage(SeverityLevel.Fatal, "BZZ-0008",
                                            "Document '" + docIdOrName + "': " + fieldDesc + " '" + stringValue + "' is not an integer");
                ok = false;
            }
            return null;
        }

        /// <summary>
        /// DateTime.TryParse also follows the current culture. .Date strips the time of day, so
        /// text carrying 13:45 comes back as midnight on the same day. Unparseable text gives null,
        /// with a BZZ-0017 fatal message only for required fields.
        /// </summary>
        private static DateTime? ConvertStringToDate(string docIdOrName, string fieldDesc, string stringValue, bool required, ref bool ok)
        {
            DateTime value;
            if (DateTime.TryParse(stringValue, out value))
            {
                return value.Date;
            }

            if (required)
            {
                MessageRaising.RaiseMessage(SeverityLevel.Fatal, "BZZ-0017",
                                            "Document '" + docIdOrName + "': " + fieldDesc + " '" + stringValue + "' is not a Date");
                ok = false;
            }
            return null;
        }

        /// <summary>
        /// Only the two named values map across. Any other input, including an undefined numeric
        /// value, becomes Unknown without any message, so this conversion can never fail.
        /// </summary>
        private static JsonQA.TristateIndicator ConvertTristateIndicator(XmlQA.IndicatorType xmlIndicator)
        {
            switch (xmlIndicator)
            {
                case XmlQA.IndicatorType.Item0:
                    return JsonQA.TristateIndicator.Item0;
                case XmlQA.IndicatorType.Item1:
                    return JsonQA.TristateIndicator.Item1;
                default:
                    return JsonQA.TristateIndicator.Unknown;
            }
        }
        #endregion
        #endregion
    }
}
