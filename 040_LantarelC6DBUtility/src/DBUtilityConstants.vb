''' <summary>
''' Holds the fixed names, text templates and table lists for a database utility that extracts,
''' merges and purges per-site data with the bcp and sqlcmd command-line tools. Most templates carry
''' tokens in braces, such as {DATABASENAME}, {TABLENAME}, {SITEID}, {STARTDATE} and {ENDDATE},
''' which callers must replace before a command or query runs. The SQL templates are written to sit
''' inside the double-quoted {SQL} slot of the bcp and sqlcmd command lines, so they use only single
''' quotes. The pipe-delimited table lists are built once, at initialization, and begin and end with
''' a delimiter, so each name is enclosed as |NAME|.
''' </summary>
Public Module DBUtilityConstants

#Region "Cedar Database Utility Application Name"
    ''' <summary>
    ''' Display name and executable file name of the utility, kept together so window titles and
    ''' process launches use the same text.
    ''' </summary>
    Public Const cDatabaseUtility As String = "CeDAR Database Utility"
    Public Const cDatabaseUtilityEXE As String = "CedarDBUtility.exe"
#End Region

#Region "Constant Values for Cedar5 Sites"
    ''' <summary>
    ''' Upper bound on the length of a site ID, declared as Long rather than Integer.
    ''' </summary>
    Public Const cSiteIDMaxLength As Long = 10
#End Region

#Region "Cedar Database Utility Command Line Options"
    ''' <summary>
    ''' Switches passed on the utility's command line, one for each operation whose splash screen is
    ''' shown.
    ''' </summary>
    Public Const cDBUtilityCmdLine_Option_SplashScreenForExtract As String = "/SplashScreenForExtract"
    Public Const cDBUtilityCmdLine_Option_SplashScreenForMerge As String = "/SplashScreenForMerge"
    Public Const cDBUtilityCmdLine_Option_SplashScreenForPurge As String = "/SplashScreenForPurge"
#End Region

