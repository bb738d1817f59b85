''' <summary>
''' Builds a temporary extraction folder holding Lookup.txt and a batch file of bcp commands. It
''' runs the batch, zips the output into the destination directory and deletes the folder. One
''' instance serves one site ID.
''' </summary>
Public Class Extract
    Private mLogFile As LogFile
    Private mIniFile As C5IniFileWrapper
    Private mSiteID As String

    Private mForOneDayBackup As Boolean
    Private mExtractForDownload As Boolean

    Private mStartDate As Date
    Private mEndDate As Date

    ''' <summary>
    ''' Uses the 24-hour clock, unlike the 12-hour AM/PM format that LogFile uses.
    ''' </summary>
    Private Const cDateFormatForLookupFile As String = "yyyy-MM-dd HH:mm:ss"

    'Constructor
    Public Sub New(ByRef LogFile As LogFile, ByVal iniFile As C5IniFileWrapper, ByVal siteID As String)
        mLogFile = LogFile
        mIniFile = iniFile
        mSiteID = siteID
    End Sub

    ''' <summary>
    ''' Both properties report the flags passed to the most recent Run call and are False before
    ''' the first call.
    ''' </summary>
    Public ReadOnly Property ForOneDayBackup() As Boolean
        Get
            Return mForOneDayBackup
        End Get
    End Property

    Public ReadOnly Property ExtractForDownload() As Boolean
        Get
            Return mExtractForDownload
        End Get
    End Property

    ''' <summary>
    ''' Returns True only when every command line was generated, the batch exited with 0,
    ''' zipping succeeded and the extraction folder was deleted. tableNameCollection is read
    ''' only when ForOneDayBackup is False; a one-day backup covers the fixed TableNameEnum
    ''' range instead.
    ''' </summary>
    Public Function Run(ByVal directory As String, ByVal fileName As String, ByVal startDate As Date, ByVal endDate As Date, _
                        Optional ByVal tableNameCollection As Collection = Nothing, _
                        Optional ByVal ForOneDayBackup As Boolean = False, _
                        Optional ByVal ExtractForDownload As Boolean = False, _
                        Optional ByVal delaySeconds As Integer = 1) As Boolean

#Region "Documentation - Case specs"
        '++ Cases for extracting data --
        '    1. DownloadData in DownloadData form or eCal DownloadData form 
        '    2. Backup all data 
        '    3. Sent command for extraction to the sites 

        '-- Data extraction Folders and file names for 3 use-cases:
        '
        '   Use-case 1: DownloadData in DownloadData form or eCal DownloadData form 
        '   Case criteria 1: 
        '       - DownloadData form, download button clicked,  ==> ( extCallForBackup =No And extCallForDownload = Yes And csiDBManagementForm.FileDownload.IsChecked = False And isCancelDataDownload = False) 
        '       - eCal data collection -Download tab, start download ==> (extCallForBackup =No And extCallForDownload = Yes And csiDBManagementForm.FileDownload.IsChecked = False And isCancelDataDownload = False) 
        '       - eCal data collection -System check tab, start system check ==> (extCallForBackup =No And extCallForDownload = Yes And csiDBManagementForm.FileDownload.IsChecked = False And isCancelDataDownload = False) 

        '   Destination folder (directory) and file name passed into Exrraction function
        '        Destination path = csiDBManagementForm.DownloadPath.Text & "\" & gCurrentSiteName
        '        Extraction file name = "tempDWtable.zip"

        '   Partial path of batch file - "ExtractFolderPath\Lookup.cmd" with ExtractFolderPath = DBUtilityFunctions.cExtractFolderPath() ("D:\CeDARV6Tools") & "\" & backUpfileName ("TempExtractData")

        '   Case criteria 2: 
        '       - DownloadData form, delete button clicked ==> OK, (isCancelDataDownload = True OR rdbFileName.IsChecked = True ) Or Delete flag 
        '       - eCal data collection - check system's data availability, press the delete button ==> isCancelDataDownload = True 

        '   Destination folder (directory) and file name passed into Exrraction function
        '        Destination path = csiDBManagementForm.DownloadPath.Text & "\" & gCurrentSiteName
        '        Extraction file name = backUpfileName  = "DataBackupTempFolder"

        ' Backup file path - Path.Combine(ExtractFolderPath, backUpfileName)

        '   Use-case 2: Backup all data. backup all data from current db to Backup file 
        '   Case criteria in Backup_Date.vb: 
        '   NSC + Database Management + Backup file (Data in the purge dates will be deleted after backup) + DoBackup button clicked,  ==> (extCallForBackup =Yes And extCallForDownload = No) 

        '   Destination folder (directory) and file name passed into Exrraction function
        '        Destination path = csiDBManagementForm.RtbFileName.Text


        '       Extraction file name = Path.GetFileNameWithoutExtension(fileName) ==> when used to extract data at backup, the code assumed a fileName with an extension
        '                            ==> Backup file name = changes from changeTempFolder(System.IO.Path.GetFileName(backupfPath))

        '       Partial path of batch file - folder name = changeTempFolder(System.IO.Path.GetFileName(backupfPath))
