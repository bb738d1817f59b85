' Computes the hourly MATS particulate matter emission rate for every unit, stack or pipe in a
' monitoring plan and writes the value, MODC and formula ID into the shared hourly report
' dictionary. PrepareData walks each unit, stack or pipe. PrepareData_OneUSP collects the PM
' methodologies that overlap the quarter, then cuts the quarter into consecutive hour ranges, one
' per methodology and formula pair. Each range goes to the calculator for its equation. Those
' calculators read the input series that ReportKeysAndDPAs.Setup found, and write into the output
' series that Setup created. Setup must run before any calculator, because the calculators index
' straight into those series.
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlEmissions
Imports Lantarel.Common.General
Imports Lantarel.Breeze.Common
Imports Lantarel.Breeze.General

Namespace Lantarel.Breeze.EmissionsMain.DataPrep

    Public Class DataPrep_PMMATS
        Private Const cFailDesc As String = "Can't calculate MATS PM rate emissions."

        Private Const cFormat_PMLowPrecision As String = "0.00"
        Private Const cFormat_PMMidPrecision As String = "0.000"
        Private Const cFormat_PMHighPrecision As String = "0.0000"

        ''' <summary>
        ''' The private constructor blocks instances, so the class is reached only through its
        ''' Shared members.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Returns True only when every unit, stack or pipe prepares without error; a unit with no
        ''' PM methodology in the quarter counts as success.
        ''' </summary>
        Public Shared Function PrepareData(ByVal mp As MonitoringPlan, ByVal firstDateInQuarter As Date, ByVal rawHourlyData As DPADictionary, _
                                            ByVal reportHourlyData As DPADictionary) As Boolean
            Dim success As Boolean = True
            Dim allUnitsStacksPipes As IUnitStackPipe() = mp.UnitsStacksPipes_()
            For Each usp As IUnitStackPipe In allUnitsStacksPipes
                ' Plain And evaluates both operands, so the remaining units are still prepared and
                ' their messages raised after an earlier unit fails.
                success = success And PrepareData_OneUSP(mp, usp, firstDateInQuarter, rawHourlyData, reportHourlyData)
            Next

            Return success
        End Function

#Region " Prepare Data "
        ''' <summary>
        ''' Builds the PM rate series for one unit, stack or pipe. It gathers the qualifying
        ''' methodologies in time order, sets up the report series, and then feeds consecutive index
        ''' ranges to the calculator that matches each formula. Returns False on duplicate
        ''' methodologies, setup failure, a missing or unsupported formula, or any calculator
        ''' failure.
        ''' </summary>
        Private Shared Function PrepareData_OneUSP(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal firstDateInQuarter As Date, ByVal rawHourlyData As DPADictionary, _
                                            ByVal reportHourlyData As DPADictionary) As Boolean
            'make sure there's pm mats methodology reporting
            '  if no, return success
            'make sure report keys dictionary is set up
            '  if failure, exit
            Dim success As Boolean = True
            ' The quarter's end bounds which methodologies are kept, together with
            ' firstDateInQuarter.
            Dim LastDateInQuarter As Date = GetLastDateTimeInQuarter(firstDateInQuarter)
            ' Keying by begin hour keeps methodologies in chronological order for the range walk
            ' below, and it exposes two methodologies that start in the same hour.
            Dim dicPMMatsMethodology As New SortedList(Of Date, MonitoringMethodData)

            For Each methData As MonitoringMethodData In usp.MonitoringMethodData()
                ' Only the lb/MWh PM rate parameter and the lb/mmBtu PM parameter count here, and
                ' only with the PMS method code; other methodologies on the unit are ignored.
                If methData.ParameterCode = MethodParameterCodeType.PM_CFR98_53_CORR_30BLR_OP OrElse _
                    methData.ParameterCode = MethodParameterCodeType.PM_RATE_CFR98_53_CORR Then

                    If methData.MonitoringMethodCode = MethodCodeType.PMS Then
                        ' Overlap test against the quarter. With a quarter from the first of
                        ' January to the end of March, a methodology running from November to
                        ' mid-February passes, because its end falls after the quarter start. One
                        ' beginning in April fails the next test, because its begin is after the
                        ' quarter's last hour.
                        If methData.BeginDateHour_ >= firstDateInQuarter OrElse methData.EndDateHour_ >= firstDateInQuarter Then
                            If methData.BeginDateHour_ <= LastDateInQuarter Then
                                ' Two qualifying methodologies with the same begin hour are
                                ' reported as an error and the second is dropped, but gathering
                                ' continues so all such conflicts are reported.
                                If Not dicPMMatsMethodology.ContainsKey(methData.BeginDateHour_) Then
                                    dicPMMatsMethodology.Add(methData.BeginDateHour_, methData)
                                Else
                                    RaiseMessage(SeverityLevel.Error, "BEM-1030", "Multiple PM MATS methodoligies defined.", "Date=" & methData.BeginDateHour_.ToString)
                                    success = False
                                End If
                            End If
                        End If
                    End If
                End If
            Next

            ' No qualifying methodology means there is nothing to prepare; any duplicate error
            ' found above is still returned.
            If dicPMMatsMethodology.Count = 0 Then
                Return success
            End If

            '---- now set up primary DPAs
            Dim reportDPAs As New ReportKeysAndDPAs
            ' Setup runs in data-prep mode, so it creates the value, MODC and formula ID series.
            ' It fails if they already exist or if required inputs are missing; in that case
            ' nothing is calculated.
            success = success And reportDPAs.Setup(mp, usp, firstDateInQuarter, reportHourlyData, KDShortStep.Step1_DataPrep)
            If success = False Then
                Return success
            End If

            ' The walk starts at the first hour of the newly created value series; startIndex and
            ' startTime always describe the same hour.
            Dim startIndex As Integer = 0
            Dim startTime As Date
            startTime = reportDPAs.dpaValue.TimestampForIndex(startIndex)

            For Each methData As MonitoringMethodData In dicPMMatsMethodology.Values
                Dim formulaData As MonitoringFormulaData = Nothing
                ' Jumps forward to the methodology's begin hour when it starts later than the
                ' current position. If a previous methodology already reached past that hour, the
                ' position is kept, so no hour is calculated twice.
                If startTime < methData.BeginDateHour_ Then
                    startIndex = reportDPAs.dpaValue.IndexForTimestamp(methData.BeginDateHour_)
                    startTime = methData.BeginDateHour_
                End If
                Select Case methData.ParameterCode
                    Case MethodParameterCodeType.PM_RATE_CFR98_53_CORR
                        ' PM-3 is only checked for a notice. FindFirstReportablePMFormula skips
                        ' PM-3 formulas, and the lb/MWh division is applied inside the PM-1 and
                        ' PM-2 calculators.
                        If usp.FindFormula_(EquationCodeType.PM3, startTime) Is Nothing Then
                            RaiseMessage(SeverityLevel.Notice, "BEM-1031", "Software will use equation PM-3 to determine MATS PM lb/MWh but the equation is not defined in the Monitoring Plan.", "Formula Start=" & startTime.ToString)
                        End If
                        ' For the lb/MWh methodology, the formula in force at startTime with the
                        ' LBMWH parameter is used. A missing one ends this methodology with
                        ' failure.
                        formulaData = FindFirstReportablePMFormula(usp, FormulaParameterCodeType.LBMWH, startTime)
                        If formulaData Is Nothing Then
                            RaiseMessage(SeverityLevel.Error, "BEM-1032", "Unable to find formula definition to determine MATS PM lb/MWh.", "Formula Start=" & startTime.ToString)
                            success = False
                            GoTo CheckFormula
                        End If
                    Case MethodParameterCodeType.PM_CFR98_53_CORR_30BLR_OP
                        ' For the lb/mmBtu methodology, the formula in force at startTime with the
                        ' LBMMBTU parameter is used.
                        formulaData = FindFirstReportablePMFormula(usp, FormulaParameterCodeType.LBMMBTU, startTime)
                        If formulaData Is Nothing Then
                            RaiseMessage(SeverityLevel.Error, "BEM-1033", "Unable to find formula definition to determine MATS PM lb/mmBtu.", "Formula Start=" & startTime.ToString)
                            success = False
                            GoTo CheckFormula
                        End If
                        ' Only equations 19-6 and 19-7 are accepted for lb/mmBtu at this point.
                        ' Any other code, 19-8 included, clears formulaData so CheckFormula stops
                        ' the walk for this methodology.
                        If formulaData.FormulaCode = XmlMonPlan.EquationCodeType.F1996_19_6 OrElse _
                            formulaData.FormulaCode = XmlMonPlan.EquationCodeType.F1996_19_7 Then
                            'it's one of the two we support
                        Else
                            RaiseMessage(SeverityLevel.Error, "BEM-1034", "Software is not prepared to determine MATS PM lb/mmBtu from formula identified in Monitoring Plan.", "Formula Code=" & FirstEnumName(formulaData.FormulaCode))
                            RaiseMessage(SeverityLevel.Info, "BEM-1035", "Supported formulas:  19-6 & 19-7")
                            formulaData = Nothing
                            success = False
                            GoTo CheckFormula
                        End If
                    Case Else
                        ' A parameter code other than the two filtered above cannot reach here;
                        ' the jump simply leaves formulaData as Nothing.
                        GoTo CheckFormula
                End Select
                ' A formula was found. CheckFormula confirms hours remain and the hour is inside
                ' the methodology, then jumps to NextFormula.
                GoTo CheckFormula