#Region "As Constants for Extraction"
    ''' <summary>
    ''' Folder name patterns for extracted data. The uppercase words SITEID, YYYYMMDD and Qn are
    ''' placeholder text, not .NET format specifiers, so they must be replaced by the caller rather
    ''' than passed to Format or ToString.
    ''' </summary>
    Public Const cExtractFolderName_Default_Format As String = "SITEID_YYYYMMDD-YYYYMMDD"
    Public Const cExtractFolderNameForDownload_OneQuarter_Format As String = "SITEID_YYYYQn"
    Public Const cExtractFolderNameForDownload_OneDay_Format As String = "SITEID_YYYYMMDD"
    Public Const cExtractFolderNameForDownload_ShortTermData_OneDay_Format As String = "SITEID_DataPointsST_YYYYMMDD"
    Public Const cExtractFolderNameForDownload_ShortTermData_MultipleDay_Format As String = "SITEID_DataPointsST_YYYYMMDD-YYYYMMDD"

    ''' <summary>
    ''' Marker pairs for pulling values out of a connection string: a value is the text after the
    ''' start marker up to the next semicolon. Password and database each have two alternatives
    ''' because connection strings may spell these keys either way.
    ''' </summary>
    Public Const cServerNameSearch_StartChar As String = "Server="
    Public Const cServerNameSearch_EndChar As String = ";"
    Public Const cUserIDSearch_StartChar As String = "user id="
    Public Const cUserIDSearch_EndChar As String = ";"
    Public Const cpasswordSearch1_StartChar As String = "password="
    Public Const cpasswordSearch1_EndChar As String = ";"
    Public Const cpasswordSearch2_StartChar As String = "pwd="
    Public Const cpasswordSearch2_EndChar As String = ";"
    Public Const cDatabaseNameSearch1_StartChar As String = "Database="
    Public Const cDatabaseNameSearch1_EndChar As String = ";"
    Public Const cDatabaseNameSearch2_StartChar As String = "Initial Catalog="
    Public Const cDatabaseNameSearch2_EndChar As String = ";"

    ''' <summary>
    ''' Interval type that marks short-term data; it matches the IntervalType column in the
    ''' short-term queries and fills {INTERVALTYPE} in short-term file names.
    ''' </summary>
    Public Const cIntervalTypeSearch_ShortTermData As String = "1m"

    'Connection String for Cedar5 DBs
    Public Const cConnectionString As String = "server={SERVER}; user id={USERID}; password={PASSWORD}; initial catalog={DATABASENAME}"

    'Lookup file related constants
    Public Const cLookupFileName As String = "Lookup"
    ''' <summary>
    ''' The lookup file is named Lookup.txt and holds three lines keyed SiteID=, StartDate= and
    ''' EndDate=, which is why the expected line count is 3.
    ''' </summary>
    Public Const cLookupFileExtension As String = "txt"
    Public Const cLookupFile_SiteID As String = "SiteID="
    Public Const cLookupFile_StartDate As String = "StartDate="
    Public Const cLookupFile_EndDate As String = "EndDate="
    Public Const cLookupFile_Delimiter As String = ","
    Public Const cLookupFile_NumberOfLines As Integer = 3

    ''' <summary>
    ''' Zip archive names use the same site and date range pattern as the default extract folder.
    ''' </summary>
    Public Const cExtractZipFileName_DefaultFormat As String = "SITEID_YYYYMMDD-YYYYMMDD"
    Public Const cExtractZipFile_Extension As String = "zip"
#End Region

#Region "File Name Formats for Files Created by Extraction Process"

    'Batch file name
    Public Const cBatchFileName_DefaultFormat As String = "SITEID_YYYYMMDD-YYYYMMDD"
    ''' <summary>
    ''' Extension of the generated batch file that runs the bcp command lines.
    ''' </summary>
    Public Const cBatchFileName_FileExtension As String = "bat"

    'Data file name
    Public Const cTableExtractFileName_DefaultFormat As String = "{TABLENAME}"
    ''' <summary>
    ''' Short-term data files are split by day, tag and interval type, so each file name carries all
    ''' three, matching the per-tag filter of the short-term extract query.
    ''' </summary>
    Public Const cTableExtractFileName_ShortTermData_Format As String = "YYYYMMDD_{TABLENAME}_{TAGVALUE}_{INTERVALTYPE}"
    Public Const cTableExtractFileName_FileExtension As String = "dat"

    'Format file name
    Public Const cTableFormatFileName_DefaultFormat As String = "{TABLENAME}_FORMAT"
    ''' <summary>
    ''' Format files are XML because the format-file command line passes -x to bcp.
    ''' </summary>
    Public Const cTableFormatFileName_FileExtension As String = "xml"
#End Region

#Region "Date Formats Used by Extraction Process"
    ''' <summary>
    ''' These three are real .NET custom date formats (yyyy, MM, HH, mm, ss), unlike the uppercase
    ''' placeholder patterns used elsewhere in this module.
    ''' </summary>
    Public Const cFileGenDate_Format As String = "yyyyMMdd_HHmmss"
    Public Const cOneDayDate_Format As String = "yyyyMMdd"
    Public Const cDateFormat As String = "yyyyMMdd HH:mm:ss"
#End Region

#Region "File Name Formats for Files to Backup"
    ''' <summary>
    ''' Backup name patterns again use uppercase placeholder tokens that callers replace themselves,
    ''' not .NET date formats.
    ''' </summary>
    Public Const cBackupDate_Format As String = "YYYYMMDD"
    Public Const cFileGenDateForBackup_Format As String = "YYYYMMDDHHnnss"
    Public Const cOneDayBackupFolderName_Format As String = "SITEID_YYYYMMDD"
    Public Const cBackupFileName_Format As String = "SITEID_YYYYMMDD_{TABLENAME}"
    Public Const cBatchFileName_ForPurge As String = "SITEID_YYYYMMDD_PURGE"
#End Region

#Region "CEDAR 5 DB Tables"
    ''' <summary>
    ''' Each table constant is followed by the name of its date or time column, the value for
    ''' {TIMEFIELD}. The config tables have none, which fits the config queries filtering by SiteID
    ''' alone.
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
    ''' Name of the stored procedure that returns short-term data point counts per tag.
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

#End Region

