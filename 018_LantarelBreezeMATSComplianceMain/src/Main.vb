' Builds a quarterly MATS compliance report of rolling 30-day averages for each unit, stack or
' pipe and parameter, and saves it as a PDF. The public steps are meant to run in order. Step01
' reads the monitoring plan into mUSPMethodStarts. Step02 uses those keys to load up to 30 earlier
' MATS operating days from prior-quarter history files into mUSPMethodDailyEmDataSummaries. Step03
' extends those same queues with the current quarter and writes one day-indexed string series per
' key into mReportDailyData. Step04 renders one page per series. Each step clears the collection
' it fills before checking its input, and Step03 changes the queues in place, so rerunning Step03
' without Step02 continues from the already-advanced queues.
Imports Lantarel.Common.General
Imports Lantarel.Breeze.EmissionsMain
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlEmissions
Imports Lantarel.Breeze.OfficialData
Imports Lantarel.Common.PDFEngine

Public Class Main
  ''' <summary>
  ''' Start of the reporting quarter. CreatePDFPage requires it to fall on day 1, because its month
  ''' headings come from AddMonths on this date.
  ''' </summary>
  Private mFirstDateInQuarter As Date
  Private mFacRegID As String = ""

  Private mMonitoringPlan As MonitoringPlan = Nothing

  Private mReportHourlyData As DPADictionary = Nothing

  Private mHistoryFolder As HistoryFolder = Nothing

  Sub New()
  End Sub

  ''' <summary>
  ''' Only stores the references; no step runs here. With the parameterless constructor, the
  ''' properties must be set before Step01.
  ''' </summary>
  Sub New(ByVal firstDateInQuarter As Date, ByVal FacRegID As String, ByVal MP As MonitoringPlan, ByVal reportHourly As DPADictionary, ByVal history As HistoryFolder)
    mFirstDateInQuarter = firstDateInQuarter
    mFacRegID = FacRegID

    mMonitoringPlan = MP
    mReportHourlyData = reportHourly
    mHistoryFolder = history
  End Sub

  Public Property FirstDateInQuarter() As Date
    Get
      Return mFirstDateInQuarter
    End Get
    Set(ByVal Value As Date)
      mFirstDateInQuarter = Value
    End Set
  End Property

  Public Property FacilityRegistryID() As String
    Get
      Return mFacRegID
    End Get
    Set(ByVal Value As String)
      mFacRegID = Value
    End Set
  End Property

  Public Property MonitoringPlan() As MonitoringPlan
    Get
      Return mMonitoringPlan
    End Get
    Set(ByVal Value As MonitoringPlan)
      mMonitoringPlan = Value
    End Set
  End Property

  Public Property ReportHourlyData() As DPADictionary
    Get
      Return mReportHourlyData
    End Get
    Set(ByVal Value As DPADictionary)
      mReportHourlyData = Value
    End Set
  End Property

  Public Property HistoryFolder() As HistoryFolder
    Get
      Return mHistoryFolder
    End Get
    Set(ByVal Value As HistoryFolder)
      mHistoryFolder = Value
    End Set
  End Property

  ''' <summary>
  ''' Keyed by usp.ID_. Each value maps a CPMS parameter code to the begin date taken from the plan.
  ''' Step01 fills it, and Step02 and Step03 iterate it to decide which series to build.
  ''' </summary>
  Private mUSPMethodStarts As New Dictionary(Of String, Dictionary(Of MethodParameterCodeType, Date))

  ''' <summary>
  ''' Returns False only when there is no monitoring plan; a plan with no matching methods still
  ''' returns True and leaves the dictionary empty.
  ''' </summary>
  Public Function Step01_SetMATSMethodologies() As Boolean
    Step01_SetMATSMethodologies = mMonitoringPlan IsNot Nothing

    ' The end of the quarter bounds the IsMonMethodDefined_ check below.
    Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(mFirstDateInQuarter)
    ' The old results are cleared before the plan is checked, so a failed run leaves no stale
    ' method starts for the later steps.
    For Each d As Dictionary(Of MethodParameterCodeType, Date) In mUSPMethodStarts.Values
      If d IsNot Nothing Then d.Clear()
    Next
    mUSPMethodStarts.Clear()

    If Step01_SetMATSMethodologies = False Then Exit Function

    For Each usp As IUnitStackPipe In mMonitoringPlan.UnitsStacksPipes_
      Dim monMethDict As Dictionary(Of MethodParameterCodeType, Date) = Nothing
      ' If two locations share an ID_, they share one inner dictionary.
      If mUSPMethodStarts.ContainsKey(usp.ID_) Then
        monMethDict = mUSPMethodStarts.Item(usp.ID_)
      Else
        monMethDict = New Dictionary(Of MethodParameterCodeType, Date)
        mUSPMethodStarts.Add(usp.ID_, monMethDict)
      End If

      For Each mon As MonitoringMethodData In usp.MonitoringMethodData
        ' Only CPMS methods for the four listed parameters produce an entry; every other method is
        ' ignored.
        If mon.MonitoringMethodCode = MethodCodeType.CPMS Then
          Select Case mon.ParameterCode
            Case MethodParameterCodeType.SO2RH, MethodParameterCodeType.SO2RE, MethodParameterCodeType.INLHT2OA, MethodParameterCodeType.INLSPDA
              ' The first CEM record for a parameter is taken only if the method is defined
              ' within the quarter. After that, any record with a later BeginDateHour_ replaces
              ' the stored date.
              If monMethDict.ContainsKey(mon.ParameterCode) = False AndAlso usp.IsMonMethodDefined_(mon.ParameterCode, mon.MonitoringMethodCode, mFirstDateInQuarter, lastDateInQuarter) Then
                monMethDict.Add(mon.ParameterCode, mon.BeginDateHour_)
              ElseIf monMethDict.ContainsKey(mon.ParameterCode) AndAlso monMethDict(mon.ParameterCode) < mon.BeginDateHour_ Then
                monMethDict.Item(mon.ParameterCode) = mon.BeginDateHour_
              End If
            Case Else
              'Not of interest.
          End Select
        End If
      Next
    Next

  End Function

  ''' <summary>
  ''' Returns False if there is no history folder, if a history quarter cannot be summarized, or if
  ''' a parameter repeats. A missing history quarter counts as a failure only when that quarter ends
  ''' on or after the method start, and that assignment can also set the result back to True.
  ''' </summary>
  Public Function Step02_LoadHistoryData() As Boolean
    Step02_LoadHistoryData = mHistoryFolder IsNot Nothing

    For Each d As Dictionary(Of MethodParameterCodeType, Queue(Of MATSDailySummaries.MATSDailySummary)) In mUSPMethodDailyEmDataSummaries.Values
      If d IsNot Nothing Then d.Clear()
    Next
    mUSPMethodDailyEmDataSummaries.Clear()

    If Step02_LoadHistoryData = False Then Exit Function

    For Each uspID As String In mUSPMethodStarts.Keys
      Dim uspMeths As Dictionary(Of MethodParameterCodeType, Date) = mUSPMethodStarts.Item(uspID)
      For Each p As MethodParameterCodeType In uspMeths.Keys
        Dim startdate As Date = uspMeths.Item(p)

        ' The flag series is always the unit MATS op code. The value series depends on the
        ' parameter code.
        Dim historyLoadFlag As HistoryLoadableHourlyParameter = HistoryLoadableHourlyParameter.Unit_MATSOpCode
        Dim historyLoadData As HistoryLoadableHourlyParameter = HistoryLoadableHourlyParameter.Unknown

        Select Case p
          Case MethodParameterCodeType.SO2RH
            historyLoadData = HistoryLoadableHourlyParameter.SO2MATSlbmmBtu_ValueRawWithMC
          Case MethodParameterCodeType.SO2RE
            historyLoadData = HistoryLoadableHourlyParameter.SO2MATSlbMW_ValueRawWithMC
          Case MethodParameterCodeType.INLHT2OA
            historyLoadData = HistoryLoadableHourlyParameter.PMMATSlbmmBtu_ValueRawWithMC
          Case MethodParameterCodeType.INLSPDA
            historyLoadData = HistoryLoadableHourlyParameter.SO2MATSlbMW_ValueRawWithMC
        End Select

        Dim summaries As New SortedList(Of Date, MATSDailySummaries.MATSDailySummary)

        ' History is only needed when the method started before this quarter. If it started inside
        ' the quarter, the loop is skipped and the queue starts empty.
        Dim haveNotLoaded30Days As Boolean = (mFirstDateInQuarter > startdate)

        ' The search walks backward one quarter at a time, starting with the quarter just before
        ' the report quarter.
        Dim histQuarter As Date = CalendarRoutines.GetFirstDateInPreviousQuarter(mFirstDateInQuarter)

        Dim histEmFile As HistoryEmissionFile = Nothing

        Dim histFlag As DPA(Of String) = Nothing
        Dim histData As DPANumeric(Of TermiteDecimalMC) = Nothing
        While (haveNotLoaded30Days)

          histEmFile = mHistoryFolder.EmissionFiles.ItemOrNothing(mMonitoringPlan.ORISCode_, uspID, histQuarter)
          If histEmFile Is Nothing = False Then
            ' The value series and the flag series are requested separately. A file that is
            ' absent, or a result of the wrong type (TryCast gives Nothing), is handled as missing
            ' data.
            histData = TryCast(histEmFile.GetHourlyData(mMonitoringPlan.ORISCode_, uspID, histQuarter, CalendarRoutines.GetLastDateTimeInQuarter(histQuarter), "MATSCOMP-0001", True, historyLoadData, Nothing), DPANumeric(Of TermiteDecimalMC))
            histFlag = TryCast(histEmFile.GetHourlyData(mMonitoringPlan.ORISCode_, uspID, histQuarter, CalendarRoutines.GetLastDateTimeInQuarter(histQuarter), "MATSCOMP-0002", False, historyLoadFlag, Nothing), DPA(Of String))
          Else
            histData = Nothing
            histFlag = Nothing
          End If

          If histData IsNot Nothing AndAlso histFlag IsNot Nothing Then
            Dim histSums As SortedList(Of Date, MATSDailySummaries.MATSDailySummary) = MATSDailySummaries.MATSSummariesFromHistoryDPAs(histFlag, histData)
            If histSums IsNot Nothing Then
              ' Each quarter's summaries are walked newest first. Only MATS operating days on or
              ' after the start date are kept; the SortedList keeps them in date order anyway.
              For idx As Integer = histSums.Count - 1 To 0 Step -1
                Dim summary As MATSDailySummaries.MATSDailySummary = histSums.Item(histSums.Keys(idx))
                If summary.IsMATSOpDay AndAlso summary.TStamp >= startdate.Date Then
                  summaries.Add(summary.TStamp, summary)
                End If
              Next
            Else
              Call MessageRaising.RaiseMessage(SeverityLevel.ErrorMessage, "MATSCOMP-0003", _
                                               "Error in summarizing history DPAs.", New String() {"USPID=" & uspID, _
                                                                                                   "Param=" & p.ToString})
              Step02_LoadHistoryData = False
            End If
          Else
            Call MessageRaising.RaiseMessage(SeverityLevel.ErrorMessage, "MATSCOMP-0004", _
                                             String.Format("Unable to retrieve history data for {0}.", histQuarter))
            Step02_LoadHistoryData = CalendarRoutines.GetLastDateTimeInQuarter(histQuarter) < startdate
          End If

          ' The search stops at 30 days, when the quarter just loaded begins on or before the
          ' start date, or once it reaches more than 1098 days before the report quarter. Example:
          ' a Q1 report with a start in mid-May of the prior year loads Q4, then Q3, then Q2. Q2
          ' begins before the start, so the loop ends there.
          If summaries.Count >= 30 Then
            haveNotLoaded30Days = False
          ElseIf histQuarter <= startdate OrElse mFirstDateInQuarter.Subtract(histQuarter).TotalDays > 1098 Then
            haveNotLoaded30Days = False
          End If

          If haveNotLoaded30Days Then
            histQuarter = CalendarRoutines.GetFirstDateInPreviousQuarter(histQuarter)
          End If

        End While

        ' The list is ascending by date, so removing index 0 drops the oldest day. From 45
        ' collected days, the first 15 go and the newest 30 remain.
        While summaries.Count > 30
          summaries.RemoveAt(0)
        End While

        Dim uspD As Dictionary(Of MethodParameterCodeType, Queue(Of MATSDailySummaries.MATSDailySummary)) = Nothing
        If mUSPMethodDailyEmDataSummaries.ContainsKey(uspID) Then
          uspD = mUSPMethodDailyEmDataSummaries.Item(uspID)
        Else
          uspD = New Dictionary(Of MethodParameterCodeType, Queue(Of MATSDailySummaries.MATSDailySummary))
          mUSPMethodDailyEmDataSummaries.Add(uspID, uspD)
        End If

        Dim q As Queue(Of MATSDailySummaries.MATSDailySummary) = Nothing
        ' Enqueueing in ascending order puts the oldest day at the front, which is the one Step03
        ' dequeues first.
        If uspD.ContainsKey(p) = False Then
          q = New Queue(Of MATSDailySummaries.MATSDailySummary)
          uspD.Add(p, q)
          For Each summary As MATSDailySummaries.MATSDailySummary In summaries.Values
            q.Enqueue(summary)
          Next
        Else
          Call MessageRaising.RaiseMessage(SeverityLevel.ErrorMessage, "MATSCOMP-0005", _
                                           String.Format("Duplicate keys for determining MATS compliance data.", "USPID=" & uspID, "Methodology=" & p.ToString))
          Step02_LoadHistoryData = False
        End If
      Next
    Next

  End Function

  ''' <summary>
  ''' For each location and parameter, a per-day string series covering the report quarter. Step03
  ''' fills it and Step04 reads it.
  ''' </summary>
  Private mReportDailyData As New Dictionary(Of String, Dictionary(Of MethodParameterCodeType, DPA(Of String)))

  ''' <summary>
  ''' For each location and parameter, a queue of MATS operating-day summaries with the oldest at
  ''' the front. Step02 seeds it and Step03 extends it.
  ''' </summary>
  Private mUSPMethodDailyEmDataSummaries As New Dictionary(Of String, Dictionary(Of MethodParameterCodeType, Queue(Of MATSDailySummaries.MATSDailySummary)))

  ''' <summary>
  ''' Returns False if hourly report data is absent, if a series cannot be read or summarized, if no
  ''' history queue exists, or if an odd day or duplicate is found. A series is still stored in most
  ''' of these cases, holding only its default values.
  ''' </summary>
  Public Function Step03_CalculateComplianceData() As Boolean
    Step03_CalculateComplianceData = mReportHourlyData IsNot Nothing

    For Each d As Dictionary(Of MethodParameterCodeType, DPA(Of String)) In mReportDailyData.Values
      If d IsNot Nothing Then d.Clear()
    Next
    mReportDailyData.Clear()

    If Step03_CalculateComplianceData = False Then Exit Function

    For Each uspID As String In mUSPMethodStarts.Keys
      Dim uspMeths As Dictionary(Of MethodParameterCodeType, Date) = mUSPMethodStarts.Item(uspID)
      For Each mpc As MethodParameterCodeType In uspMeths.Keys
        Dim emDataStartDate As Date = mUSPMethodStarts.Item(uspID).Item(mpc)

        ' The status series holds the startup/shutdown flags and the data series is unit operating
        ' time. The reference keys are set only for the SO2 and INLSPDA parameters; for any other
        ' parameter they stay Unknown.
        Dim statusKey As ReportedHourlyDataParameterEnum = ReportedHourlyDataParameterEnum.Unit_MATSSUSDFlag
        Dim dataKey As ReportedHourlyDataParameterEnum = ReportedHourlyDataParameterEnum.Unit_Time

        Dim Ref1Key As ReportedHourlyDataParameterEnum = ReportedHourlyDataParameterEnum.Unknown
        Dim Ref2Key As ReportedHourlyDataParameterEnum = ReportedHourlyDataParameterEnum.Unknown

        Select Case mpc
          Case MethodParameterCodeType.SO2RH, MethodParameterCodeType.SO2RE
            Ref1Key = ReportedHourlyDataParameterEnum.MATS_SO2Rate_Value
            Ref2Key = ReportedHourlyDataParameterEnum.MATS_SO2Rate_MODC

          Case MethodParameterCodeType.INLSPDA
            Ref1Key = ReportedHourlyDataParameterEnum.MATS_PMRate_Value
            Ref2Key = ReportedHourlyDataParameterEnum.MATS_PMRate_MODC
        End Select

        ' Only the data series is checked for Nothing here; the status and reference series are
        ' passed on as found.
        Dim statusDPA As DPA(Of MATSStartupShutdownFlagType) = TryCast(mReportHourlyData.ItemOrNothing(ReportedHourlyData.AssembleKey(mMonitoringPlan.ORISCode_, uspID, statusKey, Nothing)), DPA(Of MATSStartupShutdownFlagType))
        Dim dataDPA As DPANumeric(Of TermiteDecimal) = TryCast(mReportHourlyData.ItemOrNothing(ReportedHourlyData.AssembleKey(mMonitoringPlan.ORISCode_, uspID, dataKey, Nothing)), DPANumeric(Of TermiteDecimal))
        Dim ref1DPA As DPANumeric(Of TermiteDecimal) = TryCast(mReportHourlyData.ItemOrNothing(ReportedHourlyData.AssembleKey(mMonitoringPlan.ORISCode_, uspID, Ref1Key, Nothing)), DPANumeric(Of TermiteDecimal))
        Dim ref2DPA As DPANumeric(Of TermiteDecimal) = TryCast(mReportHourlyData.ItemOrNothing(ReportedHourlyData.AssembleKey(mMonitoringPlan.ORISCode_, uspID, Ref2Key, Nothing)), DPANumeric(Of TermiteDecimal))

        Dim dailySums As SortedList(Of Date, MATSDailySummaries.MATSDailySummary) = Nothing
        If dataDPA IsNot Nothing Then
          dailySums = MATSDailySummaries.MATSSummariesFromReportDPAs(dataDPA, statusDPA, ref1DPA, ref2DPA)
          If dailySums Is Nothing Then
            Call MessageRaising.RaiseMessage(SeverityLevel.ErrorMessage, "MATSCOMP-0006", _
                                             String.Format("Unable to summarizing report DPAS for MATS compliance report.", "USPID=" & uspID, "Param=" & FirstEnumName(mpc)))
            Step03_CalculateComplianceData = False
          End If
        Else
          Call MessageRaising.RaiseMessage(SeverityLevel.ErrorMessage, "MATSCOMP-0007", _
                                           String.Format("Unable to retrieve report DPAS for MATS compliance report.", "USPID=" & uspID, "Param=" & FirstEnumName(mpc)))
          Step03_CalculateComplianceData = False
        End If

        ' Without a history queue no averages are written, but the default-filled series is still
        ' stored below.
        Dim q As Queue(Of MATSDailySummaries.MATSDailySummary) = Nothing
        If mUSPMethodDailyEmDataSummaries IsNot Nothing AndAlso _
           mUSPMethodDailyEmDataSummaries.ContainsKey(uspID) AndAlso mUSPMethodDailyEmDataSummaries.Item(uspID).ContainsKey(mpc) Then
          q = mUSPMethodDailyEmDataSummaries.Item(uspID).Item(mpc)
        End If
        If q Is Nothing Then
          Call MessageRaising.RaiseMessage(SeverityLevel.ErrorMessage, "MATSCOMP-0008", _
                                           String.Format("Unable to find MATS historical operating data .", "USPID=" & uspID, "Param=" & FirstEnumName(mpc)))
          Step03_CalculateComplianceData = False
        End If

        Dim baseDate As Date = mFirstDateInQuarter.Date
        ' Example: a 91-day quarter has 2184 hours, and 2184 \ 24 gives 91 daily slots starting at
        ' baseDate.
        Dim numDays As Integer = CalendarRoutines.GetHoursInQuarter(baseDate) \ 24
        Dim dailyData As New DPA(Of String)(String.Concat(uspID, ":", FirstEnumName(mpc)), baseDate, numDays, _
                                            New TimeInterval(1, DateInterval.Day), String.Concat(uspID, ":", FirstEnumName(mpc)))
        ' Every day starts as "NOT QA"; any day without a summary, or without a usable average,
        ' keeps it.
        dailyData.SetValues(baseDate, baseDate.AddDays(numDays - 1), "NOT QA", False)

        ' Each day is classified in this order: before the method start gives "NA", no operating
        ' hours gives "OFFLINE", a MATS operating day gives an average, and a day whose operating
        ' hours are all excludable gives "SU/SD". Anything else raises a warning and the day stays
        ' "NOT QA".
        If dailySums IsNot Nothing AndAlso q IsNot Nothing Then
          For Each dailySummary As MATSDailySummaries.MATSDailySummary In dailySums.Values
            If dailySummary.TStamp < emDataStartDate Then
              dailyData.SetValue(dailySummary.TStamp, "NA")
            ElseIf dailySummary.Count_of_OpHours = 0 Then
              dailyData.SetValue(dailySummary.TStamp, "OFFLINE")
            ElseIf dailySummary.IsMATSOpDay Then
              ' This is a rolling window. Today is added, then the oldest days are removed until
              ' at most 30 remain, so the average always includes the current day.
              q.Enqueue(dailySummary)
              While q.Count > 30
                q.Dequeue()
              End While

              Dim avg As TermiteDecimalMC = MATSDailySummaries.QueueAverage(q)
              ' If the average has a bad monitor code or is null, the day keeps "NOT QA".
              If MCFunctions.IsMonitorCodeGood(avg.MC) AndAlso avg.IsNull = False Then
                Dim d As Decimal = Math.Round(avg.Value, 3, MidpointRounding.AwayFromZero)
                ' Example: with 12 days queued and an average of 0.12345, the day reads "0.123 -
                ' 12 Day(s)". With 30 days it reads just "0.123". Rounding is away from zero, so
                ' 0.1235 becomes 0.124.
                If q.Count >= 30 Then
                  dailyData.SetValue(dailySummary.TStamp, String.Format("{0:F3}", d))
                Else
                  dailyData.SetValue(dailySummary.TStamp, String.Format("{0:F3} - {1} Day(s)", d, q.Count))
                End If
              End If
            ElseIf dailySummary.Count_of_ExcHours = dailySummary.Count_of_OpHours Then
              dailyData.SetValue(dailySummary.TStamp, "SU/SD")
            Else
              Call MessageRaising.RaiseMessage(SeverityLevel.WarningMessage, "MATSCOMP-0009", _
                    "Non-MATS operating day found that is not excludabe.  This should not happen.", _
                    New String() {"TStamp=" & dailySummary.TStamp.ToString, _
                                  "ExcHourCount=" & dailySummary.Count_of_ExcHours.ToString, _
                                  "OpHourCount=" & dailySummary.Count_of_OpHours.ToString})
              Step03_CalculateComplianceData = False
            End If
          Next
        End If

        ' Exactly one series per location and parameter is stored; Step04 makes one page from
        ' each.
        If mReportDailyData.ContainsKey(uspID) = False Then
          mReportDailyData.Add(uspID, New Dictionary(Of MethodParameterCodeType, DPA(Of String)))
          mReportDailyData.Item(uspID).Add(mpc, dailyData)
        ElseIf mReportDailyData.Item(uspID).ContainsKey(mpc) = False Then
          mReportDailyData.Item(uspID).Add(mpc, dailyData)
        Else
          Call MessageRaising.RaiseMessage(SeverityLevel.ErrorMessage, "MATSCOMP-0010", _
                                           "Duplicate keys found for report data.", New String() {"USPID=" & uspID, _
                                                                                                  "Param=" & FirstEnumName(mpc)})
          Step03_CalculateComplianceData = False
        End If
      Next
    Next

  End Function

  ''' <summary>
  ''' True only when at least one series exists, every page is built and the save succeeds. With no
  ''' pages, a placeholder page is added so the saved file is never empty.
  ''' </summary>
  Public Function Step04_ExportFile(ByVal filename As String) As Boolean
    Step04_ExportFile = mReportDailyData IsNot Nothing AndAlso mReportDailyData.Keys.Count > 0

    Dim doc As New CPDocument("Breeze", "Breeze", "MATS Compliance", "MATS Compliance", "")
    Dim pg As CPDocumentPage = Nothing

    Dim txt As CPMarkingObjects.CPText = Nothing

    For Each uspID As String In mReportDailyData.Keys
      For Each pc As MethodParameterCodeType In mReportDailyData.Item(uspID).Keys
        pg = CreatePDFPage(uspID, pc, mReportDailyData.Item(uspID).Item(pc))
        If pg IsNot Nothing Then
          doc.Pages.Add(pg)
        Else
          Step04_ExportFile = False
        End If
      Next
    Next

    If doc.Pages.Count = 0 Then
      Step04_ExportFile = False
      pg = doc.Pages.AddNew(PDFCommon.PDFRectangleF.Letter_Portrait)
      txt = pg.Texts.AddNew("No MATS Data.", PDFCommon.PDFType1Fonts.Helvetica, 14)
      txt.Location = New Drawing.PointF(72, 72 - txt.LineHeight)
    End If

    ' A save error is reported as a message and a False result instead of being thrown.
    Try
      doc.SaveToFile(filename)
    Catch ex As Exception
      Step04_ExportFile = False
      Call MessageRaising.RaiseMessage(SeverityLevel.ErrorMessage, "MATSCOMP-0011", String.Format("Error is saving file {0}.", filename))
    End Try

  End Function

  ''' <summary>
  ''' Returns Nothing unless the quarter starts on day 1, because the columns assume each month's
  ''' values start at the row for day 1.
  ''' </summary>
  Private Function CreatePDFPage(ByVal uspID As String, ByVal pc As MethodParameterCodeType, ByVal data As DPA(Of String)) As CPDocumentPage
    If mFirstDateInQuarter.Day <> 1 Then
      Call MessageRaising.RaiseMessage(SeverityLevel.ErrorMessage, "MATSCOMP-0012", "First date in quarter is not day 1", New String() {"Date=" & mFirstDateInQuarter.Day.ToString})
      CreatePDFPage = Nothing
    Else
      Dim pg As New CPDocumentPage(PDFCommon.PDFRectangleF.Letter_Portrait)

      ' The margins are 54 points on each side, and the column centres sit at 20, 40, 60 and 80
      ' percent of the span between them. On a 612-point-wide page: x2=154.8, x3=255.6, x4=356.4,
      ' x5=457.2.
      Dim x1 As Single = 54 : x1 = Math.Round(x1, 3)
      Dim x7 As Single = pg.MediaBox.Width - x1

      Dim x2 As Single = x1 + 0.2 * (x7 - x1) : x2 = Math.Round(x2, 3)
      Dim x3 As Single = x1 + 0.4 * (x7 - x1) : x3 = Math.Round(x3, 3)
      Dim x4 As Single = x1 + 0.6 * (x7 - x1) : x4 = Math.Round(x4, 3)
      Dim x5 As Single = x1 + 0.8 * (x7 - x1) : x5 = Math.Round(x5, 3)

      Dim txt As CPMarkingObjects.CPText = Nothing

      txt = pg.Texts.AddNew(String.Format("ORIS: {0}", mMonitoringPlan.ORISCode_), PDFCommon.PDFType1Fonts.Helvetica, 14)
      Dim x As Single = x1
      Dim y As Single
      ' PDF y grows upward, so the header starts 72 points below the top edge and each line moves
      ' down by its own height.
      y = pg.MediaBox.Height - 72 - txt.LineHeight
      txt.Location = New Drawing.PointF(x, y)

      txt = pg.Texts.AddNew(String.Format("Period: Q{0} {1}", CalendarRoutines.GetQuarterNumber(mFirstDateInQuarter), mFirstDateInQuarter.Year), PDFCommon.PDFType1Fonts.Helvetica, 14)
      y -= txt.LineHeight
      txt.Location = New Drawing.PointF(x, y)


      txt = pg.Texts.AddNew(String.Format("30-Day Average: {0} {1}", uspID, FirstEnumName(pc)), PDFCommon.PDFType1Fonts.Helvetica, 14)
      y -= txt.LineHeight
      txt.Location = New Drawing.PointF(x, y)

      Dim y2 As Single = y - txt.LineHeight

      txt = pg.Texts.AddNew("Day", PDFCommon.PDFType1Fonts.Helvetica, 10)
      x = x2 - txt.TextSize.Width / 2 : x = Math.Round(x, 3)
      y = y2 - txt.LineHeight
      txt.Location = New Drawing.PointF(x, y)

      For idx1 As Integer = 0 To 2
        txt = pg.Texts.AddNew(String.Format("{0:MMMM}", mFirstDateInQuarter.AddMonths(idx1)), PDFCommon.PDFType1Fonts.Helvetica, 10)
        Select Case idx1
          Case 0
            x = x3 - txt.TextSize.Width / 2 : x = Math.Round(x, 3)
          Case 1
            x = x4 - txt.TextSize.Width / 2 : x = Math.Round(x, 3)
          Case 2
            x = x5 - txt.TextSize.Width / 2 : x = Math.Round(x, 3)
        End Select
        y = y2 - txt.LineHeight
        txt.Location = New Drawing.PointF(x, y)
      Next

      ' A rule is drawn under the column headings, and the day rows begin just below where it
      ' ends.
      y2 = pg.Lines.AddNew(x1, y - 1, x7, y - 1).EndPosition.Y - 1
      y = y2
      ' Day labels 1 to 31 are always printed; shorter months leave their last rows blank in the
      ' value columns.
      For day As Integer = 1 To 31
        txt = pg.Texts.AddNew(day.ToString, PDFCommon.PDFType1Fonts.Helvetica, 10)
        x = x2 - txt.TextSize.Width / 2 : x = Math.Round(x, 3)
        y -= txt.LineHeight
        txt.Location = New Drawing.PointF(x, y)
      Next

      Dim xdat As Single = x2
      y = y2

      Dim lastMonth As Integer = 0
      ' xdat starts at the day column. The first timestamp's month differs from 0, so the first
      ' month moves to x3, the second to x4 and the third to x5. Each month change also resets y
      ' to the top row, so row n holds day n.
      For idx As Integer = 0 To data.Count - 1
        If data.TimestampForIndex(idx).Month <> lastMonth Then
          lastMonth = data.TimestampForIndex(idx).Month
          y = y2
          If xdat = x2 Then
            xdat = x3
          ElseIf xdat = x3 Then
            xdat = x4
          ElseIf xdat = x4 Then
            xdat = x5
          ElseIf xdat = x5 Then
            xdat = x7
          End If
        End If

        ' The value strings are the averages or the status words set in Step03, such as "NA",
        ' "OFFLINE", "SU/SD" or "NOT QA".
        txt = pg.Texts.AddNew(data.Values(idx).ToString, PDFCommon.PDFType1Fonts.Helvetica, 10)
        x = xdat - txt.TextSize.Width / 2 : x = Math.Round(x, 3)
        y -= txt.LineHeight
        txt.Location = New Drawing.PointF(x, y)
      Next

      CreatePDFPage = pg
    End If

  End Function

End Class
