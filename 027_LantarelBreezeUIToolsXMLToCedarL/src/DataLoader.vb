Imports Lantarel.Common.CedarAxBridge
Imports Lantarel.Common.General
Imports Lantarel.Breeze.XmlEmissions
Imports Lantarel.Breeze.XmlQACert

''' <summary>
''' Loads the hourly values and the daily calibrations of one unit or stack (USPID) from an ECMPS
''' emissions file into CeDAR, for the items the caller gave a PID through Init and for each row
''' of CalItems. Hourly values are written through the DI; daily calibrations become QA tests on
''' a version 5 host and rows of the Calibration table of the data database on a version 4 host.
''' </summary>
Public Class DataLoader

    Public Enum CedarTargetVersionEnum
        Cedar4
        Cedar5
    End Enum

    ''' <summary>
    ''' One hourly item of the file and the PID it goes to. Factor 0 means the values are written
    ''' as they are; any other factor multiplies each value.
    ''' </summary>
    Public Class OneParamInfo
        Public Label As String
        Public PID As Integer
        Public Factor As Decimal
        Public IsEnabled As Boolean
        Friend ReadOnly ValueOf As Func(Of HourlyOperatingData, Decimal?)

        Friend Sub New(ByVal valueOf As Func(Of HourlyOperatingData, Decimal?))
            Me.ValueOf = valueOf
        End Sub

        Public Sub Init(ByVal label As String, ByVal pid As Integer, ByVal factor As Decimal)
            Me.Label = label
            Me.PID = pid
            Me.Factor = factor
            Me.IsEnabled = True
        End Sub
    End Class

    ''' <summary>
    ''' One row of the daily cal checks: the daily calibrations of a component and span scale go to
    ''' its zero and upscale cal PIDs. C5MinutesToAdd is 0 unless the target is Cedar 5.
    ''' </summary>
    Public Class OneCalItem
        Public ReadOnly Property CID As String
        Public ReadOnly Property SpanScale As String
        Public ReadOnly Property InstSpan As Decimal
        Public ReadOnly Property AllowableDrift As Decimal
        Public ReadOnly Property ZeroPID As Integer
        Public ReadOnly Property UpscalePID As Integer
        Public ReadOnly Property C5MinutesToAdd As Integer

        Public Sub New(ByVal cid As String, ByVal spanScale As String, ByVal instSpan As Decimal, ByVal allowableDrift As Decimal,
                       ByVal zeroPID As Integer, ByVal upscalePID As Integer, ByVal c5MinutesToAdd As Integer, ByVal isC5 As Boolean)
            Me.CID = cid
            Me.SpanScale = spanScale
            Me.InstSpan = instSpan
            Me.AllowableDrift = allowableDrift
            Me.ZeroPID = zeroPID
            Me.UpscalePID = upscalePID
            Me.C5MinutesToAdd = If(isC5, c5MinutesToAdd, 0)
        End Sub
    End Class

    Public CedarVersionToTarget As CedarTargetVersionEnum
    Public Cedar4ConfigDB As String
    Public Cedar4DataDB As String
    Public Cedar4UserDB As String
    Public Cedar5SiteID As String
    Public Cedar5ConfigDBConnectionString As String
    Public Cedar5DataDBConnectionString As String
    ''' <summary>
    ''' Kept with the other Cedar 5 settings; the DI does all the writing and does not take it.
    ''' </summary>
    Public Cedar5DataDBDotNetConnectionString As String

    Public XMLFilename As String
    Public USPID As String
    Public ADFuelCode As String

    Public ReadOnly SO2Info As New OneParamInfo(Function(h) MonitorValue(h, MonitorHourlyParameterCodeType.SO2C))
    Public ReadOnly NOxInfo As New OneParamInfo(Function(h) MonitorValue(h, MonitorHourlyParameterCodeType.NOXC))
    Public ReadOnly CO2Info As New OneParamInfo(Function(h) MonitorValue(h, MonitorHourlyParameterCodeType.CO2C))
    Public ReadOnly O2DryInfo As New OneParamInfo(Function(h) MonitorValue(h, MonitorHourlyParameterCodeType.O2C, MoistureBasisType.D))
    Public ReadOnly O2WetInfo As New OneParamInfo(Function(h) MonitorValue(h, MonitorHourlyParameterCodeType.O2C, MoistureBasisType.W))
    ' Moisture is measured or, more often, derived.
    Public ReadOnly MoistureInfo As New OneParamInfo(Function(h) If(MonitorValue(h, MonitorHourlyParameterCodeType.H2O),
        h.DerivedHourlyValueData.Where(Function(d) d.ParameterCode = DerivedHourlyParameterCodeType.H2O).Select(Function(d) d.UnadjustedHourlyValue_).FirstOrDefault()))
    Public ReadOnly StackFlowInfo As New OneParamInfo(Function(h) MonitorValue(h, MonitorHourlyParameterCodeType.FLOW))
    Public ReadOnly UnitLoadInfo As New OneParamInfo(Function(h) h.HourLoad_)
    Public ReadOnly UnitOpTimeInfo As New OneParamInfo(Function(h) h.OperatingTime_)
    Public ReadOnly ADFuelOpTimeInfo As OneParamInfo
    Public ReadOnly ADFuelVolFlowInfo As OneParamInfo
    Public ReadOnly ADFuelMassFlowInfo As OneParamInfo
    Public ReadOnly ADFuelGCVInfo As OneParamInfo
    Public ReadOnly ADFuelDensityInfo As OneParamInfo

    Public ReadOnly CalItems As New List(Of OneCalItem)

    Public Sub New()
        ' The fuel items read the fuel named by ADFuelCode at load time.
        ADFuelOpTimeInfo = New OneParamInfo(Function(h) FuelFlows(h).Select(Function(f) f.FuelUsageTime_).FirstOrDefault())
        ADFuelVolFlowInfo = New OneParamInfo(Function(h) FuelFlows(h).Select(Function(f) f.VolumetricFlowRate_).FirstOrDefault())
        ADFuelMassFlowInfo = New OneParamInfo(Function(h) FuelFlows(h).Select(Function(f) f.MassFlowRate_).FirstOrDefault())
        ADFuelGCVInfo = New OneParamInfo(Function(h) FuelParameter(h, HourlyParameterFuelFlowParameterCodeType.GCV))
        ADFuelDensityInfo = New OneParamInfo(Function(h) FuelParameter(h, HourlyParameterFuelFlowParameterCodeType.DENSOIL))
    End Sub

    Private Function ParamInfos() As OneParamInfo()
        Return {SO2Info, NOxInfo, CO2Info, O2DryInfo, O2WetInfo, MoistureInfo, StackFlowInfo, UnitLoadInfo, UnitOpTimeInfo,
                ADFuelOpTimeInfo, ADFuelVolFlowInfo, ADFuelMassFlowInfo, ADFuelGCVInfo, ADFuelDensityInfo}
    End Function

#Region "Reading the file"

    Private Shared Function MonitorValue(ByVal h As HourlyOperatingData, ByVal code As MonitorHourlyParameterCodeType, Optional ByVal basis As MoistureBasisType? = Nothing) As Decimal?
        Return h.MonitorHourlyValueData.Where(Function(m) m.ParameterCode = code AndAlso (Not basis.HasValue OrElse m.MoistureBasis = basis.Value)) _
                                       .Select(Function(m) m.UnadjustedHourlyValue_).FirstOrDefault()
    End Function

    Private Function FuelFlows(ByVal h As HourlyOperatingData) As IEnumerable(Of HourlyFuelFlowData)
        Return h.HourlyFuelFlowData.Where(Function(f) String.Equals(f.FuelCode.ToString(), Trim(ADFuelCode), StringComparison.OrdinalIgnoreCase))
    End Function

    Private Function FuelParameter(ByVal h As HourlyOperatingData, ByVal code As HourlyParameterFuelFlowParameterCodeType) As Decimal?
        Return FuelFlows(h).SelectMany(Function(f) f.HourlyParameterFuelFlowData).Where(Function(p) p.ParameterCode = code) _
                           .Select(Function(p) p.ParameterValueForFuel).FirstOrDefault()
    End Function

    Private Function IsOurs(ByVal uspidInFile As String) As Boolean
        Return String.Equals(Trim(uspidInFile), Trim(USPID), StringComparison.OrdinalIgnoreCase)
    End Function

#End Region

    ''' <summary>
    ''' Reads XMLFilename and writes the chosen items of USPID into CeDAR. False when the file or
    ''' CeDAR can't be opened or a write fails; with raiseMsgs, each item's result is reported.
    ''' </summary>
    Public Function Load(ByVal raiseMsgs As Boolean) As Boolean
        Dim xml As New EmissionsWrapper
        If Not xml.ReadFromFile(XMLFilename, raiseMsgs) Then Return False

        Dim hours As List(Of HourlyOperatingData) = xml.RawEmissions.HourlyOperatingData.Where(Function(h) IsOurs(h.USPID)).ToList()
        Dim tests As List(Of DailyTestSummaryData) = xml.RawEmissions.DailyTestSummaryData.Where(
            Function(t) IsOurs(t.USPID) AndAlso t.TestTypeCode = TestTypeCodeType.DAYCAL).ToList()

        Using di As DIWrapper = OpenDI(raiseMsgs)
            If di Is Nothing Then Return False
            Dim ok As Boolean = True
            For Each info As OneParamInfo In ParamInfos()
                If info.IsEnabled Then ok = WriteHours(di, info, hours, raiseMsgs) And ok
            Next info
            For Each cal As OneCalItem In CalItems
                ok = WriteCals(di, cal, tests, raiseMsgs) And ok
            Next cal
            di.Params_FlushCache()
            Report(raiseMsgs, If(ok, SeverityLevel.Info, SeverityLevel.Error), "XTCL-0002",
                   String.Format("Loading {0} from '{1}' {2}.", USPID, XMLFilename, If(ok, "is done", "failed")))
            Return ok
        End Using
    End Function

    Private Function OpenDI(ByVal raiseMsgs As Boolean) As DIWrapper
        Dim di As DIWrapper
        If CedarVersionToTarget = CedarTargetVersionEnum.Cedar4 Then
            di = New DIWrapper(Cedar4ConfigDB, Cedar4DataDB, Cedar4UserDB, Nothing)
        Else
            di = New DIWrapper(Cedar5SiteID, "", Cedar5ConfigDBConnectionString, Cedar5DataDBConnectionString, "", "", Nothing)
        End If
        If di.SetupIsOK Then Return di
        di.Dispose()
        Report(raiseMsgs, SeverityLevel.Error, "XTCL-0001", "Can't open CeDAR.")
        Return Nothing
    End Function

    Private Shared Sub Report(ByVal raiseMsgs As Boolean, ByVal severity As SeverityLevel, ByVal code As String, ByVal text As String)
        If raiseMsgs Then MessageRaising.RaiseMessage(severity, code, text)
    End Sub

    ''' <summary>
    ''' Writes the item's value of every hour of the file in one call; hours the file lacks stay
    ''' as they are.
    ''' </summary>
    Private Function WriteHours(ByVal di As DIWrapper, ByVal info As OneParamInfo, ByVal hours As List(Of HourlyOperatingData), ByVal raiseMsgs As Boolean) As Boolean
        Dim ok As Boolean = True
        If hours.Count > 0 Then
            Dim first As Date = hours.Min(Function(h) h.DateHour_)
            Dim count As Integer = CInt(DateDiff(DateInterval.Hour, first, hours.Max(Function(h) h.DateHour_))) + 1
            Dim values As New DPANumeric(Of TermiteDecimal)(info.Label, first, count, TimeInterval.OneHour, info.Label)
            Dim flags As New DPA(Of Integer)(info.Label, first, count, TimeInterval.OneHour)
            For Each h As HourlyOperatingData In hours
                Dim value As Decimal? = info.ValueOf(h)
                If info.Factor <> 0 Then value *= info.Factor
                Dim idx As Integer = CInt(DateDiff(DateInterval.Hour, first, h.DateHour_))
                values.SetValue(idx, New TermiteDecimal(value))
                flags.SetValue(idx, DIWrapper.WriteFlagsEnum.ValueOnly)
            Next h
            ok = di.Param_WriteValues(info.PID, values, flags)
        End If
        Report(raiseMsgs, If(ok, SeverityLevel.Info, SeverityLevel.Error), "XTCL-0003",
               String.Format("{0}: {1} hours {2} {3}.", info.Label, hours.Count, If(ok, "written to", "NOT written to"), PIDFunctions.PIDToStr(info.PID)))
        Return ok
    End Function

    ''' <summary>
    ''' Writes the daily calibrations of the row's component and span scale, a zero and an upscale
    ''' record each.
    ''' </summary>
    Private Function WriteCals(ByVal di As DIWrapper, ByVal cal As OneCalItem, ByVal tests As List(Of DailyTestSummaryData), ByVal raiseMsgs As Boolean) As Boolean
        Dim scale As SpanScaleCodeType
        [Enum].TryParse(Trim(cal.SpanScale), True, scale)
        Dim ok As Boolean = True
        Dim count As Integer = 0
        For Each test As DailyTestSummaryData In tests.Where(Function(t) Trim(t.ComponentID) = Trim(cal.CID) AndAlso t.SpanScaleCode = scale)
            count += 1
            For Each useZero As Boolean In {True, False}
                ' A cal PID's source is the PID it checks.
                Dim calPID As Integer = If(useZero, cal.ZeroPID, cal.UpscalePID)
                Dim affectedPID As Integer = di.Param_GetSpecialValue_Integer(calPID, SpecialValueIntegerEnum.SPEC_PID_SOURCE_ID)
                If CedarVersionToTarget = CedarTargetVersionEnum.Cedar4 Then
                    ok = WriteCedar4Cal(cal, test, useZero, calPID, affectedPID) And ok
                Else
                    Dim rec As New Cedar5CalRecord With {
                        .SiteID = Cedar5SiteID, .TagID = affectedPID, .SourceTagID = calPID, .Parameter = "",
                        .SpanScale = cal.SpanScale, .TestType = "C5CAL", .QAStartDate = test.DateHourMinute_.AddMinutes(cal.C5MinutesToAdd),
                        .Result = ResultCode(test.TestResultCode), .CalConfigInfo = cal, .EcmpsDailyTestSummary = test, .UseZeroInjection = useZero}
                    ok = di.SaveQATest(di.CreateQATest(rec.TagID, rec.SourceTagID, rec.Parameter, rec.SpanScale, rec.TestType,
                                                       rec.QAStartDate, rec.QAEndDate, rec.Result, rec.GetXValue())) And ok
                End If
            Next useZero
        Next test
        Report(raiseMsgs, If(ok, SeverityLevel.Info, SeverityLevel.Error), "XTCL-0004",
               String.Format("Daily cals of CID {0} span {1}: {2} {3} {4} and {5}.", cal.CID, cal.SpanScale, count, If(ok, "written to", "NOT written to"),
                             PIDFunctions.PIDToStr(cal.ZeroPID), PIDFunctions.PIDToStr(cal.UpscalePID)))
        Return ok
    End Function

    ''' <summary>
    ''' The code as the file spells it (the first declared name of the value).
    ''' </summary>
    Private Shared Function ResultCode(ByVal code As TestResultCodeType) As String
        Return GetType(TestResultCodeType).GetFields(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static).First(Function(f) code.Equals(f.GetValue(Nothing))).Name
    End Function

    ''' <summary>
    ''' A version 4 host keeps calibrations in the Calibration table of its data database, where
    ''' CalData reads them: one row per injection, with the cal PID and the PID it checks.
    ''' </summary>
    Private Function WriteCedar4Cal(ByVal cal As OneCalItem, ByVal test As DailyTestSummaryData, ByVal useZero As Boolean, ByVal calPID As Integer, ByVal affectedPID As Integer) As Boolean
        Dim dc As DailyCalibrationData = test.DailyCalibrationData_
        If dc Is Nothing Then Return True
        Dim refValue As Decimal? = If(useZero, dc.ZeroReferenceValue_, dc.UpscaleReferenceValue_)
        Dim gasLevel As CalGasLevel = If(useZero, CalGasLevel.Zero, If(refValue.HasValue AndAlso refValue <= cal.InstSpan * 0.6D, CalGasLevel.Mid, CalGasLevel.High))
        Dim scale As CalAnalyzerScale = If(test.SpanScaleCode = SpanScaleCodeType.H, CalAnalyzerScale.High, If(test.SpanScaleCode = SpanScaleCodeType.L, CalAnalyzerScale.Low, CalAnalyzerScale.SingleScale))
        Dim failed As Boolean = test.TestResultCode <> TestResultCodeType.PASSED AndAlso test.TestResultCode <> TestResultCodeType.FAILEDOOC
        Dim values() As Object = {affectedPID, calPID, If(useZero, dc.ZeroInjectionDateHourMinute_, dc.UpscaleInjectionDateHourMinute_), Now,
                                  CInt(CalRegs.Part75), CInt(scale), CInt(gasLevel), If(refValue, DBNull.Value), If(If(useZero, dc.ZeroMeasuredValue_, dc.UpscaleMeasuredValue_), DBNull.Value),
                                  cal.AllowableDrift, cal.InstSpan, failed, CInt(If(dc.IsOnlineCal_, CalOnlineStatus.Online, CalOnlineStatus.Offline)), test.ComponentID}
        Using cn As IDbConnection = MSJetDB.OpenDB(Cedar4DataDB)
            If cn Is Nothing Then Return False
            Using cmd As IDbCommand = cn.CreateCommand()
                cmd.CommandText = "INSERT INTO [Calibration] ([PID],[CalPID],[TStamp],[DahsTStamp],[Regs],[AnalyzerScale],[GasLevel],[RefValue],[MeasValue]," &
                                  "[AllowableDrift],[InstrumentSpan],[FailOOC],[Online],[CID]) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                For Each value As Object In values
                    Dim p As IDbDataParameter = cmd.CreateParameter()
                    p.Value = value
                    cmd.Parameters.Add(p)
                Next value
                Return cmd.ExecuteNonQuery() = 1
            End Using
        End Using
    End Function