NextFormula:
                ' The range ends at the earliest of three hours: the last hour in the series, the
                ' formula's end hour and the methodology's end hour. For example, with a formula
                ' ending Feb 10 at 23:00 and a methodology ending Feb 20, hours run to Feb 10 at
                ' 23:00 and the next range starts at Feb 11 at 00:00.
                Dim endTime As Date = reportDPAs.dpaValue.TimestampForIndex(reportDPAs.dpaValue.Count - 1)
                If endTime > formulaData.EndDateHour_ Then endTime = formulaData.EndDateHour_
                If endTime > methData.EndDateHour_ Then endTime = methData.EndDateHour_
                Dim endIndex As Integer = reportDPAs.dpaValue.IndexForTimestamp(endTime)

                ' Dispatches the range to the calculator for the formula's equation. PM-1 and PM-2
                ' arrive through the lb/MWh path. 19-6 and 19-7 arrive through the lb/mmBtu path.
                Select Case formulaData.FormulaCode
                    Case EquationCodeType.F1996_19_6
                        success = success And CalculateDPAValues_196(reportDPAs, startIndex, endIndex, formulaData.FormulaID)
                    Case EquationCodeType.F1996_19_7
                        success = success And CalculateDPAValues_197(reportDPAs, startIndex, endIndex, formulaData.FormulaID)
                    Case EquationCodeType.F1996_19_8
                        success = success And CalculateDPAValues_198(reportDPAs, startIndex, endIndex, formulaData.FormulaID)
                    Case EquationCodeType.PM1
                        success = success And CalculateDPAValues_PM1(reportDPAs, startIndex, endIndex, formulaData.FormulaID)
                    Case EquationCodeType.PM2
                        success = success And CalculateDPAValues_PM2(reportDPAs, startIndex, endIndex, formulaData.FormulaID)
                    Case Else
                        RaiseMessage(SeverityLevel.Warning, "BEM-1036", "Unsupported formula used to calculate MATS PM emission rate.", "Formula Code=" & FirstEnumName(formulaData.FormulaCode))
                        ' An unrecognised equation raises a warning and marks failure, which makes
                        ' the For loop exit at the failure check below.
                        startIndex = reportDPAs.dpaValue.Count
                        success = False
                End Select

                ' The next range begins one hour after the one just calculated.
                startIndex = endIndex + 1
                ' When hours remain, the formula in force at the new start hour is looked up. The
                ' rules are the same as above but the message codes differ, so that the first
                ' range and later ranges can be told apart in the log.
                If startIndex < reportDPAs.dpaValue.Count Then
                    startTime = reportDPAs.dpaValue.TimestampForIndex(startIndex)
                    Select Case methData.ParameterCode
                        Case MethodParameterCodeType.PM_RATE_CFR98_53_CORR
                            If usp.FindFormula_(EquationCodeType.PM3, startTime) Is Nothing Then
                                RaiseMessage(SeverityLevel.Notice, "BEM-1037", "Software will use equation PM-3 to determine MATS PM lb/MWh but the equation is not defined in the Monitoring Plan.", "Formula Start=" & startTime.ToString)
                            End If
                            formulaData = FindFirstReportablePMFormula(usp, FormulaParameterCodeType.LBMWH, startTime)
                            If formulaData Is Nothing Then
                                RaiseMessage(SeverityLevel.Error, "BEM-1038", "Unable to find formula definition to determine MATS PM lb/MWh.", "Formula Start=" & startTime.ToString)
                                success = False
                                GoTo CheckFormula
                            End If
                        Case MethodParameterCodeType.PM_CFR98_53_CORR_30BLR_OP
                            formulaData = FindFirstReportablePMFormula(usp, FormulaParameterCodeType.LBMMBTU, startTime)
                            If formulaData Is Nothing Then
                                RaiseMessage(SeverityLevel.Error, "BEM-1039", "Unable to find formula definition to determine MATS PM lb/mmBtu.", "Formula Start=" & startTime.ToString)
                                success = False
                                GoTo CheckFormula
                            End If
                            If formulaData.FormulaCode = XmlMonPlan.EquationCodeType.F1996_19_6 OrElse _
                                formulaData.FormulaCode = XmlMonPlan.EquationCodeType.F1996_19_7 Then
                                'it's one of the two we support
                            Else
                                RaiseMessage(SeverityLevel.Error, "BEM-1040", "Software is not prepared to determine MATS PM lb/mmBtu from formula identified in Monitoring Plan.", "Formula Code=" & FirstEnumName(formulaData.FormulaCode))
                                RaiseMessage(SeverityLevel.Info, "BEM-1041", "Supported formulas:  19-6 & 19-7")
                                formulaData = Nothing
                                success = False
                                GoTo CheckFormula
                            End If
                        Case Else
                            GoTo CheckFormula
                    End Select
                End If