#End Region

        Dim dataSuccess As Boolean = False

        ' delaySeconds is clamped to 0..60; for example, -5 becomes 0 and 90 becomes 60.
        If (delaySeconds < 0) Then delaySeconds = 0
        If (delaySeconds > 60) Then delaySeconds = 60

        Try
            ' Stored before validation because ExecuteCmdLinesAndFinalizeExtractData reads
            ' ForOneDayBackup to choose the zip name.
            mForOneDayBackup = ForOneDayBackup
            mExtractForDownload = ExtractForDownload
            WriteToLogFile(" ")
            WriteToLogFile("Start extracting data from databases:-")
            WriteToLogFile(" ")
            WriteToLogFile("Destination = " & directory)
            WriteToLogFile("Extracted file name = " & fileName)
            WriteToLogFile("Start date = " & startDate.ToString("yyyyMMdd HH:mm:ss"))
            WriteToLogFile("End date = " & endDate.ToString("yyyyMMdd HH:mm:ss"))
            If ForOneDayBackup Then
                WriteToLogFile("For BACKUP = True")
            End If

            Dim bcpCmdLineGenerator As New CommandLineGenerator(mLogFile, mIniFile, mSiteID)
            ' A failed setup returns before any folder or file is created.
            If bcpCmdLineGenerator.Setup() = False Then
                WriteToLogFile("Extract stopped; unable to set up bcp commandline generator object [DBUTILS-022].")
                Return False
            End If

            Dim validationMessage As String = ""
            ' Verify the inputs
            Dim extractedTableName As String = ""
            If DBUtilityFunctions.AllInputsAreValidated(directory, fileName, startDate, endDate, tableNameCollection, ForOneDayBackup, validationMessage, extractedTableName) Then
                If extractedTableName.Length > 0 Then
                    If Not ForOneDayBackup Then
                        WriteToLogFile("Tables from which data is extracted: " & extractedTableName)
                    End If
                End If
                WriteToLogFile("All inputs for extraction are successfully validated.")

                ' Store the input start and end dates.
                mStartDate = startDate
                ' Kept for the DataPointsST split, which works from these dates rather than
                ' from the formatted strings.
                mEndDate = endDate

                Dim extractFolderPath As String = ""
                Dim batchFilePath As String = ""
                Dim genericFormatFileName As String = ""
                Dim genericDataFileName As String = ""
                ' Assemble the full path for the files being extracted, extraction folder and batch file and generic names for extracting data files and format files.
                ' For example the full path for extraction folder = "D:\CeDARV6Tools\TempExtractData1" and 
                '             full path for batch file root path = "D:\CeDARV6Tools\TempExtractData1\Lookup.cmd"
                DBUtilityFunctions.AssembleFullPathForFiles(fileName, directory, extractFolderPath, batchFilePath, genericDataFileName, genericFormatFileName, ForOneDayBackup)

                ' Make the full path directory, if it is not existing.
                If Not DBUtilityFunctions.DirectoryDoesExist(extractFolderPath) Then
                    System.IO.Directory.CreateDirectory(extractFolderPath)
                End If

                ' Opened in append mode. The three lines record the site and the date range in
                ' cDateFormatForLookupFile.
                Dim lkupFileW As New System.IO.StreamWriter(extractFolderPath & "\Lookup.txt", True)
                lkupFileW.WriteLine("SiteID=" & mSiteID)
                lkupFileW.WriteLine("StartDate=" & mStartDate.ToString(cDateFormatForLookupFile))
                lkupFileW.WriteLine("EndDate=" & mEndDate.ToString(cDateFormatForLookupFile))
                ' Close the stream
                lkupFileW.Close()
                lkupFileW.Dispose()

                ' Open the file in append mode
                ' It should be appending, don't over write.
                Dim fileWriter As New System.IO.StreamWriter(batchFilePath, True)
                WriteToLogFile("Set up a batch file with file path, " & batchFilePath & ", to hold the commandlines" & vbCrLf)

                ' Form the start date and end date based on the start and end date of backup.
                Dim startDateString As String = ""
                Dim endDateString As String = ""
                ' These are the strings every bcp command filters on. A one-day backup forms
                ' them differently from a plain extract.
                DBUtilityFunctions.GetStartDateAndEndDateInStringFormat(startDate, endDate, mForOneDayBackup, startDateString, endDateString)
                WriteToLogFile("The string for 'StartDate' used in generating cmdlines (except 'DataPointsST' table) = '" & startDateString & "'")
                WriteToLogFile("The string for 'EndDate' used in generating cmdlines (except 'DataPointsST' table) = '" & endDateString & "'")

                ' Every generation step is ANDed into this flag, and a single False keeps the
                ' batch from running.
                dataSuccess = True ' starting status

                ' Must generate bcp commandlines into batch file in a "setlocal" section to prevent environment variables 
                ' set by bcp utility within the loop inadvertantly affecting other instances of bcp called from another thread,
                ' which may be being run simultaneously to extract another client's database.
                fileWriter.WriteLine("setlocal")

                ' FOUNDERROR starts at 0. Each bcp line is followed by a check that sets it to
                ' 1 on a nonzero errorlevel, and the final exit passes it back as the process
                ' exit code.
                fileWriter.WriteLine("set FOUNDERROR=0")

                If ForOneDayBackup Then
                    WriteToLogFile("Start generating cmdlines for backup [DBUTIL-020] -----")
                    Dim tableType As TableNameEnum = TableNameEnum.None
                    ' Covers every TableNameEnum value numerically from ConfigData to
                    ' AuditTrailByTime, so the enum order decides which tables are backed up.
                    ' The plain And (not AndAlso) below keeps generating the remaining tables
                    ' after one fails.
                    For tableType = TableNameEnum.ConfigData To TableNameEnum.AuditTrailByTime
                        ' Check if write successful or not, set to False if not.
                        dataSuccess = dataSuccess And
                            GenerateCommandLineForExtraction(fileWriter, bcpCmdLineGenerator, genericFormatFileName, genericDataFileName, startDateString, endDateString, delaySeconds, tableType, "")

                        fileWriter.WriteLine(bcpCmdLineGenerator.GetWaitCommandLine(delaySeconds))
                    Next

                Else
                    WriteToLogFile("Start generating cmdlines for extracting data [DBUTIL-036] -----")

