' Purges rows from chosen SQL Server tables for a site by writing a batch file of sqlcmd deletion
' commands, running it and then deleting the file. Run builds the batch path from the directory,
' site ID and purge date and logs the table list. GenerateCmdLinesAndExecute then sets up a
' CommandLineGenerator, writes a labelled deletion block for each table, executes the batch
' through ShellOps and removes the file. The batch records failures in FOUNDERROR and exits with
' it; the method returns True only if every table got a command and execution reported success.
Option Explicit On
Option Strict On

Imports System.IO


''' -----------------------------------------------------------------------------
''' Project	 : DBUtils
''' Class	 : Purge
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' It represents to purge data in all the tables of C6 database in a SQL server.
''' </summary>
''' <remarks>
''' </remarks>
''' -----------------------------------------------------------------------------
Public Class Purge


#Region " Private Data Members "

    ''' <summary>
    ''' Shared with CommandLineGenerator and ShellandWait; when it is Nothing, WriteToLogFile does
    ''' nothing.
    ''' </summary>
    Dim mLogFile As LogFile
    Dim mIniFile As C5IniFileWrapper

    Dim mSiteID As String

#End Region

#Region " Constructors "

    Public Sub New(ByRef LogFile As LogFile, ByVal iniFile As C5IniFileWrapper, ByVal siteID As String)
        mLogFile = LogFile
        mIniFile = iniFile

        ' Used both to name the batch file and to set up CommandLineGenerator.
        mSiteID = siteID
    End Sub

#End Region

#Region " Public Function - Run "

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' It runs to purge data in all the tables of C6 database.
    ''' </summary>
    ''' <param name="directory"></param>
    ''' <param name="purgeDate"></param>
    ''' <param name="tableNameCollection">A collection of table names for purging data.</param>
    ''' <returns>True/False </returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Function Run(ByVal directory As String, _
                        ByVal purgeDate As Date, _
                        ByVal tableNameCollection As Collection, _
                        Optional ByVal delaySeconds As Integer = 1) As Boolean

        Dim success As Boolean = True
        Dim batchFilePath As String = ""

        Dim siteIDDateAsFileName As String
        Dim listOfSelectedTableNames As String = ""
        Dim count As Integer = 0


        ' Clamps the wait written after each deletion to 0–60 seconds; for example -3 becomes 0
        ' and 75 becomes 60.
        If delaySeconds < 0 Then delaySeconds = 0
        If delaySeconds > 60 Then delaySeconds = 60

        Try

            WriteToLogFile(" ")
            WriteToLogFile("Start purging data from the selected table(s) in SQL server:-")
            WriteToLogFile(" ")

            WriteToLogFile("Purge date = " & purgeDate.ToString("yyyyMMdd HH:mm:ss"))

            WriteToLogFile("Batch file Directory = " & directory)


            ' Builds the name by substitution: site 'S01' gives 'S01_', then the purge date as
            ' yyyyMMdd, then '_PURGE', and '.bat' is added below. Two runs for the same site and
            ' date use the same file, which is opened for append.
            siteIDDateAsFileName = "SITEID_YYYYMMDD_PURGE".Replace("SITEID", mSiteID)
            siteIDDateAsFileName = siteIDDateAsFileName.Replace("YYYYMMDD", purgeDate.ToString("yyyyMMdd"))

            batchFilePath = directory & "\" & siteIDDateAsFileName & ".bat"
            WriteToLogFile("Batch file Full Path = " & batchFilePath)

            ' Joined with ', ' for the log only; the collection itself goes unchanged to the
            ' generator.
            For count = 1 To tableNameCollection.Count
                If listOfSelectedTableNames.Length > 0 Then listOfSelectedTableNames = listOfSelectedTableNames & ", "
                listOfSelectedTableNames = listOfSelectedTableNames & tableNameCollection.Item(count).ToString
            Next

            WriteToLogFile("List of tables for purging:- " & listOfSelectedTableNames)
            WriteToLogFile(" ")

            ' Exceptions from generation or execution are caught inside
            ' GenerateCmdLinesAndExecute; this Catch covers the logging and path building above.
            success = (success And GenerateCmdLinesAndExecute(batchFilePath, purgeDate, tableNameCollection, delaySeconds))
            Return success

        Catch ex As Exception
            WriteToLogFile("Error occurred; unable to complete purging data, " & ex.Message & ", [DBUTILS-078].")
            Return False
        End Try

    End Function

