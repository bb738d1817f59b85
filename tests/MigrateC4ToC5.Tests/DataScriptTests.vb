Imports System.Globalization
Imports System.Threading
Imports Mono.Data.Sqlite
Imports MigrateC4ToC5

''' <summary>
''' The data import script, built through ImportCedarDataSqlScriptCreator. The legacy average
''' tables stand in an SQLite database, since the Jet provider is not here.
''' </summary>
Public Class DataScriptTests
    Inherits ImportCedarDataSqlScriptCreator

    ''' <summary>
    ''' The script's lines are joined with Environment.NewLine, so the expected texts use it too.
    ''' </summary>
    Private Shared ReadOnly NL As String = Environment.NewLine

    Private Shared Function OpenLegacyDB(ByVal createTable As String) As IDbConnection
        ' Each ":memory:" connection has its own empty database that lasts as long as the
        ' connection; the caller disposes it.
        Dim cn As New SqliteConnection("Data Source=:memory:")
        cn.Open()
        Using cmd As IDbCommand = cn.CreateCommand()
            cmd.CommandText = createTable
            cmd.ExecuteNonQuery()
        End Using
        Return cn
    End Function

    Private Shared Function Count(ByVal text As String, ByVal part As String) As Integer
        ' Counts non-overlapping occurrences from the length removed: "ab ab" with part "ab" loses
        ' 4 characters, and 4 \ 2 = 2; part must not be empty.
        Return (text.Length - text.Replace(part, "").Length) \ part.Length
    End Function

    <Fact>
    Public Sub LongAvgTableGivesOneInsertPerValueColumnWithinTheDates()
        Dim saved As CultureInfo = Thread.CurrentThread.CurrentCulture
        ' Invariant here; the date format under another culture has its own test.
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        Try
            Using cn As IDbConnection = OpenLegacyDB(
                "CREATE TABLE LongAvg (TStamp DATETIME, [1412337505_00] REAL, [1412337505_15] REAL, [1412337505_15MC] INTEGER, " &
                "[1412337505_30] REAL, [1412337505_45] REAL, [1412437505] REAL, [1412437505MC] INTEGER, Notes TEXT)")
                ' With the last two flags False, rows come from the linked [JetServer1] file
                ' within the dates; with both True they come from the [Cedar5Migrate] copy in TOP
                ' 4000 batches with no date filter.
                Dim script As String = GetScript_LongOrShortAvgs_OneTable(cn, "LongAvg", "DataPoints",
                    New Date(2020, 1, 1), New Date(2020, 1, 31, 23, 59, 30), "SITE1", False, False)

                ' Four 15-minute columns and one hourly column; TStamp, the MC columns and Notes are no values.
                Assert.Equal(5, Count(script, "INSERT INTO [DataPoints]"))
                ' The _00 column has no _00MC column, so NULL takes the MC place.
                Assert.Contains("SELECT 'SITE1',1412337505,'15m',T.[TStamp],[1412337505_00],NULL,", script)
                ' The _15 column has a _15MC column, so the value and its MC both go in, along
                ' with a History note built from them.
                Assert.Contains("SELECT 'SITE1',1412337505,'15m',DATEADD(s,900,T.[TStamp]),[1412337505_15],[1412337505_15MC], N'<History Desc=""FromCedar4""><NValue>' + CONVERT(varchar(15),T.[1412337505_15]) + '</NValue><MC>' + CONVERT(varchar(4),T.[1412337505_15MC]) + '</MC></History>',@user,@now", script)
                ' In LongAvg the suffix counts minutes: _45 is 45 × 60 = 2700 seconds after
                ' TStamp.
                Assert.Contains("DATEADD(s,2700,T.[TStamp]),[1412337505_45]", script)
                ' A column with no suffix is an hourly value at TStamp itself.
                Assert.Contains("SELECT 'SITE1',1412437505,'1h',T.[TStamp],[1412437505],[1412437505MC],", script)
                ' The end 23:59:30 is written to the minute, so the upper limit reads 23:59; each
                ' of the five inserts repeats the filter.
                Assert.Equal(5, Count(script, "FROM [JetServer1]...[LongAvg] T" & NL & "WHERE ([TStamp] BETWEEN '2020/01/01 00:00' AND '2020/01/31 23:59')"))
                Assert.DoesNotContain("Cedar5Migrate", script)

                ' A numbered overflow table that the file lacks gives no script.
                Assert.Null(GetScript_LongOrShortAvgs_OneTable(cn, "LongAvg1", "DataPoints", Nothing, Nothing, "SITE1", False, False))
            End Using
        Finally
            Thread.CurrentThread.CurrentCulture = saved
        End Try
    End Sub

    <Fact>
    Public Sub ShortAvgFromTemporaryDatabaseIsImportedInBatchesOfSeconds()
        Using cn As IDbConnection = OpenLegacyDB(
            "CREATE TABLE ShortAvg (TStamp DATETIME, [1412327505_00] REAL, [1412327505_10] REAL, [1412327505_20] REAL, " &
            "[1412327505_30] REAL, [1412327505_40] REAL, [1412327505_50] REAL)")
            Dim script As String = GetScript_LongOrShortAvgs_OneTable(cn, "ShortAvg", "DataPointsST", Nothing, Nothing, "SITE1", True, True)

            Assert.Equal(6, Count(script, "SELECT TOP 4000 'SITE1',1412327505,'10s',"))
            ' In ShortAvg the suffix counts seconds: _30 is 30 seconds, against 1800 for a LongAvg
            ' _30.
            Assert.Contains("DATEADD(s,30,T.[TStamp]),[1412327505_30]", script)
            Assert.Equal(6, Count(script, "FROM [Cedar5Migrate].[dbo].[ShortAvg] T" & NL & "ORDER BY T.[TStamp] DESC"))
            ' All data is imported: no date limits, and the loop runs until the temporary table is empty.
            Assert.DoesNotContain("WHERE", script)
            ' The batches are repeated while the temporary table still holds rows.
            Assert.StartsWith("SET NOCOUNT ON" & NL & "WHILE (Select COUNT(TStamp) From [Cedar5Migrate].[dbo].[ShortAvg] )>0", script)
            Assert.EndsWith("ORDER BY TStamp DESC);" & NL & NL & "END;" & NL & "SET NOCOUNT OFF" & NL, script)
        End Using
    End Sub

    <Fact>
    Public Sub AverageDateLimitsKeepSlashesAndColonsUnderAnotherCulture()
        Dim saved As CultureInfo = Thread.CurrentThread.CurrentCulture
        ' Finnish writes dates as 1.1.2020 and times as 0.00.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("fi-FI")
        Try
            Using cn As IDbConnection = OpenLegacyDB("CREATE TABLE LongAvg (TStamp DATETIME, [1412437505] REAL)")
                Dim script As String = GetScript_LongOrShortAvgs_OneTable(cn, "LongAvg", "DataPoints",
                    New Date(2020, 1, 1), New Date(2020, 1, 31, 23, 59, 0), "SITE1", False, False)
                ' fi-FI would put dots in both date and time; the limits must keep slashes and
                ' colons.
                Assert.Contains("WHERE ([TStamp] BETWEEN '2020/01/01 00:00' AND '2020/01/31 23:59')", script)
            End Using
        Finally
            Thread.CurrentThread.CurrentCulture = saved
        End Try
    End Sub

    <Fact>
    Public Sub GetScriptWithoutSiteIDGivesOnlyANote()
        ' Checked before the data file is opened (under Mono the Jet connection cannot be made).
        Dim script As String = GetScript("none.ced", "C5Data", True, False, False, False, False, Nothing, Nothing, "C5DataST", False,
                                         Nothing, Nothing, Nothing, False, False, False, "C:\Temp", Nothing, False, "C5Data", False, False)
        ' The result is only the note, with no script and no line break after it.
        Assert.Equal("-- NOTE! ""SITE ID"" IS NOT SPECIFIED", script)
    End Sub

End Class
