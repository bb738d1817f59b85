Imports Lantarel.Common.General
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlEmissions
Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.EmissionsMain.DataPrep.SubDaily
Imports Lantarel.Breeze.OfficialData
Imports Lantarel.Breeze.DataSubst
Imports Lantarel.Breeze.DataSubst.SimpleWrappers

Namespace Lantarel.Breeze.EmissionsMain.DataPrep
''' <summary>
''' Shared helpers that copy one fuel's hourly DPAs into the report dictionary and adjust them. Each
''' routine reports problems through RaiseMessage and signals failure through its Boolean result.
''' </summary>
Public Class AppendixDCommon

  Private Sub New()
    'Disable constructor.
  End Sub

  ''' <summary>Manipulates and copies 1 fuel's OpTime (operating time) data from the hourly data dictionary into the report's data dictionary</summary>
  ''' <param name="rawOpTimeDPA">Unprepared OpTime dpa from the original hourly data dictionary.</param>
  ''' <param name="reportOpTimeKey">Report OpTime DPA (data package) key (eg, "FuelTimeOilHr"). The rawOpTimeDPA's clone will use this key.</param>
  ''' <param name="reportOpTimeDPA">Prepared OpTime DPA.</param>
  ''' <returns>True if things go smoothly. False otherwise.</returns>
  Friend Shared Function Prepare1OpTime(
      ByVal usp As IUnitStackPipe, _
      ByVal fuelCode As String, _
      ByVal reportUnitTimeDPA As IDPANumeric, _
      ByVal rawOpTimeDPA As IDPANumeric, ByVal reportOpTimeKey As String, ByRef reportOpTimeDPA As IDPANumeric, _
      ByRef isFuelUsedInThisQuarter As Boolean) As Boolean

    reportOpTimeDPA = CType(rawOpTimeDPA.Clone(reportOpTimeKey), IDPANumeric)
    ' Rounds to 2 digits before the zero tests below. An op time of 0.004 becomes 0.00, so that
    ' hour counts neither as fuel use nor as a conflicting hour.
    reportOpTimeDPA.RoundingDigits = 2
    reportOpTimeDPA.RoundAllValues()

    Dim mdpStartDates As MDPStartDateList = usp.MDPStartDates_().Fuel(fuelCode)
    Dim earliestMDPStart As Date = mdpStartDates.EarliestDate
    ' Both zero and several MDP start dates trigger the warning; only the earliest date is used
    ' below.
    If mdpStartDates.Count <> 1 Then
      RaiseMessage(SeverityLevel.Warning, "BEM-0116", "Software is not prepared to handle multiple MDP start dates.", "Fuel=" & fuelCode)
    End If

    With reportOpTimeDPA
      ' If the MDP start falls after the period, no hour may carry op time. If it falls inside the
      ' period, only the hours before it are zeroed.
      If earliestMDPStart > .EndDate Then
        .SetAllValues(0, False)
      ElseIf earliestMDPStart > .BeginDate Then
        ' Ends one hour before the MDP start, so the MDP start hour keeps its op time. For
        ' example, with a period starting Jan 1 00:00 and an MDP start of Feb 1 00:00, hours
        ' through Jan 31 23:00 are zeroed.
        .SetValues(.BeginDate, earliestMDPStart.AddHours(-1), 0, False)
      End If
    End With

    Dim unitHourlyTime As Decimal
    Dim fuelUsageHours As Decimal
    Dim unitFuelHours As Integer
    Dim ignoredFuelHours As Integer
    Dim fuelOpTime As Decimal

    With reportOpTimeDPA
      For index As Integer = 0 To .Count - 1
        ' Reads the unit time by the same index as the fuel op time, so both DPAs must share the
        ' same begin date and hour count.
        unitHourlyTime = reportUnitTimeDPA.GetValue_Decimal(index).ValueOrZero
        fuelOpTime = .GetValue_Decimal(index).ValueOrZero
        ' Only hours where both the unit and the fuel ran count as fuel use. Fuel op time in hours
        ' when the unit did not run is zeroed and only counted for the warning.
        If unitHourlyTime > 0D AndAlso fuelOpTime > 0D Then
          unitFuelHours += 1
          fuelUsageHours += fuelOpTime
        ElseIf fuelOpTime > 0D AndAlso unitHourlyTime = 0D Then
          'See comments in Notes.txt.
          .SetValue(index, 0D)
          ignoredFuelHours += 1
        End If
      Next

      If unitFuelHours > 0 Then
        ' Reports clock hours next to summed op time. For example, 3 hours at 0.50 each gives 3
        ' clock hours and 1.50 fuel usage hours.
        RaiseMessage(SeverityLevel.Info, UserDisplayLevel.Detailed, "BEM-0117", String.Format("{0} combusted during {1} clock hours ({2:0.00} fuel usage hours).", fuelCode, unitFuelHours, fuelUsageHours))
      End If
      If ignoredFuelHours > 0 Then
        RaiseMessage(SeverityLevel.Warning, "BEM-0118", String.Format("{0} op time is > 0.00 for {1} hours where unit op time is 0.00. {0} op time will be ignored for these hours.", fuelCode, ignoredFuelHours))
      End If

      ' Depends only on hours where the unit also ran; zeroed hours do not make the fuel count as
      ' used.
      isFuelUsedInThisQuarter = unitFuelHours > 0
    End With

    ' Always returns True; problems are only reported as messages.
    Return True
  End Function 'Prepare1OpTime

  ''' <summary>Manipulates and copies 1 fuel's data from the hourly data dictionary into the report's data dictionary</summary>
  ''' <param name="rawMIDDPA">Unprepared MID dpa from the original hourly data dictionary.</param>
  ''' <param name="reportMIDKey">Report MID DPA (data package) key (eg, "FuelMIDHr"). The rawMIDDPA's clone will use this key.</param>
  ''' <param name="reportMIDDPA">Prepared MID DPA.</param>
  ''' <returns>True if things go smoothly. False otherwise.</returns>
  Friend Shared Function Prepare1MID(ByVal rawMIDDPA As IDPA, ByVal reportMIDKey As String, ByRef reportMIDDPA As IDPA) As Boolean

    ' Clones without changes; always returns True.
    reportMIDDPA = rawMIDDPA.Clone(reportMIDKey)

    Return True
  End Function 'Prepare1MID


  ''' <summary>Manipulates and copies 1 fuel's data from the hourly data dictionary into the report's data dictionary</summary>
  ''' <param name="reportFuelTimeDPA">Report FuelTime DPA (data package).</param>
  ''' <param name="rawFFactorDPA">Unprepared FFactor dpa from the original hourly data dictionary.</param>
  ''' <param name="reportFFactorKey">Report FFactor DPA (data package) key</param>
  ''' <param name="reportFFactorDPA">Prepared FFactor DPA.</param>
  ''' <param name="defaultFFactor">Default F-factor value (either Fc or Fd). Reported if the measured F-factor is missing.</param>
  ''' <param name="cOrD">Character 'C' or 'D', depending on whether Fc or Fd are being prepared. Used in the warning message.</param>
  ''' <returns>True if things go smoothly. False otherwise.</returns>
  ''' <remarks>Missing F-factor (Fd or Fc) is replaced with the default F-factor for hours when the fuel was burned.</remarks>
  Friend Shared Function Prepare1FFactor(
      ByVal fuelCode As String, _
      ByVal reportFuelTimeDPA As IDPANumeric, _
      ByVal rawFFactorDPA As IDPANumeric, _
      ByVal reportFFactorKey As String, _
      ByRef reportFFactorDPA As IDPANumeric, _
      ByVal cOrD As Char, _
      ByVal defaultFFactor As Decimal) As Boolean

    Dim retval As Boolean = True
    Dim missingFFactorHours As Integer

    If rawFFactorDPA Is Nothing Then
      ' Returns without assigning reportFFactorDPA, so the caller's value passes through
      ' unchanged.
      Return True 'We've observed this case when the user declares false to the question "Do you burn IP?"
    End If

    reportFFactorDPA = CType(rawFFactorDPA.Clone(reportFFactorKey), IDPANumeric)
    ' Rounding runs before substitution, so a rounded measured value of 0.0 is also replaced by
    ' the default.
    reportFFactorDPA.RoundingDigits = 1
    reportFFactorDPA.RoundAllValues()


    With reportFFactorDPA 'This code block replaces missing F-factor values with a default F-factor value.
      For index As Integer = 0 To .Count - 1
        Dim td As TermiteDecimal = .GetValue_Decimal(index)
        ' This test treats null, zero, negative and non-numeric values all as missing.
        If Not td.ValueOrZero > 0D Then          'F-factor is missing. Can't use <> 0.0 because there might be non-numeric data here.
          ' Substitution happens only in hours when the fuel burned; other hours keep their
          ' missing F-factor.
          If reportFuelTimeDPA.GetValue_Decimal(index).ValueOrZero > 0D Then 'The fuel was burned for this hour

            .SetValue(index, defaultFFactor)
            missingFFactorHours += 1
          End If
        End If

      Next
      If missingFFactorHours > 0 Then
        RaiseMessage(SeverityLevel.Info, "BEM-0120", String.Format("{0} F{1}-factor is missing for {2} hours. Substituted {3} (the default F{1}-factor for {0}).", fuelCode, cOrD, missingFFactorHours, defaultFFactor), "Key=" & .Key)
      End If
    End With

    ' Always True; missing values are only reported.
    Return retval
  End Function 'Prepare1FFactor


  Friend Shared Function Prepare1GCV(
      ByVal fuelCode As String, _
      ByVal reportFuelTimeDPA As IDPANumeric, _
      ByVal rawGCVDPA As IDPANumeric, _
      ByVal rawGCVCodeDPA As IDPANumeric, _
      ByVal reportGCVKey As String, _
      ByRef reportGCVDPA As IDPANumeric, _
      ByVal reportGCVCodeKey As String, _
      ByRef reportGCVCodeDPA As IDPANumeric, _
      ByVal defaultGCV As TermiteDecimal) As Boolean

    Dim retval As Boolean = True
    Dim numSubstDefaultGCV As Integer = 0
    Dim numMissingGCV As Integer = 0 'Missing GCV that hasn't been substituted with a default GCV

    'Copy data from original hourly data dictionary into the report hourly data dictionary.
    reportGCVDPA = CType(rawGCVDPA.Clone(reportGCVKey), IDPANumeric)
    reportGCVDPA.RoundingDigits = 1
    reportGCVDPA.RoundAllValues()
    ' The code DPA is cloned without rounding.
    reportGCVCodeDPA = CType(rawGCVCodeDPA.Clone(reportGCVCodeKey), IDPANumeric)

    'This code block replaces missing GCV values/codes with a default GCV value/default code (in the case of coal) or with a message (in the case of OOL).
    With reportGCVDPA
      For iHr As Integer = 0 To .Count - 1
        If reportFuelTimeDPA.GetValue_Decimal(iHr).ValueOrZero > 0D Then          'The fuel was combusted for this hour.

          Dim gcv As TermiteDecimalMC = .GetVMC_DecimalMC(iHr)

          ' A positive GCV with a monitor code that is not good is treated as missing, just like a
          ' null or zero value.
          If Not gcv.ValueOrZero > 0D OrElse Not MCFunctions.IsMonitorCodeGood(gcv.MC) Then

            '(1) No valid GCV value in original data.
            If defaultGCV.HasValue Then

              '(2a) If default GCV is available, then substitute default GCV for missing GCV values and report code 8 ("substitute data").
              .SetValue(iHr, defaultGCV)
              numSubstDefaultGCV += 1
              ' Code 8 is written only for hours where the default was used.
              reportGCVCodeDPA.SetValue(iHr, 8)
            Else

              '(3) If no default GCV is available, then we will report missing GCV value and code (nothing).
              .SetValue(iHr, defaultGCV)
              numMissingGCV += 1
            End If
          ElseIf MCFunctions.IsMonitorCodeSubstitutedData(gcv.MC) Then

            '(4) There is a valid GCV value, but the GCV code indicates substitute data.
            RaiseMessage(SeverityLevel.Info, "BEM-1156", String.Format("MC {0} ({1}) for {2} GCV indicates substitute data for {3}. Will report the GCV value ({4}) anyway.", CType(gcv.MC, Integer), gcv.MC, fuelCode, .TimestampForIndex(iHr).ToString, gcv.GetValueOrDefault()), "Key=" & .Key)
          End If
        End If
      Next

      If numSubstDefaultGCV > 0 Then
        RaiseMessage(SeverityLevel.Info, "BEM-0121", String.Format("{0} GCV is missing for {1} hours. Substituted {2} (the default GCV for {0}).", fuelCode, numSubstDefaultGCV, defaultGCV), "Key=" & .Key)
      End If
      If numMissingGCV > 0 Then 'No valid GCV value or code in original data.
        ' Both branches are fatal and make the result False; only the message differs between OOL
        ' and other fuels.
        If fuelCode = "OOL" Then
          RaiseMessage(SeverityLevel.Fatal, UserDisplayLevel.Detailed, "BEM-0123", String.Format("{0} GCV is missing for {1} hours. Can't substitute default value because 40CFR75 Appendix D Table D-6 does not define a default GCV for this {0}.", fuelCode, numMissingGCV), "Key=" & .Key)
          retval = False

        Else
          RaiseMessage(SeverityLevel.Fatal, UserDisplayLevel.Detailed, "BEM-0124", String.Format("{0} GCV is missing for {1} hours. Can't substitute default value because 40CFR75 Appendix D Table D-6 GCV values are mass-based (btu/lb), but volumetric oil flow is reported. Manually substitute the GCV values and GCV codes for these hours.", fuelCode, numMissingGCV), "Key=" & .Key)
          retval = False

        End If
      End If

    End With

    Return retval
  End Function 'Prepare1GCV


  ''' <summary>Prepares fuel flow data and fuel flow code for a single fuel.</summary>
  ''' <param name="reportFuelFlowRateKey">Used to key the new DPADictioanry's version of the fuel flow rate DPA. Must be "FuelFlowOilHr" or "FuelFlowIPOilHr".</param>
  ''' <param name="reportFuelFlowCodeKey">Used to key the new DPADictioanry's version of the fuel flow code DPA. Usually "SODOilVolumCodeHr", but "SODEmerAuxFuelVolumCodeHr" for ignition fuel w/o a mon sys.</param>
  ''' <param name="defaultMinFuelFlowDPA">fuel flow rate to report when actual fuel flow is below the default min fuel flow rate.</param>
  ''' <param name="coverLetterAutoRemarks">Collects the cover letter remarks about periods when an emergency fuel was combusted.</param>
  Friend Shared Function Prepare1FlowRate( _
    ByVal usp As IUnitStackPipe, _
    ByVal fuelCode As String, _
    ByVal isIgnitionFuelWithoutMonSystem As Boolean, _
    ByVal reportFuelTimeDPA As IDPANumeric, _
    ByVal rawFuelFlowRateDPA As IDPANumeric, ByVal reportFuelFlowRateKey As String, ByRef reportFuelFlowRateDPA As IDPANumeric, _
    ByVal reportFuelFlowCodeKey As String, ByRef reportFuelFlowCodeDPA As IDPANumeric, _
    ByVal reportFuelMIDDPA As IDPA, _
    ByVal defaultMinFuelFlowDPA As IDPANumeric, coverLetterAutoRemarks As ICollection(Of String)) As Boolean

    Dim retval As Boolean = True

    reportFuelFlowRateDPA = CType(rawFuelFlowRateDPA.Clone(reportFuelFlowRateKey), IDPANumeric)
    reportFuelFlowRateDPA.RoundingDigits = 1
    reportFuelFlowRateDPA.RoundAllValues()

    ' The code DPA is built from the fuel time DPA's begin date, so its hours line up with the
    ' fuel time DPA, not with the raw fuel flow DPA.
    reportFuelFlowCodeDPA = New DPANumeric(Of Integer)("BEM-0127", reportFuelTimeDPA.BeginDate, reportFuelFlowCodeKey)
    ' Every hour starts at code 0. For ignition fuel without a monitoring system, every hour,
    ' burned or not, becomes code 6.
    reportFuelFlowCodeDPA.SetAllValues(SODVolumetricCodeType.None_Code0, False)
    If isIgnitionFuelWithoutMonSystem Then
      reportFuelFlowCodeDPA.SetAllValues(SODVolumetricCodeType.FuelUseAndMonitorCertification_Code6, False)
    End If
    Dim numSubstDefaultFuelFlowRate As Integer
    With reportFuelFlowRateDPA
      For iHour As Integer = 0 To .Count - 1
        If reportFuelTimeDPA.GetValue_Decimal(iHour).ValueOrZero > 0D Then  'The fuel was combusted for this hour.
          Dim currentMP As TermiteDecimal = .GetValue_Decimal(iHour) ' Hourly MP Data
          Dim currentMC As MCFunctions.MCEnum = .GetMC(iHour)
          If currentMP.IsNull OrElse Not MCFunctions.IsMonitorCodeGood(currentMC) Then
            ' Code 1 marks the hour as missing; SubstituteData later fills these hours.
            reportFuelFlowCodeDPA.SetValue(iHour, 1I)
          Else

            'Check against the default minimum fuel flow. Use the lowest fuel flow rate: actual or use default min. If default min was used then set code to 9.
            Dim defaultMinFuelFlow As TermiteDecimal = defaultMinFuelFlowDPA.GetValue_Decimal(iHour)
            ' Without a default minimum, a null value is already handled above, so only a zero
            ' flow is marked missing here.
            If defaultMinFuelFlow.IsNull Then
              If currentMP.IsNullOrZero Then
                reportFuelFlowCodeDPA.SetValue(iHour, 1I)
              End If  'else leave epacode alone. There is something that is null or substituted.
            Else
              ' With a default minimum present, a zero flow is below it and gets the minimum with
              ' code 9, not code 1.
              If currentMP.ValueOrZero < defaultMinFuelFlow.ValueOrZero Then 'fuel was combusted below the defualt minimum fuel flow rate.
                ' The MID DPA must line up hour for hour with the fuel flow DPA; its value names
                ' the monitoring system for the hour.
                Dim sMDPAsIDMonitorSystem As String = CType(reportFuelMIDDPA.GetValue(iHour), String)
                If usp.FindMonSystem_(sMDPAsIDMonitorSystem) Is Nothing Then
                  RaiseMessage(SeverityLevel.Error, "BEM-0128", String.Format("{0} fuel flow rate is below the default minimum fuel flow rate for {1}. Can't report a default minimum fuel flow rate; can't find monitoring system '{2}'.", fuelCode, reportFuelFlowRateDPA.TimestampForIndex(iHour).ToString, sMDPAsIDMonitorSystem), "Key=" & reportFuelFlowRateDPA.Key)
                  retval = False
                Else
                  reportFuelFlowRateDPA.SetValue(iHour, defaultMinFuelFlow)
                  reportFuelFlowCodeDPA.SetValue(iHour, 9I)
                  numSubstDefaultFuelFlowRate += 1
                End If
              End If
            End If
          End If

        End If
      Next

      If numSubstDefaultFuelFlowRate > 0 Then
        RaiseMessage(SeverityLevel.Info, "BEM-0130", String.Format("{0} fuel flow rate is below the default minimum fuel flow rate for {1} hours. Reported the default minimum rate instead of the actual recorded fuel flow rate for these hours.", fuelCode, numSubstDefaultFuelFlowRate))
      End If

    End With

    ' Only units carry UnitFuelData, so emergency-fuel periods are never prepared for pipes or
    ' stacks.
    If Not usp.IsUnit_ Then
      RaiseMessage(SeverityLevel.Warning, "BEM-0131", "If this pipe has an emergency fuel, the software will not correctly handle periods when emergency fuel is used.", "USP=" & usp.ID_)
    Else
      'Find the periods when this fuel is operated separately (emergency fuel) and prepare their data.
      For Each ufd As UnitFuelData In CType(usp, UnitData).UnitFuelData
        ' Keeps only operated-separately records for this fuel that overlap the report period;
        ' each one is then clipped to the period.
        If ufd.FuelCode_ = fuelCode AndAlso ufd.IndicatorCode = IndicatorCodeType.OperatedSeparately_1 AndAlso _
               ufd.BeginDate <= reportFuelTimeDPA.EndDate AndAlso ufd.EndDateHour_ >= reportFuelTimeDPA.BeginDate Then

          Dim periodBegin As Date = ufd.BeginDate
          If reportFuelTimeDPA.BeginDate > periodBegin Then
            periodBegin = reportFuelTimeDPA.BeginDate
          End If
          Dim periodEnd As Date = ufd.EndDateHour_
          If reportFuelTimeDPA.EndDate < periodEnd Then
            periodEnd = reportFuelTimeDPA.EndDate
          End If

          ' A non-short-circuit And, so every emergency period is prepared even after an earlier
          ' one fails.
          retval = retval And PrepareDataForEmergencyFuel(fuelCode, periodBegin, periodEnd, reportFuelTimeDPA, reportFuelMIDDPA, reportFuelFlowRateDPA, reportFuelFlowCodeDPA, coverLetterAutoRemarks)

        End If
      Next

    End If

    Return retval
  End Function

  ''' <summary>Prepares fuel flow rate and fuel flow code DPAs. Pays particular attention to the cases when an emergency fuel is being used.</summary>
  ''' <param name="efuelEndDate">The two emergency fuel dates specify the time range where "fuelCode" was burned in the current question period.</param>
  ''' <param name="dpaFuelOpTime">The op time data for the fuel that is being prepared.</param>
  ''' <param name="dpaFuelMID">The MID data for the fuel that is being prepared.</param>
  ''' <param name="dpaFuelFlowRate">The fuel flow rate DPA for the fuel that is being prepared.</param>
  ''' <param name="dpaFuelFlowCode">The fuel flow code DPA for the fuel that is being prepared.</param>
  ''' <param name="coverLetterAutoRemarks">This collection doesn't need to be clean before this sub is called. This sub can, and does, add strings to this collection that can be added to the cover letter.</param>
  ''' <remarks>This sub warns the user/cover letter that the fuel was burned (assuming it was).</remarks>
  Friend Shared Function PrepareDataForEmergencyFuel( _
      ByVal fuelCode As String, _
      ByVal efuelBeginDate As Date, ByVal efuelEndDate As Date, _
      ByVal dpaFuelOpTime As IDPANumeric, ByVal dpaFuelMID As IDPA, ByVal dpaFuelFlowRate As IDPANumeric, ByVal dpaFuelFlowCode As IDPANumeric, _
      ByVal coverLetterAutoRemarks As ICollection(Of String) _
      ) As Boolean
    Dim validity As Boolean = True
    Dim startIndex As Integer = 0
    ' Turns the clipped dates into inclusive start and end indexes; a date outside the DPA falls
    ' back to the first or last hour.
    If efuelBeginDate > dpaFuelOpTime.BeginDate Then
      startIndex = dpaFuelOpTime.IndexForTimestamp(efuelBeginDate)
    End If
    Dim endIndex As Integer = dpaFuelOpTime.Count - 1
    If efuelEndDate < dpaFuelOpTime.EndDate Then
      endIndex = dpaFuelOpTime.IndexForTimestamp(efuelEndDate)
    End If

    Dim fuelHours As Integer
    Dim consecutiveHours As Integer
    Dim periodStart As Date = Nothing
    For index As Integer = startIndex To endIndex

      If dpaFuelOpTime.GetValue_Decimal(index).Value > 0D Then
        If consecutiveHours = 0 Then
          periodStart = dpaFuelOpTime.TimestampForIndex(index)
        End If
        fuelHours += 1
        consecutiveHours += 1
        ' An hour with no MID gets code 4, overriding any code set earlier for that hour.
        If String.IsNullOrEmpty(CType(dpaFuelMID.GetValue(index), String)) Then
          dpaFuelFlowCode.SetValue(index, 4)
        End If
        If dpaFuelFlowRate.GetValue_Decimal(index).IsNullOrZero Then
          RaiseMessage(SeverityLevel.Error, "BEM-0135", String.Format("Emergency fuel {0} was combusted during {1}, but the fuel flow value is missing.", fuelCode, dpaFuelFlowRate.TimestampForIndex(index).ToString("yyyy/MM/dd HH:00")))
          validity = False
        End If


      ElseIf consecutiveHours > 0 Then
        'the end of a contiguous period has been found
        Prepare1FlowRate_EmergencyFuelPeriodRemark(fuelCode, coverLetterAutoRemarks, periodStart, consecutiveHours)
        periodStart = Nothing
        consecutiveHours = 0
      End If
    Next

    ' Flushes a run that reaches endIndex, since no later non-operating hour would close it.
    If consecutiveHours > 0 Then
      'the end of a contiguous period has been found
      Prepare1FlowRate_EmergencyFuelPeriodRemark(fuelCode, coverLetterAutoRemarks, periodStart, consecutiveHours)
      periodStart = Nothing
      consecutiveHours = 0
    End If

    If fuelHours > 0 Then
      RaiseMessage(SeverityLevel.Info, UserDisplayLevel.Detailed, "BEM-0136", String.Format("Emergency fuel {0} was combusted during {1} clock hours. You may want to review 75 policy manual question 25.10 and/or Appendix D section 2.1.4.3.", fuelCode, fuelHours))
      ' Per-period remarks are added first and this total follows. The empty string separates this
      ' fuel's remarks from the next entries.
      coverLetterAutoRemarks.Add(String.Format("Combusted emergency fuel {0} during {1} clock hours this quarter.", fuelCode, fuelHours))
      coverLetterAutoRemarks.Add("")
    End If
    Return validity

  End Function

  Private Shared Sub Prepare1FlowRate_EmergencyFuelPeriodRemark( _
      ByVal fuelCode As String, _
      ByVal coverLetterAutoRemarks As ICollection(Of String), _
      ByVal periodStart As Date, _
      ByVal consecutiveHours As Integer)

    ' Inclusive end hour. For example, a start on Mar 2 at hour 22 with 3 hours ends on Mar 3 at
    ' hour 0.
    Dim periodEnd As Date = periodStart.AddHours(consecutiveHours - 1)
    Dim periodDescription As String = String.Format("Combusted emergency fuel {0} from {1} hour {2} thru {3} hour {4} ({5} hour(s)).", fuelCode, periodStart.ToString("yyyy/MM/dd"), periodStart.Hour, periodEnd.ToString("yyyy/MM/dd"), periodEnd.Hour, consecutiveHours)
    coverLetterAutoRemarks.Add(periodDescription)

  End Sub

  ''' <summary>
  ''' If fuel flow data is missing (null or 0.00) during unit operation, then try to substitute for the missing fuel flow data.
  ''' </summary>
  ''' <param name="mdpStart">The MDP start date for fuelCode.</param>
  ''' <param name="tstampOfFirstMissingData">First date in quarter where 1+ hours of missing fuel flow data exist.</param>
  Friend Shared Function SubstituteData( _
                 ByVal dpaTime As IDPANumeric, ByVal dpaFuelFlowRate As IDPANumeric, ByVal dpaFuelFlowCode As IDPANumeric, _
                 ByVal reportHourlyData As DPADictionary, _
                 ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, _
                  ByVal fuelCode As String, ByVal history As HistoryData, ByVal mdpStart As Date, ByVal tstampOfFirstMissingData As Date _
                 ) As Boolean

    Dim validity As Boolean = True
    Dim quarterDT As Date = dpaTime.BeginDate
    Dim lastQuarterDT As Date = dpaTime.EndDate

    ' Substitution never reaches back before the MDP start, so the first missing timestamp is
    ' moved up to it.
    If mdpStart > tstampOfFirstMissingData Then
      RaiseMessage(SeverityLevel.Error, UserDisplayLevel.Detailed, "BEM-0137", _
             String.Format("Cannot substitute missing {0} fuel flow data prior to the MDP start date ({1}). However, the first hour of missing data is {2}. No data prior to the MDP start date will be substituted.", fuelCode, mdpStart, tstampOfFirstMissingData), _
             "Fuel=" & fuelCode)
      tstampOfFirstMissingData = mdpStart
    End If

    '#################################################################
    ' Collect Information useful for deciding how to substitute
    ' what monitoring methods are applicable for the quarter
    ' and what are their parameters
    ' For fuel flow substitution, we need to know all methods
    ' with parameter codes FF*, LB, or HF*
    ' But we now only support methods with parameter of LB and no HF*
    ' so investigate for that first only
    '#################################################################

    ' When looking for the Monitoring Methods to use.
    ' Consider ALL methods in the monitoring plan
    ' Find methods for parameter "LB".
    ' Note that at present, our DB compliance scope only supports situations with one
    ' methodology for "LB". We issue an error message if multiple methodologies are defined.
    Dim mlb As Lantarel.Breeze.XmlMonPlan.MonitoringMethodData
    mlb = Nothing
    For Each mm As Lantarel.Breeze.XmlMonPlan.MonitoringMethodData In usp.MonitoringMethodData
      ' Note: For Substitution it doesn't matter if Appendix A of B applies.
      ' we just want to know what Data was measure (which doesn't depend on Appendix)
      ' i.e. many different reporting ways are legitimately listed at FLCA or FLMB for gas revisions.
      ' For Substitution they are all the same.
      If mm.ParameterCode = Lantarel.Breeze.XmlMonPlan.MethodParameterCodeType.Load_Flow_9 AndAlso mm.MonitoringMethodCode = MethodCodeType.Read_Directly_0 AndAlso mm.BeginDateHour_ <= lastQuarterDT AndAlso mm.EndDateHour_ >= tstampOfFirstMissingData Then

        ' The first method found is kept. Later ones raise an error and make the result False, but
        ' substitution still goes ahead with the first.
        If mlb Is Nothing Then
          ' our first available MM for fuel flow in the quarter - OK this can be used
          mlb = mm
        Else
          ' We already had a monitoring method from before, so keep it and ignore this one.
          RaiseMessage(SeverityLevel.Error, "BEM-0138", String.Format("Multiple monitoring methods are defined for Appendix D heat input in the monitoring plan. Software is not prepared to handle multiple Appendix D heat input monitoring methods in one quarter. Software will use the methodology with start date {0}, and will ignore the methodology with start date {1}. This may cause {2} fuel flow missing data substitution to be incorrect.", mlb.BeginDateHour_, mm.BeginDateHour_, fuelCode))
          validity = False
        End If

      End If
    Next mm

    Dim prmSubstDataCode As SubstituteDataCodeType = SubstituteDataCodeType.NotRequired_0
    '#################################################################
    ' end of looking for Monitoring Methods stage.
    ' either no data monitoring methods, one datamonitoring method, or there was more than one Datamonitoring Method.
    ' In this latter case , YOU should have ERRORS.
    If mlb Is Nothing Then
      RaiseMessage(SeverityLevel.Error, "BEM-0139", String.Format("No Appendix D heat input monitoring method is defined in the monitoring plan. Can't substitute missing {0} fuel flow data.", fuelCode))
      Return False
    End If

    Dim amMissingDataForNoBinNoAlt As Boolean = False
    Dim amMissingDataForNoBinAndOzoneSeason As Boolean = False
    Dim amMissingDataForNoBin As Boolean = False
    Dim amMissingDataForNoBinAndApprovedBins As Boolean = False
    Dim allTests As Boolean = True
    ' Carries the multiple-method failure into the final result.
    allTests = validity
    ' A method that declares substitution not required is handled as the standard procedure (code
    ' 8).
    If mlb.SubstituteDataCode = SubstituteDataCodeType.NotRequired_0 Then
      prmSubstDataCode = SubstituteDataCodeType.StdMissDataRtnMsgSftwr_8
    Else
      prmSubstDataCode = mlb.SubstituteDataCode
    End If
    Select Case prmSubstDataCode
      Case SubstituteDataCodeType.StdMissDataRtnMsgSftwr_8
        ' For Load based units
        ' 2.4.1. Required procedures for units that report heat input on a unit load basis.
        ' Note Revisions:  For all units except peaking and bypass stack units, the first 720 hours of substitute data for heat input shall below load bins
        If usp.IsUnit_ Then
          If Not usp.IsLoadBased_ Then
            RaiseMessage(SeverityLevel.Error, "BEM-0141", String.Format("Can't substitute missing {0} fuel flow rate data because the monitoring plan indicates that ""standard part 75 missing data procedures"" should be used for Appendix D heat input, but the unit is not a load-based unit.", fuelCode))
            Return False
          End If
        End If
        ' Ozone-season-only plans go to a branch below that only raises a critical message and
        ' returns False.
        If mp.ReportsOzoneSeasonOnly_ Then
          amMissingDataForNoBinAndOzoneSeason = True
        Else
          amMissingDataForNoBin = True
        End If
      Case SubstituteDataCodeType.NotLoadBasedMissDataProcSec2_4_2_4 ' new Substitution Data procedures specified by 75.33(g)
        ' One value is chosen for a full day
        If usp.IsLoadBased_ Then
          RaiseMessage(SeverityLevel.Error, "BEM-0142", String.Format("Can't substitute missing {0} fuel flow rate data because the monitoring plan indicates that ""non-load based missing data procedures in 75.33 or Appendix D 2.4.2.3 (op bins not used)"" should be used for Appendix D heat input, but the unit is load-based.", fuelCode))
          Return False
        End If
        amMissingDataForNoBinNoAlt = True
      Case SubstituteDataCodeType.NotLoadBasedMissDataProcSec2_4_2_3_AndApprovedBinsAlt_5
        ' sub data according to approved alternative missing data methods
        If usp.IsLoadBased_ Then
          RaiseMessage(SeverityLevel.Error, "BEM-0143", String.Format("Can't substitute missing {0} fuel flow rate data because the monitoring plan indicates that ""non-load based missing data procedures in 75.33 or Appendix D 2.4.2.3 (approved petition to use op bins)"" should be used for heat input, but the unit is load-based.", fuelCode))
          Return False
        End If
        amMissingDataForNoBinAndApprovedBins = True
      Case Else
        RaiseMessage(SeverityLevel.Error, "BEM-0144", String.Format("Can't substitute missing {0} fuel flow rate data because the specified missing data procedure for Appendix D heat input is unexpected.", fuelCode), "SubstituteDataCode=" & FirstEnumName(mlb.SubstituteDataCode))
        Return False
    End Select

    ' Only the standard, non-ozone-season case actually substitutes; every other branch reports
    ' critical and returns False.
    If amMissingDataForNoBin Then
      allTests = allTests And SubstituteData_StandardFuel( _
               dpaTime, dpaFuelFlowRate, dpaFuelFlowCode, reportHourlyData, _
               mp, usp, fuelCode, history, tstampOfFirstMissingData, mdpStart)

    ElseIf amMissingDataForNoBinAndOzoneSeason Then
      RaiseMessage(SeverityLevel.Critical, "BEM-0145", "Unfinished Appendix D heat input missing data substitution routine.", "Fuel=" & fuelCode, "SubstituteDataCode=" & FirstEnumName(mlb.SubstituteDataCode))
      allTests = False

    ElseIf amMissingDataForNoBinNoAlt Then
      RaiseMessage(SeverityLevel.Critical, "BEM-0146", "Unfinished Appendix D heat input missing data substitution routine.", "Fuel=" & fuelCode, "SubstituteDataCode=" & FirstEnumName(mlb.SubstituteDataCode))
      allTests = False

    ElseIf amMissingDataForNoBinAndApprovedBins Then
      RaiseMessage(SeverityLevel.Critical, "BEM-0147", "Unfinished Appendix D heat input missing data substitution routine.", "Fuel=" & fuelCode, "SubstituteDataCode=" & FirstEnumName(mlb.SubstituteDataCode))
      allTests = False

    End If
    Return allTests
  End Function

    ''' <summary>Substitutes missing fuel flow data using the standard missing data procedures.</summary>
    ''' <param name="reportHourlyData">Needed to retrieve DPAs that are for units that share a common pipe.</param>
    ''' <param name="usp">The monitorig system or gas pipe system that is missing its fuel flow data</param>
    ''' <param name="fuelCode">fuelCode is missing fuel flow data.</param>
    ''' <param name="mdpStart">The MDP start date for fuelCode</param>
    ''' <returns>True/false</returns>
    ''' <remarks>
    '''  -- See MDAHourlyData.doc for MDA (graphs etc) used here
    '''  -- Attempts to substitute for missing fuel flow data during substitution (op code 30 and 31) hours.
    ''' </remarks>
    Private Shared Function SubstituteData_StandardFuel( _
                ByVal dpaTime As IDPANumeric, ByVal dpaFuelFlowRate As IDPANumeric, ByVal dpaFuelFlowCode As IDPANumeric, _
                ByVal reportHourlyData As DPADictionary, _
                ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, _
                ByVal fuelCode As String, ByVal history As HistoryData, _
                 ByVal tstampOfFirstMissingFuelFlow As Date, ByVal mdpStart As Date _
                ) As Boolean
        Dim validity As Boolean = True

        Dim quarterDT As Date = dpaTime.BeginDate
        Dim lastQuarterDT As Date = dpaTime.EndDate

        'Variable to indicate type of substitution for unit is applicable (Base this on Codes, NOT MonitoringMethodCodeType)
        'Verify that all the needed Historical data is available
        'Call Substitute sub for that type of data
        'remember Historical Data keys are defined on the fly ("=OriginalKeyFUS" for Unit load etc..)
        Dim dataThreshold As Integer = 10
        ' Common pipes need a data threshold of 20 instead of 10 to build the substitution object.
        If Lantarel.Breeze.General.UnitStackPipeIDFunctions.IsCommonPipeID(usp.ID_) Then
            dataThreshold = 20
        End If
        Dim myDaysMDS As New OneFuelSubst(mdpStart, dataThreshold)
        Dim startDate As Date
        startDate = quarterDT
        ' Substitution starts at the quarter start or the MDP start, whichever is later.
        If startDate < mdpStart Then
            startDate = mdpStart ' Do not attempt to substitute more than is necessary.
        End If

        ' Load the HISTORY Objects With the proper data.
        validity = validity And LoadHistoryDataIntoMDSObject(mp, usp, fuelCode, history, myDaysMDS, quarterDT, True)

        ' Ensure the following were loaded:
        ' FF*Hr
        ' FF*MaxHr (as available)
        ' Unit load bin data if available

        ' ###########################################
        ' If substitution period will begin before Mon Plan start 
        ' Trim it to be >= MDPStart (since pre-mon plan data is not used 
        ' for substitution.
        Dim nTimeStampBegin As Date = startDate
        '#############################################################
        ' Check Substitution availability 
        If Not myDaysMDS.HasEnoughData(nTimeStampBegin) Then
            ' Error message
            RaiseMessage(SeverityLevel.Error, "BEM-0149", "MDS object doesn't have enough data to perform data substitution.", "Fuel=" & fuelCode, "FirstDate=" & nTimeStampBegin, "Key=" & dpaFuelFlowRate.Key)
        End If
        Dim nCountOfMissingHours As Integer
        ' Inclusive hour count from the substitution start to the quarter end. For example, a
        ' start of Jan 1 00:00 and an end of Mar 31 23:00 gives 2159 + 1 = 2160 hours. This is the
        ' whole span, not just the missing hours; LoadSubstitutedDataIntoDPA later checks the
        ' returned DataCount against the code-1 hours.
        nCountOfMissingHours = CType(DateDiff(DateInterval.Hour, nTimeStampBegin, lastQuarterDT) + 1, Integer)

        ' need to create the Data -> start with zeros, set the code to the code required, and for year/quarter/hour combos dictated by the above.
        Dim substitutedValues As CDSSubstitutionDataArray
        substitutedValues = myDaysMDS.GetSubstitutedValues(nTimeStampBegin, nCountOfMissingHours)

        ' Add Data to the report array
        validity = validity And LoadSubstitutedDataIntoDPA(fuelCode, nTimeStampBegin, substitutedValues, dpaFuelFlowRate, dpaFuelFlowCode)

        ' Info is reported only when every earlier step and the write succeeded.
        If validity Then
            RaiseMessage(SeverityLevel.Info, UserDisplayLevel.Detailed, "BEM-0152", String.Format("Substituted {0} missing {1} fuel flow values.", substitutedValues.DataCount, fuelCode))
        Else
            RaiseMessage(SeverityLevel.Fatal, UserDisplayLevel.Detailed, "BEM-0154", String.Format("{0} fuel flow missing data substitution failed.", fuelCode))
        End If

        Return validity
    End Function 'SubstituteData_StandardFuel

    ''' <summary>
    ''' LoadHistoryDataIntoMDSObject loads the necessary historical data into the MDS object 
    ''' Note: This function could be easily adapted to support substituting data for a common pipe when we get to that
    ''' </summary>
    Private Shared Function LoadHistoryDataIntoMDSObject(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal fuelCode As String, ByVal history As HistoryData, ByVal mds As OneFuelSubst, ByVal firstDateInQuarter As Date, ByVal isBinDataNeeded As Boolean) As Boolean
        Dim fuelLevelCount As Integer
        ' The quarter end is derived from the first date, so firstDateInQuarter must fall in the
        ' quarter being reported.
        Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)
        Dim unitLoadBinHourly As CDSMonitorDataArray = Nothing      ' Unit Load bins
        Dim fuelFlowHourly As CDSMonitorDataArray = Nothing    ' Fuel Flow per hour
        Dim fuelFlowMaxhourly As CDSMonitorDataArray = Nothing ' Fuel Flow Max per hour
        ' Starts with one empty slot; the array is resized only from the second fuel level on.
        Dim ffPerHourByPipe(0) As CDSMonitorDataArray
        Dim mdaIndexOF_FuelCode_DictionaryByFuelCode As New Dictionary(Of String, Integer)

        ' First step is to learn how many different fuels can be used simultaneously
        ' by learning how many unique fuel codes exist in the appropriate
        ' monitoring systems (only those systems for gas, or oil flow monitoring system the Unit
        ' is paired with)
        ' Construct the dimension for the Data that will contain FuelFlow Data
        ' for comon stacks, do NOT assume that the units/stacks all use the same fuels.
        ' 
        Dim unitsStacksPipes As IUnitStackPipe() = mp.UnitsStacksPipes_
        ' Scans every unit, stack and pipe in the plan, because fuels metered on common pipes feed
        ' the level arrays.
        For Each uspnext As IUnitStackPipe In unitsStacksPipes
            For Each monsystemdata As MonitoringSystemData In uspnext.MonitoringSystemData
                If monsystemdata.IsGasFlowSystem_ OrElse monsystemdata.IsOilFlowSystem_ Then
                    If monsystemdata.BeginDateHour_ <= lastDateInQuarter AndAlso monsystemdata.EndDateHour_ >= firstDateInQuarter Then
                        ' get the begin and enddates in the quarters
                        Dim periodBegin As Date = firstDateInQuarter
                        If monsystemdata.BeginDateHour_ > firstDateInQuarter Then
                            periodBegin = monsystemdata.BeginDateHour_
                        End If
                        Dim periodEnd As Date = lastDateInQuarter
                        If monsystemdata.EndDateHour_ < lastDateInQuarter Then
                            periodEnd = monsystemdata.EndDateHour_
                        End If

                        'Uncertified unit-level fuel flow used by formula F-21D is not substituted.
                        If uspnext.IsFormulaDefined_(XmlMonPlan.EquationCodeType.F_21D_CommonPipeHeatInput_Appor_UnitLevelFuel_Flow_Meas, periodBegin, periodEnd) Then
                            RaiseMessage(SeverityLevel.Info, "BEM-1342", String.Format("Will not perform missing data substitution on uncertified {0} fuel flow for unit {1} because this unit uses formula F-21D (common pipe heat input apportioned to individual units using uncertified unit-level fuel flow)", monsystemdata.FuelCode_, uspnext.ID_))

                        Else

                            Dim knownFuelFlowHourlyID As HistoryLoadableHourlyParameter
                            Dim knownMaxFuelFlowHourlyID As HistoryLoadableHourlyParameter
                            ' Gas uses the gas flow rate, a mass oil system (OILM) the oil mass
                            ' flow rate and a volumetric oil system (OILV) the oil volume flow rate.
                            If monsystemdata.IsGasFlowSystem_ Then
                                knownFuelFlowHourlyID = HistoryLoadableHourlyParameter.Gas_FlowRate
                                knownMaxFuelFlowHourlyID = HistoryLoadableHourlyParameter.Gas_FlowRateMax
                            ElseIf monsystemdata.SystemTypeCode = SystemTypeCodeType.OILM Then
                                knownFuelFlowHourlyID = HistoryLoadableHourlyParameter.Oil_MassFlowRate
                                knownMaxFuelFlowHourlyID = HistoryLoadableHourlyParameter.Oil_MassFlowRateMax
                            ElseIf monsystemdata.SystemTypeCode = SystemTypeCodeType.OILV Then
                                knownFuelFlowHourlyID = HistoryLoadableHourlyParameter.Oil_VolFlowRate
                                knownMaxFuelFlowHourlyID = HistoryLoadableHourlyParameter.Oil_VolFlowRateMax
                            Else
                                'In this code we don't know the HistoryLoadableHourlyParameters for any type of fuel flow other than gas and oil (Pri and Sec) 
                                knownFuelFlowHourlyID = Nothing
                                knownMaxFuelFlowHourlyID = Nothing
                                ' report an ERROR (though row Fuel flow Data will be treated the same)
                                RaiseMessage(SeverityLevel.Error, "BEM-0155", "It is unusual for Appendix D missing data routines to be called for a unit that has a non-gas/oil fuel.", "Fuel=" & fuelCode)
                            End If
                            'looking for FuelFlow data then..
                            ' for each FuelCode we found in the Monitoring Plan
                            If knownFuelFlowHourlyID <> Nothing Then

                                    Dim keyForDataWeWantFF As String
                                    keyForDataWeWantFF = HistoryData.AssembleHourlyDataKey(mp.ORISCode_, uspnext.ID_, knownFuelFlowHourlyID, monsystemdata.FuelCode_)

                                    ' and load the history data into local variables.
                                    Dim sourceTDA As CDSMonitorDataArray = history.MDAHistoryHourlyData.ItemOrNothing(keyForDataWeWantFF)
                                    If sourceTDA Is Nothing Then
                                        Continue For
                                    End If
                                    ' store data into a separate array for processing 
                                    Dim fuelFlowCopy As New CDSMonitorDataArray(sourceTDA.StartTime, 3600, sourceTDA.DataCount, sourceTDA.Key)
                                    ' Assign value by Value from the original Array into our working Array.
                                    For iHourNow As Integer = 0 To sourceTDA.DataCount - 1
                                        fuelFlowCopy.StoreByIndex(iHourNow, sourceTDA.RetrieveByIndex(iHourNow).Clone)
                                    Next

                                    ' When the fuel flow is tracked in a common
                                    ' fuel flow measurement apply the data to all associated
                                    'applicable hours.
                                    ' If We don't have this fuel logged we add it to the next array level..
                                    If Not mdaIndexOF_FuelCode_DictionaryByFuelCode.ContainsKey(monsystemdata.FuelCode_) AndAlso (monsystemdata.FuelCode_ <> fuelCode OrElse uspnext.ID_ = usp.ID_) Then
                                        If fuelLevelCount > 0 Then
                                            ' add a level
                                            Array.Resize(ffPerHourByPipe, fuelLevelCount + 1)
                                        End If
                                        mdaIndexOF_FuelCode_DictionaryByFuelCode.Add(monsystemdata.FuelCode_, fuelLevelCount)
                                        ffPerHourByPipe(fuelLevelCount) = fuelFlowCopy
                                        ' Increment the level index here.
                                        fuelLevelCount += 1
                                    ElseIf monsystemdata.FuelCode_ <> fuelCode Then
                                        'if it is a fuel code that would be used to calculate CMS, then
                                        'add the value here.
                                        Dim A1 As CDSMonitorDataArray = ffPerHourByPipe(mdaIndexOF_FuelCode_DictionaryByFuelCode.Item(monsystemdata.FuelCode_))
                                        Dim o1 As CDSMonitorData
                                        Dim o2 As CDSMonitorData
                                        Dim x1 As Nullable(Of Decimal)
                                        x1 = Nothing ' initialize NullableTypes
                                        Dim xvt1 As CDSDefs.CDSValidityTags = CDSDefs.CDSValidityTags.IsValid_Normal_1
                                        Dim arithRes As CDSMonitorData
                                        ' Walks A1's length and reads fuelFlowCopy by the same
                                        ' index, so both arrays must start at the same hour and
                                        ' fuelFlowCopy must be at least as long.
                                        For iHour As Integer = 0 To A1.DataCount - 1
                                            ' Combine numerically if possible two CDSMonitorData
                                            x1 = Nothing
                                            o1 = A1.RetrieveByIndex(iHour)
                                            o2 = fuelFlowCopy.RetrieveByIndex(iHour)
                                            'DataValidCheck: Is DownTime really the only reason to invalidate an hour and not count it in our total
                                            'i.e. if one of the two is invalid , wouldn't that Hour of data also be invalid?

                                            If o1.IsTagDown AndAlso o2.IsTagDown Then
                                                xvt1 = CDSDefs.CDSValidityTags.IsNotValid_DownTimeTransient_2
                                            ElseIf o1.IsTagInvalid OrElse o2.IsTagInvalid Then
                                                xvt1 = CDSDefs.CDSValidityTags.IsValid_Normal_1
                                            ElseIf o1.IsTagGoodWithNumber OrElse o2.IsTagGoodWithNumber Then
                                                xvt1 = CDSDefs.CDSValidityTags.IsValid_SubstitutionAllowed_0
                                            End If

                                            ' Non-numeric values count as absent. For example,
                                            ' 12.5 plus a non-numeric value gives 12.5, and 12.5
                                            ' plus 3 gives 15.5. If both are absent, the hour's
                                            ' value is Nothing.
                                            If IsNumeric(o1.Value) Then
                                                x1 = CType(o1.Value, Decimal)
                                            End If
                                            If IsNumeric(o2.Value) Then
                                                If x1.HasValue Then
                                                    x1 = x1.Value + CType(o2.Value, Decimal)
                                                Else
                                                    x1 = CType(o2.Value, Decimal)
                                                End If
                                            End If
                                            If x1.HasValue Then
                                                arithRes = New CDSMonitorData(x1.Value, xvt1)
                                            Else
                                                ' there is no number at all.
                                                arithRes = New CDSMonitorData(Nothing, xvt1)
                                            End If
                                            A1.StoreByIndex(iHour, arithRes)
                                        Next
                                    End If

                                    ' For the fuel we want on the usp we want, keep the fuel flow data
                                    ' and retrieve the fuelflowMax data.
                                    If uspnext.ID_ = usp.ID_ AndAlso monsystemdata.FuelCode_ = fuelCode Then
                                        ' Use the copy of the array that we already hold.
                                        fuelFlowHourly = fuelFlowCopy

                                        Dim keyForDataWeWantMaxFF As String
                                        keyForDataWeWantMaxFF = HistoryData.AssembleHourlyDataKey(mp.ORISCode_, usp.ID_, knownMaxFuelFlowHourlyID, fuelCode)

                                        ' and load the history data into local variables.
                                        fuelFlowMaxhourly = history.MDAHistoryHourlyData.ItemOrNothing(keyForDataWeWantMaxFF)
                                    End If

                                End If
                        End If 'F21 defined check.
                    End If
                End If 'gas or oil flow system
            Next
        Next
        ' Unit load bins are keyed on the target usp with no fuel code.
        If isBinDataNeeded Then
            Dim keyForDataWeWantUnitLoadBin As String
            keyForDataWeWantUnitLoadBin = HistoryData.AssembleHourlyDataKey(mp.ORISCode_, usp.ID_, HistoryLoadableHourlyParameter.Unit_LoadBin, Nothing)
            unitLoadBinHourly = history.MDAHistoryHourlyData.ItemOrNothing(keyForDataWeWantUnitLoadBin)
        End If
        ' The checks run in order: hourly fuel flow, then max fuel flow, then load bins when
        ' needed, then each fuel level. Whichever fails first ends the load with False.
        If Not fuelFlowHourly Is Nothing Then
            If fuelFlowMaxhourly Is Nothing Then
                RaiseMessage(SeverityLevel.Critical, "BEM-0157", String.Format("MDA missing for max fuel flow data. Cannot substitute missing {0} fuel flow data.", fuelCode))
                Return False
            ElseIf isBinDataNeeded AndAlso unitLoadBinHourly Is Nothing Then
                ' Note: Load data only needs to be available when required.
                RaiseMessage(SeverityLevel.Critical, "BEM-0158", String.Format("MDA missing for unit load bins. Cannot substitute missing {0} fuel flow data.", fuelCode))
                Return False
            Else
                ' This is where we already ASSUME that created data for Flow hourly for oil, and Gas is all we need
                ' for the PIPE in question, but what about COMMON PIPE HEADER SUBSTITUTION CASES?.. 
                ' The substitution subroutine will only substitute for those hourly Codes that actually exist in the GCP file and DB .
                For iFuelHr As Integer = 0 To ffPerHourByPipe.GetUpperBound(0)
                    If ffPerHourByPipe(iFuelHr) Is Nothing Then
                        ' An error has occurred and we need to log it and bail fast..
                        RaiseMessage(SeverityLevel.Critical, "BEM-0159", String.Format("MDA missing for fuel. Cannot substitute missing {0} fuel flow data.", fuelCode), "i=" & iFuelHr)
                        Return False
                    End If
                Next

                Dim LoadData As Boolean
                ' The AddData result is returned as the load result.
                LoadData = mds.AddData(fuelFlowHourly, fuelFlowMaxhourly, unitLoadBinHourly, ffPerHourByPipe)
                If Not LoadData Then
                    RaiseMessage(SeverityLevel.Error, "BEM-0160", String.Format("Unable to load fuel flow and unit load bin data. Can't substitute missing {0} fuel flow data.", fuelCode))
                End If
                Return LoadData
            End If
        Else
            RaiseMessage(SeverityLevel.Critical, "BEM-0156", String.Format("MDA missing for hourly fuel flow data. Cannot substitute missing {0} fuel flow data.", fuelCode))
            Return False
        End If
    End Function 'LoadHistoryDataIntoMDSObject


    Private Shared Function LoadSubstitutedDataIntoDPA( _
                  ByVal fuelCode As String, _
                  ByVal firstDateWeCareAbout As Date, _
                  ByVal substitutedDataValues As CDSSubstitutionDataArray, _
                  ByVal dpaFuelFlowRate As IDPANumeric, _
                  ByVal dpaFuelFlowCode As IDPANumeric _
                  ) As Boolean
        Dim allTests As Boolean = True

        'First, confirm that we're not getting a garbage count of missing values.
        Dim nDataNowInDPA As Integer
        With dpaFuelFlowCode
            Dim firstIndex As Integer = .IndexForTimestamp(firstDateWeCareAbout)
            For iHr As Integer = firstIndex To .Count - 1
                ' Code 1 is the missing-value code that Prepare1FlowRate sets for null, zero or
                ' badly coded hours, so this counts exactly the hours that substitution is
                ' expected to fill, from firstDateWeCareAbout to the end of the DPA.
                If .GetValue_Decimal(iHr).Value = 1D Then 'Code 1 means a missing value.
                    nDataNowInDPA += 1
                End If
            Next
        End With

        'Compare counts: DataThatCanBeReplacedInDPA vs. DataPrepared.
        If nDataNowInDPA <> substitutedDataValues.DataCount Then
            RaiseMessage(SeverityLevel.Critical, "BEM-0151", String.Format("{0} fuel flow missing data substitution failed. An incorrect number of values were substituted.", fuelCode), _
               "MissingValues=" & nDataNowInDPA, _
               "SubstitutedValues=" & substitutedDataValues.DataCount)
            allTests = False
        End If

        'Write substitued values into DPA
        Dim myIndex As Integer
        ' Any exception stops the remaining writes; values already written stay in the DPA.
        Try
            For Each sdv As CDSSubstitutionData In substitutedDataValues
                ' Hourly Data substitutes should either be computed, found historically, or missing. NO OTHER CASES are acceptable.
                myIndex = dpaFuelFlowRate.IndexForTimestamp(sdv.TimeStamp)
                Dim replaceData As TermiteDecimal = New TermiteDecimal(CType(sdv.ReplacedData.Value, Decimal))
                ' Prevent the hard coded substitute value of 9999 from becoming the reporting value by error.
                If replaceData = DataSubst.CDSWronglySubstitutedValue Then
                    RaiseMessage(SeverityLevel.Critical, "BEM-0637", String.Format("{0} fuel flow missing data substitution failed. Value was not substituted.", fuelCode), "Value=" & replaceData, "TStamp=" & sdv.TimeStamp, "Key=" & dpaFuelFlowRate.Key)
                    allTests = False
                    Continue For
                End If
                ' Round the Value to be stored at the same DPA Numeric precision
                If dpaFuelFlowRate.RoundingDigits.HasValue Then
                    replaceData = TermiteDecimal.Round(replaceData, dpaFuelFlowRate.RoundingDigits.Value)
                End If
                ' Store the substituted value in the report
                dpaFuelFlowRate.SetValue(myIndex, replaceData)
            Next
        Catch ex As Exception
            RaiseMessage(SeverityLevel.Fatal, "BEM-0153", String.Format("{0} fuel flow missing data substitution failed. {1}", fuelCode, ex.Message), ex.StackTrace)
            allTests = False
        End Try

        Return allTests
    End Function 'LoadSubstitutedDataIntoDPA


End Class
End Namespace