#Region "Direction of BCP Command"
    ''' <summary>
    ''' Direction words for bcp: in loads a file into a table, out and queryout write to a file,
    ''' format produces a format file.
    ''' </summary>
    Public Const cDirectionOfBulkCopy_in As String = "in"
    Public Const cDirectionOfBulkCopy_out As String = "out"
    Public Const cDirectionOfBulkCopy_format As String = "format"
    Public Const cDirectionOfBulkCopy_queryout As String = "queryout"
    ''' <summary>
    ''' Merging loads whole files into tables with in, while extraction uses queryout so that a
    ''' filtered SQL query, not a whole table, chooses the exported rows.
    ''' </summary>
    Public Const cDirectionofBulkCopy_MergeCedar5Databases As String = cDirectionOfBulkCopy_in
    Public Const cDirectionOfBulkCopy_ExtractCedar5Databases As String = cDirectionOfBulkCopy_queryout
#End Region

#Region "Command Line Strings for Processing Cedar5 Databases"

    'Use lowercase instead of uppercase for readability
    Public Const cCommandLineForCreatingFormatFile As String = "bcp {DATABASENAME}.dbo.{TABLENAME} format nul -x -f ""{FORMATFILE}"" -n -T -S {SERVERNAME}"

#Region "Command Line Strings for Extracting Data from Cedar5 Databases"
    'Use lowercase instead of uppercase for readability
    Public Const cCommandLineForExtract As String = "bcp ""{SQL}"" queryout ""{DATAFILE}"" -m 1 -f ""{FORMATFILE}"" -k -q -T -S {SERVERNAME}"


    'Config Data in Cedar5 DBs
    Public Const cSQLforExtract_Cedar5Config As String = "SELECT * FROM [{DATABASENAME}].[dbo].[{TABLENAME}] WHERE [SiteID]= '{SITEID}' OPTION(MAXDOP 1);"

    'Other Data in Cedar5 DBs
    Public Const cSQLforExtract_Cedar5Database_Other As String = "SELECT * FROM [{DATABASENAME}].[dbo].[{TABLENAME}] WHERE ([SiteID]= '{SITEID}') AND ([{TIMEFIELD}] >= '{STARTDATE}' AND [{TIMEFIELD}] < '{ENDDATE}') OPTION(MAXDOP 1);"

    'Data points related tables in Cedar5 DB
    Public Const cSQLforExtract_Cedar5Data_Constants As String = "SELECT * FROM [{DATABASENAME}].[dbo].[{TABLENAME}] WHERE ([SiteID]= '{SITEID}') AND ([StartDate] < '{ENDDATE}' OR [StartDate] IS NULL) AND ([EndDate] >= '{STARTDATE}' OR [EndDate] IS NULL) OPTION(MAXDOP 1);"
    ''' <summary>
    ''' Selects rows whose validity span overlaps the requested range: StartDate before the range
    ''' end and EndDate on or after the range start, with a null on either side treated as
    ''' open-ended. A row with both dates null is therefore always selected for its site.
    ''' </summary>
    Public Const cSQLforExtract_Cedar5Data_ConstantsAudit As String = "SELECT * FROM [{DATABASENAME}].[dbo].[{TABLENAME}] WHERE ([SiteID]= '{SITEID}') AND ([StartDate] < '{ENDDATE}' OR [StartDate] IS NULL) AND ([EndDate] >= '{STARTDATE}' OR [EndDate] IS NULL) OPTION(MAXDOP 1);"
    ''' <summary>
    ''' QADaily and QATests use a half-open range on QAStartDate: the start day is included and the
    ''' end date is excluded, so consecutive ranges do not repeat rows.
    ''' </summary>
    Public Const cSQLforExtract_Cedar5Data_QADailyAndQATests As String = "SELECT * FROM [{DATABASENAME}].[dbo].[{TABLENAME}] WHERE ([SiteID]= '{SITEID}') AND ([QAStartDate] >= '{STARTDATE}' AND [QAStartDate] < '{ENDDATE}') OPTION(MAXDOP 1);"
    ''' <summary>
    ''' Audit rows have no SiteID or date filter of their own here. They are picked through
    ''' RecordID_FK by their parent QADaily or QATests row. {TABLENAME} names the audit table
    ''' and selects which parent table is used.
    ''' </summary>
    Public Const cSQLforExtract_Cedar5Data_QADailyAndQATestsAudit As String = "SELECT A.* FROM [{DATABASENAME}].[dbo].[{TABLENAME}] AS A WHERE ('{TABLENAME}'='QADailyAudit' AND EXISTS (SELECT 1 FROM [{DATABASENAME}].[dbo].[QADaily] AS Q WHERE A.[RecordID_FK] = Q.[RecordID] AND Q.[SiteID]='{SITEID}' AND Q.[QAStartDate]>='{STARTDATE}' AND Q.[QAStartDate]<'{ENDDATE}')) OR ('{TABLENAME}'='QATestsAudit' AND EXISTS (SELECT 1 FROM [{DATABASENAME}].[dbo].[QATests] AS Q WHERE A.[RecordID_FK] = Q.[RecordID] AND Q.[SiteID]='{SITEID}' AND Q.[QAStartDate]>='{STARTDATE}' AND Q.[QAStartDate]<'{ENDDATE}')) OPTION(MAXDOP 1);"
    ''' <summary>
    ''' Ordering by site, tag, interval type and start date gives the data file a stable row order
    ''' across extracts.
    ''' </summary>
    Public Const cSQLforExtract_Cedar5Data_DataPoints As String = "SELECT * FROM [{DATABASENAME}].[dbo].[{TABLENAME}] WHERE ([SiteID]= '{SITEID}') AND ([StartDate] >= '{STARTDATE}' AND [StartDate] < '{ENDDATE}') ORDER BY [SiteID],[TagID],[IntervalType],[StartDate] OPTION(MAXDOP 1);"
    ''' <summary>
    ''' The table names are fixed here, so {TABLENAME} is not used. Audit rows are chosen only
    ''' through their parent DataPoints row, whose site and StartDate must fall in the range.
    ''' </summary>
    Public Const cSQLforExtract_Cedar5Data_DataPointsAudit As String = "SELECT A.* FROM [{DATABASENAME}].[dbo].[DataPointsAudit] AS A INNER JOIN [{DATABASENAME}].[dbo].[DataPoints] AS D ON A.[RecordID_FK] = D.[RecordID] WHERE D.[SiteID]='{SITEID}' AND D.[StartDate]>='{STARTDATE}' AND D.[StartDate]<'{ENDDATE}' OPTION(MAXDOP 1);"

    ''' <summary>
    ''' Short-term rows are extracted one tag and interval type at a time, matching the {TAGVALUE}
    ''' and {INTERVALTYPE} slots in the short-term data file name.
    ''' </summary>
    Public Const cSQLforExtract_Cedar5Data_DataPointsST As String = "SELECT * FROM [{DATABASENAME}].[dbo].[{TABLENAME}] WHERE ([SiteID]= '{SITEID}') AND ([TagID] = '{TAGVALUE}') AND ([IntervalType]='{INTERVALTYPE}') AND ([StartDate] >= '{STARTDATE}' AND [StartDate] < '{ENDDATE}') ORDER BY [SiteID],[TagID],[IntervalType],[StartDate] OPTION(MAXDOP 1);"
    ''' <summary>
    ''' Picks short-term audit rows through their parent DataPointsST row, filtered by that parent's
    ''' site, tag, interval type and StartDate range.
    ''' </summary>
    Public Const cSQLforExtract_Cedar5Data_DataPointsSTAudit As String = "SELECT A.* FROM [{DATABASENAME}].[dbo].[DataPointsSTAudit] AS A INNER JOIN [{DATABASENAME}].[dbo].[DataPointsST] AS D ON A.[RecordID_FK] = D.[RecordID] WHERE D.[SiteID]='{SITEID}' AND D.TagID='{TAGVALUE}' AND D.IntervalType='{INTERVALTYPE}' AND D.[StartDate]>='{STARTDATE}' AND D.[StartDate]<'{ENDDATE}' OPTION(MAXDOP 1);"