' Jumps back to NextFormula for another range only while hours remain and the next hour is still
' within the method. A Nothing formula ends this method's pass, so each method runs as a
' chain of formula ranges in time order.
CheckFormula:
                If startIndex < reportDPAs.dpaValue.Count Then
                    If formulaData IsNot Nothing AndAlso startTime <= methData.EndDateHour_ Then
                        GoTo NextFormula
                    End If
                End If

                ' Any failure stops the remaining methodologies. Hours already written stay in the
                ' output series.
                If success = False Then Exit For
                ' Once every hour of the series has been assigned, later methodologies have
                ' nothing left to cover.
                If startIndex >= reportDPAs.dpaValue.Count Then Exit For
            Next

            Return success

        End Function

        ''' <summary>
        ''' Returns the first formula on the unit whose parameter matches and whose period contains
        ''' tstamp, or Nothing. Only the LBMMBTU and LBMWH parameters are looked up; any other
        ''' parameter returns Nothing at once.
        ''' </summary>
        Private Shared Function FindFirstReportablePMFormula(ByVal usp As IUnitStackPipe, ByVal paramCode As FormulaParameterCodeType, ByVal tstamp As Date) As MonitoringFormulaData
            Dim formulaData As MonitoringFormulaData = Nothing

            If paramCode <> FormulaParameterCodeType.LBMMBTU AndAlso paramCode <> FormulaParameterCodeType.LBMWH Then
                Return formulaData
            End If
            For Each tstData As MonitoringFormulaData In usp.MonitoringFormulaData
                ' The begin hour is inclusive and the end hour exclusive. A formula from Jan 1
                ' 00:00 to Feb 1 00:00 matches Jan 31 23:00 but not Feb 1 00:00. When several
                ' formulas match, the one listed first wins.
                If paramCode = tstData.ParameterCode AndAlso tstData.BeginDateHour_ <= tstamp AndAlso tstData.EndDateHour_ > tstamp Then
                    ' PM-3 formulas are passed over, so a PM-3 entry never becomes the formula
                    ' that drives a range.
                    If tstData.FormulaCode = XmlMonPlan.EquationCodeType.PM3 Then  'do not consider this for rptg purposes
                        'skip
                    Else
                        formulaData = tstData
                        Exit For
                    End If
                End If
            Next

            Return formulaData
        End Function
#End Region


#Region " PM1: lb/hr "
        ''' <summary>
        ''' Equation PM-1 for a lb/hr mass rate. For example, Cw = 10 mg/m3 and Qh = 1000 give
        ''' 0.0624 × 10 × 1000 = 624 lb/hr.
        ''' </summary>
        Private Shared Function Formula_PM1(ByVal Cw As Decimal, ByVal Qh As Decimal) As Decimal
            'Mh mass emissions, lb/hr
            'Cw concentration of PM, mg/m^3
            'Qh hourly volumetric flow, kscmh
            'Mh = 0.0624 Cw * Qh
            Dim Mh As Decimal
            Mh = 0.0624D * Cw * Qh  'Cw units mg/m3, Mh units lb/hr
            Return Mh
        End Function

        ''' <summary>
        ''' Fills value, MODC and formula ID for every operating hour from startIndex to endIndex
        ''' using PM-1 followed by PM-3. Invalid hours get an MODC but no value. Always returns True
        ''' in the code shown.
        ''' </summary>
        Private Shared Function CalculateDPAValues_PM1(ByVal reportDPAs As ReportKeysAndDPAs, _
                    ByVal startIndex As Integer, ByVal endIndex As Integer, _
                    ByVal formulaID As String) As Boolean
            'component values needed to calc:  PMmgscm, flow
            '19-1:  Mh = (0.0624 * Cw) * Qh
            'this doesn't consider PMrate being calculated from 75% load or above method... but, that methodology IS the ref methodology
            'for conditional method and Alt 2011-4 and equation 19-1 is used for that, too (where PMrate limit applies while bypassing)
            'since conditional method data is always op/cal/etc, the calculations are easy to set up here

            Dim success As Boolean = True
            Dim validSample As Boolean
            Dim decWork As TermiteDecimal
            Dim modcWork As TermiteDecimal
            Dim loadWork As Decimal
            Dim Cw As Decimal
            Dim Qh As Decimal
            Dim Mh As Decimal

            For Index As Integer = startIndex To endIndex

                ' Non-operating hours are left untouched, so they receive no value, MODC or
                ' formula ID.
                If reportDPAs.IsOpHour(Index) = False Then
                    Continue For
                End If
                validSample = True

                'get load value
                If reportDPAs.dpaMATSLoad Is Nothing Then
                    ' The MATS load series is preferred, and the unit load is the fallback for
                    ' hours where MATS load is null or when no MATS load series exists.
                    decWork = reportDPAs.dpaUnitLoad.GetValue_Decimal(Index)
                Else
                    decWork = reportDPAs.dpaMATSLoad.GetValue_Decimal(Index)
                    If decWork.IsNull Then
                        decWork = reportDPAs.dpaUnitLoad.GetValue_Decimal(Index)
                    End If
                End If
                ' A null load makes the hour invalid. loadWork then keeps the previous hour's
                ' value, but the hour still ends up with the missing-input MODC because
                ' validSample is False.
                If decWork.IsNull Then
                    validSample = False
                Else
                    loadWork = decWork.Value
                End If

                ' A zero load skips the concentration and flow checks. The hour will get the
                ' zero-load MODC, and the PM-3 division by load is never reached with zero.
                If loadWork = 0 Then
                    'don't need to do any additional validation
                Else
                    'get PM (mg/sm3) value
                    If validSample Then
                        decWork = reportDPAs.dpaPMmgscm.GetValue_Decimal(Index)
                        modcWork = reportDPAs.dpaPMMODC.GetValue_Decimal(Index)
                        ' An input counts only when both its value and its MODC are present and
                        ' IsMODCQA accepts the MODC; otherwise the hour is invalid.
                        If decWork.IsNull OrElse modcWork.IsNull OrElse Not MODCFunctions.IsMODCQA(modcWork.Value) Then
                            validSample = False
                        Else
                            Cw = decWork.Value
                        End If
                    End If

                    'Get flow value
                    If validSample Then
                        decWork = reportDPAs.dpaFlow.GetValue_Decimal(Index)
                        modcWork = reportDPAs.dpaFlowMODC.GetValue_Decimal(Index)
                        If decWork.IsNull OrElse modcWork.IsNull OrElse Not MODCFunctions.IsMODCQA(modcWork.Value) Then
                            validSample = False
                        Else
                            Qh = decWork.Value
                        End If
                    End If
                End If

                ' Exactly one outcome per operating hour. Zero load with a valid load reading
                ' gives MATS_ZeroLoadInvalid39. Any missing or rejected input gives
                ' MATS_MissingInputInvalid38. Otherwise a value is calculated with
                ' MATS_ValidCalculation36.
                If validSample AndAlso loadWork = 0 Then
                    reportDPAs.dpaMODC.SetValue(Index, CType(MODCFunctions.MODCEnum.MATS_ZeroLoadInvalid39, Decimal))
                ElseIf validSample = False Then
                    reportDPAs.dpaMODC.SetValue(Index, CType(MODCFunctions.MODCEnum.MATS_MissingInputInvalid38, Decimal))
                Else
                    Mh = Formula_PM1(Cw, Qh)
                    ' PM-3 divides the lb/hr result by the hour's load to give lb/MWh. For
                    ' example, 624 lb/hr at a load of 400 gives 1.56.
                    Mh = Formula_PM3(Mh, loadWork)

                    ' Rounds to three significant figures by formatting in scientific notation and
                    ' parsing back. 1.5634 becomes "1.56E+0" = 1.56, and 0.012345 becomes
                    ' "1.23E-2" = 0.0123.
                    Mh = Decimal.Parse(Mh.ToString("0.00E+0"), Globalization.NumberStyles.Float)
                    reportDPAs.dpaValue.SetValue(Index, Mh)
                    reportDPAs.dpaMODC.SetValue(Index, CType(MODCFunctions.MODCEnum.MATS_ValidCalculation36, Decimal))
                End If

                ' The formula ID is recorded for every operating hour in the range, including
                ' hours marked invalid.
                reportDPAs.dpaFormulaID.SetValue(Index, formulaID)

            Next Index

            Return success
        End Function
