Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlEmissions
Imports Lantarel.Breeze.General
Imports Lantarel.Common.CedarAxBridge
Imports System.Text.RegularExpressions
Imports Lantarel.Common.General
Imports Lantarel.Breeze.XmlQACert


Namespace Lantarel.Breeze.DataImport
Partial Public Class CalData

#Region "Private Shared Methods"

  ''' <summary>
  ''' Given one or two cal records for a CID, create a daily cal test summary
  ''' </summary>
  ''' <param name="mp">The mon plan.</param>
  ''' <param name="firstDateInQtr">First date in the quarter in question.</param>
  ''' <param name="lastDateInQtr">Last date in the quarter in question.</param>
  ''' <param name="monSpanDPAs">A dictionary of span DPAs. Existing entries will be reused 
  ''' and new ones will be added.</param>
  ''' <param name="calrecZero">Zero cal record. May be null</param>
  ''' <param name="calrecUpscale">Upscale cal record. May be null</param>
  ''' <param name="dailyCalTest">(out) Filled with a summary of the cal test</param>
  ''' <param name="rejectedCalInOtherQuarter">(Out) True if an attempt was made to create a cal for
  ''' the requested quarter but it was decided that the cal belonged in another quarter.</param>
  ''' <returns>False if an error occurred and the cal could not be created.</returns>
  Private Shared Function GetCalsForQuarter_CreateDTS(ByVal mp As MonitoringPlan, 
                                                      ByVal firstDateInQtr As Date, 
                                                      ByVal lastDateInQtr As Date,
                                                      ByVal monSpanDPAs As DPADictionary,
                                                      ByVal calrecZero As CalRecord, 
                                                      ByVal calrecUpscale As CalRecord, 
                                                      ByRef dailyCalTest As DailyTestSummaryData,
                                                      ByRef rejectedCalInOtherQuarter As Boolean) As Boolean

    Dim rVal As Boolean = True
    rejectedCalInOtherQuarter = False

    ' Initialize the latest date within the cal record
    Dim latestTStamp As Nullable(Of Date) = Nothing

    ' The zero record takes precedence over the upscale record for the CID, timestamp and IDs used
    ' below. At least one of the two must be non-null, or the CID read on the next line fails.
    Dim calrec As CalRecord = calrecZero
    If calrec Is Nothing Then calrec = calrecUpscale

    dailyCalTest = New DailyTestSummaryData
    dailyCalTest.ComponentID = calrec.CID
    ' This starts at the record timestamp and is raised to the later of the zero and upscale
    ' injection end times below. The span lookups in FinishDailyCalTestSummary use it as their
    ' date.
    dailyCalTest.DateHourMinute_ = calrec.TStamp
    dailyCalTest.TestTypeCode = TestTypeCodeType.Item0

    dailyCalTest.UnitStackPipeID_ = FindUnitStackPipeIDForCID(mp, calrec.CID)
    If dailyCalTest.UnitStackPipeID_ Is Nothing Then
      MessageRaising.RaiseMessage(SeverityLevel.Error, "BDI-0352", _
                                  String.Format("Could not find CID '{0}' in monitor plan. This daily cal will not be accepted by EPA.", _
                                                calrec.CID), _
                                  New String() {"TStamp=" & calrec.TStamp.ToString, _
                                                "CalRecordID=" & CType(calrec.RecordID, String)})
      ' On this and the quarter-rejection paths the out value is cleared, so a False return from
      ' them always comes with dailyCalTest = Nothing.
      dailyCalTest = Nothing
      Return False
    End If

    dailyCalTest.CedarCalTimestamp_ = calrec.TStamp
    dailyCalTest.CedarCalDahsTimestamp_ = calrec.DahsTStamp

    If Not calrecZero Is Nothing _
    AndAlso Not calrecUpscale Is Nothing Then
      ' Zero ID first, then upscale, comma-separated. For example, records 101 and 102 give
      ' "101,102".
      dailyCalTest.CedarCalRecordIDs_ = calrecZero.RecordID.ToString & "," _
                                        & calrecUpscale.RecordID.ToString
    ElseIf Not calrecZero Is Nothing Then
      dailyCalTest.CedarCalRecordIDs_ = calrecZero.RecordID.ToString()
    ElseIf Not calrecUpscale Is Nothing Then
      dailyCalTest.CedarCalRecordIDs_ = calrecUpscale.RecordID.ToString()
    End If

    ' Create a new Daily Calibration Data object within the daily Test Summary object
    dailyCalTest.DailyCalibrationData.Add(New DailyCalibrationData)
    With dailyCalTest.DailyCalibrationData_

      ' Set the Is Online Calibration flag to false
      ' if either cal is periodic or offline
      .IsOnlineCal_ = True
      ' A single periodic record marks the whole test as not online, even if the other record is
      ' online.
      If (Not calrecZero Is Nothing _
          AndAlso calrecZero.OnlineStatus = CalOnlineStatus.Periodic) _
      OrElse (Not calrecUpscale Is Nothing _
          AndAlso calrecUpscale.OnlineStatus = CalOnlineStatus.Periodic) Then
        .IsOnlineCal_ = False
      End If

      ' Store calrecZero in dailyCalTest object
      If Not calrecZero Is Nothing Then
        If Not calrecZero.InjEndTStamp Is Nothing Then
          .ZeroInjectionDateHourMinute_ = calrecZero.InjEndTStamp.Value
        End If
        If Not calrecZero.ReferenceValue Is Nothing Then
          .ZeroReferenceValue = calrecZero.ReferenceValue.Value.ToString()
        End If
        If Not calrecZero.MeasuredValue Is Nothing Then
          .ZeroMeasuredValue = calrecZero.MeasuredValue.Value.ToString()
        End If

        If dailyCalTest.DateHourMinute_ < .ZeroInjectionDateHourMinute_ Then
          dailyCalTest.DateHourMinute_ = .ZeroInjectionDateHourMinute_
        End If

        latestTStamp = .ZeroInjectionDateHourMinute_
      End If

      ' Store calrecUpscale in dailyCalTest object
      If Not calrecUpscale Is Nothing Then
        If calrecUpscale.GasLevel = CalGasLevel.Mid Then
          .UpscaleGasCode = UpscaleGasCodeType.Mid
        Else
          .UpscaleGasCode = UpscaleGasCodeType.High
        End If

        If Not calrecUpscale.InjEndTStamp Is Nothing Then
          .UpscaleInjectionDateHourMinute_ = calrecUpscale.InjEndTStamp.Value
        End If
        If Not calrecUpscale.ReferenceValue Is Nothing Then
          .UpscaleReferenceValue = calrecUpscale.ReferenceValue.Value.ToString()
        End If
        If Not calrecUpscale.MeasuredValue Is Nothing Then
          .UpscaleMeasuredValue = calrecUpscale.MeasuredValue.Value.ToString()
        End If

        If dailyCalTest.DateHourMinute_ < .UpscaleInjectionDateHourMinute_ Then
          dailyCalTest.DateHourMinute_ = .UpscaleInjectionDateHourMinute_
        End If

        ' latestTStamp ends as the later of the zero and upscale injection times. It stays Nothing
        ' only when there is no zero record and no upscale record.
        If latestTStamp Is Nothing _
        OrElse .UpscaleInjectionDateHourMinute_ > latestTStamp.Value Then
          latestTStamp = .UpscaleInjectionDateHourMinute_
        End If

        ' Null or empty vendor IDs are stored unchanged. Others are trimmed and upper-cased.
        Dim vendorID As String = calrecUpscale.CylinderVendorID
        If Not String.IsNullOrEmpty(vendorID) Then
          vendorID = vendorID.Trim().ToUpper()
        End If
        .VendorIdentifier = vendorID
        .CylinderIdentifier = CylinderIDUtilities.FixCylinderID(calrecUpscale.CylinderID)
        .ExpirationDate_ = calrecUpscale.CylinderExpirationDate

        Dim gasCode As String = calrecUpscale.CylinderGasTypeCode
        ' Convert legacy (old) gas codes to new gas codes
        If GasTypeCodeUtilities.IsLegacyGasCode(gasCode) _
        AndAlso [Enum].IsDefined(GetType(GasTypeCodeUtilities.LegacyGasTypeCodesEnum), gasCode) Then
          Dim legacyGasCode As GasTypeCodeUtilities.LegacyGasTypeCodesEnum _
            = CType([Enum].Parse(GetType(GasTypeCodeUtilities.LegacyGasTypeCodesEnum), _
                                 gasCode), _
                    GasTypeCodeUtilities.LegacyGasTypeCodesEnum)
          gasCode = GasTypeCodeUtilities.ConvertLegacyCode(legacyGasCode)
          MessageRaising.RaiseMessage(SeverityLevel.Info, "BDI-0503", _
                                      String.Format("Using gas code '{0}' instead of '{1}'.", _
                                                    gasCode, legacyGasCode.ToString), _
                                      New String() {"TStamp=" & calrecUpscale.TStamp.ToString, _
                                                    "CalRecordID=" & CType(calrecUpscale.RecordID, String)})
        End If
        gasCode = GasTypeCodeUtilities.NormalizeGasTypeCodeList(gasCode)

        .UpscaleGasTypeCode = gasCode
      End If

    End With

    ' The quarter is decided by the last injection time, not by TStamp. A cal that starts before
    ' firstDateInQtr but ends inside the quarter is reported here.
    If Not latestTStamp Is Nothing Then
      ' At this point the latestTStamp variable is the last timestamp 
      ' (i.e injection time) within the entire cal record (whether that is zero or upscale)

      If CType(latestTStamp, Date) < firstDateInQtr Then
        ' This daily cal was injected in the previous quarter. Do not report it this quarter.
        MessageRaising.RaiseMessage(SeverityLevel.Info, "BDI-0534", "Daily cal ended in the previous quarter and will not be reported.", _
                                    New String() {"CID=" & calrec.CID, _
                                                  "TStamp=" & calrec.TStamp.ToString, _
                                                  "InjTime=" & latestTStamp.ToString,
                                                  "CalRecordID=" & CType(calrec.RecordID, String)})
        dailyCalTest = Nothing
        ' This flag lets the caller tell a cal that belongs to another quarter apart from a real
        ' error, because both return False.
        rejectedCalInOtherQuarter = True
        Return False

      ElseIf latestTStamp > lastDateInQtr Then
        ' This daily cal was injected in the following quarter. Do not report it this quarter.
        MessageRaising.RaiseMessage(SeverityLevel.Info, "BDI-0535", "Daily cal ended in the following quarter and will not be reported.", _
                                    New String() {"CID=" & calrec.CID, _
                                                  "TStamp=" & calrec.TStamp.ToString, _
                                                  "InjTime=" & latestTStamp.ToString,
                                                  "CalRecordID=" & CType(calrec.RecordID, String)})
        dailyCalTest = Nothing
        rejectedCalInOtherQuarter = True
        Return False

      End If

    End If

    '----------------------------------------------------------------
    ' Finish dailyCalTest object
    '----------------------------------------------------------------
    rVal = FinishDailyCalTestSummary(mp, monSpanDPAs, calrec, dailyCalTest) AndAlso rVal

    Return rVal

  End Function

  ''' <summary>
  ''' For a given quarter, determine which CIDs had daily cals.
  ''' </summary>
  ''' <param name="mp">The mon plan.</param>
  ''' <param name="startTime">The starting timestamp.</param>
  ''' <param name="endTime">The ending timestamp.</param>
  ''' <returns>An array. 
  ''' </returns>
  Private Shared Function GetCalsForQuarter_GetCIDs(ByVal mp As MonitoringPlan, 
                                                    ByVal startTime As Date, 
                                                    ByVal endTime As Date) As String()

    Dim forceSeparator As String = ";"
    ' The list starts with the separator so that every entry is enclosed in ";" on both sides. For
    ' example, after adding A1 and B2 it reads ";A1;B2;". This lets Contains match whole CIDs
    ' only, so "A1" is not found inside "A12".
    Dim cidList As String = forceSeparator

    For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_()
      For Each ms As MonitoringSystemData In usp.MonitoringSystemData()

        ' Only consider CEMS
        If ms.IsCEMSystem_ Then

          'Check if system was active during period
          If ms.BeginDateHour_() <= endTime AndAlso ms.EndDateHour_() >= startTime Then

            'Look in mon sys comps
            For Each msc As MonitoringSystemComponentData In ms.MonitoringSystemComponentData

              'Check if comp active during period
              If msc.BeginDateHour_ <= endTime AndAlso msc.EndDateHour_ >= startTime Then

                'Check CompType
                Dim ci As ComponentData = usp.FindComponent_(msc.CID_)
                ' Components not found at this location are skipped.
                If Not ci Is Nothing AndAlso ci.CanBeCalibratedDaily_() Then

                  ' A component shared by several systems is listed once, in first-seen order.
                  If Not cidList.Contains(forceSeparator & ci.CID_ & forceSeparator) Then
                    cidList &= ci.CID_ & forceSeparator
                  End If

                End If

              End If
            Next

          End If
        End If

      Next
    Next

    ' Convert to an array of strings
    Return cidList.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)

  End Function

  ''' <summary>
  ''' For a given quarter, determine which MIDs were reported 
  ''' in the monitor plan.
  ''' </summary>
  ''' <param name="mp">The mon plan.</param>
  ''' <param name="startTime">The starting timestamp.</param>
  ''' <param name="endTime">The ending timestamp.</param>
  ''' <returns>An array. 
  ''' </returns>
  Private Shared Function GetCalsForQuarter_GetMIDs(ByVal mp As MonitoringPlan, 
                                                    ByVal startTime As Date, 
                                                    ByVal endTime As Date) As String()

    Dim forceSeparator As String = ";"
    Dim midList As String = forceSeparator

    For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_()
      For Each ms As MonitoringSystemData In usp.MonitoringSystemData()

        ' Only consider CEMS
        If ms.IsCEMSystem_ Then

          'Check if system was active during period
          If ms.BeginDateHour_() <= endTime AndAlso ms.EndDateHour_() >= startTime Then

            'Look in mon sys comps
            For Each msc As MonitoringSystemComponentData In ms.MonitoringSystemComponentData

              'Check if comp active during period
              If msc.BeginDateHour_ <= endTime AndAlso msc.EndDateHour_ >= startTime Then

                'Check CompType
                Dim ci As ComponentData = usp.FindComponent_(msc.CID_)
                If Not ci Is Nothing AndAlso ci.CanBeCalibratedDaily_() Then

                  ' One entry per CEM system that has at least one daily-calibratable component
                  ' active in the period. Duplicates are suppressed the same way as for CIDs.
                  If Not midList.Contains(forceSeparator & ms.MID_ & forceSeparator) Then
                    midList &= ms.MID_ & forceSeparator
                  End If

                End If

              End If
            Next

          End If
        End If

      Next
    Next

    ' Convert to an array of strings
    Return midList.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)

  End Function

  ''' <summary>
  ''' For a given CID, return a list of gas types from CEDAR that
  ''' are currently being used by this component.
  ''' </summary>
  ''' <param name="mp">The monitoring plan.</param>
  ''' <param name="di">The CEDAR bridge.</param>
  ''' <returns>An array of CEDAR PIDs 
  ''' </returns>
  Private Shared Function GetCalsForQuarter_GetCalPIDs(ByVal mp As MonitoringPlan, 
                                                       ByVal di As DIWrapper, 
                                                       ByVal breezeConfig As BreezeHourlyConfigDictionary,
                                                       Optional ByVal interferenceChecks As Boolean = False) As Integer()

    Dim midList As New List(Of Integer)()
    Dim midArray As Integer() = If(interferenceChecks, di.GetListOf75IntfCheckPIDs(), di.GetListOf75CalPIDs())
    ' Nothing is returned both here and when no PID qualifies, never an empty array, so callers
    ' must check for Nothing.
    If midArray Is Nothing Then
      Return Nothing
    End If

    For Each mid As Integer In midArray
      Dim plantID As String = di.Utils_GetORISCodeForCedarUnit(mid)
      Dim unitID As String = di.Utils_GetEDRUnitIDForCedarUnit(mid)

      If Not String.IsNullOrEmpty(plantID) Then plantID = plantID.Trim()
      If Not String.IsNullOrEmpty(unitID) Then unitID = unitID.Trim()

      Dim IDOK As Boolean = True
      Dim plantIDNum As Integer
      ' A missing or non-numeric plant ID excludes the unit. TryParse returns False for Nothing.
      If Not Integer.TryParse(plantID, plantIDNum) Then
        IDOK = False
      End If

      ' Ignore all cedar units that do not match this mon plan's plant ID
      If IDOK _
      AndAlso plantIDNum = mp.ORISCode_ _
      AndAlso Not mp.FindUnitStackPipe_(unitID) Is Nothing Then

        ' This cedar unit ID matches a unit stack pipe ID in the mon plan

        ' Check for calibration_exclude
        Dim calExclRecord As BreezeHourlyConfigRecord = Nothing
        ' The exclusion is looked up per plant, unit and PID, with the PID string in square
        ' brackets as the last key part.
        calExclRecord = breezeConfig.ItemOrNothing(plantIDNum, unitID, _
          BreezeHourlyParameterEnum.Calibration_Exclude, _
          String.Format("[{0}]", PIDFunctions.PIDToStr(mid)))
        ' A PID is excluded only when its record is of Number type and its value converts to True.
        ' A record of any other type leaves the PID included.
        If Not calExclRecord Is Nothing _
        AndAlso calExclRecord.DataSourceType = DataSourceTypeEnum.Number _
        AndAlso Convert.ToBoolean(calExclRecord.DataSourceNumber) Then
          IDOK = False
        End If

        If IDOK Then midList.Add(mid)
      End If
    Next

    If midList.Count = 0 Then
      Return Nothing
    End If

    Return midList.ToArray()

  End Function

  ''' <summary>
  ''' For a given plant and unit, return a dictionary of injection offset values to be used when bypassing the extractor.
  ''' Keys are CEDAR PIDs
  ''' Values are offsets, in minutes
  ''' </summary>
  ''' <param name="breezeConfig">The breeze config parameters</param>
  ''' <returns>A dictionary like this: {389, 3}</returns>
  Private Shared Function GetInjectionOffsets(ByVal breezeConfig As BreezeHourlyConfigDictionary) As Dictionary(Of Integer, Integer)

    Dim offsets As Dictionary(Of Integer, Integer) = New Dictionary(Of Integer, Integer)()

    ' With no config the result is an empty dictionary, never Nothing.
    If Not breezeConfig Is Nothing Then
      For Each config As BreezeHourlyConfigRecord In breezeConfig.Values
        If config.Parameter = BreezeHourlyParameterEnum.Calibration_InjOffset _
        AndAlso PIDFunctions.IsPID(config.FuelType, False) Then
          ' When several records name the same PID, the last one enumerated from breezeConfig.Values
          ' wins.
          If offsets.ContainsKey(PIDFunctions.StrToPID(config.FuelType, False)) Then
            offsets(PIDFunctions.StrToPID(config.FuelType, False)) = Convert.ToInt32(config.DataSourceNumber)
          Else
            offsets.Add(PIDFunctions.StrToPID(config.FuelType, False), Convert.ToInt32(config.DataSourceNumber))
          End If
        End If
      Next
    End If

    Return offsets

  End Function

  ''' <summary>
  ''' Given a CID, find a usp in this mon plan that contains it.
  ''' NOTE: This is an error condition and really should never happen unless the user
  ''' has ignored lots of warnings and failed to add a CID at a location to a mon plan.
  ''' Return Nothing if a unit cannot be found.
  ''' </summary>
  ''' <param name="mp">The mon plan</param>
  ''' <param name="cid">The CID</param>
  Private Shared Function FindUnitStackPipeIDForCID(ByVal mp As MonitoringPlan, 
                                                    ByVal cid As String) As String

    ' Null or empty CIDs return Nothing without searching.
    If String.IsNullOrEmpty(cid) Then
      Return Nothing
    End If

    For Each uspi As IUnitStackPipe In mp.UnitsStacksPipes_()
      ' The first location that contains the CID wins, in the order of UnitsStacksPipes_.
      If Not uspi.FindComponent_(cid) Is Nothing Then
        Return uspi.ID_()
      End If
    Next

    Return Nothing

  End Function

  Private Shared Function AssembleKeyForMonSpanDPADictionary(ByVal uspID As String, 
                                                             ByVal componentType As ComponentTypeCodeType, 
                                                             ByVal monPlanSpanScale As SpanScaleCodeType) As String

    Dim compType As SpanComponentTypeCodeType
    Select Case componentType
      Case ComponentTypeCodeType.NOX
        compType = SpanComponentTypeCodeType.NOX

      Case ComponentTypeCodeType.O2
        compType = SpanComponentTypeCodeType.O2

      Case ComponentTypeCodeType.CO2
        compType = SpanComponentTypeCodeType.CO2

      Case ComponentTypeCodeType.HG
        compType = SpanComponentTypeCodeType.Hg

      Case ComponentTypeCodeType.SO2
        compType = SpanComponentTypeCodeType.SO2

      Case ComponentTypeCodeType.FLOW
        compType = SpanComponentTypeCodeType.FLOW
        ' Flow has only a low-scale span key. An empty return means "no key", and callers test for
        ' it with IsNullOrEmpty.
        If monPlanSpanScale <> SpanScaleCodeType.Low Then Return ""

      Case Else
        MessageRaising.RaiseMessage(SeverityLevel.Error, "BDI-0262", _
          String.Format("Unknown component type '{0}'. Software cannot report this daily cal.", _
            componentType.ToString))
        Return ""
    End Select

    ' The key combines location, span component type and scale, for example "CS001+NOX+Low".
    Return String.Format("{0}+{1}+{2}", uspID, compType.ToString, monPlanSpanScale.ToString)

  End Function

  ''' <summary>
  ''' Given an incomplete daily cal summary object, fill in the details based on 
  ''' what is in the monitor plan and the cal record.
  ''' </summary>
  ''' <param name="mp">The monitor plan.</param>
  ''' <param name="monSpanDPAs">A dictionary of typical instrument spans</param>
  ''' <param name="cedarCalRecord">The cedar cal record</param>
  ''' <param name="dailyCalTest">The (partially complete) daily test summary data object</param>
  ''' <returns>False if an error occurred.</returns>
  Private Shared Function FinishDailyCalTestSummary(ByVal mp As MonitoringPlan, 
                                                    ByVal monSpanDPAs As DPADictionary, 
                                                    ByVal cedarCalRecord As CalRecord, 
                                                    ByVal dailyCalTest As DailyTestSummaryData) As Boolean

    ' Find things in the dalyCalTest data needed to look up what Mon Plan spans should be used
    Dim usp As IUnitStackPipe = mp.FindUnitStackPipe_(dailyCalTest.UnitStackPipeID_)
    ' The component is searched across all locations, and the first match is used. The location
    ' itself is looked up separately by the ID stored on the test.
    Dim msci As ComponentData = Nothing
    For Each uspi As IUnitStackPipe In mp.UnitsStacksPipes_()
      msci = uspi.FindComponent_(dailyCalTest.CID_)
      If Not msci Is Nothing Then Exit For
    Next
    ' This failure returns False without raising a message.
    If msci Is Nothing OrElse usp Is Nothing Then Return False

    Dim monSpanDPAKeyLow As String = AssembleKeyForMonSpanDPADictionary(dailyCalTest.UnitStackPipeID_, _
                                                                         msci.ComponentTypeCode, _
                                                                         SpanScaleCodeType.Low)
    Dim monSpanDPAKeyHigh As String = AssembleKeyForMonSpanDPADictionary(dailyCalTest.UnitStackPipeID_, _
                                                                         msci.ComponentTypeCode, _
                                                                         SpanScaleCodeType.High)

    ' Both keys are empty only for a component type unknown to AssembleKeyForMonSpanDPADictionary,
    ' which has already raised BDI-0262.
    If String.IsNullOrEmpty(monSpanDPAKeyLow) AndAlso String.IsNullOrEmpty(monSpanDPAKeyHigh) Then
      ' Bad component type. Error condition.
      MessageRaising.RaiseMessage(SeverityLevel.Error, "BDI-0263", _
                                  String.Format("Software cannot determine what instrument span to read from monitor plan. Software cannot report this daily cal.", _
                                                cedarCalRecord.AnalyzerScale.ToString), _
                                  New String() {"CID=" & msci.CID_, _
                                                "ComponentType=" & msci.ComponentTypeCode.ToString, _
                                                "TStamp=" & cedarCalRecord.TStamp.ToString, _
                                                "CalRecordID=" & CType(cedarCalRecord.RecordID, String)})
      Return False

    End If

    ' Look into existing DPAs to find typical spans for this CID
    Dim monSpanDPALow As DPA(Of MonitoringSpanData) = DirectCast(monSpanDPAs.ItemOrNothing(monSpanDPAKeyLow), DPA(Of MonitoringSpanData))
    Dim monSpanDPAHigh As DPA(Of MonitoringSpanData) = DirectCast(monSpanDPAs.ItemOrNothing(monSpanDPAKeyHigh), DPA(Of MonitoringSpanData))

    'Check for nothing, if so retrieve dpa and add to collection
    If monSpanDPALow Is Nothing Then
      ' Span DPAs are cached in monSpanDPAs across calls by key. One is added only when it was
      ' found and the key is non-empty, so a missing DPA is fetched again on every call.
      monSpanDPALow = usp.GetMonitoringSpanDPAForQuarter_(dailyCalTest.DateHourMinute_, _
        msci.ComponentTypeCode, _
        SpanScaleCodeType.Low)
      If Not monSpanDPALow Is Nothing AndAlso Not String.IsNullOrEmpty(monSpanDPAKeyLow) Then monSpanDPAs.Add(monSpanDPAKeyLow, monSpanDPALow)
    End If

    ' For FLOW and SO2, no high-scale span is fetched here. A high span for them is used only if
    ' already present in monSpanDPAs.
    If monSpanDPAHigh Is Nothing _
    AndAlso msci.ComponentTypeCode <> ComponentTypeCodeType.FLOW _
    AndAlso msci.ComponentTypeCode <> ComponentTypeCodeType.SO2 Then
      monSpanDPAHigh = usp.GetMonitoringSpanDPAForQuarter_(dailyCalTest.DateHourMinute_, _
        msci.ComponentTypeCode, _
        SpanScaleCodeType.High)
      If Not monSpanDPAHigh Is Nothing AndAlso Not String.IsNullOrEmpty(monSpanDPAKeyHigh) Then monSpanDPAs.Add(monSpanDPAKeyHigh, monSpanDPAHigh)
    End If

    Dim monSpanValHighRangeIsDefault As Boolean = False

    Dim monSpanValHighRangeExists As Boolean = False
    Dim monSpanValLowRangeExists As Boolean = False
    Dim monSpanValLow As Nullable(Of Decimal) = Nothing
    Dim monSpanValHigh As Nullable(Of Decimal) = Nothing

    Dim monSpanLow As MonitoringSpanData = Nothing
    If Not monSpanDPALow Is Nothing Then
      monSpanLow = monSpanDPALow.GetValue(dailyCalTest.DateHourMinute_)

      If Not monSpanLow Is Nothing Then

        ' When the low span carries a default high range, its span value is not used, so the low
        ' range counts as absent below.
        monSpanValHighRangeIsDefault = Not (monSpanLow.DefaultHighRange_() Is Nothing)

        If Not monSpanValHighRangeIsDefault Then
          monSpanValLow = monSpanLow.SpanValue_
        End If

        ' A range counts as present only with a span value above zero. A null span value counts as
        ' zero.
        monSpanValLowRangeExists = (monSpanValLow.GetValueOrDefault() > 0D)

      End If
    End If

    Dim monSpanHigh As MonitoringSpanData = Nothing
    If Not monSpanDPAHigh Is Nothing Then

      monSpanHigh = monSpanDPAHigh.GetValue(dailyCalTest.DateHourMinute_)

      If Not monSpanHigh Is Nothing Then
        monSpanValHigh = monSpanHigh.SpanValue_
      End If

      ' This is set whenever a high DPA exists, even if it has no span at the test date. In that
      ' case the value is null and the result is False.
      monSpanValHighRangeExists = (monSpanValHigh.GetValueOrDefault() > 0D)
    End If

    ' Decide whether to report a low-scale or high-scale cal
    If monSpanValLowRangeExists = False AndAlso monSpanValHighRangeExists = False Then
      MessageRaising.RaiseMessage(SeverityLevel.Error, "BDI-0264", _
                                  String.Format("Analyzer scale '{0}' in cal record is not consistent with monitor plan. Mon plan does not define high or low ranges for this parameter. Software cannot report this daily cal.", _
                                                cedarCalRecord.AnalyzerScale.ToString), _
                                  New String() {"CID=" & msci.CID_, _
                                                "ComponentType=" & msci.ComponentTypeCode.ToString, _
                                                "TStamp=" & cedarCalRecord.TStamp.ToString, _
                                                "CalRecordID=" & CType(cedarCalRecord.RecordID, String)})
      Return False

    ElseIf monSpanValHighRangeExists AndAlso monSpanValLowRangeExists = False _
    AndAlso monSpanValHighRangeIsDefault = False Then
      ' MON PLAN IS INCORRECT!
      MessageRaising.RaiseMessage(SeverityLevel.Error, "BDI-0265", _
                                  "Monitor plan defines a low range but no high range or default high range (MON PLAN IS INCORRECT).", _
                                  New String() {"CID=" & msci.CID_, _
                                                "ComponentType=" & msci.ComponentTypeCode.ToString, _
                                                "TStamp=" & cedarCalRecord.TStamp.ToString, _
                                                "CalRecordID=" & CType(cedarCalRecord.RecordID, String)})
    End If

    ' Each remaining step can reject the cal, and any False ends processing here.
    If Not FinishDailyCalTestSummary_DetermineSpanScale(dailyCalTest, msci, cedarCalRecord, _
                                                        monSpanValHighRangeIsDefault, monSpanValLowRangeExists, monSpanValHighRangeExists, _
                                                        monSpanValLow, monSpanValHigh) Then Return False

    If Not FinishDailyCalTestSummary_Determine_CE_APS_TestResult(dailyCalTest, msci, _
                                                                 cedarCalRecord, _
                                                                 monSpanLow, monSpanHigh) Then Return False

    Return True

  End Function

#End Region

End Class
End Namespace
