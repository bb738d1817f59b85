' Builds the hourly MATS load series for one quarter for each unit, stack or pipe in a monitoring
' plan and adds it to the reported hourly data. For each location, PrepareData first gathers the
' spans in which a load is expected. Each span is the overlap of an HGRE, HCLRE, HFRE or SO2RE
' method period, the quarter, and a load record whose maximum-load unit is not mmBtu/hr.
' GetKeysAndDPAs then finds the operating time, heat rate and raw MATS load series, and
' PrepareData either copies the raw series or derives hourly values from heat rate inside those
' spans. EvaluateReportData then checks every hour against operating time and the spans. Operating
' time, and heat rate when no raw load exists, must already be in reportHourlyData.
Imports Lantarel.Breeze.XmlEmissions
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Common
Imports Lantarel.Common.General
Imports Lantarel.Breeze.DataImport

Namespace Lantarel.Breeze.EmissionsMain.DataPrep
<CLSCompliant(True)> Public Class UnitMATSLoad

   ''' <summary>
   ''' The private constructor means the class is never instantiated; all work goes through the
   ''' shared PrepareData.
   ''' </summary>
   Private Sub New()
   End Sub

   ''' <summary>
   ''' Returns True only if every location that has at least one span passes both GetKeysAndDPAs and
   ''' EvaluateReportData; locations with no span are skipped and leave the result unchanged.
   ''' </summary>
   Public Shared Function PrepareData(ByVal mp As MonitoringPlan, ByVal firstDateInQuarter As Date, ByVal rawHourlyData As DPADictionary, ByVal reportHourlyData As DPADictionary) As Boolean

      Const BEMMsgBase = "BEM-109"
      Const BEMMsgStart = BEMMsgBase & "0"
      Const BEMMsgEnd = BEMMsgBase & "4"

      Dim allSuccess As Boolean = True

      ' These are declared once outside the loop, and GetKeysAndDPAs assigns all five through
      ' ByRef on each location's pass, so no value carries over from the previous location.
      Dim opHrsDPA As IDPANumeric = Nothing

      Dim heatRateDPA As IDPANumeric = Nothing

      Dim rawValueKey As String = Nothing
      Dim rawValueDPA As IDPANumeric = Nothing

      Dim reportValueKey As String = Nothing

      ' Used as an inclusive upper bound in every overlap and clipping test below.
      Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

      For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_()

         'Determine if there are any load or heat rate SMP data for in the quarter for the source
         Dim mwReportingTime As New SortedList(Of Date, TimeSpan)

         For Each md As MonitoringMethodData In usp.MonitoringMethodData()
            If (md.ParameterCode = MethodParameterCodeType.HGRE OrElse md.ParameterCode = MethodParameterCodeType.HCLRE OrElse _
                md.ParameterCode = MethodParameterCodeType.HFRE OrElse md.ParameterCode = MethodParameterCodeType.SO2RE) Then
               ' Both ends are inclusive, so a method ending exactly at the quarter's first hour
               ' still counts.
               If md.BeginDateHour_ <= lastDateInQuarter AndAlso md.EndDateHour_ >= firstDateInQuarter Then
                  For Each ld As MonitoringLoadData In usp.MonitoringLoadData
                     ' Load data whose maximum load is in mmBtu/hr, or that doesn't overlap the method
                     ' period, adds no span.
                     If ld.BeginDateHour_ <= lastDateInQuarter AndAlso firstDateInQuarter <= ld.EndDateHour_ AndAlso ld.MaximumLoadUnitsOfMeasureCode <> MaximumLoadUnitsOfMeasureCodeType.MMBTUHR _
                        AndAlso ld.BeginDateHour_ <= md.EndDateHour_ AndAlso md.BeginDateHour_ <= ld.EndDateHour_ Then
                        'calculate MW time
                        Dim mwBeginDate As Date = md.BeginDateHour_
                        ' The span is clipped to the latest begin and the earliest end of the
                        ' method, the quarter and the load record. For example, a method from hour
                        ' 0 to 500, a quarter from hour 0 to 2183 and load data from hour 100 to
                        ' 300 give a span from 100 to 300, lasting 200 hours.
                        Dim mwEndDate As Date = md.EndDateHour_
                        If mwBeginDate < firstDateInQuarter Then
                           mwBeginDate = firstDateInQuarter
                        End If
                        If mwBeginDate < ld.BeginDateHour_ Then
                           mwBeginDate = ld.BeginDateHour_
                        End If

                        If mwEndDate > lastDateInQuarter Then
                           mwEndDate = lastDateInQuarter
                        End If
                        If mwEndDate > ld.EndDateHour_ Then
                           mwEndDate = ld.EndDateHour_
                        End If

                        ' Later loops treat the span as begin through begin plus this duration,
                        ' both inclusive.
                        Dim mwTime As TimeSpan = mwEndDate.Subtract(mwBeginDate)

                        'Load data of two different SMPs of the same parameter can span common time,
                        'so keep the shorter reporting time for the same begin hour
                        If Not mwReportingTime.ContainsKey(mwBeginDate) Then
                           mwReportingTime.Add(mwBeginDate, mwTime)
                        ElseIf mwReportingTime(mwBeginDate) > mwTime Then
                           mwReportingTime(mwBeginDate) = mwTime
                        End If
                     End If
                  Next
               End If
            End If
         Next

         ' No span means no series is built and no message is raised for this location.
         If mwReportingTime.Count <= 0 Then
            'load data doesn't exist for the source therefore matsload shouldn't exist
            Continue For
         End If

         ' If a key or input problem is found, nothing is added for this location and the overall
         ' result becomes False.
         If GetKeysAndDPAs(mp, usp, firstDateInQuarter, rawHourlyData, reportHourlyData, opHrsDPA, heatRateDPA, rawValueKey, rawValueDPA, reportValueKey) Then

            Dim reportDPA As IDPANumeric = Nothing

            If rawValueDPA IsNot Nothing Then
               ' When a raw MATS load series exists, it is copied unchanged, with no span or
               ' operating-time filtering, and is stored under the report key below.
               reportDPA = CType(rawValueDPA.Clone(rawValueKey), IDPANumeric)
            Else
               ' A new series starting at firstDateInQuarter; SetValue below writes by
               ' operating-time index, so positions line up with opHrsDPA only when both series
               ' start at the same hour.
               reportDPA = New DPANumeric(Of TermiteDecimal)(reportValueKey, firstDateInQuarter, reportValueKey)
               Dim opTimeValue As TermiteDecimal
               Dim hiRateValue As TermiteDecimal

               Dim mwReportBegin As Date
               Dim mwReportEnd As Date

               Dim idxMWReportTime As Integer = 0
               ' The SortedList is ordered by begin hour, so index 0 is the earliest span.
               mwReportBegin = mwReportingTime.Keys(idxMWReportTime)
               mwReportEnd = mwReportBegin.Add(mwReportingTime.Values(idxMWReportTime))

               ' Hours before the first span are never visited and stay unset.
               Dim hrIDX As Integer = opHrsDPA.IndexForTimestamp(mwReportBegin)

               Dim hrTimeStamp As Date = mwReportBegin
               Do While hrIDX < opHrsDPA.Count
                  opTimeValue = opHrsDPA.GetValue_Decimal(hrIDX)
                  ' Hours whose operating time is not positive are left unset.
                  If opTimeValue.GetValueOrDefault() > 0 Then
                     hiRateValue = heatRateDPA.GetValue_Decimal(hrIDX)
                     If Not (hiRateValue.IsNull) Then
                        ' The heat rate is multiplied by 0.293 and rounded to a whole number away
                        ' from zero, for example 150.5 gives 44.0965, which rounds to 44.
                        reportDPA.SetValue(hrIDX, CDec(Math.Round(Convert.ToDouble(hiRateValue.ValueOrZero) * 0.293, 0, MidpointRounding.AwayFromZero)))
                     Else
                        ' A null heat rate in an operating hour only raises an info message and
                        ' leaves the hour null; EvaluateReportData later counts it as a missing
                        ' value if the hour falls inside a span.
                        MessageRaising.RaiseMessage(SeverityLevel.Info, BEMMsgStart, "Unable to determine MATS load from heat rate.", "TStamp=" & opHrsDPA.TimestampForIndex(hrIDX).ToString)
                     End If
                  End If

                  hrIDX += 1

                  hrTimeStamp = opHrsDPA.TimestampForIndex(hrIDX)
                  ' The current span's end is inclusive, so only an hour strictly after it moves
                  ' to the next span.
                  If hrTimeStamp > mwReportEnd Then
                     'get to the right MW index
                     idxMWReportTime += 1
                     ' Spans ending before the current hour are skipped. A span that began
                     ' earlier goes on from the current hour, so hours already filled are not
                     ' filled again.
                     Do While idxMWReportTime < mwReportingTime.Count AndAlso mwReportingTime.Keys(idxMWReportTime).Add(mwReportingTime.Values(idxMWReportTime)) < hrTimeStamp
                        idxMWReportTime += 1
                     Loop
                     ' With no span left, setting the index to Count ends the outer loop on its
                     ' next test.
                     If idxMWReportTime >= mwReportingTime.Count Then
                        'no more mwReportingTimes, so we get out!
                        hrIDX = opHrsDPA.Count 'this gets out without doing anything else
                     Else
                        mwReportBegin = mwReportingTime.Keys(idxMWReportTime)
                        mwReportEnd = mwReportBegin.Add(mwReportingTime.Values(idxMWReportTime))
                        ' Jumps ahead to the new span's begin hour, so hours between spans stay null.
                        If mwReportBegin > hrTimeStamp Then hrIDX = opHrsDPA.IndexForTimestamp(mwReportBegin)
                     End If
                  End If
               Loop

            End If

            reportHourlyData.Add(reportValueKey, reportDPA)

            allSuccess = allSuccess And EvaluateReportData(reportDPA, opHrsDPA, mwReportingTime, usp)
         Else
            allSuccess = False
         End If
      Next

      Return allSuccess

   End Function

   Private Shared Function GetKeysAndDPAs(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal firstDateInQuarter As Date, ByVal rawHourlyData As DPADictionary, ByVal reportHourlyData As DPADictionary, _
                                          ByRef opTimeDPA As IDPANumeric, ByRef heatRateDPA As IDPANumeric, ByRef rawValueKey As String, ByRef rawValueDPA As IDPANumeric, ByRef reportValueKey As String) As Boolean

      Const BEMMsgBase = "BEM-109"
      Const BEMMsgTypeConversion = BEMMsgBase & "1"
      Const BEMMsgNoHeatRate = BEMMsgBase & "2"
      Const BEMMsgNoOpTime = BEMMsgBase & "3"
      Const BEMMsgAlreadyPrepared = BEMMsgBase & "4"

      Dim allSuccess As Boolean = True

      Dim opHrsKey As String
      Dim hrRateKey As String
      opHrsKey = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_Time, Nothing)
      hrRateKey = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_HIRate, Nothing)

      opTimeDPA = TryCast(reportHourlyData.ItemOrNothing(opHrsKey), IDPANumeric)
      heatRateDPA = TryCast(reportHourlyData.ItemOrNothing(hrRateKey), IDPANumeric)

      rawValueKey = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Unit_MATSLoad, Nothing)
      reportValueKey = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_MATSLoad, Nothing)

      If rawHourlyData.ContainsKey(rawValueKey) Then
         rawValueDPA = TryCast(rawHourlyData.ItemOrNothing(rawValueKey), IDPANumeric)
         If rawValueDPA Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, BEMMsgTypeConversion, "Type conversion of MATS load.", "Key=" + rawValueKey)
            allSuccess = False
         End If
      Else
         rawValueDPA = Nothing
         If heatRateDPA Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, BEMMsgNoHeatRate, "Heat rate data not prepared, cannot determine MATS load FROMUNITS.", "Key=" + hrRateKey)
            allSuccess = False
         End If
      End If

      If opTimeDPA Is Nothing Then
         MessageRaising.RaiseMessage(SeverityLevel.Warning, BEMMsgNoOpTime, "Unit operating time data does not exist.", "Key=" + opHrsKey)
         allSuccess = False
      End If

      If reportHourlyData.ItemOrNothing(reportValueKey) IsNot Nothing Then
         MessageRaising.RaiseMessage(SeverityLevel.Info, BEMMsgAlreadyPrepared, "MATS load data has already been prepared.", "Key=" + reportValueKey)
         allSuccess = False
      End If


      Return allSuccess

   End Function

   ''' <summary>
   ''' Sorts each hour into one of three counts. Offline hours with a value give only a message.
   ''' Operating hours inside a span with no value, and operating hours outside every span with a
   ''' value, both make the result False.
   ''' </summary>
   Private Shared Function EvaluateReportData(ByVal reportDPA As IDPANumeric, ByVal reportUnitOpTime As IDPANumeric, ByVal mwReportingTime As SortedList(Of Date, TimeSpan), ByVal usp As IUnitStackPipe) As Boolean

      Const BEMMsgBase = "BEM-109"
      Const BEMMsgNotUp = BEMMsgBase & "5"
      Const BEMMsgNullValue = BEMMsgBase & "6"
      Const BEMMsgNotBlank = BEMMsgBase & "7"

      Dim nullValueCount As Integer = 0
      Dim invalidSpecifiedValue As Integer = 0
      Dim notBlankCount As Integer = 0

      ' Nothing means the current hour lies in no span; the value is the index of the span that
      ' contains it.
      Dim idxCurrentMWReporting As Integer?
      idxCurrentMWReporting = Nothing

      For i As Integer = 0 To reportDPA.Count - 1

         Dim currentHourlyLoad As TermiteDecimal = reportDPA.GetValue_Decimal(i)
         Dim currentOpHrsVal As TermiteDecimal = reportUnitOpTime.GetValue_Decimal(i)
         Dim currentTimeStamp As Date = reportDPA.TimestampForIndex(i)

         Dim mwBeginHour As Date
         Dim mwEndHour As Date

         'What reporting hour are we in.
         If Not idxCurrentMWReporting.HasValue Then
            ' A linear search that takes the first span containing the hour, with both ends
            ' inclusive; it runs again on every hour that lies outside all spans.
            For j As Integer = 0 To mwReportingTime.Count - 1
               mwBeginHour = mwReportingTime.Keys(j)
               mwEndHour = mwBeginHour.Add(mwReportingTime.Values(j))
               If currentTimeStamp >= mwBeginHour AndAlso currentTimeStamp <= mwEndHour Then
                  idxCurrentMWReporting = j
                  Exit For
               End If
            Next
         ElseIf currentTimeStamp > mwEndHour Then
            ' A VB local declared in a loop body without an initializer keeps its value between
            ' passes, so mwEndHour still holds the end of the span found earlier. Once an hour
            ' passes that end, the search starts again from the first span.
            idxCurrentMWReporting = Nothing
            For j As Integer = 0 To mwReportingTime.Count - 1
               mwBeginHour = mwReportingTime.Keys(j)
               mwEndHour = mwBeginHour.Add(mwReportingTime.Values(j))
               If currentTimeStamp >= mwBeginHour AndAlso currentTimeStamp <= mwEndHour Then
                  idxCurrentMWReporting = j
                  Exit For
               End If
            Next
         End If

         ' Null or zero operating time marks the hour as offline, and any value there is counted
         ' whether or not the hour falls in a span.
         If currentOpHrsVal.IsNullOrZero Then
            If Not currentHourlyLoad.IsNull Then
               notBlankCount += 1
            End If
         Else
            ' Operating, inside a span and null is counted as missing data.
            If currentHourlyLoad.IsNull AndAlso idxCurrentMWReporting.HasValue Then
               'we are missing data
               nullValueCount += 1
            Else
               ' Operating, outside every span and holding a value is counted as a value that
               ' should be blank.
               If currentHourlyLoad.HasValue AndAlso Not idxCurrentMWReporting.HasValue Then
                  invalidSpecifiedValue += 1
               End If
            End If
         End If
      Next

      If notBlankCount > 0 Then
         MessageRaising.RaiseMessage(SeverityLevel.Info, BEMMsgNotUp, "MATS load specified for " & notBlankCount & " hour(s) while the unit was offline.")
      End If

      If nullValueCount > 0 Then
         MessageRaising.RaiseMessage(SeverityLevel.Info, BEMMsgNullValue, nullValueCount & " null value(s) found for MATS load.")
      End If

      If invalidSpecifiedValue > 0 Then
         MessageRaising.RaiseMessage(SeverityLevel.Info, BEMMsgNotBlank, "MATS load specified for " & invalidSpecifiedValue & " hour(s) when it should be blank.")
      End If

      ' The offline count does not affect the result.
      Return (nullValueCount = 0 AndAlso invalidSpecifiedValue = 0)

    End Function

End Class
End Namespace
