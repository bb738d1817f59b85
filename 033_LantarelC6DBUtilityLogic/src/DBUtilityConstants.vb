' Holds the fixed text the database utility works from: executable and switch names, name patterns
' for extract, backup and batch files, connection-string markers, table and time-column names, and
' templates for bcp, sqlcmd and SQL statements. Templates carry brace tokens such as {SERVER},
' {TABLENAME} or {STARTDATE}, and capital placeholder words such as SITEID, YYYYMMDD and Qn, which
' stay literal here and must be replaced before the text can run. Date windows in the SQL
' templates are half-open, start inclusive and end exclusive. The delete-before-merge templates
' repeat the windows of the matching extract templates. The pipe-joined table lists at the end are
' built at startup and framed by pipes so that a substring search matches whole names.
Option Explicit On

Public Module DBUtilityConstants
    Public Const cDatabaseUtility As String = "CeDAR Database Utility"

    Public Const cDatabaseUtilityEXE As String = "CedarDBUtility.exe"

    ''' <summary>
    ''' Limit on the number of characters in a site identifier.
    ''' </summary>
    Public Const cSiteIDMaxLength As Long = 10

    ''' <summary>
    ''' Command-line switches for the utility executable; the leading slash is part of each value,
    ''' so any comparison must include it.
    ''' </summary>
    Public Const cDBUtilityCmdLine_Option_SplashScreenForExtract = "/SplashScreenForExtract"

    Public Const cDBUtilityCmdLine_Option_SplashScreenForMerge = "/SplashScreenForMerge"

    Public Const cDBUtilityCmdLine_Option_SplashScreenForPurge = "/SplashScreenForPurge"

    ''' <summary>
    ''' Folder-name patterns in which SITEID, YYYYMMDD and Qn are literal placeholder words; the
    ''' default form holds two dates joined by a hyphen, and the download forms hold a single date
    ''' or quarter.
    ''' </summary>
    Public Const cExtractFolderName_Default_Format As String = "SITEID_YYYYMMDD-YYYYMMDD"

    Public Const cExtractFolderNameForDownload_OneQuarter_Format As String = "SITEID_YYYYQn"

    Public Const cExtractFolderNameForDownload_OneDay_Format As String = "SITEID_YYYYMMDD"

    ''' <summary>
    ''' Short-term variants place the DataPointsST table name between the site and the date part.
    ''' </summary>
    Public Const cExtractFolderNameForDownload_ShortTermData_OneDay_Format As String = "SITEID_DataPointsST_YYYYMMDD"

    Public Const cExtractFolderNameForDownload_ShortTermData_MultipleDay_Format As String = "SITEID_DataPointsST_YYYYMMDD-YYYYMMDD"

    ''' <summary>
    ''' Start and end markers that bracket a value in a connection string; in 'Server=S1;user id=U;'
    ''' the server value is the text between 'Server=' and the next ';'.
    ''' </summary>
    Public Const cServerNameSearch_StartChar As String = "Server="

    Public Const cServerNameSearch_EndChar As String = ";"

    Public Const cUserIDSearch_StartChar As String = "user id="

    Public Const cUserIDSearch_EndChar As String = ";"

    ''' <summary>
    ''' Two spellings are kept for the password keyword (password= and pwd=) and for the database
    ''' keyword (Database= and Initial Catalog=), and each pair ends at ';'.
    ''' </summary>
    Public Const cpasswordSearch1_StartChar As String = "password="

    Public Const cpasswordSearch1_EndChar As String = ";"

    Public Const cpasswordSearch2_StartChar As String = "pwd="

    Public Const cpasswordSearch2_EndChar As String = ";"

    Public Const cDatabaseNameSearch1_StartChar As String = "Database="

    Public Const cDatabaseNameSearch1_EndChar As String = ";"

    Public Const cDatabaseNameSearch2_StartChar As String = "Initial Catalog="

    Public Const cDatabaseNameSearch2_EndChar As String = ";"

    Public Const cIntervalTypeSearch_ShortTermData As String = "1m"

    ''' <summary>
    ''' Connection-string template whose four brace tokens are each replaced by a value; its
    ''' keywords are lower case, while the Server= and Database= search markers above are
    ''' capitalised.
    ''' </summary>
    Public Const cConnectionString As String = "server={SERVER}; user id={USERID}; password={PASSWORD}; initial catalog={DATABASENAME}"

    ''' <summary>
    ''' Name, extension, key prefixes, delimiter and expected line count for the lookup text file,
    ''' whose name joins as Lookup.txt.
    ''' </summary>
    Public Const cLookupFileName As String = "Lookup"

    Public Const cLookupFileExtension As String = "txt"

    Public Const cLookupFile_SiteID As String = "SiteID="

    Public Const cLookupFile_StartDate As String = "StartDate="

    Public Const cLookupFile_EndDate As String = "EndDate="

    Public Const cLookupFile_Delimiter As String = ","

    Public Const cLookupFile_NumberOfLines As Integer = 3

    ''' <summary>
    ''' Zip and batch file names use the same pattern as the default extract folder and differ only
    ''' by extension (.zip or .bat).
    ''' </summary>
    Public Const cExtractZipFileName_DefaultFormat As String = "SITEID_YYYYMMDD-YYYYMMDD"

    Public Const cExtractZipFile_Extension As String = "zip"

    Public Const cBatchFileName_DefaultFormat As String = "SITEID_YYYYMMDD-YYYYMMDD"

    Public Const cBatchFileName_FileExtension As String = "bat"

    ''' <summary>
    ''' The default data file name is just the table token; the short-term form adds the day, tag
    ''' and interval, giving for example YYYYMMDD_DataPointsST_42_1m.dat once the tokens are filled.
    ''' </summary>
    Public Const cTableExtractFileName_DefaultFormat As String = "{TABLENAME}"

    Public Const cTableExtractFileName_ShortTermData_Format As String = "YYYYMMDD_{TABLENAME}_{TAGVALUE}_{INTERVALTYPE}"

    Public Const cTableExtractFileName_FileExtension As String = "dat"

    ''' <summary>
    ''' Format files pair with data files through the _FORMAT suffix and the .xml extension, which
    ''' matches the XML format file produced by bcp's -x switch.
    ''' </summary>
    Public Const cTableFormatFileName_DefaultFormat As String = "{TABLENAME}_FORMAT"

    Public Const cTableFormatFileName_FileExtension As String = "xml"

    ''' <summary>
    ''' .NET custom date formats: yyyyMMdd_HHmmss gives eight date digits, an underscore and six
    ''' 24-hour time digits, and the backup variant omits the underscore.
    ''' </summary>
    Public Const cFileGenDate_Format As String = "yyyyMMdd_HHmmss"

    Public Const cOneDayDate_Format As String = "yyyyMMdd"

    ''' <summary>
    ''' The unseparated yyyyMMdd date part is read the same way by SQL Server under any language
    ''' setting, which suits the quoted date literals in the templates below.
    ''' </summary>
    Public Const cDateFormat As String = "yyyyMMdd HH:mm:ss"

    Public Const cBackupDate_Format As String = "yyyyMMdd"

    Public Const cFileGenDateForBackup_Format As String = "yyyyMMddHHmmss"

    ''' <summary>
    ''' Backup names place the site and a single day before the table token, so each table in a
    ''' one-day backup gets its own file.
    ''' </summary>
    Public Const cOneDayBackupFolderName_Format As String = "SITEID_YYYYMMDD"

    Public Const cBackupFileName_Format As String = "SITEID_YYYYMMDD_{TABLENAME}"

    Public Const cBatchFileName_ForPurge As String = "SITEID_YYYYMMDD_PURGE"

    ''' <summary>
    ''' Each table is paired with the column its templates filter by time: StartDate or QAStartDate
    ''' for data and QA tables, and TStamp, ModDate, ActiveDate or RecordCreationTime for the
    ''' others.
    ''' </summary>
    Public Const cDBTable_ConfigData As String = "ConfigData"

    Public Const cDBTable_UserConfigData As String = "UserConfigData"

    Public Const cDBTable_Alarms As String = "Alarms"

    Public Const cDBFieldName_Alarms_ActiveDate As String = "ActiveDate"

    Public Const cDBTable_Constants As String = "Constants"

    Public Const cDBFieldName_Constants_StartDate As String = "StartDate"

    Public Const cDBTable_ConstantsAudit As String = "ConstantsAudit"

    Public Const cDBFieldName_ConstantsAudit_StartDate As String = "StartDate"

    Public Const cDBTable_DataPoints As String = "DataPoints"

    Public Const cDBFieldName_DataPoints_StartDate As String = "StartDate"

    Public Const cDBTable_DataPointsAudit As String = "DataPointsAudit"

    Public Const cDBFieldName_DataPointsAudit_StartDate As String = "StartDate"

    Public Const cDBTable_QADaily As String = "QADaily"

    Public Const cDBFieldName_QADaily_QAStartDate As String = "QAStartDate"

    Public Const cDBTable_QADailyAudit As String = "QADailyAudit"

    Public Const cDBFieldName_QADailyAudit_QAStartDate As String = "QAStartDate"

    Public Const cDBTable_QATests As String = "QATests"

    Public Const cDBFieldName_QATests_QAStartDate As String = "QAStartDate"

    Public Const cDBTable_QATestsAudit As String = "QATestsAudit"

    Public Const cDBFieldName_QATestsAudit_QAStartDate As String = "QAStartDate"

    Public Const cDBTable_IOAuditDataST As String = "IOAuditDataST"

    Public Const cDBFieldName_IOAuditDataST_TStamp As String = "TStamp"

    Public Const cDBTable_DataPointsST As String = "DataPointsST"

    Public Const cDBFieldName_DataPointsST_StartDate As String = "StartDate"

    Public Const cDBTable_DataPointsSTAudit As String = "DataPointsSTAudit"

    Public Const cDBFieldName_DataPointsSTAudit_StartDate As String = "StartDate"

    ''' <summary>
    ''' Stored procedure name; none of the table lists below include it.
    ''' </summary>
    Public Const cDBStoredProc_GetDataPointsSTCountByTag As String = "csp_GetDataPointsSTCountByTag"

    Public Const cDBTable_CurrentIO As String = "CurrentIO"

    Public Const cDBFieldName_CurrentIO_TStamp As String = "TStamp"

    Public Const cDBTable_CurrentData As String = "CurrentData"

    Public Const cDBFieldName_CurrentData_TStamp As String = "TStamp"

    Public Const cDBTable_CurrentUI As String = "CurrentUI"

    Public Const cDBFieldName_CurrentUI_ModDate As String = "ModDate"

    Public Const cDBTable_HistoryData As String = "HistoryData"

    Public Const cDBFieldName_HistoryData_TStamp As String = "TStamp"

    Public Const cDBTable_Messages As String = "Messages"

    Public Const cDBFieldName_Messages_RecordCreationTime As String = "RecordCreationTime"

    ''' <summary>
    ''' Direction keywords as written on the bcp command line; the merge value is 'in' and the
    ''' extract value is 'queryout', which exports a query result instead of a whole table.
    ''' </summary>
    Public Const cDirectionOfBulkCopy_in As String = "in"

    Public Const cDirectionOfBulkCopy_out As String = "out"

    Public Const cDirectionOfBulkCopy_format As String = "format"

    Public Const cDirectionOfBulkCopy_queryout As String = "queryout"

    Public Const cDirectionofBulkCopy_MergeCedar5Databases As String = "in"

    Public Const cDirectionOfBulkCopy_ExtractCedar5Databases As String = "queryout"

    ''' <summary>
    ''' 'format nul -x -f' makes bcp write an XML format file that describes the table without
    ''' copying any data; -n uses native types, -T a trusted Windows login and -S the server.
    ''' </summary>
    Public Const cCommandLineForCreatingFormatFile As String = "bcp {DATABASENAME}.dbo.{TABLENAME} format nul -x -f ""{FORMATFILE}"" -n -T -S {SERVERNAME}"

    ''' <summary>
    ''' Exports the query result to {DATAFILE} through the format file: -m 1 sets the error limit to
    ''' one, -k keeps NULLs instead of applying column defaults, and -q turns QUOTED_IDENTIFIER on.
    ''' {SQL} sits inside double quotes, so the SQL templates use only square brackets and single
    ''' quotes.
    ''' </summary>
    Public Const cCommandLineForExtract As String = "bcp ""{SQL}"" queryout ""{DATAFILE}"" -m 1 -f ""{FORMATFILE}"" -k -q -T -S {SERVERNAME}"

    ''' <summary>
    ''' Config tables have no time window, so every row of the site is taken; OPTION(MAXDOP 1)
    ''' limits each statement to a single-threaded plan.
    ''' </summary>
    Public Const cSQLforExtract_Cedar5Config As String = "SELECT * FROM [{DATABASENAME}].[dbo].[{TABLENAME}] WHERE [SiteID]= '{SITEID}' OPTION(MAXDOP 1);"

    ''' <summary>
    ''' Generic half-open window on {TIMEFIELD}: a row stamped exactly at ENDDATE belongs to the
    ''' next range and is not exported twice across adjacent ranges.
    ''' </summary>
    Public Const cSQLforExtract_Cedar5Database_Other As String = "SELECT * FROM [{DATABASENAME}].[dbo].[{TABLENAME}] WHERE ([SiteID]= '{SITEID}') AND " &
                                                                 "([{TIMEFIELD}] >= '{STARTDATE}' AND [{TIMEFIELD}] < '{ENDDATE}') OPTION(MAXDOP 1);"

    ''' <summary>
    ''' Overlap test for validity periods: a row is taken when it starts before the range ends and
    ''' ends on or after the range starts, with NULL on either side treated as open. A row whose
    ''' StartDate is before STARTDATE and whose EndDate is NULL is therefore included.
    ''' </summary>
    Public Const cSQLforExtract_Cedar5Data_Constants As String = "SELECT * FROM [{DATABASENAME}].[dbo].[{TABLENAME}] WHERE ([SiteID]= '{SITEID}') AND " &
                                                                 "([StartDate] < '{ENDDATE}' OR [StartDate] IS NULL) AND " &
                                                                 "([EndDate] >= '{STARTDATE}' OR [EndDate] IS NULL) OPTION(MAXDOP 1);"

    ''' <summary>
    ''' Same text as the Constants template; the audit table is filtered by its own StartDate and
    ''' EndDate columns.
    ''' </summary>
    Public Const cSQLforExtract_Cedar5Data_ConstantsAudit As String = "SELECT * FROM [{DATABASENAME}].[dbo].[{TABLENAME}] WHERE ([SiteID]= '{SITEID}') AND " &
                                                                      "([StartDate] < '{ENDDATE}' OR [StartDate] IS NULL) AND " &
                                                                      "([EndDate] >= '{STARTDATE}' OR [EndDate] IS NULL) OPTION(MAXDOP 1);"

    ''' <summary>
    ''' QA tables use the same half-open window, applied to QAStartDate.
    ''' </summary>
    Public Const cSQLforExtract_Cedar5Data_QADailyAndQATests As String = "SELECT * FROM [{DATABASENAME}].[dbo].[{TABLENAME}] WHERE ([SiteID]= '{SITEID}') AND " &
                                                                    "([QAStartDate] >= '{STARTDATE}' AND [QAStartDate] < '{ENDDATE}') " &
                                                                    "OPTION(MAXDOP 1);"

    ''' <summary>
    ''' Audit rows are chosen through their parent row via RecordID_FK. {TABLENAME} names the audit
    ''' table and also selects which parent table, QADaily or QATests, is searched.
    ''' </summary>
    Public Const cSQLforExtract_Cedar5Data_QADailyAndQATestsAudit As String = "SELECT A.* FROM [{DATABASENAME}].[dbo].[{TABLENAME}] AS A WHERE A.[RecordID_FK] IN (" &
                                                                              "SELECT Q.[RecordID] FROM [{DATABASENAME}].[dbo].[QADaily] AS Q WHERE '{TABLENAME}'='QADailyAudit' AND Q.[SiteID]='{SITEID}' AND Q.[QAStartDate]>='{STARTDATE}' AND Q.[QAStartDate]<'{ENDDATE}' " &
                                                                              "UNION ALL SELECT T.[RecordID] FROM [{DATABASENAME}].[dbo].[QATests] AS T WHERE '{TABLENAME}'='QATestsAudit' AND T.[SiteID]='{SITEID}' AND T.[QAStartDate]>='{STARTDATE}' AND T.[QAStartDate]<'{ENDDATE}') OPTION(MAXDOP 1);"

    Public Const cSQLforExtract_Cedar5Data_DataPoints As String = "SELECT * FROM [{DATABASENAME}].[dbo].[{TABLENAME}] WHERE ([SiteID]= '{SITEID}') AND " &
                                                          "([StartDate] >= '{STARTDATE}' AND [StartDate] < '{ENDDATE}') " &
                                                          "OPTION(MAXDOP 1);"


    ''' <summary>
    ''' Audit rows have no site or date filter of their own. They are picked by joining to their
    ''' parent DataPoints row, so they follow exactly the parents that the DataPoints template
    ''' selects. Both table names are fixed here, and {TABLENAME} is not used.
    ''' </summary>
    Public Const cSQLforExtract_Cedar5Data_DataPointsAudit As String = "SELECT A.* FROM [{DATABASENAME}].[dbo].[DataPointsAudit] AS A INNER JOIN [{DATABASENAME}].[dbo].[DataPoints] AS D ON A.[RecordID_FK] = D.[RecordID] " &
                                                          "WHERE D.[SiteID]='{SITEID}' AND D.[StartDate]>='{STARTDATE}' AND D.[StartDate]<'{ENDDATE}' OPTION(MAXDOP 1);"


    ''' <summary>
    ''' The short-term extract narrows the window to one tag and one interval type, which matches
    ''' the per-tag data file name pattern.
    ''' </summary>
    Public Const cSQLforExtract_Cedar5Data_DataPointsST As String = "SELECT * FROM [{DATABASENAME}].[dbo].[{TABLENAME}] WHERE ([SiteID]= '{SITEID}') AND " &
                                                            "([TagID] = '{TAGVALUE}') AND " &
                                                            "([IntervalType]='{INTERVALTYPE}') AND " &
                                                            "([StartDate] >= '{STARTDATE}' AND [StartDate] < '{ENDDATE}') " &
                                                            "OPTION(MAXDOP 1);"

    ''' <summary>
    ''' Joins to the parent DataPointsST row with the same tag, interval and date filters, so the
    ''' audit rows match the parent rows that are extracted.
    ''' </summary>
    Public Const cSQLforExtract_Cedar5Data_DataPointsSTAudit As String = "SELECT A.* FROM [{DATABASENAME}].[dbo].[DataPointsSTAudit] AS A INNER JOIN [{DATABASENAME}].[dbo].[DataPointsST] AS D ON A.[RecordID_FK] = D.[RecordID] " &
                                                            "WHERE D.[SiteID]='{SITEID}' AND D.TagID='{TAGVALUE}' AND D.IntervalType='{INTERVALTYPE}' AND D.[StartDate]>='{STARTDATE}' AND D.[StartDate]<'{ENDDATE}' OPTION(MAXDOP 1);"

    ''' <summary>
    ''' Imports {DATAFILE} with the same format file and the same -m, -k and -q switches as the
    ''' extract, so a file written by the extract command loads back column for column.
    ''' </summary>
    Public Const cCommandLineForMerge As String = "bcp {DATABASENAME}.dbo.{TABLENAME} in ""{DATAFILE}"" -m 1 -f ""{FORMATFILE}"" -k -q -T -S {SERVERNAME}"

    ''' <summary>
    ''' -Q runs the statement and exits, -t 600 times out a query after 600 seconds, -I turns quoted
    ''' identifiers on, -b makes sqlcmd return a nonzero exit code on SQL errors, and -X disables
    ''' the ED and !! commands.
    ''' </summary>
    Public Const cCommandLine_SqlCmdExecuteSql As String = "sqlcmd -S {SERVERNAME} -d {DATABASENAME} -Q ""{SQL}"" -t 600 -I -b -X"

    ''' <summary>
    ''' WITH (PAGLOCK) makes the delete take page locks instead of row locks.
    ''' </summary>
    Public Const cSQLforDeleteData_Cedar5Config As String = "DELETE FROM [{DATABASENAME}].[dbo].[{TABLENAME}] WITH (PAGLOCK) WHERE [SiteID]= '{SITEID}' OPTION(MAXDOP 1);"

    ''' <summary>
    ''' Each delete window matches its extract window, so the rows of a range can be removed before
    ''' the same range is loaded again.
    ''' </summary>
    Public Const cSQLforDeleteDataBeforeMerge_Cedar5Database As String = "DELETE FROM [{DATABASENAME}].[dbo].[{TABLENAME}] WITH (PAGLOCK) WHERE ([SiteID]= '{SITEID}') AND " &
                                                                         "([{TIMEFIELD}] >= '{STARTDATE}' AND [{TIMEFIELD}] < '{ENDDATE}') OPTION(MAXDOP 1);"

    ''' <summary>
    ''' Short-term delete is limited to one tag and one interval type, the same as the short-term
    ''' extract.
    ''' </summary>
    Public Const cSQLforDeleteDataBeforeMerge_Cedar5Data_DataPointsST As String = "DELETE FROM [{DATABASENAME}].[dbo].[{TABLENAME}] WITH (PAGLOCK) WHERE ([SiteID]= '{SITEID}') AND " &
                                                        "([TagID] = '{TAGVALUE}') AND " &
                                                        "([IntervalType]='{INTERVALTYPE}') AND " &
                                                        "([{TIMEFIELD}] >= '{STARTDATE}' AND [{TIMEFIELD}] < '{ENDDATE}') OPTION(MAXDOP 1);"

    ''' <summary>
    ''' Uses the same open-ended overlap test as the Constants extract, so it removes exactly the
    ''' rows that extract would select.
    ''' </summary>
    Public Const cSQLforDeleteDataBeforeMerge_Cedar5Data_ConstantsOrConstantsAudit As String = "DELETE FROM [{DATABASENAME}].[dbo].[{TABLENAME}] WITH (PAGLOCK) WHERE ([SiteID]= '{SITEID}') AND " &
                                                                       "([StartDate] < '{ENDDATE}' OR [StartDate] IS NULL) AND " &
                                                                       "([EndDate] >= '{STARTDATE}' OR [EndDate] IS NULL) OPTION(MAXDOP 1);"

    ''' <summary>
    ''' Purge removes every row of the site that is older than PURGEDATE and has no lower bound.
    ''' </summary>
    Public Const cSQLforPurge_Cedar5Database As String = "DELETE FROM [{DATABASENAME}].[dbo].[{TABLENAME}] WITH (PAGLOCK) WHERE ([SiteID]= '{SITEID}') AND " &
                                                         "([{TIMEFIELD}] < '{PURGEDATE}') OPTION(MAXDOP 1);"

    Public Const cSQLforPurge_Cedar5Database_DataPoints As String = ":EXIT( EXEC [{DATABASENAME}].[dbo].[{SPNAME}] @siteID = '{SITEID}', @firstDateInDeleteRange = NULL, @firstDateAfterDeleteRange = '{PURGEDATE}', @maxSecondsToRun = 540; )"

    ''' <summary>
    ''' Constants are purged by EndDate only; a NULL EndDate compares as unknown, so open-ended rows
    ''' are never purged.
    ''' </summary>
    Public Const cSQLforPurge_Cedar5Data_ConstantsOrConstantsAudit As String = "DELETE FROM [{DATABASENAME}].[dbo].[{TABLENAME}] WITH (PAGLOCK) WHERE ([SiteID]= '{SITEID}') AND " &
                                                         "([EndDate] < '{PURGEDATE}') OPTION(MAXDOP 1);"

    ''' <summary>
    ''' Calls {SPNAME} for one site with a NULL audit group.
    ''' </summary>
    Public Const cstrSQLforCallingSP_PopulateIOAuditGroupsST As String = "EXEC [{DATABASENAME}].[dbo].[{SPNAME}] @siteID = '{SITEID}', @auditGroupID = NULL"

    ''' <summary>
    ''' View names with the C5BcpImport suffix, one each for UserConfigData, Constants, DataPoints,
    ''' QADaily, QATests and DataPointsST.
    ''' </summary>
    Public Const cView_UserConfigData_C5BcpImport As String = "View_UserConfigData_C5BcpImport"

    Public Const cView_Constants_C5BcpImport As String = "View_Constants_C5BcpImport"

    Public Const cView_DataPoints_C5BcpImport As String = "View_DataPoints_C5BcpImport"

    Public Const cView_QADaily_C5BcpImport As String = "View_QADaily_C5BcpImport"

    Public Const cView_QATests_C5BcpImport As String = "View_QATests_C5BcpImport"

    Public Const cView_DataPointsST_C5BcpImport As String = "View_DataPointsST_C5BcpImport"

    ''' <summary>
    ''' Declared ReadOnly rather than Const because String.Join runs at startup. The empty first and
    ''' last entries make the result start and end with '|', as in
    ''' '|CONFIGDATA|USERCONFIGDATA|...|UITAGDEF|', so a search for '|DATAPOINTS|' finds that table
    ''' and not DATAPOINTSAUDIT. The text is upper case, so callers must upper-case their input
    ''' before searching.
    ''' </summary>
    Public ReadOnly cListOfTablesInCeDAR5Databases As String = String.Join("|", {"",
                        cDBTable_ConfigData,
                        cDBTable_UserConfigData,
                        cDBTable_Alarms,
                        cDBTable_Constants,
                        cDBTable_ConstantsAudit,
                        cDBTable_DataPoints,
                        cDBTable_DataPointsAudit,
                        cDBTable_QADaily,
                        cDBTable_QADailyAudit,
                        cDBTable_QATests,
                        cDBTable_QATestsAudit,
                        cDBTable_DataPointsST,
                        cDBTable_DataPointsSTAudit,
                        cDBTable_IOAuditDataST,
                        cDBTable_CurrentData,
                        cDBTable_CurrentIO,
                        cDBTable_CurrentUI,
                        cDBTable_HistoryData,
                        cDBTable_Messages,
                        "UIMCPCDef",
                        "UITagDef",
                        ""}).ToUpper

    ''' <summary>
    ''' Framed the same way; lists the tables that have no matching audit table.
    ''' </summary>
    Public ReadOnly cListOfTablesInCeDAR5DatabasesWithNoAuditTable As String = String.Join("|", {"",
                        cDBTable_ConfigData,
                        cDBTable_ConfigData,
                        cDBTable_UserConfigData,
                        cDBTable_Alarms,
                        cDBTable_IOAuditDataST,
                        cDBTable_CurrentData,
                        cDBTable_CurrentIO,
                        cDBTable_CurrentUI,
                        cDBTable_HistoryData,
                        cDBTable_Messages,
                        "UIMCPCDef",
                        "UITagDef",
                        ""}).ToUpper

    ''' <summary>
    ''' Framed the same way but not upper-cased, so a search matches only the original letter case,
    ''' such as '|DataPointsST|'.
    ''' </summary>
    Public ReadOnly cListOfTablesInCeDAR5DataShortTerm As String = String.Join("|", {"",
                        cDBTable_DataPointsST,
                        cDBTable_DataPointsSTAudit,
                        cDBTable_IOAuditDataST,
                        ""})

    ''' <summary>
    ''' Framed, upper-cased list of the tables handled by the normal merge method; no audit table,
    ''' DataPointsST or real-time table appears in it.
    ''' </summary>
    Public ReadOnly cListOfTablesUsingNormalMergeMethod As String = String.Join("|", {"",
                        cDBTable_ConfigData,
                        cDBTable_UserConfigData,
                        cDBTable_Alarms,
                        cDBTable_Constants,
                        cDBTable_DataPoints,
                        cDBTable_QADaily,
                        cDBTable_QATests,
                        cDBTable_IOAuditDataST,
                        ""}).ToUpper

    ''' <summary>
    ''' Comma-separated in original case with no framing delimiters:
    ''' CurrentData,CurrentIO,CurrentUI,HistoryData,Messages.
    ''' </summary>
    Public ReadOnly cListOfTablesInCeDAR5Realtime_Purging As String = String.Join(",", {cDBTable_CurrentData, cDBTable_CurrentIO, cDBTable_CurrentUI, cDBTable_HistoryData, cDBTable_Messages})


End Module