#End Region

#Region "Command Line Strings for Importing Data into Cedar5 Databases"
    'Use lowercase instead of uppercase for readability
    Public Const cCommandLineForMerge As String = "bcp {DATABASENAME}.dbo.{TABLENAME} in ""{DATAFILE}"" -m 1 -f ""{FORMATFILE}"" -k -q -T -S {SERVERNAME}"
    ''' <summary>
    ''' sqlcmd options: -Q runs the query and exits, -t 600 sets a 600-second query timeout, -I
    ''' turns on quoted identifiers, and -b makes a SQL error end the run with a nonzero exit code
    ''' the caller can detect.
    ''' </summary>
    Public Const cCommandLine_SqlCmdExecuteSql As String = "sqlcmd -S {SERVERNAME} -d {DATABASENAME} -Q ""{SQL}"" -t 600 -I -b"
#End Region

#Region "SQL Strings for Deleting Data from Cedar5 Databases"
    'Data in Cedar5 Config DB Before Merge for Restore From a Backup
    Public Const cSQLforDeleteData_Cedar5Config As String = "DELETE FROM [{DATABASENAME}].[dbo].[{TABLENAME}] WITH (PAGLOCK) WHERE [SiteID]= '{SITEID}' OPTION(MAXDOP 1);"

    'Other Data in Cedar5 Databases
    Public Const cSQLforDeleteDataBeforeMerge_Cedar5Database As String = "DELETE FROM [{DATABASENAME}].[dbo].[{TABLENAME}] WITH (PAGLOCK) WHERE ([SiteID]= '{SITEID}') AND ([{TIMEFIELD}] >= '{STARTDATE}' AND [{TIMEFIELD}] < '{ENDDATE}') OPTION(MAXDOP 1);"

    'Data points related tables in Cedar5 DB
    Public Const cSQLforDeleteDataBeforeMerge_Cedar5Data_DataPointsST As String = "DELETE FROM [{DATABASENAME}].[dbo].[{TABLENAME}] WITH (PAGLOCK) WHERE ([SiteID]= '{SITEID}') AND ([TagID] = '{TAGVALUE}') AND ([IntervalType]='{INTERVALTYPE}') AND ([{TIMEFIELD}] >= '{STARTDATE}' AND [{TIMEFIELD}] < '{ENDDATE}') OPTION(MAXDOP 1);"
    ''' <summary>
    ''' Uses the same overlap condition as the Constants extract queries, so it deletes the same
    ''' rows that an extract for that range would include.
    ''' </summary>
    Public Const cSQLforDeleteDataBeforeMerge_Cedar5Data_ConstantsOrConstantsAudit As String = "DELETE FROM [{DATABASENAME}].[dbo].[{TABLENAME}] WITH (PAGLOCK) WHERE ([SiteID]= '{SITEID}') AND ([StartDate] < '{ENDDATE}' OR [StartDate] IS NULL) AND ([EndDate] >= '{STARTDATE}' OR [EndDate] IS NULL) OPTION(MAXDOP 1);"
#End Region

#Region "SQL Strings for Purging Data from Cedar5 Data Databases"
    ''' <summary>
    ''' Purging removes a site's rows strictly older than {PURGEDATE}; rows stamped on that date
    ''' itself are kept.
    ''' </summary>
    Public Const cSQLforPurge_Cedar5Database As String = "DELETE FROM [{DATABASENAME}].[dbo].[{TABLENAME}] WITH (PAGLOCK) WHERE ([SiteID]= '{SITEID}') AND ([{TIMEFIELD}] < '{PURGEDATE}') OPTION(MAXDOP 1);"
    ''' <summary>
    ''' Constants rows are purged by EndDate alone. A row whose EndDate is null never matches the
    ''' less-than test, so open-ended rows are never purged.
    ''' </summary>
    Public Const cSQLforPurge_Cedar5Data_ConstantsOrConstantsAudit As String = "DELETE FROM [{DATABASENAME}].[dbo].[{TABLENAME}] WITH (PAGLOCK) WHERE ([SiteID]= '{SITEID}') AND ([EndDate] < '{PURGEDATE}') OPTION(MAXDOP 1);"
#End Region

#Region "SQL for Executing a Stored Procedure"
    ''' <summary>
    ''' Runs the stored procedure named by {SPNAME} for one site, always with a null audit group ID.
    ''' </summary>
    Public Const cstrSQLforCallingSP_PopulateIOAuditGroupsST As String = "EXEC [{DATABASENAME}].[dbo].[{SPNAME}] @siteID = '{SITEID}', @auditGroupID = NULL"
