' Prepares hourly SO2 mass emission rate data for every unit, stack or pipe in a monitoring plan
' for one quarter, and adds the new hourly arrays to the reported hourly data dictionary.
' PrepareData walks the plan's locations and hands each one to PrepareData_OneUSP. That routine
' decides from the monitoring methods whether the F-1/F-2 formulas, F-23, or both apply. It builds
' a RawKeysAndDPAs and a ReportKeysAndDPAs helper, then computes each operating hour with one of
' the three per-hour formula routines. ReportKeysAndDPAs.Setup must run before InitSO2MassDPAs,
' and the hourly loop and rounding must finish before SaveNewReportDPAs adds the arrays. Failures
' are reported through MessageRaising and folded into a Boolean result rather than thrown.
Imports Lantarel.Common.General
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.DataImport

Namespace Lantarel.Breeze.EmissionsMain.DataPrep
    ''' <summary>
    ''' Every routine is Shared. The two nested helper classes carry the keys and arrays for one
    ''' location during one preparation pass.
    ''' </summary>
    Public Class SO2Mass
        Private Const cFormat_SO2MassRate As String = "0.0"
        Private Const cFormat_SO2Mass As String = "0.0"

#Region " Private constructor "
        Private Sub New()
            '
            '  Prevent accidental instantiation
            '
        End Sub
