' Builds a T-SQL script, returned as one string, that copies legacy averages, calibration,
' CGA/linearity and occurrence data from an Access database into SQL Server databases. Apart from
' reading the Access file's table and field layout, and setting up a DIWrapper for occurrences, no
' SQL is run here. GetScript opens the Access file and appends sections in a fixed order: notes,
' linked-server setup, an optional copy into a temporary database, backups, average imports,
' calibration import, teardown, and then sections from CedarLegacyDataImporter. Sections are tied
' together only by the linked-server name and the temporary database name Cedar5Migrate. Averages
' are read either straight from the linked server or from the temporary copy in batches of 4000
' rows.
#Region " IMPORTS "

Imports System.IO

#End Region ' IMPORTS

''' <summary>
''' All members are Shared and each builder returns a string from its own StringBuilder, so the
''' class has no instance state and sections can be produced in any order; only GetScript fixes
''' their order in the script.
''' </summary>
Public Class ImportCedarDataSqlScriptCreator

#Region " FIELDS "

    ''' <summary>
    ''' One name is used for creating the linked server, for every four-part [name]...Table query
    ''' and for dropping it. The alternate-method notes in the script header tell the user to create
    ''' a linked server with this same name.
    ''' </summary>
    Protected Const LinkedServerName As String = "JetServer1"

#End Region ' FIELDS

#Region " PUBLIC FUNCTIONS "

    ''' <summary>
    ''' Returns the script, or a single SQL comment line when it can't start. The Access connection
    ''' is used only to find which tables and fields exist. It is closed on the success path and on
    ''' the DIWrapper failure path. Missing dates are noted at the top of the script, and the date
    ''' limits are then left open on that side.
    ''' </summary>
    Public Shared Function GetScript(
      ByVal datadbFilename As String,
      ByVal longTermSqlDbName As String,
      ByVal importLongAvgData As Boolean,
      ByVal importCalData As Boolean,
      ByVal importCgaLinearityData As Boolean,
      ByVal importExcessEmissionData As Boolean,
      ByVal importCemsDowntimeData As Boolean,
      ByVal diWrapperConfigDBConnectionStringForOccurrences As String,
      ByVal diWrapperDataDBConnectionStringForOccurrences As String,
      ByVal shortTermSqlDbName As String,
      ByVal importShortAvgData As Boolean,
      ByVal fromDate As Date?,
      ByVal toDate As Date?,
      ByVal siteID As String,
      ByVal is64bitSqlServer As Boolean,
      ByVal importAllLongShortData As Boolean,
      ByVal importSqlToSql As Boolean,
      ByVal folderForTempDBFiles As String,
      ByVal diWrapperDataDBShortTermConnectionStringForOccurrences As String,
      ByVal importCalDataForDateRangeFromAccess As Boolean,
      ByVal calDataSqlDbName As String,
      ByVal backupDatabases As Boolean,
      ByVal deleteExistingRecords As Boolean) As String

        Dim sb As New System.Text.StringBuilder()
        Dim diWrapperO As DIWrapper = Nothing
        Dim importCalDataFromAccess As Boolean = False

        ' Calibration goes through the temporary SQL database only when both importCalData and
        ' importSqlToSql are set. Otherwise it is handled further down by GetScript_CalData, so
        ' exactly one calibration path is used per call.
        If importCalData Then importCalDataFromAccess = importSqlToSql
        ' This check comes before the Access file is opened, so the early return leaves no
        ' connection to close. The returned text is a SQL comment, which is harmless if the caller
        ' runs it.
        If siteID Is Nothing Then Return "-- NOTE! ""SITE ID"" IS NOT SPECIFIED"

        ' When OpenDB returns Nothing, the caller gets a one-line SQL comment instead of a script.
        Dim datadbConnection As IDbConnection = MSJetDB.OpenDB(datadbFilename)
        If datadbConnection Is Nothing Then Return "-- Could not connect to DataDB"

        ' When importAllLongShortData is set, the dates are ignored by the average and
        ' temp-calibration queries, so no note is needed. Otherwise a blank line follows the notes
        ' only if at least one note was written.
        If importAllLongShortData = False Then
            If Not fromDate.HasValue Then sb.AppendLine("-- NOTE! ""FROM"" DATE IS NOT SPECIFIED")
            If Not toDate.HasValue Then sb.AppendLine("-- NOTE! ""TO"" DATE IS NOT SPECIFIED")
            If Not fromDate.HasValue Or Not toDate.HasValue Then sb.AppendLine()
        End If

        ' The DIWrapper is created only when occurrence data is requested, and it is passed to
        ' both occurrence sections. It is disposed either here when SetupIsOK is False, together
        ' with the connection, or at the end of GetScript.
        If importExcessEmissionData Or importCemsDowntimeData Then
            'Create the DIWrapper for importing occurrence data. 
            diWrapperO = New DIWrapper(
              siteID, Nothing,
                diWrapperConfigDBConnectionStringForOccurrences,
                diWrapperDataDBConnectionStringForOccurrences,
                diWrapperDataDBShortTermConnectionStringForOccurrences, Nothing,
              My.Application.Info.AssemblyName)
            If diWrapperO.SetupIsOK = False Then
                diWrapperO.Dispose() : diWrapperO = Nothing
                datadbConnection.Close()
                Return "-- Could not setup DI Wrapper. Can not import occurrence data."
            End If
        End If

        ' This warning is emitted only for sections produced by CedarLegacyDataImporter:
        ' calibration outside the temporary-database path, excess emission data, and CEMS downtime
        ' data.
        If (((importCalData = True) And (importCalDataFromAccess = False)) OrElse (importExcessEmissionData = True)) OrElse importCemsDowntimeData Then
            sb.AppendLine("-- SQL Server may generate an ""insufficient memory"" error for lengthy scripts.")
            sb.AppendLine("-- Import 3-6 months of data at a time if you encounter this error.")
            sb.AppendLine()
        End If

        ' The linked server is needed by every section that reads the Access file through SQL
        ' Server. The same condition guards the teardown further down, so a linked server created
        ' here is always dropped by the same script. The temporary database is built and filled
        ' before any target database is touched.
        If (importLongAvgData = True) OrElse (importShortAvgData = True) OrElse importCalDataFromAccess Then
            sb.AppendLine(GetScript_SetupStuff(datadbFilename, siteID, is64bitSqlServer, importSqlToSql, folderForTempDBFiles))
            If importSqlToSql Then
                sb.AppendLine(GetScript_CreateTempSqlDB(folderForTempDBFiles))
                sb.AppendLine(GetScript_MigrateToTempSqlDB(datadbConnection, importLongAvgData, importShortAvgData, importCalDataFromAccess))
            End If
        End If

        ' If we are backing up the database then back up before import in case it fails because the default timeout is only 30 seconds.
        If backupDatabases Then
            ' Backups are written after the temporary copy but before any delete or insert against
            ' the target databases. This means each backup holds the pre-import state.
            If importShortAvgData Then
                sb.AppendLine(GetScript_BackupDB(shortTermSqlDbName, folderForTempDBFiles))
            End If

            ' When long-term and calibration data share one database, a single backup covers long
            ' averages, calibration and CGA/linearity. Otherwise each database is backed up only
            ' when something is imported into it.
            If (longTermSqlDbName = calDataSqlDbName) Then
                If (importLongAvgData = True) Or (importCalData = True) Or importCgaLinearityData Then
                    sb.AppendLine(GetScript_BackupDB(longTermSqlDbName, folderForTempDBFiles))
                End If
            Else
                If (importCalData = True) Then 'separated calibration db from daily data db
                    sb.AppendLine(GetScript_BackupDB(calDataSqlDbName, folderForTempDBFiles))
                End If
                If (importLongAvgData = True) Or importCgaLinearityData Then
                    sb.AppendLine(GetScript_BackupDB(longTermSqlDbName, folderForTempDBFiles))
                End If
            End If

        End If

        ' Long and short averages use separate calls with opposite flags (True, False) and (False,
        ' True). Each call therefore emits a header, variable declarations and inserts for only
        ' one table family and one target database.
        If importLongAvgData Then
            'Don't need to delete records older than 090806 for long term db because these are cedar4 translations. However keeping deletes for qa data in longterm db. The qa data is ready for after cedar 5 was installed.
            sb.AppendLine(GetScript_LongOrShortAvgs(datadbConnection, longTermSqlDbName, True, False, fromDate, toDate, siteID, importSqlToSql, importAllLongShortData, deleteExistingRecords))
        End If

        ' Short averages go to their own database, and their rows use the DataPointsST table
        ' rather than DataPoints.
        If importShortAvgData Then
            sb.AppendLine(GetScript_LongOrShortAvgs(datadbConnection, shortTermSqlDbName, False, True, fromDate, toDate, siteID, importSqlToSql, importAllLongShortData, deleteExistingRecords))
        End If

        ' The overlap delete runs first so that re-imported calibration rows replace existing ones
        ' rather than duplicate them. Its time range comes from the temporary Calibration table,
        ' which GetScript_MigrateToTempSqlDB created because importCalDataFromAccess implies
        ' importSqlToSql.
        If importCalDataFromAccess Then
            If (deleteExistingRecords) Then
                sb.AppendLine(GetScript_DeleteRecords(siteID, calDataSqlDbName, "QADaily", "Calibration", True, False))
                sb.AppendLine()
            End If
            sb.AppendLine(GetScript_CalData_FromSQL(calDataSqlDbName, fromDate, toDate, siteID, importAllLongShortData))
        End If

        ' Teardown mirrors the setup condition. The temporary database is dropped before the
        ' linked server, and the legacy-importer sections are appended only after both are gone.
        If (importLongAvgData = True) OrElse (importShortAvgData = True) OrElse importCalDataFromAccess Then
            If importSqlToSql Then sb.AppendLine(GetScript_DropTempSqlDB())
            sb.AppendLine(GetScript_TeardownStuff())
        End If

        ' This is the calibration path used when importSqlToSql is off; it mirrors the choice made
        ' at the top of GetScript.
        If (importCalData = True) And importCalDataFromAccess = False Then
            sb.AppendLine(GetScript_CalData(datadbFilename, calDataSqlDbName, fromDate, toDate, siteID))
        End If

        ' CGA/linearity rows are written to the long-term database, not to the calibration
        ' database.
        If importCgaLinearityData Then
            sb.AppendLine(GetScript_CgaLinearityData(datadbFilename, longTermSqlDbName, fromDate, toDate, siteID))
        End If

        ' The same DIWrapper serves both occurrence types. It stays open until both sections are
        ' built because GetSQLScriptToImportOccurrenceData receives it.
        If importExcessEmissionData Then
            sb.AppendLine(GetScript_OccurrenceData(CedarLegacyDataImporter.OccurrenceTypeToImport.Excursion, diWrapperO, datadbFilename, longTermSqlDbName, fromDate, toDate, siteID))
        End If

        If importCemsDowntimeData Then
            sb.AppendLine(GetScript_OccurrenceData(CedarLegacyDataImporter.OccurrenceTypeToImport.CemsDowntime, diWrapperO, datadbFilename, longTermSqlDbName, fromDate, toDate, siteID))
        End If

        ' Disposing the wrapper and closing the connection end the only live resources GetScript
        ' holds; the returned script itself owns nothing.
        If diWrapperO IsNot Nothing Then diWrapperO.Dispose() : diWrapperO = Nothing
        datadbConnection.Close()
        Return sb.ToString()
    End Function