#Region "Code for showing all content in the batch file after it has been formed for DEBUGGING "
                    '----- Print the content of the batch file after forming -----
                    fileWriter.WriteLine(bcpCmdLineGenerator.GetShowBatchFileContentsCommandLine(batchFilePath))
#End Region
                    Dim count As Long = 0
                    Dim tableName As String = ""
                    ' Each entry is a table name. The same plain And keeps later tables
                    ' generated after a failure.
                    For Each tableName In tableNameCollection
                        ' Check if write successful or not, set to False if not.

                        dataSuccess = dataSuccess And
                            GenerateCommandLineForExtraction(fileWriter, bcpCmdLineGenerator, genericFormatFileName, genericDataFileName, startDateString,
                                                    endDateString, delaySeconds, TableNameEnum.None, tableName)

                        fileWriter.WriteLine(bcpCmdLineGenerator.GetWaitCommandLine(delaySeconds))
                    Next
                End If

                ' Must be the last line written, since ShellOps.ShellandWait treats any
                ' nonzero exit as failure.
                fileWriter.WriteLine("exit %FOUNDERROR%")

                ' Close the stream for bcp batch file
                fileWriter.Close()
                WriteToLogFile(" ")

                ' If the command bcp line cannot be formed, quit the Extract 
                If dataSuccess = False Then
                    ' Returning here skips running the batch, so the extraction folder and
                    ' batch file stay on disk.
                    WriteToLogFile("Problem occurred; unable to complete extracting data for " &
                                   startDateString & "-" & endDateString & " [DBUTILS-024].")
                    Return False
                Else
                    ' From here dataSuccess reflects running, zipping and cleanup together.
                    dataSuccess = ExecuteCmdLinesAndFinalizeExtractData(extractFolderPath, batchFilePath, directory, fileName)
                End If
            Else
                WriteToLogFile("Uable to validate all inputs: " & validationMessage)
                Return False
            End If
        Catch ex As Exception
            ' Any exception, including failure to create the folder or files, ends the extract
            ' with False.
            WriteToLogFile("Error occurred; unable to complete extracting all data, " & ex.Message & ", [DBUTILS-014].")
            Return False
        End Try

        Return dataSuccess
    End Function

    ''' <summary>
    ''' Writes one table's commands: a time display, the bcp call with
    ''' UtilityTypeEnum.FormatFile, then the data extraction and a wait. Returns False if the
    ''' format-file command comes back empty, or if the extract command does for any table other
    ''' than DataPointsST.
    ''' </summary>
    Private Function GenerateCommandLineForExtraction(ByVal batchFileTextStream As System.IO.StreamWriter, ByVal cmdLineGenerator As CommandLineGenerator, ByVal genericFormatFilePath As String, _
                                    ByVal genericDataFilePath As String, ByVal startDateString As String, ByVal endDateString As String, ByVal delaySeconds As Integer, _
                                    Optional ByVal tableType As TableNameEnum = TableNameEnum.None, Optional ByVal tableName As String = "") As Boolean
        Dim bcpCommand As String = ""
        Dim tableTypeOrName As String = ""
        ' Starts empty, so a blank connection string yields no per-tag commands rather than an
        ' error.
        Dim dataPointCounts As New Microsoft.VisualBasic.Collection

        If tableType <> TableNameEnum.None Then
            tableTypeOrName = "table type = " & CInt(tableType)
        Else
            tableTypeOrName = "table name: " & tableName

        End If

        Try
            batchFileTextStream.WriteLine(cmdLineGenerator.GetDisplayCurrentTimeCommandLine())
            bcpCommand = cmdLineGenerator.GetBCPCommandLine(genericFormatFilePath, genericDataFilePath, startDateString, endDateString, UtilityTypeEnum.FormatFile, tableType, tableName, "", "")
            If bcpCommand.Length > 0 Then
                batchFileTextStream.WriteLine(bcpCommand)
                batchFileTextStream.WriteLine("IF %errorlevel% NEQ 0 set FOUNDERROR=1")
            Else
                Return False
            End If

            ' DataPointsST is matched either by enum value or by name, ignoring case.
            If (tableType = TableNameEnum.DataPointsST) Or (tableName.ToUpper = UCase("DataPointsST")) Then
                ' The split by interval for the short-term table is getting the number of records for each of the distinct TagIDs.
                Dim connectionString As String = mIniFile.SqlConnectionString_DataShortTerm
                Dim dbstring As String = DBUtilityFunctions.BuildConnectionString(connectionString)

                If dbstring.Length > 0 Then
                    ' Get the tag list
                    dataPointCounts = DataPointSTFunctions.GetRecordCount_DataPointST_ByTagID(mLogFile, dbstring, mSiteID, mStartDate, mEndDate)
                End If

                ' If the tag list is not available, log the error and skip the rest.
                If dataPointCounts Is Nothing Then
                    ' Only logged. The function still returns True, with just the format-file
                    ' command written for this table.
                    mLogFile.WriteToLog("Tag list for DataPointsST table is nothing [DBUTILS-040].")
                Else
                    ' Form the bcp command with the tag list
                    Dim bDate As Date = mStartDate
                    Dim eDate As Date = mEndDate
                    ' Walks forward one day at a time from mStartDate while any time remains
                    ' before mEndDate (at least a whole hour for a backup). For a span of two
                    ' and a half days this gives three slices, starting at +0, +1 and +2 days.
                    While (eDate > bDate AndAlso (Not mForOneDayBackup OrElse DateDiff(DateInterval.Hour, bDate, eDate) > 0))
                        ' For a plain extract, the last partial day (under 24 hours left) runs
                        ' from bDate to mEndDate. Every other slice, and every backup slice,
                        ' is formed from bDate alone.
                        If DateDiff(DateInterval.Day, bDate, eDate) = 0 AndAlso mForOneDayBackup = False Then
                            DBUtilityFunctions.GetStartDateAndEndDateInStringFormat(bDate, eDate, False, startDateString, endDateString)
                        Else
                            DBUtilityFunctions.GetStartDateAndEndDateInStringFormat(bDate, bDate, mForOneDayBackup, startDateString, endDateString)
                        End If

                        ' Writes one bcp command per tag per day slice, each with that tag's
                        ' ID and interval type.
                        For Each dataPointCount As DataPointRecordCount In dataPointCounts


                            batchFileTextStream.WriteLine(cmdLineGenerator.GetDisplayCurrentTimeCommandLine())

                            bcpCommand = cmdLineGenerator.GetBCPCommandLine(genericFormatFilePath, genericDataFilePath, startDateString, endDateString, UtilityTypeEnum.ExtractData, tableType, tableName, CStr(dataPointCount.TagID), dataPointCount.IntervalType)
                            ' An empty command for a single tag is skipped without failing the
                            ' table.
                            If bcpCommand.Length > 0 Then
                                batchFileTextStream.WriteLine(bcpCommand)
                                batchFileTextStream.WriteLine("IF %errorlevel% NEQ 0 set FOUNDERROR=1")
                            End If
                            batchFileTextStream.WriteLine(cmdLineGenerator.GetWaitCommandLine(delaySeconds))
                        Next
                        ' AddDays keeps the time of day, so every slice starts at the same
                        ' clock time as mStartDate.
                        bDate = bDate.AddDays(1)
                    End While
                End If

            Else
                bcpCommand = cmdLineGenerator.GetBCPCommandLine(genericFormatFilePath, genericDataFilePath, startDateString, endDateString, UtilityTypeEnum.ExtractData, tableType, tableName, "", "")
                If bcpCommand.Length > 0 Then
                    batchFileTextStream.WriteLine(bcpCommand)
                    batchFileTextStream.WriteLine("IF %errorlevel% NEQ 0 set FOUNDERROR=1")
                Else
                    Return False
                End If
            End If

            batchFileTextStream.WriteLine(cmdLineGenerator.GetWaitCommandLine(delaySeconds))

            Return True
        Catch ex As Exception
            WriteToLogFile("Error in generating commandline for extraction; " & ex.Message & " [DBUTILS-023].")
            Return False
        End Try
    End Function

