/*
 * Defines shared string and number constants for stored procedure names, column widths and the
 * short codes stored with Breeze runs and their documents. The values are plain literals, so every
 * caller that uses them sends exactly these strings to the database. Field lengths, run types,
 * document types, content types and run results are grouped so that each code can be checked
 * against the width of the column it goes into. Changing a value here changes what is written to
 * and looked up in the database.
 */
namespace ZaltaDex
{
    /// <summary>
    /// Common constants between Breeze and DB stuff
    /// </summary>
    [global::System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1812:AvoidUninstantiatedInternalClasses")]
    internal static class DBBreezeConstants
    {
        /// <summary>
        /// Stored procedure names for reading, updating and deleting official documents.
        /// </summary>
        public const string cstrDBStoredProc_GetECMPSOfficialDocumentApplicableMP = "csp_GetECMPSOfficialDocumentApplicableMP";
        public const string cstrDBStoredProc_GetECMPSOfficialDocument = "csp_GetECMPSOfficialDocument";
        public const string cstrDBStoredProc_GetECMPSOfficialDocuments = "csp_GetECMPSOfficialDocuments";
        public const string cstrDBStoredProc_UpdateECMPSOfficialDocumentRecord = "csp_UpdateECMPSOfficialDocumentRecord";
        public const string cstrDBStoredProc_DeleteECMPSOfficialDocumentRecord = "csp_DeleteECMPSOfficialDocumentRecord";
        /// <summary>
        /// The constant name and the procedure string differ in wording; the string value is what
        /// gets called, so only it must match the database.
        /// </summary>
        public const string cstrDBStoredProc_DeleteECMPSOfficialDocumentRecordsBasedOnCompositeKey = "csp_DeleteECMPSDocumentsBasedOnCompositeKey";

        /// <summary>
        /// Procedures for run records and the documents attached to each run.
        /// </summary>
        public const string cstrDBStoredProc_InsertBreezeRunRecord = "csp_InsertBreezeRunRecord";
        public const string cstrDBStoredProc_InsertBreezeRunDocumentRecord = "csp_InsertBreezeRunDocumentRecord";
        public const string cstrDBStoredProc_GetBreezeRunDocument = "csp_GetBreezeRunDocument";
        public const string cstrDBStoredProc_GetBreezeRunDocumentList = "csp_GetBreezeRunDocumentList";
        public const string cstrDBStoredProc_GetBreezeRunDocuments = "csp_GetBreezeRunDocuments";
        public const string cstrDBStoredProc_UpdateBreezeRunDocument = "csp_UpdateBreezeRunDocument";

        /// <summary>
        /// Procedures for listing, reading, logging to, finishing and deleting a run.
        /// </summary>
        public const string cstrDBStoredProc_GetBreezeRunList = "csp_GetBreezeRunList";
        public const string cstrDBStoredProc_GetBreezeRun = "csp_GetBreezeRun";
        public const string cstrDBStoredProc_AddBreezeRunLogEntry = "csp_AddBreezeRunLogEntry";
        public const string cstrDBStoredProc_UpdateBreezeRunResult = "csp_UpdateBreezeRunResult";
        public const string cstrDBStoredProc_DeleteBreezeRun = "csp_DeleteBreezeRun";

        /// <summary>
        /// Two read procedures exist side by side; the one with suffix 2 is a separate procedure
        /// name, not an alias.
        /// </summary>
        public const string cstrDBStoredProc_GetNSPS4TMonthlyDataRecords = "csp_GetNSPS4TMonthlyDataRecords";
        public const string cstrDBStoredProc_GetNSPS4TMonthlyDataRecords2 = "csp_GetNSPS4TMonthlyDataRecords2";
        public const string cstrDBStoredProc_UpdateNSPS4TMonthlyDataRecord = "csp_UpdateNSPS4TMonthlyDataRecord";
        public const string cstrDBStoredProc_DeleteNSPS4TMonthlyDataRecord = "csp_DeleteNSPS4TMonthlyDataRecord";

        /// <summary>
        /// Maximum widths in characters for Breeze columns, e.g. an ORIS value has at most 6
        /// characters.
        /// </summary>
        public const int clngDBFieldLength_Breeze_ORIS = 6;
        public const int clngDBFieldLength_Breeze_USPID = 6;
        public const int clngDBFieldLength_Breeze_DocType = 20;
        public const int clngDBFieldLength_Breeze_DocName = 200;
        public const int clngDBFieldLength_Breeze_ContentType = 20;
        public const int clngDBFieldLength_Breeze_RunBy = 128;
        public const int clngDBFieldLength_Breeze_RunResult = 20;

        /// <summary>
        /// Run type codes; the QA sub-types use longer codes than the plain QA code, up to 10
        /// characters.
        /// </summary>
        public const string cstrBreezeRunType_Emissions = "EM";
        public const string cstrBreezeRunType_QACert = "QA";
        public const string cstrBreezeRunType_QACert_FFTLBaseline = "QA_FF2LBAS";
        public const string cstrBreezeRunType_QACert_FFTLTest = "QA_FF2LTST";
        public const string cstrBreezeRunType_QACert_SFTLCheck = "QA_F2LCHK";

        //Doc Types
        public const string cstrBreezeDocType_MonPlan = "MP";
        /// <summary>
        /// EM and QA reuse the same strings as the run types. The longest code, PROGRESS, has 8
        /// characters, within the doc type width of 20.
        /// </summary>
        public const string cstrBreezeDocType_EmissionsReport = "EM";
        public const string cstrBreezeDocType_QAReport = "QA";
        public const string cstrBreezeDocType_Log = "LOG";
        public const string cstrBreezeDocType_DiagnosticData = "DIAG";
        public const string cstrBreezeDocType_Progress = "PROGRESS";

        //Note: Keep values lower case to keep HTML headers from breaking
        public const string cstrBreezeDocContentType_Text = "text/plain";
        /// <summary>
        /// The longest value, application/json, has 16 characters, within the content type width of
        /// 20.
        /// </summary>
        public const string cstrBreezeDocContentType_CSV = "text/csv";
        public const string cstrBreezeDocContentType_XML = "application/xml";
        public const string cstrBreezeDocContentType_JSON = "application/json";

        /// <summary>
        /// One extension for each content type above, listed in the same order.
        /// </summary>
        public const string cstrBreezeDocExtension_Text = ".txt";
        public const string cstrBreezeDocExtension_CSV = ".csv";
        public const string cstrBreezeDocExtension_XML = ".xml";
        public const string cstrBreezeDocExtension_JSON = ".json";

        /// <summary>
        /// Stored as content when a document has no body.
        /// </summary>
        public const string cstrBreezeContent_EmptyString = "";

        /// <summary>
        /// Run result codes; the longest, INPROGRESS, has 10 characters, within the result width of
        /// 20.
        /// </summary>
        public const string cstrBreezeRunResult_InProgress = "INPROGRESS";
        public const string cstrBreezeRunResult_Success = "OK";
        public const string cstrBreezeRunResult_SuccessWithErrors = "OKERR";
        public const string cstrBreezeRunResult_Fail = "FAIL";
        public const string cstrBreezeRunResult_Cancel = "CANCEL";
    }
}
