Imports System.IO
Imports Lantarel.Breeze.XmlEmissions
Imports TestTypeCodeType = Lantarel.Breeze.XmlQACert.TestTypeCodeType
Imports SpanScaleCodeType = Lantarel.Breeze.XmlQACert.SpanScaleCodeType
Imports UpscaleGasCodeType = Lantarel.Breeze.XmlQACert.UpscaleGasCodeType

''' <summary>
''' Each test gets a new instance, so each run writes to its own temp file named with a fresh GUID.
''' Dispose deletes that file afterwards, and a test that never writes it leaves nothing to delete.
''' </summary>
Public Class EmissionsWrapperTests
    Implements IDisposable

    Private ReadOnly mFile As String = Path.Combine(Path.GetTempPath(), "emissions-" & Guid.NewGuid().ToString("N") & ".xml")

    Public Sub Dispose() Implements IDisposable.Dispose
        If File.Exists(mFile) Then File.Delete(mFile)
    End Sub

    ''' <summary>
    ''' Writes the data through one wrapper and reads it back through a fresh, empty one, so the
    ''' result is rebuilt from the file alone. The file stays at mFile so the tests can inspect its
    ''' text afterwards.
    ''' </summary>
    Private Function WriteAndReadBack(ByVal data As Emissions) As Emissions
        Assert.True(New EmissionsWrapper(data).WriteToFile(mFile))
        Dim reader As New EmissionsWrapper()
        Assert.True(reader.ReadFromFile(mFile))
        Return reader.RawEmissions
    End Function

    ''' <summary>
    ''' Gives every test the same quarter header; Quarter3 of 2024 is what makes FirstDateInQuarter_
    ''' come back as 1 July 2024.
    ''' </summary>
    Private Shared Function NewQuarter() As Emissions
        Return New Emissions With {.ORISCode = "1234", .Year = "2024", .Quarter = QuarterType.Quarter3,
                                   .Version_ = Emissions.EmissionsSchemaVersionType_.V18}
    End Function

    <Fact>
    Public Sub RoundTripsHourlyDataDailyCalibrationAndSummary()
        Dim data As Emissions = NewQuarter()

        ' The operating time is 0.75 of the hour. FlowRate and MOD1 are caller spellings that the
        ' file shows as FLOW and 01.
        Dim hod As New HourlyOperatingData With {.UnitStackPipeID_ = "CS001", .DateHour_ = New Date(2024, 7, 1, 13, 0, 0), .OperatingTime_ = 0.75D}
        hod.MonitorHourlyValueData.Add(New MonitorHourlyValueData With {.ParameterCode = MonitorHourlyParameterCodeType.FlowRate,
                                       .UnadjustedHourlyValue_ = 1234500D, .MODCCode = MODCCodeType.MOD1})
        hod.DerivedHourlyValueData.Add(New DerivedHourlyValueData With {.ParameterCode = DerivedHourlyParameterCodeType.NOXR,
                                       .AdjustedHourlyValue_ = 0.125D, .MODCCode = MODCCodeType.modc21, .FormulaID_ = "F1"})
        data.HourlyOperatingData.Add(hod)

        ' A unit ID of "1" is written under UnitID, while "CS001" on the hourly record goes under
        ' StackPipeID, so the element name follows the form of the ID.
        Dim dts As New DailyTestSummaryData With {.UnitStackPipeID_ = "1", .ComponentID = "A01", .DateHourMinute_ = New Date(2024, 7, 2, 8, 15, 0),
                                                  .TestTypeCode = TestTypeCodeType.CAL, .TestResultCode = TestResultCodeType.Pass,
                                                  .SpanScaleCode = SpanScaleCodeType.HIGH}
        ' The zero indicator is set to Pass and the upscale one to Fail; after the round trip
        ' ZeroAPS_ reads False and UpscaleAPS_ reads True. The reference and measured values go in
        ' as text and come back as decimals, e.g. "118.2" as 118.2.
        dts.DailyCalibrationData_ = New DailyCalibrationData With {.IsOnlineCal_ = True, .UpscaleGasCode = UpscaleGasCodeType.MID,
            .ZeroInjectionDateHourMinute_ = New Date(2024, 7, 2, 7, 50, 0), .UpscaleInjectionDateHourMinute_ = New Date(2024, 7, 2, 8, 15, 0),
            .ZeroReferenceValue = "0.0", .ZeroMeasuredValue = "1.5", .UpscaleReferenceValue = "120.0", .UpscaleMeasuredValue = "118.2",
            .ZeroAPSIndicator = IndicatorType.Pass, .UpscaleAPSIndicator = IndicatorType.Fail, .ExpirationDate_ = New Date(2026, 3, 1)}
        data.DailyTestSummaryData.Add(dts)

        data.SummaryValueData.Add(New SummaryValueData With {.UnitStackPipeID_ = "CS001", .ParameterCode = SummaryValueParameterCodeType.CO2,
                                  .CurrentReportingPeriodTotal_ = 10.5D, .YearToDateTotal_ = 42.25D})

        Dim back As Emissions = WriteAndReadBack(data)

        ' Caller spellings of the codes are written under the schema's own values.
        Dim text As String = File.ReadAllText(mFile)
        ' Quarter3 appears in the file as the bare digit 3.
        Assert.Contains("<Quarter>3</Quarter>", text)
        Assert.Contains("<StackPipeID>CS001</StackPipeID>", text)
        Assert.Contains("<UnitID>1</UnitID>", text)
        Assert.Contains("<ParameterCode>FLOW</ParameterCode>", text)
        Assert.Contains("<MODCCode>01</MODCCode>", text)
        Assert.Contains("<TestResultCode>PASSED</TestResultCode>", text)
        Assert.Contains("<SpanScaleCode>H</SpanScaleCode>", text)
        Assert.Contains("<OnLineOffLineIndicator>1</OnLineOffLineIndicator>", text)
        Assert.Contains("<UpscaleAPSIndicator>1</UpscaleAPSIndicator>", text)
        Assert.Contains("<ParameterCode>CO2M</ParameterCode>", text)

        Assert.Equal("1234", back.ORISCode)
        Assert.Equal(Emissions.EmissionsSchemaVersionType_.V18, back.Version_)
        ' The first date is derived from year and quarter: 2024 and quarter 3 give 1 July 2024.
        Assert.Equal(New Date(2024, 7, 1), back.FirstDateInQuarter_())

        Dim hodBack As HourlyOperatingData = Assert.Single(back.HourlyOperatingData)
        Assert.Equal("CS001", hodBack.UnitStackPipeID_)
        Assert.Equal(New Date(2024, 7, 1, 13, 0, 0), hodBack.DateHour_)
        Assert.Equal(0.75D, hodBack.OperatingTime_.Value)
        Dim mhv As MonitorHourlyValueData = Assert.Single(hodBack.MonitorHourlyValueData)
        Assert.Equal(MonitorHourlyParameterCodeType.FLOW, mhv.ParameterCode)
        Assert.Equal(1234500D, mhv.UnadjustedHourlyValue_.Value)
        ' MOD1 comes back as the modc01 member, which carries the file's 01.
        Assert.Equal(MODCCodeType.modc01, mhv.MODCCode)
        Dim dhv As DerivedHourlyValueData = Assert.Single(hodBack.DerivedHourlyValueData)
        Assert.Equal(DerivedHourlyParameterCodeType.NOXR, dhv.ParameterCode)
        Assert.Equal(0.125D, dhv.AdjustedHourlyValue_.Value)
        Assert.Equal("F1", dhv.FormulaID_)

        Dim dtsBack As DailyTestSummaryData = Assert.Single(back.DailyTestSummaryData)
        Assert.Equal("1", dtsBack.UnitStackPipeID_)
        Assert.Equal(New Date(2024, 7, 2, 8, 15, 0), dtsBack.DateHourMinute_)
        ' CAL was set on the way in, but DAYCAL is what reads back.
        Assert.Equal(TestTypeCodeType.DAYCAL, dtsBack.TestTypeCode)
        Assert.Equal(TestResultCodeType.PASSED, dtsBack.TestResultCode)
        Dim cal As DailyCalibrationData = dtsBack.DailyCalibrationData_
        Assert.True(cal.IsOnlineCal_)
        Assert.Equal(UpscaleGasCodeType.MID, cal.UpscaleGasCode)
        Assert.Equal(New Date(2024, 7, 2, 7, 50, 0), cal.ZeroInjectionDateHourMinute_)
        Assert.Equal(New Date(2024, 7, 2, 8, 15, 0), cal.UpscaleInjectionDateHourMinute_)
        Assert.Equal(1.5D, cal.ZeroMeasuredValue_.Value)
        Assert.Equal(120D, cal.UpscaleReferenceValue_.Value)
        Assert.Equal(118.2D, cal.UpscaleMeasuredValue_.Value)
        Assert.False(cal.ZeroAPS_)
        Assert.True(cal.UpscaleAPS_)
        Assert.Equal(New Date(2026, 3, 1), cal.ExpirationDate_.Value)

        Dim summary As SummaryValueData = Assert.Single(back.SummaryValueData)
        ' CO2 was set on the way in and written as CO2M (checked above), so CO2M is what reads
        ' back.
        Assert.Equal(SummaryValueParameterCodeType.CO2M, summary.ParameterCode)
        Assert.Equal(10.5D, summary.CurrentReportingPeriodTotal_.Value)
        Assert.Equal(42.25D, summary.YearToDateTotal_.Value)
        ' A total that was never set stays Nothing after the round trip rather than becoming zero.
        Assert.Null(summary.OzoneSeasonToDateTotal_)
    End Sub

    <Fact>
    Public Sub MonthlyDataIsWrittenAfterTheEcmpsPartAndReadBack()
        Dim data As Emissions = NewQuarter()
        ' One summary row gives the ECMPS part some content next to the monthly row.
        data.SummaryValueData.Add(New SummaryValueData With {.UnitStackPipeID_ = "1", .ParameterCode = SummaryValueParameterCodeType.OPTIME})
        ' Year 2024 and month 8 are stored separately and, on reading, combine into a
        ' FirstDateOfMonth_ of 1 August 2024.
        data.LantarelNSPS4TMonthlyData.Add(New LantarelNSPS4TMonthlyData With {.USPID = "1", .Year = 2024, .Month = 8, .CO2Kg = 1500.5D, .OpHours = 12})

        Dim back As Emissions = WriteAndReadBack(data)

        ' The monthly data sits in comments after the root, so ECMPS sees a file without it.
        Dim text As String = File.ReadAllText(mFile)
        ' The marker comment right after the closing root tag ends the ECMPS content, so all
        ' monthly data must start after this index.
        Dim ecmpsEnd As Integer = text.IndexOf("</Emissions><!--EOFECMPS-->")
        Assert.True(ecmpsEnd > 0)
        Assert.True(text.IndexOf("<!--<LantarelNSPS4TMonthlyData>") > ecmpsEnd)
        ' The file ends with the root's closing tag inside a comment, followed by its own end
        ' marker; TrimEnd allows a trailing newline.
        Assert.EndsWith("<!--</Emissions>--><!--EOFLantarel-->", text.TrimEnd())

        ' The summary row appears exactly once, so reading the commented part back does not
        ' duplicate the ECMPS data.
        Assert.Single(back.SummaryValueData)
        Dim month As LantarelNSPS4TMonthlyData = Assert.Single(back.LantarelNSPS4TMonthlyData)
        Assert.Equal(New Date(2024, 8, 1), month.FirstDateOfMonth_.Value)
        Assert.Equal(1500.5D, month.CO2Kg.Value)
        Assert.Equal(12, month.OpHours.Value)
    End Sub

    <Fact>
    Public Sub FFactorsAreReadBackWithTheirFraction()
        Dim data As Emissions = NewQuarter()
        ' Fractional F-factors make any rounding to whole numbers, on write or on read, fail the
        ' checks below.
        data.HourlyOperatingData.Add(New HourlyOperatingData With {.UnitStackPipeID_ = "1", .DateHour_ = New Date(2024, 7, 1, 13, 0, 0),
                                     .FcFactor_ = 1040.5D, .FdFactor_ = 9780.25D, .FwFactor_ = 10640.75D})

        Dim hod As HourlyOperatingData = Assert.Single(WriteAndReadBack(data).HourlyOperatingData)

        Assert.Equal(1040.5D, hod.FcFactor_.Value)
        Assert.Equal(9780.25D, hod.FdFactor_.Value)
        Assert.Equal(10640.75D, hod.FwFactor_.Value)
    End Sub

    ' The totals are written and read as point-decimal text, whatever the machine's culture.
    <Fact>
    Public Sub SummaryTotalsKeepThePointUnderACommaCulture()
        Dim data As Emissions = NewQuarter()
        data.SummaryValueData.Add(New SummaryValueData With {.UnitStackPipeID_ = "1", .ParameterCode = SummaryValueParameterCodeType.CO2,
                                  .CurrentReportingPeriodTotal_ = 10.5D, .YearToDateTotal_ = 42.25D})
        ' Culture is per thread. It is saved and restored in Finally so that de-DE, whose decimal
        ' separator is a comma, cannot leak into other tests even when an assertion throws.
        Dim saved As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Dim summary As SummaryValueData = Assert.Single(WriteAndReadBack(data).SummaryValueData)

            ' A culture-bound format would write 10,5 here; the file must hold 10.5.
            Assert.Contains("<CurrentReportingPeriodTotal>10.5</CurrentReportingPeriodTotal>", File.ReadAllText(mFile))
            Assert.Equal(42.25D, summary.YearToDateTotal_.Value)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = saved
        End Try
    End Sub

    <Fact>
    Public Sub ReadAndWriteFailuresReturnFalse()
        ' The reader starts with data so the test can show that a failed read clears RawEmissions
        ' to Nothing instead of keeping the old content. mFile does not exist yet at this point.
        Dim reader As New EmissionsWrapper(NewQuarter())
        Assert.False(reader.ReadFromFile(mFile, False))
        Assert.Null(reader.RawEmissions)

        ' A well-formed document with a different root is refused too, and again leaves no data
        ' behind.
        File.WriteAllText(mFile, "<MonitoringPlan><ORISCode>1</ORISCode></MonitoringPlan>")
        Assert.False(reader.ReadFromFile(mFile, False))
        Assert.Null(reader.RawEmissions)

        ' The root is right, but quarter 7 is outside the four quarters, so the read fails.
        File.WriteAllText(mFile, "<Emissions><Quarter>7</Quarter></Emissions>")
        Assert.False(reader.ReadFromFile(mFile, False))

        ' A wrapper holding no data refuses to write.
        Assert.False(New EmissionsWrapper().WriteToFile(mFile))
    End Sub

End Class
