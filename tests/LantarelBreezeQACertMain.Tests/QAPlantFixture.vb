Imports System.IO
Imports Lantarel.Breeze.DataImport
Imports Lantarel.Breeze.OfficialData
Imports Lantarel.Breeze.XmlEmissions
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlQACert
Imports IndicatorType = Lantarel.Breeze.XmlQACert.IndicatorType
Imports QuarterType = Lantarel.Breeze.XmlEmissions.QuarterType

''' <summary>
''' One test's plant (ORIS 1234, unit 1 with SO2 analyzer A01 in system 100, NOx analyzer A02 and a
''' pipeline gas system 300 with fuel flowmeter G01, peaking and gas-firing qualifications), the official data folder
''' holding the unit's 2023 Q3 emissions file, and the raw hourly data of 2024 Q2 (the unit ran on
''' 7 and 8 May with both analyzers on line). Messages raised meanwhile are kept.
''' </summary>
Public Class QAPlantFixture
    Implements IDisposable

    ''' <summary>
    ''' Start of the second quarter of 2024; every raw series below begins at this hour.
    ''' </summary>
    Public Shared ReadOnly Quarter As New Date(2024, 4, 1)
    ''' <summary>
    ''' A new folder name for each fixture instance, so fixtures never share files; Dispose deletes
    ''' the whole tree.
    ''' </summary>
    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "bqam-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly HistoryPath As String = Path.Combine(Root, "official")
    ''' <summary>
    ''' Filled by mHandler with every message raised while the fixture is attached; Raised filters
    ''' it.
    ''' </summary>
    Public ReadOnly Messages As New List(Of MessageEventArgs)
    Public ReadOnly Plan As MonitoringPlan
    ''' <summary>
    ''' Holds the raw series, each under its own Key. The constructor adds three: the operating time
    ''' and the two component ID series.
    ''' </summary>
    Public ReadOnly RawData As New DPADictionary
    ''' <summary>
    ''' Kept in a field so that Dispose can remove the very delegate that the constructor added.
    ''' </summary>
    Private ReadOnly mHandler As MessageRaising.LantarelMessageEventHandler = Sub(s, e) Messages.Add(e)

    ''' <summary>
    ''' Span is 500 ppm for both SO2 and NOx. A01 sits in SO2 system 100, while A02 belongs to no
    ''' system. G01 is the only component of gas system 300. The PK and GF qualifications come from
    ''' QualXml.
    ''' </summary>
    Private Shared ReadOnly PlanXml As String =
        "<?xml version=""1.0"" encoding=""utf-8""?><MonitoringPlan><ORISCode>1234</ORISCode><Version>1.2</Version>" &
        "<MonitoringLocationData><UnitID>1</UnitID><UnitData><NonLoadBasedIndicator>0</NonLoadBasedIndicator>" &
        "<UnitCapacityData><MaximumHourlyHeatInputCapacity>10</MaximumHourlyHeatInputCapacity><BeginDate>2019-01-01</BeginDate></UnitCapacityData>" &
        "<MonitoringSpanData><ComponentTypeCode>SO2</ComponentTypeCode><SpanScaleCode>H</SpanScaleCode><MPCValue>450</MPCValue><SpanValue>500</SpanValue><FullScaleRange>500</FullScaleRange><SpanUnitsOfMeasureCode>PPM</SpanUnitsOfMeasureCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringSpanData>" &
        "<MonitoringSpanData><ComponentTypeCode>NOX</ComponentTypeCode><SpanScaleCode>H</SpanScaleCode><MPCValue>450</MPCValue><SpanValue>500</SpanValue><FullScaleRange>500</FullScaleRange><SpanUnitsOfMeasureCode>PPM</SpanUnitsOfMeasureCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringSpanData>" &
        "<MonitoringLoadData><MaximumLoadValue>200</MaximumLoadValue><MaximumLoadUnitsOfMeasureCode>MW</MaximumLoadUnitsOfMeasureCode><LowerOperationBoundary>20</LowerOperationBoundary><UpperOperationBoundary>200</UpperOperationBoundary><NormalLevelCode>H</NormalLevelCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringLoadData>" &
        "<ComponentData><ComponentID>A01</ComponentID><ComponentTypeCode>SO2</ComponentTypeCode><SampleAcquisitionMethodCode>DAHS</SampleAcquisitionMethodCode><BasisCode>W</BasisCode></ComponentData>" &
        "<ComponentData><ComponentID>A02</ComponentID><ComponentTypeCode>NOX</ComponentTypeCode><SampleAcquisitionMethodCode>DAHS</SampleAcquisitionMethodCode><BasisCode>W</BasisCode></ComponentData>" &
        "<MonitoringSystemData><MonitoringSystemID>100</MonitoringSystemID><SystemTypeCode>SO2</SystemTypeCode><SystemDesignationCode>P</SystemDesignationCode><FuelCode>NFS</FuelCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour>" &
        "<MonitoringSystemComponentData><ComponentID>A01</ComponentID><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringSystemComponentData></MonitoringSystemData>" &
        "<ComponentData><ComponentID>G01</ComponentID><ComponentTypeCode>GFFM</ComponentTypeCode><SampleAcquisitionMethodCode>CF</SampleAcquisitionMethodCode></ComponentData>" &
        "<MonitoringSystemData><MonitoringSystemID>300</MonitoringSystemID><SystemTypeCode>GAS</SystemTypeCode><SystemDesignationCode>P</SystemDesignationCode><FuelCode>PNG</FuelCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour>" &
        "<MonitoringSystemComponentData><ComponentID>G01</ComponentID><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringSystemComponentData></MonitoringSystemData>" &
        QualXml("PK", 4D, 6D, 8D) & QualXml("GF", 95D, 90D, 85D) &
        "</UnitData></MonitoringLocationData></MonitoringPlan>"

    ''' <summary>A qualification from 2019 whose 2023 row holds the actual percentages of 2020 to 2022.</summary>
    Private Shared Function QualXml(ByVal type As String, ByVal yr1 As Decimal, ByVal yr2 As Decimal, ByVal yr3 As Decimal) As String
        ' The average is written with one decimal and invariant culture. PK gives (4 + 6 + 8) / 3
        ' = 6.0 and GF gives (95 + 90 + 85) / 3 = 90.0.
        Return "<MonitoringQualificationData><QualificationTypeCode>" & type & "</QualificationTypeCode><BeginDate>2019-01-01</BeginDate>" &
            "<MonitoringQualPercentData><QualificationYear>2023</QualificationYear><AveragePercentValue>" & ((yr1 + yr2 + yr3) / 3).ToString("0.0", Globalization.CultureInfo.InvariantCulture) & "</AveragePercentValue>" &
            "<Yr1QualificationDataYear>2020</Yr1QualificationDataYear><Yr1QualificationDataTypeCode>A</Yr1QualificationDataTypeCode><Yr1PercentageValue>" & yr1 & "</Yr1PercentageValue>" &
            "<Yr2QualificationDataYear>2021</Yr2QualificationDataYear><Yr2QualificationDataTypeCode>A</Yr2QualificationDataTypeCode><Yr2PercentageValue>" & yr2 & "</Yr2PercentageValue>" &
            "<Yr3QualificationDataYear>2022</Yr3QualificationDataYear><Yr3QualificationDataTypeCode>A</Yr3QualificationDataTypeCode><Yr3PercentageValue>" & yr3 & "</Yr3PercentageValue>" &
            "</MonitoringQualPercentData></MonitoringQualificationData>"
    End Function

    Public Sub New()
        ' Attached first, so messages raised while the plan is read are kept as well.
        AddHandler MessageRaising.LantarelMessage, mHandler
        ' Creating the history folder also creates Root, which the plan file written next needs.
        Directory.CreateDirectory(HistoryPath)
        File.WriteAllText(Path.Combine(Root, "plan.xml"), PlanXml)
        Dim reader As New MonPlanWrapper()
        ' The fixture fails at once if the plan cannot be read, rather than tests failing later on
        ' a null Plan.
        Assert.True(reader.ReadFromFile(Path.Combine(Root, "plan.xml")))
        Plan = reader.RawMP

        ' 2023 Q3: 100 hours at half an hour of operation, 87.6 mmBtu/hr of heat input of which a
        ' quarter of the hour burned pipeline gas, at loads of 50, 100 and 150 MW in turn.
        Dim history As New Emissions With {.ORISCode = "1234", .Year = "2023", .Quarter = QuarterType.Quarter3, .Version_ = Emissions.EmissionsSchemaVersionType_.V18}
        ' The quarter's operating time is 100 hours × 0.5 = 50, and the same figure is used for
        ' year to date and ozone season.
        history.SummaryValueData.Add(New SummaryValueData With {.UnitStackPipeID_ = "1", .ParameterCode = SummaryValueParameterCodeType.OPTIME,
                                     .CurrentReportingPeriodTotal_ = 50D, .YearToDateTotal_ = 50D, .OzoneSeasonToDateTotal_ = 50D})
        For h As Integer = 0 To 99
            ' Hours run from 1 July 00:00 to 5 July 03:00. The load cycles with h Mod 3: h = 0
            ' gives 50, h = 1 gives 100, h = 2 gives 150, h = 3 gives 50 again.
            Dim hod As New HourlyOperatingData With {.UnitStackPipeID_ = "1", .DateHour_ = New Date(2023, 7, 1).AddHours(h), .OperatingTime_ = 0.5D, .HourLoad_ = 50D * (1 + h Mod 3)}
            hod.DerivedHourlyValueData.Add(New DerivedHourlyValueData With {.ParameterCode = DerivedHourlyParameterCodeType.HI, .AdjustedHourlyValue_ = 87.6D, .MODCCode = MODCCodeType.modc01})
            ' Gas burned for 0.25 of each hour, against 0.5 hours of operation.
            Dim gas As New HourlyFuelFlowData With {.FuelCode = HourlyFuelFlowFuelCodeType.PNG, .FuelUsageTime_ = 0.25D}
            gas.HourlyParameterFuelFlowData.Add(New HourlyParameterFuelFlowData With {.ParameterCode = HourlyParameterFuelFlowParameterCodeType.HI, .ParameterValueForFuel = 87.6D})
            hod.HourlyFuelFlowData.Add(gas)
            history.HourlyOperatingData.Add(hod)
        Next
        ' Written into the official folder that History parses, under the name 1234_1_2023Q3.xml.
        Assert.True(New EmissionsWrapper(history).WriteToFile(Path.Combine(HistoryPath, "1234_1_2023Q3.xml")))

        ' Raw data of the quarter: operating on 7 and 8 May, A01 and A02 the hourly analyzers.
        Dim hours As Integer = CInt((Quarter.AddMonths(3) - Quarter).TotalHours)
        ' hours covers 1 April to 1 July: 91 days × 24 = 2184 hourly slots, each keyed by the item
        ' name for ORIS 1234 unit 1.
        Dim opTime As New DPANumeric(Of TermiteDecimal)("OpTime", Quarter, hours, TimeInterval.OneHour, Item(BreezeHourlyParameterEnum.Unit_Time))
        ' Every hour starts at zero operating time, so only the hours set next count as operating.
        opTime.SetAllValues(New TermiteDecimal(0D), True)
        ' Sets 1 for each hour from midnight on 7 May to 23:00 on 8 May.
        opTime.SetValues(New Date(2024, 5, 7), New Date(2024, 5, 8, 23, 0, 0), New TermiteDecimal(1D), True)
        RawData.Add(opTime.Key, opTime)
        ' Each tuple pairs a component ID parameter with the analyzer that fills it.
        For Each cid In {(BreezeHourlyParameterEnum.SO2ppm_CID, "A01"), (BreezeHourlyParameterEnum.NOxppm_CID, "A02")}
            Dim dpa As New DPA(Of String)("CID", Quarter, hours, TimeInterval.OneHour, Item(cid.Item1))
            ' The same component ID is held in every hour of the quarter, not only in the
            ' operating hours.
            dpa.SetAllValues(cid.Item2)
            RawData.Add(dpa.Key, dpa)
        Next
    End Sub

    Private Shared Function Item(ByVal param As BreezeHourlyParameterEnum) As String
        ' Item names all use ORIS 1234 and unit 1, with Nothing as the last argument.
        Return HourlyParameterFunctions.AssembleItemName(1234, "1", param, Nothing)
    End Function

    ''' <summary>The official data folder, parsed as an emissions run hands it on.</summary>
    Public Function History() As HistoryFolder
        ' A new folder object is made and parsed on each call, so callers do not share parse
        ' state.
        Dim folder As New HistoryFolder(HistoryPath)
        Assert.True(folder.ParseFiles())
        Return folder
    End Function

    Public Function Raised(ByVal id As String) As List(Of MessageEventArgs)
        ' Only messages whose SourceLocation equals id exactly are returned, in the order they
        ' were raised.
        Return Messages.Where(Function(m) m.SourceLocation = id).ToList()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The event is Shared. Unless the handler is removed, the event would keep this fixture
        ' alive and keep collecting other tests' messages.
        RemoveHandler MessageRaising.LantarelMessage, mHandler
        ' The recursive delete removes the plan, the official folder and everything else under
        ' Root.
        Directory.Delete(Root, True)
    End Sub
End Class
