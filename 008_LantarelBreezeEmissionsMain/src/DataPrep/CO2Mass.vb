' Computes hourly CO2 mass rates and masses for each unit/stack/pipe of a monitoring plan over one
' quarter, and stores the results in the report's hourly DPA dictionary. PrepareData loops over
' the plan's units. PrepareData_OneUSP drives a ReportKeysAndDPAs instance through a fixed order:
' Setup builds keys and loads input DPAs, InitDPAs creates empty output arrays, per-hour routines
' fill them, and SaveNewReportDPAs adds them back to the dictionary. Each operating hour uses the
' fuel-flow path (G4/G4A from per-fuel F-factor and heat input rate), the DCS path (F2 or F11 from
' stack flow and CO2 concentration), or both. Rates are then rounded and multiplied by unit
' operating time to give mass, and a separate unadjusted rate array for TTTT is filled along the
' way.
Option Strict On
Imports Lantarel.Common.General
Imports Lantarel.Breeze.General.MODCFunctions
Imports Lantarel.Breeze.XmlEmissions
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.DataImport
Imports Lantarel.Common.CedarAxBridge

Namespace Lantarel.Breeze.EmissionsMain.DataPrep

  Public Class CO2Mass
    ''' <summary>
    ''' Prefix for messages raised when a unit operated but no fuel contributed to the hour's CO2
    ''' mass rate.
    ''' </summary>
    Private Const cFailDesc As String = "Can't calculate CO2 mass emissions. "

    ''' <summary>
    ''' The constructor is private and every member is Shared, so the class is used only through its
    ''' static entry point.
    ''' </summary>
    Private Sub New()
      ' This class doesn't get instantiated.
    End Sub

    ''' <summary>
    ''' Returns False if any unit/stack/pipe fails. The outputs are added to reportHourlyData, so
    ''' callers read the new DPAs from that dictionary after this returns.
    ''' </summary>
    Public Shared Function PrepareData(ByVal mp As Lantarel.Breeze.XmlMonPlan.MonitoringPlan, ByVal breezeHourlyConfigRecords As Lantarel.Breeze.DataImport.BreezeHourlyConfigDictionary, ByVal firstDateInQuarter As Date, ByVal reportHourlyData As Lantarel.Common.General.DPADictionary) As Boolean

      Dim allOK As Boolean = True

      For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_
        ' VB's And does not short-circuit, so every unit is still processed after an earlier one
        ' fails, and failures only clear the combined flag.
        allOK = allOK And PrepareData_OneUSP(mp, usp, breezeHourlyConfigRecords, firstDateInQuarter, reportHourlyData)
      Next

      Return allOK

    End Function

    Private Shared Function PrepareData_OneUSP(ByVal mp As Lantarel.Breeze.XmlMonPlan.MonitoringPlan, ByVal usp As Lantarel.Breeze.XmlMonPlan.IUnitStackPipe, ByVal breezeHourlyConfigRecords As Lantarel.Breeze.DataImport.BreezeHourlyConfigDictionary, ByVal firstDateInQuarter As Date, ByVal reportHourlyData As Lantarel.Common.General.DPADictionary) As Boolean

      Dim allOK As Boolean = True

      ' The quarter window is used only to decide whether a method applies at some point in the
      ' quarter. The per-hour checks inside the loop decide what is actually computed for each
      ' hour.
      Dim lastDateInQuarter As Date = Lantarel.Common.General.CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

      Dim fromDCSMethodDefined As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.FlowDCS, firstDateInQuarter, lastDateInQuarter)
      Dim g4ID As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.FuelFlowID, firstDateInQuarter, lastDateInQuarter)

      ' Units with neither a DCS flow method nor a fuel-flow method in the quarter are skipped
      ' entirely and return True, with no DPAs created.
      If fromDCSMethodDefined OrElse g4ID Then
        Dim rkd As New ReportKeysAndDPAs

        ' Setup returns False when output DPAs already exist or required inputs are missing. In
        ' either case the allOK guard below stops any computing or saving for this unit.
        allOK = allOK And rkd.Setup(mp, usp, firstDateInQuarter, reportHourlyData, KDShortStep.Step1_DataPrep)

        Dim fuelKDs As IList(Of AppendixDUnit.FuelKeysAndDPAs) = Nothing

        ' Fuel data is loaded only for the fuel-flow method and only when unit operating time
        ' exists, because the fuel arrays are aligned to the unit-time begin date.
        If g4ID AndAlso rkd.dpaUnitTime IsNot Nothing Then

          ' Need to read in the fuel flow and HI rate for each fuel, for each hour.
          allOK = allOK And AppendixDUnit.FuelKeysAndDPAs.GetKDsForAllFuels(mp, usp, rkd.dpaUnitTime.BeginDate, breezeHourlyConfigRecords, reportHourlyData, _
                                                                  True, _
                                                                  True, _
                                                                  False, _
                                                                  True, _
                                                                  False, _
                                                                  True, _
                                                                  True, _
                                                                  fuelKDs)

          ' With a fuel-flow method defined and no fuel DPAs, no G4 rate can be formed, so the
          ' whole unit is marked failed before any hour is processed.
          If fuelKDs.Count = 0 Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, _
              "BEM-0451", _
              "Can't calculate CO2 mass emissions using Appendix D fuel flow data.", _
              "Key=" & rkd.keyCO2MassRate, _
              "Fuel DPAs are missing.")

            allOK = False

          End If

        End If

        ' Every hour-level step below depends on Setup and the fuel load having succeeded. A
        ' failure there leaves reportHourlyData unchanged for this unit.
        If allOK Then

          ' When the unit never operated in the quarter, this returns success without creating or
          ' saving any CO2 DPAs.
          If Not rkd.dpaUnitTime.IsAnyValueNonZero() Then
            Return allOK
          End If

          ' First lay down the DPAs.
          rkd.InitDPAs()

          ' The hour index is shared across the unit-time, input and output arrays. InitDPAs gives
          ' the outputs the same begin date as dpaUnitTime, so one index addresses the same hour
          ' in all of them.
          For hourIndex As Integer = 0 To rkd.dpaUnitTime.Count - 1

            ' Hours with zero operating time get no values, so the output arrays hold nothing for
            ' those hours.
            If rkd.IsOpHour(hourIndex) Then

              Dim thisTimestamp As Date = rkd.dpaUnitTime.TimestampForIndex(hourIndex)

              ' Methods are re-checked per timestamp, because a method defined somewhere in the
              ' quarter may not cover every hour.
              Dim fromID As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.FuelFlowID, thisTimestamp)
              Dim fromDCS As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.FlowDCS, thisTimestamp)

              ' When both methods cover an hour, the DCS branch runs second. Any rate or formula
              ' ID it sets replaces what the fuel-flow branch stored for that hour.
              If fromID Then
                allOK = allOK And CalculateCO2MassRateUsingG4AndG4A_OneHour(usp, rkd, fuelKDs, hourIndex)
                ' This must follow the G4 calculation, because it copies the unit rate that call
                ' just wrote for the hour.
                allOK = allOK And CopyCO2MassRateToTTTT_OneHour(usp, rkd, hourIndex)
              End If

              If fromDCS Then
                ' F2 is checked first, so F11 is used only in hours where no F2 formula is
                ' defined.
                If usp.IsFormulaDefined_(FormulaCategory.CO2MassFromF2, thisTimestamp) Then
                  allOK = allOK And PrepareCO2MassRateUsingF2_OneHour(usp, rkd, hourIndex)
                ElseIf usp.IsFormulaDefined_(FormulaCategory.CO2MassFromF11, thisTimestamp) Then
                  allOK = allOK And PrepareCO2MassRateUsingF11_OneHour(usp, rkd, hourIndex)
                Else
                  MessageRaising.RaiseMessage(SeverityLevel.Error, _
                  "BEM-0452", _
                  "Software doesn't know how to calculate CO2 mass emissions; CO2 formula is not defined in the monitoring plan.", _
                  "Key=" & rkd.keyCO2MassRate)

                  ' The hour is left without a rate, and its mass later comes from whatever the
                  ' rate array holds for it.
                  allOK = False

                End If
              End If

            End If

          Next

          ' First round CO2 mass RATE values (this is for Subpart G).
          rkd.dpaCO2MassRate.RoundAllValues()

          ' Then get CO2 mass EMISSIONS.
          allOK = allOK And Prepare_CO2MassFromMassRate(rkd)

          ' Save the CO2 mass DPAs.
          rkd.SaveNewReportDPAs()

          ' Save the Appendix D CO2 mass fuel-specific DPAs.  Only needed if G4ID is defined.
          If g4ID Then

            ' Fuel-specific CO2 arrays are saved only after the whole quarter has been filled hour
            ' by hour.
            For Each fuelKD As AppendixDUnit.FuelKeysAndDPAs In fuelKDs
              fuelKD.SaveCO2DPAs(reportHourlyData)
            Next

          End If

        End If
      End If

      Return allOK

    End Function

    ''' <summary>
    ''' Builds the unit rate for one operating hour from every fuel burned in it. Each fuel gets a
    ''' rate from its F-factor and heat input rate, rounded to one decimal. With one fuel and no G4A
    ''' formula, that fuel's rate becomes the unit rate. Otherwise, with G4A present, the unit rate
    ''' is the time-weighted average of the fuel rates over the unit operating time.
    ''' </summary>
    Private Shared Function CalculateCO2MassRateUsingG4AndG4A_OneHour(ByVal usp As IUnitStackPipe, _
                                                                      ByVal reportKD As ReportKeysAndDPAs, _
                                                                      ByVal fuelKDs As IList(Of AppendixDUnit.FuelKeysAndDPAs), _
                                                                      ByVal hourIndex As Integer _
                                                                      ) As Boolean

      Dim retVal As Boolean = True

      Dim thisTimestamp As Date = reportKD.dpaUnitTime.TimestampForIndex(hourIndex)

      ' Starts at zero and is reused for every fuel, so after the loop it holds the rate of the
      ' last fuel that had operating time.
      Dim co2MassRateTonPerHour_Hour As TermiteDecimal = CType(CDec(0), TermiteDecimal)
      ' Plain Decimal accumulator of rate times fuel time over all burning fuels. Only the G4A
      ' branch uses it.
      Dim co2MassRateTonPerHour_HourTimesTime As Decimal = CDec(0)
      Dim fuelCountForHour As Integer = 0
      Dim formulaCodeForHour As String = Nothing

      ' Stays Null when neither branch below applies, so a failed hour stores a Null unit rate.
      Dim co2MassTon_Hour As TermiteDecimal = TermiteDecimal.Null

      ' We'll need a G4 formula.
      Dim g4 As MonitoringFormulaData = usp.FindFormula_( _
           EquationCodeType.G4, thisTimestamp)

      ' Without a G4 formula, formulaCodeForHour stays Nothing, and Nothing is what gets written
      ' to the fuel and unit formula-ID arrays.
      If g4 IsNot Nothing Then
        formulaCodeForHour = g4.FormulaID
      Else
        MessageRaising.RaiseMessage(SeverityLevel.Error, _
          "BEM-0681", _
          "Can't find formula G-4 for this hour.", _
          "Key=" & reportKD.keyCO2MassRate, _
          "TStamp=" & thisTimestamp)
        retVal = False
      End If

      Dim formulaCodeOneFuel As String = Nothing

      ' We'll need a G4A formula only when multiple fuels are burned.
      g4 = usp.FindFormula_( _
           EquationCodeType.G4A, thisTimestamp)

      ' The variable g4 is reused for the G4A lookup. A missing G4A is an error only when more
      ' than one fuel DPA exists, even if just one fuel burned this hour.
      If g4 IsNot Nothing Then
        formulaCodeOneFuel = g4.FormulaID
      Else
        If fuelKDs.Count > 1 Then
          ' G4A formula is needed only if multiple fuels are actually burned.
          MessageRaising.RaiseMessage(SeverityLevel.Error, _
            "BEM-0682", _
            "Can't find formula G-4A for this hour.", _
            "Key=" & reportKD.keyCO2MassRate, _
            "TStamp=" & thisTimestamp)
          retVal = False
        End If
      End If


      ' Now calculate the CO2 mass rate for each fuel, and add to get the unit/stack/pipe's sum. 
      For Each fuelKD As AppendixDUnit.FuelKeysAndDPAs In fuelKDs

        ' Fuels with zero or no operating time this hour are skipped, leaving their fuel-specific
        ' rate and formula ID unset for the hour.
        Dim fuelTime_Hour As TermiteDecimal = fuelKD.dpaFuelTime.GetValue_Decimal(hourIndex)

        If fuelTime_Hour.Value > 0 Then

          Dim fFact_Hour As TermiteDecimal = fuelKD.dpaFuelFFactor.GetValue_Decimal(hourIndex)
          Dim hiRate_Hour As TermiteDecimal = fuelKD.dpaFuelHIRate.GetValue_Decimal(hourIndex)

          ' The order of factors in this next line minimizes round-off errors.  It agrees with the order
          '   of multiplications used in the QA applicaiton.
          co2MassRateTonPerHour_Hour.Value = fFact_Hour.Value * hiRate_Hour.Value * _
                                              (1D / 385D) * 44D / 2000D
          ' Example: F-factor 1800 and heat input rate 100 give 1800 × 100 / 385 × 44 / 2000 =
          ' 10.2857, which rounds to 10.3. The rounded value feeds the weighted sum.
          co2MassRateTonPerHour_Hour = TermiteDecimal.Round(co2MassRateTonPerHour_Hour, 1)
          ' Fuel time weights each fuel's rounded rate. For example, 10.3 × 0.6 + 6.0 × 0.4 =
          ' 8.58.
          co2MassRateTonPerHour_HourTimesTime += co2MassRateTonPerHour_Hour.Value * fuelTime_Hour.Value

          ' Put values in DPAs for the fuel-specific CO2 mass rates.
          fuelKD.dpaFuelCO2MassRate.SetValue(hourIndex, co2MassRateTonPerHour_Hour)

          ' Save the formula code for G4.
          fuelKD.dpaFuelCO2MassRateFormulaID.SetValue(hourIndex, formulaCodeForHour)

          ' Counts only fuels with positive time. The branch choice below depends on this count,
          ' not on the number of fuel DPAs.
          fuelCountForHour += 1

        End If

      Next

      ' Chosen only when no G4A formula exists and exactly one fuel burned. The unit's formula ID
      ' is then G4's.
      If formulaCodeOneFuel Is Nothing AndAlso fuelCountForHour = 1 Then

        ' If only one fuel was burned, then the fuel-specific CO2 mass rate is the same as the unit's CO2 mass rate.
        co2MassTon_Hour = co2MassRateTonPerHour_Hour

        reportKD.dpaFormulaID.SetValue(hourIndex, formulaCodeForHour)

      ElseIf formulaCodeOneFuel IsNot Nothing AndAlso fuelCountForHour >= 1 Then

        ' If multiple fuels were burned, then the unit's CO2 mass rate is a time-weighted average.
        Dim unitOpTime_Hour As TermiteDecimal = CType(reportKD.dpaUnitTime.GetValue_Decimal(hourIndex).Value, TermiteDecimal)
        ' The divisor is greater than zero here, because the caller runs this only for hours where
        ' IsOpHour is true. Example: 8.58 / 1.0 = 8.58, which rounds below to 8.6.
        co2MassTon_Hour = CType(co2MassRateTonPerHour_HourTimesTime / unitOpTime_Hour.Value, TermiteDecimal)

        reportKD.dpaFormulaID.SetValue(hourIndex, formulaCodeOneFuel)

      Else
        ' Reached when no fuel burned, or when G4A is missing while two or more fuels burned.
        MessageRaising.RaiseMessage(SeverityLevel.Error, _
          "BEM-0456", _
          cFailDesc & "Unit operated during the hour, but no fuels were burned.", _
          "Key=" & reportKD.keyCO2MassRate, _
          "TStamp=" & reportKD.dpaUnitTime.TimestampForIndex(hourIndex))
        retVal = False
      End If

      ' Rounding happens per hour here, and the caller rounds the whole rate array again after the
      ' loop.
      co2MassTon_Hour = TermiteDecimal.Round(co2MassTon_Hour, 1)

      ' Put the value in the DPA.
      reportKD.dpaCO2MassRate.SetValue(hourIndex, co2MassTon_Hour)

      Return retVal

    End Function

    ''' <summary>
    ''' Fills the TTTT unadjusted rate for a fuel-flow hour by copying the unit rate already
    ''' computed for that hour. It always returns True.
    ''' </summary>
    Private Shared Function CopyCO2MassRateToTTTT_OneHour(ByVal usp As IUnitStackPipe, _
                                                            ByVal reportKD As ReportKeysAndDPAs, _
                                                            ByVal hourIndex As Integer) As Boolean

      Dim retVal As Boolean = True

      ' This routine populates the TTTT.CO2M array.  It's not used by CAMD, but it is useful for internal checks.

      ' First, figure out whether the hour might need to be missing data substituted.
      Dim invalidFuelCountForTTTT_Hour As TermiteDecimal = reportKD.dpaUnitInvalidFuelCountForTTTT.GetValue_Decimal(hourIndex)

      ' Only a present, nonzero invalid-fuel count blocks the copy. A Null count lets the rate
      ' through.
      If invalidFuelCountForTTTT_Hour.HasValue AndAlso invalidFuelCountForTTTT_Hour.GetValueOrDefault() <> 0 Then
        ' Then don't populate the TTTT.CO2M array.
        reportKD.dpaCO2MassRateUnadjForTTTT.SetValue(hourIndex, TermiteDecimal.Null)
      Else
        Dim co2RateTonPerHr_Hour As TermiteDecimal = reportKD.dpaCO2MassRate.GetValue_Decimal(hourIndex)
        reportKD.dpaCO2MassRateUnadjForTTTT.SetValue(hourIndex, co2RateTonPerHr_Hour)
      End If

      Return retVal

    End Function

    ''' <summary>
    ''' Turns each operating hour's rate into mass by multiplying it by unit operating time. For
    ''' example, a rate of 5.1 tons/hr over 0.6 hours gives 3.06 before the final rounding. It must
    ''' run after the rate array has been filled and rounded.
    ''' </summary>
    Private Shared Function Prepare_CO2MassFromMassRate(ByVal reportKD As ReportKeysAndDPAs) As Boolean

      Dim retVal As Boolean = True

      ' Then we calculate CO2 mass.
      For hourIndex As Integer = 0 To reportKD.dpaCO2Mass.Count - 1

        ' Non-operating hours are skipped, leaving their mass unset rather than zero.
        If reportKD.IsOpHour(hourIndex) Then

          Dim unitTime_thisHour As TermiteDecimal = reportKD.dpaUnitTime.GetValue_Decimal(hourIndex)

          Dim co2MassRateFinal_ThisHour As TermiteDecimal = reportKD.dpaCO2MassRate.GetValue_Decimal(hourIndex)
          Dim co2MassTons_ThisHour As TermiteDecimal = co2MassRateFinal_ThisHour * unitTime_thisHour

          reportKD.dpaCO2Mass.SetValue(hourIndex, co2MassTons_ThisHour)

        End If

      Next

      ' Round CO2 mass EMISSIONS using the value in MATS for number of digits.
      reportKD.dpaCO2Mass.RoundAllValues()

      ' This always returns True. Missing rates show up only through the values in the mass array.
      Return retVal

    End Function

    ''' <summary>
    ''' Computes one hour's rate by F2 as 0.00000057 × CO2 concentration × adjusted flow × (100 −
    ''' moisture) / 100. It also computes an unadjusted TTTT rate from unadjusted flow when the
    ''' concentration, flow and moisture MODCs all pass IsMODCQA.
    ''' </summary>
    Private Shared Function PrepareCO2MassRateUsingF2_OneHour(ByVal usp As IUnitStackPipe, _
                                                              ByVal reportKD As ReportKeysAndDPAs, _
                                                              ByVal hourIndex As Integer) As Boolean

      Dim retVal As Boolean = True

      Dim thisTimestamp As Date = reportKD.dpaUnitTime.TimestampForIndex(hourIndex)

      ' The F2 lookup is narrowed to the CO2 parameter. A missing formula is only a warning and
      ' does not stop the rate calculation.
      Dim formula As MonitoringFormulaData = usp.FindFormula_(EquationCodeType.F2, FormulaParameterCodeType.CO2, thisTimestamp)
      If formula IsNot Nothing Then
        reportKD.dpaFormulaID.SetValue(hourIndex, formula.FormulaID)
      Else
        MessageRaising.RaiseMessage(SeverityLevel.Warning, _
          "BEM-0458", _
          "Can't find formula F-2 for this hour.", _
          "Key=" & reportKD.keyCO2MassRate, _
          "TStamp=" & thisTimestamp)
        retVal = False
      End If

      ' Get needed values.
      Dim flowRateAdj_ThisHour As TermiteDecimal = reportKD.dpaStackFlowAdj.GetValue_Decimal(hourIndex)
      Dim flowRateUnadj_ThisHour As TermiteDecimal = reportKD.dpaStackFlowUnadj.GetValue_Decimal(hourIndex)
      Dim flowRateMODC_ThisHour As TermiteDecimal = reportKD.dpaStackFlowMODC.GetValue_Decimal(hourIndex)
      Dim co2Conc_ThisHour As TermiteDecimal = reportKD.dpaCO2Conc.GetValue_Decimal(hourIndex)
      Dim co2ConcMODC_ThisHour As TermiteDecimal = reportKD.dpaCO2ConcMODC.GetValue_Decimal(hourIndex)
      Dim moisture_ThisHour As TermiteDecimal
      Dim moistureMODC_ThisHour As TermiteDecimal

      ' With default moisture, the moisture MODC is not read, and the TTTT check below skips the
      ' moisture MODC test.
      Dim useDefaultMoisture As Boolean = False
      If usp.IsMonMethodDefined_(MonMethodCategory.MoistureDefault, thisTimestamp) Then
        ' This relies on Setup having put an "NFS" entry in dicMoistureDefaultRates for a
        ' default-moisture method. The hour index selects that hour's default record.
        moisture_ThisHour = CType(reportKD.dicMoistureDefaultRates("NFS").GetValue(hourIndex).DefaultValue, TermiteDecimal)
        useDefaultMoisture = True
      Else
        moisture_ThisHour = reportKD.dpaMoisture.GetValue_Decimal(hourIndex)
        ' The moisture MODC array is optional. When it is absent, moistureMODC_ThisHour has no
        ' value and the measured-moisture TTTT check fails.
        If reportKD.dpaMoistureMODC IsNot Nothing Then
          moistureMODC_ThisHour = reportKD.dpaMoistureMODC.GetValue_Decimal(hourIndex)
        End If
      End If

      Dim co2MassRateTonsPerHour_ThisHour As TermiteDecimal = TermiteDecimal.Null
      Dim co2MassRateUnadj_ThisHour As TermiteDecimal = TermiteDecimal.Null

      ' Calculate CO2 mass rate.
      If co2Conc_ThisHour.HasValue AndAlso flowRateAdj_ThisHour.HasValue AndAlso moisture_ThisHour.HasValue Then
        ' Example: concentration 10, adjusted flow 1,000,000 and moisture 10 give 0.00000057 × 10
        ' × 1,000,000 × 0.9 = 5.13.
        co2MassRateTonsPerHour_ThisHour.Value = 0.00000057D _
                                              * co2Conc_ThisHour.Value _
                                              * flowRateAdj_ThisHour.Value _
                                              * ((100D - moisture_ThisHour.Value) / 100D)
        ' Rounding is left to the caller's RoundAllValues pass on the whole array.
        reportKD.dpaCO2MassRate.SetValue(hourIndex, co2MassRateTonsPerHour_ThisHour)
      Else
        MessageRaising.RaiseMessage(SeverityLevel.Warning, _
          "BEM-0459", _
          "Could not calculate CO2 mass rate.", _
          "Key=" & reportKD.keyCO2MassRate, _
          "TStamp=" & thisTimestamp)
        retVal = False
      End If

      ' Calculate unadjusted CO2 mass rate for TTTT subpart.
      If co2Conc_ThisHour.HasValue AndAlso _
        co2ConcMODC_ThisHour.HasValue AndAlso IsMODCQA(co2ConcMODC_ThisHour.Value) AndAlso _
        flowRateUnadj_ThisHour.HasValue AndAlso _
        flowRateMODC_ThisHour.HasValue AndAlso IsMODCQA(flowRateMODC_ThisHour.Value) AndAlso _
        moisture_ThisHour.HasValue _
        Then

        ' Unadjusted flow is used with the same concentration and moisture. When any MODC fails
        ' IsMODCQA, the TTTT value for the hour stays unset.
        If useDefaultMoisture OrElse _
          (moistureMODC_ThisHour.HasValue AndAlso IsMODCQA(moistureMODC_ThisHour.Value)) _
          Then

          co2MassRateUnadj_ThisHour.Value = 0.00000057D _
                                          * co2Conc_ThisHour.Value _
                                          * flowRateUnadj_ThisHour.Value _
                                          * ((100D - moisture_ThisHour.Value) / 100D)

          reportKD.dpaCO2MassRateUnadjForTTTT.SetValue(hourIndex, co2MassRateUnadj_ThisHour)

        End If

      End If

      Return retVal

    End Function

    ''' <summary>
    ''' Computes one hour's rate by F11 as 0.00000057 × CO2 concentration × adjusted flow, with no
    ''' moisture term. It also computes an unadjusted TTTT rate when the concentration and flow
    ''' MODCs pass IsMODCQA.
    ''' </summary>
    Private Shared Function PrepareCO2MassRateUsingF11_OneHour(ByVal usp As IUnitStackPipe, _
                                                               ByVal reportKD As ReportKeysAndDPAs, _
                                                               ByVal hourIndex As Integer) As Boolean

      Dim retVal As Boolean = True

      ' Get formula.
      Dim thisTimestamp As Date = reportKD.dpaUnitTime.TimestampForIndex(hourIndex)

      ' Unlike the F2 lookup, this search is by equation code and timestamp only.
      Dim formula As MonitoringFormulaData = usp.FindFormula_(EquationCodeType.F11, thisTimestamp)
      If formula IsNot Nothing Then
        reportKD.dpaFormulaID.SetValue(hourIndex, formula.FormulaID)
      Else
        MessageRaising.RaiseMessage(SeverityLevel.Warning, _
          "BEM-0460", _
          "Can't find formula F-11 for this hour.", _
          "Key=" & reportKD.keyCO2MassRate, _
          "TStamp=" & thisTimestamp)
        retVal = False
      End If

      Dim flowRateAdj_ThisHour As TermiteDecimal = reportKD.dpaStackFlowAdj.GetValue_Decimal(hourIndex)
      Dim flowRateUnadj_ThisHour As TermiteDecimal = reportKD.dpaStackFlowUnadj.GetValue_Decimal(hourIndex)
      Dim flowRateMODC_ThisHour As TermiteDecimal = reportKD.dpaStackFlowMODC.GetValue_Decimal(hourIndex)

      Dim co2Conc_ThisHour As TermiteDecimal = reportKD.dpaCO2Conc.GetValue_Decimal(hourIndex)
      Dim co2ConcMODC_ThisHour As TermiteDecimal = reportKD.dpaCO2ConcMODC.GetValue_Decimal(hourIndex)

      Dim co2MassRateTonsPerHour_ThisHour As TermiteDecimal = TermiteDecimal.Null
      Dim co2MassRateUnadj_ThisHour As TermiteDecimal = TermiteDecimal.Null

      ' Calculate CO2 mass rate.
      If co2Conc_ThisHour.HasValue AndAlso flowRateAdj_ThisHour.HasValue Then
        ' Example: concentration 10 and adjusted flow 1,000,000 give 0.00000057 × 10 × 1,000,000 =
        ' 5.7.
        co2MassRateTonsPerHour_ThisHour.Value = 0.00000057D * co2Conc_ThisHour.Value * flowRateAdj_ThisHour.Value
        reportKD.dpaCO2MassRate.SetValue(hourIndex, co2MassRateTonsPerHour_ThisHour)
      Else
        MessageRaising.RaiseMessage(SeverityLevel.Warning, _
          "BEM-0461", _
          "Could not calculate CO2 mass rate.", _
          "Key=" & reportKD.keyCO2MassRate, _
          "TStamp=" & thisTimestamp)
        retVal = False
      End If

      ' Calculate unadjusted CO2 mass rate for TTTT subpart.
      If co2Conc_ThisHour.HasValue AndAlso _
        co2ConcMODC_ThisHour.HasValue AndAlso IsMODCQA(co2ConcMODC_ThisHour.Value) AndAlso _
        flowRateUnadj_ThisHour.HasValue AndAlso _
        flowRateMODC_ThisHour.HasValue AndAlso IsMODCQA(flowRateMODC_ThisHour.Value) Then
        co2MassRateUnadj_ThisHour.Value = 0.00000057D * co2Conc_ThisHour.Value * flowRateUnadj_ThisHour.Value
        reportKD.dpaCO2MassRateUnadjForTTTT.SetValue(hourIndex, co2MassRateUnadj_ThisHour)
      End If

      Return retVal

    End Function

    ''' <summary>
    ''' Holds one unit's keys and arrays for a single run. Setup fills the keys and input arrays,
    ''' InitDPAs replaces the output arrays with empty ones, and SaveNewReportDPAs adds the outputs
    ''' to the dictionary Setup was given.
    ''' </summary>
    Friend Class ReportKeysAndDPAs
      ' Keys & DPAs for data that are read in.

      ' First, the keys:
      Public keyUnitTime As String
      ''' <summary>
      ''' Each key comes from the plan's ORIS code, the unit ID and a parameter code. The same key
      ''' locates existing data and names the new DPA.
      ''' </summary>
      Public keyUnitHIRate As String
      Public keyUnitFcFactor As String
      Public keyUnitInvalidFuelCountForTTTT As String
      Public keyStackFlowAdj As String
      Public keyStackFlowUnadj As String
      Public keyStackFlowMODC As String
      Public keyCO2Conc As String
      Public keyCO2ConcMODC As String
      Public keyMoisture As String
      Public keyMoistureMODC As String

      ''' <summary>
      ''' Output keys. Setup treats an existing DPA under any of them as already prepared.
      ''' </summary>
      Public keyCO2MassRate As String
      Public keyCO2MassRateUnadjForTTTT As String
      Public keyCO2Mass As String
      Public keyFormulaID As String

      ' Here are the DPAs:
      Public dpaUnitTime As IDPANumeric
      ''' <summary>
      ''' Input arrays are read from the report dictionary and stay Nothing when their key is
      ''' absent.
      ''' </summary>
      Public dpaUnitHIRate As IDPANumeric
      Public dpaUnitFcFactor As IDPANumeric
      Public dpaUnitInvalidFuelCountForTTTT As IDPANumeric
      Public dpaStackFlowAdj As IDPANumeric
      Public dpaStackFlowUnadj As IDPANumeric
      Public dpaStackFlowMODC As IDPANumeric
      Public dpaCO2Conc As IDPANumeric
      Public dpaCO2ConcMODC As IDPANumeric
      Public dpaMoisture As IDPANumeric
      Public dpaMoistureMODC As IDPANumeric

      ''' <summary>
      ''' Filled only when F2 applies with a default-moisture method. The only key it is given is
      ''' "NFS".
      ''' </summary>
      Public dicMoistureDefaultRates As Dictionary(Of String, DPA(Of MonitoringDefaultData))

      ''' <summary>
      ''' Output arrays: Setup loads any existing ones, and InitDPAs creates fresh ones before
      ''' hourly processing.
      ''' </summary>
      Public dpaCO2MassRate As IDPANumeric
      Public dpaCO2MassRateUnadjForTTTT As IDPANumeric
      Public dpaCO2Mass As IDPANumeric
      Public dpaFormulaID As IDPA

      ''' <summary>
      ''' The dictionary passed to Setup, kept so SaveNewReportDPAs can add the outputs without
      ''' receiving it again.
      ''' </summary>
      Private mReportHourlyData As DPADictionary

      ''' <summary>
      ''' Builds all keys, loads the input and existing output DPAs, and, in the data-prep step,
      ''' checks that inputs exist and outputs do not. Every problem raises a message and clears the
      ''' result, but checking continues so all problems are reported.
      ''' </summary>
      Public Function Setup(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal firstDateInQuarter As Date, ByVal reportHourlyData As DPADictionary, ByVal stepNumber As KDShortStep) As Boolean

        Dim AllOK As Boolean = True
        Dim lastDateInQuarter As Date = Lantarel.Common.General.CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

        mReportHourlyData = reportHourlyData

        ' The display flags limit input checks to methods defined somewhere in the quarter. F2, G5
        ' and G7 drive the moisture checks.
        Dim displayDCSErrors As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.FlowDCS, firstDateInQuarter, lastDateInQuarter)
        Dim displayG4ID As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.FuelFlowID, firstDateInQuarter, lastDateInQuarter)

        Dim F2 As Boolean = usp.IsFormulaDefined_(FormulaCategory.CO2MassFromF2, firstDateInQuarter, lastDateInQuarter)
        Dim G5 As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.MoistureDefault, firstDateInQuarter, lastDateInQuarter)
        Dim G7 As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.MoistureCalc_H2OMonitor, firstDateInQuarter, lastDateInQuarter) _
                              OrElse usp.IsMonMethodDefined_(MonMethodCategory.MoistureCalc_Wet_Dry_Basis_Method, firstDateInQuarter, lastDateInQuarter)

        keyUnitTime = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_Time, Nothing)
        keyUnitHIRate = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_HIRate, Nothing)
        keyUnitInvalidFuelCountForTTTT = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.TTTT_InvalidFuelDataCount, Nothing)
        keyUnitFcFactor = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_FcFactor, Nothing)

        keyStackFlowAdj = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Flow_ValueAdj, Nothing)
        keyStackFlowUnadj = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Flow_Value, Nothing)
        keyStackFlowMODC = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Flow_MODC, Nothing)
        keyCO2Conc = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.CO2Conc_Value, Nothing)
        keyCO2ConcMODC = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.CO2Conc_MODC, Nothing)
        keyMoisture = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Moisture_Value, Nothing)
        keyMoistureMODC = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Moisture_MODC, Nothing)

        keyCO2MassRate = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.CO2Mass_MassRate, Nothing)
        keyCO2MassRateUnadjForTTTT = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.TTTT_CO2MassRateTonPerHr, Nothing)
        keyCO2Mass = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.CO2Mass_MassTotal, Nothing)
        keyFormulaID = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.CO2Mass_FormulaID, Nothing)

        ' Read in key DPAs that already exist.
        dpaUnitTime = DirectCast(reportHourlyData.ItemOrNothing(keyUnitTime), IDPANumeric)
        ' A missing unit-time DPA fails Setup but does not stop loading the other arrays.
        If dpaUnitTime Is Nothing Then
          MessageRaising.RaiseMessage(SeverityLevel.Warning, _
            "BEM-0329", _
            "Unit/stack op time data is missing. Can't prepare CO2 mass emission data.", _
            "Key=" & keyUnitTime)
          AllOK = False
        ElseIf dpaUnitTime.AreAllValuesNullOrZero() Then
          ' With no operating time, this returns before loading the other arrays, so they stay
          ' Nothing. The caller's IsAnyValueNonZero check then ends processing for the unit.
          Return AllOK
        End If

        dpaUnitHIRate = DirectCast(reportHourlyData.ItemOrNothing(keyUnitHIRate), IDPANumeric)
        dpaUnitInvalidFuelCountForTTTT = DirectCast(reportHourlyData.ItemOrNothing(keyUnitInvalidFuelCountForTTTT), IDPANumeric)
        dpaUnitFcFactor = DirectCast(reportHourlyData.ItemOrNothing(keyUnitFcFactor), IDPANumeric)

        dpaStackFlowAdj = DirectCast(reportHourlyData.ItemOrNothing(keyStackFlowAdj), IDPANumeric)
        dpaStackFlowUnadj = DirectCast(reportHourlyData.ItemOrNothing(keyStackFlowUnadj), IDPANumeric)
        dpaCO2Conc = DirectCast(reportHourlyData.ItemOrNothing(keyCO2Conc), IDPANumeric)

        dpaStackFlowMODC = DirectCast(reportHourlyData.ItemOrNothing(keyStackFlowMODC), IDPANumeric)
        dpaCO2Conc = DirectCast(reportHourlyData.ItemOrNothing(keyCO2Conc), IDPANumeric)
        dpaCO2ConcMODC = DirectCast(reportHourlyData.ItemOrNothing(keyCO2ConcMODC), IDPANumeric)

        dpaMoisture = DirectCast(reportHourlyData.ItemOrNothing(keyMoisture), IDPANumeric)
        dpaMoistureMODC = DirectCast(reportHourlyData.ItemOrNothing(keyMoistureMODC), IDPANumeric)

        dpaCO2MassRate = DirectCast(reportHourlyData.ItemOrNothing(keyCO2MassRate), IDPANumeric)
        dpaCO2MassRateUnadjForTTTT = DirectCast(reportHourlyData.ItemOrNothing(keyCO2MassRateUnadjForTTTT), IDPANumeric)
        dpaCO2Mass = DirectCast(reportHourlyData.ItemOrNothing(keyCO2Mass), IDPANumeric)
        dpaFormulaID = reportHourlyData.ItemOrNothing(keyFormulaID)

        ' As necessary, check to see if the DPAs we want already exist.
        If stepNumber = KDShortStep.Step1_DataPrep Then
          If displayDCSErrors Then
            If dpaStackFlowAdj Is Nothing Then
              MessageRaising.RaiseMessage(SeverityLevel.Warning, _
                "BEM-0330", _
                "Stack flow data is missing. Can't prepare CO2 mass emission data.", _
                "Key=" & keyStackFlowAdj)
              AllOK = False
            End If
            If dpaCO2Conc Is Nothing Then
              MessageRaising.RaiseMessage(SeverityLevel.Warning, _
                "BEM-0331", _
                "CO2 concentration data is missing. Can't prepare CO2 mass emission data.", _
                "Key=" & keyCO2Conc)
              AllOK = False
            End If
            ' This applies only when F-2 is defined and either no measured moisture DPA exists or
            ' a default-moisture method is defined. A moisture-monitoring method with no measured
            ' DPA makes it an error. A default-moisture method loads the default values.
            If F2 AndAlso (dpaMoisture Is Nothing OrElse G5) Then
              If G7 AndAlso dpaMoisture Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, _
                  "BEM-0332", _
                  "Moisture data is missing. Can't prepare CO2 mass emission data.", _
                  "Key=" & keyMoisture)
                AllOK = False
              End If

              ' A default-moisture method creates the dictionary even when it ends up empty, and
              ' an empty one is rejected below.
              If G5 Then

                dicMoistureDefaultRates = New Dictionary(Of String, DPA(Of MonitoringDefaultData))

                ' Only if the old default method is defined.
                If usp.IsMonitoringDefaultDefined_(DefaultParameterCodeType.MOS, "NFS", DefaultPurposeCodeType.MO, Nothing, firstDateInQuarter, lastDateInQuarter) Then
                  ' We need default moisture for the quarter.
                  dicMoistureDefaultRates.Add("NFS", _
                                             usp.GetMonitoringDefaultDPAForQuarter_(firstDateInQuarter, DefaultParameterCodeType.MOS, "NFS", DefaultPurposeCodeType.MO, Nothing))
                End If

                ' Only an "NFS" MOS default is loaded, so any other default setup leaves the
                ' dictionary empty and fails here.
                If dicMoistureDefaultRates.Count = 0 Then
                  MessageRaising.RaiseMessage(Common.General.SeverityLevel.Error, _
                    "BEM-0948", _
                    "Software is not prepared to handle fuel specific default moistures.")
                  AllOK = False
                End If

              End If

            End If
          End If

          ' Existing outputs fail Setup, so the caller never replaces or re-adds them.
          If dpaCO2MassRate IsNot Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, _
              "BEM-0333", _
              "CO2 mass emission rate data has already been prepared.", _
              "Key=" & keyCO2MassRate)
            AllOK = False
          End If

          If dpaCO2MassRateUnadjForTTTT IsNot Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, _
              "BEM-1150", _
              "CO2 mass emission rate data for Subpart TTTT has already been prepared.", _
              "Key=" & keyCO2MassRateUnadjForTTTT)
            AllOK = False
          End If

          If dpaCO2Mass IsNot Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, _
              "BEM-0334", _
              "CO2 mass emission data has already been prepared.", _
              "Key=" & keyCO2Mass)
            AllOK = False
          End If

          If dpaFormulaID IsNot Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, _
              "BEM-0447", _
              "CO2 mass emission formula ID data has already been prepared.", _
              "Key=" & keyFormulaID)
            AllOK = False
          End If

        End If

        Return AllOK

      End Function

      ' These DPAs need to be initialized once for each unit/stack.
      Public Sub InitDPAs()

        ' All outputs start at the unit-time begin date, so their hour indexes match dpaUnitTime.
        ' The numeric arrays get one rounding digit.
        dpaCO2MassRate = New DPANumeric(Of TermiteDecimal)("[BEM-0448]", dpaUnitTime.BeginDate, keyCO2MassRate)
        dpaCO2MassRate.RoundingDigits = 1

        dpaCO2MassRateUnadjForTTTT = New DPANumeric(Of TermiteDecimal)("[BEM-1151]", dpaUnitTime.BeginDate, keyCO2MassRateUnadjForTTTT)
        dpaCO2MassRateUnadjForTTTT.RoundingDigits = 1

        ' The formula-ID array holds strings, so no rounding digits are set on it.
        dpaFormulaID = New Common.General.DPA(Of String) _
                            ("[BEM-0449]", _
                              dpaUnitTime.BeginDate, _
                              keyFormulaID)

        dpaCO2Mass = New DPANumeric(Of TermiteDecimal)("[BEM-0450]", dpaUnitTime.BeginDate, keyCO2Mass)
        dpaCO2Mass.RoundingDigits = 1

      End Sub

      ''' <summary>
      ''' Call this only after InitDPAs and the rounding and mass passes, because it stores these
      ''' exact array objects in the dictionary.
      ''' </summary>
      Public Sub SaveNewReportDPAs()

        ' Stuff the DPAs in the reportHourlyData to save for later use.
        If dpaCO2MassRate IsNot Nothing Then
          mReportHourlyData.Add(dpaCO2MassRate.Key, dpaCO2MassRate)
        End If

        If dpaCO2Mass IsNot Nothing Then
          mReportHourlyData.Add(dpaCO2Mass.Key, dpaCO2Mass)
        End If

        If dpaFormulaID IsNot Nothing Then
          mReportHourlyData.Add(dpaFormulaID.Key, dpaFormulaID)
        End If

        If dpaCO2MassRateUnadjForTTTT IsNot Nothing Then
          mReportHourlyData.Add(dpaCO2MassRateUnadjForTTTT.Key, dpaCO2MassRateUnadjForTTTT)
        End If

      End Sub

      ''' <summary>
      ''' Default property: an hour counts as operating only when its unit time is above zero.
      ''' </summary>
      Default Public ReadOnly Property IsOpHour(ByVal index As Integer) As Boolean
        Get
          Return dpaUnitTime.GetValue_Decimal(index).Value > 0
        End Get
      End Property

    End Class
  End Class
End Namespace
