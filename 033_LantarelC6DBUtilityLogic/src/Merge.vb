' Merges one site's exported data from a zip archive into SQL Server tables by writing a Windows
' batch file of sqlcmd deletions and bcp loads and then running it. PreliminaryCheckBeforeMerge
' validates the inputs, unzips the archive beside itself and compares the site ID and date range
' in its Lookup.txt with the selection. Run, which does not call that check itself, copies its
' arguments into fields. GenerateCmdLines then writes the batch, handing every table outside the
' normal-merge list to GenerateCMDLinesForDataPointsSTtable, and
' ExecuteCmdLinesAndFinalizeMergeData runs it and deletes the source folder. Status text and two
' table-name lists build up in fields that the caller reads afterwards.
Option Explicit On
Option Strict On

Imports System.IO

''' -----------------------------------------------------------------------------
''' Project	 : DBUtils
''' Class	 : Merge
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' It represents to merge data of one site to databases of C6 in a SQL server.
''' </summary>
''' <remarks>
''' </remarks>
''' -----------------------------------------------------------------------------
Public Class Merge


#Region " Private Data Members "

    ''' <summary>
    ''' Shared by every logging call in the class and handed to each CommandLineGenerator and
    ''' ShellandWait call. It may be Nothing, in which case WriteToLogFile does nothing and the
    ''' merge still proceeds.
    ''' </summary>
    Dim mLogFile As LogFile
    ''' <summary>
    ''' Not read here directly; it is passed unchanged to each CommandLineGenerator this class
    ''' creates.
    ''' </summary>
    Dim mIniFile As C5IniFileWrapper

    ''' <summary>
    ''' Site this instance merges for. It is compared without regard to case against the SiteID in
    ''' Lookup.txt and given to CommandLineGenerator.
    ''' </summary>
    Dim mSiteID As String
    ''' <summary>
    ''' Set only by Run. It is passed to AssembleFullPathForFiles and to the date-string formatter,
    ''' and it decides whether a missing Lookup.txt is accepted in the time-period check.
    ''' </summary>
    Dim mForRestore As Boolean = False

    ''' <summary>
    ''' These fields hold the latest Run's arguments, so GenerateCmdLines and its DataPointsST
    ''' helper can read them without extra parameters.
    ''' </summary>
    Dim mSourceDirectory As String
    Dim mFileName As String
    Dim mStartDate As Date
    Dim mEndDate As Date
    ''' <summary>
    ''' Starts as an empty collection, but Run replaces it with the caller's collection object.
    ''' </summary>
    Dim mTableNameCollection As New Collection

    ''' <summary>
    ''' Last user-facing error text. Only the validation, unzip and Lookup.txt checks set it;
    ''' failures during batch generation or execution are logged but leave it unchanged.
    ''' </summary>
    Dim mMessage As String
    ''' <summary>
    ''' Both lists are comma-and-space separated table names. Run never clears them, so repeated
    ''' runs on one instance keep adding to the earlier names.
    ''' </summary>
    Dim mListOfTablesWithMergedData As String
    Dim mListOfTablesWithNoMerging As String

#End Region

#Region " Constructors "

    ''' <summary>
    ''' LogFile is taken ByRef, but only the reference is stored. The message and both lists start
    ''' as empty strings so the Length tests in AddTableNameToMergeList and
    ''' AddTableNameToNoMergeList work from the first call instead of failing on Nothing.
    ''' </summary>
    Public Sub New(ByRef LogFile As LogFile, ByVal iniFile As C5IniFileWrapper, ByVal siteID As String)

        mLogFile = LogFile
        mIniFile = iniFile

        mSiteID = siteID

        mMessage = ""
        mListOfTablesWithMergedData = ""
        mListOfTablesWithNoMerging = ""

    End Sub

#End Region

#Region " Public Properites "

    ''' <summary>
    ''' False until Run is called, then the ForRestore argument of the latest Run.
    ''' </summary>
    Public ReadOnly Property ForRestore() As Boolean
        Get
            Return mForRestore
        End Get
    End Property

    Public Property Message() As String
        Get
            Return mMessage
        End Get
        Set(ByVal value As String)
            mMessage = value
        End Set
    End Property

    ''' <summary>
    ''' Filled during batch generation. A table is listed once its commands are written to the
    ''' batch, whether or not the batch later succeeds.
    ''' </summary>
    Public Property ListOfTablesWithMergedData() As String
        Get
            Return mListOfTablesWithMergedData
        End Get
        Set(ByVal value As String)
            mListOfTablesWithMergedData = value
        End Set
    End Property


    ''' <summary>
    ''' Tables skipped because their data file was missing or empty, plus DataPointsST when none of
    ''' its files produced commands. A regular table whose format or merge commands could not be
    ''' built appears in neither list.
    ''' </summary>
    Public Property ListOfTablesWithNoMerging() As String
        Get
            Return mListOfTablesWithNoMerging
        End Get
        Set(ByVal value As String)
            mListOfTablesWithNoMerging = value
        End Set
    End Property

#End Region