#End Region

#Region "Views for BCP Command"
    ''' <summary>
    ''' View names targeted by bcp imports, one for each table listed here.
    ''' </summary>
    Public Const cView_UserConfigData_C5BcpImport As String = "View_UserConfigData_C5BcpImport"
    Public Const cView_Constants_C5BcpImport As String = "View_Constants_C5BcpImport"
    Public Const cView_DataPoints_C5BcpImport As String = "View_DataPoints_C5BcpImport"
    Public Const cView_QADaily_C5BcpImport As String = "View_QADaily_C5BcpImport"
    Public Const cView_QATests_C5BcpImport As String = "View_QATests_C5BcpImport"
    Public Const cView_DataPointsST_C5BcpImport As String = "View_DataPointsST_C5BcpImport"
#End Region

#End Region

    ''' <summary>
    ''' Initialized at declaration and uppercased. The empty first and last entries make the string
    ''' start and end with a pipe, for example |CONFIGDATA|...|UITAGDEF|, so searching for the
    ''' pipe-enclosed uppercase name matches only whole table names.
    ''' </summary>
    Public ReadOnly cListOfTablesInCeDAR5Databases As String = String.Join("|", New String() _
            {"", "ConfigData", "UserConfigData", "Alarms", "Constants", "ConstantsAudit", _
             "DataPoints", "DataPointsAudit", "QADaily", "QADailyAudit", "QATests", "QATestsAudit", _
             "DataPointsST", "DataPointsSTAudit", "IOAuditDataST", _
             "CurrentData", "CurrentIO", "CurrentUI", "HistoryData", "Messages", "UIMCPCDef", "UITagDef", ""}).ToUpper()
    ''' <summary>
    ''' These four read-only fields are assigned only in the module's shared constructor below,
    ''' which runs before any module member is first used.
    ''' </summary>
    Public ReadOnly cListOfTablesInCeDAR5DatabasesWithNoAuditTable, _
                cListOfTablesInCeDAR5DataShortTerm, _
                cListOfTablesUsingNormalMergeMethod, _
                cListOfTablesInCeDAR5Realtime_Purging As String

    Sub New()
        ' Tables without an audit counterpart, uppercased and pipe-padded the same way as the full
        ' table list.
        cListOfTablesInCeDAR5DatabasesWithNoAuditTable = String.Join("|", New String() _
            {"", "ConfigData", "ConfigData", "UserConfigData", "Alarms", _
             "IOAuditDataST", _
             "CurrentData", "CurrentIO", "CurrentUI", "HistoryData", "Messages", "UIMCPCDef", "UITagDef", ""}).ToUpper()

        ' Short-term tables. Unlike the other pipe lists this one is not uppercased, so a
        ' case-sensitive lookup must use the names exactly as written here.
        cListOfTablesInCeDAR5DataShortTerm = String.Join("|", New String() _
            {"", "DataPointsST", "DataPointsSTAudit", _
             "IOAuditDataST", ""})

        ' Tables merged the normal way: the base tables plus IOAuditDataST. No audit tables, no
        ' DataPointsST and no realtime or UI tables are in this list.
        cListOfTablesUsingNormalMergeMethod = String.Join("|", New String() _
            {"", "ConfigData", "UserConfigData", "Alarms", "Constants", _
             "DataPoints", "QADaily", "QATests", _
             "IOAuditDataST", ""}).ToUpper()

        ' The realtime purge list joins with commas and has no empty padding entries, so it has no
        ' leading or trailing delimiter and keeps mixed case.
        cListOfTablesInCeDAR5Realtime_Purging = String.Join(",", New String() _
            {"CurrentData", "CurrentIO", "CurrentUI", "HistoryData", "Messages"})


    End Sub

End Module
