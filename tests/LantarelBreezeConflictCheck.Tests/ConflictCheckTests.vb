Imports DIWrapper = Lantarel.Common.CedarAxBridge.DIWrapper
Imports Lantarel.Breeze.XmlMonPlan

''' <summary>
''' The hourly and calibration conflict checks, run as the emissions program runs them on a
''' quarter's data. One collection, since the host folder is named by an environment variable.
''' </summary>
<Collection("Host")>
Public Class ConflictCheckTests
    Implements IDisposable

    ''' <summary>
    ''' PID of the SO2 cal parameter; it is written into the params table and given to every
    ''' DailyCal row.
    ''' </summary>
    Private Const cSO2 As Integer = 130120001    ' CeDAR unit 1, group 301
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own fixture, and changes a
    ''' test makes to the plan, such as added components or systems, never reach another test;
    ''' Dispose releases the fixture.
    ''' </summary>
    Private ReadOnly mPlant As New PlantFixture()
    ''' <summary>
    ''' Hour offsets below count from 2020-01-01 00:00, so AddHours(30) is 2020-01-02 06:00; the
    ''' February cals fall within the quarter.
    ''' </summary>
    Private ReadOnly mQuarter As New Date(2020, 1, 1)

    Public Sub Dispose() Implements IDisposable.Dispose
        mPlant.Dispose()
    End Sub

    ''' <summary>
    ''' Item name of a unit 1 parameter at facility 1234, the ORIS code the load-level plan below
    ''' also uses; the conflict texts show a fuel code as part of the name, as in 1.GAS(PNG).GCV.
    ''' </summary>
    Private Function Key(ByVal param As BreezeHourlyParameterEnum, Optional ByVal fuel As String = Nothing) As String
        Return HourlyParameterFunctions.AssembleItemName(1234, "1", param, fuel)
    End Function

    ''' <summary>
    ''' Adds a record of unit 1 with the given data source and the hourly data the record reads
    ''' from it; a blank source leaves every hour null.
    ''' </summary>
    Private Function AddRecord(ByVal records As BreezeHourlyConfigDictionary, ByVal raw As DPADictionary, ByVal param As BreezeHourlyParameterEnum,
                               ByVal source As String, Optional ByVal fuel As String = Nothing) As IDPA
        ' These tests pass constant sources such as "1" or "9500" and describe them as the value
        ' read in every hour.
        Dim rec As New BreezeHourlyConfigRecord(Key(param, fuel), source)
        records.Add(rec.ItemName, rec)
        ' When GetDPAForQuarter returns Nothing, as it does for a blank source, an empty numeric
        ' series under the same item name is added instead, so the item is still in raw with every
        ' hour null.
        Dim dpa As IDPA = If(rec.GetDPAForQuarter(mPlant.Plan, mQuarter, Nothing, True, False), New DPANumeric(Of TermiteDecimal)("test", mQuarter, rec.ItemName))
        raw.Add(dpa.Key, dpa)
        ' Returned so that callers can overwrite single hours with SetValue.
        Return dpa
    End Function

    ''' <summary>
    ''' Passes di and the like-kind periods through, returns the conflicts filled in ByRef and drops
    ''' the Boolean result, so tests that use it check only the conflicts and the plant's messages.
    ''' </summary>
    Private Function FindHourlyConflicts(ByVal records As BreezeHourlyConfigDictionary, ByVal raw As DPADictionary, Optional ByVal di As DIWrapper = Nothing,
                                         Optional ByVal lkPeriods As IList(Of Lantarel.Breeze.General.ILKAnalyzerUsagePeriod) = Nothing) As ConflictCollection
        Dim conflicts As ConflictCollection = Nothing
        ' conflicts goes in ByRef and the call sets it.
        ConflictChecksMain.FindHourlyConflicts(di, mPlant.Plan, records, raw, mPlant.Root, lkPeriods, Nothing, conflicts)
        Return conflicts
    End Function

    ''' <summary>
    ''' Unit 1 runs every hour; its SO2 reads 100 ppm (span 500) and its NOx add-on controls run.
    ''' </summary>
    Private Sub CleanHourlyData(ByRef records As BreezeHourlyConfigDictionary, ByRef raw As DPADictionary)
        ' Both parameters are ByRef, so the caller's Nothing variables receive the new
        ' dictionaries.
        records = New BreezeHourlyConfigDictionary
        raw = New DPADictionary
        ' Only SO2 and the NOx control status get config records; operating time is supplied only
        ' as hourly data in raw.
        For Each rec As BreezeHourlyConfigRecord In {New BreezeHourlyConfigRecord(Key(BreezeHourlyParameterEnum.SO2ppm_VMC), "1-405-2-00-02"),
                                                    New BreezeHourlyConfigRecord(Key(BreezeHourlyParameterEnum.Unit_NOxControlStatus), "1-405-2-00-03")}
            records.Add(rec.ItemName, rec)
        Next
        ' Operating time and control status both read 1 in every hour of the quarter.
        For Each param As BreezeHourlyParameterEnum In {BreezeHourlyParameterEnum.Unit_Time, BreezeHourlyParameterEnum.Unit_NOxControlStatus}
            Dim dpa As New DPANumeric(Of TermiteDecimal)("test", mQuarter, Key(param))
            dpa.SetAllValues(New TermiteDecimal(1D))
            raw.Add(dpa.Key, dpa)
        Next
        Dim so2 As New DPANumeric(Of TermiteDecimalMC)("test", mQuarter, Key(BreezeHourlyParameterEnum.SO2ppm_VMC))
        ' 100 ppm with a normal code is inside the 500 span, so this data on its own raises no
        ' conflict.
        so2.SetAllValues(New TermiteDecimalMC(100D, MCFunctions.MCEnum.MC_Normal))
        raw.Add(so2.Key, so2)
    End Sub

    <Fact>
    Public Sub HourlyConflictsAreFoundInTheQuartersData()
        Dim records As BreezeHourlyConfigDictionary = Nothing, raw As DPADictionary = Nothing
        Dim conflicts As ConflictCollection = Nothing
        CleanHourlyData(records, raw)
        ' The first run is the baseline; projecting each conflict to its location and text makes a
        ' failed assertion list them.
        Assert.True(ConflictChecksMain.FindHourlyConflicts(Nothing, mPlant.Plan, records, raw, mPlant.Root, Nothing, Nothing, conflicts))
        Assert.Empty(conflicts.Select(Function(c) c.SourceLocation & " " & c.Desc))

        ' SO2 above the full-scale range; the NOx add-on controls off one hour, not reported another.
        Dim hour As Date = mQuarter.AddHours(10)
        ' Hour 10 now reads 600, above the 500 full-scale range.
        DirectCast(raw.ItemOrNothing(Key(BreezeHourlyParameterEnum.SO2ppm_VMC)), IDPANumeric).SetVMC(hour, New TermiteDecimalMC(600D, MCFunctions.MCEnum.MC_Normal))
        Dim status As IDPANumeric = DirectCast(raw.ItemOrNothing(Key(BreezeHourlyParameterEnum.Unit_NOxControlStatus)), IDPANumeric)
        ' Control status is 0 at hour 11.
        status.SetValue(hour.AddHours(1), New TermiteDecimal(0D))
        ' Control status is null at hour 12.
        status.SetValue(hour.AddHours(2), TermiteDecimal.Null)
        ' The same variable is reused; the first run left it empty, so the three conflicts below
        ' come from the changed hours.
        Assert.True(ConflictChecksMain.FindHourlyConflicts(Nothing, mPlant.Plan, records, raw, mPlant.Root, Nothing, Nothing, conflicts))

        ' Sorting by TStamp makes the comparison independent of the order in which the checks add
        ' conflicts: 0113 at hour 10, 0482 at hour 11, 0481 at hour 12.
        Assert.Equal({"BCC-0113 " & hour.ToString("yyyyMMddHH"), "BCC-0482 " & hour.AddHours(1).ToString("yyyyMMddHH"), "BCC-0481 " & hour.AddHours(2).ToString("yyyyMMddHH")},
                     conflicts.OrderBy(Function(c) c.TStamp).Select(Function(c) c.SourceLocation & " " & c.TStamp.ToString("yyyyMMddHH")).ToArray())
        ' First() takes the collection's own, unsorted order and expects the hour 10 conflict
        ' there.
        Dim outOfRange As OneConflict = conflicts.First()
        ' The text names the item, the value read (600) and the span (500).
        Assert.Equal("1.SO2PPM.VMC (600) is greater than the full-scale high range (500).", outOfRange.Desc)
        Assert.Equal(ConflictSeverity.OnlineWarning, outOfRange.Severity)
    End Sub

    <Fact>
    Public Sub MIDAndCIDOfThePlansSO2SystemPassTheirCheck()
        ' SO2PPM.MID and SO2PPM.CID name system 100 and its analyzer A01 every hour.
        Dim records As New BreezeHourlyConfigDictionary
        Dim raw As New DPADictionary
        ' Each tuple pairs a parameter with the constant string its record names and its series
        ' holds in every hour.
        For Each item In {(BreezeHourlyParameterEnum.SO2ppm_MID, "100"), (BreezeHourlyParameterEnum.SO2ppm_CID, "A01")}
            Dim rec As New BreezeHourlyConfigRecord(Key(item.Item1), item.Item2)
            records.Add(rec.ItemName, rec)
            ' A string series, because MID and CID hold IDs rather than numbers.
            Dim values As New DPA(Of String)("test", mQuarter, rec.ItemName)
            values.SetAllValues(item.Item2)
            raw.Add(values.Key, values)
        Next
        ' Unit 1 operates every hour, so the MID/CID pair is checked in every hour.
        Dim opTime As New DPANumeric(Of TermiteDecimal)("test", mQuarter, Key(BreezeHourlyParameterEnum.Unit_Time))
        opTime.SetAllValues(New TermiteDecimal(1D))
        raw.Add(opTime.Key, opTime)
        Dim conflicts As ConflictCollection = Nothing

        Assert.True(ConflictChecksMain.FindHourlyConflicts(Nothing, mPlant.Plan, records, raw, mPlant.Root, Nothing, Nothing, conflicts))

        Assert.Empty(conflicts.Select(Function(c) c.SourceLocation & " " & c.Desc))
        ' The check also writes to the plant's message list, which is checked separately: neither
        ' BCC-0131 nor BCC-0139 may appear there.
        Assert.DoesNotContain(mPlant.Messages, Function(m) m.SourceLocation = "BCC-0131" OrElse m.SourceLocation = "BCC-0139")
    End Sub

    <Fact>
    Public Sub MIDAndCIDOfAUnitNotInThePlanDoNotAbortTheHourlyCheck()
        ' Unit 9 is not in the plan; its SO2PPM.MID and SO2PPM.CID name system 100 and analyzer A01.
        Dim records As New BreezeHourlyConfigDictionary, raw As New DPADictionary
        For Each item In {(BreezeHourlyParameterEnum.SO2ppm_MID, "100"), (BreezeHourlyParameterEnum.SO2ppm_CID, "A01")}
            ' The item names carry unit 9, which the plan lacks, instead of the unit 1 that Key
            ' gives.
            Dim rec As New BreezeHourlyConfigRecord(HourlyParameterFunctions.AssembleItemName(1234, "9", item.Item1), item.Item2)
            records.Add(rec.ItemName, rec)
            Dim values As New DPA(Of String)("test", mQuarter, rec.ItemName)
            values.SetAllValues(item.Item2)
            raw.Add(values.Key, values)
        Next
        Dim opTime As New DPANumeric(Of TermiteDecimal)("test", mQuarter, HourlyParameterFunctions.AssembleItemName(1234, "9", BreezeHourlyParameterEnum.Unit_Time))
        opTime.SetAllValues(New TermiteDecimal(1D))
        raw.Add(opTime.Key, opTime)

        ' A non-null collection shows that the run finished.
        Assert.NotNull(FindHourlyConflicts(records, raw))
        ' The unknown unit must show up as a BCC-0126 message, and BCC-0104 must not be logged.
        Assert.True(mPlant.HasMessage("BCC-0126", ""))
        Assert.False(mPlant.HasMessage("BCC-0104", ""))
    End Sub

    <Fact>
    Public Sub MIDCIDPairsOfAUnitAreCheckedInItsOwnOperatingHours()
        ' Unit 1 runs every hour and in one hour names SO2 analyzer A02, which is in no system;
        ' the common stack, whose CID record comes last, does not run.
        mPlant.Plan.FindUnit_("1").ComponentData.Add(New ComponentData With {.ComponentID = "A02", .ComponentTypeCode = ComponentTypeCodeType.SO2, .BasisCode = BasisCodeType.W})
        Dim records As New BreezeHourlyConfigDictionary, raw As New DPADictionary
        ' The third tuple gives the common stack CS001 a CID record naming A01, added after both
        ' unit 1 records.
        For Each item In {("1", BreezeHourlyParameterEnum.SO2ppm_MID, "100"), ("1", BreezeHourlyParameterEnum.SO2ppm_CID, "A01"), ("CS001", BreezeHourlyParameterEnum.SO2ppm_CID, "A01")}
            Dim rec As New BreezeHourlyConfigRecord(HourlyParameterFunctions.AssembleItemName(1234, item.Item1, item.Item2), item.Item3)
            records.Add(rec.ItemName, rec)
            Dim values As New DPA(Of String)("test", mQuarter, rec.ItemName)
            values.SetAllValues(item.Item3)
            raw.Add(values.Key, values)
        Next
        ' Unit 1 reads 1 in every hour and CS001 reads 0 in every hour.
        For Each usp In {("1", 1D), ("CS001", 0D)}
            Dim opTime As New DPANumeric(Of TermiteDecimal)("test", mQuarter, HourlyParameterFunctions.AssembleItemName(1234, usp.Item1, BreezeHourlyParameterEnum.Unit_Time))
            opTime.SetAllValues(New TermiteDecimal(usp.Item2))
            raw.Add(opTime.Key, opTime)
        Next
        Dim hour As Date = mQuarter.AddHours(20)
        ' Only hour 20 of unit 1 names A02; every other hour keeps the 100/A01 pair.
        raw.ItemOrNothing(Key(BreezeHourlyParameterEnum.SO2ppm_CID)).SetValue(hour, "A02")

        ' Exactly one BCC-0145 conflict, at hour 20: CS001 never operates, so its A01 hours raise
        ' nothing, and unit 1's other hours pass.
        Assert.Equal(hour, Assert.Single(FindHourlyConflicts(records, raw), Function(c) c.SourceLocation = "BCC-0145").TStamp)
    End Sub

    <Fact>
    Public Sub AMoistureCIDMustNameAMoistureSensor()
        ' Unit 1 has a load-level component A07 and no moisture sensor; MOISTURE.CID names A07.
        Dim planFile As String = System.IO.Path.Combine(mPlant.Root, "loadlevel.xml")
        System.IO.File.WriteAllText(planFile, "<?xml version=""1.0"" encoding=""utf-8""?><MonitoringPlan><ORISCode>1234</ORISCode><Version>1.2</Version>" &
            "<MonitoringLocationData><UnitID>1</UnitID><UnitData><NonLoadBasedIndicator>0</NonLoadBasedIndicator>" &
            "<ComponentData><ComponentID>A07</ComponentID><ComponentTypeCode>LOADLEVEL</ComponentTypeCode><SampleAcquisitionMethodCode>DAHS</SampleAcquisitionMethodCode></ComponentData>" &
            "</UnitData></MonitoringLocationData></MonitoringPlan>")
        ' Read through the wrapper, whose RawMP is passed to the check in place of the fixture's
        ' plan.
        Dim wrapper As New MonPlanWrapper()
        wrapper.ReadFromFile(planFile)
        Dim records As New BreezeHourlyConfigDictionary
        ' MOISTURE.CID names A07 in every hour.
        Dim rec As New BreezeHourlyConfigRecord(Key(BreezeHourlyParameterEnum.Moisture_CID), "A07")
        records.Add(rec.ItemName, rec)
        Dim raw As New DPADictionary
        Dim cids As New DPA(Of String)("test", mQuarter, rec.ItemName)
        cids.SetAllValues("A07")
        raw.Add(cids.Key, cids)
        Dim opTime As New DPANumeric(Of TermiteDecimal)("test", mQuarter, Key(BreezeHourlyParameterEnum.Unit_Time))
        opTime.SetAllValues(New TermiteDecimal(1D))
        raw.Add(opTime.Key, opTime)
        Dim conflicts As ConflictCollection = Nothing

        ' Unit 1 operates in every hour here as well.
        Assert.True(ConflictChecksMain.FindHourlyConflicts(Nothing, wrapper.RawMP, records, raw, mPlant.Root, Nothing, Nothing, conflicts))

        ' Exactly one conflict, naming A07's type and the item it was used for.
        Assert.Equal({"BCC-0136 Component A07 type is 'LOADLEVEL', but this is not appropriate for this parameter (1.MOISTURE.CID)."},
                     conflicts.Select(Function(c) c.SourceLocation & " " & c.Desc).ToArray())
    End Sub

    <Fact>
    Public Sub OutOfControlHoursWithValidSO2DataAreSerious()
        Dim records As New BreezeHourlyConfigDictionary
        ' The record's source is FROMCALDATA; its status series is built by hand below.
        Dim calStatusRec As New BreezeHourlyConfigRecord(Key(BreezeHourlyParameterEnum.SO2ppm_QACalStatusHighRange), "FROMCALDATA")
        records.Add(calStatusRec.ItemName, calStatusRec)
        Dim raw As New DPADictionary
        Dim opTime As New DPANumeric(Of TermiteDecimal)("test", mQuarter, Key(BreezeHourlyParameterEnum.Unit_Time))
        opTime.SetAllValues(New TermiteDecimal(1D))
        Dim so2 As New DPANumeric(Of TermiteDecimalMC)("test", mQuarter, Key(BreezeHourlyParameterEnum.SO2ppm_VMC))
        ' Valid SO2 in every hour, so each out-of-control hour also holds a valid value.
        so2.SetAllValues(New TermiteDecimalMC(100D, MCFunctions.MCEnum.MC_Normal))
        ' The cal status text as the data import writes it: out of control after an expired cal in
        ' a unit's first hours, after a failed cal, and a cal failing in the hour.
        Dim calStatus As New DPA(Of String)("test", mQuarter, calStatusRec.ItemName)
        ' Only hours 5, 6 and 7 carry text; every other hour of the series stays null and raises
        ' nothing.
        calStatus.SetValue(mQuarter.AddHours(5), "OOC-expired-noSGP")
        calStatus.SetValue(mQuarter.AddHours(6), "OOC-failed")
        calStatus.SetValue(mQuarter.AddHours(7), "07:05-07:12 Fail")
        ' All three series go into raw, while the cal status record is the only config record.
        For Each dpa As IDPA In {opTime, so2, calStatus}
            raw.Add(dpa.Key, dpa)
        Next
        Dim conflicts As ConflictCollection = Nothing

        Assert.True(ConflictChecksMain.FindHourlyConflicts(Nothing, mPlant.Plan, records, raw, mPlant.Root, Nothing, Nothing, conflicts))

        ' The collection is compared unsorted, so its order counts: two conflicts at 05, two at 06
        ' and one at 07, each followed by its severity.
        Assert.Equal({"BCC-0225 05 Serious", "BCC-0234 05 Info", "BCC-0226 06 Serious", "BCC-0227 06 Info", "BCC-0222 07 OnlineWarning"},
                     conflicts.Select(Function(c) c.SourceLocation & " " & c.TStamp.ToString("HH") & " " & c.Severity.ToString()).ToArray())
    End Sub

    <Fact>
    Public Sub UnitSettingsOutsideTheirRangesAreFound()
        Dim records As New BreezeHourlyConfigDictionary, raw As New DPADictionary
        ' Unit 1 operates every hour, so each value below is checked in every hour.
        AddRecord(records, raw, BreezeHourlyParameterEnum.Unit_Time, "1")
        ' Each pair is a unit item and the constant its record reads; the two blank ones get
        ' series from AddRecord with every hour null.
        For Each item In {(BreezeHourlyParameterEnum.Unit_FcFactor, "2500"), (BreezeHourlyParameterEnum.Unit_Bin, "12"), (BreezeHourlyParameterEnum.Unit_SO2Bypass, ""),
                          (BreezeHourlyParameterEnum.Unit_MATSLoad, ""), (BreezeHourlyParameterEnum.Unit_HIRate, "0.05"), (BreezeHourlyParameterEnum.Unit_HIRateFormulaID, "F99"),
                          (BreezeHourlyParameterEnum.Unit_Fuel, "XYZ"), (BreezeHourlyParameterEnum.SO2ppm_Bias, "0.9")}
            AddRecord(records, raw, item.Item1, item.Item2)
        Next

        ' Distinct leaves one entry per location however many hours raised it; Superset then
        ' requires each of the eight locations listed below to be among them, and other locations
        ' may appear as well, with some locations being one string that names two codes, such as
        ' "BCC-0154, BCC-0175".
        Dim found As IEnumerable(Of String) = FindHourlyConflicts(records, raw).Select(Function(c) c.SourceLocation).Distinct()

        ' The unit Fc-factor, bin, SO2 bypass flag, MATS load, heat input rate, its formula and the
        ' fuel code of unit 1, and the SO2 bias factor.
        Assert.Superset(New HashSet(Of String)({"BCC-0154, BCC-0175", "BCC-0203", "BCC-0156, BCC-0176", "BCC-0445", "BCC-0153, BCC-0193", "BCC-0198", "BCC-0207", "BCC-0004"}),
                      New HashSet(Of String)(found))
    End Sub

    <Fact>
    Public Sub GasDataIsCheckedAgainstTheGasOpTime()
        ' Natural gas burns every hour but one; its flow reads 0 scfh and its Fd-factor 9500.
        Dim records As New BreezeHourlyConfigDictionary, raw As New DPADictionary
        ' Unit 1 operates every hour.
        AddRecord(records, raw, BreezeHourlyParameterEnum.Unit_Time, "1")
        Dim hour As Date = mQuarter.AddHours(30)
        ' Gas burns every hour except hour 30, whose value is overwritten with 0.
        AddRecord(records, raw, BreezeHourlyParameterEnum.Gas_Time, "1", "PNG").SetValue(hour, New TermiteDecimal(0D))
        AddRecord(records, raw, BreezeHourlyParameterEnum.Gas_FlowVMC, "0", "PNG")
        AddRecord(records, raw, BreezeHourlyParameterEnum.Gas_FdFactor, "9500", "PNG")

        Dim conflicts As ConflictCollection = FindHourlyConflicts(records, raw)

        ' A Serious conflict with this location must be present; the flow of 0 and the Fd-factor
        ' of 9500 hold in every hour.
        Assert.Contains(conflicts, Function(c) c.SourceLocation = "BCC-0152, BCC-0017" AndAlso c.Severity = ConflictSeverity.Serious)
        Assert.Contains(conflicts, Function(c) c.SourceLocation = "BCC-0154, BCC-0010")
        ' Exactly one BCC-0100, at hour 30, the only hour in which the unit runs and the gas does
        ' not burn.
        Assert.Equal(hour, Assert.Single(conflicts, Function(c) c.SourceLocation = "BCC-0100").TStamp)
    End Sub

    <Fact>
    Public Sub GasGCVOutsideItsExpectedRangeIsFound()
        ' Unit 1's heat input by Appendix D from a natural gas flowmeter (system 200); the gas burns
        ' every hour at 80000 Btu/100 scf, below the 90000 expected of it.
        Dim unit As UnitData = mPlant.Plan.FindUnit_("1")
        ' An AD heat input method from 2019-01-01, hour 0, so it is in force for the whole 2020
        ' quarter.
        unit.MonitoringMethodData.Add(New MonitoringMethodData With {.ParameterCode = MethodParameterCodeType.HI, .MonitoringMethodCode = MethodCodeType.AD, .BeginDate = New Date(2019, 1, 1), .BeginHour = "0"})
        ' Primary gas system 200 for natural gas from the same time; the MID series below names it
        ' in every hour.
        unit.MonitoringSystemData.Add(New MonitoringSystemData With {.MonitoringSystemID = "200", .SystemTypeCode = SystemTypeCodeType.GAS, .SystemDesignationCode = SystemDesignationCodeType.P,
                                                                     .FuelCode = SystemFuelCodeType.PNG, .BeginDate = "2019-01-01", .BeginHour = "0"})
        Dim records As New BreezeHourlyConfigDictionary, raw As New DPADictionary
        AddRecord(records, raw, BreezeHourlyParameterEnum.Unit_Time, "1")
        AddRecord(records, raw, BreezeHourlyParameterEnum.Gas_Time, "1", "PNG")
        AddRecord(records, raw, BreezeHourlyParameterEnum.Gas_MID, "200", "PNG")
        AddRecord(records, raw, BreezeHourlyParameterEnum.Gas_FlowVMC, "1500", "PNG")
        ' 80000 lies below the 90000 lower bound quoted in the expected text.
        AddRecord(records, raw, BreezeHourlyParameterEnum.Gas_GCV, "80000", "PNG")

        Dim conflicts As ConflictCollection = FindHourlyConflicts(records, raw)

        ' First takes the earliest such conflict in the collection; only its text is checked.
        Dim low As OneConflict = conflicts.First(Function(c) c.SourceLocation = "BCC-0153, BCC-0032")
        Assert.Equal("1.GAS(PNG).GCV (80000) is less than the expected range (90000-110000 btu/100scf).", low.Desc)
        ' With the MID configured, the plant's messages must not include BCC-0104.
        Assert.False(mPlant.HasMessage("BCC-0104", ""))
    End Sub

    <Fact>
    Public Sub AnOilDensitySourceCodeOutsideTheOilCodesIsNamedSo()
        ' Diesel burns every hour; its density source of data reads 0, a gas sampling code.
        Dim records As New BreezeHourlyConfigDictionary, raw As New DPADictionary
        AddRecord(records, raw, BreezeHourlyParameterEnum.Unit_Time, "1")
        AddRecord(records, raw, BreezeHourlyParameterEnum.Oil_Time, "1", "DSL")
        ' A density source of 0 lies outside the allowed codes listed in the expected text.
        AddRecord(records, raw, BreezeHourlyParameterEnum.Oil_DensitySource, "0", "DSL")

        Dim conflicts As ConflictCollection = FindHourlyConflicts(records, raw)

        ' Single requires exactly one BCC-0078 conflict.
        Assert.Equal("1.OIL(DSL).DENSITYSOURCE is not one of the allowed Source Of Data codes (1,2,5,6,7,8).",
                     Assert.Single(conflicts, Function(c) c.SourceLocation = "BCC-0078").Desc)
    End Sub

    <Fact>
    Public Sub MATSStartupCodeInAnOfflineHourIsFound()
        Dim records As New BreezeHourlyConfigDictionary, raw As New DPADictionary
        Dim hour As Date = mQuarter.AddHours(7)
        ' Unit 1 operates every hour except hour 7.
        AddRecord(records, raw, BreezeHourlyParameterEnum.Unit_Time, "1").SetValue(hour, New TermiteDecimal(0D))
        ' The enum value is written as text, so the flag reads startup in every hour, and only
        ' hour 7, the offline one, is expected to conflict.
        AddRecord(records, raw, BreezeHourlyParameterEnum.Unit_MATSSUSDFlag, CStr(PCFunctions.PCEnum.PC_Startup))

        Dim conflicts As ConflictCollection
        ' The fixture's DI wrapper stays open while the check runs and is disposed when it
        ' returns.
        Using di As DIWrapper = mPlant.OpenDI()
            conflicts = FindHourlyConflicts(records, raw, di)
        End Using

        ' Exactly one BCC-0438, at hour 7.
        Assert.Equal(hour, Assert.Single(conflicts, Function(c) c.SourceLocation = "BCC-0438").TStamp)
    End Sub

    <Fact>
    Public Sub LikeKindAnalyzerHoursAreReported()
        Dim records As New BreezeHourlyConfigDictionary, raw As New DPADictionary
        AddRecord(records, raw, BreezeHourlyParameterEnum.Unit_Time, "1")
        ' Unit 1's SO2 CID names A01 in every hour.
        AddRecord(records, raw, BreezeHourlyParameterEnum.SO2ppm_CID, "A01")
        ' A like-kind period replacing A01 with A09 on unit 1 from hour 5 to hour 6, both ends
        ' included.
        Dim period As New Lantarel.Breeze.General.BreezeConfigFacilityUnitLKAnalyzerUsagePeriod With {
            .OriginalCID = "A01", .LikeKindCID = "A09", .UnitStackID = "1", .FirstDateHour = mQuarter.AddHours(5), .LastDateHour = mQuarter.AddHours(6)}

        Dim conflicts As ConflictCollection = FindHourlyConflicts(records, raw, Nothing, {period})

        ' Both hours of the period are reported while the unit runs.
        Assert.Equal({mQuarter.AddHours(5), mQuarter.AddHours(6)}, conflicts.Where(Function(c) c.SourceLocation = "BCC-0304").Select(Function(c) c.TStamp).ToArray())
    End Sub

    <Fact>
    Public Sub LikeKindAnalyzerHoursWhileTheUnitIsOfflineAreNotReported()
        Dim records As New BreezeHourlyConfigDictionary, raw As New DPADictionary
        ' Hour 6, the second hour of the period, is offline.
        AddRecord(records, raw, BreezeHourlyParameterEnum.Unit_Time, "1").SetValue(mQuarter.AddHours(6), New TermiteDecimal(0D))
        AddRecord(records, raw, BreezeHourlyParameterEnum.SO2ppm_CID, "A01")
        Dim period As New Lantarel.Breeze.General.BreezeConfigFacilityUnitLKAnalyzerUsagePeriod With {
            .OriginalCID = "A01", .LikeKindCID = "A09", .UnitStackID = "1", .FirstDateHour = mQuarter.AddHours(5), .LastDateHour = mQuarter.AddHours(6)}

        Dim conflicts As ConflictCollection = FindHourlyConflicts(records, raw, Nothing, {period})

        ' Only hour 5 remains, the hour in which the unit ran.
        Assert.Equal({mQuarter.AddHours(5)}, conflicts.Where(Function(c) c.SourceLocation = "BCC-0304").Select(Function(c) c.TStamp).ToArray())
    End Sub

    <Fact>
    Public Sub SteadyValuesOfAQuarterTheUnitDidNotRunRaiseNoConflict()
        ' Unit 1 is offline all quarter; its heat input rate reads 0, its SO2 bypass flag and SO2
        ' bias factor are blank.
        Dim records As New BreezeHourlyConfigDictionary, raw As New DPADictionary
        ' Operating time is 0 in every hour.
        AddRecord(records, raw, BreezeHourlyParameterEnum.Unit_Time, "0")
        ' Heat input rate is 0 in every hour, and the bypass flag and bias are blank, so they are
        ' null in every hour.
        For Each item In {(BreezeHourlyParameterEnum.Unit_HIRate, "0"), (BreezeHourlyParameterEnum.Unit_SO2Bypass, ""), (BreezeHourlyParameterEnum.SO2ppm_Bias, "")}
            AddRecord(records, raw, item.Item1, item.Item2)
        Next

        ' No conflict of any kind may come back.
        Assert.Empty(FindHourlyConflicts(records, raw).Select(Function(c) c.SourceLocation & " " & c.Desc))
    End Sub

    <Fact>
    Public Sub MissingCompanionDataDoesNotAbortTheHourlyCheck()
        ' Diesel of unit 1 is metered by system 200, but no MID is configured; the NOx backup and
        ' the unmonitored bypass stack status have records but no hourly data or span record.
        Dim unit As UnitData = mPlant.Plan.FindUnit_("1")
        ' The AD heat input method from 2019, as in the gas test.
        unit.MonitoringMethodData.Add(New MonitoringMethodData With {.ParameterCode = MethodParameterCodeType.HI, .MonitoringMethodCode = MethodCodeType.AD, .BeginDate = New Date(2019, 1, 1), .BeginHour = "0"})
        ' Primary diesel system 200; no OIL MID record is added for it.
        unit.MonitoringSystemData.Add(New MonitoringSystemData With {.MonitoringSystemID = "200", .SystemTypeCode = SystemTypeCodeType.OILV, .SystemDesignationCode = SystemDesignationCodeType.P,
                                                                     .FuelCode = SystemFuelCodeType.DSL, .BeginDate = "2019-01-01", .BeginHour = "0"})
        Dim records As New BreezeHourlyConfigDictionary, raw As New DPADictionary
        AddRecord(records, raw, BreezeHourlyParameterEnum.Unit_Time, "1")
        AddRecord(records, raw, BreezeHourlyParameterEnum.Oil_Time, "1", "DSL")
        ' Diesel GCV is 19000 in every hour.
        AddRecord(records, raw, BreezeHourlyParameterEnum.Oil_GCV, "19000", "DSL")
        ' Three records built without AddRecord: NOx VMC, the NOx backup (PB) VMC and the bypass
        ' stack status.
        For Each rec As BreezeHourlyConfigRecord In {New BreezeHourlyConfigRecord(Key(BreezeHourlyParameterEnum.NOxppm_VMC), "1-405-2-00-02"),
                                                    New BreezeHourlyConfigRecord(Key(BreezeHourlyParameterEnum.NOxppm_PB_VMC), "1-405-2-00-04"),
                                                    New BreezeHourlyConfigRecord(Key(BreezeHourlyParameterEnum.PercentLoad_BypassStackStatus), "0")}
            records.Add(rec.ItemName, rec)
        Next
        ' Only two of the three records get series in raw, both empty; the backup NOx record has
        ' no series at all.
        raw.Add(Key(BreezeHourlyParameterEnum.NOxppm_VMC), New DPANumeric(Of TermiteDecimalMC)("test", mQuarter, Key(BreezeHourlyParameterEnum.NOxppm_VMC)))
        raw.Add(Key(BreezeHourlyParameterEnum.PercentLoad_BypassStackStatus), New DPANumeric(Of TermiteDecimal)("test", mQuarter, Key(BreezeHourlyParameterEnum.PercentLoad_BypassStackStatus)))

        Dim conflicts As ConflictCollection = FindHourlyConflicts(records, raw)

        ' The run completes despite the gaps.
        Assert.NotNull(conflicts)
        ' The gaps must show up as BCC-0007 and BCC-0483 messages in the plant's list.
        Assert.True(mPlant.HasMessage("BCC-0007", ""))
        Assert.True(mPlant.HasMessage("BCC-0483", ""))
    End Sub

    ''' <summary>
    ''' One daily cal of SO2 analyzer A01 in the host's data on the given day of February: online,
    ''' zero then upscale injection (reference 400, measured as given), with its upscale cylinder.
    ''' </summary>
    Private Shared Function DailyCal(ByVal id As Integer, ByVal day As Integer, ByVal upscaleMeasured As String, ByVal cylinderExpires As String) As String
        ' Each cal is at 08:00 on the given February day, for cSO2 and analyzer A01 on the HIGH
        ' range with span 500; with an expiry of 2020-02-09, for example, the cylinder has expired
        ' before a cal on the 10th.
        Return HostRows.DailyCal(id, New Date(2020, 2, day, 8, 0, 0), cSO2, "A01", "HIGH", "500", {"0", "2"}, {"400", upscaleMeasured}, "SO2,BALN", "ONLINE", cylinderExpires)
    End Function

    ''' <summary>
    ''' The quarter's cals read from the host and checked in the order the emissions program runs
    ''' the calibration checks.
    ''' </summary>
    Private Function FindCalConflicts() As CalConflictList
        Dim config As New BreezeHourlyConfigDictionary
        ' The high-range cal status item of unit 1, written out as a full item name, with source
        ' FROMCALDATA.
        Dim calStatus As New BreezeHourlyConfigRecord("001234.1.SO2PPM.QACALSTATUSHIGHRANGE", "FROMCALDATA")
        config.Add(calStatus.ItemName, calStatus)
        Dim raw As New DPADictionary
        ' Unit 1 and the common stack CS001 both read 1 in every hour, giving the online status
        ' check operating time for every cal.
        For Each usp As String In {"1", "CS001"}
            Dim opTime As New DPANumeric(Of TermiteDecimal)("test", mQuarter, HourlyParameterFunctions.AssembleItemName(1234, usp, BreezeHourlyParameterEnum.Unit_Time))
            opTime.SetAllValues(New TermiteDecimal(1D))
            raw.Add(opTime.Key, opTime)
        Next
        Dim rawCalData As List(Of IDailyQAData)
        Using di As DIWrapper = mPlant.OpenDI()
            ' The cals are read from the fixture's host data through the DI wrapper, which is
            ' disposed as soon as the read is done.
            rawCalData = CalData.GetRawDailyQADataForQuarter(mPlant.Plan, di, config, mQuarter)
        End Using
        Dim mp As MonitoringPlan = mPlant.Plan
        Dim calConflicts As New CalConflictList
        Dim allOK As Boolean = True
        ' And, unlike AndAlso, always evaluates both sides, so every check runs and adds its
        ' conflicts even after an earlier one has returned False.
        allOK = allOK And CalibrationChecks.CIDCheck_Run(mp, Nothing, rawCalData, calConflicts)
        allOK = allOK And CalibrationChecks.DuplicateCheck_Run(rawCalData, calConflicts)
        allOK = allOK And CalibrationChecks.OnlineStatusCheck_Run(mp, mQuarter, rawCalData, raw, calConflicts)
        allOK = allOK And CalibrationChecks.InstrumentSpanCheck_Run(mp, rawCalData, calConflicts)
        allOK = allOK And CalibrationChecks.ReferenceGasCheck_Run(mp, rawCalData, calConflicts)
        allOK = allOK And CalibrationChecks.GasLevelCheck_Run(mp, rawCalData, calConflicts)
        allOK = allOK And CalibrationChecks.MeasuredResponseCheck_Run(rawCalData, calConflicts)
        allOK = allOK And CalibrationChecks.FailedCalibrationCheck_Run(mp, rawCalData, calConflicts)
        allOK = allOK And CalibrationChecks.IncompleteCalibrationCheck_Run(rawCalData, calConflicts)
        allOK = allOK And CalibrationChecks.InjectionTimesCheck_Run(rawCalData, calConflicts)
        allOK = allOK And CalibrationChecks.CylinderIDCheck_Run(rawCalData, calConflicts)
        allOK = allOK And CalibrationChecks.CylinderVendorCheck_Run(rawCalData, calConflicts)
        allOK = allOK And CalibrationChecks.CylinderGasCodeCheck_Run(rawCalData, calConflicts)
        allOK = allOK And CalibrationChecks.CylinderExpirationCheck_Run(rawCalData, calConflicts)
        allOK = allOK And CalibrationChecks.CylinderDuplicateCheck_Run(rawCalData, calConflicts)
        ' Each check must return True even when it adds conflicts, as happens in the second run of
        ' the test below.
        Assert.True(allOK)
        ' Both rows written to the dailyqa table must come back as cals.
        Assert.Equal(2, rawCalData.Count)
        Return calConflicts
    End Function

    <Fact>
    Public Sub CalibrationConflictsAreFoundInTheQuartersCals()
        ' The SO2 cal parameter is listed with Lists=75Cal in the params table before any cal rows
        ' are written.
        mPlant.WriteTable("params", Row("PID=" & cSO2, "Name=SO2 Cal", "Lists=75Cal"))
        ' Upscale readings of 405 and 402 against the 400 reference, with the cylinder good until
        ' 2022: the baseline, which raises no conflicts.
        mPlant.WriteTable("dailyqa", DailyCal(1, 10, "405", "2022-01-01"), DailyCal(2, 11, "402", "2022-01-01"))
        Dim conflicts As CalConflictList = FindCalConflicts()
        Assert.Empty(conflicts.Select(Function(c) c.SourceLocation & " " & c.Desc))

        ' The first cal's cylinder expired before it; the second one's upscale response is 40 off.
        mPlant.WriteTable("dailyqa", DailyCal(1, 10, "405", "2020-02-09"), DailyCal(2, 11, "440", "2022-01-01"))
        ' The table now holds an expiry of 2020-02-09, before the cal on the 10th, and a reading
        ' of 440 on the 11th, 40 above the 400 reference; Assert.Equal below compares in sequence,
        ' so the order of the conflicts is part of the test.
        conflicts = FindCalConflicts()
        ' The one cylinder now shows two expiration dates, which both cals are told of.
        Assert.Equal({"BCC-0403 11", "BCC-0424 10", "BCC-0425 10", "BCC-0425 11"}, conflicts.Select(Function(c) c.SourceLocation & " " & c.TestSummary.SummaryTime.Day).ToArray())
        ' The upscale conflict lists one affected entry, the upscale injection.
        Assert.Equal(CalAffectedEntry.UpscaleFail, Assert.Single(conflicts(0).AffectedEntries))
        ' conflicts(1), the expiry conflict of the 10th, has Warning severity.
        Assert.Equal(CalConflictSeverity.Warning, conflicts(1).Severity)
    End Sub

    <Fact>
    Public Sub ABlankOilMIDIsOnlyInfoForAnIgnitionOnlyFuel()
        ' Unit 1 burns diesel for ignition only, with no oil system; OIL(DSL).MID is blank.
        mPlant.Plan.FindUnit_("1").UnitFuelData.Add(New UnitFuelData With {.FuelCode = UnitFuelCodeType.DSL, .IndicatorCode = IndicatorCodeType.I, .BeginDate = New Date(2019, 1, 1)})
        Dim records As New BreezeHourlyConfigDictionary, raw As New DPADictionary
        AddRecord(records, raw, BreezeHourlyParameterEnum.Unit_Time, "1")
        ' A blank source, with an empty string series added below, so every hour is null.
        Dim rec As New BreezeHourlyConfigRecord(Key(BreezeHourlyParameterEnum.Oil_MID, "DSL"), "")
        records.Add(rec.ItemName, rec)
        raw.Add(rec.ItemName, New DPA(Of String)("test", mQuarter, rec.ItemName))

        Dim conflicts As ConflictCollection = FindHourlyConflicts(records, raw)

        ' Only BCC-012x locations and BCC-0313 are compared: the blank MID must raise BCC-0313 at
        ' Info severity and none of the BCC-012x.
        Assert.Equal({"BCC-0313 Info"}, conflicts.Where(Function(c) c.SourceLocation.StartsWith("BCC-012") OrElse c.SourceLocation = "BCC-0313") _
                                                 .Select(Function(c) c.SourceLocation & " " & c.Severity.ToString()).ToArray())
    End Sub

    <Fact>
    Public Sub AnOfflineCalOfAWetAndDryO2AnalyzerBesideAnotherAnalyzerIsFound()
        ' Unit 1 runs every hour; its SO2 CID series names A01, its O2 dry series holds no
        ' component IDs and its O2 wet series names O01, an O2 analyzer on a wet and dry basis.
        mPlant.Plan.FindUnit_("1").ComponentData.Add(New ComponentData With {.ComponentID = "O01", .ComponentTypeCode = ComponentTypeCodeType.O2, .BasisCode = BasisCodeType.B})
        Dim raw As New DPADictionary
        Dim opTime As New DPANumeric(Of TermiteDecimal)("test", mQuarter, Key(BreezeHourlyParameterEnum.Unit_Time))
        opTime.SetAllValues(New TermiteDecimal(1D))
        raw.Add(opTime.Key, opTime)
        ' The O2 dry series is present but empty.
        raw.Add(Key(BreezeHourlyParameterEnum.O2CNC), New DPANumeric(Of TermiteDecimal)("test", mQuarter, Key(BreezeHourlyParameterEnum.O2CNC)))
        ' SO2CNC names A01 and O2WCNC names O01 in every hour.
        For Each item In {(BreezeHourlyParameterEnum.SO2CNC, "A01"), (BreezeHourlyParameterEnum.O2WCNC, "O01")}
            Dim cids As New DPA(Of String)("test", mQuarter, Key(item.Item1))
            cids.SetAllValues(item.Item2)
            raw.Add(cids.Key, cids)
        Next
        ' A cal record with ID 1 for O01 at 08:00 on 10 February, marked offline.
        Dim zero As New Lantarel.Common.CedarAxBridge.CalRecord(1) With {.TStamp = New Date(2020, 2, 10, 8, 0, 0), .CID = "O01", .OnlineStatus = Lantarel.Common.CedarAxBridge.CalOnlineStatus.Offline}
        ' Wrapped as raw daily QA data of unit 1 for O2.
        Dim cal As New CalData.RawAccessDBDailyQAData("1", "O2", zero, ComponentTypeCodeType.O2, Nothing)
        Dim conflicts As New CalConflictList

        ' Only the online status check runs here, on the single cal, and its Boolean result is not
        ' checked.
        CalibrationChecks.OnlineStatusCheck_Run(mPlant.Plan, mQuarter, New List(Of IDailyQAData)({cal}), raw, conflicts)

        ' Exactly these two locations, in this order.
        Assert.Equal({"BCC-0354", "BCC-0355"}, conflicts.Select(Function(c) c.SourceLocation).ToArray())
    End Sub

    <Fact>
    Public Sub TheBypassStackCheckRunsAfterAUnitWithoutOperatingTime()
        ' Unit 1 has a NOx bypass stack and its NOx analyzer N01 in main system 300, whose monitor
        ' code is down all quarter; a cal of N01 is online. The common stack has no operating time.
        Dim unit As UnitData = mPlant.Plan.FindUnit_("1")
        ' N01 is a NOx component with no basis set.
        unit.ComponentData.Add(New ComponentData With {.ComponentID = "N01", .ComponentTypeCode = ComponentTypeCodeType.NOX})
        ' Primary NOx system 300 holds N01 from 2019.
        Dim main As New MonitoringSystemData With {.MonitoringSystemID = "300", .SystemTypeCode = SystemTypeCodeType.NOX, .SystemDesignationCode = SystemDesignationCodeType.P, .BeginDate = "2019-01-01", .BeginHour = "0"}
        main.MonitoringSystemComponentData.Add(New MonitoringSystemComponentData With {.ComponentID = "N01", .BeginDate = "2019-01-01", .BeginHour = "0"})
        unit.MonitoringSystemData.Add(main)
        ' A second NOx system, 301, with designation PB and no components.
        unit.MonitoringSystemData.Add(New MonitoringSystemData With {.MonitoringSystemID = "301", .SystemTypeCode = SystemTypeCodeType.NOX, .SystemDesignationCode = SystemDesignationCodeType.PB, .BeginDate = "2019-01-01", .BeginHour = "0"})
        Dim raw As New DPADictionary
        Dim opTime As New DPANumeric(Of TermiteDecimal)("test", mQuarter, Key(BreezeHourlyParameterEnum.Unit_Time))
        opTime.SetAllValues(New TermiteDecimal(1D))
        Dim mc As New DPANumeric(Of TermiteDecimalMC)("test", mQuarter, Key(BreezeHourlyParameterEnum.NOXM))
        ' The NOx monitor code reads process down in every hour, with a value of 0.
        mc.SetAllValues(New TermiteDecimalMC(0D, MCFunctions.MCEnum.MC_ProcessDown))
        ' Only unit 1 has operating time; CS001 has none in raw.
        raw.Add(opTime.Key, opTime)
        raw.Add(mc.Key, mc)
        ' The cal of N01 at 08:00 on 10 February is online.
        Dim zero As New Lantarel.Common.CedarAxBridge.CalRecord(1) With {.TStamp = New Date(2020, 2, 10, 8, 0, 0), .CID = "N01", .OnlineStatus = Lantarel.Common.CedarAxBridge.CalOnlineStatus.Online}
        Dim cal As New CalData.RawAccessDBDailyQAData("1", "NOX", zero, ComponentTypeCodeType.NOX, Nothing)
        Dim conflicts As New CalConflictList

        ' Here the check returns False, unlike in FindCalConflicts, where every check must return
        ' True.
        Assert.False(CalibrationChecks.OnlineStatusCheck_Run(mPlant.Plan, mQuarter, New List(Of IDailyQAData)({cal}), raw, conflicts))

        ' Both bypass stack conflicts are still added, in this order, even though the common stack
        ' has no operating time.
        Assert.Equal({"BCC-0453", "BCC-0454"}, conflicts.Select(Function(c) c.SourceLocation).ToArray())
    End Sub

End Class