#End Region
#Region " Public interface "
        ''' <summary>
        ''' Entry point for one quarter, which firstDateInQuarter fixes. Returns True only when
        ''' every location succeeded. New arrays are added to reportHourlyData, while rawHourlyData
        ''' is only read.
        ''' </summary>
        Public Shared Function PrepareData( _
          ByVal mp As MonitoringPlan, _
          ByVal firstDateInQuarter As Date, _
          ByVal rawHourlyData As DPADictionary, _
          ByVal reportHourlyData As DPADictionary) As Boolean

            Dim success As Boolean = True

            ' Each location gets its own fresh helper objects, so no state carries over from one
            ' location to the next.
            For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_()
                ' And (not AndAlso) evaluates both sides, so a failed location doesn't stop later
                ' locations from being processed; success just stays False.
                success = success And PrepareData_OneUSP( _
                  mp, usp, firstDateInQuarter, rawHourlyData, reportHourlyData)
            Next usp

            Return success

        End Function
#End Region
#Region " Private subs "
#Region " Preparation sub-routines "

        ''' <summary>
        ''' Runs the whole SO2 mass preparation for one location: picks the formula families used in
        ''' the quarter, loads inputs, computes each operating hour, reports the F-23 hour count,
        ''' rounds the mass rate and saves the new arrays. Returns True without doing anything when
        ''' no SO2 formula method or no operating time exists.
        ''' </summary>
        Private Shared Function PrepareData_OneUSP( _
          ByVal mp As MonitoringPlan, _
          ByVal usp As IUnitStackPipe, _
          ByVal firstDateInQuarter As Date, _
          ByVal rawHourlyData As DPADictionary, _
          ByVal reportHourlyData As DPADictionary) As Boolean
            '
            ' ------------------------------------------------------------------------------------------
            '   Do-one-USP method to prepare complete SO2 mass emission data for one CEM system.
            '
            '   All *date-hour* items in report data (keyDate, keyHour, ...) and the two op-hrs keys
            '   are already in place.  All the arrays are in place, and filled with the usual basic
            '   dimension values (dates and hours, all hours of year through YTD, etc.) on
            '   relevant dates for the method's location(s)
            '
            ' ------------------------------------------------------------------------------------------
            '
            '   Declarations
            '
            Dim success As Boolean = True
            Dim quarterLastDate As Date

            '   Various test variables

            Dim isF1F2couple As Boolean
            ' SO2_EmissionsUsingF2andFlow is tested in both isF1F2couple and isF23 below. A
            ' location with that method therefore sets both flags, and each hour is then settled
            ' by the conflict check inside the loop.
            Dim isF23 As Boolean
            ' isHIRate only gates the per-hour heat input rate method check in the loop. Without
            ' such a method in the quarter, isF1 is False for every hour.
            Dim isHIRate As Boolean

            '
            '   Get the quarter last date.
            '
            quarterLastDate = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)
            '
            '   Is formula F-1 and F-2 used?
            '
            isF1F2couple = _
              (usp.IsMonMethodDefined_(MonMethodCategory.SO2_EmissionsUsingF1andFlow, firstDateInQuarter, quarterLastDate) OrElse _
                usp.IsMonMethodDefined_(MonMethodCategory.SO2_EmissionsUsingF2andFlow, firstDateInQuarter, quarterLastDate))
            '
            '   Is F-23 used?
            '
            isF23 = _
              (usp.IsMonMethodDefined_(MonMethodCategory.SO2_EmissionsUsingF2andFlow, firstDateInQuarter, quarterLastDate) OrElse _
                usp.IsMonMethodDefined_(MonMethodCategory.SO2_EmissionsUsingF23andFlow, firstDateInQuarter, quarterLastDate))
            '
            '   Is HI rate available?
            '
            isHIRate = usp.IsMonMethodDefined_(MonMethodCategory.HourlyHeatInputRate_HIT, firstDateInQuarter, quarterLastDate)

            ' With neither formula family in the quarter, the location is left untouched and
            ' counts as a success; no arrays are created or added.
            If Not isF1F2couple AndAlso Not isF23 Then
                '
                '  SO2 mass emissions not calculated at the CEM-orentation point
                '
                Return success
            End If

            ' ------------------------------------------------------------------------------------------

            Dim OutOfRangeCount As Integer = 0

            '
            '   Setup keys and DPAs for raw data and report data
            '
            Dim rawKD As New RawKeysAndDPAs
            ' Raw usage time is needed only to choose between F-23 and the CEM formulas per hour
            ' and to find which F-23 fuels burned. Without F-23, rawKD stays empty and is never
            ' read, because isF23formula is then always False.
            If isF23 Then
                success = success And rawKD.Setup( _
                  mp, usp, firstDateInQuarter, rawHourlyData)
            End If

            Dim reportKD As New ReportKeysAndDPAs
            ' Runs even if the raw setup failed, since And doesn't short-circuit, so missing
            ' report inputs are reported in the same pass. Step1_DataPrep makes Setup refuse when
            ' SO2 output arrays already exist.
            success = success And reportKD.Setup( _
              mp, usp, firstDateInQuarter, reportHourlyData, KDShortStep.Step1_DataPrep)

            ' On any setup failure the hourly loop is skipped and InitSO2MassDPAs is never called,
            ' so the rounding and SaveNewReportDPAs below find Nothing fields and add nothing. The
            ' return for a quarter with no operating hours also skips the F-23 message and the
            ' save.
            If success Then
                '
                '   Test if we have any operating hours.
                '
                If Not reportKD.dpaUnitTime.IsAnyValueNonZero Then
                    '   No opating hours for this quarter. Don't prepare any SO2 mass data.
                    Return success
                End If
                '
                ' Initialize SO2 mass DPAs.
                '
                reportKD.InitSO2MassDPAs(isF23)
                '
                '   Process report data hour by hour.
                '
                For hourIndex As Integer = 0 To reportKD.dpaUnitTime.Count - 1
                    ' Default property IsOpHour: only hours with positive unit operating time are
                    ' calculated, and other hours get no value written.
                    If reportKD(hourIndex) Then
                        '
                        '   Data of interest.
                        '
                        Dim date_hour As Date = _
                          reportKD.dpaUnitTime.TimestampForIndex(hourIndex)

                        ' Hours where the heat input rate method is defined for that exact hour
                        ' are marked isF1 and skipped by the If Not isF1 test below, so no mass
                        ' rate or formula ID is written for them here.
                        Dim isF1 As Boolean = _
                          isHIRate AndAlso usp.IsMonMethodDefined_(MonMethodCategory.HourlyHeatInputRate_HIT, date_hour)


                        ' Rechecks the quarter flags for this hour, since a method defined
                        ' somewhere in the quarter may not cover it.
                        Dim isNonF23formula As Boolean = isF1F2couple AndAlso _
                          (usp.IsMonMethodDefined_(MonMethodCategory.SO2_EmissionsUsingF1andFlow, date_hour) OrElse _
                            usp.IsMonMethodDefined_(MonMethodCategory.SO2_EmissionsUsingF2andFlow, date_hour))

                        Dim isF23formula As Boolean = isF23 AndAlso _
                          (usp.IsMonMethodDefined_(MonMethodCategory.SO2_EmissionsUsingF23andFlow, date_hour) OrElse _
                            usp.IsMonMethodDefined_(MonMethodCategory.SO2_EmissionsUsingF2andFlow, date_hour))


                        ' When both families apply in the same hour, raw usage time decides.
                        ' UseF23ForHour is True only if CEM usage time is zero or absent and some
                        ' F-23 fuel has nonzero usage. Example: CEM time 0 and fuel usage 0.5
                        ' select F-23; CEM time 0.25 selects the CEM formula.
                        If isNonF23formula AndAlso isF23formula Then
                            If rawKD(hourIndex) Then
                                isNonF23formula = False
                            Else
                                isF23formula = False
                            End If
                        End If

                        '   Calculate SO2 mass rate (adjusted) and total SO2 mass
                        '   for one hour.
                        '
                        If Not isF1 Then

                            ' F-1 is checked before F-2, so F-1 wins when both formulas are
                            ' defined for the hour.
                            If isNonF23formula Then
                                If usp.IsFormulaDefined_(EquationCodeType.F1, FormulaParameterCodeType.SO2, date_hour) Then
                                    success = success And PrepareSO2MassRateUsingF1_OneHour(usp, reportKD, hourIndex)
                                ElseIf usp.IsFormulaDefined_(EquationCodeType.F2, FormulaParameterCodeType.SO2, date_hour) Then
                                    success = success And PrepareSO2MassRateUsingF2_OneHour(usp, reportKD, hourIndex)
                                Else
                                    ' The method applies but no SO2 F-1 or F-2 formula covers this
                                    ' hour; the hour keeps no rate and the location fails.
                                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0807", _
                                      "Software doesn't know how to calculate SO2 mass emissions;  SO2 mass rate formulas is not defined in the monitoring plan.", _
                                      "Key=" & reportKD.keySO2Mass)
                                    success = False
                                End If

                            ElseIf isF23formula Then

                                ' The Boolean returned is the hour's success: True means the F-23
                                ' routine raised no error for this hour.
                                Dim outOfRange As Boolean = PrepareSO2MassRateUsingF23_OneHour( _
                                  usp, rawKD, reportKD, hourIndex)

                                If outOfRange Then
                                    ' Counts F-23 hours that finished without error; BEM-0890
                                    ' reports this number after the loop.
                                    OutOfRangeCount += 1
                                End If

                                success = success And outOfRange

                            Else
                                ' Reached when neither formula family is defined for this specific
                                ' hour, for example an operating hour outside the dates of both
                                ' methods.
                                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0889", _
                                  "Software can't determine how to calculate SO2 emissions.", _
                                  "Key=" & reportKD.keySO2Mass, _
                                  "TStamp=" & CStr(reportKD.dpaUnitTime.TimestampForIndex(hourIndex)))
                                success = False
                            End If

                        End If

                    End If

                Next hourIndex

            End If

            ' Raised whenever F-23 is possible in the quarter, even when no hour used it or setup
            ' failed; only the earlier returns skip it.
            If isF23 Then
                MessageRaising.RaiseMessage( _
                  SeverityLevel.Information, UserDisplayLevel.Administrator, "BEM-0890", _
                  String.Format("Calculated SO2 emissions using formula F-23 for {0} hours.", OutOfRangeCount))
            End If

            ' --------------------------------------------------------------------------------------
            '
            '   Round all DPAs
            '
            ' --------------------------------------------------------------------------------------
            '
            If reportKD.dpaSO2MassRateAdj IsNot Nothing Then
                ' Only the mass rate is rounded, using the RoundingDigits of 1 set in
                ' InitSO2MassDPAs; 14.94 becomes 14.9. The F-23 emission rate array keeps full
                ' precision.
                reportKD.dpaSO2MassRateAdj.RoundAllValues()
            End If

            ' Must come after the loop and rounding, because it publishes the arrays in the shared
            ' report dictionary under their keys.
            reportKD.SaveNewReportDPAs(isF23)

            ' --------------------------------------------------------------------------------------

            Return success

        End Function

        ' ------------------------------------------------------------------------------------------

        Private Shared Function PrepareSO2MassRateUsingF1_OneHour( _
          ByVal usp As IUnitStackPipe, _
          ByVal reportKD As ReportKeysAndDPAs, _
          ByVal hourIndex As Integer) As Boolean
            '
            ' ------------------------------------------------------------------------------------------
            '   The HI (rate and TotalHI) rows are already in place in the SO2 mass DPAs.
            '   So do it.
            ' ------------------------------------------------------------------------------------------
            '
            '   Declarations
            '
            Dim success As Boolean = True
            ' The timestamp is used only for the formula lookup and messages. The arrays are
            ' indexed by hourIndex, which they all share because each starts at the unit-time
            ' begin date.
            Dim date_hour As Date = reportKD.dpaUnitTime.TimestampForIndex(hourIndex)

            Dim ppm As TermiteDecimal

            Dim flow As TermiteDecimal
            Dim HIRate As TermiteDecimal

            ' Bias-adjusted SO2 concentration and flow for the hour, loaded by
            ' ReportKeysAndDPAs.Setup when a CEM formula applies in the quarter.
            ppm = reportKD.dpaSO2ppmValueAdj.GetValue_Decimal(hourIndex)
            flow = reportKD.dpaFlowValueAdj.GetValue_Decimal(hourIndex)

            '
            '   SO2 F-1 Emissions Rate
            '
            HIRate = New TermiteDecimal With {.Value = 0.000000166D * ppm.GetValueOrDefault() * flow.GetValueOrDefault()}
            ' Mass rate = 1.66e-7 × ppm × flow. Example: 100 ppm and flow 1,000,000 give
            ' 0.000000166 × 100 × 1,000,000 = 16.6. Missing inputs fall back to GetValueOrDefault,
            ' so a rate is written even when data is absent.
            reportKD.dpaSO2MassRateAdj.SetValue(hourIndex, HIRate)
            '
            '   SO2 F-1 Formula ID
            '
            Dim formula As MonitoringFormulaData = usp.FindFormula_(EquationCodeType.F1, FormulaParameterCodeType.SO2, date_hour)
            ' The rate is stored before the formula lookup, so an hour that fails here still keeps
            ' its rate.
            If formula IsNot Nothing Then
                reportKD.dpaSO2MassFormulaID.SetValue(hourIndex, formula.FormulaID)
            Else
                ' Without a formula the hour has a rate but no formula ID, and the location's
                ' result becomes False.
                MessageRaising.RaiseMessage(SeverityLevel.CanNotComplete, "BEM-0809", _
                  "Can't find formula F-1 for this hour.", "Key=" & reportKD.keySO2MassFormulaID, "TStamp=" & CStr(date_hour))
                success = False
            End If

            Return success

        End Function

        ' ------------------------------------------------------------------------------------------

        Private Shared Function PrepareSO2MassRateUsingF2_OneHour( _
          ByVal usp As IUnitStackPipe, _
          ByVal reportKD As ReportKeysAndDPAs, _
          ByVal hourIndex As Integer) As Boolean
            '
            ' ------------------------------------------------------------------------------------------
            '   The HI (rate and TotalHI) rows are already in place in the SO2 mass DPAs.
            '   So do it.
            ' ------------------------------------------------------------------------------------------
            '
            '   Declarations
            '
            Dim success As Boolean = True
            Dim date_hour As Date = reportKD.dpaUnitTime.TimestampForIndex(hourIndex)

            Dim ppm As TermiteDecimal
            Dim flow As TermiteDecimal
            Dim moisture As TermiteDecimal
            Dim HIRate As TermiteDecimal

            ' Same inputs as F-1; F-2 differs only by the moisture correction below.
            ppm = reportKD.dpaSO2ppmValueAdj.GetValue_Decimal(hourIndex)
            flow = reportKD.dpaFlowValueAdj.GetValue_Decimal(hourIndex)

            '
            '   Moisture value comes either from:
            '   1) moisture monitoring system
            '   2) fuel analysis
            '   3) default moisture data [BEM-0497]
            '
            If usp.IsMonMethodDefined_(MonMethodCategory.MoistureFromDefaults, date_hour) Then
                ' Uses the NFS entry that ReportKeysAndDPAs.Setup adds. The Dictionary indexer
                ' throws KeyNotFoundException if that entry is absent; when Setup can't add it,
                ' Setup reports BEM-0799 and fails, so the hourly loop is not reached.
                moisture = CType(reportKD.dicMoistureDefaultRates("NFS").GetValue(hourIndex).DefaultValue, TermiteDecimal)
            Else
                ' Otherwise uses measured or manual moisture from the report data, as a
                ' percentage.
                moisture = reportKD.dpaMoistureValue.GetValue_Decimal(hourIndex)
            End If
            '
            '   SO2 F-2 Emissions Rate
            '
            HIRate = New TermiteDecimal With {.Value = 0.000000166D * ppm.GetValueOrDefault() * flow.GetValueOrDefault() * (100D - moisture.GetValueOrDefault()) / 100D}
            ' Applies the wet-basis factor (100 − moisture)/100 to the F-1 product. Example: 100
            ' ppm, flow 1,000,000 and 10 % moisture give 16.6 × 0.90 = 14.94, later rounded to
            ' 14.9.
            reportKD.dpaSO2MassRateAdj.SetValue(hourIndex, HIRate)
            '
            '   SO2 F-2 Formula ID
            '
            Dim formula As MonitoringFormulaData = usp.FindFormula_(EquationCodeType.F2, FormulaParameterCodeType.SO2, date_hour)
            ' As in F-1, the rate is already stored, so a missing formula leaves the rate without
            ' a formula ID.
            If formula IsNot Nothing Then
                reportKD.dpaSO2MassFormulaID.SetValue(hourIndex, formula.FormulaID)
            Else
                MessageRaising.RaiseMessage(SeverityLevel.CanNotComplete, "BEM-0810", _
                  "Can't find formula F-2 for this hour.", "Key=" & reportKD.keySO2MassFormulaID, "TStamp=" & CStr(date_hour))
                success = False
            End If

            Return success

        End Function

        ' ------------------------------------------------------------------------------------------

        Private Shared Function PrepareSO2MassRateUsingF23_OneHour( _
          ByVal usp As IUnitStackPipe, _
          ByVal rawKD As RawKeysAndDPAs, _
          ByVal reportKD As ReportKeysAndDPAs, _
          ByVal hourIndex As Integer) As Boolean
            '
            ' ------------------------------------------------------------------------------------------
            '   The HI (rate and TotalHI) rows are already in place in the SO2 mass DPAs.
            '   So do it.
            ' ------------------------------------------------------------------------------------------
            '
            '   Declarations
            '
            Dim success As Boolean = True
            Dim date_hour As Date = reportKD.dpaUnitTime.TimestampForIndex(hourIndex)

            ' Counts fuels with nonzero usage this hour that also have a default rate; it only
            ' drives the multi-fuel information message.
            Dim fuelsUsed As Integer = 0

            ' --------------------------------------------------------------------------------------
            '
            '   Figure out SO2 emission rate 
            '
            '   Get the largest adjusted default SO2 emission rate for fuels most actually used.
            '   If only one fuel is used, of course, it is simply the largest default rate by 
            '   definition.
            '
            '   [  EPA didn't tell us what to do in case of multiple fuels are at and the same time. ]
            '   [  We decided to use the largest adjusted emission rate applicable to any of the   ]
            '   [  fuels used.  This is allowable under the regulation, though probably EPA allows ]
            '   [  prorating as well.                                                              ]
            '   
            Dim highestdefaultSO2EmissionRateLbPerMmbtu As Decimal = 0D

            ' Keeps the highest default rate among the F-23 fuels burned this hour. Example: fuel
            ' A used at 0.5 lb/mmbtu and fuel B used at 1.2 give 1.2, with fuelsUsed = 2.
            For Each fuelCode As String In rawKD.dpasSO2RateF23Time.Keys
                Dim dpaSO2RateF23Time As IDPANumeric = Nothing
                rawKD.dpasSO2RateF23Time.TryGetValue(fuelCode, dpaSO2RateF23Time)

                '
                '   Test if the cem system is used to this fuel for this hour.
                '
                If dpaSO2RateF23Time Is Nothing Then
                    ' A Nothing entry means this fuel's raw usage-time array was missing, which
                    ' RawKeysAndDPAs.Setup also reports as BEM-0887.
                    MessageRaising.RaiseMessage( _
                      SeverityLevel.Error, "BEM-0892", _
                      "Can't find usage time for F-23 fuel. Can't determine SO2 emissions.", _
                      "TStamp=" & CStr(date_hour), "Fuel=" & fuelCode)
                    success = False
                ElseIf (dpaSO2RateF23Time.GetValue_Decimal(hourIndex).ValueOrZero) <> 0D Then
                    ' Only fuels with nonzero usage this hour need a default rate. The rates come
                    ' from the HIF/F23 default arrays loaded by ReportKeysAndDPAs.Setup.
                    Dim dpaSO2Rate As DPA(Of MonitoringDefaultData) = Nothing
                    reportKD.dpasSO2DefaultRatesForF23.TryGetValue(fuelCode, dpaSO2Rate)
                    ' A fuel that has raw usage time but no default array for the quarter ends up
                    ' here.
                    If dpaSO2Rate Is Nothing Then
                        MessageRaising.RaiseMessage( _
                          SeverityLevel.Error, "BEM-0893", _
                          "Can't find SO2 default emission rate in monitor plan for use with formula F-23. Can't determine SO2 emissions.", _
                          "TStamp=" & CStr(date_hour), "Fuel=" & fuelCode)
                        success = False
                    Else
                        Dim defaultSO2EmissionRateLbPerMmbtu As Decimal = dpaSO2Rate.GetValue(hourIndex).DefaultValue

                        fuelsUsed += 1
                        ' The maximum starts at 0 and is replaced only by a strictly larger rate,
                        ' so zero or negative default rates are never chosen.
                        If defaultSO2EmissionRateLbPerMmbtu > highestdefaultSO2EmissionRateLbPerMmbtu Then
                            highestdefaultSO2EmissionRateLbPerMmbtu = defaultSO2EmissionRateLbPerMmbtu
                        End If
                    End If
                End If
            Next

            ' Information only: several fuels in one hour are not prorated, and the highest rate
            ' is applied to the whole hour's heat input.
            If fuelsUsed > 1 Then
                MessageRaising.RaiseMessage( _
                  SeverityLevel.Information, "BEM-0894", _
                  String.Format("{0} F-23 fuels were used this hour. " & _
                    "Software will use the highest SO2 default emission rate defined " & _
                    "for these fuels ({1:0.0000} lb/mmbtu). " & _
                    "SOFTWARE WILL NOT PRORATE THE SO2 EMISSION RATES, " & _
                    "although EPA may allow that.", _
                    fuelsUsed, highestdefaultSO2EmissionRateLbPerMmbtu), _
                  "TStamp=" & CStr(date_hour))
            End If

            ' Still 0 when no fuel burned this hour, no default was found, or every default was 0.
            ' The hour is flagged as an error, but the steps below still write a zero rate and the
            ' F-23 markers.
            If highestdefaultSO2EmissionRateLbPerMmbtu = 0D Then
                MessageRaising.RaiseMessage( _
                  SeverityLevel.Error, "BEM-0895", _
                  "Can't find SO2 default emission rate in monitor plan for use with formula F-23. Can't determine SO2 emissions.", _
                  "TStamp=" & CStr(date_hour))
                success = False
            End If
            '
            '   SO2 F-23 Emissions Rate
            '
            Dim HIRate As TermiteDecimal = reportKD.dpaUnitHIRate.GetValue_Decimal(hourIndex)

            ' Mass rate = default rate × unit heat input rate. Example: 1.2 × 250 = 300. A missing
            ' heat input rate falls back to GetValueOrDefault.
            Dim SO2EmissionsRate As TermiteDecimal = _
              CType(highestdefaultSO2EmissionRateLbPerMmbtu * HIRate.GetValueOrDefault(), TermiteDecimal)
            reportKD.dpaSO2MassRateAdj.SetValue(hourIndex, SO2EmissionsRate)
            '
            '   SO2 F-23 Formula ID
            '
            Dim formula As MonitoringFormulaData = usp.FindFormula_(EquationCodeType.F23, date_hour)
            ' F-23 is looked up by equation code alone, without the SO2 parameter code used for
            ' F-1 and F-2.
            If formula IsNot Nothing Then
                reportKD.dpaSO2MassFormulaID.SetValue(hourIndex, formula.FormulaID)
            Else
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0844", _
                  "Can't find F-23 formula ID for this hour.", "Key=" & reportKD.keySO2MassFormulaID, "TStamp=" & CStr(date_hour))
                success = False
            End If
            '
            '   SO2 mass was prepared using F-23. Save that fact.
            '
            reportKD.dpaSO2F23Used.SetValue(hourIndex, CType(1D, TermiteDecimal))
            ' Records that F-23 was used this hour and which default rate applied. These arrays
            ' exist whenever this routine runs, because isF23formula requires isF23, and isF23 is
            ' what InitSO2MassDPAs receives.
            reportKD.dpaSO2F23EmissionRate.SetValue(hourIndex, CType(highestdefaultSO2EmissionRateLbPerMmbtu, TermiteDecimal))
            ' The MODC is set when more than one F-23 fuel is configured for the quarter, not by
            ' how many fuels burned this hour. With a single configured fuel, the MODC array gets
            ' no value for the hour.
            If rawKD.dpasSO2RateF23Time.Count > 1 Then
                reportKD.dpaSO2F23EmissionRateMODC.SetValue(hourIndex, CType(Breeze.General.MODCFunctions.MODCEnum.FuelSpecificOrProratedDefaultValue40, TermiteDecimal))
            End If

            ' True when no error was raised; the caller counts True results as F-23 hours.
            Return success
        End Function

#End Region
#End Region
#Region " Private classes "
        ''' <summary>
        ''' Raw-data side of one location's preparation. It holds per-fuel F-23 usage-time arrays
        ''' and the CEM usage-time array. The default property uses them to pick a formula per hour,
        ''' and the F-23 routine uses them to find burned fuels.
        ''' </summary>
        Private Class RawKeysAndDPAs

            ''' <summary>
            ''' Fuel code → raw item name of that fuel's F-23 usage time.
            ''' </summary>
            Public keysSO2RateF23Time As New Dictionary(Of String, String)
            Public keySO2RateCEMTime As String
            ''' <summary>
            ''' Fuel code → usage-time array. An entry may be Nothing when the raw item is missing,
            ''' which Setup reports.
            ''' </summary>
            Public dpasSO2RateF23Time As New Dictionary(Of String, IDPANumeric)
            ''' <summary>
            ''' Usage time for fuels monitored by the CEM formulas. UseF23ForHour treats Nothing as
            ''' no CEM usage.
            ''' </summary>
            Public dpaSO2RateCEMTime As IDPANumeric

            ''' <summary>
            ''' Must run before the default property is read. It is called only from
            ''' PrepareData_OneUSP when F-23 is possible, which means keySO2RateCEMTime is always
            ''' assigned before it is used as a lookup key.
            ''' </summary>
            Public Function Setup( _
                 ByVal mp As MonitoringPlan, _
                 ByVal usp As IUnitStackPipe, _
                 ByVal firstDateInQuarter As Date, _
                 ByVal rawHourlyData As DPADictionary) As Boolean
                '
                ' If F-23, sets up keys and DPAs for short-term fuel-specific usage time as orientated to
                ' the CEM system.
                '
                ' Additionally, if the CEM system is used to monitor SO2 with the non-F23 method, obtains the
                ' key and DPA for short-term usage time (we need this to figure out if quarter-long usage times are
                ' 100%)
                '
                '   Declarations
                '
                Dim success As Boolean = True
                Dim quarterLastDate As Date

                '   Various test variables

                Dim isF23SO2 As Boolean
                Dim isSO2CEM As Boolean

                '
                '   Get the quarter last date.
                '
                quarterLastDate = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)
                '
                '   Does the source use the non-F-23 method?
                '
                isSO2CEM = _
                  (usp.IsMonMethodDefined_(MonMethodCategory.SO2_EmissionsUsingF1andFlow, firstDateInQuarter, quarterLastDate) OrElse _
                    usp.IsMonMethodDefined_(MonMethodCategory.SO2_EmissionsUsingF2andFlow, firstDateInQuarter, quarterLastDate))
                '
                ' Does the source use F-23?
                '
                isF23SO2 = _
                  (usp.IsMonMethodDefined_(MonMethodCategory.SO2_EmissionsUsingF2andFlow, firstDateInQuarter, quarterLastDate) OrElse _
                    usp.IsMonMethodDefined_(MonMethodCategory.SO2_EmissionsUsingF23andFlow, firstDateInQuarter, quarterLastDate))

                ' Same method tests as the caller's isF23, so the F2-and-flow category again
                ' counts for both families.
                If isF23SO2 Then
                    '
                    '   Figure out keys for the CEM unit usage time by fuel for the F-23 monitoring system.
                    '
                    For Each defaultData As MonitoringDefaultData In usp.MonitoringDefaultData
                        ' Only HIF defaults with the F23 purpose whose date range overlaps the
                        ' quarter define F-23 fuels. A record ending before the quarter's first
                        ' date is ignored.
                        If defaultData.ParameterCode = DefaultParameterCodeType.HIF AndAlso _
                          defaultData.DefaultPurposeCode = DefaultPurposeCodeType.F23 AndAlso _
                          defaultData.EndDateHour_ >= firstDateInQuarter AndAlso _
                          defaultData.BeginDateHour_ <= quarterLastDate Then
                            ' Item name combines the ORIS code, location ID, the SO2RateF23_Time
                            ' parameter and the fuel code.
                            Dim key_SO2RateF23 As String = HourlyParameterFunctions.AssembleItemName( _
                              mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.SO2RateF23_Time, (defaultData.FuelCode.ToString))
                            ' Dictionary.Add throws ArgumentException on a duplicate key, so only
                            ' the first HIF/F23 default record per fuel code adds a key.
                            If Not keysSO2RateF23Time.ContainsKey(defaultData.FuelCode.ToString) Then
                                keysSO2RateF23Time.Add(defaultData.FuelCode.ToString, key_SO2RateF23)
                            End If
                        End If
                    Next defaultData
                    '
                    ' Figure out key for the CEM unit usage time for the non-F23 monitoring system.
                    ' 
                    keySO2RateCEMTime = _
                      HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.SO2RateCEM_Time, Nothing)
                End If
                '
                '   Get all the usage DPAs for fuels.
                '
                For Each fuelCode As String In keysSO2RateF23Time.Keys
                    Dim key_SO2RateF23 As String = keysSO2RateF23Time(fuelCode)
                    Dim dpaSO2RateF23 As IDPANumeric = DirectCast(rawHourlyData.ItemOrNothing(key_SO2RateF23), IDPANumeric)
                    ' Added even when ItemOrNothing returns Nothing, so the check below can name
                    ' each fuel whose usage time is missing.
                    dpasSO2RateF23Time.Add(fuelCode, dpaSO2RateF23)
                Next fuelCode
                '
                '   Get the non-F23 DPA if there is one.
                '
                dpaSO2RateCEMTime = _
                    DirectCast(rawHourlyData.ItemOrNothing(keySO2RateCEMTime), IDPANumeric)
                '
                '   If one's missing one of the usage times, we have trouble.  But if both are missing,
                '   it could not be SO2 prepare.
                '
                If isF23SO2 Then
                    ' Reports every missing fuel usage array rather than stopping at the first
                    ' one.
                    For Each fuelCode As String In dpasSO2RateF23Time.Keys
                        If dpasSO2RateF23Time(fuelCode) Is Nothing Then
                            MessageRaising.RaiseMessage( _
                              SeverityLevel.Error, "BEM-0887", _
                              String.Format("Fuel usage time does not exist for fuel '{0}' (F-23 is used to determine SO2 emissions from this fuel). Can't prepare SO2 mass emission data.", fuelCode), _
                              "Key=" & keysSO2RateF23Time(fuelCode))
                            success = False
                        End If
                    Next fuelCode
                    ' CEM usage time is required only when the CEM formulas also apply in the
                    ' quarter, because each hour must then be split between the two methods.
                    If isSO2CEM AndAlso dpaSO2RateCEMTime Is Nothing Then
                        MessageRaising.RaiseMessage( _
                          SeverityLevel.Error, "BEM-0888", _
                          "F-23 is used to determine SO2 emissions for some fuels, and SO2 CEM is used for other fuels. " & _
                            "Usage time is missing for non-F-23 fuels. Can't prepare SO2 mass emission data.", _
                          "Key=" & keySO2RateCEMTime)
                        success = False
                    End If

                End If

                ' False means some usage time is missing; the caller then skips the hourly loop.
                Return success

            End Function

            ''' <summary>
            ''' CEM usage wins: any nonzero CEM usage returns False. Otherwise the first F-23 fuel
            ''' with nonzero usage returns True. No usage at all, or no F-23 fuels, returns False.
            ''' </summary>
            Default Public ReadOnly Property UseF23ForHour( _
              ByVal index As Integer) As Boolean
                '
                ' True if F-23 used to calculate this hour's SO2 mass emissions.
                '
                Get
                    If dpasSO2RateF23Time IsNot Nothing AndAlso dpasSO2RateF23Time.Count > 0 Then
                        ' It's possible that both type sof usage times are missing.
                        ' In that case, we didn't use F-23.

                        Dim hourlySO2RateCEM As TermiteDecimal
                        If dpaSO2RateCEMTime IsNot Nothing Then
                            hourlySO2RateCEM = dpaSO2RateCEMTime.GetValue_Decimal(index)
                            ' ValueOrZero treats a missing hour as zero usage.
                            If hourlySO2RateCEM.ValueOrZero <> 0D Then
                                Return False
                            End If
                        End If

                        Dim hourlySO2RateF23 As TermiteDecimal
                        ' The order of fuels doesn't matter; one nonzero usage is enough.
                        For Each dpaSO2RateF23 As IDPANumeric In dpasSO2RateF23Time.Values
                            hourlySO2RateF23 = dpaSO2RateF23.GetValue_Decimal(index)
                            If hourlySO2RateF23.ValueOrZero <> 0D Then
                                Return True
                            End If
                        Next
                    End If
                    Return False
                End Get
            End Property
        End Class

        '================================================================================================

        Friend Class ReportKeysAndDPAs
            '
            ' Keys for DPAs needed to do the complete SO2 mass data preparation
            ' ------------------------------------------------------------------------------------------
            '                   Reported Hourly Data Tuple Parameters
            '                   -------------------------------------
            '   Get these before the rest of quarterly data arrays are built.  (We need unit & OpTime
            '     to know how long is the time period that the quarterly arrays must cover.)
            '
            Public keyUnitTime, keyUnitHIRate, keySO2ppmValueAdj, keySO2ppmMODC As String
            Public keyFlowValueAdj, keyMoistureValue, keySO2MassRateAdj, keySO2MassFormulaID As String
            Public keySO2Mass As String
            Public keySO2F23Used, keySO2F23EmissionRate, keySO2F23EmissionRateMODC As String

            '
            '   DPAs to use for data prep of the SO2 mass stuff
            '
            Public dpaUnitTime, dpaSO2ppmValueAdj, dpaSO2ppmMODC, dpaFlowValueAdj, _
              dpaMoistureValue, dpaUnitHIRate, dpaSO2MassRateAdj As IDPANumeric

            ''' <summary>
            ''' Untyped IDPA because formula IDs are strings, created as DPA(Of String).
            ''' </summary>
            Public dpaSO2MassFormulaID As IDPA

            Public dpaSO2Mass, dpaSO2F23Used, _
              dpaSO2F23EmissionRate, dpaSO2F23EmissionRateMODC As IDPANumeric

            ''' <summary>
            ''' Moisture default arrays keyed by fuel code. Only the NFS entry is ever added, and
            ''' only when default moisture and the F-2 formula apply in the quarter.
            ''' </summary>
            Public dicMoistureDefaultRates As Dictionary(Of String, DPA(Of MonitoringDefaultData))

            ''' <summary>
            ''' Fuel code → quarter array of HIF/F23 default SO2 rates, filled only during
            ''' Step1_DataPrep.
            ''' </summary>
            Public dpasSO2DefaultRatesForF23 As New Dictionary(Of String, DPA(Of MonitoringDefaultData))
            ''' <summary>
            ''' Report dictionary kept from Setup. InitSO2MassDPAs reads it and SaveNewReportDPAs
            ''' writes to it.
            ''' </summary>
            Private mReportHourlyData As DPADictionary
            Private mStepNumber As KDShortStep

            ''' <summary>
            ''' Default property: an hour is an operating hour when its unit operating time is
            ''' greater than zero.
            ''' </summary>
            Default Public ReadOnly Property IsOpHour( _
              ByVal index As Integer) As Boolean
                Get
                    Return dpaUnitTime.GetValue_Decimal(index).Value > 0
                End Get
            End Property

            ''' <summary>
            ''' Nothing until Setup has run.
            ''' </summary>
            Public ReadOnly Property ReportHourlyData() As DPADictionary
                Get
                    Return mReportHourlyData
                End Get
            End Property

            ''' <summary>
            ''' Works in two modes. Step1_DataPrep builds keys, checks inputs and refuses when
            ''' output arrays already exist. Any other step instead loads the already-computed mass
            ''' rate and formula ID arrays. Errors accumulate, so all missing inputs are reported in
            ''' one call.
            ''' </summary>
            Public Function Setup( _
                  ByVal mp As MonitoringPlan, _
                  ByVal usp As IUnitStackPipe, _
                  ByVal firstDateInQuarter As Date, _
                  ByVal reportHourlyData As DPADictionary, _
                  ByVal stepNumber As KDShortStep) As Boolean
                '   If DataPrep: sets up keys for report hourly data DPAs that we will need to do the
                '     SO2 mass data preparation;
                '   if PostPrep: gets key and DPA for this quarter's new report hourly data DPAs
                '
                '   Declarations
                '
                Dim success As Boolean = True
                Dim quarterLastDate As Date

                '
                '   Get quarter last date.
                '
                quarterLastDate = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

                ' Stored before any early return, so InitSO2MassDPAs and SaveNewReportDPAs always
                ' have the dictionary once Setup has been called.
                mReportHourlyData = reportHourlyData
                mStepNumber = stepNumber

                '   Various test variables

                Dim isF23 As Boolean = _
                  usp.IsMonMethodDefined_(MonMethodCategory.SO2_EmissionsUsingF2andFlow, firstDateInQuarter, quarterLastDate)
                ' These flags differ from the caller's. Here isF23 means only the F2-and-flow
                ' method, which then counts as both CEM and F-23.
                Dim isSO2CEM As Boolean = isF23 OrElse _
                  usp.IsMonMethodDefined_(MonMethodCategory.SO2_EmissionsUsingF1andFlow, firstDateInQuarter, quarterLastDate)
                Dim isF23SO2 As Boolean = isF23 OrElse _
                  usp.IsMonMethodDefined_(MonMethodCategory.SO2_EmissionsUsingF23andFlow, firstDateInQuarter, quarterLastDate)
                ' Moisture matters only when formula F-2 is defined in the quarter, since only F-2
                ' uses moisture.
                Dim isSO2CEM_HI As Boolean = _
                  usp.IsFormulaDefined_(EquationCodeType.F2, FormulaParameterCodeType.SO2, firstDateInQuarter, quarterLastDate)
                Dim isMoistureDefault As Boolean = _
                  usp.IsMonMethodDefined_(MonMethodCategory.MoistureFromDefaults, firstDateInQuarter, quarterLastDate)
                Dim isMoistureCEM As Boolean = _
                  usp.IsMonMethodDefined_(MonMethodCategory.Moisture_Measured, firstDateInQuarter, quarterLastDate) OrElse _
                  usp.IsMonMethodDefined_(MonMethodCategory.Moisture_Manual, firstDateInQuarter, quarterLastDate)
                '
                '  Keys of interest
                '
                keyUnitTime = _
                  ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_Time, Nothing)
                ' Every key combines the ORIS code and location ID with a parameter. Output keys
                ' are built before their arrays exist, so the duplicate checks and InitSO2MassDPAs
                ' can use them.
                keyUnitHIRate = _
                  ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_HIRate, Nothing)
                keySO2ppmValueAdj = _
                  ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.SO2ppm_ValueAdj, Nothing)
                keySO2ppmMODC = _
                  ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.SO2ppm_MODC, Nothing)
                keyFlowValueAdj = _
                  ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Flow_ValueAdj, Nothing)
                keyMoistureValue = _
                  ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Moisture_Value, Nothing)
                keySO2MassRateAdj = _
                  ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.SO2Mass_MassRateAdj, Nothing)
                keySO2MassFormulaID = _
                  ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.SO2Mass_FormulaID, Nothing)
                keySO2Mass = _
                  ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.SO2Mass_MassTotal, Nothing)
                keySO2F23Used = _
                  ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.SO2Mass_F23Used, Nothing)
                keySO2F23EmissionRate = _
                  ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.SO2Mass_F23EmissionRate, Nothing)
                keySO2F23EmissionRateMODC = _
                  ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.SO2Mass_F23EmissionRateMODC, Nothing)
                '
                '   Lots of testing.
                '
                '
                '  Get the data and test if all needed raw data is present
                '

                dpaUnitTime = TryCast(reportHourlyData.ItemOrNothing(keyUnitTime), IDPANumeric)

                ' Missing unit time is recorded, but Setup carries on so other missing inputs are
                ' reported too. When every value is null or zero, Setup returns True at once,
                ' without loading the other arrays or running the duplicate checks; the caller's
                ' IsAnyValueNonZero test then ends the location before those arrays are used.
                If dpaUnitTime Is Nothing Then
                    MessageRaising.RaiseMessage( _
                      SeverityLevel.CanNotComplete, "BEM-0793", _
                      "Unit/stack op time data is missing. Can't prepare SO2 mass emissions data.", _
                      "Key=" & keyUnitTime)
                    success = False
                ElseIf dpaUnitTime.AreAllValuesNullOrZero Then
                    '   No op time for this quarter, no SO2 mass data to prepare.
                    Return success
                End If
                '
                '   Is F-23 used?  It needs the unit/stack HI rate.
                '
                If isF23SO2 Then
                    ' F-23 multiplies the default rate by this heat input rate.
                    dpaUnitHIRate = TryCast(reportHourlyData.ItemOrNothing(keyUnitHIRate), IDPANumeric)
                    If dpaUnitHIRate Is Nothing Then
                        MessageRaising.RaiseMessage( _
                          SeverityLevel.CanNotComplete, "BEM-0794", _
                          "Unit/stack heat input rate data is missing. Can't prepare SO2 mass emissions data.", _
                          "Key=" & keyUnitHIRate)
                        success = False
                    End If
                End If
                '
                '   Is any SO2 monitoring CEM system used?
                '
                If isSO2CEM Then
                    ' Loaded whenever any CEM formula applies. Moisture is loaded too, but it is
                    ' only checked for F-2 below.
                    dpaSO2ppmValueAdj = TryCast(reportHourlyData.ItemOrNothing(keySO2ppmValueAdj), IDPANumeric)
                    dpaSO2ppmMODC = TryCast(reportHourlyData.ItemOrNothing(keySO2ppmMODC), IDPANumeric)
                    dpaFlowValueAdj = TryCast(reportHourlyData.ItemOrNothing(keyFlowValueAdj), IDPANumeric)
                    dpaMoistureValue = TryCast(reportHourlyData.ItemOrNothing(keyMoistureValue), IDPANumeric)

                    If dpaSO2ppmValueAdj Is Nothing Then
                        MessageRaising.RaiseMessage( _
                          SeverityLevel.CanNotComplete, "BEM-0795", _
                          "SO2 ppm bias-adjusted data is missing. Can't prepare SO2 mass emissions data.", _
                          "Key=" & keySO2ppmValueAdj)
                        success = False
                    End If
                    If dpaSO2ppmMODC Is Nothing Then
                        MessageRaising.RaiseMessage( _
                          SeverityLevel.CanNotComplete, "BEM-0796", _
                          "SO2 ppm MODC data is missing. Can't prepare SO2 mass emissions data.", _
                          "Key=" & keySO2ppmMODC)
                        success = False
                    End If
                    If dpaFlowValueAdj Is Nothing Then
                        MessageRaising.RaiseMessage( _
                          SeverityLevel.CanNotComplete, "BEM-0797", _
                          "Stack flow bias-adjusted data is missing. Can't prepare SO2 mass emissions data.", _
                          "Key=" & keyFlowValueAdj)
                        success = False
                    End If
                    If isSO2CEM_HI Then
                        ' Missing measured moisture is an error only when a measured or manual
                        ' moisture method exists in the quarter.
                        If isMoistureCEM AndAlso dpaMoistureValue Is Nothing Then
                            MessageRaising.RaiseMessage( _
                              SeverityLevel.CanNotComplete, "BEM-0798", _
                              "Moisture data is missing. Can't prepare SO2 mass emissions data.", _
                              "Key=" & keyMoistureValue)
                            success = False
                        End If
                        '
                        ' Is default moisture used?
                        '
                        If isMoistureDefault Then
                            '
                            '   Get the default moisture value.
                            '
                            dicMoistureDefaultRates = New Dictionary(Of String, DPA(Of MonitoringDefaultData))
                            ' Only the NFS moisture default with the MATSTACK purpose is looked
                            ' up.
                            If usp.IsMonitoringDefaultDefined_( _
                              DefaultParameterCodeType.MOISTDEFAULT, "NFS", DefaultPurposeCodeType.MATSTACK, Nothing, firstDateInQuarter, quarterLastDate) Then
                                dicMoistureDefaultRates.Add( _
                                  "NFS", usp.GetMonitoringDefaultDPAForQuarter_( _
                                      firstDateInQuarter, DefaultParameterCodeType.MOISTDEFAULT, "NFS", DefaultPurposeCodeType.MATSTACK, Nothing))
                            End If

                            '
                            '  No moisture fuel-specific defaults
                            '
                            If dicMoistureDefaultRates.Count = 0 Then
                                ' An empty dictionary means no NFS default covers the quarter.
                                ' Failing here keeps the F-2 routine from looking up an NFS entry
                                ' that doesn't exist.
                                MessageRaising.RaiseMessage( _
                                  SeverityLevel.Error, "BEM-0799", _
                                  "Software is not prepared to handle fuel specific default moistures.")
                                success = False
                            End If
                        End If
                    End If
                End If

                ' These checks guard SaveNewReportDPAs, whose Add calls would otherwise meet keys
                ' already present. The F-23 used flag is not checked, because InitSO2MassDPAs
                ' reuses an existing array.
                If stepNumber = KDShortStep.Step1_DataPrep Then
                    '
                    ' Is some SO2 data already prepared???
                    ' [Sanity test to prevent running data prep twice.]
                    '
                    If reportHourlyData.ItemOrNothing(keySO2MassRateAdj) IsNot Nothing Then
                        MessageRaising.RaiseMessage( _
                            SeverityLevel.CanNotComplete, "BEM-0800", _
                            "SO2 bias-adjusted mass emission rate data has already been prepared.", _
                            "Key=" & keySO2MassRateAdj)
                        success = False
                    End If

                    If reportHourlyData.ItemOrNothing(keySO2MassFormulaID) IsNot Nothing Then
                        MessageRaising.RaiseMessage( _
                            SeverityLevel.CanNotComplete, "BEM-0801", _
                            "SO2 mass emission formula ID data has already been prepared.", _
                            "Key=" & keySO2MassFormulaID)
                        success = False
                    End If

                    If reportHourlyData.ItemOrNothing(keySO2Mass) IsNot Nothing Then
                        MessageRaising.RaiseMessage( _
                          SeverityLevel.CanNotComplete, "BEM-0802", _
                          "SO2 mass emission data has already been prepared.", _
                          "Key=" & keySO2Mass)
                        success = False
                    End If

                    If reportHourlyData.ItemOrNothing(keySO2F23EmissionRate) IsNot Nothing Then
                        MessageRaising.RaiseMessage( _
                          SeverityLevel.CanNotComplete, "BEM-0899", _
                          "SO2 F-23 emission rate data has already been prepared.", _
                          "Key=" & keySO2F23EmissionRate)
                        success = False
                    End If
                    If reportHourlyData.ItemOrNothing(keySO2F23EmissionRateMODC) IsNot Nothing Then
                        MessageRaising.RaiseMessage( _
                          SeverityLevel.CanNotComplete, "BEM-0900", _
                          "SO2 F-23 emission rate MODC data has already been prepared.", _
                          "Key=" & keySO2F23EmissionRateMODC)
                        success = False
                    End If

                Else
                    '
                    '   Preparing to do post-prep validations or run EDR 2.1 data file.
                    '   Get the data and test if all needed computed data is present
                    '
                    dpaSO2MassRateAdj = TryCast(reportHourlyData.ItemOrNothing(keySO2MassRateAdj), IDPANumeric)
                    ' Formula IDs are stored untyped, so no TryCast is applied.
                    dpaSO2MassFormulaID = reportHourlyData.ItemOrNothing(keySO2MassFormulaID)

                    If dpaSO2MassRateAdj Is Nothing Then
                        MessageRaising.RaiseMessage( _
                          SeverityLevel.CanNotComplete, "BEM-0852", _
                          "SO2 mass rate data is missing.  Can't prepare SO2 mass emissions data.", _
                          "Key=" & keySO2MassRateAdj)
                        success = False
                    End If
                    If dpaSO2MassFormulaID Is Nothing Then
                        MessageRaising.RaiseMessage( _
                          SeverityLevel.CanNotComplete, "BEM-0853", _
                          "SO2 mass formula data is missing.  Can't prepare SO2 mass emissions data.", _
                          "Key=" & keySO2MassFormulaID)
                        success = False
                    End If

                End If

                ' F-23 default rates are needed only while computing, not in later steps.
                If isF23SO2 AndAlso stepNumber = KDShortStep.Step1_DataPrep Then
                    '
                    '   Figure out if any F-23.  If so:
                    ' -     Find all fuels and the associated default SO2 emission rates.
                    '
                    ' Use programmer-friendly keys in these dictionaries
                    '
                    dpasSO2DefaultRatesForF23 = New Dictionary(Of String, DPA(Of MonitoringDefaultData))
                    For Each defaultData As MonitoringDefaultData In usp.MonitoringDefaultData
                        ' Same HIF/F23 overlap test as RawKeysAndDPAs.Setup, so both helpers see
                        ' the same fuel set. The first matching record per fuel loads the whole
                        ' quarter's array for that fuel.
                        If defaultData.ParameterCode = DefaultParameterCodeType.HIF AndAlso _
                          defaultData.DefaultPurposeCode = DefaultPurposeCodeType.F23 AndAlso _
                          defaultData.BeginDateHour_ <= quarterLastDate AndAlso defaultData.EndDateHour_ >= firstDateInQuarter Then
                            '
                            ' Is any F-23 fuel new?
                            '
                            If Not dpasSO2DefaultRatesForF23.ContainsKey(defaultData.FuelCode.ToString) Then
                                '
                                '   Yes. Preparing to get the data for both of these fuels from the monitor plan, since
                                ' each of them can be used for F-23 at this source.
                                '
                                dpasSO2DefaultRatesForF23.Add( _
                                  defaultData.FuelCode.ToString, _
                                  usp.GetMonitoringDefaultDPAForQuarter_( _
                                      firstDateInQuarter, DefaultParameterCodeType.HIF, defaultData.FuelCode.ToString, DefaultPurposeCodeType.F23, Nothing))
                            End If
                        End If
                    Next defaultData
                    '
                    '   For now, the list of fuels to be used with formula F-23 seems to be empty.
                    '   Is it true?
                    '
                    If dpasSO2DefaultRatesForF23 Is Nothing OrElse dpasSO2DefaultRatesForF23.Count = 0 Then
                        ' Count = 0 means no HIF/F23 default overlaps the quarter.
                        MessageRaising.RaiseMessage( _
                          SeverityLevel.Error, "BEM-0842", _
                          "Can't find default SO2 emission rate data in monitor plan.")
                        success = False
                    End If
                End If

                Return success
            End Function

            ''' <summary>
            ''' Creates empty output arrays starting at the unit time's begin date, so hour index i
            ''' in them matches index i in dpaUnitTime. It runs only after Setup succeeded and
            ''' operating hours exist.
            ''' </summary>
            Public Sub InitSO2MassDPAs( _
                 ByVal canUseF23 As Boolean)
                '
                ' Create DPAs if needed.
                '
                dpaSO2MassRateAdj = _
                  New DPANumeric(Of TermiteDecimal)( _
                    "BEM-0804", dpaUnitTime.BeginDate, keySO2MassRateAdj)
                ' The mass rate is rounded to one decimal place when RoundAllValues runs after the
                ' hourly loop.
                dpaSO2MassRateAdj.RoundingDigits = 1
                dpaSO2MassFormulaID = _
                  New DPA(Of String)( _
                    "BEM-0805", dpaUnitTime.BeginDate, keySO2MassFormulaID)
                dpaSO2Mass = _
                  New DPANumeric(Of TermiteDecimal)( _
                    "BEM-0806", dpaUnitTime.BeginDate, keySO2Mass)
                If canUseF23 Then
                    ' An F-23 used array already in the report data is reused and written into,
                    ' not replaced.
                    If mReportHourlyData.ContainsKey(keySO2F23Used) Then
                        dpaSO2F23Used = TryCast(mReportHourlyData(keySO2F23Used), IDPANumeric)
                    Else
                        dpaSO2F23Used = _
                          New DPANumeric(Of TermiteDecimal)( _
                            "BEM-0854", dpaUnitTime.BeginDate, keySO2F23Used)
                    End If

                    ' Unlike the used flag, these two are always created new; Setup's duplicate
                    ' checks fail the run if they already exist.
                    dpaSO2F23EmissionRate = New DPANumeric(Of TermiteDecimal)( _
                        "BEM-0901", dpaUnitTime.BeginDate, keySO2F23EmissionRate)
                    dpaSO2F23EmissionRateMODC = New DPANumeric(Of TermiteDecimal)( _
                        "BEM-0902", dpaUnitTime.BeginDate, keySO2F23EmissionRateMODC)
                End If
            End Sub

            ''' <summary>
            ''' Adds each array created by InitSO2MassDPAs under its own key. Fields still Nothing,
            ''' as after a failed setup, are skipped.
            ''' </summary>
            Public Sub SaveNewReportDPAs( _
                 ByVal canUseF23 As Boolean)
                '
                '   Add the data to the report data dictionary
                '
                If dpaSO2MassRateAdj IsNot Nothing Then
                    mReportHourlyData.Add(dpaSO2MassRateAdj.Key, dpaSO2MassRateAdj)
                End If
                If dpaSO2MassFormulaID IsNot Nothing Then
                    mReportHourlyData.Add(dpaSO2MassFormulaID.Key, dpaSO2MassFormulaID)
                End If
                If dpaSO2Mass IsNot Nothing Then
                    mReportHourlyData.Add(dpaSO2Mass.Key, dpaSO2Mass)
                End If

                If canUseF23 Then

                    ' Skipped when the array was already in the report data, since InitSO2MassDPAs
                    ' reused it in place.
                    If dpaSO2F23Used IsNot Nothing AndAlso _
                        Not mReportHourlyData.ContainsKey(dpaSO2F23Used.Key) Then

                        mReportHourlyData.Add(dpaSO2F23Used.Key, dpaSO2F23Used)
                    End If

                    If dpaSO2F23EmissionRate IsNot Nothing Then
                        mReportHourlyData.Add(dpaSO2F23EmissionRate.Key, dpaSO2F23EmissionRate)
                    End If

                    If dpaSO2F23EmissionRateMODC IsNot Nothing Then
                        mReportHourlyData.Add(dpaSO2F23EmissionRateMODC.Key, dpaSO2F23EmissionRateMODC)
                    End If

                End If

            End Sub

        End Class

#End Region

    End Class

End Namespace
