Imports System.IO

''' <summary>
''' ZZDahsIniMain reading Cedar5.INI through the kernel32 INI call (stubs/Kernel32Ini here). One
''' collection with the window tests: the INI is found through the environment variable
''' CEDAR5_SYSTEM_FOLDER.
''' </summary>
<Collection("Host folder")>
Public Class DahsIniTests
    Implements IDisposable

    ''' <summary>
    ''' A fresh folder per test instance keeps each test's Cedar5.INI apart.
    ''' </summary>
    Private ReadOnly mRoot As String = Path.Combine(Path.GetTempPath(), "dahsini-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(mRoot)
        ' ZZDahsIniMain finds Cedar5.INI through this variable; the shared collection stops the
        ' window tests from changing it at the same time.
        Environment.SetEnvironmentVariable("CEDAR5_SYSTEM_FOLDER", mRoot)
    End Sub

    ''' <summary>
    ''' Only the file is written here; the reading itself happens in ReadCedarINI2.
    ''' </summary>
    Private Function Load(ByVal ParamArray lines As String()) As ZZDahsIniMain
        File.WriteAllLines(Path.Combine(mRoot, "Cedar5.INI"), lines)
        Return New ZZDahsIniMain()
    End Function

    Private Function Sql(ByVal name As String) As String()
        ' Gives all five SQL keys the same connection string.
        Return {"SQLAlarms=" & name, "SQLConfig=" & name, "SQLData=" & name, "SQLDataShortTerm=" & name, "SQLRealtime=" & name}
    End Function

    <Fact>
    Public Sub ReadsEachDahsSectionAndSelectsTheLowest()
        ' DAHS2 comes first in the file, its section name is upper case, and its SiteID key is
        ' lower case with spaces around the value; its description is quoted.
        Dim ini As ZZDahsIniMain = Load({"; plant computers", "[DAHS2]", " siteid = plant2 ", "DahsComputerName=cems2",
            "DahsDescription=""Unit 2 north""", "CedarDir=" & mRoot & "/p2", "LogsDir=" & mRoot & "/logs2",
            "SQLDataNoninteractive=Provider=SQLOLEDB;Data Source=batch;Initial Catalog=data"}.
            Concat(Sql("Provider=SQLOLEDB;Data Source=p2;Initial Catalog=x")).
            Concat({"[Dahs1]", "SiteID=plant1", "DahsComputerName=cems1", "CedarDir=" & mRoot & "/p1"}).
            Concat(Sql("Data Source=p1")).ToArray())

        Assert.True(ini.ReadCedarINI2(AppCategoryForProcessorAffinityEnum.NotApplicable, False))
        ' Entries come out in ID order, 1 then 2, whatever their order in the file, and the lowest
        ' ID is selected.
        Assert.Equal({1, 2}, ini.DahsEntries.Select(Function(d) d.DahsID))
        Assert.Equal(1, ini.DahsID)
        Assert.Equal("PLANT1", ini.SiteID)
        ' Dahs1 has no LogsDir, so the logs folder is CedarDir with \Logs appended.
        Assert.Equal(mRoot & "/p1\Logs", ini.CedarLogsDir)
        Assert.Equal("Data Source=p1", ini.SqlConnectionString_Data)

        ' Site IDs match without regard to case: "plant2" picks the section stored as PLANT2.
        Assert.True(ini.ChooseDahs4("plant2", True, True))
        Assert.Equal(2, ini.DahsID)
        Assert.Equal("cems2", ini.DahsComputerName)
        Assert.Equal("Unit 2 north", ini.DahsDescription)
        ' A LogsDir given in the section is used as it stands.
        Assert.Equal(mRoot & "/logs2", ini.CedarLogsDir)
        ' Noninteractive .NET strings: the section's own, else the interactive one, Provider dropped.
        Assert.Equal("Data Source=batch;Initial Catalog=data", ini.SqlConnectionString_Data)
        ' SQLConfig has no noninteractive key, so the interactive string is used with its Provider
        ' part removed.
        Assert.Equal("Data Source=p2;Initial Catalog=x", ini.SqlConnectionString_Config)
    End Sub

    <Fact>
    Public Sub AnInvalidSectionFailsTheLoadButTheValidOnesStayChoosable()
        ' Dahs1 has a numeric SiteID and no SQLConfig; Dahs3 is complete.
        Dim ini As ZZDahsIniMain = Load({"[Dahs1]", "SiteID=1234", "DahsComputerName=cems1", "CedarDir=" & mRoot & "/p1",
            "SQLAlarms=a", "SQLData=d", "SQLDataShortTerm=s", "SQLRealtime=r",
            "[Dahs3]", "SiteID=PLANT3", "DahsComputerName=cems3", "CedarDir=" & mRoot & "/p3"}.Concat(Sql("c3")).ToArray())

        Assert.False(ini.ReadCedarINI2(AppCategoryForProcessorAffinityEnum.NotApplicable, False))
        ' Each problem text starts with a seven-character code such as ZZ-0167.
        Dim codes = ini.Problems.Select(Function(p) p.Substring(0, 7)).ToList()
        Assert.Contains("ZZ-0167", codes)
        Assert.Contains("ZZ-0176", codes)
        Assert.Contains("ZZ-0181", codes)
        Assert.Equal(0, ini.DahsID)
        Assert.False(ini.ChooseDahs(1))
        ' After the failed load nothing is selected (ID 0); ChooseDahs(1) refuses the invalid
        ' section, while ChooseDahs(0) succeeds and lands on Dahs3.
        Assert.True(ini.ChooseDahs(0))
        Assert.Equal("PLANT3", ini.SiteID)
        Assert.Equal("c3", ini.SqlConnectionString_Config)
    End Sub

    <Fact>
    Public Sub AnAutoOutputTimeoutReachesTheSelectedDahs()
        Dim ini As ZZDahsIniMain = Load({"[Dahs1]", "SiteID=plant1", "DahsComputerName=cems1", "CedarDir=" & mRoot & "/p1",
            "AutoOutputEnabled=AutoPrimary,30"}.Concat(Sql("Data Source=p1")).ToArray())

        Assert.True(ini.ReadCedarINI2(AppCategoryForProcessorAffinityEnum.NotApplicable, False))
        Assert.Equal(AutoOutputEnabledCompleteEnum.AutoPrimaryDas, ini.AutoOutputEnabledComplete)
        Assert.Equal(30, ini.AutoOutputEnabledTimeout)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("CEDAR5_SYSTEM_FOLDER", Nothing)
        Directory.Delete(mRoot, True)
    End Sub
End Class
