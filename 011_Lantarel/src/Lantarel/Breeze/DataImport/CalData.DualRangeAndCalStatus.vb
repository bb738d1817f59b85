' Supports hourly calibration-status handling during data import. It keeps per-item arrays of data
' by date in a shared DPADictionary, keyed by names that HourlyParameterFunctions.AssembleItemName
' builds from a plant code, a unit/stack/pipe ID and a parameter enum. The setup functions add any
' missing status or numeric array to that dictionary, so later lookups by the same key find it. A
' status string for one hour is parsed into an out-of-control status plus a list of calibration
' start/end intervals. For dual-range analyzers, the op-time, CID and high/low range status arrays
' are fetched, and intervals from the two ranges are merged to find when calibration ended in the
' hour.
Imports System.Globalization
Imports Lantarel.Breeze
Imports Lantarel.Breeze.XmlEmissions
Imports Lantarel.Breeze.XmlQACert

Imports Lantarel.Common

Imports Lantarel.Common.General
Imports Lantarel.Common.General.StringParsing

Namespace Lantarel.Breeze.DataImport
Partial Public Class CalData

    ''' <summary>
    ''' Fills four output arrays for a dual-range check. It returns False when the op-time or CID
    ''' array is missing. The high/low status outputs stay Nothing when the parameter has no range
    ''' pair or either range array is missing, and the return value does not change in that case.
    ''' </summary>
    Private Shared Function CalcDualRangeOOC_GetDPAs(ByVal mp As Lantarel.Breeze.XmlMonPlan.MonitoringPlan, ByVal br As BreezeHourlyConfigRecord,
                                                     ByVal rawHourlyData As DPADictionary,
                                                     ByRef optimeDPA As IDPANumeric, ByRef cidDPA As DPA(Of String),
                                                     ByRef calStatusDPAHighRange As DPA(Of String), ByRef calStatusDPALowRange As DPA(Of String)) As Boolean
        ' Only the missing op-time case clears this flag without returning. The CID and
        ' range-status lookups still run, so a caller can get False together with filled outputs.
        Dim returnValue As Boolean = True
        ' All outputs are reset first, so any early return leaves Nothing rather than values from
        ' an earlier call.
        cidDPA = Nothing
        optimeDPA = Nothing
        calStatusDPAHighRange = Nothing
        calStatusDPALowRange = Nothing

        Dim optimeDPAItemName As String = HourlyParameterFunctions.AssembleItemName(br.ORIS, br.UnitStackPipeID, BreezeHourlyParameterEnum.Unit_Time)
        ' TryCast makes an entry of the wrong type behave the same as a missing one.
        optimeDPA = TryCast(rawHourlyData.ItemOrNothing(optimeDPAItemName), IDPANumeric)
        If optimeDPA Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, UserDisplayLevel.Advanced, "BDI-0360", _
                       "Can't determine hourly cal status. Can't find unit op-time.", _
                           {"Key=" + optimeDPAItemName})
            returnValue = False
        End If

        ' A missing CID array returns False at once, so the status outputs stay Nothing while
        ' optimeDPA may already be set.
        cidDPA = TryCast(rawHourlyData.ItemOrNothing(br.ItemName), DPA(Of String))
        If cidDPA Is Nothing Then
            'This shouldn't happen.
            MessageRaising.RaiseMessage(SeverityLevel.Error, UserDisplayLevel.Advanced, "BDI-0342", _
                       "Can't determine hourly cal status. Can't find CID data.", _
                           {"Key=" + br.ItemName})
            Return False
        End If

        Dim oorHighRangeCalStatusItemName As String = Nothing
            Dim oorLowRangeCalStatusItemName As String = Nothing

        ' Only these five CID parameters map to a high/low pair. For O2 and CO2 the high range is
        ' the plain QACalStatus parameter, and any other parameter leaves both names Nothing.
        Select Case br.Parameter
            Case BreezeHourlyParameterEnum.NOxppm_CID
                oorHighRangeCalStatusItemName = HourlyParameterFunctions.AssembleItemName(br.ORIS, br.UnitStackPipeID, BreezeHourlyParameterEnum.NOxppm_QACalStatusHighRange)
                oorLowRangeCalStatusItemName = HourlyParameterFunctions.AssembleItemName(br.ORIS, br.UnitStackPipeID, BreezeHourlyParameterEnum.NOxppm_QACalStatusLowRange)
            Case BreezeHourlyParameterEnum.SO2ppm_CID
                oorHighRangeCalStatusItemName = HourlyParameterFunctions.AssembleItemName(br.ORIS, br.UnitStackPipeID, BreezeHourlyParameterEnum.SO2ppm_QACalStatusHighRange)
                oorLowRangeCalStatusItemName = HourlyParameterFunctions.AssembleItemName(br.ORIS, br.UnitStackPipeID, BreezeHourlyParameterEnum.SO2ppm_QACalStatusLowRange)
            Case BreezeHourlyParameterEnum.O2Dry_CID
                oorHighRangeCalStatusItemName = HourlyParameterFunctions.AssembleItemName(br.ORIS, br.UnitStackPipeID, BreezeHourlyParameterEnum.O2Dry_QACalStatus)
                oorLowRangeCalStatusItemName = HourlyParameterFunctions.AssembleItemName(br.ORIS, br.UnitStackPipeID, BreezeHourlyParameterEnum.O2Dry_QACalStatusLowRange)
            Case BreezeHourlyParameterEnum.O2Wet_CID
                oorHighRangeCalStatusItemName = HourlyParameterFunctions.AssembleItemName(br.ORIS, br.UnitStackPipeID, BreezeHourlyParameterEnum.O2Wet_QACalStatus)
                oorLowRangeCalStatusItemName = HourlyParameterFunctions.AssembleItemName(br.ORIS, br.UnitStackPipeID, BreezeHourlyParameterEnum.O2Wet_QACalStatusLowRange)
            Case BreezeHourlyParameterEnum.CO2_CID
                oorHighRangeCalStatusItemName = HourlyParameterFunctions.AssembleItemName(br.ORIS, br.UnitStackPipeID, BreezeHourlyParameterEnum.CO2_QACalStatus)
                oorLowRangeCalStatusItemName = HourlyParameterFunctions.AssembleItemName(br.ORIS, br.UnitStackPipeID, BreezeHourlyParameterEnum.CO2_QACalStatusLowRange)
        End Select

        ' This returns returnValue rather than False, so a parameter without a range pair can
        ' still report success with Nothing status outputs.
        If oorHighRangeCalStatusItemName Is Nothing OrElse oorLowRangeCalStatusItemName Is Nothing Then
            'Couldn't find the corresponding high/low range parameter. 
            'This shouldn't happen because we shouldn't have gotten this far if there wasn't such a parameter.
            Return returnValue
        End If

        calStatusDPAHighRange = TryCast(rawHourlyData.ItemOrNothing(oorHighRangeCalStatusItemName), DPA(Of String))
        calStatusDPALowRange = TryCast(rawHourlyData.ItemOrNothing(oorLowRangeCalStatusItemName), DPA(Of String))
        ' Both outputs are cleared when either one is missing, so callers get both range arrays or
        ' neither.
        If calStatusDPAHighRange Is Nothing OrElse calStatusDPALowRange Is Nothing Then
            'This shouldn't happen. There should have been default data at the begining of the qtr and then more 
            'data from the gp xml whenever a cal status may have changed during the quarter.
            calStatusDPAHighRange = Nothing
            calStatusDPALowRange = Nothing
        End If

        Return returnValue
    End Function

  ''' <summary>
  ''' For an out of control cal in one range, takes one cal from the cal list for this hour for that range, plus all the list for the other range for this hour, and determines when calibration ended in the hour.
  ''' The actuall end of calibration is when the latest out-of-cal event ends in the hour.
  ''' </summary>
  ''' <param name="timestampForHour"></param>
  ''' <param name="oneCal"></param>
  ''' <param name="calsInHourForOtherRange"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Private Shared Function CalcDualRangeOOC_DetermineCalEndTime(ByVal timestampForHour As DateTime, _
                                                              ByVal oneCal As OneCalResult, _
                                                              ByVal calsInHourForOtherRange As List(Of OneCalResult)) As DateTime
    ' The merged end starts at oneCal's own end and can only move later.
    Dim calibrationDoneTime As DateTime = oneCal.CalEndTime

    '(1) Figure out list end. Just take abs latest end time of overlapping events.

    'Find effective latest end time between corresponding cals for both ranges
    For Each ACalFromOtherRange As OneCalResult In calsInHourForOtherRange
      ' A cal from the other range counts when its start or its end lies within oneCal's start and
      ' end, bounds included, or when it spans all of oneCal.
      If (DateTime.Compare(ACalFromOtherRange.CalStartTime, oneCal.CalStartTime) >= 0 AndAlso DateTime.Compare(ACalFromOtherRange.CalStartTime, oneCal.CalEndTime) <= 0) OrElse _
         (DateTime.Compare(ACalFromOtherRange.CalEndTime, oneCal.CalStartTime) >= 0 AndAlso DateTime.Compare(ACalFromOtherRange.CalEndTime, oneCal.CalEndTime) <= 0) OrElse _
         (DateTime.Compare(ACalFromOtherRange.CalStartTime, oneCal.CalStartTime) <= 0 AndAlso DateTime.Compare(ACalFromOtherRange.CalEndTime, oneCal.CalEndTime) >= 0) Then
        ' For example, with oneCal 10:05–10:20, an other-range cal 10:15–10:32 overlaps and moves
        ' the end to 10:32, while 10:25–10:40 is ignored. Overlap is tested only against oneCal's
        ' original bounds, not chained through other cals.
        If DateTime.Compare(ACalFromOtherRange.CalEndTime, calibrationDoneTime) > 0 Then
          calibrationDoneTime = ACalFromOtherRange.CalEndTime
        End If
      End If
    Next

    '(2) Convert end time to representative PHD end timestamp like cal end max.
    Dim returnValue As DateTime

    ' Only the minute of the merged end is kept, added to timestampForHour. Seconds and the date
    ' of the parsed times are dropped, which matters because parsed times carry no real date.
    returnValue = timestampForHour.AddMinutes(calibrationDoneTime.Minute)
    ' An end in the next clock hour gets one extra hour, including the 23→0 wrap. With
    ' timestampForHour 14:00 and an end of 15:03, the result is 14:03 and then 15:03. An end in
    ' the same hour, for example 14:48, gives 14:48.
    If calibrationDoneTime.Hour = timestampForHour.Hour + 1 OrElse (calibrationDoneTime.Hour = 0 AndAlso timestampForHour.Hour = 23) Then
      returnValue = returnValue.AddHours(1)
    End If

    Return returnValue
  End Function

  ''' <summary>
  ''' Null or empty text returns an info object holding only the text. Otherwise each
  ''' comma-separated token is read either as an out-of-control keyword or as a calibration interval
  ''' "start-end". An interval may end in " Fail" and may be wrapped in parentheses to mark it
  ''' offline.
  ''' </summary>
  Public Shared Function ParseCalStatusString(ByVal calStatus As String) As CalData.HourlyCalStatusInfo
    Dim returnValue As New HourlyCalStatusInfo
    returnValue.CalStatusText = calStatus

    If String.IsNullOrEmpty(calStatus) Then
      Return returnValue
    End If

    ' For example, "OOC-failed, (10:05-10:20) Fail, 10:30-10:45" gives OOC_Failed, CalFailedInHour
    ' True, and two cals: 10:05–10:20 failed and offline, then 10:30–10:45.
    Dim items() As String = calStatus.Split(","c)
    For Each item As String In items
      item = item.Trim()
      If String.IsNullOrEmpty(item) Then
        Continue For
      End If

      ' Keywords must match exactly and are case-sensitive after trimming. When several appear,
      ' the last one sets OOCStatus.
      Select Case item

        Case "OOC-dual"
          returnValue.OOCStatus = OOCStatus.OOC_Dual
          Continue For

        Case "OOC-expired"
          returnValue.OOCStatus = OOCStatus.OOC_Expired
          Continue For

        Case "OOC-expired-noSGP"
          returnValue.OOCStatus = OOCStatus.OOC_Expired_NoSGP
          Continue For

        Case "OOC-failed"
          returnValue.OOCStatus = OOCStatus.OOC_Failed
          Continue For

        Case "OOC-nsd"
          returnValue.OOCStatus = OOCStatus.OOC_NSD
          Continue For

        Case "OOC?-nsd"
          returnValue.OOCStatus = OOCStatus.OOC_ProbableNSD
          Continue For

        Case "DefaultHighRange"
          returnValue.OOCStatus = OOCStatus.NA_DefaultHighRange
          Continue For

      End Select


      Dim obj As New OneCalResult
      ' " Fail" is removed before the parenthesis check so "(a-b) Fail" is read as both failed and
      ' offline. Replace removes every occurrence of " Fail" in the token.
      If item.EndsWith(" Fail") Then
        obj.Failed = True
        ' The hour is flagged as failed even if the token's times later fail to parse and the
        ' token is dropped.
        returnValue.CalFailedInHour = True
        item = item.Replace(" Fail", Nothing)
      End If
      If item.StartsWith("(") Then
        obj.IsOffline = True
        item = item.Trim("("c, ")"c)
      End If

      ' A token that is not a keyword must contain a hyphen. The text before the first hyphen is
      ' the start and the rest is the end.
      Dim timeStartText As String = item.Substring(0, item.IndexOf("-"c))
      Dim timeEndText As String = item.Substring(item.IndexOf("-"c) + 1)

      Dim dateTimeTemp As New DateTime
      ' NoCurrentDateDefault gives a time-only string the date 0001-01-01 instead of today, so
      ' only hour and minute are meaningful downstream. An unparsable start or end silently skips
      ' the token.
      If DateTime.TryParse(timeStartText, DateTimeFormatInfo.GetInstance(Nothing), Globalization.DateTimeStyles.NoCurrentDateDefault, dateTimeTemp) = False Then
        Continue For
      End If
      obj.CalStartTime = dateTimeTemp

      dateTimeTemp = New DateTime
      If DateTime.TryParse(timeEndText, DateTimeFormatInfo.GetInstance(Nothing), Globalization.DateTimeStyles.NoCurrentDateDefault, dateTimeTemp) = False Then
        Continue For
      End If
      obj.CalEndTime = dateTimeTemp

      ' Only tokens whose start and end both parsed reach the list.
      returnValue.CalsInHour.Add(obj)
    Next

    Return returnValue
  End Function

  ''' <summary>
  ''' Set up DPAInfo objects to hold hourly cal status.
  ''' </summary>
  ''' <param name="dts"></param>
  ''' <param name="mp"></param>
  ''' <param name="rawHourlyData"></param>
  ''' <remarks></remarks>
  Private Shared Function GetHourlyCalStatusDataForQuarter_SetupDPAInfo(ByVal dts As Lantarel.Breeze.XmlEmissions.DailyTestSummaryData, _
                                                                        ByVal mp As Lantarel.Breeze.XmlMonPlan.MonitoringPlan, _
                                                                        ByVal firstDateInQtr As DateTime, _
                                                                        ByVal rawHourlyData As DPADictionary) As CalDPAInfo
    ' Picks the status item name from the component type and the span scale: L selects the low
    ' range and any other value selects the high range. For O2 the moisture basis is also used.
    ' Each named array is then ensured in rawHourlyData. Any exception raised in the lookup or
    ' setup is reported as warning BDI-0357 and yields Nothing.
    Try
      Dim compInfo As Lantarel.Breeze.XmlMonPlan.ComponentData = mp.FindUnitStackPipe_(dts.UnitStackPipeID_).FindComponent_(dts.CID_())

      Dim returnValue As New CalDPAInfo(dts.UnitStackPipeID_, dts.CID_())
      Dim calStatusItemName As String = Nothing
      Dim intfStatusItemName As String = Nothing
      Dim calStatusItemName_O2Wet As String = Nothing

      ' Component types not listed here leave every name Nothing, so an empty CalDPAInfo is
      ' returned. FLOW ignores span scale and also sets up the interference-check status.
      Select Case compInfo.ComponentTypeCode
        Case Lantarel.Breeze.XmlMonPlan.ComponentTypeCodeType.NOX
          If dts.SpanScaleCode = SpanScaleCodeType.L Then
            calStatusItemName = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_(), dts.UnitStackPipeID_, BreezeHourlyParameterEnum.NOxppm_QACalStatusLowRange, Nothing)
          Else
            calStatusItemName = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_(), dts.UnitStackPipeID_, BreezeHourlyParameterEnum.NOxppm_QACalStatusHighRange, Nothing)
          End If

        Case Lantarel.Breeze.XmlMonPlan.ComponentTypeCodeType.SO2
          If dts.SpanScaleCode = SpanScaleCodeType.L Then
            calStatusItemName = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_(), dts.UnitStackPipeID_, BreezeHourlyParameterEnum.SO2ppm_QACalStatusLowRange, Nothing)
          Else
            calStatusItemName = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_(), dts.UnitStackPipeID_, BreezeHourlyParameterEnum.SO2ppm_QACalStatusHighRange, Nothing)
          End If

        Case Lantarel.Breeze.XmlMonPlan.ComponentTypeCodeType.CO2
          If dts.SpanScaleCode = SpanScaleCodeType.L Then
            calStatusItemName = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_(), dts.UnitStackPipeID_, BreezeHourlyParameterEnum.CO2_QACalStatusLowRange, Nothing)
          Else
            calStatusItemName = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_(), dts.UnitStackPipeID_, BreezeHourlyParameterEnum.CO2_QACalStatus, Nothing)
          End If

        Case Lantarel.Breeze.XmlMonPlan.ComponentTypeCodeType.FLOW
          calStatusItemName = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_(), dts.UnitStackPipeID_, BreezeHourlyParameterEnum.Flow_QACalStatus, Nothing)
          intfStatusItemName = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_(), dts.UnitStackPipeID_, BreezeHourlyParameterEnum.Flow_QAIntfCheckStatus, Nothing)

        Case Lantarel.Breeze.XmlMonPlan.ComponentTypeCodeType.O2
          Select Case compInfo.BasisCode
            Case Lantarel.Breeze.XmlMonPlan.BasisCodeType.Dry
              If dts.SpanScaleCode = SpanScaleCodeType.L Then
                calStatusItemName = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_(), dts.UnitStackPipeID_, BreezeHourlyParameterEnum.O2Dry_QACalStatusLowRange, Nothing)
              Else
                calStatusItemName = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_(), dts.UnitStackPipeID_, BreezeHourlyParameterEnum.O2Dry_QACalStatus, Nothing)
              End If
            Case Lantarel.Breeze.XmlMonPlan.BasisCodeType.Wet
              If dts.SpanScaleCode = SpanScaleCodeType.L Then
                calStatusItemName = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_(), dts.UnitStackPipeID_, BreezeHourlyParameterEnum.O2Wet_QACalStatusLowRange, Nothing)
              Else
                calStatusItemName = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_(), dts.UnitStackPipeID_, BreezeHourlyParameterEnum.O2Wet_QACalStatus, Nothing)
              End If
            ' Dry-and-wet O2 gets two arrays: the dry one in CalStatusDPA and the wet one in
            ' CalStatusDPA_O2Wet.
            Case Lantarel.Breeze.XmlMonPlan.BasisCodeType.DryAndWet
              If dts.SpanScaleCode = SpanScaleCodeType.L Then
                calStatusItemName = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_(), dts.UnitStackPipeID_, BreezeHourlyParameterEnum.O2Dry_QACalStatusLowRange, Nothing)
                calStatusItemName_O2Wet = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_(), dts.UnitStackPipeID_, BreezeHourlyParameterEnum.O2Wet_QACalStatusLowRange, Nothing)
              Else
                calStatusItemName = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_(), dts.UnitStackPipeID_, BreezeHourlyParameterEnum.O2Dry_QACalStatus, Nothing)
                calStatusItemName_O2Wet = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_(), dts.UnitStackPipeID_, BreezeHourlyParameterEnum.O2Wet_QACalStatus, Nothing)
              End If
            Case Else
              'Couldn't determine basis.  Skip this component.
              MessageRaising.RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.Advanced, "BDI-0356",
                         String.Format("Can't determine hourly cal status for CID '{0}'. Can't determine analyzer moisture basis.", dts.CID_()))
              ' This leaves only the inner Select. Execution goes on with all names Nothing, so
              ' the caller gets an empty CalDPAInfo rather than Nothing.
              Exit Select
          End Select

      End Select

      If String.IsNullOrEmpty(calStatusItemName) = False Then
        ' The helper adds a missing array to rawHourlyData. Setting up a component therefore
        ' changes the shared dictionary, not just the returned object.
        returnValue.CalStatusDPA = (GetHourlyCalStatusDataForQuarter_SetupDPAInfo_OneDPA(Of String)(calStatusItemName, firstDateInQtr, rawHourlyData))
      End If
      If String.IsNullOrEmpty(intfStatusItemName) = False Then
        returnValue.IntfCheckStatusDPA = (GetHourlyCalStatusDataForQuarter_SetupDPAInfo_OneDPA(Of String)(intfStatusItemName, firstDateInQtr, rawHourlyData))
      End If
      If String.IsNullOrEmpty(calStatusItemName_O2Wet) = False Then
        returnValue.CalStatusDPA_O2Wet = (GetHourlyCalStatusDataForQuarter_SetupDPAInfo_OneDPA(Of String)(calStatusItemName_O2Wet, firstDateInQtr, rawHourlyData))
      End If

      Return returnValue

    Catch ex As Exception
      MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0357", _
                  String.Format("Can't determine hourly cal status for CID '{0}'.", dts.CID_()), ex)
      Return Nothing
    End Try
  End Function

  ''' <summary>
  ''' Returns the existing entry for the key whatever its element type, since T is not checked
  ''' against it. Otherwise it creates a DPA(Of T) starting at firstDateInQtr with tag "BDI-0358",
  ''' stores it under the key and returns it. An empty key returns Nothing and adds nothing.
  ''' </summary>
  Private Shared Function GetHourlyCalStatusDataForQuarter_SetupDPAInfo_OneDPA(Of T)(ByVal keyForDPA As String, _
                                                                                   ByVal firstDateInQtr As DateTime, _
                                                                                   ByVal rawHourlyData As DPADictionary) As IDPA
    If String.IsNullOrEmpty(keyForDPA) = False Then
      Dim oneDPA As IDPA = rawHourlyData.ItemOrNothing(keyForDPA)
      If oneDPA Is Nothing Then
        oneDPA = New DPA(Of T)("BDI-0358", firstDateInQtr, keyForDPA)
        rawHourlyData.Add(keyForDPA, oneDPA)
      End If

      Return oneDPA
    Else
      Return Nothing
    End If
  End Function

  ''' <summary>
  ''' Works like the string setup but creates DPANumeric(Of T) with tag "BDI-0359". If an existing
  ''' entry is not a DPANumeric(Of T), TryCast returns Nothing while that entry stays in the
  ''' dictionary.
  ''' </summary>
  Private Shared Function SetupOneDPANumeric(Of T)(ByVal keyForDPA As String, _
                                              ByVal firstDateInQtr As DateTime, _
                                              ByVal rawHourlyData As DPADictionary) As DPANumeric(Of T)
    If String.IsNullOrEmpty(keyForDPA) = False Then
      Dim oneDPA As IDPA = rawHourlyData.ItemOrNothing(keyForDPA)
      If oneDPA Is Nothing Then
        oneDPA = New DPANumeric(Of T)("BDI-0359", firstDateInQtr, keyForDPA)
        rawHourlyData.Add(keyForDPA, oneDPA)
      End If

      Return TryCast(oneDPA, DPANumeric(Of T))
    Else
      Return Nothing
    End If
  End Function

End Class
End Namespace