#End Region ' PUBLIC FUNCTIONS

#Region " FUNCTIONS RELATED TO TEMP SQL DB "

    ''' <summary>
    ''' Writes operator instructions as SQL comments, then recreates the linked server pointing at
    ''' the Access file. A 64-bit server gets the Microsoft.ACE.OLEDB.12.0 provider and a 32-bit
    ''' server gets Microsoft.Jet.OLEDB.4.0. Everything else in the linked-server block is the same
    ''' for both.
    ''' </summary>
    Private Shared Function GetScript_SetupStuff(ByVal datadbFilename As String, ByVal siteID As String, ByVal is64bitSqlServer As Boolean, ByVal importSqlToSql As Boolean, ByVal folderForTempDBFiles As String) As String
        Dim sb As New System.Text.StringBuilder()

        If is64bitSqlServer Then
            sb.AppendLine("-- ")
            sb.AppendLine("-- To view progress during this query either:")
            sb.AppendLine("--   A) Before executing, use Ctrl-T to send results to text or")
            sb.AppendLine("--   B) Select the messages window after executing")
            sb.AppendLine("-- ")
            sb.AppendLine("-- This script is intended for 64-bit SQL Server.")
            sb.AppendLine("-- ")
            sb.AppendLine("-- You can execute this statement to determine whether SQL Server is 32 or 64-bit:")
            sb.AppendLine("-- SELECT @@version;")
            sb.AppendLine("-- ")
            sb.AppendLine("-- Perform these steps before attempting to execute this script.")
            sb.AppendLine("-- 1. Install the 64-bit Microsoft Access Database Engine 2012 Redistributable.")
            sb.AppendLine("--    It can be downloaded from http://www.microsoft.com/en-us/download/details.aspx?id=13255")
            sb.AppendLine("-- 2. Allow InProcess for the Microsoft.ACE.OLEDB.12.0 Provider.")
            sb.AppendLine("--    * In SSMS, expand Server Objects / Linked Servers / Providers.")
            sb.AppendLine("--    * Right-click on Microsoft.ACE.OLEDB.12.0 and choose Properties.")
            sb.AppendLine("--    * Check the ""Allow inprocess"" checkbox and click OK.")
            sb.AppendLine("-- 3. The import may fail if the SQL Server service runs under the")
            sb.AppendLine("--    NT Service\MSSQLSERVER account. Use the SQL Server Configuration Manager")
            sb.AppendLine("--    to change the SQL Server service to run under the Local System account.")
            sb.AppendLine("--    When the migration is complete, change SQL Server to again run under the")
            sb.AppendLine("--    NT Service\MSSQLSERVER account.")
            sb.AppendLine("--    Use the SQL Server Configuration Manager to make these changes.")
            sb.AppendLine("--    Do not use the services page in Computer Management because it is")
            sb.AppendLine("--    unaware of the NT Service\MSSQLSERVER account.")
            ' The temp-folder path appears in the CREATE DATABASE file names and the BACKUP paths.
            ' Asking the operator to search and replace this exact string lets them retarget all
            ' of those paths at once.
            If importSqlToSql Then
                sb.AppendLine("-- 4. Search and replace all for this string:")
                sb.AppendFormat("--    ""{0}"" ", folderForTempDBFiles)
                sb.AppendLine()
                sb.AppendLine("--    Replace with the actual path where the databases should be created.")
            End If
            sb.AppendLine("-- ")
            sb.AppendLine()
            sb.AppendLine("-- ---------- HOW TO OPEN SQL SERVER CONFIGURATION MANAGER ----------")
            sb.AppendLine("--    Type the Windows key + R to open the Run window.")
            sb.AppendLine("--    Type compmgmt.msc in the box.")
            sb.AppendLine("--    Click OK.")
            sb.AppendLine("--    Expand Services and Applications.")
            sb.AppendLine("--    Expand SQL Server Configuration Manager.")
            sb.AppendLine("-- ")
            sb.AppendLine()
            sb.AppendLine("-- ---------- ALTERNATE METHOD IN CASE OF IMPORT FAILURE ----------")
            sb.AppendLine("-- Importing from MS Access may fail with a message")
            sb.AppendLine("-- ""Cannot start your application. The workgroup information file is missing or opened exclusively by another user.""")
            sb.AppendLine("-- If this occurs, the following may work:")
            sb.AppendLine("-- ")
            sb.AppendLine("-- 1. Add .mdb to the end of the Cedar 4 database filename.")
            sb.AppendLine("-- 2. Create a 64-bit ODBC system data source (System DSN), pointing to the Cedar 4")
            sb.AppendLine("--    database file.")
            sb.AppendLine("-- 3. In SSMS, find Server Objects > Linked Servers > Providers. Get properties on the")
            sb.AppendLine("--    MSDASQL provider. Make sure ""level zero only"" is checked. (This specifies that only")
            sb.AppendLine("--    providers that are compliant with the level 0 OLE DB interface will be used.)")
            sb.AppendLine("-- 4. In SSMS, create a new linked server using the ""Microsoft OLEDB Provider for ODBC drivers""")
            sb.AppendLine("--    provider. It references the ODBC source created in step 2. Use the name JETSERVER1.")
            sb.AppendLine("-- 5. Comment out the lines in the import script that create and drop the linked server.")
            sb.AppendLine("-- 6. Import the data using the script.")
            sb.AppendLine("-- 7. Remove the linked server and ODBC data source.")
            sb.AppendLine("-- ")
            sb.AppendLine()
        Else
            sb.AppendLine("-- ")
            sb.AppendLine("-- To view progress during this query either:")
            sb.AppendLine("--   A) Before executing, use Ctrl-T to send results to text or")
            sb.AppendLine("--   B) Select the messages window after executing")
            sb.AppendLine("-- ")
            sb.AppendLine("-- This script is intended for 32-bit SQL Server. It will not work on 64-bit SQL Server.")
            sb.AppendLine("-- ")
            sb.AppendLine("-- You can execute this statement to determine whether SQL Server is 32 or 64-bit:")
            sb.AppendLine("-- SELECT @@version;")
            sb.AppendLine("-- ")
            If importSqlToSql Then
                sb.AppendLine("-- Before attempting to execute this script.")
                sb.AppendLine("-- 1. Search and replace all for this string:")
                sb.AppendFormat("--    ""{0}"" ", folderForTempDBFiles)
                sb.AppendLine()
                sb.AppendLine("--    Replace with the actual path where the databases should be created.")
            End If
            sb.AppendLine("-- ")
            sb.AppendLine()
        End If

        sb.AppendLine("------------Create Linked Server------------")
        sb.AppendLine("RAISERROR('Creating Linked Server To MS Access',0,1) WITH NOWAIT")
        sb.AppendLine("USE [master]")
        sb.AppendLine("GO")
        ' An existing linked server with the same name is dropped first, so a rerun of the script
        ' does not fail in sp_addlinkedserver. The check and the creation are in separate batches
        ' split by GO.
        sb.AppendLine($"IF EXISTS (SELECT 1 FROM sysservers WHERE srvname = '{LinkedServerName}')")
        sb.AppendLine($"    EXEC sp_dropserver N'{LinkedServerName}';")
        sb.AppendLine("GO")
        sb.AppendLine()
        sb.AppendLine()
        ' @datasrc is the Access file path exactly as passed to GetScript. That path is resolved
        ' on the SQL Server machine, not on the machine that builds the script.
        If is64bitSqlServer Then
            sb.AppendLine("EXEC sp_addlinkedserver")
            sb.AppendLine($"@server = N'{LinkedServerName}',")
            sb.AppendLine("@provider = N'Microsoft.ACE.OLEDB.12.0',")
            sb.AppendLine("@srvproduct = N'Cedar Import',")
            sb.AppendLine($"@datasrc = N'{datadbFilename}'")
            sb.AppendLine("GO")
            sb.AppendLine()
        Else
            sb.AppendLine("EXEC sp_addlinkedserver")
            sb.AppendLine($"@server = N'{LinkedServerName}',")
            sb.AppendLine("@provider = N'Microsoft.Jet.OLEDB.4.0',")
            sb.AppendLine("@srvproduct = N'Cedar Import',")
            sb.AppendLine($"@datasrc = N'{datadbFilename}'")
            sb.AppendLine("GO")
            sb.AppendLine()
        End If
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Drops the linked server created by GetScript_SetupStuff. Unlike setup, it does not check
    ''' that the server exists first.
    ''' </summary>
    Private Shared Function GetScript_TeardownStuff() As String
        Dim sb As New System.Text.StringBuilder()
        sb.AppendLine("------------Drop Linked Server------------")
        sb.AppendLine()
        sb.AppendLine("RAISERROR('Dropping Linked Server To MS Access',0,1) WITH NOWAIT")
        sb.AppendLine($"EXEC sp_dropserver N'{LinkedServerName}'")
        sb.AppendLine("GO")
        sb.AppendLine()
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Creates the temporary database Cedar5Migrate, with data and log files in
    ''' folderForTempDBFiles, and adds an XML-escaping function to it. Any database left over with
    ''' that name is dropped first, so a failed earlier run does not block a new one.
    ''' </summary>
    Private Shared Function GetScript_CreateTempSqlDB(ByVal folderForTempDBFiles As String) As String
        Dim TempSqlDBMDF As String = Path.Combine(folderForTempDBFiles, "Cedar5Migrate.mdf")
        Dim TempSqlDBLDF As String = Path.Combine(folderForTempDBFiles, "Cedar5Migrate_log.ldf")
        Dim sb As New System.Text.StringBuilder()
        sb.AppendLine()
        sb.AppendLine("------------Create Temporary SQL Database------------")
        sb.AppendLine()
        sb.AppendLine("USE [master]")
        sb.AppendLine("GO")
        sb.AppendLine()
        sb.AppendLine("IF EXISTS (SELECT name FROM master.dbo.sysdatabases WHERE name = N'Cedar5Migrate')")
        sb.AppendLine("DROP DATABASE [Cedar5Migrate]")
        sb.AppendLine("GO")
        sb.AppendLine()
        sb.AppendLine("RAISERROR('Creating Temporary SQL Database',0,1) WITH NOWAIT")
        sb.AppendLine("CREATE DATABASE [Cedar5Migrate] ON  PRIMARY")
        ' The data file starts at 100 MB and grows in 10 MB steps with no limit. The log starts at
        ' 2 MB, grows by 10% and is capped at 20 GB.
        sb.AppendFormat("( NAME = N'Cedar5Migrate', FILENAME = N'{0}' , SIZE = 102400KB , MAXSIZE = UNLIMITED, FILEGROWTH = 10240KB )", TempSqlDBMDF).AppendLine()
        sb.AppendLine("LOG ON ")
        sb.AppendFormat("( NAME = N'Cedar5Migrate_log', FILENAME = N'{0}' , SIZE = 2048KB , MAXSIZE = 20GB , FILEGROWTH = 10%)", TempSqlDBLDF).AppendLine()
        sb.AppendLine("GO")
        sb.AppendLine()
        sb.AppendLine("-- Altered for Cedar (default is FULL)")
        ' Simple recovery lets log space be reused after each checkpoint. This helps keep the
        ' large SELECT INTO copies and batched deletes within the 20 GB log cap.
        sb.AppendLine("ALTER DATABASE [Cedar5Migrate] SET RECOVERY SIMPLE")
        sb.AppendLine("GO")
        sb.AppendLine()
        sb.AppendLine("USE [Cedar5Migrate]")
        sb.AppendLine("GO")
        sb.AppendLine()
        sb.AppendLine("SET ANSI_NULLS ON")
        sb.AppendLine("GO")
        sb.AppendLine("SET QUOTED_IDENTIFIER ON")
        sb.AppendLine("GO")
        sb.AppendLine()
        sb.AppendLine("-- =============================================")
        sb.AppendLine("-- This function escapes characters that are invalid for XML text.")
        sb.AppendLine("-- =============================================")
        ' The function is created in Cedar5Migrate, because the USE statement just before switches
        ' to it, and it disappears when GetScript_DropTempSqlDB drops that database.
        sb.AppendLine("CREATE FUNCTION [dbo].[EscapeIllegalXmlChars]")
        sb.AppendLine("(")
        sb.AppendLine(vbTab & "@inputString varchar(max)")
        sb.AppendLine(")")
        sb.AppendLine("RETURNS varchar(max)")
        sb.AppendLine("AS")
        sb.AppendLine("BEGIN")
        sb.AppendLine("  DECLARE @outputString AS varchar(max);")
        sb.AppendLine()
        ' The ampersand must be replaced first. Otherwise the ampersands added by the later
        ' replacements would be escaped again, so "<" would end up as "&amp;lt;" instead of
        ' "&lt;".
        sb.AppendLine("  SET @outputString = REPLACE(@inputString, CHAR(38), '&amp;')")
        sb.AppendLine("  SET @outputString = REPLACE(@outputString, CHAR(39), '&apos;')")
        sb.AppendLine("  SET @outputString = REPLACE(@outputString, CHAR(34), '&quot;')")
        sb.AppendLine("  SET @outputString = REPLACE(@outputString, CHAR(60), '&lt;')")
        sb.AppendLine("  SET @outputString = REPLACE(@outputString, CHAR(62), '&gt;')")
        sb.AppendLine()
        sb.AppendLine("  RETURN @outputString;")
        sb.AppendLine("END")
        sb.AppendLine()
        sb.AppendLine("GO")
        sb.AppendLine()
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Switches to master before dropping, because a database can't be dropped while it is the
    ''' current database of the session.
    ''' </summary>
    Private Shared Function GetScript_DropTempSqlDB() As String
        Dim sb As New System.Text.StringBuilder()
        sb.AppendLine()
        sb.AppendLine("------------Drop Temporary SQL Database------------")
        sb.AppendLine()
        sb.AppendLine("USE [master]")
        sb.AppendLine("GO")
        sb.AppendLine()
        sb.AppendLine("RAISERROR('Dropping Temporary SQL Database',0,1) WITH NOWAIT")
        sb.AppendLine("DROP DATABASE [Cedar5Migrate]")
        sb.AppendLine("GO")
        sb.AppendLine()
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Copies each Access table that exists into a same-named table in Cedar5Migrate. Averages
    ''' tables get their TStamp column snapped to whole minutes and are keyed on TStamp.
    ''' GetScript_LongOrShortAvgs_OneTable later reads these tables by the same names, and
    ''' GetScript_DeleteRecords reads their TStamp range.
    ''' </summary>
    Private Shared Function GetScript_MigrateToTempSqlDB(ByVal datadbConnection As IDbConnection, ByVal importLongAvgData As Boolean, ByVal importShortAvgData As Boolean, ByVal importCalData As Boolean) As String
        Dim sb As New System.Text.StringBuilder()
        Dim isTable As Boolean
        Dim tableName As String = Nothing
        Dim longTableCounter As Integer
        Dim shortTableCounter As Integer

        sb.AppendLine()
        sb.AppendLine("------------Import Data Into Temporary SQL Database------------")
        sb.AppendLine()
        sb.AppendLine("USE [Cedar5Migrate]")
        sb.AppendLine("GO")
        sb.AppendLine()

        If importLongAvgData Then

            'Making the import of any of the LongAvg tables conditional based on the source Cedar database 
            isTable = TableNameInfoLoader.IsTable(datadbConnection, "LongAvg")
            ' Each table is checked with TableNameInfoLoader.IsTable, so the script never selects
            ' from an Access table that does not exist. An averages file may have only the base
            ' table, only numbered tables, or both.
            If (isTable) Then
                sb.AppendLine("RAISERROR('Importing LongAvg Table into Temporary SQL Database',0,1) WITH NOWAIT")
                sb.AppendLine("SELECT *")
                sb.AppendLine("Into LongAvg")
                sb.AppendLine($"FROM [{LinkedServerName}]...LongAvg OPTION (MAXDOP 1);")
                ' SELECT INTO may create TStamp as nullable. A primary-key column must be NOT
                ' NULL, so this change has to come before ADD PRIMARY KEY.
                sb.AppendLine("ALTER TABLE LongAvg ALTER COLUMN TStamp datetime NOT NULL;")
                sb.AppendLine("GO")
                sb.AppendLine()
                sb.AppendLine()
                sb.AppendLine("SET NOCOUNT ON")
                sb.AppendLine("Update [Cedar5Migrate].[dbo].[LongAvg]")
                ' Adding 2 seconds and then dropping the seconds snaps stamps just before a minute
                ' boundary forward. For example, 10:14:59 becomes 10:15:01 and then 10:15:00,
                ' while 10:15:01 becomes 10:15:03 and then 10:15:00. The primary key added next
                ' requires that no two rows end up on the same minute.
                sb.AppendLine($"SET TStamp = DateAdd(Second, 2, TStamp)")
                sb.AppendLine("GO")
                sb.AppendLine()
                sb.AppendLine("Update [Cedar5Migrate].[dbo].[LongAvg]")
                sb.AppendLine("SET TStamp = DATETIMEFROMPARTS(DatePart(Year, TStamp), DatePart(Month, TStamp), DatePart(Day, TStamp), DatePart(Hour, TStamp), DatePart(Minute, TStamp), 0, 0)")
                sb.AppendLine("GO")
                sb.AppendLine("SET NOCOUNT OFF")
                sb.AppendLine()
                sb.AppendLine()
                ' The key on TStamp makes TStamp unique. As a result, TOP 4000 ORDER BY TStamp
                ' DESC picks the same rows for every field insert in a batch and for the batch
                ' delete.
                sb.AppendLine("ALTER TABLE LongAvg ADD PRIMARY KEY (TStamp)")
                sb.AppendLine("GO")
                sb.AppendLine()
                sb.AppendLine()
            End If

            ' Only the numbered tables 1 to 9 are probed. GetScript_LongOrShortAvgs walks the same
            ' 0 to 9 range, with 0 meaning the base table name.
            For longTableCounter = 1 To 9
                tableName = $"LongAvg{longTableCounter}"
                isTable = TableNameInfoLoader.IsTable(datadbConnection, tableName)
                If isTable Then
                    sb.AppendLine($"RAISERROR('Importing {tableName} Table into Temporary SQL Database',0,1) WITH NOWAIT")
                    sb.AppendLine("SELECT *")
                    sb.AppendLine($"Into {tableName}")
                    sb.AppendLine($"FROM [{LinkedServerName}]...{tableName} OPTION (MAXDOP 1);")
                    sb.AppendLine($"ALTER TABLE {tableName} ALTER COLUMN TStamp datetime NOT NULL;")
                    sb.AppendLine("GO")
                    sb.AppendLine()
                    sb.AppendLine()
                    sb.AppendLine("SET NOCOUNT ON")
                    sb.AppendLine($"Update [Cedar5Migrate].[dbo].{tableName}")
                    sb.AppendLine($"SET TStamp = DateAdd(Second, 2, TStamp)")
                    sb.AppendLine("GO")
                    sb.AppendLine()
                    sb.AppendLine($"Update [Cedar5Migrate].[dbo].{tableName}")
                    sb.AppendLine("SET TStamp = DATETIMEFROMPARTS(DatePart(Year, TStamp), DatePart(Month, TStamp), DatePart(Day, TStamp), DatePart(Hour, TStamp), DatePart(Minute, TStamp), 0, 0)")
                    sb.AppendLine("GO")
                    sb.AppendLine("SET NOCOUNT OFF")
                    sb.AppendLine()
                    sb.AppendLine()
                    sb.AppendLine($"ALTER TABLE {tableName} ADD PRIMARY KEY (TStamp)")
                    sb.AppendLine("GO")
                    sb.AppendLine()
                    sb.AppendLine()
                End If

            Next
        End If

        ' The short averages tables go through the same copy, minute-snapping and keying as the
        ' long ones, so the batch logic downstream can treat both families alike.
        If importShortAvgData Then

            'Making the import of any of the ShortAvg tables conditional based on the source Cedar database 
            isTable = TableNameInfoLoader.IsTable(datadbConnection, "ShortAvg")
            If (isTable) Then
                sb.AppendLine("RAISERROR('Importing ShortAvg Table into Temporary SQL Database',0,1) WITH NOWAIT")
                sb.AppendLine("SELECT *")
                sb.AppendLine("Into ShortAvg")
                sb.AppendLine($"FROM [{LinkedServerName}]...ShortAvg OPTION (MAXDOP 1);")
                sb.AppendLine("ALTER TABLE ShortAvg ALTER COLUMN TStamp datetime NOT NULL;")
                sb.AppendLine("GO")
                sb.AppendLine()
                sb.AppendLine()
                sb.AppendLine("SET NOCOUNT ON")
                sb.AppendLine("Update [Cedar5Migrate].[dbo].[ShortAvg]")
                sb.AppendLine($"SET TStamp = DateAdd(Second, 2, TStamp)")
                sb.AppendLine("GO")
                sb.AppendLine()
                sb.AppendLine("Update [Cedar5Migrate].[dbo].[ShortAvg]")
                sb.AppendLine("SET TStamp = DATETIMEFROMPARTS(DatePart(Year, TStamp), DatePart(Month, TStamp), DatePart(Day, TStamp), DatePart(Hour, TStamp), DatePart(Minute, TStamp), 0, 0)")
                sb.AppendLine("GO")
                sb.AppendLine("SET NOCOUNT OFF")
                sb.AppendLine()
                sb.AppendLine()
                sb.AppendLine("ALTER TABLE ShortAvg ADD PRIMARY KEY (TStamp)")
                sb.AppendLine("GO")
                sb.AppendLine()
                sb.AppendLine()
            End If

            For shortTableCounter = 1 To 9
                tableName = $"ShortAvg{shortTableCounter}"
                isTable = TableNameInfoLoader.IsTable(datadbConnection, tableName)
                If isTable Then
                    sb.AppendLine($"RAISERROR('Importing {tableName} Table into Temporary SQL Database',0,1) WITH NOWAIT")
                    sb.AppendLine("SELECT *")
                    sb.AppendLine($"Into {tableName}")
                    sb.AppendLine($"FROM [{LinkedServerName}]...{tableName} OPTION (MAXDOP 1);")
                    sb.AppendLine($"ALTER TABLE {tableName} ALTER COLUMN TStamp datetime NOT NULL;")
                    sb.AppendLine("GO")
                    sb.AppendLine()
                    sb.AppendLine()
                    sb.AppendLine("SET NOCOUNT ON")
                    sb.AppendLine($"Update [Cedar5Migrate].[dbo].{tableName}")
                    sb.AppendLine($"SET TStamp = DateAdd(Second, 2, TStamp)")
                    sb.AppendLine("GO")
                    sb.AppendLine()
                    sb.AppendLine($"Update [Cedar5Migrate].[dbo].{tableName}")
                    sb.AppendLine("SET TStamp = DATETIMEFROMPARTS(DatePart(Year, TStamp), DatePart(Month, TStamp), DatePart(Day, TStamp), DatePart(Hour, TStamp), DatePart(Minute, TStamp), 0, 0)")
                    sb.AppendLine("GO")
                    sb.AppendLine("SET NOCOUNT OFF")
                    sb.AppendLine()
                    sb.AppendLine()
                    sb.AppendLine($"ALTER TABLE {tableName} ADD PRIMARY KEY (TStamp)")
                    sb.AppendLine("GO")
                    sb.AppendLine()
                    sb.AppendLine()
                End If

            Next
        End If


        ' Calibration rows are keyed on CalibrationID instead of TStamp, and their stamps are left
        ' unchanged. GetScript_CalData_FromSQL and the QADaily overlap delete read this table.
        If importCalData Then
            isTable = TableNameInfoLoader.IsTable(datadbConnection, "Calibration")
            If isTable Then
                sb.AppendLine("RAISERROR('Importing Calibration Table into Temporary SQL Database',0,1) WITH NOWAIT")
                sb.AppendLine("SELECT *")
                sb.AppendLine("Into Calibration")
                sb.AppendLine($"FROM [{LinkedServerName}]...Calibration OPTION (MAXDOP 1);")
                sb.AppendLine("ALTER TABLE Calibration ALTER COLUMN CalibrationID int NOT NULL;")
                sb.AppendLine("GO")
                sb.AppendLine()
                sb.AppendLine("ALTER TABLE Calibration ADD PRIMARY KEY (CalibrationID)")
                sb.AppendLine("GO")
                sb.AppendLine()
                sb.AppendLine()
            End If
        End If

        Return sb.ToString()
    End Function

#End Region ' FUNCTIONS RELATED TO TEMP SQL DB

#Region " FUNCTIONS RELATED TO C4 AVERAGES "

    Private Shared Function GetScript_LongOrShortAvgs(ByVal datadbConnection As IDbConnection, ByVal sqlDbName As String, ByVal importLongAvgData As Boolean, ByVal importShortAvgData As Boolean, ByVal fromDate As Date?, ByVal toDate As Date?, ByVal siteID As String, ByVal importSqlToSql As Boolean, ByVal importAllLongShortData As Boolean, ByVal deleteExistingRecords As Boolean) As String
        Dim sb As New System.Text.StringBuilder()
        Dim deleteSb As New System.Text.StringBuilder()
        Dim scriptOnTable As String = Nothing
        Dim tableCounter As Integer
        Dim sqlTableName As String

        Dim hasDeletes As Boolean

        sb.AppendLine($"------------Import Data Into {sqlDbName} SQL Database------------")
        sb.AppendLine($"USE [{sqlDbName}]")
        sb.AppendLine("GO")
        sb.AppendLine()
        ' These variables belong to the batch that starts after the GO above. The table blocks
        ' contain no GO, so every INSERT in this section can still use @user, @now and
        ' @remainingrows. @remainingrows is text because the progress message uses %s.
        sb.AppendLine("DECLARE @user nvarchar(128);")
        sb.AppendLine("DECLARE @now datetime;")
        sb.AppendLine("DECLARE @remainingrows nvarchar(20);")
        sb.AppendLine("SET @user = SUSER_NAME() + N' (bulk load)';")
        sb.AppendLine("SET @now = GETDATE();")
        sb.AppendLine()

        If importLongAvgData Then
            hasDeletes = False
            ' Counter 0 stands for the base table name and 1 to 9 for the numbered tables. A table
            ' whose field info can't be loaded gives Nothing and is skipped.
            For tableCounter = 0 To 9
                sqlTableName = $"LongAvg{tableCounter}"
                If tableCounter = 0 Then sqlTableName = "LongAvg"
                scriptOnTable = GetScript_LongOrShortAvgs_OneTable(datadbConnection, sqlTableName, "DataPoints", fromDate, toDate, siteID, importSqlToSql, importAllLongShortData)
                If Not String.IsNullOrEmpty(scriptOnTable) Then
                    ' The delete range comes only from the first table that produced inserts, and
                    ' the delete runs once per call. It requires importSqlToSql because the range
                    ' is read from the temporary copy in Cedar5Migrate.
                    If (Not hasDeletes And deleteExistingRecords And importSqlToSql) Then
                        deleteSb.AppendLine(GetScript_DeleteRecords(siteID, sqlDbName, "DataPoints", sqlTableName, False, True))
                        deleteSb.AppendLine()
                        deleteSb.AppendLine()
                        ' Inserting at position 0 places the delete ahead of the USE and DECLARE
                        ' header. The delete ends with GO, so its own variables never clash with
                        ' @user and @now, and its fully qualified table name does not depend on
                        ' the current database.
                        sb.Insert(0, deleteSb.ToString())
                        hasDeletes = True
                    End If
                    sb.AppendLine($"---------- {sqlTableName} ----------")
                    sb.AppendLine(scriptOnTable)
                    sb.AppendLine()
                End If

            Next
        End If

        If importShortAvgData Then
            hasDeletes = False
            For tableCounter = 0 To 9
                sqlTableName = $"ShortAvg{tableCounter}"
                If tableCounter = 0 Then sqlTableName = "ShortAvg"
                scriptOnTable = GetScript_LongOrShortAvgs_OneTable(datadbConnection, sqlTableName, "DataPointsST", fromDate, toDate, siteID, importSqlToSql, importAllLongShortData)
                If Not String.IsNullOrEmpty(scriptOnTable) Then
                    If (Not hasDeletes And deleteExistingRecords And importSqlToSql) Then
                        deleteSb.AppendLine(GetScript_DeleteRecords(siteID, sqlDbName, "DataPointsST", sqlTableName, False, False))
                        deleteSb.AppendLine()
                        deleteSb.AppendLine()
                        sb.Insert(0, deleteSb.ToString())
                        hasDeletes = True
                    End If
                    sb.AppendLine($"---------- {sqlTableName} ----------")
                    sb.AppendLine(scriptOnTable)
                    sb.AppendLine()
                End If
            Next
        End If


        Return sb.ToString()
    End Function

    ' Does not check whether tables exist in database.
    ' Returns Nothing if cannot get table info.
    ' Returns empty string if no interesting records.
    Protected Shared Function GetScript_LongOrShortAvgs_OneTable(ByVal datadbConnection As IDbConnection, ByVal msAccessTableName As String, ByVal sqlTableName As String, ByVal fromDate As Date?, ByVal toDate As Date?, ByVal siteID As String, ByVal importSQLtoSQL As Boolean, ByVal importAllLongShortData As Boolean) As String
        ' Produces one INSERT per Access field, and each Access row becomes one target row per
        ' field. In linked-server mode the inserts read the Access table directly. In SQL-to-SQL
        ' mode they sit inside a WHILE loop that moves the newest 4000 rows of the temporary copy
        ' on each pass and then deletes those rows.
        Dim sb As New System.Text.StringBuilder()
        ' This is used only by the Debug.Assert checks below, which expect minute intervals in
        ' LongAvg tables and the 10s interval elsewhere.
        Dim isLongAvgTable As Boolean = msAccessTableName.StartsWith("LongAvg")
        Dim scriptBeginning As String = "SELECT"
        Dim queryLimits As String = ""
        Dim fieldNameInfoDict As IDictionary(Of String, FieldNameInfo) = FieldNameInfoLoader.GetInfo(datadbConnection, msAccessTableName)
        ' Returning Nothing here, rather than an empty string, is how the caller skips this table
        ' entirely.
        If fieldNameInfoDict Is Nothing Then Return Nothing

        ' The same queryLimits text is reused in the loop count, in every INSERT and in the batch
        ' delete. This keeps all three working on the same set of rows.
        If Not importAllLongShortData Then
            If fromDate.HasValue And toDate.HasValue Then
                ' The dates are formatted to the minute, so any seconds in fromDate or toDate are
                ' dropped. A toDate of 23:59:30 becomes '23:59'. BETWEEN includes both ends. In
                ' .NET custom formats, '/' and ':' are escaped, so the literal keeps them whatever
                ' the current culture.
                queryLimits = $"WHERE ([TStamp] BETWEEN '{fromDate.Value:yyyy\/MM\/dd HH\:mm}' AND '{toDate.Value:yyyy\/MM\/dd HH\:mm}')"
            ElseIf fromDate.HasValue Then
                queryLimits = $"WHERE ([TStamp] >= '{fromDate.Value:yyyy\/MM\/dd HH\:mm}')"
            ElseIf toDate.HasValue Then
                queryLimits = $"WHERE ([TStamp] <='{toDate.Value:yyyy\/MM\/dd HH\:mm}')"
            End If
        End If

        ' With 10,000 matching rows, the loop makes three passes of 4000, 4000 and 2000 rows. It
        ' ends when the count of rows inside the limits reaches zero, and rows outside the limits
        ' stay in the temporary table.
        If importSQLtoSQL Then
            scriptBeginning = "SELECT TOP 4000"
            sb.AppendLine("SET NOCOUNT ON")
            ' When queryLimits is empty, this adds only a trailing space, so the count covers the
            ' whole table.
            sb.AppendLine($"WHILE (Select COUNT(TStamp) From [Cedar5Migrate].[dbo].[{msAccessTableName}]{" " & queryLimits})>0")
            sb.AppendLine("BEGIN")
            sb.AppendLine()
            sb.AppendLine($"SET @remainingrows = (Select COUNT(TStamp) From [Cedar5Migrate].[dbo].[{msAccessTableName}]{" " & queryLimits})")
            sb.AppendLine($"RAISERROR('Importing data from Temporary {msAccessTableName} Table into SQL- %s Rows Remaining', 0, 1, @remainingrows) WITH NOWAIT")
            sb.AppendLine()
        End If

        ' Each FieldNameInfo becomes one INSERT, with its PID as TagID and its IntervalType as
        ' IntervalType.
        For Each fieldNameInfo As FieldNameInfo In fieldNameInfoDict.Values
            Dim dbTStamp As String = Nothing
            Dim dbValue As String = Nothing
            Dim dbMC As String = Nothing
            Dim dbXValue As String = Nothing

            'If it is the timestamp
            If Not IsNumeric(fieldNameInfo.Suffix) Then
                dbTStamp = "T.[TStamp]"
            Else
                ' For minute intervals the suffix is an offset in minutes from the row stamp. A
                ' 15m field with suffix 45 gives DATEADD(s,2700,T.[TStamp]), which is 45 minutes
                ' after the row stamp. For 10s the suffix is already in seconds, so suffix 20 adds
                ' 20 seconds.
                Dim suffix As Integer = CInt(fieldNameInfo.Suffix)
                'else it is C4 interval type
                Select Case fieldNameInfo.IntervalType

                    Case "3m"
                        Debug.Assert(isLongAvgTable)
                        dbTStamp = $"DATEADD(s,{suffix * 60},T.[TStamp])"

                    Case "6m"
                        Debug.Assert(isLongAvgTable)
                        dbTStamp = $"DATEADD(s,{suffix * 60},T.[TStamp])"

                    Case "5m"
                        Debug.Assert(isLongAvgTable)
                        dbTStamp = $"DATEADD(s,{suffix * 60},T.[TStamp])"

                    Case "15m"
                        Debug.Assert(isLongAvgTable)
                        dbTStamp = $"DATEADD(s,{suffix * 60},T.[TStamp])"

                    Case "10s"
                        Debug.Assert(Not isLongAvgTable)
                        dbTStamp = $"DATEADD(s,{suffix},T.[TStamp])"

                    Case Else
                        Debug.Assert(False)

                End Select
                ' A zero suffix skips the DATEADD and uses the plain column.
                If suffix = 0 Then dbTStamp = "T.[TStamp]"
            End If

            ' The value and MC columns are copied as they are. A field with no paired MC field
            ' inserts NULL for MC, and its XML omits the MC element.
            dbValue = $"[{fieldNameInfo.Name}]"
            If String.IsNullOrEmpty(fieldNameInfo.NameOfPairedMCField) Then
                dbMC = "NULL"
            Else
                dbMC = $"[{fieldNameInfo.NameOfPairedMCField}]"
            End If
            ' The quote marks inside dbXValue close and reopen the N'...' literal in the generated
            ' SQL, so each row's values are joined into the XML. For example, value 12.5 with MC 3
            ' becomes a History element holding NValue 12.5 and MC 3.
            If dbMC = "NULL" Then
                dbXValue = "<History Desc=""FromCedar4""><NValue>' + CONVERT(varchar(15),T." & dbValue & ") + '</NValue></History>"
            Else
                dbXValue = "<History Desc=""FromCedar4""><NValue>' + CONVERT(varchar(15),T." & dbValue & ") + '</NValue><MC>' + CONVERT(varchar(4),T." & dbMC & ") + '</MC></History>"
            End If

            ' Per-PID progress messages appear only in linked-server mode. SQL-to-SQL mode reports
            ' the remaining row count once per pass instead.
            If Not importSQLtoSQL Then sb.AppendLine($"RAISERROR('Importing PID {fieldNameInfo.PID}', 0, 1) WITH NOWAIT")
            sb.AppendLine($"INSERT INTO [{sqlTableName}] ([SiteID], [TagID], [IntervalType], [StartDate], [NValue], [MC], [XValue], [ModifiedBy], [ModDate]) ")
            sb.AppendLine($"{scriptBeginning} '{siteID}',{fieldNameInfo.PID},'{fieldNameInfo.IntervalType}',{dbTStamp},{dbValue},{dbMC}, N'{dbXValue}',@user,@now ")
            ' SQL-to-SQL mode reads the minute-snapped copy in Cedar5Migrate. Linked-server mode
            ' reads the raw Access table through the four-part name.
            If importSQLtoSQL Then
                sb.AppendLine($"FROM [Cedar5Migrate].[dbo].[{msAccessTableName}] T")

            Else
                sb.AppendLine($"FROM [{LinkedServerName}]...[{msAccessTableName}] T")
            End If
            If Not Len(queryLimits) = 0 Then sb.AppendLine(queryLimits)
            ' TOP 4000 together with ORDER BY TStamp DESC on the unique key selects the same
            ' newest rows for every field insert and for the delete that ends the pass.
            If importSQLtoSQL Then
                sb.AppendLine("ORDER BY T.[TStamp] DESC")
            End If
            sb.AppendLine("OPTION (MAXDOP 1);")
            sb.AppendLine()
        Next

        ' Rows are deleted only after all field inserts have read them. Removing them is what
        ' moves the next 4000 rows into view and lets the WHILE condition eventually become false.
        If importSQLtoSQL Then
            sb.AppendLine("DELETE")
            sb.AppendLine($"FROM [Cedar5Migrate].[dbo].[{msAccessTableName}]")
            sb.AppendLine("Where TStamp IN")
            sb.AppendLine("(SELECT TOP 4000 TStamp")
            sb.AppendLine($"FROM [Cedar5Migrate].[dbo].[{msAccessTableName}]")
            If Not Len(queryLimits) = 0 Then sb.AppendLine(queryLimits)
            sb.AppendLine("ORDER BY TStamp DESC);")
            sb.AppendLine()
            sb.AppendLine("END;")
            sb.AppendLine("SET NOCOUNT OFF")
        End If

        Return sb.ToString()
    End Function

#End Region ' FUNCTIONS RELATED TO C4 AVERAGES

#Region " FUNCTIONS RELATED TO MISC DATA "

    ''' <summary>
    ''' Fills missing dates with fixed wide bounds, because GetSQLScriptToImportDailyQAData is given
    ''' concrete dates. It then wraps that script with a USE of the calibration database and a
    ''' progress message.
    ''' </summary>
    Protected Shared Function GetScript_CalData(ByVal datadbFilename As String, ByVal sqlDbName As String, ByVal fromDate As Date?, ByVal toDate As Date?, ByVal siteID As String) As String
        Dim sb As New System.Text.StringBuilder()

        If Not fromDate.HasValue Then fromDate = #1/1/1990#
        If Not toDate.HasValue Then toDate = #12/31/2099 11:59:59 PM#

        sb.AppendLine("---------- Calibration Checks ----------")
        sb.AppendLine($"USE [{sqlDbName}]")
        sb.AppendLine("GO")
        sb.AppendLine()
        sb.AppendLine("RAISERROR('Importing Calibration Data',0,1) WITH NOWAIT")
        sb.AppendLine(CedarLegacyDataImporter.GetSQLScriptToImportDailyQAData(datadbFilename, fromDate, toDate, siteID, Nothing))
        sb.AppendLine()

        Return sb.ToString()
    End Function

    'Added code to import Calibration data from Temp SQL DB 
    Private Shared Function GetScript_CalData_FromSQL(ByVal sqlDbName As String, ByVal fromDate As Date?, ByVal toDate As Date?, ByVal siteID As String, ByVal ImportAllData As Boolean) As String
        ' Builds one INSERT...SELECT that maps every row of the temporary Calibration table to a
        ' QADaily row. Parameter, scale, test type, result and an XML detail string are all
        ' derived in SQL. Unlike GetScript_CalData, missing dates leave that side of the range
        ' open, and importAllData removes the date filter entirely.
        Dim sb As New System.Text.StringBuilder()

        sb.AppendLine("---------- Calibration Checks ----------")
        sb.AppendLine()
        sb.AppendLine("RAISERROR('Importing Calibration Data from Temporary Calibration Table Into SQL',0,1) WITH NOWAIT")
        sb.AppendLine()

        sb.AppendLine($"USE [{sqlDbName}]")
        sb.AppendLine()

        ' QAEndDate is always NULL, and QAStartDate is the calibration's TStamp.
        sb.AppendLine($"Insert Into [{sqlDbName}].[dbo].[QADaily] ([SiteID],[TagID],[SourceTagID],[Parameter],[SpanScale],[TestType],[QAStartDate],[QAEndDate],[Result],[XValue])")
        sb.AppendLine("Select")
        sb.AppendLine("--------[SiteID]---------")
        sb.AppendLine($"'{siteID}',")
        sb.AppendLine("--------[TagID]---------")
        sb.AppendLine("C.PID,")
        sb.AppendLine("--------[SourceTagID]---------")
        sb.AppendLine("C.CalPID,")
        sb.AppendLine("--------[Parameter]---------")
        ' The parameter comes from a group of PID digits: PID % 100000000 drops the digits above
        ' the eighth, and integer division by 100000 drops the lowest five. For example, PID
        ' 112345678 gives 12345678, then 123, which falls in 120 to 139 and maps to 'SO2'. Values
        ' not listed map to '????'.
        sb.AppendLine("CASE")
        'NOX
        sb.AppendLine("  When (C.PID % 100000000)/100000 Between 100 and 119 Then 'NOX'")
        'SO2
        sb.AppendLine("  When (C.PID % 100000000)/100000 Between 120 and 139 Then 'SO2'")
        'CO
        sb.AppendLine("  When (C.PID % 100000000)/100000 Between 140 and 149 Then 'CO'")
        'PM
        sb.AppendLine("  When (C.PID % 100000000)/100000 Between 150 and 159 Then 'PM'")
        'NH3
        sb.AppendLine("  When (C.PID % 100000000)/100000 Between 160 and 169 Then 'NH3'")
        'VOC
        sb.AppendLine("  When (C.PID % 100000000)/100000 Between 170 and 179 Then 'VOC'")
        'TRS
        sb.AppendLine("  When (C.PID % 100000000)/100000 Between 180 and 189 Then 'TRS'")
        'THC
        sb.AppendLine("  When (C.PID % 100000000)/100000 Between 200 and 209 Then 'THC'")
        'CO2
        sb.AppendLine("  When (C.PID % 100000000)/100000 Between 220 and 239 Then 'CO2'")
        'O2DRY
        sb.AppendLine("  When (C.PID % 100000000)/100000 = 240 Then 'O2DRY'")
        'O2WET
        sb.AppendLine("  When (C.PID % 100000000)/100000 = 241 Then 'O2WET'")
        'Moisture
        sb.AppendLine("  When (C.PID % 100000000)/100000 = 242 Then 'MOISTURE'")
        'O2DRY
        sb.AppendLine("  When (C.PID % 100000000)/100000 = 243 Then 'O2DRY'")
        'Opacity
        sb.AppendLine("  When (C.PID % 100000000)/100000 = 250 Then 'OPACITY'")
        'TSP
        sb.AppendLine("  When (C.PID % 100000000)/100000 = 251 Then 'TSP'")
        'FLOW
        sb.AppendLine("  When (C.PID % 100000000)/100000 Between 260 and 269 Then 'FLOW'")
        sb.AppendLine("  When (C.PID % 100000000)/100000 =681 Then 'FLOW'")
        sb.AppendLine("  When (C.PID % 100000000)/100000 =698 Then 'FLOW'")
        sb.AppendLine("  Else '????'")
        sb.AppendLine("End,")
        sb.AppendLine("--------[SpanScale]---------")
        ' AnalyzerScale values 0 to 3 set both the span scale and the 'C5CAL' test type. Values 4,
        ' 5, 6 and 14 give an empty scale with their own test type, and any other value gives an
        ' empty scale with 'C5CAL'.
        sb.AppendLine("CASE C.AnalyzerScale")
        sb.AppendLine("  When 0 THEN 'SINGLE'")
        sb.AppendLine("  When 1 THEN 'LOW'")
        sb.AppendLine("  When 2 THEN 'MID'")
        sb.AppendLine("  When 3 THEN 'HIGH'")
        sb.AppendLine("  Else ''")
        sb.AppendLine("End,")
        sb.AppendLine("--------[TestType]---------")
        sb.AppendLine("CASE C.AnalyzerScale")
        sb.AppendLine("  When 0 THEN 'C5CAL'")
        sb.AppendLine("  When 1 THEN 'C5CAL'")
        sb.AppendLine("  When 2 THEN 'C5CAL'")
        sb.AppendLine("  When 3 THEN 'C5CAL'")
        sb.AppendLine("  When 4 THEN 'C5SIMPLECHK'")
        sb.AppendLine("  When 5 THEN 'C5RECORDVALUE'")
        sb.AppendLine("  When 6 THEN 'C5INTFCHK'")
        sb.AppendLine("  When 14 THEN 'C5PMCAL'")
        sb.AppendLine("  ELSE 'C5CAL'")
        sb.AppendLine("END,")
        sb.AppendLine("--------[QAStartDate]---------")
        sb.AppendLine("C.TStamp,")
        sb.AppendLine("--------[QAEndDate]---------")
        sb.AppendLine("NULL,")
        sb.AppendLine("--------[Result]---------")
        ' Any non-zero failure flag gives 'FAIL', so the order of these WHEN branches does not
        ' change the result.
        sb.AppendLine("CASE")
        sb.AppendLine("  When C.FailAbove <> 0 THEN 'FAIL'")
        sb.AppendLine("  When C.FailBelow <> 0 THEN 'FAIL'")
        sb.AppendLine("  When C.FailOOC <> 0 THEN 'FAIL'")
        sb.AppendLine("  When C.FailOOC5Day <> 0 THEN 'FAIL'")
        sb.AppendLine("  ELSE 'OK'")
        sb.AppendLine("End,")
        sb.AppendLine("--------[XValue]---------")
        ' Style 120 writes stamps as yyyy-mm-dd hh:mi:ss. ISNULL turns missing optional values
        ' into empty elements rather than dropping the whole string.
        sb.AppendLine("'<BasisTStamp>'+Convert(varchar(50),C.TStamp,120)+'</BasisTStamp>'")
        sb.AppendLine("+'<DASWriteTStamp>'+Convert(varchar(50),C.DahsTStamp,120)+'</DASWriteTStamp>'")
        sb.AppendLine("+'<Regs>'+CASE C.Regs")
        sb.AppendLine("  When '60' Then N'40CFR60'")
        sb.AppendLine("  When '75' Then N'40CFR75'")
        sb.AppendLine("  When '61' Then N'PADEP'")
        sb.AppendLine("  When '20' Then N'SCAQMD218'")
        sb.AppendLine("END+'</Regs>'")
        sb.AppendLine("+'<InjEndTime>'+ISNULL(Convert(varchar(50),C.InjectionEndTStamp,120),'')+'</InjEndTime>'")
        sb.AppendLine("+'<GasLevel>'+ Case C.GasLevel")
        sb.AppendLine("  When  0 Then 'ZERO'")
        sb.AppendLine("  When  1 Then 'MID'")
        sb.AppendLine("  When  2 Then 'HIGH'")
        sb.AppendLine("End+'</GasLevel>'")
        sb.AppendLine("+ '<RefValue>'+ISNULL(Convert(nvarchar(50),C.RefValue),'')+'</RefValue>'")
        sb.AppendLine("+ '<MeasValue>'+ISNULL(Convert(nvarchar(50),C.MeasValue),'')+'</MeasValue>'")
        sb.AppendLine("+ '<AllowableDrift>'+ISNULL(Convert(nvarchar(50),C.AllowableDrift),'')+'</AllowableDrift>'")
        sb.AppendLine("+ '<InstSpan>'+ISNULL(Convert(nvarchar(50),C.InstrumentSpan),'')+'</InstSpan>'")
        ' ABS turns a true flag stored as -1 into 1, so the value fits in nvarchar(1); a converted
        ' -1 would need two characters.
        sb.AppendLine("+ '<FailAbove>'+ISNULL(Convert(nvarchar(1),ABS(C.FailAbove)),'')+'</FailAbove>'")
        sb.AppendLine("+ '<FailBelow>'+ISNULL(Convert(nvarchar(1),ABS(C.FailBelow)),'')+'</FailBelow>'")
        sb.AppendLine("+ '<FailOOC>'+ISNULL(Convert(nvarchar(1),ABS(C.FailOOC)),'')+'</FailOOC>'")
        sb.AppendLine("+ '<FailOOC5Day>'+ISNULL(Convert(nvarchar(1),ABS(C.FailOOC5Day)),'')+'</FailOOC5Day>'")
        sb.AppendLine("+ '<Manual>'+ISNULL(Convert(nvarchar(1),ABS(C.Manual)),'')+'</Manual>'")
        sb.AppendLine("+ '<Online>'+ISNULL(Convert(nvarchar(2),C.Online),'')+'</Online>'")
        sb.AppendLine("+ '<CID>'+ dbo.EscapeIllegalXmlChars(ISNULL(Convert(nvarchar(3),C.CID),'')) +'</CID>'")
        sb.AppendLine("+ '<MID>'+ dbo.EscapeIllegalXmlChars(ISNULL(Convert(nvarchar(3),C.MID),'')) +'</MID>'")
        sb.AppendLine("+ CASE")
        ' For Regs 75 the cylinder elements are always written, empty when null. For other Regs
        ' they appear only when the source column has text.
        sb.AppendLine("  When C.Regs = 75 Then '<CylinderGasTypeCode>'+ dbo.EscapeIllegalXmlChars(ISNULL(Convert(nvarchar(25),C.GasTypeCode),'')) +'</CylinderGasTypeCode>'")
        sb.AppendLine("  When LEN(C.GasTypeCode) <> 0 Then '<CylinderGasTypeCode>'+ dbo.EscapeIllegalXmlChars(ISNULL(Convert(nvarchar(25),C.GasTypeCode),'')) +'</CylinderGasTypeCode>'")
        sb.AppendLine("  Else ''")
        sb.AppendLine("End")
        sb.AppendLine("+ CASE")
        sb.AppendLine("  When C.Regs = 75 Then '<CylinderVendorID>'+ dbo.EscapeIllegalXmlChars(ISNULL(Convert(nvarchar(25),C.CylinderVendorID),'')) +'</CylinderVendorID>'")
        sb.AppendLine("  When LEN(C.CylinderVendorID) <> 0 Then '<CylinderVendorID>'+ dbo.EscapeIllegalXmlChars(ISNULL(Convert(nvarchar(25),C.CylinderVendorID),'')) +'</CylinderVendorID>'")
        sb.AppendLine("  Else ''")
        sb.AppendLine("End")
        sb.AppendLine("+ CASE")
        sb.AppendLine("  When C.Regs = 75 Then '<CylinderID>'+ dbo.EscapeIllegalXmlChars(ISNULL(Convert(nvarchar(25),C.CylinderID),'')) +'</CylinderID>'")
        sb.AppendLine("  When LEN(C.CylinderID) <> 0 Then '<CylinderID>'+ dbo.EscapeIllegalXmlChars(ISNULL(Convert(nvarchar(25),C.CylinderID),'')) +'</CylinderID>'")
        sb.AppendLine("  Else ''")
        sb.AppendLine("End")
        sb.AppendLine("+ CASE")
        sb.AppendLine("  When C.Regs = 75 Then '<CylinderExpDate>'+ ISNULL(Convert(varchar(50),C.CylinderExpDate,120),'')+'</CylinderExpDate>'")
        sb.AppendLine("  When LEN(C.CylinderExpDate) <> 0 Then '<CylinderExpDate>'+ ISNULL(Convert(varchar(50),C.CylinderExpDate,120),'')+'</CylinderExpDate>'")
        sb.AppendLine("  Else ''")
        sb.AppendLine("End")
        sb.AppendLine("+CASE")
        ' For Regs 75 a null flag is written as 0. Otherwise the element appears only when the
        ' flag is non-zero.
        sb.AppendLine("  When C.Regs = 75 Then '<FailExpiredCylinder>'+ ISNULL(Convert(varchar(1),ABS(C.FailExpiredCylinder)),'0')+'</FailExpiredCylinder>'")
        sb.AppendLine("  When C.FailExpiredCylinder <> 0 Then '<FailExpiredCylinder>'+ ISNULL(Convert(varchar(1),ABS(C.FailExpiredCylinder)),'')+'</FailExpiredCylinder>'")
        sb.AppendLine("  Else ''")
        sb.AppendLine("End")
        sb.AppendLine("+ '<WriteTriggeredBy>ImportFromC4</WriteTriggeredBy>'")

        sb.AppendLine()
        sb.AppendLine("From [Cedar5Migrate].[dbo].[Calibration] as C")
        sb.AppendLine()
        ' The WHERE clause is added with Append, not AppendLine, so OPTION (MAXDOP 1) follows on
        ' the same line and still ends the statement correctly.
        If Not ImportAllData Then
            If fromDate.HasValue And toDate.HasValue Then
                sb.Append($"WHERE ([TStamp] BETWEEN '{fromDate.Value:yyyy\/MM\/dd HH\:mm}' AND '{toDate.Value:yyyy\/MM\/dd HH\:mm}')")
            ElseIf fromDate.HasValue Then
                sb.Append($"WHERE ([TStamp] >= '{fromDate.Value:yyyy\/MM\/dd HH\:mm}')")
            ElseIf toDate.HasValue Then
                sb.Append($"WHERE ([TStamp] <='{toDate.Value:yyyy\/MM\/dd HH\:mm}')")
            End If
        End If
        sb.AppendLine("OPTION (MAXDOP 1);")
        sb.AppendLine()

        Return sb.ToString()
    End Function


    ''' <summary>
    ''' Fills missing dates with the same fixed bounds as GetScript_CalData and delegates to
    ''' CedarLegacyDataImporter. The result is written into the database passed in, which GetScript
    ''' sets to the long-term database.
    ''' </summary>
    Protected Shared Function GetScript_CgaLinearityData(ByVal datadbFilename As String, ByVal sqlDbName As String, ByVal fromDate As Date?, ByVal toDate As Date?, ByVal siteID As String) As String
        Dim sb As New System.Text.StringBuilder()

        If Not fromDate.HasValue Then fromDate = #1/1/1990#
        If Not toDate.HasValue Then toDate = #12/31/2099 11:59:59 PM#

        sb.AppendLine("---------- CGA/Linearity Data ----------")
        sb.AppendLine($"USE [{sqlDbName}]")
        sb.AppendLine("GO")
        sb.AppendLine()
        sb.AppendLine("RAISERROR('Importing CGA/Linearity Data',0,1) WITH NOWAIT")
        sb.AppendLine(CedarLegacyDataImporter.GetSQLScriptToImportCGALinearityData(datadbFilename, fromDate, toDate, siteID, Nothing))
        sb.AppendLine()

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Wraps the occurrence import script for one type with a USE of the target database and start
    ''' and done messages. Missing dates are filled with the same fixed bounds as the other
    ''' delegating sections.
    ''' </summary>
    Protected Shared Function GetScript_OccurrenceData(ByVal occType As CedarLegacyDataImporter.OccurrenceTypeToImport, ByVal di As DIWrapper, ByVal datadbFilename As String, ByVal sqlDbName As String, ByVal fromDate As Date?, ByVal toDate As Date?, ByVal siteID As String) As String
        Dim sb As New System.Text.StringBuilder()
        ' A type other than Excursion or CemsDowntime keeps "?" as its label in the headers and
        ' messages.
        Dim typeToImportAsString As String = "?"

        If Not fromDate.HasValue Then fromDate = #1/1/1990#
        If Not toDate.HasValue Then toDate = #12/31/2099 11:59:59 PM#

        If occType = CedarLegacyDataImporter.OccurrenceTypeToImport.Excursion Then
            typeToImportAsString = "Exceedence Data"
        ElseIf occType = CedarLegacyDataImporter.OccurrenceTypeToImport.CemsDowntime Then
            typeToImportAsString = "CEMS Downtime Data"
        End If

        sb.AppendLine($"---------- {typeToImportAsString} ----------")
        sb.AppendLine($"USE [{sqlDbName}]")
        sb.AppendLine("GO")
        sb.AppendLine()
        sb.AppendLine($"RAISERROR('Importing {typeToImportAsString}',0,1) WITH NOWAIT")
        sb.AppendLine(CedarLegacyDataImporter.GetSQLScriptToImportOccurrenceData(occType, di, datadbFilename, fromDate, toDate, siteID, Nothing))
        sb.AppendLine()
        sb.AppendLine($"RAISERROR('Done Importing {typeToImportAsString}',0,1) WITH NOWAIT")
        sb.AppendLine()

        Return sb.ToString()
    End Function

