Imports System.IO

Public Class CommandLineGenerator
    Private mIniFile As C5IniFileWrapper
    Private mLog As LogFile
    Private mSiteID As String
    Private mErrorMsg As String
    Private mConfigDBName As String
    Private mAlarmDBName As String
    Private mDataDBName As String
    Private mDataShortTermDBName As String
    Private mDataRealtimeDBName As String
    Private mFullServerName As String 'expanded server and instance name

    Public Sub New(ByRef Log As LogFile, IniFile As C5IniFileWrapper, siteID As String)
        'Save the passed variables
        mIniFile = IniFile
        mLog = Log
        mSiteID = siteID
        'Extract the servername\instance from the connection string. We have archived data without this connection string.
        mFullServerName = ZZStringMethods.ExtractEnclosedString(mIniFile.SqlConnectionString_Data, "Server=", ";", , , True)
    End Sub

    Public Function Setup() As Boolean
        Dim success As Boolean = True

        Try
            'Get the names of the C5 databases
            If Not GetTheNamesOfCedar5Databases() Then success = False
        Catch ex As System.Exception
            mLog.WriteToLog("Unable to set up CommandLineGenerator; " & ex.Message & " [DBUTILS-010].")
            Return False
        End Try

        Return success

    End Function

    ' Return the bcp  command line for performing a format() or in() or out() operation.
    '
    ' Only the names of the short-term data tables (DataPointsST, IOAuditDataST) vary by tagID.
    Public Function GetBCPCommandLine(formatFile As String,
                                      dataFile As String,
                                      startDateString As String,
                                      endDateString As String,
                                      actionType As UtilityTypeEnum,
                                      tableType As TableNameEnum,
                                      Optional tableName As String = "",
                                      Optional TagID As String = "",
                                      Optional TagIntervalType As String = "") As String
        Dim errorString As String = ""
        Dim bcpCommandLine As String = ""
        Dim fullSQL As String
        Dim databaseName As String = ""
        Dim timeFieldName As String = ""
        Dim actualBulkLoadViewName As String = ""


        Try
            ' Update the formatFile, dataFile and tableName to include propertly tagValue and intervalType in a short-term data file name
            GetNamesForDatabaseAndTableAndTStampField(tableType, databaseName, tableName, timeFieldName)
            formatFile = formatFile.Replace("{TABLENAME}", tableName)

            If (TagID.Length > 0) And (IsNumeric(TagID)) Then
                ' This is tag specific data
                Dim YYYYMMDD As String = startDateString.Substring(0, 8)
                ' Replace the TABLENAME with a special string. Place the actual name later.
                dataFile = dataFile.Replace("{TABLENAME}", "YYYYMMDD_{TABLENAME}_{TAGVALUE}_{INTERVALTYPE}")
                dataFile = dataFile.Replace("{TABLENAME}", tableName)

                dataFile = dataFile.Replace("YYYYMMDD", YYYYMMDD)
                dataFile = dataFile.Replace("{TAGVALUE}", TagID)
                dataFile = dataFile.Replace("{INTERVALTYPE}", TagIntervalType)
            Else
                dataFile = dataFile.Replace("{TABLENAME}", tableName)
            End If

            Select Case actionType
                Case UtilityTypeEnum.FormatFile
                    ' Create a format file
                    bcpCommandLine = "bcp {DATABASENAME}.dbo.{TABLENAME} format nul -x -f ""{FORMATFILE}"" -n -T -S {SERVERNAME}"
                Case UtilityTypeEnum.ExtractData
                    ' Create a data file. Need sql that spans the special short-term tables. There is a CSP for each short-term tableType. The CSP handles the separation and combining of the data.
                    Select Case tableType
                        Case TableNameEnum.ConfigData, TableNameEnum.UserConfigData
                            fullSQL = "SELECT * FROM [{DATABASENAME}].[dbo].[{TABLENAME}] " &
                                      "WHERE [SiteID]= '{SITEID}' " &
                                      "OPTION(MAXDOP 1);"
                        Case TableNameEnum.Constants
                            fullSQL = "SELECT * FROM [{DATABASENAME}].[dbo].[{TABLENAME}] " &
                                      "WHERE ([SiteID]= '{SITEID}') AND ([StartDate] < '{ENDDATE}' OR [StartDate] IS NULL) AND ([EndDate] >= '{STARTDATE}' OR [EndDate] IS NULL) " &
                                      "OPTION(MAXDOP 1);"
                        Case TableNameEnum.ConstantsAudit
                            fullSQL = "SELECT * FROM [{DATABASENAME}].[dbo].[{TABLENAME}] " &
                                      "WHERE ([SiteID]= '{SITEID}') AND ([StartDate] < '{ENDDATE}' OR [StartDate] IS NULL) AND ([EndDate] >= '{STARTDATE}' OR [EndDate] IS NULL) " &
                                      "OPTION(MAXDOP 1);"
                        Case TableNameEnum.DataPoints
                            fullSQL = "SELECT * FROM [{DATABASENAME}].[dbo].[{TABLENAME}] " &
                                      "WHERE ([SiteID]= '{SITEID}') AND ([StartDate] >= '{STARTDATE}' AND [StartDate] < '{ENDDATE}') " &
                                      "OPTION(MAXDOP 1);"
                        Case TableNameEnum.DataPointsAudit
                            ' DataPointsAudit does not have a SiteID. Stuff proper fk_ids into the 2nd and 3rd places.
                            fullSQL = "SELECT A.* " &
                                      "FROM [{DATABASENAME}].[dbo].[DataPointsAudit] AS A INNER JOIN [{DATABASENAME}].[dbo].[DataPoints] AS D " &
                                      "ON A.[RecordID_FK] = D.[RecordID] " &
                                      "WHERE D.[SiteID]='{SITEID}' AND D.[StartDate]>='{STARTDATE}' AND D.[StartDate]<'{ENDDATE}' " &
                                      "OPTION(MAXDOP 1);"
                        Case TableNameEnum.DataPointsST
                            fullSQL = "SELECT * FROM [{DATABASENAME}].[dbo].[{TABLENAME}] " &
                                      "WHERE ([SiteID]= '{SITEID}') AND ([TagID] = '{TAGVALUE}') AND ([IntervalType]='{INTERVALTYPE}') AND ([StartDate] >= '{STARTDATE}' AND [StartDate] < '{ENDDATE}') " &
                                      "OPTION(MAXDOP 1);"
                        Case TableNameEnum.DataPointsSTAudit
                            fullSQL = "SELECT A.* " &
                                      "FROM [{DATABASENAME}].[dbo].[DataPointsSTAudit] AS A INNER JOIN [{DATABASENAME}].[dbo].[DataPointsST] AS D " &
                                      "ON A.[RecordID_FK] = D.[RecordID] " &
                                      "WHERE D.[SiteID]='{SITEID}' AND D.TagID='{TAGVALUE}' AND D.IntervalType='{INTERVALTYPE}' AND D.[StartDate]>='{STARTDATE}' AND D.[StartDate]<'{ENDDATE}' " &
                                      "OPTION(MAXDOP 1);"
                        Case TableNameEnum.QADaily, TableNameEnum.QATests
                            fullSQL = "SELECT * FROM [{DATABASENAME}].[dbo].[{TABLENAME}] " &
                                      "WHERE ([SiteID]= '{SITEID}') AND ([QAStartDate] >= '{STARTDATE}' AND [QAStartDate] < '{ENDDATE}') " &
                                      "OPTION(MAXDOP 1);"
                        Case TableNameEnum.QADailyAudit, TableNameEnum.QATestsAudit
                            fullSQL = "SELECT A.* " &
                                      "FROM [{DATABASENAME}].[dbo].[{TABLENAME}] AS A INNER JOIN [{DATABASENAME}].[dbo].[" & tableName.Replace("Audit", "") & "] AS Q " &
                                      "ON A.[RecordID_FK] = Q.[RecordID] " &
                                      "WHERE Q.[SiteID]='{SITEID}' AND Q.[QAStartDate]>='{STARTDATE}' AND Q.[QAStartDate]<'{ENDDATE}' " &
                                      "OPTION(MAXDOP 1);"
                        Case Else
                            '*** Others should be of simple form. ***
                            fullSQL = "SELECT * FROM [{DATABASENAME}].[dbo].[{TABLENAME}] " &
                                      "WHERE ([SiteID]= '{SITEID}') AND ([{TIMEFIELD}] >= '{STARTDATE}' AND [{TIMEFIELD}] < '{ENDDATE}') " &
                                      "OPTION(MAXDOP 1);"
                    End Select

                    fullSQL = fullSQL.Replace("{SITEID}", mSiteID)
                    fullSQL = fullSQL.Replace("{STARTDATE}", startDateString)
                    fullSQL = fullSQL.Replace("{ENDDATE}", endDateString)
                    fullSQL = fullSQL.Replace("{TIMEFIELD}", timeFieldName)

                    If (TagID.Length > 0) And (IsNumeric(TagID)) Then
                        fullSQL = fullSQL.Replace("{TAGVALUE}", TagID)
                        fullSQL = fullSQL.Replace("{INTERVALTYPE}", TagIntervalType)
                    End If

                    bcpCommandLine = "bcp ""{SQL}"" queryout ""{DATAFILE}"" -m 1 -f ""{FORMATFILE}"" -k -q -T -S {SERVERNAME}"
                    bcpCommandLine = bcpCommandLine.Replace("{SQL}", fullSQL)

                Case UtilityTypeEnum.MergeData
                    bcpCommandLine = "bcp {DATABASENAME}.dbo.{TABLENAME} in ""{DATAFILE}"" -m 1 -f ""{FORMATFILE}"" -k -q -T -S {SERVERNAME}"
            End Select

            ' Which table are we actually working with? Use some number serial number that corresponds to the table name?
            ' We want the created name to correspond with the file names, i.e. Constant, DataPoints, etc.
            Select Case tableType
                Case TableNameEnum.UserConfigData
                    actualBulkLoadViewName = "View_UserConfigData_C5BcpImport"
                Case TableNameEnum.Constants
                    actualBulkLoadViewName = "View_Constants_C5BcpImport"
                Case TableNameEnum.DataPoints
                    actualBulkLoadViewName = "View_DataPoints_C5BcpImport"
                Case TableNameEnum.DataPointsST
                    actualBulkLoadViewName = "View_DataPointsST_C5BcpImport"
                Case TableNameEnum.QADaily
                    actualBulkLoadViewName = "View_QADaily_C5BcpImport"
                Case TableNameEnum.QATests
                    actualBulkLoadViewName = "View_QATests_C5BcpImport"
                Case Else
                    actualBulkLoadViewName = tableName
            End Select

            ' Finish constructing the command line by substituting in all the actual parameters
            bcpCommandLine = bcpCommandLine.Replace("{DATABASENAME}", databaseName)
            bcpCommandLine = bcpCommandLine.Replace("{SERVERNAME}", mFullServerName)
            bcpCommandLine = bcpCommandLine.Replace("{TABLENAME}", actualBulkLoadViewName)
            bcpCommandLine = bcpCommandLine.Replace("{FORMATFILE}", formatFile)
            bcpCommandLine = bcpCommandLine.Replace("{DATAFILE}", dataFile)

            Return bcpCommandLine
        Catch ex As System.Exception
            mLog.WriteToLog("Cannot get the bcp command line for tableName '" & tableName & "'; " & ex.Message & " [DBUTILS-013]")
            ' throw errorString back to the caller
            Return errorString
        End Try
    End Function 'GetBCPCommandLine

    Private Sub GetNamesForDatabaseAndTableAndTStampField(ByRef tableType As TableNameEnum, ByRef DBName As String, ByRef tableName As String, ByRef timeStampName As String)
        ' Given the enum for a given tableType, return
        '   * the Database name
        '   * the Table name
        '   * the timestamp field name

        ' return 3 strings
        Dim errorString As String = ""
        Dim returnString As String = errorString
        Dim namesArray() As String
        Dim index As Integer = 0
        Dim i As Integer
        Dim tables As String = ""

        Try
            If (tableType = TableNameEnum.None) And (tableName.Length > 0) Then
                ' This specific case is to handle making calls using relatively new tables (QADaily and QADailyAudit for example) that
                ' did not exist in DBUtils versions of GetNamesForDatabaseAndTableAndTStampField()
                tables = DBUtilityConstants.cListOfTablesInCeDAR5Databases

                Dim tableArray() As String = tables.Split("|"c)
                For i = 1 To tableArray.Length - 1
                    ' Look for a case-insensitive match once you trim off leading/trailing blanks
                    If StrComp(tableName.Trim.ToUpper, tableArray(i).Trim, CompareMethod.Text) = 0 Then
                        index = i
                        Exit For
                    End If
                Next
                ' OK, this should set the correct TableNameEnum. Now fall through all our existing code until we have
                ' values for all of the function return variables.
                If index > 0 Then
                    tableType = CType(index, TableNameEnum)
                Else
                    mLog.WriteToLog("Unable to get the database name and the timeStamp field name for tablename = '" & tableName & "'; [DBUTILS-033].")
                    Return
                End If
            End If
            ' Format is always DatabaseName;TableName;FieldName;
            Select Case tableType
                Case TableNameEnum.ConfigData
                    returnString = mConfigDBName & ";" & "ConfigData; "
                Case TableNameEnum.UserConfigData
                    returnString = mConfigDBName & ";" & "UserConfigData; "
                Case TableNameEnum.Alarms
                    returnString = mAlarmDBName & ";" & "Alarms;" & "ActiveDate"
                Case TableNameEnum.Constants
                    returnString = mDataDBName & ";" & "Constants;" & "StartDate"
                Case TableNameEnum.ConstantsAudit
                    returnString = mDataDBName & ";" & "ConstantsAudit;" & "StartDate"
                Case TableNameEnum.DataPoints
                    returnString = mDataDBName & ";" & "DataPoints;" & "StartDate"
                Case TableNameEnum.DataPointsAudit
                    returnString = mDataDBName & ";" & "DataPointsAudit;" & "StartDate"
                Case TableNameEnum.QADaily
                    returnString = mDataDBName & ";" & "QADaily;" & "QAStartDate"
                Case TableNameEnum.QADailyAudit
                    returnString = mDataDBName & ";" & "QADailyAudit;" & "QAStartDate"
                Case TableNameEnum.QATests
                    returnString = mDataDBName & ";" & "QATests;" & "QAStartDate"
                Case TableNameEnum.QATestsAudit
                    returnString = mDataDBName & ";" & "QATestsAudit;" & "QAStartDate"
                Case TableNameEnum.IOAuditDataST
                    returnString = mDataShortTermDBName & ";" & "IOAuditDataST;" & "TStamp"
                Case TableNameEnum.DataPointsST
                    returnString = mDataShortTermDBName & ";" & "DataPointsST;" & "StartDate"
                Case TableNameEnum.DataPointsSTAudit
                    returnString = mDataShortTermDBName & ";" & "DataPointsSTAudit;" & "StartDate"
                Case TableNameEnum.CurrentData
                    returnString = mDataRealtimeDBName & ";" & "CurrentData;" & "TStamp"
                Case TableNameEnum.CurrentIO
                    returnString = mDataRealtimeDBName & ";" & "CurrentIO;" & "TStamp"
                Case TableNameEnum.CurrentUI
                    returnString = mDataRealtimeDBName & ";" & "CurrentUI;" & "ModDate"
                Case TableNameEnum.HistoryData
                    returnString = mDataRealtimeDBName & ";" & "HistoryData;" & "TStamp"
                Case TableNameEnum.Messages
                    returnString = mDataRealtimeDBName & ";" & "Messages;" & "RecordCreationTime"
                Case Else
                    returnString = ""
            End Select

            ' Now set the param values from the returnString
            If returnString.Length > 0 Then
                namesArray = returnString.Split(";"c)
                DBName = namesArray(0)
                tableName = namesArray(1)
                timeStampName = namesArray(2)
            Else
                mLog.WriteToLog("Unable to get the database name and the timeStamp field name for tabletype = '" & tableType.ToString & "'; [DBUTILS-034].")
            End If
        Catch ex As System.Exception
            mLog.WriteToLog("Unable to get the database name and the timeStamp field name ; " & ex.Message & " [DBUTILS-035].")
        End Try
    End Sub

    Private Function GetTheNamesOfCedar5Databases() As Boolean
        Const passReturnValue As Boolean = True
        Const failReturnValue As Boolean = False
        Dim returnValue As Boolean = True

        Try
            Dim connectionString As String
            Dim fullDBName As String
            Dim shortDBString As String

            ' Get Config PERSISTS database name
            ' Get Alarm activities database name
            ' Get Main LEGACY database name
            ' Get Data three layer scheme database names
            For enumValue As Cedar5DatabaseEnum = Cedar5DatabaseEnum.Cedar5Database_Data To Cedar5DatabaseEnum.Cedar5Database_Realtime
                fullDBName = ""
                connectionString = ""
                shortDBString = ""

                ' Get the connection string
                With mIniFile
                    Select Case enumValue
                        Case Cedar5DatabaseEnum.Cedar5Database_Alarms
                            shortDBString = "alarms"
                            connectionString = .SqlConnectionString_Alarms
                        Case Cedar5DatabaseEnum.Cedar5Database_Config
                            shortDBString = "configuration"
                            connectionString = .SqlConnectionString_Config
                        Case Cedar5DatabaseEnum.Cedar5Database_Data
                            shortDBString = "long term and QA data"
                            connectionString = .SqlConnectionString_Data
                        Case Cedar5DatabaseEnum.Cedar5Database_DataShortterm
                            shortDBString = "short term data"
                            connectionString = .SqlConnectionString_DataShortTerm
                        Case Cedar5DatabaseEnum.Cedar5Database_Realtime
                            shortDBString = "real time data"
                            connectionString = .SqlConnectionString_Realtime
                    End Select

                End With


                fullDBName = ZZStringMethods.ExtractEnclosedString(connectionString, "Database=", ";", , , False)
                If fullDBName.Length = 0 Then
                    ' Try again at getting the names. The apparent LIMS connection strings use
                    ' the phrase "Initial Catalog=" instead of "Database=" to get the database name. Use .generic connection strings to help out.
                    fullDBName = ZZStringMethods.ExtractEnclosedString(connectionString, "Initial Catalog=", ";", , , False)
                    If fullDBName.Length = 0 Then
                        ' The name is not in the ini file. Log an error and note that there is a probelem with the ini file.
                        returnValue = failReturnValue And returnValue
                        mLog.WriteToLog("Database name for " & shortDBString & " does not exist in ini file [DBUTILS-011].")
                    End If
                End If
                Select Case enumValue
                    Case Cedar5DatabaseEnum.Cedar5Database_Alarms
                        mAlarmDBName = fullDBName
                    Case Cedar5DatabaseEnum.Cedar5Database_Config
                        mConfigDBName = fullDBName
                    Case Cedar5DatabaseEnum.Cedar5Database_Data
                        mDataDBName = fullDBName
                    Case Cedar5DatabaseEnum.Cedar5Database_DataShortterm
                        mDataShortTermDBName = fullDBName
                    Case Cedar5DatabaseEnum.Cedar5Database_Realtime
                        mDataRealtimeDBName = fullDBName
                End Select

                mLog.WriteToLog("[DBUTILS-035]: " & fullDBName & " database for:  " & shortDBString)

            Next

            mLog.WriteToLog(" ")

        Catch ex As System.Exception
            mLog.WriteToLog("Unable to get the names for Cedar5 databases; " & ex.Message & " [DBUTILS-012].")
            Return failReturnValue
        End Try

        Return returnValue
    End Function

    ' Return the SqlCmdLine to delete all of the rows from the given table in the given time range.
    '
    ' Only the rows of the short-term data table DataPointsST are chosen by tagID.
    Public Function GetSQLCMDCommandLine(startDate As String, endDate As String, tableType As TableNameEnum, Optional tableName As String = "", Optional ByVal PurgeData As Boolean = False, Optional TagID As String = "", Optional intervalType As String = "") As String
        Dim bcpCommandLine As String = ""
        Dim errorString As String = ""
        Dim fullSQL As String = ""
        Dim timeFieldName As String = ""
        Dim spName As String = ""
        Dim databaseName As String = ""

        Try
            GetNamesForDatabaseAndTableAndTStampField(tableType, databaseName, tableName, timeFieldName)

            If PurgeData Then
                ' Delete too-old rows. 
                '   * Normally, delete rows with StartData (or other column with timestamp format) BEFORE the date of the current month MINUS six months.
                '   * When archiving, delete rows with StartData (or other column with timestamp format) BEFORE the startDate.
                Select Case tableType
                    Case TableNameEnum.DataPoints
                        ' Delete too-old rows.
                        fullSQL = ":EXIT( " &
                                    "EXEC [{DATABASENAME}].[dbo].[{SPNAME}] @siteID = '{SITEID}', " &
                                    "@firstDateInDeleteRange = NULL, @firstDateAfterDeleteRange = '{PURGEDATE}', @maxSecondsToRun = 540; )"
                        spName = "csp_DeleteDataPointsRangeR3"

                    Case TableNameEnum.DataPointsST
                        ' Delete too-old rows.
                        fullSQL = ":EXIT( " &
                            "EXEC [{DATABASENAME}].[dbo].[{SPNAME}] @siteID = '{SITEID}', " &
                            "@firstDateInDeleteRange = NULL, @firstDateAfterDeleteRange = '{PURGEDATE}', @maxSecondsToRun = 540; )"
                        spName = "csp_DeleteDataPointsSTRangeR3"

                    Case Else
                        ' Use simple delete of rows base on the timeFieldName field in the proper table.
                        fullSQL = "DELETE FROM [{DATABASENAME}].[dbo].[{TABLENAME}] " &
                        "WITH (PAGLOCK) " &
                        "WHERE ([SiteID]= '{SITEID}') AND ([{TIMEFIELD}] < '{PURGEDATE}') " &
                        "OPTION(MAXDOP 1);"
                End Select
            Else
                Select Case tableType
                    Case TableNameEnum.ConfigData, TableNameEnum.UserConfigData
                        fullSQL = "DELETE FROM [{DATABASENAME}].[dbo].[{TABLENAME}] " &
                                  "WITH (PAGLOCK) " &
                                  "WHERE [SiteID]= '{SITEID}' " &
                                  "OPTION(MAXDOP 1);"
                    Case TableNameEnum.Constants, TableNameEnum.ConstantsAudit
                        fullSQL = "DELETE FROM [{DATABASENAME}].[dbo].[{TABLENAME}] " &
                                  "WITH (PAGLOCK) " &
                                  "WHERE ([SiteID]= '{SITEID}') AND ([StartDate] < '{ENDDATE}' OR [StartDate] IS NULL) AND ([EndDate] >= '{STARTDATE}' OR [EndDate] IS NULL) " &
                                  "OPTION(MAXDOP 1);"
                    Case TableNameEnum.DataPointsST
                        fullSQL = "DELETE FROM [{DATABASENAME}].[dbo].[{TABLENAME}] " &
                                  "WITH (PAGLOCK) " &
                                  "WHERE ([SiteID]= '{SITEID}') AND ([TagID] = '{TAGVALUE}') AND ([IntervalType]='{INTERVALTYPE}') AND ([{TIMEFIELD}] >= '{STARTDATE}' AND [{TIMEFIELD}] < '{ENDDATE}') " &
                                  "OPTION(MAXDOP 1);"
                        fullSQL = fullSQL.Replace("{TAGVALUE}", TagID)
                        fullSQL = fullSQL.Replace("{INTERVALTYPE}", intervalType)
                    Case Else
                        '*** Others should be of simple form. ***
                        fullSQL = "DELETE FROM [{DATABASENAME}].[dbo].[{TABLENAME}] " &
                                  "WITH (PAGLOCK) " &
                                  "WHERE ([SiteID]= '{SITEID}') AND ([{TIMEFIELD}] >= '{STARTDATE}' AND [{TIMEFIELD}] < '{ENDDATE}') " &
                                  "OPTION(MAXDOP 1);"
                End Select
            End If
            ' Substitute the various parameters with the correct values
            fullSQL = fullSQL.Replace("{SITEID}", mSiteID)
            fullSQL = fullSQL.Replace("{TIMEFIELD}", timeFieldName)
            If PurgeData Then
                fullSQL = fullSQL.Replace("{PURGEDATE}", startDate)
            Else
                fullSQL = fullSQL.Replace("{STARTDATE}", startDate)
                fullSQL = fullSQL.Replace("{ENDDATE}", endDate)
            End If
            fullSQL = fullSQL.Replace("{SPNAME}", spName)
            ' Create the command line
            bcpCommandLine = "sqlcmd -S {SERVERNAME} -d {DATABASENAME} -Q ""{SQL}"" -t 600 -I -b -X"
            bcpCommandLine = bcpCommandLine.Replace("{SQL}", fullSQL)
            bcpCommandLine = bcpCommandLine.Replace("{DATABASENAME}", databaseName)
            bcpCommandLine = bcpCommandLine.Replace("{SERVERNAME}", mFullServerName)

            ' Which table are we actually working with? Use some number serial number that corresponds to the table name?
            ' We want the created name to correspond with the file names, i.e. Constant, DataPoints, etc.
            bcpCommandLine = bcpCommandLine.Replace("{TABLENAME}", tableName)

            Return bcpCommandLine
        Catch ex As System.Exception
            mLog.WriteToLog("Cannot get the sqlcmd command line for tableName '" & tableName & "'; " & ex.Message & " [DBUTILS-038]")
            ' throw errorString back to the caller
            Return errorString
        End Try
    End Function 'GetSQLCMDCommandLine

    ' Return the SqlCmdLine to run the csp_PopulateIOAuditGroupsST cstored procedure to assure all of the
    ' expected IOAuditGroupsST records corresponding to the existing IOAuditDataST records exist
    Public Function GetCommandLineToPopulateIOAuditGroupsST() As String
        Dim sqlCmdlLine As String = ""
        Dim errorString As String = ""
        Dim fullSQL As String = ""
        Dim databaseName As String = ""
        Dim spName As String = ""

        Try
            ' Must go to data-shortterm database
            GetNamesForDatabaseAndTableAndTStampField(TableNameEnum.IOAuditDataST, databaseName, "", "")

            ' Pass a NULL auditGroupID to exercise the csp for *all* auditGroupIDS
            fullSQL = "EXEC [{DATABASENAME}].[dbo].[{SPNAME}] @siteID = '{SITEID}', @auditGroupID = NULL"
            fullSQL = fullSQL.Replace("{SITEID}", mSiteID)

            ' Create the command line
            sqlCmdlLine = "sqlcmd -S {SERVERNAME} -d {DATABASENAME} -Q ""{SQL}"" -t 600 -I -b -X"
            sqlCmdlLine = sqlCmdlLine.Replace("{SQL}", fullSQL)
            sqlCmdlLine = sqlCmdlLine.Replace("{DATABASENAME}", databaseName)
            sqlCmdlLine = sqlCmdlLine.Replace("{SERVERNAME}", mFullServerName)

            ' Which table are we actually working with? Use some number serial number that corresponds to the table name?
            ' We want the created name to correspond with the file names, i.e. Constant, DataPoints, etc.
            sqlCmdlLine = sqlCmdlLine.Replace("{SPNAME}", "csp_PopulateIOAuditGroupsST")

            Return sqlCmdlLine
        Catch ex As System.Exception
            mLog.WriteToLog("Cannot get the sqlcmd command line to PopulateIOAuditGroupsST; " & ex.Message & " [DBUTILS-093]")
            ' throw errorString back to the caller
            Return errorString
        End Try
    End Function 'GetCommandLineToPopulateIOAuditGroupsST


    Public Function GetWaitCommandLine(seconds As Long) As String
        If seconds = 0 Then
            Return ""
        End If
        ' execute the ping command on the supplied time
        Dim commandLine As String = ""
        Try
            ' Use the ping command to delay processing for a little less than the number of seconds desired. This works on windows servers with no patch
            ' to wait a little less than the requested time.
            commandLine = "ping -n " & (seconds + 1) & " 127.0.0.1 > nul"
            Return commandLine
        Catch ex As System.Exception
            Return commandLine
        End Try
    End Function

    Public Function GetDisplayCurrentTimeCommandLine() As String
        Return "echo %date% %time% > nul"
    End Function

    ' Returns a command that displays the contents of the given file
    Public Function GetShowBatchFileContentsCommandLine(batchFileName As String) As String
        Dim commandLine As String = ""
        Try
            commandLine = "type """ & batchFileName & """"
            Return commandLine
        Catch ex As System.Exception
            Return commandLine
        End Try
    End Function


End Class
