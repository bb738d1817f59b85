Imports System.IO
Imports Lantarel.C6.DBUtility.Logic

''' <summary>
''' Extract, Merge, Purge and CommandLineGenerator with settings read the way the program reads
''' them: C5IniFileWrapper.ReadCedarIni from a Cedar5.INI in CEDAR5_SYSTEM_FOLDER. That variable is
''' process-wide, so these tests stay in one class (xunit runs one class's tests one at a time).
''' </summary>
Public Class JobTests
    Implements IDisposable

    ''' <summary>
    ''' A fresh folder for each test instance; xunit builds one instance per test, so tests never
    ''' share files.
    ''' </summary>
    Private ReadOnly mRoot As String = Path.Combine(Path.GetTempPath(), "dbujobs_" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Started in the constructor and stopped in Dispose before the folder is deleted.
    ''' </summary>
    Private ReadOnly mLog As New LogFile
    ''' <summary>
    ''' The period is one whole day, and its end is given inclusively as 23:59:59; the jobs turn
    ''' that end into an exclusive bound at the following midnight.
    ''' </summary>
    Private ReadOnly mStart As New Date(2024, 3, 1)
    Private ReadOnly mEnd As New Date(2024, 3, 1, 23, 59, 59)
    ''' <summary>
    ''' Every generated bcp and sqlcmd line names this server after -S.
    ''' </summary>
    Private ReadOnly mServer As String = "PLANTSQL\CEDAR"

    Public Sub New()
        Directory.CreateDirectory(mRoot)
        mLog.StartLog(Path.Combine(mRoot, "dbutility.log"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mLog.StopLog()
        ' Clearing the variable keeps a later test from reading a system folder that is about to
        ' be deleted.
        Environment.SetEnvironmentVariable("CEDAR5_SYSTEM_FOLDER", Nothing)
        Directory.Delete(mRoot, True)
    End Sub

    ''' <summary>Writes a Cedar5.INI for site S1 and reads it through C5IniFileWrapper.</summary>
    Private Function ReadIni(Optional ByVal alarmsDatabase As String = "Database=C6Alarms;") As C5IniFileWrapper
        ' Each call gets its own system folder, so a second ReadIni in the same test does not
        ' overwrite the first file.
        Dim system As String = Path.Combine(mRoot, "system" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(system)
        ' {0} is the key suffix and {1} the database clause; an empty clause gives a string that
        ' names no database.
        Dim sql As String = "SQL{0}=Provider=SQLOLEDB;Server=" & mServer & ";{1}Trusted_Connection=yes"
        ' DataShortTerm uses Initial Catalog instead of Database, and the generated lines still
        ' name C6DataST, so both keywords are read.
        File.WriteAllLines(Path.Combine(system, "Cedar5.INI"), {"[Dahs1]", "SiteID=S1", "DahsComputerName=PLANTDAHS",
            "CedarDir=" & Path.Combine(mRoot, "cedar"), "LogsDir=" & Path.Combine(mRoot, "cedar", "Logs"), "BackupDir=" & Path.Combine(mRoot, "backup"),
            String.Format(sql, "Alarms", alarmsDatabase), String.Format(sql, "Config", "Database=C6Config;"),
            String.Format(sql, "Data", "Database=C6Data;"), String.Format(sql, "DataShortTerm", "Initial Catalog=C6DataST;"),
            String.Format(sql, "Realtime", "Database=C6Realtime;")})
        ' ReadCedarIni finds Cedar5.INI through this variable, so it has to be set first.
        Environment.SetEnvironmentVariable("CEDAR5_SYSTEM_FOLDER", system)
        Dim ini As New C5IniFileWrapper
        Assert.True(ini.ReadCedarIni())
        Return ini
    End Function

    ''' <summary>Backslashes and slashes both separate folders here, so lines are compared with one kind.</summary>
    Private Shared Sub AssertLines(ByVal expected As String(), ByVal actual As String())
        ' Lines are compared one by one after every backslash is mapped to a slash.
        Assert.Equal(expected.Select(Function(s) s.Replace("\"c, "/"c)), actual.Select(Function(s) s.Replace("\"c, "/"c)))
    End Sub

    <Fact>
    Public Sub ExtractZipsLookupAndDataThatMergeChecksAndLoads()
        Dim ini As C5IniFileWrapper = ReadIni()
        ' Built with backslashes as the job builds it; SeedBatch and the checks below map it to
        ' slashes.
        Dim folder As String = mRoot & "\S1_X"
        ' Seeds the batch that Extract appends to, so its lines are captured when ShellOps runs
        ' it.
        Dim captured As String = SeedBatch(folder & "\S1_X.bat", mRoot)
        ' Stand-ins for what the batch's bcp lines write.
        File.WriteAllText(folder & "\Alarms.dat", "rows")
        File.WriteAllText(folder & "\20240301_DataPointsST_23001_1m.dat", "rows")

        ' delaySeconds:=0 keeps the job from pausing.
        Assert.True(New Extract(mLog, ini, "S1").Run(mRoot, "S1_X", mStart, mEnd, New Collection From {"Alarms"}, delaySeconds:=0))
        ' The format line runs before the queryout so the data file can be read back with it; the
        ' queryout selects ActiveDate from the start up to, but not including, the midnight after
        ' mEnd's 23:59:59.
        AssertLines({"setlocal", "set FOUNDERROR=0", "type """ & folder & "\S1_X.bat""",
                     "echo %date% %time% > nul",
                     "bcp C6Alarms.dbo.Alarms format nul -x -f """ & folder & "\Alarms_FORMAT.xml"" -n -T -S " & mServer,
                     "IF %errorlevel% NEQ 0 set FOUNDERROR=1",
                     "bcp ""SELECT * FROM [C6Alarms].[dbo].[Alarms] WHERE ([SiteID]= 'S1') AND ([ActiveDate] >= '20240301 00:00:00' AND [ActiveDate] < '20240302 00:00:00') OPTION(MAXDOP 1);"" queryout """ &
                        folder & "\Alarms.dat"" -m 1 -f """ & folder & "\Alarms_FORMAT.xml"" -k -q -T -S " & mServer,
                     "IF %errorlevel% NEQ 0 set FOUNDERROR=1", "", "", "exit %FOUNDERROR%"}, CapturedLines(captured))
        ' After zipping, Extract deletes its working folder.
        Assert.False(Directory.Exists(folder.Replace("\"c, "/"c)))
        ' Exactly one zip must start with the job name followed by a part in parentheses; its name
        ' feeds the merge.
        Dim zipName As String = Path.GetFileName(Directory.GetFiles(mRoot, "S1_X (*).zip").Single())

        Dim tables As New Collection From {"Alarms", "DataPointsST"}
        Dim merge As New Merge(mLog, ini, "S1")
        Dim result As SelectedTimePeriodCheck
        Dim dataStart, dataEnd As Date
        ' PreliminaryCheckBeforeMerge compares the requested period with the period held in the
        ' zip, and returns the comparison along with the data's own start and end.
        Assert.True(merge.PreliminaryCheckBeforeMerge(mRoot, zipName, mStart, mEnd, tables, result, dataStart, dataEnd))
        Assert.Equal(SelectedTimePeriodCheck.SameAsTimePeriodOfData, result)
        ' The data end read from the zip is the same inclusive 23:59:59 that Extract was given.
        Assert.Equal(mEnd, dataEnd)

        ' Merge works in a folder named after the zip without its extension, so its batch is
        ' seeded there.
        Dim name As String = Path.GetFileNameWithoutExtension(zipName)
        Dim source As String = mRoot & "\" & name
        captured = SeedBatch(source & "\" & name & ".bat", mRoot)
        ' For each table, the batch writes the format file, deletes the site's rows for the period
        ' and then bcp-loads the file. Deleting before loading makes the period's rows replace the
        ' old ones rather than add to them.
        Assert.True(merge.Run(mRoot, name, mStart, mEnd, tables, delaySeconds:=0))
        ' DataPointsST is loaded through View_DataPointsST_C5BcpImport, but its delete targets
        ' DataPointsST and takes TagID and IntervalType from the data file's name (23001 and 1m).
        Dim stFormat As String = " -f """ & source & "\DataPointsST_FORMAT.xml"""
        AssertLines({"type """ & source & "\" & name & ".bat""", "setlocal", "set FOUNDERROR=0",
                     "bcp C6Alarms.dbo.Alarms format nul -x -f """ & source & "\Alarms_FORMAT.xml"" -n -T -S " & mServer,
                     "IF %errorlevel% NEQ 0 set FOUNDERROR=1", "echo %date% %time% > nul",
                     "sqlcmd -S " & mServer & " -d C6Alarms -Q ""DELETE FROM [C6Alarms].[dbo].[Alarms] WITH (PAGLOCK) WHERE ([SiteID]= 'S1') AND ([ActiveDate] >= '20240301 00:00:00' AND [ActiveDate] < '20240302 00:00:00') OPTION(MAXDOP 1);"" -t 600 -I -b -X",
                     "IF %errorlevel% NEQ 0 set FOUNDERROR=1", "echo %date% %time% > nul",
                     "bcp C6Alarms.dbo.Alarms in """ & source & "\Alarms.dat"" -m 1 -f """ & source & "\Alarms_FORMAT.xml"" -k -q -T -S " & mServer,
                     "IF %errorlevel% NEQ 0 set FOUNDERROR=1", "",
                     "bcp C6DataST.dbo.View_DataPointsST_C5BcpImport format nul -x" & stFormat & " -n -T -S " & mServer,
                     "IF %errorlevel% NEQ 0 set FOUNDERROR=1", "echo %date% %time% > nul",
                     "sqlcmd -S " & mServer & " -d C6DataST -Q ""DELETE FROM [C6DataST].[dbo].[DataPointsST] WITH (PAGLOCK) WHERE ([SiteID]= 'S1') AND ([TagID] = '23001') AND ([IntervalType]='1m') AND ([StartDate] >= '20240301 00:00:00' AND [StartDate] < '20240302 00:00:00') OPTION(MAXDOP 1);"" -t 600 -I -b -X",
                     "IF %errorlevel% NEQ 0 set FOUNDERROR=1", "echo %date% %time% > nul",
                     "bcp C6DataST.dbo.View_DataPointsST_C5BcpImport in """ & source & "\20240301_DataPointsST_23001_1m.dat"" -m 1" & stFormat & " -k -q -T -S " & mServer,
                     "IF %errorlevel% NEQ 0 set FOUNDERROR=1", "", "exit %FOUNDERROR%"}, CapturedLines(captured))
        ' The merged tables are listed comma-separated, in the order they were given.
        Assert.Equal("Alarms, DataPointsST", merge.ListOfTablesWithMergedData)
        ' The unzipped folder is removed after the merge.
        Assert.False(Directory.Exists(source.Replace("\"c, "/"c)))
    End Sub

    <Fact>
    Public Sub PurgeBatchDeletesEachTableBeforePurgeDate()
        Dim ini As C5IniFileWrapper = ReadIni()
        ' The purge batch sits directly in the root folder, not in a job folder.
        Dim batch As String = mRoot & "\S1_20240101_PURGE.bat"
        Dim captured As String = SeedBatch(batch, mRoot)
        ' The purge time of 06:30 appears as given in every statement; it is not rounded to a day.
        Assert.True(New Purge(mLog, ini, "S1").Run(mRoot, New Date(2024, 1, 1, 6, 30, 0), New Collection From {"DataPoints", "IOAuditDataST", "Alarms"}))
        Dim sqlcmd As String = "sqlcmd -S " & mServer & " -d "
        Dim tail As String = " -t 600 -I -b -X"
        ' Every purge step is followed by this short wait.
        Dim wait As String = "ping -n 2 127.0.0.1 > nul"
        ' DataPoints is purged by a stored procedure limited to 540 seconds; :EXIT passes its
        ' result to errorlevel, and a result of 4 jumps back to the label to run the procedure
        ' again. IOAuditDataST rows are deleted and its audit groups are then repopulated, while
        ' Alarms is a plain delete.
        AssertLines({"type """ & batch & """", "setlocal", "set FOUNDERROR=0",
                     ":PurgeDataPoints", "echo %date% %time% > nul",
                     sqlcmd & "C6Data -Q "":EXIT( EXEC [C6Data].[dbo].[csp_DeleteDataPointsRangeR3] @siteID = 'S1', @firstDateInDeleteRange = NULL, @firstDateAfterDeleteRange = '20240101 06:30:00', @maxSecondsToRun = 540; )""" & tail,
                     "IF %errorlevel% EQU 4 goto PurgeDataPoints", "IF %errorlevel% NEQ 0 set FOUNDERROR=1", wait,
                     ":PurgeIOAuditDataST", "echo %date% %time% > nul",
                     sqlcmd & "C6DataST -Q ""DELETE FROM [C6DataST].[dbo].[IOAuditDataST] WITH (PAGLOCK) WHERE ([SiteID]= 'S1') AND ([TStamp] < '20240101 06:30:00') OPTION(MAXDOP 1);""" & tail,
                     "IF %errorlevel% NEQ 0 set FOUNDERROR=1", wait, "echo %date% %time% > nul",
                     sqlcmd & "C6DataST -Q ""EXEC [C6DataST].[dbo].[csp_PopulateIOAuditGroupsST] @siteID = 'S1', @auditGroupID = NULL""" & tail,
                     "IF %errorlevel% NEQ 0 set FOUNDERROR=1", wait,
                     ":PurgeAlarms", "echo %date% %time% > nul",
                     sqlcmd & "C6Alarms -Q ""DELETE FROM [C6Alarms].[dbo].[Alarms] WITH (PAGLOCK) WHERE ([SiteID]= 'S1') AND ([ActiveDate] < '20240101 06:30:00') OPTION(MAXDOP 1);""" & tail,
                     "IF %errorlevel% NEQ 0 set FOUNDERROR=1", wait, "exit %FOUNDERROR%"}, CapturedLines(captured))
        ' The purge deletes its batch file after running it.
        Assert.False(File.Exists(batch.Replace("\"c, "/"c)))
    End Sub

    <Fact>
    Public Sub GeneratorNamesShortTermFilesPerTagAndSelectsOverlappingConstants()
        Dim gen As New CommandLineGenerator(mLog, ReadIni(), "S1")
        ' Setup must succeed before the generator builds command lines.
        Assert.True(gen.Setup())
        Dim folder As String = mRoot & "\X\"
        ' {TABLENAME} becomes DataPointsST in the format file name, but in the data file name it
        ' becomes the start date, table, tag and interval type joined by underscores.
        Assert.Equal("bcp ""SELECT * FROM [C6DataST].[dbo].[View_DataPointsST_C5BcpImport] WHERE ([SiteID]= 'S1') AND ([TagID] = '23001') AND ([IntervalType]='1m') AND ([StartDate] >= '20240301 00:00:00' AND [StartDate] < '20240302 00:00:00') OPTION(MAXDOP 1);"" queryout """ &
                     folder & "20240301_DataPointsST_23001_1m.dat"" -m 1 -f """ & folder & "DataPointsST_FORMAT.xml"" -k -q -T -S " & mServer,
                     gen.GetBCPCommandLine(folder & "{TABLENAME}_FORMAT.xml", folder & "{TABLENAME}.dat", "20240301 00:00:00", "20240302 00:00:00", UtilityTypeEnum.ExtractData, TableNameEnum.DataPointsST, "", "23001", "1m"))
        ' Constants rows are deleted when they overlap the period: they start before its end and
        ' end on or after its start, with a NULL StartDate or EndDate counting as open. The
        ' lower-case name still gives [Constants].
        Assert.Equal("sqlcmd -S " & mServer & " -d C6Data -Q ""DELETE FROM [C6Data].[dbo].[Constants] WITH (PAGLOCK) WHERE ([SiteID]= 'S1') AND ([StartDate] < '20240302 00:00:00' OR [StartDate] IS NULL) AND ([EndDate] >= '20240301 00:00:00' OR [EndDate] IS NULL) OPTION(MAXDOP 1);"" -t 600 -I -b -X",
                     gen.GetSQLCMDCommandLine("20240301 00:00:00", "20240302 00:00:00", TableNameEnum.None, "constants"))
    End Sub

    <Fact>
    Public Sub IOAuditDataSTMergeDeletesTheSitesRowsOfThePeriod()
        ' Merge asks for the delete as for every normal-merge table, with no tag: audit rows carry none.
        Dim gen As New CommandLineGenerator(mLog, ReadIni(), "S1")
        Assert.True(gen.Setup())
        ' Empty tag and interval-type arguments leave those clauses out, so every audit row the
        ' site has in the period is deleted.
        Assert.Equal("sqlcmd -S " & mServer & " -d C6DataST -Q ""DELETE FROM [C6DataST].[dbo].[IOAuditDataST] WITH (PAGLOCK) WHERE ([SiteID]= 'S1') AND ([TStamp] >= '20240301 00:00:00' AND [TStamp] < '20240302 00:00:00') OPTION(MAXDOP 1);"" -t 600 -I -b -X",
                     gen.GetSQLCMDCommandLine("20240301 00:00:00", "20240302 00:00:00", TableNameEnum.None, "IOAuditDataST", False, "", ""))
    End Sub

    <Fact>
    Public Sub SettingsOfAnUnknownDahsStayUnreadOnASecondCall()
        ' Writes an INI with only the [Dahs1] section and points the variable at it.
        ReadIni()
        Dim ini As New C5IniFileWrapper
        ' 7 names a section the file lacks, so the read fails.
        Assert.False(ini.ReadCedarIni(7))
        ' A second call fails the same way, so the first call left no settings behind.
        Assert.False(ini.ReadCedarIni(7))
    End Sub

    <Fact>
    Public Sub QATestsAuditExtractSelectsTheAuditRowsOfQATests()
        Dim gen As New CommandLineGenerator(mLog, ReadIni(), "S1")
        Assert.True(gen.Setup())
        Dim folder As String = mRoot & "\X\"
        ' The audit rows are selected through a join to QATests, filtered on its SiteID and
        ' QAStartDate; the file names carry only the table name.
        Assert.Equal("bcp ""SELECT A.* FROM [C6Data].[dbo].[QATestsAudit] AS A INNER JOIN [C6Data].[dbo].[QATests] AS Q ON A.[RecordID_FK] = Q.[RecordID] WHERE Q.[SiteID]='S1' AND Q.[QAStartDate]>='20240301 00:00:00' AND Q.[QAStartDate]<'20240302 00:00:00' OPTION(MAXDOP 1);"" queryout """ &
                     folder & "QATestsAudit.dat"" -m 1 -f """ & folder & "QATestsAudit_FORMAT.xml"" -k -q -T -S " & mServer,
                     gen.GetBCPCommandLine(folder & "{TABLENAME}_FORMAT.xml", folder & "{TABLENAME}.dat", "20240301 00:00:00", "20240302 00:00:00", UtilityTypeEnum.ExtractData, TableNameEnum.None, "QATestsAudit", "", ""))
    End Sub

    <Fact>
    Public Sub OneDayBackupCoversEveryTableTheGeneratorNames()
        Dim ini As C5IniFileWrapper = ReadIni()
        Dim captured As String = SeedBatch(mRoot & "\S1_B\S1_B.bat", mRoot)
        ' ForOneDayBackup with no table collection extracts every table the generator names.
        Assert.True(New Extract(mLog, ini, "S1").Run(mRoot, "S1_B", mStart, mEnd, ForOneDayBackup:=True, delaySeconds:=0))
        Dim formatLines As String() = CapturedLines(captured).Where(Function(l) l.Contains(" format nul ")).ToArray()
        ' Each of the 19 tables gets one format line.
        Assert.Equal(19, formatLines.Length)
        ' In backup mode, the format file names keep the literal SITEID_YYYYMMDD_ prefix.
        Assert.StartsWith("bcp C6Config.dbo.ConfigData format nul -x -f """ & mRoot & "\S1_B\SITEID_YYYYMMDD_ConfigData_FORMAT.xml""", formatLines.First())
        ' ConfigData comes first and Messages last in the backup order.
        Assert.StartsWith("bcp C6Realtime.dbo.Messages format nul", formatLines.Last())
        ' The backup zip carries " gen" after the job name, and exactly one is made.
        Assert.Single(Directory.GetFiles(mRoot, "S1_B gen*.zip"))
    End Sub

    <Fact>
    Public Sub NoBatchWhenAConnectionStringNamesNoDatabase()
        ' The alarms connection string names no database.
        Dim ini As C5IniFileWrapper = ReadIni(alarmsDatabase:="")
        Assert.False(New Purge(mLog, ini, "S1").Run(mRoot, New Date(2024, 1, 1), New Collection From {"Alarms"}))
        ' The job fails before it writes any batch file.
        Assert.Empty(Directory.GetFiles(mRoot, "*.bat"))
    End Sub

    <Fact>
    Public Sub ShortTermExtractWritesOneBcpLinePerTagTheDatabaseCounts()
        Using sql As New SqlServerStandIn()
            ' Two rows for tag 23001 at 1m, one for 23002 at 15m, and one for 23003 on the day
            ' after the period.
            sql.AddRow("datapointsst", "SiteID=S1", "TagID=23001", "IntervalType=1m", "StartDate=2024-03-01T00:00:00")
            sql.AddRow("datapointsst", "SiteID=S1", "TagID=23001", "IntervalType=1m", "StartDate=2024-03-01T00:01:00")
            sql.AddRow("datapointsst", "SiteID=S1", "TagID=23002", "IntervalType=15m", "StartDate=2024-03-01T00:15:00")
            sql.AddRow("datapointsst", "SiteID=S1", "TagID=23003", "IntervalType=1m", "StartDate=2024-03-02T00:00:00")
            ' The variable points at the folder SqlServerStandIn provides, and ReadCedarIni has to
            ' succeed from it; Dispose clears the variable afterwards.
            Environment.SetEnvironmentVariable("CEDAR5_SYSTEM_FOLDER", sql.Folder)
            Dim ini As New C5IniFileWrapper
            Assert.True(ini.ReadCedarIni())
            Dim captured As String = SeedBatch(mRoot & "\S1_ST\S1_ST.bat", mRoot)

            Assert.True(New Extract(mLog, ini, "S1").Run(mRoot, "S1_ST", mStart, mEnd, New Collection From {"DataPointsST"}, delaySeconds:=0))
            ' There is one line for each distinct tag and interval type in the period: 23001 once
            ' despite its two rows, 23002 once, and none for 23003, whose row falls outside. The
            ' substring keeps each line from "([TagID]" up to just before the StartDate clause.
            Assert.Equal({"([TagID] = '23001') AND ([IntervalType]='1m')", "([TagID] = '23002') AND ([IntervalType]='15m')"},
                         CapturedLines(captured).Where(Function(l) l.Contains(" queryout ")).Select(Function(l) l.Substring(l.IndexOf("([TagID]"), l.IndexOf(" AND ([StartDate]") - l.IndexOf("([TagID]"))))
        End Using
    End Sub

    <Fact>
    Public Sub ShortTermExtractShorterThanAnHourWritesItsTagLine()
        Using sql As New SqlServerStandIn()
            sql.AddRow("datapointsst", "SiteID=S1", "TagID=23001", "IntervalType=1m", "StartDate=2024-03-01T10:15:00")
            Environment.SetEnvironmentVariable("CEDAR5_SYSTEM_FOLDER", sql.Folder)
            Dim ini As New C5IniFileWrapper
            Assert.True(ini.ReadCedarIni())
            Dim captured As String = SeedBatch(mRoot & "\S1_H\S1_H.bat", mRoot)

            ' A 30-minute period from 10:00 to 10:29:59, with one row at 10:15.
            Assert.True(New Extract(mLog, ini, "S1").Run(mRoot, "S1_H", New Date(2024, 3, 1, 10, 0, 0), New Date(2024, 3, 1, 10, 29, 59), New Collection From {"DataPointsST"}, delaySeconds:=0))
            ' The tag still gets its line, and the inclusive end of 10:29:59 becomes the exclusive
            ' bound of 10:30:00.
            Assert.Single(CapturedLines(captured).Where(Function(l) l.Contains(" queryout ") AndAlso l.Contains("([TagID] = '23001') AND ([IntervalType]='1m') AND ([StartDate] >= '20240301 10:00:00' AND [StartDate] < '20240301 10:30:00')")))
        End Using
    End Sub

End Class