#Region "Write To Log functions for DBUtility"
    Private Sub WriteToLogFile(ByVal Message As String)
        If mLogFile Is Nothing Then
            Return
        End If

        If mLogFile.IsActive Then
            mLogFile.WriteToLog(Message)
        End If
    End Sub

    ''' <summary>
    ''' Runs the batch, zips the results if the run succeeded, and always tries to delete the
    ''' extraction folder. Returns False if any of the three steps fails.
    ''' </summary>
    Private Function ExecuteCmdLinesAndFinalizeExtractData(ByVal extractFolderPath As String, ByVal batchFilePath As String, ByVal directory As String, ByVal fileName As String) As Boolean
        Dim dataSuccess As Boolean = True  ' set the generation and execution of the batch file a success
        Dim dataFailure As Boolean = False  ' failure status

        Dim finalStatus As Boolean = True
        Dim retryCount As Integer = 3

        Dim batchFileFullPath As String = ""
        Dim descriptionMsg As String = ""
        Dim description As String = ""
        Dim zipfileName As String = ""
        Dim errMsg As String = ""

        Try
            batchFileFullPath = batchFilePath

            WriteToLogFile("[DBUTILS-025]: start executing cmdline for extracting data: cmdline - '" & batchFileFullPath & "'.")

            description = "Execute the cmdlines to generate the files for extraction "
            Dim shellOps As New ShellOps
            ' ShellandWait closes and reopens mLogFile, so from here the log settings are the
            ' StartLog defaults.
            dataSuccess = shellOps.ShellandWait(batchFileFullPath, mLogFile)
            shellOps = Nothing

            WriteToLogFile(" ")
            If dataSuccess Then
                WriteToLogFile("Finished executing the command lines in the batch file for extraction [DBUTILS-026]. ")
                finalStatus = finalStatus And dataSuccess
            Else
                WriteToLogFile("Unable to execute the cmdlines in the batch file for extraction  [DBUTILS-027].")
                ' dataFailure is always False, so this sets finalStatus to False.
                finalStatus = finalStatus And dataFailure
            End If

            ' Zipping is skipped after a failed run, but the folder is still deleted below.
            If finalStatus Then
                ' Zip up the files just being executed in the command lines for extraction and create a zip file.
                If ForOneDayBackup Then
                    ' Gives "<fileName> genyyyyMMddHHmmss.zip" for a one-day backup and
                    ' "<fileName> (yyyyMMdd_HHmmss).zip" otherwise, both taken from the local
                    ' clock.
                    zipfileName = fileName & " gen" & Format(Date.Now, "yyyyMMddHHmmss") & ".zip"
                Else
                    zipfileName = fileName & " (" & Format(Date.Now, "yyyyMMdd_HHmmss") & ").zip"
                End If

                description = "Zipping the files to a zip file named '" & zipfileName & "' in " & directory
                WriteToLogFile(description & " [DBUTILS-030].")

                If Lantarel.C6.DBUtility.Logic.DBUtilityFunctions.ZippingFilesInDestinationFolder(extractFolderPath, batchFilePath, directory, zipfileName, errMsg) = True Then
                    WriteToLogFile("Zipping the extracted files is complete and successful.")
                    finalStatus = finalStatus And dataSuccess
                Else
                    WriteToLogFile("Zipping the extracted files failed. " & errMsg)
                    finalStatus = finalStatus And dataFailure
                End If
            End If

            ' Delete the batch file and the extract folder
            While retryCount >= 0
                ' Up to four attempts, as retryCount goes 3, 2, 1, 0, -1. The first two
                ' IOException failures each wait 3 seconds; the last two attempts run back to
                ' back. Other exception types fall to the outer Catch and return False.
                Try
                    description = "Delete batch file and extraction folder '" & extractFolderPath & "'"
                    retryCount -= 1
                    ' The delete is recursive, so Lookup.txt and every extracted file go with
                    ' the folder.
                    IO.Directory.Delete(extractFolderPath, True)
                    WriteToLogFile("Successfully deleted batch file and extraction folder '" & extractFolderPath & "' [DBUTILS-031]")

                    ' Setting -1 ends the loop after a successful delete.
                    retryCount = -1  ' set to -1 so that it exist.
                    ' Do nothing on success.

                Catch ex As IO.IOException
                    WriteToLogFile(description & " failed due to error; " & ex.Message & " [DBUTILS-089]")
                    If retryCount > 0 Then
                        WriteToLogFile("Wait and retry... [DBUTILS-090]")
                        'wait for 3000 ms (3 sec), will retry 3 times
                        System.Threading.Thread.Sleep(3000)
                    Else
                        WriteToLogFile("Deletion failed. [DBUTILS-091]")
                        ' Marks the whole operation failed even though the zip may already be
                        ' written.
                        finalStatus = dataFailure

                    End If
                End Try
            End While

            Return finalStatus

        Catch ex As Exception
            WriteToLogFile(description & " failed due to error; " & ex.Message & " [DBUTILS-028]")
            Return False
        End Try
    End Function
#End Region
End Class

''' <summary>
''' Holds the record count for one DataPointsST tag. GenerateCommandLineForExtraction uses TagID
''' and IntervalType to build one bcp command per tag. The parameterless constructor leaves the
''' strings Nothing and the numbers 0.
''' </summary>
Friend Class DataPointRecordCount
    Public SiteID As String
    Public TagID As Long
    Public IntervalType As String
    Public RecordCount As Integer

    Public Sub New(ByVal mySiteID As String, ByVal myTagID As Long, ByVal myIntervalType As String, ByVal myRecordCount As Integer)
        SiteID = mySiteID
        TagID = myTagID
        IntervalType = myIntervalType
        RecordCount = myRecordCount
    End Sub

    Public Sub New()
    End Sub
End Class
