Imports Lantarel.Breeze.XmlEmissions
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Common.CedarAxBridge
Imports Lantarel.Common.General
Imports ccb = Lantarel.Common.CedarAxBridge
Imports TestTypeCodeType = Lantarel.Breeze.XmlQACert.TestTypeCodeType

Namespace Lantarel.Breeze.DataImport

Partial Public Class CalData

#Region "Hourly cal status"
    ''' <summary>
    ''' One hour's cal status text, read by ParseCalStatusString: the cals of the hour and the
    ''' out-of-control status.
    ''' </summary>
    Public Class HourlyCalStatusInfo
        Public CalStatusText As String
        Public OOCStatus As OOCStatus = OOCStatus.IC
        Public CalFailedInHour As Boolean
        Public ReadOnly Property CalsInHour As New List(Of OneCalResult)
    End Class

    ''' <summary>
    ''' One cal in an hour's status text, "start-end" with " Fail" when it failed, in parentheses
    ''' when offline. Only the times of day are meaningful.
    ''' </summary>
    Public Class OneCalResult
        Public CalStartTime As DateTime
        Public CalEndTime As DateTime
        Public Failed As Boolean
        Public IsOffline As Boolean

        Public Overrides Function ToString() As String
            Dim text As String = String.Format("{0:HH:mm}-{1:HH:mm}", CalStartTime, CalEndTime)
            If IsOffline Then text = "(" & text & ")"
            If Failed Then text &= " Fail"
            Return text
        End Function
    End Class

    ''' <summary>
    ''' The hourly status arrays that one component's cals are written to.
    ''' </summary>
    Public Class CalDPAInfo
        Public ReadOnly UnitStackPipeID As String
        Public ReadOnly CID As String
        Public CalStatusDPA As IDPA
        Public IntfCheckStatusDPA As IDPA
        Public CalStatusDPA_O2Wet As IDPA

        Public Sub New(ByVal uspID As String, ByVal cid As String)
            UnitStackPipeID = uspID
            Me.CID = cid
        End Sub
    End Class

    ''' <summary>
    ''' Writes each daily cal and interference check into the cal status text of the hour it ended
    ''' in (several are joined with ", "), then runs the hour counters and the out-of-control
    ''' status over the quarter. Every cal status record of the config gets its array, even
    ''' without cals. Returns False when a test can't be placed or a status can't be worked out.
    ''' </summary>
    Public Shared Function GetHourlyCalStatusDataForQuarter(ByVal mp As MonitoringPlan,
                                                            ByVal breezeConfig As BreezeHourlyConfigDictionary,
                                                            ByVal firstDateInQtr As Date,
                                                            ByVal dailyTests As IList(Of DailyTestSummaryData),
                                                            ByVal rawHourlyData As DPADictionary) As Boolean
        Dim ok As Boolean = True
        firstDateInQtr = CalendarRoutines.GetFirstDateInQuarter(firstDateInQtr)
        For Each rec As BreezeHourlyConfigRecord In breezeConfig.Values
            If rec.IsQACalStatus Then GetHourlyCalStatusDataForQuarter_SetupDPAInfo_OneDPA(Of String)(rec.ItemName, firstDateInQtr, rawHourlyData)
        Next

        If dailyTests IsNot Nothing Then
            For Each dts As DailyTestSummaryData In dailyTests
                Dim info As CalDPAInfo = GetHourlyCalStatusDataForQuarter_SetupDPAInfo(dts, mp, firstDateInQtr, rawHourlyData)
                If info Is Nothing Then
                    ok = False
                    Continue For
                End If
                Dim cal As New OneCalResult With {.CalStartTime = dts.DateHourMinute_, .CalEndTime = dts.DateHourMinute_}
                Dim dcd As DailyCalibrationData = dts.DailyCalibrationData_
                If dcd IsNot Nothing Then
                    cal.IsOffline = Not dcd.IsOnlineCal_
                    If dcd.ZeroInjectionDate <> Nothing AndAlso dcd.ZeroInjectionDateHourMinute_ < cal.CalStartTime Then cal.CalStartTime = dcd.ZeroInjectionDateHourMinute_
                    If dcd.UpscaleInjectionDate <> Nothing AndAlso dcd.UpscaleInjectionDateHourMinute_ < cal.CalStartTime Then cal.CalStartTime = dcd.UpscaleInjectionDateHourMinute_
                End If
                Select Case dts.TestResultCode
                    Case TestResultCodeType.FAILED, TestResultCodeType.FAILEDOOC, TestResultCodeType.ABORTED
                        cal.Failed = True
                End Select

                Dim targets As IDPA() = {info.CalStatusDPA, info.CalStatusDPA_O2Wet}
                If dts.TestTypeCode = TestTypeCodeType.Item2 Then targets = {info.IntfCheckStatusDPA}
                Dim hour As Date = dts.DateHourMinute_.Date.AddHours(dts.DateHourMinute_.Hour)
                For Each dpa As IDPA In targets
                    If dpa Is Nothing OrElse hour < dpa.BeginDate OrElse hour > dpa.EndDate Then Continue For
                    Dim text As String = CStr(dpa.GetValue(hour))
                    dpa.SetValue(hour, If(String.IsNullOrEmpty(text), cal.ToString, text & ", " & cal.ToString))
                Next
            Next
        End If

        ok = CalcCalCountersAndOOC(mp, breezeConfig, firstDateInQtr, rawHourlyData) And ok
        ok = CalcDualRangeOOC(mp, breezeConfig, firstDateInQtr, rawHourlyData) And ok
        Return ok
    End Function
#End Region

#Region "Interference checks for a quarter"
    ''' <summary>
    ''' The interference check PIDs of the DAHS for this plan, as GetCalsForQuarter_GetCalPIDs
    ''' gives the cal PIDs.
    ''' </summary>
    Private Shared Function GetInterferenceCheckForQuarter_GetCalPIDs(ByVal mp As MonitoringPlan, ByVal di As DIWrapper,
                                                                     ByVal breezeConfig As BreezeHourlyConfigDictionary) As Integer()
        Return GetCalsForQuarter_GetCalPIDs(mp, di, breezeConfig, True)
    End Function

    ''' <summary>
    ''' Daily interference checks from the DAHS calibration table (Jet path): one summary per
    ''' check record of the plan's CEM systems, as GetCalsForQuarterC4 builds the cals.
    ''' </summary>
    Public Shared Function GetInterferenceChecksForQuarterC4(ByVal calData As IList(Of DailyTestSummaryData), ByVal mp As MonitoringPlan,
                                                             ByVal di As ccb.DIWrapper, ByVal breezeConfig As BreezeHourlyConfigDictionary,
                                                             ByVal anyDateInQtr As Date, ByVal rawHourlyData As DPADictionary) As Boolean
        Dim firstDateInQtr As Date = CalendarRoutines.GetFirstDateInQuarter(anyDateInQtr)
        Dim lastDateTimeInQtr As Date = CalendarRoutines.GetLastDateTimeInQuarter(anyDateInQtr)
        Dim pids() As Integer = GetInterferenceCheckForQuarter_GetCalPIDs(mp, di, breezeConfig)
        Dim mids() As String = GetCalsForQuarter_GetMIDs(mp, firstDateInQtr.AddHours(-1), lastDateTimeInQtr)
        If pids Is Nothing OrElse mids Is Nothing OrElse mids.Length = 0 Then Return True

        Dim checks As ICollection(Of CalRecord) = ccb.CalData.GetCalRecords(di.SelectedDahs_DataDBName, firstDateInQtr.AddHours(-1), lastDateTimeInQtr, True, pids, Nothing, mids)
        If checks Is Nothing Then Return False
        Dim ok As Boolean = True
        Dim reported As New SortedDictionary(Of String, DailyTestSummaryData)
        Dim activeDPAs As New DPADictionary
        Dim added As Integer = 0, duplicates As Integer = 0
        For Each check As CalRecord In checks
            Dim dts As DailyTestSummaryData = Nothing
            Dim otherQuarter As Boolean
            If GetCalsForQuarter_CreateDTS(mp, firstDateInQtr, lastDateTimeInQtr, activeDPAs, Nothing, check, dts, otherQuarter) Then
                dts.TestTypeCode = TestTypeCodeType.Item2
                GetXXXXForQuarter_CheckForDuplicatesAndAddDTSToDict(reported, dts, added, duplicates)
            ElseIf Not otherQuarter Then
                ok = False
            End If
        Next
        For Each dts As DailyTestSummaryData In reported.Values
            calData.Add(dts)
        Next
        Return ok
    End Function

    ''' <summary>
    ''' Daily interference checks from the DAHS through the DI wrapper; offline checks are reported
    ''' only when the plan reports offline cals.
    ''' </summary>
    Public Shared Function GetInterferenceChecksForQuarterC5(ByVal calData As IList(Of DailyTestSummaryData), ByVal mp As MonitoringPlan,
                                                             ByVal di As DIWrapper, ByVal breezeConfig As BreezeHourlyConfigDictionary,
                                                             ByVal anyDateInQtr As Date, ByVal rawHourlyData As DPADictionary) As Boolean
        If calData Is Nothing OrElse mp Is Nothing OrElse di Is Nothing OrElse breezeConfig Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BDI-0455", "Missing arguments for retrieving interference check data.")
            Return False
        End If
        Dim checks As List(Of IDailyQAData) = GetRawInterferenceChecksForQuarter(mp, di, breezeConfig, anyDateInQtr)
        If checks Is Nothing Then Return False
        Dim ok As Boolean = True
        For Each check As IDailyQAData In checks
            If check Is Nothing OrElse (check.IsTestOffline AndAlso Not mp.ReportsOfflineCals_) Then Continue For
            Dim usp As IUnitStackPipe = mp.FindUnitStackPipe_(check.USPID)
            Dim spans As List(Of MonitoringSpanData) = If(usp Is Nothing, Nothing, usp.FindSpans_(check.CID, check.RecordTime))
            If spans IsNot Nothing AndAlso spans.Count = 0 Then spans = Nothing
            Dim dts As New DailyTestSummaryData
            ok = PopulateDailyTestSummary(dts, check, spans) And ok
            If dts Is Nothing Then Continue For
            dts.TestTypeCode = TestTypeCodeType.Item2
            calData.Add(dts)
        Next
        Return ok
    End Function
#End Region

End Class

End Namespace