#Region " Public Function - Run "

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' It runs to merge data of one site to databases of C6
    ''' </summary>
    ''' <param name="SourceDirectory">The source file path</param>
    ''' <param name="fileName">The zip file name</param>
    ''' <param name="startDate">The start date for merging</param>
    ''' <param name="endDate">The end date for merging</param>
    ''' <param name="tableNameCollection">A collection of table names for merging data.</param>
    ''' <returns>True/False </returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Function Run(ByVal SourceDirectory As String, _
                        ByVal fileName As String, _
                        ByVal startDate As Date, _
                        ByVal endDate As Date, _
                        Optional ByVal tableNameCollection As Collection = Nothing, _
                        Optional ByVal ForRestore As Boolean = False, _
                        Optional ByVal delaySeconds As Integer = 1) As Boolean

        ' Each later step is ANDed into success, so it stays True only if batch generation and
        ' execution both succeed.
        Dim success As Boolean = True
        Dim sourceDataFolderPath As String = ""
        Dim batchFilePath As String = ""

        Dim listOfSelectedTableNames As String = ""
        Dim ErrorMessage As String = ""

        ' Clamps the pause written after each load to 0–60 seconds before it reaches
        ' GetWaitCommandLine; for example -5 becomes 0 and 90 becomes 60.
        If delaySeconds < 0 Then delaySeconds = 0
        If delaySeconds > 60 Then delaySeconds = 60

        Try

            ' Stored before anything else because GenerateCmdLines and the Lookup.txt check read
            ' the field, not this argument.
            mForRestore = ForRestore

            WriteToLogFile(" ")
            WriteToLogFile("Start merging data to databases in SQL server:-")
            WriteToLogFile(" ")

            If ForRestore = True Then WriteToLogFile("For RESTORE using backup files = True")

            WriteToLogFile(" ")
            WriteToLogFile("PreliminaryCheckBeforeMerge is successful.")

            WriteToLogFile("Source Directory = " & SourceDirectory)
            mSourceDirectory = SourceDirectory

            WriteToLogFile("File name used for merging = " & fileName)
            mFileName = fileName

            WriteToLogFile("Start date for merging = " & startDate.ToString("yyyyMMdd HH:mm:ss"))
            mStartDate = startDate

            WriteToLogFile("End date for merging = " & endDate.ToString("yyyyMMdd HH:mm:ss"))
            mEndDate = endDate

            ' Builds a log-only list joined by a bare comma; for example, a collection holding
            ' IOAuditDataST and DataPointsST logs as 'IOAuditDataST,DataPointsST'. VB Collections
            ' are indexed from 1.
            Dim count As Integer = 0
            For count = 1 To tableNameCollection.Count
                If listOfSelectedTableNames.Length > 0 Then listOfSelectedTableNames = listOfSelectedTableNames & ","
                listOfSelectedTableNames = listOfSelectedTableNames & tableNameCollection.Item(count).ToString
            Next

            WriteToLogFile("List of tables for merging:- " & listOfSelectedTableNames)
            ' GenerateCmdLines iterates this field, not the argument.
            mTableNameCollection = tableNameCollection

            WriteToLogFile(" ")
            ' GenerateCmdLines fills sourceDataFolderPath and batchFilePath through ByRef, so even
            ' when it returns False the folder path may already be set and is used for the cleanup
            ' below. Empty strings are passed in so the Length test below can tell whether it got
            ' that far.
            success = (success And GenerateCmdLines(sourceDataFolderPath, batchFilePath, delaySeconds))

            ' The batch is executed only when GenerateCmdLines returned True. Otherwise the source
            ' folder is deleted without running the batch, and the result is then False.
            If success Then
                success = ExecuteCmdLinesAndFinalizeMergeData(sourceDataFolderPath, batchFilePath)
            ElseIf sourceDataFolderPath.Length > 0 AndAlso DBUtilityFunctions.DirectoryDoesExist(sourceDataFolderPath) Then
                ' The True argument makes Directory.Delete remove the folder together with all its
                ' files and subfolders.
                Directory.Delete(sourceDataFolderPath, True)
            End If

            Return success

        Catch ex As Exception
            ' Any exception ends here with False, including one from the folder deletion above.
            ' Its text goes to the log only and is not copied into Message.
            WriteToLogFile("Error occurred; unable to complete merging all data, " & ex.Message & ", [DBUTILS-014].")
            Return False
        End Try

    End Function

#End Region

#Region " Private Sub - WriteToLogFile / AddTableNameToMergeList / AddTableNameToNoMergeList "

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' This writes a message into the log file.
    ''' </summary>
    ''' <param name="Message">The message to be written into the log file.</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub WriteToLogFile(ByVal Message As String)
        ' All operations can continue if the log becomes inactive.
        If mLogFile Is Nothing Then Exit Sub
        ' Checked after the Nothing test so IsActive is read only on an existing log object.
        If mLogFile.IsActive = False Then Exit Sub

        mLogFile.WriteToLog(Message, False) 'Write a message into the log file.

    End Sub


    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' It adds the table name to the list of tables with data merged.
    ''' </summary>
    ''' <param name="tableName"></param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub AddTableNameToMergeList(ByVal tableName As String)
        ' A separator is added only after the first entry, so adding 'A' and then 'B' gives 'A, B'
        ' with no leading comma. This depends on the constructor having set the field to an empty
        ' string.
        If mListOfTablesWithMergedData.Length > 0 Then mListOfTablesWithMergedData = mListOfTablesWithMergedData & ", "
        mListOfTablesWithMergedData = mListOfTablesWithMergedData & tableName
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' It adds the table name to the list of tables without data merged.
    ''' </summary>
    ''' <param name="tableName"></param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub AddTableNameToNoMergeList(ByVal tableName As String)
        ' Same joining rule as the merged list: for example, 'X' and then 'Y' give 'X, Y'.
        If mListOfTablesWithNoMerging.Length > 0 Then mListOfTablesWithNoMerging = mListOfTablesWithNoMerging & ", "
        mListOfTablesWithNoMerging = mListOfTablesWithNoMerging & tableName
    End Sub

#End Region

#Region " Public Function - PreliminaryCheckBeforeMerge "

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' It does the preliminary validations before merging data.
    ''' </summary>
    ''' <param name="SourceDirectory"></param>
    ''' <param name="fileName"></param>
    ''' <param name="startDate"></param>
    ''' <param name="endDate"></param>
    ''' <param name="tableNameCollection"></param>
    ''' <returns>True/False</returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Function PreliminaryCheckBeforeMerge(ByVal SourceDirectory As String, _
                                                ByVal fileName As String, _
                                                ByVal startDate As Date, _
                                                ByVal endDate As Date, _
                                                ByVal tableNameCollection As Collection, _
                                                ByRef timePeriodCheck As SelectedTimePeriodCheck, _
                                                ByRef startDateInDataFile As Date, _
                                                ByRef endDateInDataFile As Date) As Boolean


        ' The unzip target is derived from the zip path below, and its Lookup.txt is then read by
        ' the time-period check.
        Dim zipFilePathFromUser As String = ""
        Dim unzippedFolderPath As String = ""

        Dim ErrorMessage As String = ""
        Dim additionalMessage As String = ""

        WriteToLogFile(" ")
        WriteToLogFile("Validating the user inputs...")
        WriteToLogFile("Source File Path = " & SourceDirectory & "\" & fileName)
        WriteToLogFile("Start Date = " & startDate.ToString("yyyyMMdd HH:mm:ss"))
        WriteToLogFile("End Date = " & endDate.ToString("yyyyMMdd HH:mm:ss"))
        WriteToLogFile(" ")

        'validate user inputs
        If DBUtilityFunctions.AllInputsAreValidated(SourceDirectory, _
                                                    fileName, _
                                                    startDate, _
                                                    endDate, _
                                                    tableNameCollection, _
                                                    False, _
                                                    ErrorMessage, _
                                                    additionalMessage) = False Then
            ' When validation fails, the validator's ErrorMessage is both logged and exposed
            ' through Message before False is returned.
            WriteToLogFile(ErrorMessage)
            mMessage = ErrorMessage
            WriteToLogFile("Merging data stopped; unable to validate all inputs [DBUTILS-051].")
            Return False
        End If

        'Make sure the source .zip file exists
        zipFilePathFromUser = SourceDirectory & "\" & fileName

        ' The path is joined with a backslash; for example, 'D:\In' and 'S1.zip' give
        ' 'D:\In\S1.zip'.
        If DBUtilityFunctions.FileDoesExist(zipFilePathFromUser) = False Then
            ErrorMessage = zipFilePathFromUser & " cannot be found. "
            mMessage = ErrorMessage
            WriteToLogFile(ErrorMessage & "Merging data stops [DBUTILS-052].")
            Return False
        End If


        WriteToLogFile("Unzipping the zip file for merging...")

        ' Drops the last four characters, such as '.zip', to name the extraction folder, so
        ' 'D:\In\S1.zip' becomes 'D:\In\S1'.
        unzippedFolderPath = zipFilePathFromUser.Substring(0, zipFilePathFromUser.Length - 4)

        ' If unzipping fails, the helper's own ErrorMessage goes only to the log, while Message
        ' receives a generic text naming the zip path.
        If DBUtilityFunctions.UnzippingFiles(zipFilePathFromUser, unzippedFolderPath, ErrorMessage) = False Then
            If ErrorMessage.Length > 0 Then WriteToLogFile(ErrorMessage)
            mMessage = "Unable to unzip the file: '" & zipFilePathFromUser & "'."
            WriteToLogFile("Unable to unzip the file: '" & zipFilePathFromUser & "'.  Merging data stops [DBUTILS-053].")
            Return False
        End If

        ' Returns False not only when the selected period is outside the data but also when it
        ' lies strictly inside it. Callers tell these cases apart through timePeriodCheck; True
        ' comes back only for an exact match, or for a restore with no Lookup.txt.
        If IsSelectedTimePeriodWithinRangeOfTimePeriodOfData(startDate, endDate, unzippedFolderPath, timePeriodCheck, startDateInDataFile, endDateInDataFile) = False Then Return False

        Return True

    End Function

#End Region

#Region " Private Function - IsSelectedTimePeriodWithinRangeOfTimePeriodOfData "

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' It runs to check if the selected time period is within the range of available data points.
    ''' </summary>
    ''' <param name="startDate"></param>
    ''' <param name="endDate"></param>
    ''' <param name="folderPath"></param>
    ''' <param name="timePeriodCheck"></param>
    ''' <returns>True/False </returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Function IsSelectedTimePeriodWithinRangeOfTimePeriodOfData(ByVal startDate As Date, _
                                                                       ByVal endDate As Date, _
                                                                       ByVal folderPath As String, _
                                                                       ByRef timePeriodCheck As SelectedTimePeriodCheck, _
                                                                       ByRef startDateInDataFile As Date, _
                                                                       ByRef endDateInDataFile As Date) As Boolean

        Dim lookUpFileStreamReader As StreamReader
        Dim lookUpFileContent As String = ""
        Dim lookUpFilePath As String

        Dim aLine As String = ""
        Dim i As Integer = 0

        Dim siteIDInDataFile As String = ""

        Dim startDateString As String = ""
        Dim endDateString As String = ""

        Dim foundPosition As Integer = -1

        Try
            ' Lookup.txt is expected directly inside the folder the zip was extracted to.
            lookUpFilePath = folderPath & "\" & "Lookup.txt"

            If DBUtilityFunctions.FileDoesExist(lookUpFilePath) = True Then

                lookUpFileStreamReader = New StreamReader(lookUpFilePath)

                ' Reads a fixed number of lines and appends a comma after each, so lines
                ' 'SiteID=S1' and 'StartDate=…' become 'SiteID=S1,StartDate=…,'. That trailing
                ' comma is the end marker the extractions below search for. Past the end of the
                ' file ReadLine returns Nothing, which concatenates as an empty string.
                For i = 1 To cLookupFile_NumberOfLines
                    aLine = lookUpFileStreamReader.ReadLine()

                    lookUpFileContent = lookUpFileContent & aLine & ","
                Next

                lookUpFileStreamReader.Close()

                'Get the information from the lookup file
                foundPosition = -1
                ' Each of the three extractions resets foundPosition to -1 and searches from
                ' offset 0 of the joined text.
                siteIDInDataFile = ZZStringMethods.ExtractEnclosedString(lookUpFileContent, _
                                                                         "SiteID=", _
                                                                         ",", _
                                                                         0, _
                                                                         foundPosition, _
                                                                         True)

                WriteToLogFile("SiteID of the data in source .dat file = " & siteIDInDataFile)

                ' An empty SiteID in the file is not treated as a mismatch. Only a non-empty,
                ' different value stops the merge; both sides are upper-cased, but only the file's
                ' value is trimmed.
                If siteIDInDataFile.Trim.Length > 0 AndAlso _
                   UCase(siteIDInDataFile.Trim) <> UCase(mSiteID) Then
                    mMessage = "SiteID in the zip file does not match the siteID of the site."
                    WriteToLogFile("SiteID in the zip file does not match the siteID of the site." & _
                                   "Merging data stops [DBUTILS-054].")
                    Return False
                End If

                foundPosition = -1
                startDateString = ZZStringMethods.ExtractEnclosedString(lookUpFileContent, _
                                                                        "StartDate=", _
                                                                        ",", _
                                                                        0, _
                                                                        foundPosition, _
                                                                        True)

                foundPosition = -1
                endDateString = ZZStringMethods.ExtractEnclosedString(lookUpFileContent, _
                                                                      "EndDate=", _
                                                                      ",", _
                                                                      0, _
                                                                      foundPosition, _
                                                                      True)

                ' Both dates must be present before parsing; a missing one stops the merge with
                ' its own Message.
                If startDateString.Trim.Length = 0 Or endDateString.Trim.Length = 0 Then
                    mMessage = "The lookup file does not have information on startdate/enddate of the data."
                    WriteToLogFile("The lookup file does not have information on startdate/enddate of the data. " & _
                                   "Merging data stops [DBUTILS-056].")
                    Return False
                End If

                ' CDate parses with the current culture's rules, so a date text that culture
                ' cannot read throws and lands in the Catch, which returns False. The ByRef
                ' outputs are set here, before the range tests, so the caller sees the data's
                ' period in every outcome below.
                startDateInDataFile = CDate(startDateString)
                endDateInDataFile = CDate(endDateString)

                ' The selection is outside if it starts before the data start or ends after the
                ' data end. Example: data 01:00–23:00 and selection 00:30–22:00 give
                ' DateDiff(start) = -1800 seconds, so the result is OutsideTimePeriodOfData.
                If DateDiff(DateInterval.Second, startDateInDataFile, startDate) < 0 OrElse _
                   DateDiff(DateInterval.Second, endDate, endDateInDataFile) < 0 Then
                    timePeriodCheck = SelectedTimePeriodCheck.OutsideTimePeriodOfData
                    Return False
                End If

                ' A match to the second at both ends is the only case that returns True when
                ' Lookup.txt is present.
                If DateDiff(DateInterval.Second, startDateInDataFile, startDate) = 0 AndAlso _
                   DateDiff(DateInterval.Second, endDate, endDateInDataFile) = 0 Then
                    timePeriodCheck = SelectedTimePeriodCheck.SameAsTimePeriodOfData
                    Return True
                End If

                ' Reached when the selection lies inside the data without matching it exactly; for
                ' example, a selection of 02:00–22:00 against data of 01:00–23:00.
                timePeriodCheck = SelectedTimePeriodCheck.WithinTimePeriodOfData
                Return False
            Else
                ' In restore mode (mForRestore, set by Run) a missing Lookup.txt is accepted
                ' without any site or date check, and timePeriodCheck and both date outputs are
                ' left as the caller passed them.
                If mForRestore = True Then
                    Return True
                Else
                    mMessage = "Unable to locate the lookup file in the source file. " & _
                               "The siteID of the data cannot be verified. "
                    WriteToLogFile("Unable to locate the lookup file in the source file. " & _
                                   "The siteID of the data cannot be verified. " & _
                                   "Merging data stops [DBUTILS-055].")
                    Return False
                End If
            End If

        Catch ex As Exception
            ' The exception text is not logged and Message is not set; any outputs assigned before
            ' the failure keep their values.
            WriteToLogFile("Error occurs while checking if the selected time period is " & _
                           "within the range of the time period of the data. " & _
                           " Merging data stops [DBUTILS-058].")
            Return False
        End Try

    End Function

#End Region

#Region " Private Function - GenerateCmdLines "

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' It uses bcp commandlines to delete data within the user-requested time period from the tables first and then merge the data to those databases.
    ''' </summary>
    ''' <param name="sourceDataFolderPath">The path of location folder for the data files for merging (passed by ref)</param>
    ''' <param name="batchFilePath">The path for the batchfile containing the bcp commandlines</param>
    ''' <returns>True/False</returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Function GenerateCmdLines(ByRef sourceDataFolderPath As String, _
                                      ByRef batchFilePath As String, _
                                      ByVal delaySeconds As Integer) As Boolean


        ' ANDing this False constant into success forces the result to False while the loop
        ' carries on with the remaining tables.
        Const cSourceFileNotFound As Boolean = False

        Dim cmdLineGenerator As CommandLineGenerator = Nothing
        Dim success As Boolean = True
        Dim BatchFileTextStream As StreamWriter = Nothing

        Dim filePathWithGenericString As String = ""
        Dim genericDataFilePath As String = ""

        Dim startDateString As String = ""
        Dim endDateString As String = ""
        Dim counter As Integer = 0


        Dim SelectedTableNameForDeletion As String = ""

        Dim dataFilePath As String = ""
        Dim formatFilePath As String = ""
        Dim bcpCommandLine As String = ""

        WriteToLogFile("Setting up CommandLineGenerator for merging data...")

        ' Setup must succeed before any path is assembled or file opened. On failure nothing is
        ' written and the ByRef paths stay empty, which makes Run skip the folder deletion.
        cmdLineGenerator = New CommandLineGenerator(mLogFile, mIniFile, mSiteID)

        If cmdLineGenerator.Setup = False Then
            WriteToLogFile("Merging data stopped; unable to set up bcp commandline generator object [DBUTILS-050].")
            Return False
        End If

        Try

            ' Fills sourceDataFolderPath and batchFilePath for the caller, plus two templates
            ' containing '{TABLENAME}': the first is used below for data files and the second for
            ' format files. mForRestore is passed so the helper can vary the paths for a restore.
            DBUtilityFunctions.AssembleFullPathForFiles(mFileName, _
                                                        mSourceDirectory, _
                                                        sourceDataFolderPath, _
                                                        batchFilePath, _
                                                        filePathWithGenericString, _
                                                        genericDataFilePath, _
                                                        mForRestore)

            ' Opened in append mode, so if a file already exists at that path the new commands are
            ' written after its old content.
            BatchFileTextStream = New StreamWriter(batchFilePath, True)

            WriteToLogFile("Set up a batch file with file path, " & batchFilePath & ", " & _
                           "to hold the commandlines" & vbCrLf)


            ' The strings produced here go into the sqlcmd and bcp lines of the regular tables
            ' only; the DataPointsST helper computes its own strings for each file.
            DBUtilityFunctions.GetStartDateAndEndDateInStringFormat(mStartDate, _
                                                                    mEndDate, _
                                                                    mForRestore, _
                                                                    startDateString, _
                                                                    endDateString)

            WriteToLogFile("The string for 'StartDate' used in generating cmdlines(except 'DataPointsST' table) = '" & startDateString & "'")
            WriteToLogFile("The string for 'EndDate' used in generating cmdlines (except 'DataPointsST' table) = '" & endDateString & "'")
            WriteToLogFile(" ")

            ' The batch header: a line from GetShowBatchFileContentsCommandLine, setlocal so the
            ' variable stays local to the batch, and FOUNDERROR starting at 0. Every command after
            ' this is followed by an errorlevel test that sets FOUNDERROR to 1, and the closing
            ' 'exit %FOUNDERROR%' makes the batch exit with 1 if any of those commands failed.
            BatchFileTextStream.WriteLine(cmdLineGenerator.GetShowBatchFileContentsCommandLine(batchFilePath))
            BatchFileTextStream.WriteLine("setlocal")
            BatchFileTextStream.WriteLine("set FOUNDERROR=0")

            For counter = 1 To mTableNameCollection.Count

                ' Trimmed so a name with stray spaces still matches the pipe-delimited list and
                ' forms a clean file path.
                SelectedTableNameForDeletion = Trim(CStr(mTableNameCollection.Item(counter)))

                ' The table takes the per-table path only when '|NAME|', upper-cased, occurs in
                ' cListOfTablesUsingNormalMergeMethod; for example, IOAuditDataST is searched as
                ' '|IOAUDITDATAST|'. InStr compares binary by default. Every other name, whatever
                ' it is, goes to the DataPointsST routine.
                If InStr(1, DBUtilityConstants.cListOfTablesUsingNormalMergeMethod, UCase("|" & SelectedTableNameForDeletion & "|")) > 0 Then
                    'Regular table data merging
                    'Step 1 - Check file in source folder
                    dataFilePath = filePathWithGenericString
                    ' Substitutes the table name into the data-file template to get this table's
                    ' data file.
                    dataFilePath = dataFilePath.Replace("{TABLENAME}", SelectedTableNameForDeletion)

                    ' A missing or an empty data file does not turn success False. The table is
                    ' only added to the not-merged list, and the loop moves on.
                    If DBUtilityFunctions.FileDoesExist(dataFilePath) = False Then
                        WriteToLogFile("Cannot merge data to '" & SelectedTableNameForDeletion & "'. " & _
                                       "Data file for the table is not found in source zip file [DBUTILS-060].")
                        AddTableNameToNoMergeList(SelectedTableNameForDeletion)
                        Continue For
                    End If

                    'Make sure the data file is not an empty file
                    If DBUtilityFunctions.FileSize(dataFilePath) = 0 Then
                        WriteToLogFile("The size of data file for table '" & SelectedTableNameForDeletion & "' is 0. " & _
                                      "This table will be skipped for merging [DBUTILS-061].")
                        AddTableNameToNoMergeList(SelectedTableNameForDeletion)
                        Continue For
                    End If

                    ' Starts True so that a format file already on disk leads straight to the
                    ' merge commands.
                    Dim formatFileExists As Boolean = True
                    'Step 2 - Check the format file in the sourceDataFolderPath
                    formatFilePath = genericDataFilePath
                    formatFilePath = formatFilePath.Replace("{TABLENAME}", SelectedTableNameForDeletion)

                    ' If the format file is absent, a bcp command to create it is written ahead of
                    ' this table's merge commands. That way it exists at batch run time before the
                    ' load that uses it.
                    If DBUtilityFunctions.FileDoesExist(formatFilePath) = False Then
                        WriteToLogFile("Format file for table '" & SelectedTableNameForDeletion & "' is missing. " & _
                                       "Generate a command line for format file [DBUTILS-062].")

                        bcpCommandLine = cmdLineGenerator.GetBCPCommandLine(formatFilePath, _
                                                                            dataFilePath, _
                                                                            startDateString, _
                                                                            endDateString, _
                                                                            UtilityTypeEnum.FormatFile, _
                                                                            TableNameEnum.None, _
                                                                            SelectedTableNameForDeletion, _
                                                                            "", _
                                                                            "")

                        If bcpCommandLine.Length > 0 Then
                            formatFileExists = True

                            BatchFileTextStream.WriteLine(bcpCommandLine)
                            BatchFileTextStream.WriteLine("IF %errorlevel% NEQ 0 set FOUNDERROR=1")
                        Else
                            ' Without a format command, no merge commands are written for this
                            ' table, and the table is added to neither list.
                            formatFileExists = False
                            success = (success And cSourceFileNotFound)
                        End If
                    End If

                    If formatFileExists = True Then

                        'For a table with small amount of data, we can use the simple way to deleting data from DB
                        'and merging data from batch files and merge the data directly into the tables.

                        Dim sqlcmdLineForDeletion As String = cmdLineGenerator.GetSQLCMDCommandLine(startDateString, _
                                                                                                     endDateString, _
                                                                                                     TableNameEnum.None, _
                                                                                                     SelectedTableNameForDeletion, _
                                                                                                     False, _
                                                                                                     "", _
                                                                                                     "")

                        bcpCommandLine = cmdLineGenerator.GetBCPCommandLine(formatFilePath, _
                                                                            dataFilePath, _
                                                                            startDateString, _
                                                                            endDateString, _
                                                                            UtilityTypeEnum.MergeData, _
                                                                            TableNameEnum.None, _
                                                                            SelectedTableNameForDeletion, _
                                                                            "", _
                                                                            "")

                        ' Both commands must be non-empty. They are written in this order:
                        ' timestamp, deletion of the period's rows, error test, timestamp, bcp
                        ' load, error test, then a wait. Writing the deletion before the load
                        ' removes the period's existing rows before the file's rows are inserted.
                        If sqlcmdLineForDeletion.Length > 0 And bcpCommandLine.Length > 0 Then

                            BatchFileTextStream.WriteLine(cmdLineGenerator.GetDisplayCurrentTimeCommandLine)

                            BatchFileTextStream.WriteLine(sqlcmdLineForDeletion)
                            BatchFileTextStream.WriteLine("IF %errorlevel% NEQ 0 set FOUNDERROR=1")

                            BatchFileTextStream.WriteLine(cmdLineGenerator.GetDisplayCurrentTimeCommandLine)
                            BatchFileTextStream.WriteLine(bcpCommandLine)
                            BatchFileTextStream.WriteLine("IF %errorlevel% NEQ 0 set FOUNDERROR=1")
                            BatchFileTextStream.WriteLine(cmdLineGenerator.GetWaitCommandLine(delaySeconds))

                            ' Listed as merged once its commands are in the batch; the batch's
                            ' later outcome does not change this list.
                            AddTableNameToMergeList(SelectedTableNameForDeletion)

                            ' For IOAuditDataST only (compared without regard to case), an extra
                            ' command from GetCommandLineToPopulateIOAuditGroupsST runs after the
                            ' load, with its own timestamp, error test and wait.
                            If String.Compare(SelectedTableNameForDeletion, "IOAuditDataST", True) = 0 Then
                                BatchFileTextStream.WriteLine(cmdLineGenerator.GetDisplayCurrentTimeCommandLine)
                                BatchFileTextStream.WriteLine(cmdLineGenerator.GetCommandLineToPopulateIOAuditGroupsST)
                                BatchFileTextStream.WriteLine("IF %errorlevel% NEQ 0 set FOUNDERROR=1")
                                BatchFileTextStream.WriteLine(cmdLineGenerator.GetWaitCommandLine(delaySeconds))
                            End If
                        Else
                            WriteToLogFile("Unable to generate cmdlines for deleting data or merging data for the table '" & SelectedTableNameForDeletion & "' [DBUTILS-063].")
                            success = (success And cSourceFileNotFound)
                        End If
                    End If
                Else
                    ' The caller's filePathWithGenericString and genericDataFilePath arrive in the
                    ' helper as genericDataFilePath and genericFormatFilePath. This matches how
                    ' this loop uses the first for data files and the second for format files. The
                    ' helper adds DataPointsST to one of the lists itself.
                    If GenerateCMDLinesForDataPointsSTtable(cmdLineGenerator, BatchFileTextStream, sourceDataFolderPath, filePathWithGenericString, genericDataFilePath, mForRestore, delaySeconds) = False Then
                        WriteToLogFile("Unable to merge data to DataPointsST table for the time period," & _
                                       mStartDate.ToString("yyyyMMdd HH:mm:ss") & " - " & _
                                       mEndDate.ToString("yyyyMMdd HH:mm:ss") & ", [DBUTILS-064].")
                        success = (success And cSourceFileNotFound)
                    End If
                End If
            Next 'counter

            ' Makes the batch's exit code report whether any checked command set FOUNDERROR.
            BatchFileTextStream.WriteLine("exit %FOUNDERROR%")

            ' Closing flushes the writer, so the file is complete before Run hands its path to the
            ' shell.
            BatchFileTextStream.Close()
            cmdLineGenerator = Nothing

            Return success

        Catch ex As Exception
            WriteToLogFile("Error occurs; unable to merge data for the time period," & _
                           mStartDate.ToString("yyyyMMdd HH:mm:ss") & " - " & _
                           mEndDate.ToString("yyyyMMdd HH:mm:ss") & "," & _
                           ex.Message & " [DBUTILS-077].")
            ' The partial batch file is not deleted here; Run does not execute it after a False
            ' result.
            If Not IsNothing(BatchFileTextStream) Then
                ' Closed so the file handle is released even though the batch content is
                ' incomplete.
                BatchFileTextStream.Close()
            End If
            Return False
        End Try

    End Function

#End Region

#Region " Private Function - GenerateCMDLinesForDataPointsSTtable "

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' It generates commandlines for deleting PT data within the user-requested time period from the DataPointsST table and then merge the data to DataPointsST table.
    ''' </summary>
    ''' <param name="BatchFileTextStream"></param>
    ''' <param name="sourceDataFolderPath"></param>
    ''' <param name="ForRestore"></param>
    ''' <returns>True/False</returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Function GenerateCMDLinesForDataPointsSTtable(ByVal cmdLineGenerator As CommandLineGenerator, _
                                                          ByVal BatchFileTextStream As StreamWriter, _
                                                          ByVal sourceDataFolderPath As String, _
                                                          ByVal genericDataFilePath As String, _
                                                          ByVal genericFormatFilePath As String, _
                                                          ByVal ForRestore As Boolean, _
                                                          ByVal delaySeconds As Integer) As Boolean

        ' ANDed into success the same way as in GenerateCmdLines: the result becomes False while
        ' the remaining files are still processed.
        Const cSourceFileNotFound As Boolean = False

        Dim sourceFiles() As String
        Dim success As Boolean = True

        Dim sourceFileName As String

        Dim dataFilePath As String = ""
        Dim formatFilePath As String = CStr(0)
        Dim formatFileExist As Boolean = True

        Dim bcpCommandLine As String = ""

        Dim startDateString As String = ""
        Dim endDateString As String = ""

        Dim sqlcmdLineForDeletion As String = ""
        Dim bcpCommandLineToMergeData As String = ""

        Dim filesInFolderCounter As Integer = 0

        Try

            'Step 1 - Check/create the format file in the sourceDataFolderPath

            formatFilePath = genericFormatFilePath
            ' One format file serves every DataPointsST data file, so its existence is checked
            ' once, before the loop.
            formatFilePath = formatFilePath.Replace("{TABLENAME}", "DataPointsST")

            If DBUtilityFunctions.FileDoesExist(formatFilePath) = False Then
                WriteToLogFile("Format file for table 'DataPointsST' is missing. " & _
                               "Generate a command line for format file [DBUTILS-065].")

                ' This only flags the need. The command that creates the format file is written
                ' before the first usable file's merge commands, and the flag then turns True so
                ' that command is written once.
                formatFileExist = False

            End If

            '2>Get each files and create commandline for each file
            sourceFiles = System.IO.Directory.GetFiles(sourceDataFolderPath, "*.dat")

            For Each sourceFileName In sourceFiles

                ' Binary InStr on the full path matches 'DataPointsST' or 'DATAPOINTSST' exactly.
                ' Other casings, such as 'datapointsst', are not matched, and .dat files without
                ' either text are ignored.
                If InStr(sourceFileName, "DataPointsST", CompareMethod.Binary) > 0 Or _
                   InStr(sourceFileName, "DataPointsST".ToUpper(), CompareMethod.Binary) > 0 Then

                    dataFilePath = sourceFileName

                    ' The file item supplies the size, start and end dates, tag ID and interval
                    ' type that shape this file's deletion window and commands.
                    Dim dataPointSTFileItem As New DataPointSTFileItem

                    ' A file that cannot be set up is skipped and leaves success unchanged.
                    If dataPointSTFileItem.Setup(dataFilePath, _
                                                 False, _
                                                 "") = False Then
                        WriteToLogFile("Unable to setup and get info for the file, " & dataFilePath & ", [DBUTILS-066]).")
                        Continue For

                    End If

                    If dataPointSTFileItem.SizeOfFile = 0 Then
                        WriteToLogFile("The file, " & sourceFileName & ", is empty. " & _
                                       "No merging data from this file is taken place [DBUTILS-067].")
                        Continue For
                    End If

                    ' Chooses this file's window. If the file starts less than 23 hours before the
                    ' selected end, the window runs from the file's start to the selected end;
                    ' otherwise the file's own start and end are used. Example: a file starting at
                    ' 00:00 with a selected end of 20:00 gives 20, so 00:00–20:00 is used; a file
                    ' starting 30 hours before the end uses its own end. ForRestore is passed as
                    ' False regardless of mForRestore.
                    If DateDiff(DateInterval.Hour, dataPointSTFileItem.StartDate, mEndDate) < 23 Then
                        'The time period for this file is completely included in the time period by User inputs.
                        'Use the UserInputs as the stardate and endDate to get the rounded start/end time for data merging
                        DBUtilityFunctions.GetStartDateAndEndDateInStringFormat(dataPointSTFileItem.StartDate, _
                                                                                mEndDate, _
                                                                                False, _
                                                                                startDateString, _
                                                                                endDateString)
                    Else
                        'Use the startDate and endDate for this particular file
                        DBUtilityFunctions.GetStartDateAndEndDateInStringFormat(dataPointSTFileItem.StartDate, _
                                                                                dataPointSTFileItem.EndDate, _
                                                                                False, _
                                                                                startDateString, _
                                                                                endDateString)
                    End If

                    ' The format command is written at most once, on the first file that gets this
                    ' far.
                    If formatFileExist = False Then
                        bcpCommandLine = cmdLineGenerator.GetBCPCommandLine(formatFilePath, _
                                                                            dataFilePath, _
                                                                            startDateString, _
                                                                            endDateString, _
                                                                            UtilityTypeEnum.FormatFile, _
                                                                            TableNameEnum.None, _
                                                                            "DataPointsST", _
                                                                            "", _
                                                                            "")

                        If bcpCommandLine.Length > 0 Then
                            BatchFileTextStream.WriteLine(bcpCommandLine)
                            BatchFileTextStream.WriteLine("IF %errorlevel% NEQ 0 set FOUNDERROR=1")
                            formatFileExist = True
                        Else
                            WriteToLogFile("Unable to generate format file for 'DataPointsST' table. " & _
                                           "Merging short term Data Points cannot continue [DBUTILS-068].")
                            ' Unlike the other failures here, a missing format command aborts the
                            ' whole DataPointsST pass and returns False.
                            Return False
                        End If
                    End If

                    ' (myFromString, myToString, myTableNameEnum, myTableNameString, myUseIniFile, myTagID, myIntervalType)
                    sqlcmdLineForDeletion = cmdLineGenerator.GetSQLCMDCommandLine(startDateString, _
                                                                                  endDateString, _
                                                                                  TableNameEnum.None, _
                                                                                  "DataPointsST", _
                                                                                  False, _
                                                                                  CStr(dataPointSTFileItem.TagID), _
                                                                                  dataPointSTFileItem.IntervalType)

                    ' Both the deletion and the load receive this file's tag ID and interval type
                    ' along with its window, unlike the regular tables, which pass empty strings.
                    bcpCommandLineToMergeData = cmdLineGenerator.GetBCPCommandLine(formatFilePath, _
                                                                                   dataFilePath, _
                                                                                   startDateString, _
                                                                                   endDateString, _
                                                                                   UtilityTypeEnum.MergeData, _
                                                                                   TableNameEnum.None, _
                                                                                   "DataPointsST", _
                                                                                   CStr(dataPointSTFileItem.TagID), _
                                                                                   dataPointSTFileItem.IntervalType)

                    ' Same command order as the regular tables: timestamp, deletion, error test,
                    ' timestamp, load, error test, wait.
                    If sqlcmdLineForDeletion.Length > 0 And bcpCommandLineToMergeData.Length > 0 Then

                        BatchFileTextStream.WriteLine(cmdLineGenerator.GetDisplayCurrentTimeCommandLine)

                        BatchFileTextStream.WriteLine(sqlcmdLineForDeletion)
                        BatchFileTextStream.WriteLine("IF %errorlevel% NEQ 0 set FOUNDERROR=1")

                        BatchFileTextStream.WriteLine(cmdLineGenerator.GetDisplayCurrentTimeCommandLine)

                        BatchFileTextStream.WriteLine(bcpCommandLineToMergeData)
                        BatchFileTextStream.WriteLine("IF %errorlevel% NEQ 0 set FOUNDERROR=1")
                        BatchFileTextStream.WriteLine(cmdLineGenerator.GetWaitCommandLine(delaySeconds))
                        ' Counts the files whose commands were written. DataPointsST goes to the
                        ' merged list if at least one file succeeded, otherwise to the not-merged
                        ' list.
                        filesInFolderCounter = filesInFolderCounter + 1
                    Else
                        WriteToLogFile("Unable to generate cmdlines for deleting data or merging data for the table 'DataPointsST' [DBUTILS-070].")
                        success = (success And cSourceFileNotFound)
                    End If
                End If
            Next

            If filesInFolderCounter > 0 Then
                AddTableNameToMergeList("DataPointsST")
                WriteToLogFile("***Number of DataPointsST files with data merged to database = " & filesInFolderCounter & "***" & vbCrLf)
            Else
                AddTableNameToNoMergeList("DataPointsST")
            End If

            Return success

        Catch ex As Exception
            ' Lines written before the exception stay in the batch. The caller's writer is not
            ' closed here; GenerateCmdLines continues to use it.
            WriteToLogFile("Error occurred while generating command lines for DataPointsST table. " & ex.Message & " [DBUTILS-076]")
            Return False
        End Try

    End Function

#End Region

#Region " Private Function - ExecuteCmdLinesAndFinalizeMergeData "

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' It runs to merge data from source files into the databases in C6 databases.
    ''' </summary>
    ''' <param name="sourceDataFolderPath">The source data file path</param>
    ''' <param name="batchFilePath">The path for the batchfile containing the cmdline commandlines</param>
    ''' <returns>True/False </returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Function ExecuteCmdLinesAndFinalizeMergeData(ByVal sourceDataFolderPath As String, _
                                                         ByVal batchFilePath As String) As Boolean

        ' Named constants that are ANDed into success in the same way as in the generators.
        Const cTrue As Boolean = True
        Const cFalse As Boolean = False

        Dim contentOfBatchFile As String = ""
        Dim success As Boolean = True
        Dim msg As String = ""
        Dim functionPurpose As String = ""
        Dim sourceDirectoryPath As String = ""
        Dim connectionString As String = ""

        Dim ResultBoolean As Boolean = cTrue

        Try


            'Run **.bat file to execute the commands

            contentOfBatchFile = batchFilePath

            ' The value logged and executed is the batch file path returned by GenerateCmdLines.
            WriteToLogFile("[DBUTILS-071]: start executing cmdline for merging data: " & _
                           "cmdline - '" & contentOfBatchFile & "'.")

            ' functionPurpose names the current step so the Catch message says which step failed.
            functionPurpose = "Execute the cmdlines to merge data to databases in SQL Server "

            Dim shellOps As New ShellOps
            ' ShellandWait receives the batch path and the log, and its Boolean result alone
            ' decides success.
            ResultBoolean = shellOps.ShellandWait(contentOfBatchFile, mLogFile)
            shellOps = Nothing

            WriteToLogFile(" ")
            ' A False result is logged, but the folder is still deleted below.
            If ResultBoolean Then
                WriteToLogFile("Finished executing the command lines in the batch file for merge [DBUTILS-072]. ")
                success = (success And cTrue)
            Else
                WriteToLogFile("Unable to execute the cmdlines in the batch file for merge [DBUTILS-073].")
                success = (success And cFalse)
            End If


            functionPurpose = "Delete batch file and source files folder - " & sourceDataFolderPath
            ' The folder is deleted recursively whether or not execution succeeded, so the
            ' unzipped source files do not remain after a merge attempt.
            Directory.Delete(sourceDataFolderPath, True)

            WriteToLogFile("Successfully deleted the batch file and the source data file folder '" & _
                            sourceDataFolderPath & "', [DBUTILS-074].")
            Return success

        Catch ex As Exception
            WriteToLogFile(functionPurpose & " failed due to error; " & ex.Message & ", [DBUTILS-075].")

            ' Cleanup is tried again in the Catch only when the path is set and the folder still
            ' exists, for example when the shell call threw before the first deletion.
            If sourceDataFolderPath.Length > 0 And DBUtilityFunctions.DirectoryDoesExist(sourceDataFolderPath) Then
                Directory.Delete(sourceDataFolderPath, True)
            End If

            Return False
        End Try

    End Function

#End Region

End Class