#End Region

#Region " Private Function - GenerateCmdLinesAndExecute "

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' It generates commandlines for purging data and then execute them one after the other
    ''' </summary>
    ''' <param name="batchFilePath">Batch file path for storing the commandlines</param>
    ''' <param name="purgeDate">The purging date</param>
    ''' <param name="tableNameCollection">A collection of table names for purging data.</param>
    ''' <returns>True/False</returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Function GenerateCmdLinesAndExecute(ByVal batchFilePath As String, _
                                                ByVal purgeDate As Date, _
                                                ByVal tableNameCollection As Collection, _
                                                ByVal delaySeconds As Integer) As Boolean

        Const cSourceFileNotFound As Boolean = False
        Const cCommandLineGenerated As Boolean = True

        ' Generation success is tracked apart from execution, so a table without a command does
        ' not stop the batch from running for the others, but it makes the final result False.
        Dim commandLineSuccessfullyGenerated As Boolean = True

        Dim cmdLineGenerator As CommandLineGenerator = Nothing
        Dim success As Boolean = True
        Dim BatchFileTextStream As StreamWriter = Nothing

        Dim purgeDateString As String = ""


        Dim counter As Integer = 0


        Dim SelectedTableNameForDeletion As String = ""
        Dim deletionCommandLine As String = ""

        ' True is passed to every deletion command here, whereas Merge passes False.
        Dim useIniFile As Boolean = True

        WriteToLogFile("Setting up cmdLineGenerator for purging data...")

        cmdLineGenerator = New CommandLineGenerator(mLogFile, mIniFile, mSiteID)

        If cmdLineGenerator.Setup = False Then
            WriteToLogFile("Purging data stopped; unable to set up bcp commandline generator object [DBUTILS-080].")
            Return False
        End If

        Try
            BatchFileTextStream = New StreamWriter(batchFilePath, True)

            WriteToLogFile("Set up a batch file with file path, " & batchFilePath & ", to hold the commandlines" & vbCrLf)

            ' The same yyyyMMdd HH:mm:ss string is used as both the from and the to value of each
            ' deletion.
            purgeDateString = purgeDate.ToString("yyyyMMdd HH:mm:ss")

            WriteToLogFile("The string for 'purgeDate' used in generating cmdlines = '" & purgeDateString & "'")
            WriteToLogFile(" ")

            WriteToLogFile("Start creating commandlines to delete data..." & vbCrLf)

            ' Same header as in Merge: FOUNDERROR starts at 0, is set to 1 by any failing checked
            ' command, and is returned by the closing exit.
            BatchFileTextStream.WriteLine(cmdLineGenerator.GetShowBatchFileContentsCommandLine(batchFilePath))
            BatchFileTextStream.WriteLine("setlocal")
            BatchFileTextStream.WriteLine("set FOUNDERROR=0")

            For counter = 1 To tableNameCollection.Count

                SelectedTableNameForDeletion = Trim(CStr(tableNameCollection.Item(counter)))

                deletionCommandLine = cmdLineGenerator.GetSQLCMDCommandLine(purgeDateString, _
                                                                            purgeDateString, _
                                                                            TableNameEnum.None, _
                                                                            SelectedTableNameForDeletion, _
                                                                            useIniFile, _
                                                                            "", _
                                                                            "")

                If deletionCommandLine.Length > 0 Then

                    ' The label ':Purge<table>' gives the retry test below a place to jump back to
                    ' for this table's deletion.
                    Dim lineName As String = "Purge" & SelectedTableNameForDeletion

                    BatchFileTextStream.WriteLine(":" & lineName)
                    BatchFileTextStream.WriteLine(cmdLineGenerator.GetDisplayCurrentTimeCommandLine)

                    BatchFileTextStream.WriteLine(deletionCommandLine)

                    ' For DataPoints and DataPointsST only (compared without regard to case), exit
                    ' code 4 jumps back to the label and reruns the deletion, repeating until a
                    ' different code comes back. This test comes before the NEQ 0 test, so a code
                    ' of 4 never sets FOUNDERROR.
                    If String.Compare(SelectedTableNameForDeletion, "DataPoints", True) = 0 OrElse _
                       String.Compare(SelectedTableNameForDeletion, "DataPointsST", True) = 0 Then
                        BatchFileTextStream.WriteLine("IF %errorlevel% EQU 4 goto " & lineName)
                    End If

                    BatchFileTextStream.WriteLine("IF %errorlevel% NEQ 0 set FOUNDERROR=1")

                    BatchFileTextStream.WriteLine(cmdLineGenerator.GetWaitCommandLine(delaySeconds))

                    ' IOAuditDataST gets an extra command from
                    ' GetCommandLineToPopulateIOAuditGroupsST after its deletion, with its own
                    ' error test and wait.
                    If String.Compare(SelectedTableNameForDeletion, "IOAuditDataST", True) = 0 Then
                        BatchFileTextStream.WriteLine(cmdLineGenerator.GetDisplayCurrentTimeCommandLine)
                        BatchFileTextStream.WriteLine(cmdLineGenerator.GetCommandLineToPopulateIOAuditGroupsST)
                        BatchFileTextStream.WriteLine("IF %errorlevel% NEQ 0 set FOUNDERROR=1")
                        BatchFileTextStream.WriteLine(cmdLineGenerator.GetWaitCommandLine(delaySeconds))
                    End If

                Else
                    WriteToLogFile("Unable to generate cmdlines for deleting data for the table '" & SelectedTableNameForDeletion & "' [DBUTILS-081].")
                    commandLineSuccessfullyGenerated = (commandLineSuccessfullyGenerated And cSourceFileNotFound)
                End If

            Next 'counter

            BatchFileTextStream.WriteLine("exit %FOUNDERROR%")

            ' Closing flushes the writer before the batch is executed.
            BatchFileTextStream.Close()
            cmdLineGenerator = Nothing

            WriteToLogFile("Execute commandlines to delete data..." & vbCrLf)

            Dim shellOps As New ShellOps

            Dim ResultBoolean As Boolean = True


            ResultBoolean = shellOps.ShellandWait(batchFilePath, mLogFile)

            shellOps = Nothing

            If ResultBoolean Then
                WriteToLogFile("Finished executing the command lines in the batch file for purging [DBUTILS-083]. ")
                success = (success And cCommandLineGenerated)
            Else
                WriteToLogFile("Unable to execute the cmdlines in the batch file for purging [DBUTILS-084].")
                success = (success And cSourceFileNotFound)
            End If

            ' The batch file is deleted whether execution succeeded or not. The returned value
            ' requires both a successful execution and a command for every table.
            File.Delete(batchFilePath)
            WriteToLogFile("Successfully deleted the batch file, [DBUTILS-085].")
            Return (success And commandLineSuccessfullyGenerated)

        Catch ex As Exception
            WriteToLogFile("Error occurs; unable to complete generating/executing command lines for purge," & ex.Message & " [DBUTILS-082].")
            If Not IsNothing(BatchFileTextStream) Then
                BatchFileTextStream.Close()
            End If

            ' Removes the partial batch after closing the writer, so a later run for the same site
            ' and date does not append to it.
            If DBUtilityFunctions.FileDoesExist(batchFilePath) Then
                File.Delete(batchFilePath)
            End If

            Return False
        End Try

    End Function

#End Region

#Region " Private Sub - WriteToLogFile "

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' This writes a message into the log file.
    ''' </summary>
    ''' <param name="Message"></param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub WriteToLogFile(ByVal Message As String)
        ' All operations can continue if the log becomes inactive.
        If mLogFile Is Nothing Then Exit Sub
        If mLogFile.IsActive = False Then Exit Sub

        mLogFile.WriteToLog(Message, False) 'Write a message into the log file.

    End Sub

#End Region

End Class
