Imports System.IO
Imports Lantarel.Common.General.MCFunctions

''' <summary>
''' The bridge's jobs against the host stand-in (stubs/CWrapperDN, stubs/C5WrapperDN), each with a
''' host data folder of its own. One collection, since the folder is named by an environment
''' variable.
''' </summary>
<Collection("Host")>
Public Class HostJobsTests
    Implements IDisposable

    ''' <summary>
    ''' Split as PIDFunctions splits it, 308820507 reads 3-088-2-05-07. cFlow differs only in the
    ''' last digit, so both parameters share unit and group.
    ''' </summary>
    Private Const cSO2 As Integer = 308820507
    Private Const cFlow As Integer = 308820508
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets a fresh host folder, which
    ''' Dispose deletes again.
    ''' </summary>
    Private ReadOnly mHost As New TestHost()
    ''' <summary>
    ''' Hour 0 of every array that Hourly and Flags build, and the start of each read window below.
    ''' </summary>
    Private ReadOnly mStart As New Date(2024, 1, 1, 0, 0, 0)

    Public Sub Dispose() Implements IDisposable.Dispose
        mHost.Dispose()
    End Sub

    ''' <summary>
    ''' Opens the DI as the Breeze programs do for a version 5 host: site and connection strings.
    ''' </summary>
    Private Shared Function OpenBreezeDI(Optional ByVal site As String = "PLANT1") As DIWrapper
        ' The two connection strings match SQLConfig and SQLData of [Dahs1] in the INI that
        ' TestHost writes. A site missing from that INI, as in UnknownSiteLeavesNoDIAndTellsWhy,
        ' leaves SetupIsOK False.
        Return New DIWrapper(site, "", "Data Source=plant1;Catalog=config", "Data Source=plant1;Catalog=data", "", "", "Breeze")
    End Function

    ''' <summary>
    ''' Hourly values and their MCs from mStart on, flagged to write both, as Breeze saves edits.
    ''' </summary>
    Private Function Hourly(ByVal values As Decimal?(), ByVal mcs As MCEnum()) As DPANumeric(Of TermiteDecimalMC)
        ' There is one hourly slot per value. mcs is indexed alongside values, so it must be at
        ' least as long, and an entry of Nothing in values still carries its MC.
        Dim dpa As New DPANumeric(Of TermiteDecimalMC)("edits", mStart, values.Length, TimeInterval.OneHour, "k")
        For idx As Integer = 0 To values.Length - 1
            dpa.SetValue(idx, New TermiteDecimalMC(values(idx), mcs(idx)))
        Next idx
        Return dpa
    End Function

    ''' <summary>
    ''' Each flag is stored as its Integer value at the same hour offset. When both arrays start at
    ''' mStart, flag idx pairs with value idx of an array from Hourly.
    ''' </summary>
    Private Function Flags(ByVal ParamArray perHour As DIWrapper.WriteFlagsEnum()) As DPA(Of Integer)
        Dim dpa As New DPA(Of Integer)("flags", mStart, perHour.Length, TimeInterval.OneHour, "f")
        For idx As Integer = 0 To perHour.Length - 1
            dpa.SetValue(idx, CInt(perHour(idx)))
        Next idx
        Return dpa
    End Function

    <Fact>
    Public Sub HourlyValuesAndQATestWrittenThroughDIWrapperAreReadBack()
        Dim both = DIWrapper.WriteFlagsEnum.Both
        Using di As DIWrapper = OpenBreezeDI()
            Assert.True(di.SetupIsOK)
            Assert.Equal(COMWrapperVersion.Cedar5Wrapper, di.COMVersion)
            ' Hour 1 has an MC but no value. The read below expects it back as a null value that
            ' keeps MC_Calibration.
            Assert.True(di.Param_WriteValues(cSO2, Hourly({1.5D, Nothing, 3.25D}, {MCEnum.MC_Normal, MCEnum.MC_Calibration, MCEnum.MC_PrimaryMalf}), Flags(both, both, both)))
            Assert.True(di.Param_WriteValues(cFlow, Hourly({100D, 101D}, {MCEnum.MC_Normal, MCEnum.MC_ProcessDown}), Flags(both, both)))
            ' The QA test runs from mStart to two hours later and is saved under test PID
            ' 308820599. The read-back below filters on that PID and on LINE.
            Dim qa As QARecordWrapper = di.CreateQATest(cSO2, 308820599, "SO2", "H", "LINE", mStart, mStart.AddHours(2), "PASSED", "3 gases")
            Assert.True(di.SaveQATest(qa))
        End Using

        ' A second DIWrapper reads what the first one wrote after the first was disposed.
        Using di As DIWrapper = OpenBreezeDI()
            ' Four hours are read though only three were written, to see how an unwritten hour
            ' comes back.
            Dim so2 = di.Param_GetDPA_TermiteDecimalMC(cSO2, mStart, 4, TimeInterval.OneHour, "SO2")
            Assert.Equal(1.5D, so2.GetValue(0).Value)
            Assert.True(so2.GetValue(1).IsNull)
            Assert.Equal(MCEnum.MC_Calibration, so2.GetValue(1).MC)
            Assert.Equal(3.25D, so2.GetValue(2).Value)
            Assert.Equal(MCEnum.MC_PrimaryMalf, so2.GetValue(2).MC)
            ' An hour never written holds no value.
            Assert.True(so2.GetValue(3).IsNull)
            Assert.Equal(MCEnum.MC_DataDoesNotExistInDB, so2.GetValue(3).MC)

            Dim flow = di.Param_GetDPA_TermiteDecimalMC(cFlow, mStart, 2, TimeInterval.OneHour, "Flow")
            Assert.Equal(101D, flow.GetValue(1).Value)
            Assert.Equal(MCEnum.MC_ProcessDown, flow.GetValue(1).MC)

            ' A one-day window from mStart holds the QA test, which ends at mStart plus two hours.
            Dim tests = di.GetQATests(mStart, mStart.AddDays(1), "LINE", Nothing, New List(Of Integer) From {308820599}, "", "", "")
            Dim test As QARecordWrapper = Assert.Single(tests)
            Assert.Equal(cSO2, test.AffectedPID)
            Assert.Equal(308820599, test.TestPID)
            Assert.Equal(mStart.AddHours(2), test.QAEndTime.Value)
            Assert.Equal("PASSED", test.Result)
            Assert.Equal("3 gases", test.TestInfo)
            ' The next day holds no test, even with the PID list left as Nothing.
            Assert.Empty(di.GetQATests(mStart.AddDays(1), mStart.AddDays(2), "LINE", Nothing, Nothing, "", "", ""))
        End Using
        ' mHost collects every message raised while it lives, so an error raised by either session
        ' fails the test here.
        Assert.DoesNotContain(mHost.Messages, Function(m) m.IsError)
    End Sub

    <Fact>
    Public Sub WriteFlagsWriteOnlyTheEditedHalf()
        Using di As DIWrapper = OpenBreezeDI()
            ' Hour 0 starts as 1 with MC_Normal, and hour 1 as 2 with MC_Normal.
            di.Param_WriteValues(cSO2, Hourly({1D, 2D}, {MCEnum.MC_Normal, MCEnum.MC_Normal}), Flags(DIWrapper.WriteFlagsEnum.Both, DIWrapper.WriteFlagsEnum.Both))
            ' Hour 0 gets a new value only, hour 1 a new MC only.
            di.Param_WriteValues(cSO2, Hourly({7D, 8D}, {MCEnum.MC_Calibration, MCEnum.MC_PrimaryMalf}),
                                 Flags(DIWrapper.WriteFlagsEnum.ValueEdit, DIWrapper.WriteFlagsEnum.MCEdit))
            ' Values without an MC never write one, even when flagged Both.
            Dim text As New DPA(Of String)("text", mStart.AddHours(2), 1, TimeInterval.OneHour, "t")
            text.SetValue(0, "9")
            ' Hour 2 gets only an MCEdit flag, and the string array has no MC to give. Nothing
            ' reaches hour 2, which reads back below as MC_DataDoesNotExistInDB.
            di.Param_WriteValues(cSO2, text, Flags(DIWrapper.WriteFlagsEnum.MCEdit))

            ' Read as the hourly data editor does.
            Dim read = di.Param_GetDPA_StringMC(cSO2, mStart, 3, TimeInterval.OneHour)
            ' Worked: hour 0 took value 7 but kept MC_Normal from the first write. Hour 1 kept
            ' value 2 and took MC_PrimaryMalf.
            Assert.Equal("7", read.GetValue(0).Value)
            Assert.Equal(MCEnum.MC_Normal, read.GetMC(0))
            Assert.Equal("2", read.GetValue(1).Value)
            Assert.Equal(MCEnum.MC_PrimaryMalf, read.GetMC(1))
            Assert.Equal(MCEnum.MC_DataDoesNotExistInDB, read.GetMC(2))
        End Using
    End Sub

    <Fact>
    Public Sub AnEmptyHourAmongFlaggedValuesIsWrittenAsAnEmptyField()
        Using di As DIWrapper = OpenBreezeDI()
            ' Hour 0 is left unset while both hours are flagged ValueEdit. The write must still
            ' succeed, and hour 1 must read back as 9.
            Dim text As New DPA(Of String)("text", mStart, 2, TimeInterval.OneHour, "t")
            text.SetValue(1, "9")
            Assert.True(di.Param_WriteValues(cSO2, text, Flags(DIWrapper.WriteFlagsEnum.ValueEdit, DIWrapper.WriteFlagsEnum.ValueEdit)))
            Assert.Equal("9", di.Param_GetDPA_StringMC(cSO2, mStart, 2, TimeInterval.OneHour).GetValue(1).Value)
        End Using
    End Sub

    <Fact>
    Public Sub UnknownSiteLeavesNoDIAndTellsWhy()
        Using di As DIWrapper = OpenBreezeDI("NOSUCH")
            Assert.False(di.SetupIsOK)
            Assert.Equal(COMWrapperVersion.Unknown, di.COMVersion)
            ' With no setup, reads return Nothing rather than throwing.
            Assert.Null(di.Param_GetDPA_TermiteDecimalMC(cSO2, mStart, 1, TimeInterval.OneHour, ""))
        End Using
        ' The host's reason is passed on before the failed setup is torn down.
        Assert.Contains(mHost.Messages, Function(m) m.Text.Contains("NOSUCH"))
        ' The bridge raises its own code alongside the host's reason that names the site.
        Assert.Contains(mHost.Messages, Function(m) m.Text.Contains("CCAXB-0004"))
    End Sub

    <Fact>
    Public Sub Version4DatabaseNamesReachTheSameData()
        ' A version 4 database file name inside DAHS 1's data folder, which the wrapper reports
        ' unchanged as SelectedDahs_DataDBName.
        Dim dataDB As String = Path.Combine(mHost.DataFolder(1), "cem2024.mdb")
        Using di As New DIWrapper("cedmaster.mdb", dataDB, "cedaruser.mdb", "Archive")
            Assert.Equal(COMWrapperVersion.Cedar4Wrapper, di.COMVersion)
            Assert.Equal(dataDB, di.SelectedDahs_DataDBName)
            Assert.True(di.Param_WriteVMC_Real(cFlow, mStart, 55.5, MCEnum.MC_CommError))
        End Using
        ' Opened by DAHS number instead, the wrapper takes site and data connection from [Dahs1]
        ' of the INI. The value written through the version 4 names is found there.
        Using di As New DIWrapper(1, "SYBENO FTP", COMWrapperVersion.CemsLTS1)
            Assert.Equal("PLANT1", di.SelectedDahs_SiteID)
            Assert.Equal("Data Source=plant1;Catalog=data", di.SelectedDahs_DataConnection)
            Dim read = di.Param_GetDPA_StringMC(cFlow, mStart, 1, TimeInterval.OneHour, "")
            ' 55.5, written as a real, reads back through the string read as the text 55.5 with
            ' its MC.
            Assert.Equal("55.5", read.GetValue(0).Value)
            Assert.Equal(MCEnum.MC_CommError, read.GetMC(0))
        End Using
    End Sub

    <Fact>
    Public Sub LinearityTestReadEditedAndSaved()
        ' One linearity record written as a line of tab-separated Name=Value pairs. Injections 0
        ' and 2 are LOW, injection 1 is HIGH, and there is one HIGH bottle.
        File.WriteAllLines(Path.Combine(mHost.DataFolder(1), "cgalin.txt"), {String.Join(vbTab,
            "ID=1", "CGALinPID=308845007", "TStamp=2024-01-02T10:00:00", "ComponentID=A01", "AnalyzerScale=HIGH", "Reasons=QA",
            "Inj0=1", "Inj0.GasLevel=LOW", "Inj0.CEMSResponse=20.1", "Inj1=1", "Inj1.GasLevel=HIGH", "Inj1.CEMSResponse=80",
            "Inj2=1", "Inj2.GasLevel=LOW", "Inj2.CEMSResponse=19.9", "Bottle0=1", "Bottle0.GasLevel=HIGH", "Bottle0.CylinderID=CC123")})
        Using di As DIWrapper = OpenBreezeDI()
            Dim test As CGALinRecordWrapper = Assert.Single(di.GetLinearityTestsForBreeze(mStart, mStart.AddDays(7), New List(Of Integer) From {308845007}, Nothing))
            Assert.Equal("A01", test.CID)
            Assert.Equal(CGALinAnalyzerScaleEnum.HIGH, test.AnalyzerSpanScaleCode)
            Assert.Equal(CGALinTestReasonEnum.QA, test.ReasonCode)
            ' Indices follow the InjN numbers. A level with no injection gives Nothing rather than
            ' an empty array.
            Assert.Equal({0, 2}, test.IndicesForInjections(CGALinGasLevelEnum.LOW))
            Assert.Null(test.IndicesForInjections(CGALinGasLevelEnum.MID))
            Assert.Equal("CC123", test.Bottles_Item(Assert.Single(test.IndicesForBottles(CGALinGasLevelEnum.HIGH))).CylinderID)

            ' Three edits: the test is marked aborted, the reason changes, and injection 2's
            ' response goes from 19.9 to 20.3.
            test.IsAborted = True
            test.ReasonCode = CGALinTestReasonEnum.DIAGNOSTIC
            test.Injections_Item(2).CEMSResponse = 20.3D
            Assert.True(di.SaveCGALin(test))
        End Using
        Using di As DIWrapper = OpenBreezeDI()
            ' This time the test is found by component ID, with the PID list left as Nothing.
            Dim test As CGALinRecordWrapper = Assert.Single(di.GetLinearityTestsForBreeze(mStart, mStart.AddDays(7), Nothing, New List(Of String) From {"A01"}))
            Assert.True(test.IsAborted)
            ' The reason was saved as DIAGNOSTIC and is expected back as DIAG.
            Assert.Equal(CGALinTestReasonEnum.DIAG, test.ReasonCode)
            Assert.Equal(20.3D, test.Injections_Item(2).CEMSResponse)
            Assert.Empty(di.GetLinearityTestsForBreeze(mStart, mStart.AddDays(7), Nothing, New List(Of String) From {"B02"}))
        End Using
    End Sub

    <Fact>
    Public Sub OccurrenceDetailsOfAReportPeriod()
        Const occPID As Integer = 308831001
        ' params.txt supplies the parameter name that the detail reports for AffectedPID
        ' 308820507.
        File.WriteAllLines(Path.Combine(mHost.DataFolder(1), "params.txt"), {"PID=308820507" & vbTab & "Name=SO2 ppm"})
        ' Of the three excursions on occPID, only ID=1 is expected in the details. ID=2 starts on
        ' 3 January, and ID=3 carries Excursion_Excludable.
        File.WriteAllLines(Path.Combine(mHost.DataFolder(1), "occurrences.txt"), {
            String.Join(vbTab, "ID=1", "AffectedPID=308820507", "StartDate=2024-01-01T05:00:00", "Duration=135", "HasExcursion=True", "Excursion_PID=308831001", "Excursion_Reason=Startup", "NValue=12.5"),
            String.Join(vbTab, "ID=2", "AffectedPID=308820507", "StartDate=2024-01-03T05:00:00", "Duration=60", "HasExcursion=True", "Excursion_PID=308831001", "Excursion_Reason=Later"),
            String.Join(vbTab, "ID=3", "AffectedPID=308820507", "StartDate=2024-01-01T07:00:00", "Duration=5", "HasExcursion=True", "Excursion_PID=308831001", "Excursion_Excludable=True")})
        Using report As New RG2OccRptDataWrapper(1, COMWrapperVersion.CedarAxBridge20)
            Assert.True(report.SetupIsOK)
            Dim details As RG2OccRptDataWrapper.OccInfoCollection = Nothing
            ' details is filled through its ByRef argument.
            Assert.True(report.GetDetailData(occPID, mStart, 2, RG2OccRptDataWrapper.DiscreteOptionsEnum.DOOcc_ExcessRpt, details))
            Dim info = CType(Assert.Single(details), RG2OccRptDataWrapper.OccInfo)
            Assert.Equal("SO2 ppm", info.ParameterName)
            Assert.Equal(mStart.AddHours(5), info.StartTime)
            Assert.Equal("Startup", info.ReasonText)
            ' Worked: Duration=135 minutes is 2 hours and 15 minutes.
            Assert.Equal("2 hours, 15 minutes", info.DurationText)
            Assert.False(info.Excluded)
        End Using
    End Sub

    <Fact>
    Public Sub AnUnknownOccurrenceFieldIsPassedOver()
        ' The first OccInfo holds a Note field with a child element. The second has an empty Note
        ' and no AffectedPID.
        Dim report As String = "<OccInfoList><OccInfo><AffectedPID>308820507</AffectedPID><Note><b>x</b></Note><ReasonText>Startup</ReasonText></OccInfo>" &
            "<OccInfo><Note/><ReasonText>Later</ReasonText></OccInfo></OccInfoList>"
        Using reader As New Xml.XmlTextReader(New StringReader(report)) With {.WhitespaceHandling = Xml.WhitespaceHandling.None}
            ' MoveToContent stops on OccInfoList, and one Read moves onto the first OccInfo, where
            ' the constructor expects to start.
            reader.MoveToContent()
            reader.Read()
            Dim first As New RG2OccRptDataWrapper.OccInfo(reader)
            Assert.Equal(308820507, first.AffectedPID)
            ' ReasonText comes after the Note and is still read, so the unknown field and its
            ' child are passed over.
            Assert.Equal("Startup", first.ReasonText)
            ' One Read after the first constructor is expected to reach the second OccInfo.
            reader.Read()
            Assert.Equal("Later", New RG2OccRptDataWrapper.OccInfo(reader).ReasonText)
        End Using
    End Sub

    <Fact>
    Public Sub TheTypedCategoryGivesTheCategoryText()
        ' The Excursion_Category set on the host record is what Category returns for the Excursion
        ' type.
        Dim occ As New OccurrenceRecordWrapper(New CWrapperDN.OccurrenceRecord With {.Excursion_Category = "Startup"}, True, False)
        Assert.Equal("Startup", occ.Category(OccurrenceRecordWrapper.OccurrenceTypeEnum.Excursion))
    End Sub

End Class