#Region "Multipliers from the CeDAR units"

    ''' <summary>
    ''' The factor that turns the file's gas volume flow (hscf/hr) into the units of the vol flow
    ''' PID, e.g. 100 for scf/hr; Nothing when CeDAR can't be opened or the units are not known.
    ''' </summary>
    Public Function FindGasFlowMultiplier(ByVal raiseMsgs As Boolean) As Decimal?
        Dim scf As Decimal? = ScfPerVolumeUnit(ADFuelVolFlowInfo, 0, raiseMsgs)
        If scf.HasValue Then Return 100D / scf.Value
        Return Nothing
    End Function

    ''' <summary>
    ''' The factor that turns the file's gas GCV (Btu/hscf) into the units of the GCV PID, e.g.
    ''' 0.01 for Btu/scf.
    ''' </summary>
    Public Function FindGCVMultiplier(ByVal raiseMsgs As Boolean) As Decimal?
        Dim scf As Decimal? = ScfPerVolumeUnit(ADFuelGCVInfo, 1, raiseMsgs)
        If scf.HasValue Then Return scf.Value / 100D
        Return Nothing
    End Function

    ''' <summary>
    ''' Standard cubic feet in the volume unit that stands in the given part ("a/b") of the PID's
    ''' measurement units.
    ''' </summary>
    Private Function ScfPerVolumeUnit(ByVal info As OneParamInfo, ByVal part As Integer, ByVal raiseMsgs As Boolean) As Decimal?
        Dim units As String
        Using di As DIWrapper = OpenDI(raiseMsgs)
            If di Is Nothing Then Return Nothing
            units = di.Param_MeasUnits(info.PID)
        End Using
        Dim parts() As String = If(units, "").Replace(" ", "").ToLowerInvariant().Split("/"c)
        If parts.Length > part Then
            Select Case parts(part)
                Case "scf" : Return 1D
                Case "hscf" : Return 100D
                Case "kscf", "mscf" : Return 1000D
                Case "mmscf" : Return 1000000D
            End Select
        End If
        Report(raiseMsgs, SeverityLevel.Warning, "XTCL-0005", String.Format("{0}: no multiplier for the CeDAR units '{1}' of {2}.", info.Label, units, PIDFunctions.PIDToStr(info.PID)))
        Return Nothing
    End Function

#End Region

End Class