#End Region
#Region " PM2: lb/hr "
        ''' <summary>
        ''' Equation PM-2, which applies the dry fraction. For example, Cd = 10, Qh = 1000 and Bws =
        ''' 0.08 give 0.0624 × 10 × 1000 × 0.92 = 574.08 lb/hr.
        ''' </summary>
        Private Shared Function Formula_PM2(ByVal Cd As Decimal, ByVal Qh As Decimal, ByVal Bws As Decimal) As Decimal
            'Mh mass emissions, lb/hr
            'Cd concentration of PM, mg/dscm
            'Qh hourly volumetric flow, kscmh
            'Bws stack moisture proportion (unitless fraction)
            'Complement_Bws stack dry basis proportion (1 - Bws)
            'Mh = 0.0624 * ( Cd * Qh * Complement_Bws )
            Dim Mh As Decimal
            Dim Complement_Bws As Decimal

            Complement_Bws = 1.0D - Bws

            Mh = 0.0624D * Cd * Qh * Complement_Bws  'Cd units mg/dscm, Mh units lb/hr
            Return Mh
        End Function

        ''' <summary>
        ''' Same hour-by-hour flow as the PM-1 calculator, with stack moisture as an added input. It
        ''' returns False when moisture is needed but neither a default nor a measured series is
        ''' available, and it keeps going through the rest of the range.
        ''' </summary>
        Private Shared Function CalculateDPAValues_PM2(ByVal reportDPAs As ReportKeysAndDPAs, _
                    ByVal startIndex As Integer, ByVal endIndex As Integer, _
                    ByVal formulaID As String) As Boolean
            'component values needed to calc:  PMmgscm, flow, moisture, etc
            '19-2:  Mh = ( 0.0624 * ( Cd * Qh * (1 - Bws) )
            'this doesn't consider PMrate being calculated from 75% load or above method... but, that methodology IS the ref methodology
            'for conditional method and Alt 2011-4 and equation 19-1 is used for that, too (where PMrate limit applies while bypassing)
            'since conditional method data is always op/cal/etc, the calculations are easy to set up here

            Dim success As Boolean = True
            Dim validSample As Boolean
            Dim decWork As TermiteDecimal
            Dim modcWork As TermiteDecimal
            Dim loadWork As Decimal
            Dim Cd As Decimal
            Dim Qh As Decimal
            Dim Bws As Decimal
            Dim Mh As Decimal

            For Index As Integer = startIndex To endIndex

                If reportDPAs.IsOpHour(Index) = False Then
                    Continue For
                End If
                validSample = True

                'get load value
                If reportDPAs.dpaMATSLoad Is Nothing Then
                    decWork = reportDPAs.dpaUnitLoad.GetValue_Decimal(Index)
                Else
                    decWork = reportDPAs.dpaMATSLoad.GetValue_Decimal(Index)
                    If decWork.IsNull Then
                        decWork = reportDPAs.dpaUnitLoad.GetValue_Decimal(Index)
                    End If
                End If
                If decWork.IsNull Then
                    validSample = False
                Else
                    loadWork = decWork.Value
                End If

                If loadWork = 0 Then
                    'don't need to do any additional validation
                Else
                    'get PM (mg/sm3) value
                    If validSample Then
                        decWork = reportDPAs.dpaPMmgscm.GetValue_Decimal(Index)
                        modcWork = reportDPAs.dpaPMMODC.GetValue_Decimal(Index)
                        If decWork.IsNull OrElse modcWork.IsNull OrElse Not MODCFunctions.IsMODCQA(modcWork.Value) Then
                            validSample = False
                        Else
                            Cd = decWork.Value
                        End If
                    End If

                    'Get flow value
                    If validSample Then
                        decWork = reportDPAs.dpaFlow.GetValue_Decimal(Index)
                        modcWork = reportDPAs.dpaFlowMODC.GetValue_Decimal(Index)
                        If decWork.IsNull OrElse modcWork.IsNull OrElse Not MODCFunctions.IsMODCQA(modcWork.Value) Then
                            validSample = False
                        Else
                            Qh = decWork.Value
                        End If
                    End If

                    'get stack moisture value
                    If validSample Then
                        ' Resetting to null ensures a leftover flow value cannot pass as moisture
                        ' when no moisture source is found.
                        decWork = TermiteDecimal.Null
                        ' A moisture default keyed "NFS" that has an entry for this hour takes
                        ' priority over measured moisture.
                        If reportDPAs.dicMoistureDefaultRates.ContainsKey("NFS") AndAlso _
                                reportDPAs.dicMoistureDefaultRates("NFS").GetValue(Index) IsNot Nothing Then
                            'get default value
                            decWork.Value = reportDPAs.dicMoistureDefaultRates("NFS").GetValue(Index).DefaultValue
                            ' The default carries no MODC of its own, so a MODC of 1 is supplied
                            ' and the default is judged by the same MODC check as measured
                            ' moisture.
                            modcWork.Value = 1D
                        Else
                            'get measured moisture value (= preferred value)
                            If reportDPAs.dpaMoisture IsNot Nothing Then
                                decWork = reportDPAs.dpaMoisture.GetValue_Decimal(Index)
                                modcWork = reportDPAs.dpaMoistureMODC.GetValue_Decimal(Index)
                            Else
                                ' With no default for the hour and no measured series, the hour is
                                ' invalid and the whole range reports failure.
                                success = False
                                validSample = False
                            End If
                        End If

                        If decWork.IsNull OrElse modcWork.IsNull OrElse Not MODCFunctions.IsMODCQA(modcWork.Value) Then
                            validSample = False
                        Else
                            ' Moisture is held as a percentage; dividing by 100 gives the fraction
                            ' used by PM-2. For example, 8 becomes 0.08.
                            Bws = decWork.Value / 100
                        End If
                    End If
                End If

                ' Same three-way outcome as PM-1: zero load, missing input, or a calculated lb/MWh
                ' value.
                If validSample AndAlso loadWork = 0 Then
                    reportDPAs.dpaMODC.SetValue(Index, CType(MODCFunctions.MODCEnum.MATS_ZeroLoadInvalid39, Decimal))
                ElseIf validSample = False Then
                    reportDPAs.dpaMODC.SetValue(Index, CType(MODCFunctions.MODCEnum.MATS_MissingInputInvalid38, Decimal))
                Else
                    Mh = Formula_PM2(Cd, Qh, Bws)
                    Mh = Formula_PM3(Mh, loadWork)

                    Mh = Decimal.Parse(Mh.ToString("0.00E+0"), Globalization.NumberStyles.Float)
                    reportDPAs.dpaValue.SetValue(Index, Mh)
                    reportDPAs.dpaMODC.SetValue(Index, CType(MODCFunctions.MODCEnum.MATS_ValidCalculation36, Decimal))
                End If

                reportDPAs.dpaFormulaID.SetValue(Index, formulaID)

            Next Index

            Return success
        End Function
#End Region

#Region " Formula 19-6: lb/mmbtu "
        ''' <summary>
        ''' Equation PM-3: lb/hr divided by load. There is no zero guard here; both callers reach it
        ''' only when the load is nonzero.
        ''' </summary>
        Private Shared Function Formula_PM3(ByVal Mh As Decimal, ByVal MWh As Decimal) As Decimal
            'simple but give it a name to connect with the code appendix citation
            Dim er As Decimal

            er = Mh / MWh
            Return er
        End Function
        ''' <summary>
        ''' Equation 19-6. For example, Cd = 2, Fc = 1800 and CO2d = 12 give 0.0624 × 2 × 1800 ×
        ''' (100 / 12) = 1872 lb/mmBtu before rounding.
        ''' </summary>
        Private Shared Function Formula_19_6(ByVal Cd As Decimal, ByVal Fc As Decimal, _
                                            ByVal CO2d As Decimal) As Decimal
            '19-6  Er = 0.0624 * (Cd * Fc * (100 / CO2d))
            '  where
            'Er emission rate of PM, lb/mmBtu
            'Cd PM concentration coorected to dscf.  mg/dscm
            'Fc Fc factor, dscf/mmBtu
            'CO2d concentration of CO2 corrected to dscf.  %CO2

            Dim er As Decimal

            er = 0.0624D * Cd * Fc * (100D / CO2d)  'Cd units mg/dscm, er units lb/mmBtu
            Return er
        End Function

        ''' <summary>
        ''' Fills lb/mmBtu values for operating hours from startIndex to endIndex using 19-6. It
        ''' needs PM concentration, an Fc factor and CO2 percent; load plays no part. Returns False
        ''' if any hour has zero CO2 after the startup and shutdown cap is applied.
        ''' </summary>
        Private Shared Function CalculateDPAValues_196(ByVal reportDPAs As ReportKeysAndDPAs, _
                    ByVal startIndex As Integer, ByVal endIndex As Integer, _
                    ByVal formulaID As String) As Boolean
            'component values needed to calc:  SO2mg/dscm, Fc, CO2%
            '19-6:  Er = (0.0624 * Cd) * (Fc * (100/%CO2d))
            Dim success As Boolean = True
            Dim validSample As Boolean
            Dim useDefaultCO2 As Boolean
            Dim suSdStatus As MATSStartupShutdownFlagType
            Dim decWork As TermiteDecimal
            Dim modcWork As TermiteDecimal
            Dim Cd As Decimal
            Dim Fc As Decimal
            Dim CO2d As Decimal
            Dim Er As Decimal

            For Index As Integer = startIndex To endIndex

                If reportDPAs.IsOpHour(Index) = False Then
                    Continue For
                End If
                validSample = True

                'get PM (mg/sm3) value
                decWork = reportDPAs.dpaPMmgscm.GetValue_Decimal(Index)
                modcWork = reportDPAs.dpaPMMODC.GetValue_Decimal(Index)
                If decWork.IsNull OrElse modcWork.IsNull OrElse Not MODCFunctions.IsMODCQA(modcWork.Value) Then
                    validSample = False
                Else
                    Cd = decWork.Value
                End If

                'getFc value
                If validSample Then
                    ' The Fc factor has no MODC series, so only a null value makes the hour
                    ' invalid.
                    decWork = reportDPAs.dpaFcFactor.GetValue_Decimal(Index)
                    If decWork.IsNull Then
                        validSample = False
                    Else
                        Fc = decWork.Value
                    End If
                End If

                'get CO2 (% db basis) value
                If validSample Then
                    decWork = reportDPAs.dpaCO2percent.GetValue_Decimal(Index)
                    modcWork = reportDPAs.dpaCO2MODC.GetValue_Decimal(Index)
                    If decWork.IsNull OrElse modcWork.IsNull OrElse Not MODCFunctions.IsMODCQA(modcWork.Value) Then
                        validSample = False
                    Else
                        CO2d = decWork.Value
                    End If
                End If

                If validSample Then
                    'have a replacement for CO2?
                    useDefaultCO2 = False
                    ' The unit op code is used only when it is a defined member of
                    ' MATSStartupShutdownFlagType; any other stored value is treated as novalue,
                    ' so no cap is applied.
                    If [Enum].IsDefined(GetType(MATSStartupShutdownFlagType), reportDPAs.dpaUnitOpCode.GetValue(Index)) Then
                        suSdStatus = reportDPAs.dpaUnitOpCode.GetValue(Index)
                    Else
                        suSdStatus = MATSStartupShutdownFlagType.novalue
                    End If

                    ' During a flagged startup or shutdown hour that has a diluent cap default,
                    ' CO2 below the cap is raised to the cap. For example, a measured 3% with a
                    ' cap of 5% uses 5% and flags the hour as capped.
                    If suSdStatus <> MATSStartupShutdownFlagType.novalue AndAlso reportDPAs.dpaCO2DiliuentCap IsNot Nothing AndAlso reportDPAs.dpaCO2DiliuentCap.GetValue(Index) IsNot Nothing Then
                        Dim defData As MonitoringDefaultData
                        defData = reportDPAs.dpaCO2DiliuentCap.GetValue(Index)
                        If CO2d < defData.DefaultValue Then
                            CO2d = defData.DefaultValue
                            useDefaultCO2 = True
                        End If
                    End If

                End If

                ' A zero CO2 that survives the cap would divide by zero, so the hour is made
                ' invalid with a warning and the range reports failure.
                If validSample AndAlso CO2d = 0 Then
                    'can't divide by zero
                    RaiseMessage(SeverityLevel.Warning, "BEM-1042", "CO2 is zero, unable to calculate MATS PM emission rate using formula 19-6.", "TStamp=" & reportDPAs.dpaValue.TimestampForIndex(Index).ToString)
                    validSample = False
                    success = False
                End If


                If validSample = False Then
                    reportDPAs.dpaMODC.SetValue(Index, CType(MODCFunctions.MODCEnum.MATS_MissingInputInvalid38, Decimal))
                Else
                    Er = Formula_19_6(Cd, Fc, CO2d)

                    ' Same three-significant-figure rounding as the PM-1 path: 1872 becomes
                    ' "1.87E+3" = 1870.
                    Er = Decimal.Parse(Er.ToString("0.00E+0"), Globalization.NumberStyles.Float)
                    reportDPAs.dpaValue.SetValue(Index, Er)
                    ' Capped hours get MATS_ValidSUSDCapCalculation37 instead of
                    ' MATS_ValidCalculation36, so downstream steps can tell substituted CO2 apart.
                    If Not useDefaultCO2 Then
                        reportDPAs.dpaMODC.SetValue(Index, CType(MODCFunctions.MODCEnum.MATS_ValidCalculation36, Decimal))
                    Else
                        reportDPAs.dpaMODC.SetValue(Index, CType(MODCFunctions.MODCEnum.MATS_ValidSUSDCapCalculation37, Decimal))
                    End If
                End If

                reportDPAs.dpaFormulaID.SetValue(Index, formulaID)

            Next Index

            Return success
        End Function



        ''' <summary>
        ''' Equation 19-7, the wet-basis counterpart of 19-6 with identical arithmetic. Cw = 2, Fc =
        ''' 1800 and CO2w = 12 also give 1872 before rounding.
        ''' </summary>
        Private Shared Function Formula_19_7(ByVal Cw As Decimal, ByVal Fc As Decimal, _
                                            ByVal CO2w As Decimal) As Decimal
            '19-7  Er = 0.0624 * (Cw * Fc * (100 / CO2w))
            '  where
            'Er emission rate of PM, lb/mmBtu
            'Cw PM concentration coorected to wscf.  mg/wscm
            'Fc Fc factor, wscf/mmBtu
            'CO2w concentration of CO2 corrected to wscf.  %CO2

            Dim er As Decimal

            er = 0.0624D * Cw * Fc * (100D / CO2w)  'Cw units mg/wscm, er units lb/mmBtu
            Return er
        End Function

        ''' <summary>
        ''' Same sequence as the 19-6 calculator. It reads the PM concentration and CO2 series under
        ''' wet-basis names and calls 19-7, including the startup and shutdown cap and the zero-CO2
        ''' guard.
        ''' </summary>
        Private Shared Function CalculateDPAValues_197(ByVal reportDPAs As ReportKeysAndDPAs, _
                    ByVal startIndex As Integer, ByVal endIndex As Integer, _
                    ByVal formulaID As String) As Boolean
            'component values needed to calc:  PMWmgscm, Fc, CO2%
            '19-7:  Er = (0.0624 * Cw) * (Fc * (100/%CO2w))

            Dim success As Boolean = True
            Dim validSample As Boolean
            Dim useDefaultCO2 As Boolean
            Dim suSdStatus As MATSStartupShutdownFlagType
            Dim decWork As TermiteDecimal
            Dim modcWork As TermiteDecimal
            Dim Cw As Decimal
            Dim Fc As Decimal
            Dim CO2w As Decimal
            Dim Er As Decimal

            For Index As Integer = startIndex To endIndex

                If reportDPAs.IsOpHour(Index) = False Then
                    Continue For
                End If
                validSample = True

                'get PM (mg/sm3) value
                decWork = reportDPAs.dpaPMmgscm.GetValue_Decimal(Index)
                modcWork = reportDPAs.dpaPMMODC.GetValue_Decimal(Index)
                If decWork.IsNull OrElse modcWork.IsNull OrElse Not MODCFunctions.IsMODCQA(modcWork.Value) Then
                    validSample = False
                Else
                    Cw = decWork.Value
                End If

                'getFc value
                If validSample Then
                    decWork = reportDPAs.dpaFcFactor.GetValue_Decimal(Index)
                    If decWork.IsNull Then
                        validSample = False
                    Else
                        Fc = decWork.Value
                    End If
                End If

                'get CO2 (% wb basis) value
                If validSample Then
                    decWork = reportDPAs.dpaCO2percent.GetValue_Decimal(Index)
                    modcWork = reportDPAs.dpaCO2MODC.GetValue_Decimal(Index)
                    If decWork.IsNull OrElse modcWork.IsNull OrElse Not MODCFunctions.IsMODCQA(modcWork.Value) Then
                        validSample = False
                    Else
                        CO2w = decWork.Value
                    End If
                End If

                If validSample Then
                    'have a replacement for CO2?
                    useDefaultCO2 = False
                    If [Enum].IsDefined(GetType(MATSStartupShutdownFlagType), reportDPAs.dpaUnitOpCode.GetValue(Index)) Then
                        suSdStatus = reportDPAs.dpaUnitOpCode.GetValue(Index)
                    Else
                        suSdStatus = MATSStartupShutdownFlagType.novalue
                    End If

                    If suSdStatus <> MATSStartupShutdownFlagType.novalue AndAlso reportDPAs.dpaCO2DiliuentCap IsNot Nothing AndAlso reportDPAs.dpaCO2DiliuentCap.GetValue(Index) IsNot Nothing Then
                        Dim defData As MonitoringDefaultData
                        defData = reportDPAs.dpaCO2DiliuentCap.GetValue(Index)
                        If CO2w < defData.DefaultValue Then
                            CO2w = defData.DefaultValue
                            useDefaultCO2 = True
                        End If
                    End If

                End If

                If validSample AndAlso CO2w = 0 Then
                    'can't divide by zero
                    RaiseMessage(SeverityLevel.Warning, "BEM-1043", "CO2 is zero, unable to calculate MATS PM emission rate using formula 19-7.", "TStamp=" & reportDPAs.dpaValue.TimestampForIndex(Index).ToString)
                    validSample = False
                    success = False
                End If

                If validSample = False Then
                    reportDPAs.dpaMODC.SetValue(Index, CType(MODCFunctions.MODCEnum.MATS_MissingInputInvalid38, Decimal))
                Else
                    Er = Formula_19_7(Cw, Fc, CO2w)

                    Er = Decimal.Parse(Er.ToString("0.00E+0"), Globalization.NumberStyles.Float)
                    reportDPAs.dpaValue.SetValue(Index, Er)
                    If Not useDefaultCO2 Then
                        reportDPAs.dpaMODC.SetValue(Index, CType(MODCFunctions.MODCEnum.MATS_ValidCalculation36, Decimal))
                    Else
                        reportDPAs.dpaMODC.SetValue(Index, CType(MODCFunctions.MODCEnum.MATS_ValidSUSDCapCalculation37, Decimal))
                    End If
                End If

                reportDPAs.dpaFormulaID.SetValue(Index, formulaID)

            Next Index

            Return success
        End Function
#End Region

#Region " Formula 19-8: lb/mmbtu "
        ''' <summary>
        ''' Equation 19-8 corrects dry CO2 with the dry fraction. For example, Cw = 2, Fc = 1800,
        ''' CO2d = 12 and Bws = 0.08 give 0.1248 × 1800 × 100 / (0.92 × 12) = 22464 / 11.04 ≈
        ''' 2034.8, which rounds to 2030.
        ''' </summary>
        Private Shared Function Formula_19_8(ByVal Cw As Decimal, ByVal Fc As Decimal, _
                                            ByVal CO2d As Decimal, ByVal Bws As Decimal) As Decimal
            '19-8  Er = (0.0624 * Cw) * Fc * (100 / ((1 - Bws) * CO2d))
            '  where
            'Er emission rate of PM, lb/mmBtu
            'Cw PM concentration coorected to wscf.  mg/wscm
            'Fc Fc factor, dscf/mmBtu
            'CO2d concentration of CO2 corrected to dscf.  %CO2
            'Bws stack moisture proportion (unitless fraction)

            Dim er As Decimal

            er = (0.0624D * Cw) * Fc * 100D / ((1D - Bws) * CO2d) 'Cw units mg/wscm, er units lb/mmBtu
            Return er
        End Function

        ''' <summary>
        ''' Combines the 19-6 input checks and CO2 cap with the PM-2 moisture lookup. The
        ''' concentration read into Cd is passed as the Cw argument of Formula_19_8. Returns False
        ''' on zero CO2 or when no moisture source exists for an hour.
        ''' </summary>
        Private Shared Function CalculateDPAValues_198(ByVal reportDPAs As ReportKeysAndDPAs, _
                    ByVal startIndex As Integer, ByVal endIndex As Integer, _
                    ByVal formulaID As String) As Boolean
            'component values needed to calc:  PMmgwcm, Fc, moisture, CO2%
            '19-8:  Er = (0.0624 * Cd) * (Fc * (100/((1 - Bws) * %CO2d)))

            Dim success As Boolean = True
            Dim validSample As Boolean
            Dim useDefaultCO2 As Boolean
            Dim suSdStatus As MATSStartupShutdownFlagType
            Dim decWork As TermiteDecimal
            Dim modcWork As TermiteDecimal
            Dim Cd As Decimal
            Dim Fc As Decimal
            Dim CO2d As Decimal
            Dim Bws As Decimal
            Dim Er As Decimal

            For Index As Integer = startIndex To endIndex

                If reportDPAs.IsOpHour(Index) = False Then
                    Continue For
                End If
                validSample = True

                'get PM (mg/sm3) value
                decWork = reportDPAs.dpaPMmgscm.GetValue_Decimal(Index)
                modcWork = reportDPAs.dpaPMMODC.GetValue_Decimal(Index)
                If decWork.IsNull OrElse modcWork.IsNull OrElse Not MODCFunctions.IsMODCQA(modcWork.Value) Then
                    validSample = False
                Else
                    Cd = decWork.Value
                End If

                'getFc value
                If validSample Then
                    decWork = reportDPAs.dpaFcFactor.GetValue_Decimal(Index)
                    If decWork.IsNull Then
                        validSample = False
                    Else
                        Fc = decWork.Value
                    End If
                End If

                'get CO2 (% db basis) value
                If validSample Then
                    decWork = reportDPAs.dpaCO2percent.GetValue_Decimal(Index)
                    modcWork = reportDPAs.dpaCO2MODC.GetValue_Decimal(Index)
                    If decWork.IsNull OrElse modcWork.IsNull OrElse Not MODCFunctions.IsMODCQA(modcWork.Value) Then
                        validSample = False
                    Else
                        CO2d = decWork.Value
                    End If
                End If

                If validSample Then
                    'have a replacement for CO2?
                    useDefaultCO2 = False
                    If [Enum].IsDefined(GetType(MATSStartupShutdownFlagType), reportDPAs.dpaUnitOpCode.GetValue(Index)) Then
                        suSdStatus = reportDPAs.dpaUnitOpCode.GetValue(Index)
                    Else
                        suSdStatus = MATSStartupShutdownFlagType.novalue
                    End If

                    If suSdStatus <> MATSStartupShutdownFlagType.novalue AndAlso reportDPAs.dpaCO2DiliuentCap IsNot Nothing AndAlso reportDPAs.dpaCO2DiliuentCap.GetValue(Index) IsNot Nothing Then
                        Dim defData As MonitoringDefaultData
                        defData = reportDPAs.dpaCO2DiliuentCap.GetValue(Index)
                        If CO2d < defData.DefaultValue Then
                            CO2d = defData.DefaultValue
                            useDefaultCO2 = True
                        End If
                    End If

                End If

                'get stack moisture value
                If validSample Then
                    ' Moisture is looked up after the CO2 cap, with the same priority as PM-2: the
                    ' "NFS" default for the hour first, then the measured series.
                    decWork = TermiteDecimal.Null
                    If reportDPAs.dicMoistureDefaultRates.ContainsKey("NFS") AndAlso _
                            reportDPAs.dicMoistureDefaultRates("NFS").GetValue(Index) IsNot Nothing Then
                        'get default value
                        decWork.Value = reportDPAs.dicMoistureDefaultRates("NFS").GetValue(Index).DefaultValue
                        modcWork.Value = 1D
                    Else
                        'get measured moisture value (= preferred value)
                        If reportDPAs.dpaMoisture IsNot Nothing Then
                            decWork = reportDPAs.dpaMoisture.GetValue_Decimal(Index)
                            modcWork = reportDPAs.dpaMoistureMODC.GetValue_Decimal(Index)
                        Else
                            success = False
                            validSample = False
                        End If
                    End If

                    If decWork.IsNull OrElse modcWork.IsNull OrElse Not MODCFunctions.IsMODCQA(modcWork.Value) Then
                        validSample = False
                    Else
                        Bws = decWork.Value / 100
                    End If
                End If


                ' The guard covers CO2 only; the (1 - Bws) factor is not checked for zero before
                ' the division.
                If validSample AndAlso CO2d = 0 Then
                    'can't divide by zero
                    RaiseMessage(SeverityLevel.Warning, "BEM-1044", "CO2 is zero, unable to calulate MATS PM emission rate using formula 19-8.", "TStamp=" & reportDPAs.dpaValue.TimestampForIndex(Index).ToString)
                    validSample = False
                    success = False
                End If

                If validSample = False Then
                    reportDPAs.dpaMODC.SetValue(Index, CType(MODCFunctions.MODCEnum.MATS_MissingInputInvalid38, Decimal))
                Else
                    ' Moisture is again a fraction here (percent / 100) when it reaches the
                    ' formula.
                    Er = Formula_19_8(Cd, Fc, CO2d, Bws)

                    Er = Decimal.Parse(Er.ToString("0.00E+0"), Globalization.NumberStyles.Float)
                    reportDPAs.dpaValue.SetValue(Index, Er)
                    If Not useDefaultCO2 Then
                        reportDPAs.dpaMODC.SetValue(Index, CType(MODCFunctions.MODCEnum.MATS_ValidCalculation36, Decimal))
                    Else
                        reportDPAs.dpaMODC.SetValue(Index, CType(MODCFunctions.MODCEnum.MATS_ValidSUSDCapCalculation37, Decimal))
                    End If
                End If

                reportDPAs.dpaFormulaID.SetValue(Index, formulaID)

            Next Index

            Return success
        End Function

#End Region

#Region " Report Setup "
        ''' <summary>
        ''' Holds the report keys and hourly series for one unit, stack or pipe. Setup fills them:
        ''' it looks up inputs in the hourly dictionary and creates the three output series (value,
        ''' MODC, formula ID) that the calculators write into by index.
        ''' </summary>
        Friend Class ReportKeysAndDPAs
            ''' <summary>
            ''' Keys are built in Setup from the plan's ORIS code, the unit ID and a parameter enum,
            ''' so each unit has its own set.
            ''' </summary>
            Public keyValue As String
            Public keyMODC As String
            Public keyFormulaID As String
            Public keyUnitTime As String
            Public keyUnitOpCode As String
            Public keyUnitLoad As String
            Public keyMATSLoad As String
            Public keyPMmgscm As String
            Public keyPMMODC As String
            Public keyFlow As String
            Public keyFlowMODC As String
            Public keyMoisture As String
            Public keyMoistureMODC As String
            Public keyCO2percent As String
            Public keyCO2MODC As String
            Public keyFcFactor As String

            ''' <summary>
            ''' Output series. In the data-prep step they are created and added to the shared
            ''' dictionary, so later steps find them under the same keys.
            ''' </summary>
            Public dpaValue As IDPANumeric
            Public dpaMODC As IDPANumeric
            Public dpaFormulaID As IDPA

            ''' <summary>
            ''' Input series read by index. Some stay Nothing when Setup finds they are not needed
            ''' for the formulas defined in the quarter.
            ''' </summary>
            Public dpaUnitTime As IDPANumeric
            Public dpaUnitOpCode As DPA(Of MATSStartupShutdownFlagType)
            Public dpaUnitLoad As IDPANumeric
            Public dpaMATSLoad As IDPANumeric
            Public dpaPMmgscm As IDPANumeric
            Public dpaPMMODC As IDPANumeric
            Public dpaFlow As IDPANumeric
            Public dpaFlowMODC As IDPANumeric
            Public dpaMoisture As IDPANumeric
            Public dpaMoistureMODC As IDPANumeric
            Public dpaCO2percent As IDPANumeric
            Public dpaCO2MODC As IDPANumeric
            Public dpaFcFactor As IDPANumeric

            'current moisture default, not specific fuel type
            Public dicMoistureDefaultRates As New Dictionary(Of String, DPA(Of MonitoringDefaultData))
            ''' <summary>
            ''' Per-hour diluent cap defaults, loaded only in the data-prep step and only when a
            ''' 19-6 or 19-7 lb/mmBtu formula exists. The 19-x calculators skip the cap when it is
            ''' Nothing.
            ''' </summary>
            Public dpaCO2DiliuentCap As DPA(Of MonitoringDefaultData)

            'convenience references
            Private mReportHourlyData As DPADictionary

            ''' <summary>
            ''' An hour counts as operating when its op time value is greater than zero; a zero op
            ''' time makes every calculator skip the hour.
            ''' </summary>
            Default Public ReadOnly Property IsOpHour(ByVal index As Integer) As Boolean
                Get
                    Dim val As Decimal
                    val = Me.dpaUnitTime.GetValue_Decimal(index).Value
                    Return (val > 0)
                End Get
            End Property
            ''' <summary>
            ''' Builds the keys and binds every series the calculators need. It raises one message
            ''' per missing input and carries on checking, so all gaps are reported in one pass.
            ''' Returns False if any required series is missing or the output series conflict with
            ''' the step.
            ''' </summary>
            Public Function Setup(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal firstDateInQuarter As Date, ByVal reportHourlyData As DPADictionary, ByVal stepNumber As KDShortStep) As Boolean
                Dim success As Boolean = True
                Dim LastDateInQuarter As Date
                Dim furnaceDiluentDefaultDataAvail As Boolean
                Dim needCO2All As Boolean
                Dim needMoistureAll As Boolean
                Dim needMoistureNoMeasured95 As Boolean
                Dim needCO2percent As Boolean

                LastDateInQuarter = GetLastDateTimeInQuarter(firstDateInQuarter)
                mReportHourlyData = reportHourlyData

                ' needCO2All is set when PM-1 or PM-2 is defined in the quarter, and it gates only
                ' the flow and flow MODC series.
                needCO2All = usp.IsFormulaDefined_(EquationCodeType.PM1, firstDateInQuarter, LastDateInQuarter) OrElse _
                                usp.IsFormulaDefined_(EquationCodeType.PM2, firstDateInQuarter, LastDateInQuarter)
                ' Moisture is needed only when PM-2 is defined in the quarter.
                needMoistureAll = usp.IsFormulaDefined_(EquationCodeType.PM2, firstDateInQuarter, LastDateInQuarter)
                ' When PM-2 is in use but no measured-moisture method covers the quarter, a
                ' moisture default has to stand in.
                needMoistureNoMeasured95 = needMoistureAll AndAlso Not usp.IsMonMethodDefined_(XmlMonPlan.MonMethodCategory.CEMMoisture_MeasuredValue, firstDateInQuarter, LastDateInQuarter)
                ' Missing measured-moisture series count as errors only when PM-2 is in use and a
                ' CEM or calculated CO2 method exists in the quarter.
                needCO2percent = needMoistureAll AndAlso (usp.IsMonMethodDefined_(XmlMonPlan.MonMethodCategory.CEMCO2, firstDateInQuarter, LastDateInQuarter) OrElse _
                                                            usp.IsMonMethodDefined_(XmlMonPlan.MonMethodCategory.Calc_CO2, firstDateInQuarter, LastDateInQuarter))

                ' CO2, CO2 MODC and Fc factor series, and the diluent cap, are bound only when a
                ' 19-6 or 19-7 lb/mmBtu formula is defined in the quarter.
                furnaceDiluentDefaultDataAvail = usp.IsFormulaDefined_(EquationCodeType.F1996_19_6, FormulaParameterCodeType.LBMMBTU, firstDateInQuarter, LastDateInQuarter) OrElse _
                        usp.IsFormulaDefined_(EquationCodeType.F1996_19_7, FormulaParameterCodeType.LBMMBTU, firstDateInQuarter, LastDateInQuarter)

                ' Every key combines the same ORIS code and unit ID with a different parameter, so
                ' outputs and inputs of one unit never collide with another unit's.
                keyUnitTime = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_Time, Nothing)
                keyUnitOpCode = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_MATSSUSDFlag, Nothing)
                keyUnitLoad = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_Load, Nothing)
                keyMATSLoad = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_MATSLoad, Nothing)
                keyPMmgscm = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.PMmgscm_Value, Nothing)
                keyPMMODC = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.PMmgscm_MODC, Nothing)
                keyFlow = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Flow_Value, Nothing)
                keyFlowMODC = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Flow_MODC, Nothing)
                keyMoisture = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Moisture_Value, Nothing)
                keyMoistureMODC = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Moisture_MODC, Nothing)
                keyCO2percent = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.CO2Conc_Value, Nothing)
                keyCO2MODC = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.CO2Conc_MODC, Nothing)
                keyFcFactor = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_FcFactor, Nothing)
                keyValue = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.MATS_PMRate_Value, Nothing)
                keyMODC = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.MATS_PMRate_MODC, Nothing)
                keyFormulaID = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.MATS_PMRate_FormulaID, Nothing)

                'make sure input data is available
                dpaUnitTime = TryCast(reportHourlyData.ItemOrNothing(keyUnitTime), IDPANumeric)
                ' Op time and op code are required whatever the formula, because every calculator
                ' checks the op hour.
                If dpaUnitTime Is Nothing Then
                    RaiseMessage(SeverityLevel.Error, "BEM-1009", "Unit/stack op time data is missing.  Can't prepare MATS PM emission rate data.", "Key=" & keyUnitTime)
                    success = False
                End If
                dpaUnitOpCode = TryCast(reportHourlyData.ItemOrNothing(keyUnitOpCode), DPA(Of MATSStartupShutdownFlagType))
                If dpaUnitOpCode Is Nothing Then
                    RaiseMessage(SeverityLevel.Error, "BEM-1010", "Unit/stack op status data is missing.  Can't prepare MATS PM emission rate data.", "Key=" & keyUnitOpCode)
                    success = False
                End If
                dpaUnitLoad = TryCast(reportHourlyData.ItemOrNothing(keyUnitLoad), IDPANumeric)
                dpaMATSLoad = TryCast(reportHourlyData.ItemOrNothing(keyMATSLoad), IDPANumeric)
                ' Both load series must be present, even though the calculators can fall back from
                ' MATS load to unit load hour by hour.
                If dpaUnitLoad Is Nothing OrElse dpaMATSLoad Is Nothing Then
                    RaiseMessage(SeverityLevel.Error, "BEM-1011", "Unit/stack load data is missing.  Can't prepare MATS PM emission rate data.", "Key=" & keyUnitLoad & "/" & keyMATSLoad)
                    success = False
                End If
                dpaPMmgscm = TryCast(reportHourlyData.ItemOrNothing(keyPMmgscm), IDPANumeric)
                If dpaPMmgscm Is Nothing Then
                    RaiseMessage(SeverityLevel.Error, "BEM-1012", "Unit/stack SO2 ppm data is missing.  Can't prepare MATS PM emission rate data.", "Key=" & keyPMmgscm)
                    success = False
                End If
                dpaPMMODC = TryCast(reportHourlyData.ItemOrNothing(keyPMMODC), IDPANumeric)
                If dpaPMMODC Is Nothing Then
                    RaiseMessage(SeverityLevel.Error, "BEM-1013", "Unit/stack SO2 MODC data is missing.  Can't prepare MATS PM emission rate data.", "Key=" & keyPMMODC)
                    success = False
                End If
                ' Flow is bound only for PM-1 and PM-2, the two equations that take Qh.
                If needCO2All Then
                    dpaFlow = TryCast(reportHourlyData.ItemOrNothing(keyFlow), IDPANumeric)
                    If dpaFlow Is Nothing Then
                        RaiseMessage(SeverityLevel.Error, "BEM-1014", "Unit/stack flow data is missing.  Can't prepare MATS PM emission rate data.", "Key=" & keyFlow)
                        success = False
                    End If
                    dpaFlowMODC = TryCast(reportHourlyData.ItemOrNothing(keyFlowMODC), IDPANumeric)
                    If dpaFlowMODC Is Nothing Then
                        RaiseMessage(SeverityLevel.Error, "BEM-1015", "Unit/stack flow MODC data is missing.  Can't prepare MATS PM emission rate data.", "Key=" & keyFlowMODC)
                        success = False
                    End If
                End If
                If needMoistureAll Then
                    dpaMoisture = TryCast(reportHourlyData.ItemOrNothing(keyMoisture), IDPANumeric)
                    dpaMoistureMODC = TryCast(reportHourlyData.ItemOrNothing(keyMoistureMODC), IDPANumeric)
                    ' Measured moisture series are bound whenever PM-2 is in use, but their
                    ' absence is an error only under needCO2percent; otherwise they may stay
                    ' Nothing and the default is relied on.
                    If needCO2percent Then
                        If dpaMoisture Is Nothing Then
                            RaiseMessage(SeverityLevel.Error, "BEM-1016", "Unit/stack moisture data is missing.  Can't prepare MATS PM emission rate data.", "Key=" & keyMoisture)
                            success = False
                        End If
                        If dpaMoistureMODC Is Nothing Then
                            RaiseMessage(SeverityLevel.Error, "BEM-1017", "Unit/stack moisture MODC data is missing.  Can't prepare MATS PM emission rate data.", "Key=" & keyMoistureMODC)
                            success = False
                        End If
                    End If
                    ' The default dictionary is replaced so only an "NFS" moisture default for the
                    ' quarter can be used. Having none in that case is an error.
                    If needMoistureNoMeasured95 Then
                        'make sure default does exist and is the correct type
                        dicMoistureDefaultRates = New Dictionary(Of String, DPA(Of MonitoringDefaultData))
                        If usp.IsMonitoringDefaultDefined_(XmlMonPlan.DefaultParameterCodeType.MOIST_ANNFS, "NFS", XmlMonPlan.DefaultPurposeCodeType.NoReplacementAvail, Nothing, firstDateInQuarter, LastDateInQuarter) Then
                            dicMoistureDefaultRates.Add("NFS", usp.GetMonitoringDefaultDPAForQuarter_(firstDateInQuarter, DefaultParameterCodeType.MOIST_ANNFS, "NFS", XmlMonPlan.DefaultPurposeCodeType.NoReplacementAvail, Nothing))
                        End If

                        If dicMoistureDefaultRates.Count = 0 Then
                            RaiseMessage(SeverityLevel.Error, "BEM-1018", "Software is not prepared to handle fuel specific default moistures.")
                            success = False
                        End If
                    End If
                End If
                If furnaceDiluentDefaultDataAvail Then
                    dpaCO2percent = TryCast(reportHourlyData.ItemOrNothing(keyCO2percent), IDPANumeric)
                    If dpaCO2percent Is Nothing Then
                        RaiseMessage(SeverityLevel.Error, "BEM-1019", "Unit/stack CO2 data is missing.  Can't prepare MATS PM emission rate data.", "Key=" & keyCO2percent)
                        success = False
                    End If
                    dpaCO2MODC = TryCast(reportHourlyData.ItemOrNothing(keyCO2MODC), IDPANumeric)
                    If dpaCO2MODC Is Nothing Then
                        RaiseMessage(SeverityLevel.Error, "BEM-1020", "Unit/stack CO2 MODC data is missing.  Can't prepare MATS PM emission rate data.", "Key=" & keyCO2MODC)
                        success = False
                    End If
                    dpaFcFactor = TryCast(reportHourlyData.ItemOrNothing(keyFcFactor), IDPANumeric)
                    If dpaFcFactor Is Nothing Then
                        RaiseMessage(SeverityLevel.Error, "BEM-1021", "Unit/stack Fc data is missing.  Can't prepare MATS PM emission rate data.", "Key=" & keyFcFactor)
                        success = False
                    End If
                    ' The diluent cap is loaded only in the data-prep step, where the 19-x
                    ' calculators run.
                    If stepNumber = KDShortStep.Step1_DataPrep Then
                        dpaCO2DiliuentCap = usp.GetMonitoringDefaultDPAForQuarter_(firstDateInQuarter, _
                                DefaultParameterCodeType.MAFLG_ORCOMASSEMIRATE_DILUENTCAP, "NFS", _
                                DefaultPurposeCodeType.UseAtAllTimes, Nothing)
                    End If
                End If

                'at this point, step 1 prepare data is ready to go
                'step 2 need the filled in prepared value and modc data
                'any other step doesn't want prepared data in place at time of setup
                dpaValue = TryCast(reportHourlyData.ItemOrNothing(keyValue), IDPANumeric)
                ' The record-prep step expects the value series to exist already. Any other step
                ' fails if it exists. Otherwise a new series is created, with its begin date taken
                ' from the unit load series, and added under keyValue.
                If stepNumber = KDShortStep.Step2_RecordPrep AndAlso dpaValue Is Nothing Then
                    RaiseMessage(SeverityLevel.Error, "BEM-1022", "Unit/stack MATS PM rate data is missing.  Can't prepare MATS PM emission rate data.", "Key=" & keyValue)
                    success = False
                ElseIf stepNumber <> KDShortStep.Step2_RecordPrep AndAlso dpaValue IsNot Nothing Then
                    RaiseMessage(SeverityLevel.Error, "BEM-1023", "Unit/stack MATS PM rate data has already been prepared.", "Key=" & keyValue)
                    success = False
                Else
                    ' Starting the output at the load series' begin date lines its indexes up with
                    ' the input series, so one index refers to the same hour in all of them.
                    dpaValue = New DPANumeric(Of TermiteDecimal)("BEM-1024", dpaUnitLoad.BeginDate, keyValue)
                    reportHourlyData.Add(keyValue, dpaValue)
                End If

                ' The MODC series follows the same existence rule as the value series.
                dpaMODC = TryCast(reportHourlyData.ItemOrNothing(keyMODC), IDPANumeric)
                If stepNumber = KDShortStep.Step2_RecordPrep AndAlso dpaMODC Is Nothing Then
                    RaiseMessage(SeverityLevel.Error, "BEM-1025", "Unit/stack MATS PM rate MODC data is missing.  Can't prepare MATS PM emission rate data.", "Key=" & keyMODC)
                    success = False
                ElseIf stepNumber <> KDShortStep.Step2_RecordPrep AndAlso dpaMODC IsNot Nothing Then
                    RaiseMessage(SeverityLevel.Error, "BEM-1026", "Unit/stack MATS PM rate MODC data has already been prepared.", "Key=" & keyMODC)
                    success = False
                Else
                    dpaMODC = New DPANumeric(Of TermiteDecimal)("BEM-1027", dpaUnitLoad.BeginDate, keyMODC)
                    reportHourlyData.Add(keyMODC, dpaMODC)
                End If

                ' The formula ID series follows the same rule and holds strings instead of
                ' numbers.
                dpaFormulaID = TryCast(reportHourlyData.ItemOrNothing(keyFormulaID), DPA(Of String))
                If stepNumber = KDShortStep.Step2_RecordPrep AndAlso dpaFormulaID Is Nothing Then
                    RaiseMessage(SeverityLevel.Error, "BEM-1028", "Unit/stack MATS PM rate formula data is missing.  Can't prepare MATS PM emission rate data.", "Key=" & keyFormulaID)
                    success = False
                ElseIf stepNumber <> KDShortStep.Step2_RecordPrep AndAlso dpaFormulaID IsNot Nothing Then
                    RaiseMessage(SeverityLevel.Error, "BEM-1045", "Unit/stack MATS PM rate formula data has already been prepared.", "Key=" & keyFormulaID)
                    success = False
                Else
                    dpaFormulaID = New DPA(Of String)("BEM-1029", dpaUnitLoad.BeginDate, keyFormulaID)
                    reportHourlyData.Add(keyFormulaID, dpaFormulaID)
                End If

                ' The created series are already in the dictionary even when success is False, so
                ' a repeated data-prep call for the same unit would report them as already
                ' prepared.
                Return success
            End Function
        End Class
#End Region

    End Class

End Namespace