#End Region ' FUNCTIONS RELATED TO MISC DATA

#Region " FUNCTIONS RELATED TO BACKING UP "

    ''' <summary>
    ''' Writes a full backup of one database as &lt;name&gt;.BAK in the given folder. WITH STATS
    ''' prints progress percentages while it runs.
    ''' </summary>
    Private Shared Function GetScript_BackupDB(ByVal sqlDbName As String, ByVal path As String) As String
        Dim sb As New System.Text.StringBuilder()

        sb.AppendLine($"---------- Backup {sqlDbName} Database ----------")
        sb.AppendLine($"RAISERROR('Backing up {sqlDbName} database',0,1) WITH NOWAIT")
        sb.AppendLine()
        sb.AppendLine($"BACKUP DATABASE [{sqlDbName}]")
        ' The folder is the same temp-folder string that the header asks the operator to search
        ' and replace, so backups move along with the temporary database files.
        sb.AppendLine($"TO DISK = '{path}\{sqlDbName}.BAK'")
        sb.AppendLine("WITH STATS")
        sb.AppendLine("GO")
        sb.AppendLine()
        sb.AppendLine($"RAISERROR('Done Backing up {sqlDbName} database',0,1) WITH NOWAIT")
        sb.AppendLine()

        Return sb.ToString()

    End Function

    'Added code to delete the records in SQL DB, that overlap with what is being imported from Access DB 
    Private Shared Function GetScript_DeleteRecords(ByVal siteID As String, ByVal sqlDbName As String, ByVal sqlTableName As String, ByVal sqlTempTableName As String, ByVal isCalibration As Boolean, ByVal isLongAvg As Boolean) As String
        ' Deletes target rows for this site whose timestamp falls between the oldest and newest
        ' TStamp in a Cedar5Migrate table. The delete runs in chunks of 4000 until a chunk removes
        ' nothing, which keeps each statement small.
        Dim sb As New System.Text.StringBuilder()
        Dim TimeStampString As String = "StartDate"
        Dim WhereClause As String

        ' Calibration rows in QADaily are matched on QAStartDate, while averages rows are matched
        ' on StartDate.
        If isCalibration Then
            TimeStampString = "QAStartDate"
        End If

        WhereClause = $"WHERE SiteID = '{siteID}' AND {TimeStampString} Between @oldestTStamp AND @newestTStamp;"

        sb.AppendLine($"---------- Delete Overlapping Timestamps From {sqlTableName} Database ----------")
        sb.AppendLine()
        sb.AppendLine("DECLARE @oldestTStamp datetime;")
        sb.AppendLine("DECLARE @newestTStamp datetime;")
        sb.AppendLine("DECLARE @count int = 1;")
        ' If the temporary table is empty, both bounds are NULL. BETWEEN then matches nothing, so
        ' the first chunk deletes zero rows and the loop ends.
        sb.AppendLine($"SET @oldestTStamp = (SELECT TOP 1 [TStamp] FROM [Cedar5Migrate].[dbo].[{sqlTempTableName}] Order By [TStamp] asc);")

        ' Long-average rows produce values up to 59 minutes after their row stamp through the
        ' minute-suffix offsets. The upper bound is therefore extended, so a newest stamp of 10:00
        ' deletes up to 10:59.
        If isLongAvg Then
            sb.AppendLine($"SET @newestTStamp = DateAdd(N,59,(SELECT TOP 1 [TStamp] FROM [Cedar5Migrate].[dbo].[{sqlTempTableName}] Order By [TStamp] desc));")
        Else
            sb.AppendLine($"SET @newestTStamp = (SELECT TOP 1 [TStamp] FROM [Cedar5Migrate].[dbo].[{sqlTempTableName}] Order By [TStamp] desc);")
        End If

        sb.AppendLine()

        sb.AppendLine($"RAISERROR('Deleting overlapping timestamps from {sqlTableName} table',0,1) WITH NOWAIT")
        sb.AppendLine()
        ' @count starts at 1 so the loop runs at least once, and @@ROWCOUNT from each chunk
        ' decides whether another pass is needed.
        sb.AppendLine("WHILE @count <> 0")
        sb.AppendLine("BEGIN")
        sb.AppendLine("DELETE TOP (4000)")
        ' The target table is named with its database, so the delete works whatever database is
        ' current when this block runs.
        sb.AppendLine($"FROM [{sqlDbName}].[dbo].[{sqlTableName}] WITH (PAGLOCK)")
        sb.AppendLine(WhereClause)
        sb.AppendLine("SET @count = @@ROWCOUNT;")
        sb.AppendLine("END;")
        sb.AppendLine("GO")
        sb.AppendLine()
        sb.AppendLine($"RAISERROR('Done deleting overlapping timestamps from {sqlTableName} table',0,1) WITH NOWAIT")
        sb.AppendLine()

        Return sb.ToString()

    End Function

#End Region ' FUNCTIONS RELATED TO BACKING UP

End Class
