' Builds the hourly CO2 concentration report series (value, MODC, CID, MID, from-O2 flag, formula
' ID and PMA) for every unit, stack or pipe of a monitoring plan, reading raw hourly data and
' writing into a report DPA dictionary. Step 1 copies raw CID and MID, rounds measured VMC values
' and assigns first MODCs, with 99 marking hours left for substitution. When a primary bypass NOx
' system exists, step 1 runs a second time on the Sys2 keys. Step 2A replaces the value and MODC
' of hours flagged as from O2 with an F14A or F14B result. Step 2B either hands the series to the
' standard substitution routine with a new PMA series or turns unusable hours into MODC 46, and
' step 3 repeats that MODC 46 pass. ReportKeysAndDPAs.Setup refuses at step 1 any CO2 series
' already present, so step 1 must run first and once, and SaveNewReportDPAs adds only the series
' owned by the step that was set up.
Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.General.MODCFunctions
Imports Lantarel.Breeze.OfficialData
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Common.CedarAxBridge
Imports Lantarel.Common.General
Imports Lantarel.Breeze.DataImport
Imports Lantarel.Breeze.XmlQACert
Namespace Lantarel.Breeze.EmissionsMain.DataPrep

    Public Class CO2Conc

        ''' <summary>
        ''' The private constructor keeps the class from being instantiated; every member is Shared,
        ''' and state passes only through the arguments and the two nested helper classes.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Runs step 1 for each USP twice: once on the normal keys and once with usePBData True,
        ''' which reads the bypass raw VMC and CID and writes the Sys2 report keys. The combining
        ''' And, unlike AndAlso, evaluates both operands, so both passes and every later USP still
        ''' run after a failure, and the result is False if any pass failed.
        ''' </summary>
        Public Shared Function PrepareData1(ByVal mp As MonitoringPlan, ByVal firstDateInQuarter As Date, ByVal rawHourlyData As DPADictionary, ByVal reportHourlyData As DPADictionary) As Boolean
            Dim ok As Boolean = True
            Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateInQuarter(firstDateInQuarter)
            For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_
                ok = ok And PrepareData1_OneUSP(mp, usp, firstDateInQuarter, rawHourlyData, reportHourlyData, False)
                'BEM-1162
                MessageRaising.RaiseMessage(SeverityLevel.Debug, "BEM-1162", String.Format("Checking for '{0}' Primary Bypass CO2 concentration...", usp.ID_))
                ' The bypass pass returns early when no primary bypass NOx system exists at either
                ' end of the quarter, so a USP without one only gets the debug message above.
                ok = ok And PrepareData1_OneUSP(mp, usp, firstDateInQuarter, rawHourlyData, reportHourlyData, True)

            Next
            Return ok
        End Function

        ''' <summary>
        ''' Skips the USP when, over the quarter, CO2 concentration serves none of CO2 mass, heat
        ''' input or NOx rate. Otherwise it sets up the raw and report key sets and stops without
        ''' saving when no hour has operating time. After that it fills CID and MID, the measured
        ''' value and MODC, and the from-O2 defaults, then saves the new report series. Saving
        ''' happens only when both Setup calls succeeded; a later failure inside the fill routines
        ''' still leads to the save.
        ''' </summary>
        Private Shared Function PrepareData1_OneUSP(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal firstDateInQuarter As Date, ByVal rawHourlyData As DPADictionary, ByVal reportHourlyData As DPADictionary, ByVal usePBData As Boolean) As Boolean
            Dim ok As Boolean = True
            Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

            'BEM-1163
            If usePBData Then
                ' The bypass system is looked up at the first date and the last date-time of the
                ' quarter only, so it counts as present when it exists at either boundary.
                If Not ((usp.FindPrimaryBypassMonSystem_(SystemTypeCodeType.NOX, firstDateInQuarter) IsNot Nothing) OrElse
                        (usp.FindPrimaryBypassMonSystem_(SystemTypeCodeType.NOX, lastDateInQuarter) IsNot Nothing)) Then
                    MessageRaising.RaiseMessage(SeverityLevel.Debug, "BEM-1163", "Primary Bypass NOX rate system not defined.")
                    Return ok
                End If
            End If

            ' Usage here is evaluated for the whole quarter range; per-hour usage is consulted
            ' separately through usp.GetCO2Usage_ in the from-O2 and MODC 46 routines.
            Dim co2Usage As New CO2ConcUsage(usp, firstDateInQuarter, lastDateInQuarter)
            If co2Usage.IsUsedForCO2Mass OrElse co2Usage.IsUsedForHeatInput OrElse co2Usage.IsUsedForNOxRate Then
                Dim rawKD As New RawKeysAndDPAs
                Dim reportKD As New ReportKeysAndDPAs
                ' Both Setup calls always run because of And, so the missing-series errors of both
                ' are raised together before the result is checked.
                ok = ok And rawKD.Setup(mp, usp, firstDateInQuarter, rawHourlyData, usePBData)
                ok = ok And reportKD.Setup(mp, usp, firstDateInQuarter, reportHourlyData, KDStep.Step1_PreMDS, usePBData)
                If ok = True Then
                    ' A USP with no operating time in the quarter gets no CO2 report series at
                    ' all, and the step still reports success for it.
                    If reportKD.dpaUnitTime.IsAnyValueNonZero = False Then
                        Return ok
                    End If
                    ' CID and MID come first because the measured branch below reads the report
                    ' CID for like-kind detection and the report MID for the monitoring system of
                    ' each hour.
                    ok = ok And Prepare1_CIDAndMID(rawKD, reportKD, co2Usage)
                    ' Both branches can run for the same quarter when usage mixes measured and O2
                    ' hours; the measured branch creates Value, IsFromO2 and MODC, and the O2
                    ' branch then only creates what is still missing and marks the O2 hours.
                    If co2Usage.IsCO2ConcMeasured Then
                        ok = ok And Prepare1_ValueAndMODC(mp, usp, rawKD, reportKD)
                    End If
                    If co2Usage.IsCO2ConcFromO2Conc Then
                        ok = ok And Prepare1_InitializeValueAndMODCFromO2(mp, usp, rawKD, reportKD, co2Usage.IsCO2ConcFromO2ConcEntirePeriod)
                    End If
                    ' Adds the newly built CID, MID, Value, MODC and IsFromO2 series under the
                    ' report keys chosen in Setup, which are the Sys2 keys in the bypass pass.
                    reportKD.SaveNewReportDPAs()
                End If
            End If
            Return ok
        End Function

        ''' <summary>
        ''' Copies raw series into report series, each clone carrying the report key. CID is copied
        ''' only for a measured concentration, and MID only when CO2 feeds mass or heat input. When
        ''' CO2 serves NOx rate alone the report MID stays Nothing, and Prepare1_ValueAndMODC then
        ''' falls back to the raw NOx rate MID. Always returns True.
        ''' </summary>
        Private Shared Function Prepare1_CIDAndMID(ByVal rawKD As RawKeysAndDPAs, ByVal reportKD As ReportKeysAndDPAs, ByVal co2Usage As CO2ConcUsage) As Boolean
            'Output: Report CID and MID
            If co2Usage.IsCO2ConcMeasured Then
                reportKD.dpaCID = rawKD.dpaCID.Clone(reportKD.keyCID)
            End If
            If co2Usage.IsUsedForCO2Mass OrElse co2Usage.IsUsedForHeatInput Then
                reportKD.dpaMID = rawKD.dpaCO2MID.Clone(reportKD.keyMID)
            End If
            Return True
        End Function

        ''' <summary>
        ''' Builds the report value from the raw VMC series, marks every hour as measured in
        ''' IsFromO2 and creates an empty MODC series starting at the unit-time begin date. It then
        ''' picks the MID series that identifies the monitoring system per hour and lets
        ''' PrepareCO2CommonMODCs correct values and assign MODCs hour by hour.
        ''' </summary>
        Private Shared Function Prepare1_ValueAndMODC(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal rawKD As RawKeysAndDPAs, ByVal reportKD As ReportKeysAndDPAs) As Boolean
            Dim ok As Boolean = True
            'Output: Report Value & MODC

            'value
            'See BEM-0622
            reportKD.dpaValue = DirectCast(rawKD.dpaVMC.Clone(reportKD.keyValue), IDPANumeric)
            ' Rounding to one decimal happens before the MODC checks, so the negative-value and
            ' full-scale comparisons in PrepareCO2CommonMODCs see the rounded numbers.
            reportKD.dpaValue.RoundingDigits = 1
            reportKD.dpaValue.RoundAllValues()
            ' 0 marks an hour as measured; the from-O2 routine writes -1 for O2 hours, and step 2A
            ' reads the flag with Convert.ToBoolean, where 0 gives False and -1 gives True.
            reportKD.dpaIsFromO2 = New DPANumeric(Of Integer)("BEM-0508", reportKD.dpaUnitTime.BeginDate, reportKD.keyIsFromO2)
            reportKD.dpaIsFromO2.SetAllValues(0, False)

            'MODC
            reportKD.dpaMODC = New DPANumeric(Of Integer)("BEM-0509", reportKD.dpaUnitTime.BeginDate, reportKD.keyMODC)
            Dim mid As IDPA = reportKD.dpaMID
            If mid Is Nothing Then
                ' The report MID is Nothing when CO2 serves NOx rate only, so the NOx rate MID
                ' series stands in to find the monitoring system for each hour.
                mid = rawKD.dpaNOxRateMID
            End If
            ' With no MID series no hour can be mapped to a monitoring system, so the step fails
            ' before any MODC is written; the empty MODC series stays in reportKD and is still
            ' saved by the caller.
            If mid Is Nothing Then
                'BEM-0510
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0510", "Can't find MID data. Can't determine CO2 concentration MODC.", New String() {"Key=" & reportKD.dpaMODC.Key})
                Return False
            End If
            ok = ok And PrepareCO2CommonMODCs(mp, usp, rawKD.dpaVMC, rawKD.dpaVMC_OtherStack, reportKD.dpaValue, reportKD.dpaMODC, reportKD.dpaCID, mid, reportKD)
            Return ok
        End Function

        ''' <summary>
        ''' Walks every operating hour and assigns a MODC through an ordered chain in which a later
        ''' house may overwrite an earlier MODC: primary bypass, monitor code, system designation,
        ''' null value, like-kind CID, negative value, span. Counters collect the hours for each
        ''' outcome, and one summary message per outcome is raised after the loop. ok turns False
        ''' for bypass errors, down hours, unknown MID or system type and null values; like-kind and
        ''' negative hours only give debug messages.
        ''' </summary>
        Private Shared Function PrepareCO2CommonMODCs(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal dpaRawVMC As IDPANumeric, ByVal dpaRawVMCOtherStack As IDPANumeric, _
                                                      ByVal dpaValue As IDPANumeric, ByVal dpaMODC As IDPANumeric, ByVal dpaCID As IDPA, ByVal dpaMID As IDPA, ByVal reportKD As ReportKeysAndDPAs) As Boolean
            'INPUT: mid, cid, rawVmc
            'Output: Value & MODC

            Dim ok As Boolean = True
            'value MODC

            'Syntax: index used by RawValue and ReportValue are same (always at clock hour)
            Dim dpaMon As DPA(Of MonitoringSystemData) = usp.FindMonSystemsDPA_(DirectCast(dpaMID, DPA(Of String)))
            ' Counters start at zero and each first-occurrence date is taken only when its counter
            ' reaches 1, so the messages name the earliest affected hour in index order.
            ' invalidCid sums every hour that ends without a usable value.
            Dim downHoursCounter As Integer
            Dim firstModc99Date As Date
            Dim valueGreaterThanFsrCounter As Integer
            Dim nullDataInAllowedMDHCounter As Integer
            Dim firstDateOfNullDataInAllowedMDH As Date
            Dim unknownNoxSystemTypeCounter As Integer
            Dim invalidCid As Integer 'CID counter (missing data)
            Dim likeKindCounter As Integer
            Dim negativeValueCounter As Integer
            Dim unknownMidCounter As Integer 'MID counter
            ' Non-operating hours are skipped entirely, so their MODC keeps whatever the new
            ' series holds.
            For ndx As Integer = 0 To reportKD.dpaUnitTime.Count - 1
                If reportKD.IsOpHour(ndx) Then
                    Dim tstamp As Date = reportKD.dpaUnitTime.TimestampForIndex(ndx)
                    ' MODC stays Null for down, missing-code, unknown-MID, unknown-system and
                    ' null-value hours, and is stored as 99: later steps treat such an hour as
                    ' one that needs substituting, for example by setting MODC 46.
                    Dim modc As MODCFunctions.MODCEnum = MODCFunctions.MODCEnum.Null
                    Dim mc As MCFunctions.MCEnum = dpaRawVMC.GetMC(ndx)
                    ' When a primary bypass NOx system applies at this hour, a down monitor code
                    ' on this stack is covered by the other stack: MODC becomes PrimaryBypass when
                    ' the other stack is not down. If both are down, or the other stack's raw
                    ' series is absent, an error is raised for this hour and MODC stays Null. If
                    ' this stack is not down, the normal chain below decides.
                    If usp.FindPrimaryBypassMonSystem_(SystemTypeCodeType.NOX, tstamp) IsNot Nothing Then
                        If dpaRawVMCOtherStack Is Nothing Then
                            'BEM-1164
                            MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-1164", "NOx Primary Bypass monitoring system is defined, but raw data for 'other stack' is not available.", New String() {"Key=" & dpaRawVMC.Key})
                            ' Raised once for each operating hour that has a bypass system, since
                            ' the missing series is tested inside the hour loop.
                            ok = False
                        ElseIf MCFunctions.IsMonitorCodeDown(mc) Then
                            If MCFunctions.IsMonitorCodeDown(dpaRawVMCOtherStack.GetMC(ndx)) Then
                                'BEM-1165
                                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-1165", String.Format("NOx Primary Bypass monitoring system is defined, but data for both stacks is offline for {0:yyyy/MM/dd HH:mm}.", tstamp), New String() {"Key1=" & dpaRawVMC.Key, "Key2=" & dpaRawVMCOtherStack.Key})

                                ok = False
                            Else
                                ' The value of this hour is left as the rounded VMC of this stack;
                                ' only the MODC records that the other stack covers it.
                                modc = MODCFunctions.MODCEnum.PrimaryBypass
                            End If
                        End If
                    End If

                    ' Only hours not settled by the bypass check go through the houses below.
                    If modc = MODCFunctions.MODCEnum.Null Then
                        'value is decided in House 3 are missing data hour Monitor Code
                        If MCFunctions.IsMonitorCodeDown(mc) Then
                            ' A down monitor code counts both as a down hour, which makes the step
                            ' return False through BEM-0511, and as an invalid hour; the value is
                            ' not touched.
                            downHoursCounter += 1
                            If downHoursCounter = 1 Then
                                firstModc99Date = reportKD.dpaUnitTime.TimestampForIndex(ndx)
                            End If
                            invalidCid += 1
                        ElseIf Not MCFunctions.IsMonitorCodeGood(mc) Then
                            'Monitor code is missing or undefined.
                            invalidCid += 1

                        Else
                            Dim handled As Boolean = False
                            ' The system designation sets the MODC. PrimaryBackup and
                            ' RedundantBackup give PrimaryMonitorWithBackup; Primary,
                            ' BypassApproach and DefaultHiGas give Primary; BackupNonRedundant
                            ' keeps its own code. No system or a Null designation counts as an
                            ' unknown MID, and any other designation as an unknown system type;
                            ' both end the chain for this hour.
                            Dim ms As MonitoringSystemData = dpaMon.GetValue(ndx)
                            If ms Is Nothing OrElse ms.SystemDesignationCode = XmlMonPlan.SystemDesignationCodeType.Null Then
                                unknownMidCounter += 1
                                invalidCid += 1
                                handled = True
                            Else
                                Select Case ms.SystemDesignationCode
                                    Case XmlMonPlan.SystemDesignationCodeType.PrimaryBackup, XmlMonPlan.SystemDesignationCodeType.RedundantBackup
                                        modc = Lantarel.Breeze.General.MODCFunctions.MODCEnum.PrimaryMonitorWithBackup
                                    Case XmlMonPlan.SystemDesignationCodeType.Primary, XmlMonPlan.SystemDesignationCodeType.BypassApproach, XmlMonPlan.SystemDesignationCodeType.DefaultHiGas
                                        modc = Lantarel.Breeze.General.MODCFunctions.MODCEnum.Primary
                                    Case XmlMonPlan.SystemDesignationCodeType.BackupNonRedundant
                                        modc = Lantarel.Breeze.General.MODCFunctions.MODCEnum.BackupNonRedundant
                                    Case Else
                                        unknownNoxSystemTypeCounter += 1
                                        invalidCid += 1
                                        handled = True
                                End Select
                            End If
                            If Not handled Then
                                ' A Null value with a good monitor code and a known system is
                                ' counted for BEM-0516, which makes the step fail, and handled
                                ' stops the like-kind, negative and span houses for this hour.
                                If dpaValue.GetValue_Decimal(ndx).IsNull = True Then
                                    'value is dealed in house 4
                                    'BEM-0610
                                    nullDataInAllowedMDHCounter += 1
                                    If nullDataInAllowedMDHCounter = 1 Then
                                        firstDateOfNullDataInAllowedMDH = reportKD.dpaUnitTime.TimestampForIndex(ndx)
                                    End If
                                    invalidCid += 1
                                    handled = True
                                End If
                            End If


                            If handled = False Then
                                'mdc dealed in house 5
                                Dim cidValue As String = CStr(dpaCID.GetValue(ndx))
                                'BEM-0513
                                If Not String.IsNullOrEmpty(cidValue) AndAlso cidValue.StartsWith("LK") Then
                                    likeKindCounter += 1
                                    modc = Lantarel.Breeze.General.MODCFunctions.MODCEnum.UseLikeKindCEMResults
                                End If
                            End If

                            If handled = False Then
                                'overright value if the value of VMC (plus any adder) is negative.
                                'BEM-0954
                                If dpaValue.GetValue_Decimal(ndx).Value < 0 Then
                                    negativeValueCounter += 1
                                    dpaValue.SetValue(ndx, Decimal.Zero)
                                    modc = Lantarel.Breeze.General.MODCFunctions.MODCEnum.NegativeValue
                                End If
                            End If

                            If handled = False Then
                                'only house 6 and 7 change the value decided in house 5
                                'BEM-0529
                                'Get Span Value for Monitor Code 35 & 36
                                Dim fsr As TermiteDecimal = TermiteDecimal.Null
                                ' Only the high-scale span series is read. With no span for the
                                ' hour, or a Null or zero full-scale range, the over-range test
                                ' below is skipped.
                                Dim span As MonitoringSpanData = reportKD.dpaMonSpanCO2H.GetValue(ndx)
                                If span IsNot Nothing Then
                                    fsr = span.FullScaleRange_
                                End If
                                ' Span test monitor codes give UseSpan without changing the value.
                                ' Otherwise a value above the high full-scale range is replaced by
                                ' twice that range: FSR 10.0 and value 12.3 give 20.0 with MODC
                                ' UseSpan. A value equal to the FSR is left alone.
                                If mc = MCFunctions.MCEnum.Span21TestPassFailAdjustmentInProgress OrElse mc = MCFunctions.MCEnum.Span22TestPassFailAdjustmentNotInProgress Then
                                    modc = Lantarel.Breeze.General.MODCFunctions.MODCEnum.UseSpan
                                Else
                                    'check if value is exceeded span value
                                    If Not fsr.IsNullOrZero AndAlso dpaValue.GetValue_Decimal(ndx).Value > fsr.Value Then
                                        dpaValue.SetValue(ndx, fsr.Value * 2)
                                        modc = Lantarel.Breeze.General.MODCFunctions.MODCEnum.UseSpan
                                    End If
                                End If
                            End If
                        End If
                    End If

                    'Set MODC
                    dpaMODC.SetValue(ndx, If(modc = MODCFunctions.MODCEnum.Null, MODCFunctions.MODCEnum.Invalid99, modc))
                End If
            Next

            'check Co2MODCs for MDC99
            If downHoursCounter > 0 Then
                'BEM-0511
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0511", String.Format("CO2 monitor code is down for {0} hours, but the unit/stack operating time is > 0. Data will be substituted for these hours. First occurrence at {1}.", downHoursCounter, firstModc99Date), New String() {"Key=" & dpaRawVMC.Key})
                ' Down hours are reported at warning level, yet they still make the step return
                ' False.
                ok = False
            End If

            'BEM-0512

            'report error message if number of DataSubstHours is > 0 - house 3
            If invalidCid > 0 Then
                'Might need to disable this message
                'We don't have to setup the following error message for ScrubberBypassDuctCO2Value - house 2
                'because we already have the same error message for VMC. If CID has problem and VMC is ok, the final CO2 value should be
                'ScrubberBypassDuctCO2Value.  Users will have CO2 value when they have the following error
                MessageRaising.RaiseMessage(SeverityLevel.Debug, "BEM-0512", String.Format("CO2 data is invalid for {0} hours. Data will be substituted for these hours.", invalidCid), New String() {"Key=" & dpaValue.Key})
            End If

            'report error message if co2value is negative - house 5, 2, 0954
            If negativeValueCounter > 0 Then
                'Might need to disable this message
                'We don't have to setup the following error message for ScrubberBypassDuctCO2Value
                'Users will have CO2 value when they have the following error.
                MessageRaising.RaiseMessage(SeverityLevel.Debug, "BEM-0954", String.Format("CO2 data data is less than 0 for {0} hours. Negative values have been replaced with zero (using MODC 21).", negativeValueCounter), New String() {"Key=" & dpaValue.Key})
            End If

            'BEM-0513
            If likeKindCounter > 0 Then
                ' Like-kind hours are informational only: the message is debug level and ok is not
                ' changed, as with the negative-value count above.
                MessageRaising.RaiseMessage(SeverityLevel.Debug, "BEM-0513", String.Format("CO2 data for {0} hours is from a like-kind analyzer.", likeKindCounter), New String() {"Key=" & dpaCID.Key})
            End If

            'BEM-0514
            If unknownMidCounter > 0 Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0514", String.Format("CO2 MID is not defined in the monitoring plan for {0} hours. Data will be substituted for these hours.", unknownMidCounter), New String() {"Key=" & dpaMID.Key})
                ' Unknown-MID and unknown-system hours both make the step fail, even though their
                ' hours are already left for substitution.
                ok = False
            End If

            'BEM-0515
            If unknownNoxSystemTypeCounter > 0 Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0515", String.Format("CO2 monitoring system type is unknown for {0} hours. Data will be substituted for these hours.", unknownNoxSystemTypeCounter), New String() {"Key=" & dpaMID.Key})
                ok = False
            End If

            'BEM-0516
            'check if any hours is_null_data_in_allowed_mdh or not
            If nullDataInAllowedMDHCounter > 0 Then
                'BEM-0610
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0516", String.Format("CO2 is Null for {0} hours, but the monitor code is valid. Data will be substituted for these hours. First occurrence at {1}.", nullDataInAllowedMDHCounter, firstDateOfNullDataInAllowedMDH), New String() {"Key=" & dpaRawVMC.Key})
                ok = False
            End If
            ' ok is False when any hour raised a bypass error or any down, unknown-MID,
            ' unknown-system or null-value hour was counted.
            Return ok
        End Function

        ''' <summary>
        ''' Prepares the step 1 series for hours whose CO2 is computed from O2 in step 2A. It
        ''' creates any of Value, IsFromO2, MID and MODC that the measured path did not create, and
        ''' sets IsFromO2 to -1 either for every index or for each operating hour whose own CO2
        ''' usage is from O2. Values and MODCs are not filled here; step 2A writes them for the
        ''' flagged hours. Always returns True.
        ''' </summary>
        Private Shared Function Prepare1_InitializeValueAndMODCFromO2(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal rawKD As RawKeysAndDPAs, ByVal reportKD As ReportKeysAndDPAs, ByVal isCO2ConcFromO2ConcEntirePeriod As Boolean) As Boolean
            Dim ok As Boolean = True

            'Ensure that a value DPA exists
            If reportKD.dpaValue Is Nothing Then
                'BEM-0955
                reportKD.dpaValue = New DPANumeric(Of TermiteDecimal)("BEM-0955", reportKD.dpaUnitTime.BeginDate, reportKD.keyValue)
                reportKD.dpaValue.RoundingDigits = 1
                ' A new value series starts all Null with one rounding digit, matching what the
                ' measured path uses, so hours never computed from O2 stay Null.
                reportKD.dpaValue.SetAllValues(TermiteDecimal.Null, False)
            End If

            'Ensure that a IsFromO2 DPA exists
            If reportKD.dpaIsFromO2 Is Nothing Then
                'BEM-0956
                reportKD.dpaIsFromO2 = New DPANumeric(Of Integer)("BEM-0956", reportKD.dpaUnitTime.BeginDate, reportKD.keyIsFromO2)
            End If

            'Set "isFromO2" flag for hours where CO2 is is calculated from O2
            If isCO2ConcFromO2ConcEntirePeriod = True Then
                'Special case of F14A, in which the value during the entire year is from O2
                reportKD.dpaIsFromO2.SetAllValues(-1, False)
            Else
                With reportKD
                    For ndx As Integer = 0 To .dpaUnitTime.Count - 1
                        If .IsOpHour(ndx) = True Then
                            Dim tstamp As Date = .dpaUnitTime.TimestampForIndex(ndx)
                            ' Per-hour usage lets one quarter mix measured and O2 hours; only
                            ' hours that report usage from O2 get -1, and the others keep the 0
                            ' written by the measured path when it ran.
                            If usp.GetCO2Usage_(tstamp).IsCO2ConcFromO2Conc Then
                                .dpaIsFromO2.SetValue(tstamp, -1)
                            End If
                        End If
                    Next
                End With
            End If

            'Ensure that a MID DPA exists (the bypass pass may have no raw MID)
            If reportKD.dpaMID Is Nothing AndAlso rawKD.dpaCO2MID IsNot Nothing Then
                ' Step 2A writes the MID of each O2 hour into this series; when no raw CO2 MID
                ' exists the report MID stays Nothing.
                reportKD.dpaMID = rawKD.dpaCO2MID.Clone(reportKD.keyMID)
            End If

            'Ensure that a MODC DPA exists
            If reportKD.dpaMODC Is Nothing Then
                'BEM-0957
                reportKD.dpaMODC = New DPANumeric(Of Integer)("BEM-0957", reportKD.dpaUnitTime.BeginDate, reportKD.keyMODC)
            End If

            Return ok
        End Function

        ''' <summary>
        ''' Runs step 2A for each USP; And keeps processing later USPs after a failure and the
        ''' result is False if any failed.
        ''' </summary>
        Public Shared Function PrepareData2A(ByVal mp As MonitoringPlan, ByVal firstDateInQuarter As Date, ByVal rawHourlyData As DPADictionary, ByVal reportHourlyData As DPADictionary, ByVal history As HistoryData) As Boolean
            Dim ok As Boolean = True
            For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_
                ok = ok And PrepareData2A_OneUSP(mp, usp, firstDateInQuarter, rawHourlyData, reportHourlyData, history)
            Next
            Return ok
        End Function

        ''' <summary>
        ''' Only USPs whose CO2 concentration comes from O2 during the quarter are processed. A
        ''' primary bypass NOx system at either quarter boundary stops the USP with an error, so
        ''' only the normal keys are used. Setup at Step2_MDS loads the series saved by step 1
        ''' without the step 1 duplicate checks, and the final save adds only the formula ID and PMA
        ''' series.
        ''' </summary>
        Private Shared Function PrepareData2A_OneUSP(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal firstDateInQuarter As Date, ByVal rawHourlyData As DPADictionary, ByVal reportHourlyData As DPADictionary, ByVal history As HistoryData) As Boolean
            Dim ok As Boolean = True
            Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)
            Dim co2Usage As New CO2ConcUsage(usp, firstDateInQuarter, lastDateInQuarter)
            If co2Usage.IsCO2ConcFromO2Conc Then
                If (usp.FindPrimaryBypassMonSystem_(SystemTypeCodeType.NOX, firstDateInQuarter) IsNot Nothing) OrElse
                    (usp.FindPrimaryBypassMonSystem_(SystemTypeCodeType.NOX, lastDateInQuarter) IsNot Nothing) Then
                    'BEM-1166
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-1166", "Primary Bypass NOX rate system is defined, and CO2 is calculated from O2. The software is not prepared to handle this combination.")
                    Return False
                End If
                Dim rawKD As New RawKeysAndDPAs
                Dim reportKD As New ReportKeysAndDPAs
                ok = ok And rawKD.Setup(mp, usp, firstDateInQuarter, rawHourlyData, False)
                ok = ok And reportKD.Setup(mp, usp, firstDateInQuarter, reportHourlyData, KDStep.Step2_MDS, False)
                If ok = True Then
                    If reportKD.dpaUnitTime.IsAnyValueNonZero = False Then
                        Return ok
                    End If
                    ok = ok And Prepare2CO2ConcFromO2(mp, usp, firstDateInQuarter, rawKD, reportKD)

                    reportKD.SaveNewReportDPAs()
                End If
            End If
            Return ok
        End Function

#Region "Prepare2_CO2ConcFromO2"
        ''' <summary>
        ''' Computes the CO2 concentration for each operating hour flagged in IsFromO2, using F14A
        ''' when the plan defines it for the hour and otherwise F14B. Value and MODC start as Null
        ''' and 99 and are overwritten only when the formula inputs are usable. The hour's MID comes
        ''' from the raw CO2 MID, and the formula ID is recorded whenever a formula was found. A
        ''' fresh formula ID series is created for each call, and rounding is applied once after the
        ''' loop.
        ''' </summary>
        Private Shared Function Prepare2CO2ConcFromO2(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal firstDateInQuarter As Date, ByVal rawKD As RawKeysAndDPAs, ByVal reportKD As ReportKeysAndDPAs) As Boolean
            Dim ok As Boolean = True
            Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)
            ' Each flag is passed to its input check as isOkToRaiseMsgs and is cleared after the
            ' first passing check, so warnings for missing input series are raised only while no
            ' check of that formula has passed.
            Dim giveWarningOnFDFactor As Boolean = True
            Dim giveWarningOnFWFactor As Boolean = True

            'value * MODC
            Dim unchangedHourCounter As Integer
            Dim negativeValueCounter As Integer
            With reportKD
                .dpaFormulaID = New DPA(Of String)("BEM-0958", .dpaUnitTime.BeginDate, .keyFormulaID)
                For ndx As Integer = 0 To .dpaUnitTime.Count - 1
                    ' Hours measured directly have flag 0 and are skipped, so their step 1 value
                    ' and MODC stand unchanged.
                    If .IsOpHour(ndx) AndAlso Convert.ToBoolean(.dpaIsFromO2.GetValue_Decimal(ndx).Value) Then
                        Dim tstamp As Date = .dpaUnitTime.TimestampForIndex(ndx)
                        Dim value As TermiteDecimal = TermiteDecimal.Null
                        Dim modc As MODCFunctions.MODCEnum = MODCFunctions.MODCEnum.Invalid99
                        Dim handled As Boolean = False
                        ' F14A takes precedence; F14B is looked up only when no F14A formula
                        ' applies at this timestamp.
                        Dim f As MonitoringFormulaData = usp.FindFormula_(EquationCodeType.F14A, tstamp)
                        If f Is Nothing Then
                            f = usp.FindFormula_(EquationCodeType.F14B, tstamp)
                        End If
                        ' With no formula, the hour keeps a Null value and MODC 99 and gets no
                        ' formula ID. A warning is raised for each such hour.
                        If f Is Nothing OrElse f.FormulaCode = EquationCodeType.Null Then
                            'BEM-0959
                            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0959", String.Format("Can't calculate CO2 concentration for {0}. No CO2 concentration formula is defined in the monitoring plan for this hour. CO2 concentration will be substituted for this hour.", tstamp), New String() {"Key=" & .dpaValue.Key})
                            ok = False
                            handled = True
                        ElseIf f.FormulaCode = EquationCodeType.F14A Then
                            If Prepare2CO2ConcFromO2_CheckDVAsForF14A(reportKD, giveWarningOnFDFactor) = True Then
                                giveWarningOnFDFactor = False
                                'value = 100  *  (Fc/Fd)  *  (20.9 - %O2d) / 20.9
                                Dim o2DryValue As TermiteDecimal = .dpaO2DryValue.GetValue_Decimal(ndx).Value
                                ' A computed hour takes the O2 dry MODC as its CO2 MODC, so the
                                ' availability of the O2 data decides the CO2 code.
                                Dim o2DryMODC As MODCFunctions.MODCEnum = Convert.ToInt32(.dpaO2DryMODC.GetValue_Decimal(ndx).Value)
                                Dim fFactor As TermiteDecimal = .dpaFFactor.GetValue_Decimal(ndx).Value
                                Dim fcFactor As TermiteDecimal = .dpaFcFactor.GetValue_Decimal(ndx).Value
                                ' Value stays Null and MODC 99 unless the O2 MODC is available and
                                ' both factors are non-zero. That leaves the hour for substitution
                                ' and counts it under BEM-0960.
                                If MODCFunctions.IsMODCAvailable(o2DryMODC) AndAlso Not fFactor.IsNullOrZero AndAlso Not fcFactor.IsNullOrZero Then
                                    ' Worked example: Fc 1800, Fd-factor 9000 and O2 dry 5.0 give
                                    ' 100 × 0.2 × (15.9 / 20.9) ≈ 15.22, which RoundAllValues
                                    ' later brings to the series' rounding digits.
                                    value.Value = 100 * (fcFactor.ValueOrZero / fFactor.ValueOrZero) * ((20.9D - o2DryValue.ValueOrZero) / 20.9D)
                                    modc = o2DryMODC
                                End If
                            End If

                        ElseIf f.FormulaCode = EquationCodeType.F14B Then
                            If Prepare2CO2ConcFromO2_CheckDVAsForF14B(reportKD, giveWarningOnFWFactor) = True Then
                                giveWarningOnFWFactor = False
                                'value = 100/20.9 * Fc / Fw * (20.9 - (20.9 * (100 - %B) / 100) - %O2w)
                                Dim o2WetValue As TermiteDecimal = .dpaO2WetValue.GetValue_Decimal(ndx).Value
                                Dim o2WetMODC As MODCFunctions.MODCEnum = Convert.ToInt32(.dpaO2WetMODC.GetValue_Decimal(ndx).Value)
                                Dim moistureValue As TermiteDecimal = .dpaMoistureValue.GetValue_Decimal(ndx).Value
                                Dim moistureMODC As MODCFunctions.MODCEnum = Convert.ToInt32(.dpaMoistureMODC.GetValue_Decimal(ndx).Value)
                                Dim fFactor As TermiteDecimal = .dpaFFactor.GetValue_Decimal(ndx).Value
                                Dim fcFactor As TermiteDecimal = .dpaFcFactor.GetValue_Decimal(ndx).Value
                                If MODCFunctions.IsMODCAvailable(o2WetMODC) AndAlso MODCFunctions.IsMODCAvailable(moistureMODC) AndAlso Not fFactor.IsNullOrZero AndAlso Not fcFactor.IsNullOrZero Then
                                    ' Worked example: factor ratio 0.2, moisture 10 and O2 wet 4.5
                                    ' give 20.9 × 0.9 − 4.5 = 14.31, and 100 / 20.9 × 0.2 × 14.31
                                    ' ≈ 13.69. Both the O2 wet and the moisture MODC must be
                                    ' available, and the O2 wet MODC becomes the CO2 MODC.
                                    value.Value = 100 / 20.9D * (fcFactor.ValueOrZero / fFactor.ValueOrZero) * (20.9D * ((100 - moistureValue.ValueOrZero) / 100) - o2WetValue.ValueOrZero)
                                    modc = o2WetMODC
                                End If
                            End If
                        End If

                        'house3
                        If Lantarel.Breeze.General.MODCFunctions.IsMODCAvailable(modc) AndAlso value.Value < 0 Then
                            ' The check runs only when the MODC counts as available, as for a
                            ' computed hour that took its O2 MODC; a negative result such as -0.4
                            ' becomes 0 with MODC NegativeValue.
                            negativeValueCounter += 1
                            value.Value = 0
                            modc = MODCFunctions.MODCEnum.NegativeValue
                        End If
                        'MID
                        .dpaMID.SetValue(ndx, rawKD.dpaCO2MID.GetValue(ndx))

                        'set value
                        If Not handled Then
                            ' handled is True only when no formula was found, so an hour whose
                            ' inputs were missing or unusable still records the formula ID.
                            .dpaFormulaID.SetValue(ndx, f.FormulaID)
                        End If
                        ' The value is written even when Null, which replaces any value step 1
                        ' left for this hour.
                        .dpaValue.SetValue(ndx, value)
                        'modc
                        .dpaMODC.SetValue(ndx, modc)
                        If modc = MODCFunctions.MODCEnum.Invalid99 Then
                            ' Counts every hour left at 99, whether the formula was missing, its
                            ' input series were missing, or an input MODC or factor was unusable.
                            unchangedHourCounter += 1
                        End If
                    End If
                Next
                .dpaValue.RoundAllValues()
            End With
            If unchangedHourCounter > 0 Then
                ' The invalid-hour total is a debug message; the hours themselves are left for the
                ' substitution in step 2B.
                MessageRaising.RaiseMessage(SeverityLevel.Debug, "BEM-0960", String.Format("CO2 concentration data is invalid for {0} hours. Data will be substituted for these hours.", unchangedHourCounter), New String() {"Key=" & reportKD.dpaValue.Key})
            End If
            If negativeValueCounter > 0 Then
                'Might need to disable this message
                'We don't have to setup the following error message for ScrubberBypassDuctCO2Value
                'Users will have CO2 value when they have the following error.
                MessageRaising.RaiseMessage(SeverityLevel.Debug, "BEM-0961", String.Format("CO2 data data is less than 0 for {0} hours. Negative values have been replaced with zero (using MODC 21).", negativeValueCounter), New String() {"Key=" & reportKD.dpaValue.Key})
            End If
            Return ok
        End Function

        ''' <summary>
        ''' Checks that Setup found the O2 dry value and MODC series and the two factor series.
        ''' Every series is checked even after one is missing, so a single call reports all of them;
        ''' each missing series makes the check fail, with a warning only when isOkToRaiseMsgs is
        ''' True.
        ''' </summary>
        Private Shared Function Prepare2CO2ConcFromO2_CheckDVAsForF14A(ByVal reportKD As ReportKeysAndDPAs, ByVal isOkToRaiseMsgs As Boolean) As Boolean
            Dim ok As Boolean = True

            'BEM-0962 'dpaO2DryValue
            If reportKD.dpaO2DryValue Is Nothing Then
                If isOkToRaiseMsgs Then
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0962", "Can't calculate CO2 concentration. O2 dry concentration data is missing.", New String() {"Key=" & reportKD.keyO2DryValue})
                End If
                ok = False
            End If
            'BEM-0963 'dpaO2DryMODC()
            If reportKD.dpaO2DryMODC Is Nothing Then
                If isOkToRaiseMsgs Then
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0963", "Can't calculate CO2 concentration. O2 dry MODC data is missing.", New String() {"Key=" & reportKD.keyO2DryMODC})
                End If
                ok = False
            End If

            'BEM-0964 'dpaFFactor
            If reportKD.dpaFFactor Is Nothing Then
                If isOkToRaiseMsgs Then
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0964", "Can't calculate CO2 concentration. Fd-factor data is missing.", New String() {"Key=" & reportKD.keyFFactor})
                End If
                ok = False
            End If

            'BEM-0965 'dpaFcFactor
            If reportKD.dpaFcFactor Is Nothing Then
                If isOkToRaiseMsgs Then
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0965", "Can't calculate CO2 concentration. Fc-factor data is missing.", New String() {"Key=" & reportKD.keyFcFactor})
                End If
                ok = False
            End If

            Return ok
        End Function

        ''' <summary>
        ''' Same pattern for F14B, covering six series: O2 wet value and MODC, moisture value and
        ''' MODC, and the two factors. The check fails when any is missing, and warnings are raised
        ''' only when isOkToRaiseMsgs is True.
        ''' </summary>
        Private Shared Function Prepare2CO2ConcFromO2_CheckDVAsForF14B(ByVal reportKD As ReportKeysAndDPAs, ByVal isOkToRaiseMsgs As Boolean) As Boolean
            Dim ok As Boolean = True

            'BEM-0966 dpaO2WetValue
            If reportKD.dpaO2WetValue Is Nothing Then
                If isOkToRaiseMsgs Then
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0966", "Can't calculate CO2 concentration. O2 wet concentration data is missing.", New String() {"Key=" & reportKD.keyO2WetValue})
                End If
                ok = False
            End If

            'BEM-0967 dpaO2WetMODC
            If reportKD.dpaO2WetMODC Is Nothing Then
                If isOkToRaiseMsgs Then
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0967", "Can't calculate CO2 concentration. O2 wet MODC data is missing.", New String() {"Key=" & reportKD.keyO2WetMODC})
                End If
                ok = False
            End If

            'BEM-0968 dpaMoistureValue
            If reportKD.dpaMoistureValue Is Nothing Then
                If isOkToRaiseMsgs Then
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0968", "Can't calculate CO2 concentration. Moisture concentration data is missing.", New String() {"Key=" & reportKD.keyMoistureValue})
                End If
                ok = False
            End If

            'BEM-0969 dpaMoistureMODC
            If reportKD.dpaMoistureMODC Is Nothing Then
                If isOkToRaiseMsgs Then
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0969", "Can't calculate CO2 concentration. Moisture MODC data is missing.", New String() {"Key=" & reportKD.keyMoistureMODC})
                End If
                ok = False
            End If

            'BEM-0970: 'dpaFFactor
            If reportKD.dpaFFactor Is Nothing Then
                If isOkToRaiseMsgs Then
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0970", "Can't calculate CO2 concentration. Fd-factor data is missing.", New String() {"Key=" & reportKD.keyFFactor})
                End If
                ok = False
            End If

            'BEM-0971: 'dpaFcFactor
            If reportKD.dpaFcFactor Is Nothing Then
                If isOkToRaiseMsgs Then
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0971", "Can't calculate CO2 concentration. Fc-factor data is missing.", New String() {"Key=" & reportKD.keyFcFactor})
                End If
                ok = False
            End If

            Return ok
        End Function
#End Region

        ''' <summary>
        ''' Runs step 2B for each USP; And keeps processing later USPs after a failure, and history
        ''' is handed to each per-USP call.
        ''' </summary>
        Public Shared Function PrepareData2B(ByVal mp As MonitoringPlan, ByVal firstDateInQuarter As Date, ByVal reportHourlyData As DPADictionary, ByVal history As HistoryData) As Boolean
            Dim ok As Boolean = True
            For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_
                ok = ok And PrepareData2B_OneUSP(mp, usp, firstDateInQuarter, reportHourlyData, history)
            Next
            Return ok
        End Function

        ''' <summary>
        ''' Creates a new PMA series for every USP with operating time. Where CO2 feeds mass or heat
        ''' input, PMA and substitution are done by Prepare2PMAAndSubstituteData. Otherwise, if step
        ''' 1 produced a MODC series, hours are checked for MODC 46. The save at Step2_MDS adds the
        ''' PMA series, even when the MODC 46 branch leaves it untouched, and the formula ID series
        ''' if its key is not yet in the dictionary.
        ''' </summary>
        Private Shared Function PrepareData2B_OneUSP(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal firstDateInQuarter As Date, ByVal reportHourlyData As DPADictionary, ByVal history As HistoryData) As Boolean
            Dim ok As Boolean = True
            Dim lastDateTimeInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)
            Dim co2Usage As New CO2ConcUsage(usp, firstDateInQuarter, lastDateTimeInQuarter)
            Dim isUsedForMassOrHeatInput As Boolean = co2Usage.IsUsedForCO2Mass OrElse co2Usage.IsUsedForHeatInput
            Dim reportKD As New ReportKeysAndDPAs
            ok = ok And reportKD.Setup(mp, usp, firstDateInQuarter, reportHourlyData, KDStep.Step2_MDS, False)
            If ok = True Then
                If reportKD.dpaUnitTime.IsAnyValueNonZero = False Then
                    Return ok
                End If
                ' Setup at Step2_MDS fails when a PMA series already exists, so this series is
                ' always new and step 2B can succeed only once per USP.
                reportKD.dpaPMA = New DPANumeric(Of TermiteDecimal)("BEM-0517", reportKD.dpaUnitTime.BeginDate, reportKD.keyPMA)
                reportKD.dpaPMA.RoundingDigits = 1
                If isUsedForMassOrHeatInput Then
                    ok = ok And Prepare2PMAAndSubstituteData(mp, usp, reportKD, history)
                ElseIf reportKD.dpaMODC IsNot Nothing Then
                    ok = ok And Prepare2AssignMODC46ForMissingDataHours(mp, usp, reportHourlyData, reportKD, reportKD.dpaMODC, reportKD.dpaValue)
                End If
                reportKD.SaveNewReportDPAs()
            End If
            Return ok
        End Function

#Region "Prepare2_CO2ConcSubstitute"
        ''' <summary>
        ''' Chooses how to substitute CO2 concentration for hours left at MODC 99. It finds the
        ''' first operating hour with MODC 99, reads the MDP start date and selects the CEM methods
        ''' for CO2 and heat input that overlap from that hour to the quarter end. From those it
        ''' derives one substitute data code. Only STANDARD75ROUTINES leads to
        ''' DataSubst.PreparePMAAndSubstituteData_CO2_Standard75, which receives the unit-time, PMA,
        ''' value and MODC series and the history; any other code is an error.
        ''' </summary>
        Private Shared Function Prepare2PMAAndSubstituteData(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal reportKD As ReportKeysAndDPAs, ByVal history As HistoryData) As Boolean
            Dim ok As Boolean = True
            'Get quarter first date
            Dim qBeginDate As Date = reportKD.dpaUnitTime.BeginDate
            'Get quarter last date
            Dim qEndDate As Date = reportKD.dpaUnitTime.EndDate

            'Get first invalid data hour in a quarter
            Dim findInvalidHour As Boolean
            ' If no 99 hour exists, thisInvalidDate keeps its default (Date.MinValue), so both the
            ' MDP comparison and the method overlap test below treat it as earlier than any real
            ' date.
            Dim thisInvalidDate As Date
            With reportKD.dpaMODC
                For ndx As Integer = 0 To .Count - 1
                    If reportKD.IsOpHour(ndx) Then
                        ' A Null MODC reads as 0 through ValueOrZero and so never matches 99.
                        If .GetValue_Decimal(ndx).ValueOrZero = MODCFunctions.MODCEnum.Invalid99 Then
                            findInvalidHour = True
                            thisInvalidDate = .TimestampForIndex(ndx)
                            Exit For
                        End If
                    End If
                Next
            End With

            'BEM-0518
            Dim dateList As MDPStartDateList = usp.MDPStartDates_.CO2Conc
            Dim mdpStartDate As Date = dateList.EarliestDate
            ' Any count other than 1 raises an error, but processing continues with the earliest
            ' date.
            If dateList.Count <> 1 Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0518", "Software is not prepared to handle multiple MDP start dates. May not calculate PMA correctly for CO2 concentration. May not substitute missing CO2 concentration data correctly.", New String() {"Key=" & reportKD.dpaMODC.Key})
                ok = False
            End If

            'BEM-0519
            If mdpStartDate > thisInvalidDate Then
                ' The warning appears only when a 99 hour exists and precedes the MDP start date;
                ' substitution still runs and receives the MDP start date.
                If findInvalidHour = True Then
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0519", String.Format("Cannot substitute missing CO2 concentration data prior to the MDP start date ({0}). However, the first hour of missing data is {1}. No data prior to the MDP start date will be substituted.", mdpStartDate.ToString, thisInvalidDate.ToString), New String() {"Key=" & reportKD.dpaValue.Key})
                End If
            End If

            'Get substitute data codes by iterating through monitoring methods and substituting data based on those methods.
            Dim co2Usage As New CO2ConcUsage(usp, qBeginDate, qEndDate)
            If co2Usage.IsUsedForCO2Mass OrElse co2Usage.IsUsedForHeatInput Then
                Dim co2Sub As MonitoringMethodData = Nothing
                Dim hiSub As MonitoringMethodData = Nothing
                For Each mdata As MonitoringMethodData In usp.MonitoringMethodData
                    ' A CEM method qualifies when it begins by the quarter end and ends at or
                    ' after the first 99 hour; with no 99 hour every CEM method beginning by the
                    ' quarter end qualifies. The first CO2 and the first HI method in plan order
                    ' are kept.
                    If mdata.MonitoringMethodCode = MethodCodeType.CEM AndAlso mdata.BeginDateHour_ <= qEndDate AndAlso mdata.EndDateHour_ >= thisInvalidDate Then
                        If mdata.ParameterCode = MethodParameterCodeType.CO2 Then
                            If co2Sub Is Nothing Then
                                co2Sub = mdata
                            Else
                                ' A second method of the same parameter is reported, and fails the
                                ' step, only when a 99 hour exists to substitute.
                                If findInvalidHour = True Then
                                    'BEM-0520
                                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0520", String.Format("Multiple CEM-based monitoring methods are defined for CO2 in the monitoring plan. Software is not prepared to handle multiple CO2 monitoring methods in one quarter. Software will use the methodology with start date {0}, and will ignore the methodology with start date {1}. This may cause CO2 concentration missing data substitution to be incorrect.", co2Sub.BeginDateHour_, mdata.BeginDateHour_))
                                    ok = False
                                Else
                                    'don't need to check multiple methods
                                End If
                            End If
                        ElseIf mdata.ParameterCode = MethodParameterCodeType.HI Then
                            If hiSub Is Nothing Then
                                hiSub = mdata
                            Else
                                If findInvalidHour = True Then
                                    'BEM-0607
                                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0607", String.Format("Multiple CEM-based monitoring methods are defined for heat input in the monitoring plan. Software is not prepared to handle multiple HI monitoring methods in one quarter. Software will use the methodology with start date {0}, and will ignore the methodology with start date {1}. This may cause CO2 concentration missing data substitution to be incorrect.", hiSub.BeginDateHour_, mdata.BeginDateHour_))
                                    ok = False
                                Else
                                    'don't need to check multiple methods
                                End If
                            End If
                        End If
                    End If
                Next

                Dim subCode As SubstituteDataCodeType = SubstituteDataCodeType.NotSet

                'BEM-0521: If no methodology is defined, raise a warning and return false to indicate an error.
                If co2Sub Is Nothing AndAlso hiSub Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0521", "No CO2 or HI CEM-based monitoring method is defined in the monitoring plan. Can't substitute missing CO2 concentration data.")
                    Return False
                End If

                If co2Sub IsNot Nothing Then
                    ' A CO2 method without a code falls back to STANDARD75ROUTINES with a warning.
                    If co2Sub.SubstituteDataCode = SubstituteDataCodeType.NotSet Then
                        'BEM-0522
                        subCode = SubstituteDataCodeType.STANDARD75ROUTINES
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0522", "No substitute data code is defined for the CO2 monitoring method in the monitoring plan. Will assume that the standard 75 MDS routines should be used to substitute missing CO2 concentration data.")
                    Else
                        subCode = co2Sub.SubstituteDataCode
                    End If
                End If

                ' With only an HI method its code is used, NotSet becoming STANDARD75ROUTINES with
                ' BEM-0650; with both, equal codes pass and differing codes keep the CO2 code with
                ' an Info message. Example: a CO2 method and an HI method both without a code
                ' resolve to STANDARD75ROUTINES, and only BEM-0522 is raised.
                If hiSub IsNot Nothing Then
                    Dim hiSubCode As SubstituteDataCodeType = SubstituteDataCodeType.NotSet
                    If hiSub.SubstituteDataCode = SubstituteDataCodeType.NotSet Then
                        'BEM-0650
                        hiSubCode = SubstituteDataCodeType.STANDARD75ROUTINES
                        If subCode = SubstituteDataCodeType.NotSet Then
                            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0650", "No substitute data code is defined for the HI monitoring method in the monitoring plan. Will assume that the standard 75 MDS routines should be used to substitute missing CO2 concentration data.")
                        End If
                    Else
                        hiSubCode = hiSub.SubstituteDataCode
                    End If
                    If subCode = SubstituteDataCodeType.NotSet OrElse hiSubCode = subCode Then
                        subCode = hiSubCode
                    Else
                        'BEM-0606
                        MessageRaising.RaiseMessage(SeverityLevel.Info, "BEM-0606", String.Format("The CO2 monitoring method uses '{0}' substitute data code, but the HI monitoring method uses '{1}'. Software will use '{0}' to substitute missing CO2 concentration data.", FirstEnumName(subCode), FirstEnumName(hiSubCode)))
                    End If
                End If

                If subCode = SubstituteDataCodeType.STANDARD75ROUTINES Then
                    ' findInvalidHour is passed on so the routine knows whether any hour needs
                    ' substituting.
                    ok = ok And DataSubst.PreparePMAAndSubstituteData_CO2_Standard75(mp, usp, reportKD.dpaUnitTime, reportKD.dpaPMA, reportKD.dpaValue, reportKD.dpaMODC, history, _
                                                                                 HistoryLoadableHourlyParameter.CO2_ValueWithMC, mdpStartDate, findInvalidHour)
                Else
                    'We won't set all CO2 data to MODC 46 for F14A and F14B result
                    'BEM-0523
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0523", "Can't substitute missing CO2 concentration data because the specified missing data procedure is not implemented or recognized.", New String() {"SubstituteDataCode=" & FirstEnumName(subCode), "Key=" & reportKD.dpaValue.Key})
                    ' With any other code no substitution happens, and the 99 hours stay as step 1
                    ' and step 2A left them.
                    ok = False
                End If
            End If
            Return ok
        End Function
        ''' <summary>
        ''' For CO2 that serves neither mass nor heat input, MODC 46 takes the place of
        ''' substitution. Each operating hour with MODC 99 becomes 46 with a Null value. Every other
        ''' operating hour reads the NOx ppm MODC for that hour; if it is not a QA or 200 percent
        ''' code, a flow-rate-unavailable code or PrimaryBypass, the CO2 hour also becomes 46 with a
        ''' Null value. A failed NOx lookup makes the result False and leaves the hour unchanged.
        ''' </summary>
        Private Shared Function Prepare2AssignMODC46ForMissingDataHours(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal reportHourlyData As DPADictionary, _
                                                                        ByVal reportKD As ReportKeysAndDPAs, ByVal dpaCO2MODC As IDPANumeric, ByVal dpaCO2Value As IDPANumeric) As Boolean
            Dim ok As Boolean = True
            'Modc for co2 and nox rate is the same.
            'Co2 is assigned modc 46 also then the both unit /stack is up, but onley one of analyzer is offline
            'Hence, noxppm Modc is used to decided whether co2 uses modc 99 or 46
            Dim usePBData As Boolean = False
            Dim firstDateInQuarter As Date = reportKD.dpaUnitTime.BeginDate
            Dim lastDateInQuarter As Date = reportKD.dpaUnitTime.EndDate
            Dim numInvalidCO2 As Integer = 0
            Dim numInvalidCO2NOx As Integer = 0
            For ndx As Integer = 0 To reportKD.dpaUnitTime.Count - 1
                If reportKD.IsOpHour(ndx) Then
                    Dim modcCO2 As MODCFunctions.MODCEnum
                    ' A MODC 99 left by step 1 becomes 46 with a Null value.
                    If Convert.ToInt32(dpaCO2MODC.GetValue_Decimal(ndx).GetValueOrDefault) = MODCFunctions.MODCEnum.Invalid99 Then
                        dpaCO2MODC.SetValue(ndx, 46)
                        numInvalidCO2 += 1
                        dpaCO2Value.SetValue(ndx, TermiteDecimal.Null)
                    ElseIf Not GetNOxppmMODCForHour(mp, usp, reportHourlyData, usePBData, dpaCO2MODC.TimestampForIndex(ndx), modcCO2) Then
                        ok = False
                    ElseIf Not (MODCFunctions.IsMODCQAor200Percent(modcCO2) OrElse
                                modcCO2 = MODCFunctions.MODCEnum.GasFlowRateUnavailable OrElse
                                modcCO2 = MODCFunctions.MODCEnum.MAFlowRateUnavailable OrElse
                                modcCO2 = MODCFunctions.MODCEnum.PrimaryBypass) Then
                        ' Hours changed because of the NOx MODC are counted apart from the 99
                        ' hours, and both counts are reported below as debug messages, even when
                        ' zero.
                        dpaCO2MODC.SetValue(ndx, 46)
                        numInvalidCO2NOx += 1
                        dpaCO2Value.SetValue(ndx, TermiteDecimal.Null)
                    End If
                End If
            Next

            'BEM-1216
            MessageRaising.RaiseMessage(SeverityLevel.Debug, "BEM-1216", String.Format("Reported CO2 MODC 46 for {0} hours due to invalid CO2.", numInvalidCO2), New String() {"Key=" & dpaCO2MODC.Key})
            'BEM-1217
            MessageRaising.RaiseMessage(SeverityLevel.Debug, "BEM-1217", String.Format("Reported CO2 MODC 46 for {0} hours due to invalid NOx ppm.", numInvalidCO2NOx), New String() {"Key=" & dpaCO2MODC.Key})

            Return ok
        End Function

        ''' <summary>
        ''' Returns through noxppmMODC the NOx ppm MODC for one timestamp. The series is read only
        ''' when CO2 at that hour serves NOx rate and none of CO2 mass, heat input or SO2 rate;
        ''' otherwise the output keeps PrimaryMonitorWithBackup and True is returned. A missing NOx
        ''' series raises an error and returns False with the output at that default. The dictionary
        ''' lookup is repeated for each hour checked.
        ''' </summary>
        Private Shared Function GetNOxppmMODCForHour(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal reportHourlyData As DPADictionary, ByVal usePBData As Boolean, _
                                                     ByVal tstamp As Date, ByRef noxppmMODC As MODCFunctions.MODCEnum) As Boolean
            Dim ok As Boolean = True

            Dim keyNox As String = Nothing
            Dim dpaNOxppmMODC As IDPANumeric = Nothing

            ' The default applies whenever no NOx series is read, so the caller's acceptance test
            ' then judges PrimaryMonitorWithBackup.
            noxppmMODC = MODCFunctions.MODCEnum.PrimaryMonitorWithBackup

            'locate NOx data (req for preliminary screening)
            Dim co2Usage As CO2ConcUsage = usp.GetCO2Usage_(tstamp)

            If co2Usage.IsUsedForNOxRate AndAlso Not co2Usage.IsUsedForCO2Mass AndAlso Not co2Usage.IsUsedForHeatInput AndAlso Not co2Usage.IsUsedForSO2Rate Then
                keyNox = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.NOxppm_MODC)
                ' In the bypass pass the NOx ppm MODC of system 2 replaces the normal key.
                If usePBData Then keyNox = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.NOxppm_Sys2_MODC)
            End If
            If keyNox IsNot Nothing Then
                dpaNOxppmMODC = DirectCast(reportHourlyData.ItemOrNothing(keyNox), IDPANumeric)
                If dpaNOxppmMODC Is Nothing Then
                    'BEM-1218
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-1218", "Cannot find NOx ppm MODC data; cannot determine whether MODC 46 should be reported for CO2 MODC.", New String() {"Key=" & keyNox})
                    ok = False
                Else
                    ' The NOx series is read by timestamp, not by index, so its own begin date
                    ' need not match the CO2 series.
                    noxppmMODC = Convert.ToInt32(dpaNOxppmMODC.GetValue_Decimal(tstamp).GetValueOrDefault)
                End If
            End If

            Return ok
        End Function

#End Region

        ''' <summary>
        ''' Runs step 3 for each USP; And keeps processing later USPs after a failure.
        ''' </summary>
        Public Shared Function PrepareData3(ByVal mp As MonitoringPlan, ByVal firstDateInQuarter As Date, ByVal reportHourlyData As DPADictionary) As Boolean
            Dim ok As Boolean = True
            For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_
                ok = ok And PrepareData3_OneUSP(mp, usp, firstDateInQuarter, reportHourlyData)
            Next
            Return ok
        End Function

        ''' <summary>
        ''' Repeats the MODC 46 check for USPs whose CO2 serves neither mass nor heat input. Setup
        ''' at Step3_NOxRatePrep loads the report series without the step 1 duplicate checks, and
        ''' SaveNewReportDPAs is not called in this step.
        ''' </summary>
        Private Shared Function PrepareData3_OneUSP(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal firstDateInQuarter As Date, ByVal reportHourlyData As DPADictionary) As Boolean
            Dim ok As Boolean = True
            Dim lastDateTimeInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)
            Dim co2Usage As New CO2ConcUsage(usp, firstDateInQuarter, lastDateTimeInQuarter)
            Dim isUsedForMassOrHeatInput As Boolean = co2Usage.IsUsedForCO2Mass OrElse co2Usage.IsUsedForHeatInput
            Dim reportKD As New ReportKeysAndDPAs
            ok = ok And reportKD.Setup(mp, usp, firstDateInQuarter, reportHourlyData, KDStep.Step3_NOxRatePrep, False)
            If ok = True Then
                If reportKD.dpaUnitTime.IsAnyValueNonZero = False Then
                    Return ok
                End If
                ' The pass repeats here. Hours set to 46 in step 2B are no longer 99, so they go
                ' through the NOx ppm test, and changes are made in place because step 3 saves
                ' nothing.
                If Not isUsedForMassOrHeatInput AndAlso reportKD.dpaMODC IsNot Nothing Then
                    'BEM-0611
                    ok = ok And Prepare2AssignMODC46ForMissingDataHours(mp, usp, reportHourlyData, reportKD, reportKD.dpaMODC, reportKD.dpaValue)
                End If
            End If
            Return ok
        End Function
        ''' <summary>
        ''' Holds the raw hourly keys and series for one USP in one pass. Setup builds the keys,
        ''' swaps in the bypass keys when usePBData is True, looks up each series, which is Nothing
        ''' when absent, and checks that the series needed by the quarter's CO2 usage were found.
        ''' </summary>
        Private Class RawKeysAndDPAs
            Public keyVMC As String
            Public keyVMC_OtherStack As String
            Public keyCID As String
            Public keyCO2MID As String
            Public dpaVMC As IDPANumeric
            Public dpaVMC_OtherStack As IDPANumeric
            Public dpaCID As IDPA
            Public dpaCO2MID As IDPA

            Public keyNOxRateMID As String
            Public dpaNOxRateMID As IDPA

            Public Function Setup(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal firstDateInQuarter As Date, ByVal rawHourlyData As DPADictionary, ByVal usePBData As Boolean) As Boolean
                Dim ok As Boolean = True
                Dim lastDateTimeInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)
                Dim co2Usage As New CO2ConcUsage(usp, firstDateInQuarter, lastDateTimeInQuarter)
                keyVMC = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.CO2_VMC)
                keyVMC_OtherStack = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.CO2_PB_VMC)
                keyCID = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.CO2_CID)
                keyCO2MID = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.CO2_MID)
                keyNOxRateMID = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.NOxRate_MID)
                ' The bypass pass swaps the two VMC keys, so keyVMC_OtherStack always names the
                ' partner stack, and it uses the bypass CID; the CO2 MID and NOx rate MID keys
                ' stay the same in both passes.
                If usePBData = True Then
                    keyVMC = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.CO2_PB_VMC)
                    keyVMC_OtherStack = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.CO2_VMC)
                    keyCID = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.CO2_PB_CID)
                End If
                dpaVMC = DirectCast(rawHourlyData.ItemOrNothing(keyVMC), IDPANumeric)
                dpaVMC_OtherStack = DirectCast(rawHourlyData.ItemOrNothing(keyVMC_OtherStack), IDPANumeric)

                dpaCID = rawHourlyData.ItemOrNothing(keyCID)
                dpaCO2MID = rawHourlyData.ItemOrNothing(keyCO2MID)
                dpaNOxRateMID = rawHourlyData.ItemOrNothing(keyNOxRateMID)
                ' Missing-series errors are raised only in the normal pass; the bypass pass
                ' accepts absent series and returns True for them. VMC and CID are required for a
                ' measured concentration.
                If co2Usage.IsCO2ConcMeasured And dpaVMC Is Nothing AndAlso usePBData = False Then
                    'BEM-0498
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0498", "CO2% VMC data does not exist.", New String() {"Key=" & keyVMC})
                    ok = False
                End If
                If co2Usage.IsCO2ConcMeasured And dpaCID Is Nothing AndAlso usePBData = False Then
                    'BEM-0499
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0499", "CO2% CID data does not exist.", New String() {"Key=" & keyCID})
                    ok = False
                End If
                ' The CO2 MID is required whenever CO2 feeds mass or heat input or comes from O2,
                ' since both step 1 and step 2A copy it into the report MID.
                If co2Usage.IsUsedForCO2Mass OrElse co2Usage.IsUsedForHeatInput OrElse co2Usage.IsCO2ConcFromO2Conc Then
                    If dpaCO2MID Is Nothing AndAlso usePBData = False Then
                        'BEM-0500
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0500", "CO2% MID data does not exist.", New String() {"Key=" & keyCO2MID})
                        ok = False
                    End If
                End If
                Return ok
            End Function
        End Class
        ''' <summary>
        ''' Holds the report keys and series for one USP at one step, plus the O2, moisture and
        ''' factor inputs used by step 2A and the CO2 span series. Setup records the dictionary and
        ''' the step so SaveNewReportDPAs adds back only the series that step creates. The step
        ''' routines replace the public fields directly.
        ''' </summary>
        Friend Class ReportKeysAndDPAs
            Public keyUnitTime As String
            Public keyCID As String
            Public keyMID As String
            Public keyValue As String
            Public keyMODC As String
            Public keyPMA As String
            Public keyIsFromO2 As String
            Public keyFormulaID As String

            Public dpaUnitTime As IDPANumeric
            Public dpaCID As IDPA
            Public dpaMID As IDPA
            Public dpaValue As IDPANumeric
            Public dpaMODC As IDPANumeric
            Public dpaPMA As IDPANumeric
            Public dpaIsFromO2 As IDPANumeric
            Public dpaFormulaID As IDPA

            Public keyO2DryValue As String
            Public keyO2DryMODC As String
            Public keyO2WetValue As String
            Public keyO2WetMODC As String
            Public keyMoistureValue As String
            Public keyMoistureMODC As String
            Public keyFFactor As String
            Public keyFcFactor As String

            Public dpaO2DryValue As IDPANumeric
            Public dpaO2DryMODC As IDPANumeric
            Public dpaO2WetValue As IDPANumeric
            Public dpaO2WetMODC As IDPANumeric
            Public dpaMoistureValue As IDPANumeric
            Public dpaMoistureMODC As IDPANumeric
            Public dpaFFactor As IDPANumeric
            Public dpaFcFactor As IDPANumeric
            ''' <summary>
            ''' The high-scale span series supplies the full-scale range for the over-range check in
            ''' PrepareCO2CommonMODCs.
            ''' </summary>
            Public dpaMonSpanCO2H As DPA(Of MonitoringSpanData)
            Public dpaMonSpanCO2L As DPA(Of MonitoringSpanData)
            Private mReportHourlyData As DPADictionary
            Private mStepNumber As KDStep
            ''' <summary>
            ''' Default indexed property, so reportKD(ndx) equals reportKD.IsOpHour(ndx). An hour is
            ''' operating when its unit time is above zero, and a Null unit time reads as 0.
            ''' dpaUnitTime must have been found by Setup.
            ''' </summary>
            Default Public ReadOnly Property IsOpHour(ByVal index As Integer) As Boolean
                Get
                    IsOpHour = dpaUnitTime.GetValue_Decimal(index).ValueOrZero > 0
                End Get
            End Property

            ''' <summary>
            ''' Builds every report key for the USP; in the bypass pass the CO2 series move to their
            ''' Sys2 keys, while unit time, O2, moisture and factor keys stay shared. Each series is
            ''' looked up and stays Nothing when absent; only a missing unit time is an error. At
            ''' step 1 any CO2 series already present is an error, so step 1 creates each series
            ''' once.
            ''' </summary>
            Public Function Setup(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal firstDateInQuarter As Date, ByVal reportHourlyData As DPADictionary, ByVal stepNumber As KDStep, ByVal usePBData As Boolean) As Boolean
                Dim ok As Boolean = True
                Dim lastDateTimeInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)
                mReportHourlyData = reportHourlyData
                mStepNumber = stepNumber

                keyUnitTime = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_Time)
                keyCID = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.CO2Conc_CID)
                keyMID = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.CO2Conc_MID)
                keyValue = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.CO2Conc_Value)
                keyMODC = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.CO2Conc_MODC)
                keyPMA = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.CO2Conc_PMA)
                keyIsFromO2 = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.CO2Conc_IsFromO2)
                keyFormulaID = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.CO2Conc_FormulaID)

                If usePBData = True Then
                    keyCID = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.CO2Conc_Sys2_CID)
                    keyMID = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.CO2Conc_Sys2_MID)
                    keyValue = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.CO2Conc_Sys2_Value)
                    keyMODC = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.CO2Conc_Sys2_MODC)
                    keyPMA = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.CO2Conc_Sys2_PMA)
                    keyIsFromO2 = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.CO2Conc_Sys2_IsFromO2)
                    keyFormulaID = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.CO2Conc_Sys2_FormulaID)
                End If
                keyO2DryValue = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.O2Dry_Value)
                keyO2DryMODC = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.O2Dry_MODC)
                keyO2WetValue = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.O2Wet_Value)
                keyO2WetMODC = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.O2Wet_MODC)
                keyMoistureValue = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Moisture_Value)
                keyMoistureMODC = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Moisture_MODC)
                keyFFactor = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_FdFactor)
                keyFcFactor = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_FcFactor)

                dpaUnitTime = DirectCast(reportHourlyData.ItemOrNothing(keyUnitTime), IDPANumeric)
                If dpaUnitTime Is Nothing Then
                    'BEM-0501
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0501", "Unit/stack op time data is missing. Can't prepare CO2 concentration data.", New String() {"Key=" & keyUnitTime})
                    ok = False
                End If
                dpaCID = reportHourlyData.ItemOrNothing(keyCID)
                dpaMID = reportHourlyData.ItemOrNothing(keyMID)
                dpaPMA = DirectCast(reportHourlyData.ItemOrNothing(keyPMA), IDPANumeric)
                dpaValue = DirectCast(reportHourlyData.ItemOrNothing(keyValue), IDPANumeric)
                dpaMODC = DirectCast(reportHourlyData.ItemOrNothing(keyMODC), IDPANumeric)
                dpaIsFromO2 = DirectCast(reportHourlyData.ItemOrNothing(keyIsFromO2), IDPANumeric)
                dpaFormulaID = reportHourlyData.ItemOrNothing(keyFormulaID)

                dpaO2DryValue = DirectCast(reportHourlyData.ItemOrNothing(keyO2DryValue), IDPANumeric)
                dpaO2DryMODC = DirectCast(reportHourlyData.ItemOrNothing(keyO2DryMODC), IDPANumeric)
                dpaO2WetValue = DirectCast(reportHourlyData.ItemOrNothing(keyO2WetValue), IDPANumeric)
                dpaO2WetMODC = DirectCast(reportHourlyData.ItemOrNothing(keyO2WetMODC), IDPANumeric)
                dpaMoistureValue = DirectCast(reportHourlyData.ItemOrNothing(keyMoistureValue), IDPANumeric)
                dpaMoistureMODC = DirectCast(reportHourlyData.ItemOrNothing(keyMoistureMODC), IDPANumeric)
                dpaFFactor = DirectCast(reportHourlyData.ItemOrNothing(keyFFactor), IDPANumeric)
                dpaFcFactor = DirectCast(reportHourlyData.ItemOrNothing(keyFcFactor), IDPANumeric)

                If stepNumber = KDStep.Step1_PreMDS Then
                    If dpaCID IsNot Nothing Then
                        'BEM-0502
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0502", "CO2 concentration CID data has already been prepared.", New String() {"Key=" & keyCID})
                        ok = False
                    End If

                    If dpaMID IsNot Nothing Then
                        'BEM-0503
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0503", "CO2 concentration MID data has already been prepared.", New String() {"Key=" & keyMID})
                        ok = False
                    End If

                    If dpaValue IsNot Nothing Then
                        'BEM-0504
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0504", "CO2 concentration data has already been prepared.", New String() {"Key=" & keyValue})
                        ok = False
                    End If

                    If dpaMODC IsNot Nothing Then
                        'BEM-0505
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0505", "CO2 concentration MODC data has already been prepared.", New String() {"Key=" & keyMODC})
                        ok = False
                    End If

                    If dpaIsFromO2 IsNot Nothing Then
                        'BEM-0506
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0506", "CO2 concentration ""from O2"" data has already been prepared.", New String() {"Key=" & keyIsFromO2})
                        ok = False
                    End If
                End If

                ' Relies on the numeric order of KDStep: any step comparing at or below Step2_MDS
                ' requires that no PMA series exists yet, which leaves step 2B's new series as the
                ' only one.
                If stepNumber <= KDStep.Step2_MDS AndAlso dpaPMA IsNot Nothing Then
                    'BEM-0507
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0507", "CO2 concentration PMA data has already been prepared.", New String() {"Key=" & keyPMA})
                    ok = False
                End If

                ' From Step4_MOE on the span lookups are skipped, leaving both span fields
                ' Nothing.
                If stepNumber < KDStep.Step4_MOE Then
                    dpaMonSpanCO2H = usp.GetMonitoringSpanDPAForQuarter_(firstDateInQuarter, SpanComponentTypeCodeType.CO2, SpanScaleCodeType.HIGH)
                    dpaMonSpanCO2L = usp.GetMonitoringSpanDPAForQuarter_(firstDateInQuarter, SpanComponentTypeCodeType.CO2, SpanScaleCodeType.LOW)
                End If
                Return ok
            End Function

            ''' <summary>
            ''' Adds the series owned by the step given to Setup: at step 1 the CID, MID, Value,
            ''' MODC and IsFromO2 series, and at Step2_MDS the formula ID and PMA series; other
            ''' steps add nothing. At step 1 Setup already failed for any series present, and every
            ''' caller saves only after a successful Setup, so these keys are new.
            ''' </summary>
            Public Sub SaveNewReportDPAs()
                If mStepNumber = KDStep.Step1_PreMDS Then
                    If dpaCID IsNot Nothing Then
                        mReportHourlyData.Add(dpaCID.Key, dpaCID)
                    End If
                    If dpaMID IsNot Nothing Then
                        mReportHourlyData.Add(dpaMID.Key, dpaMID)
                    End If
                    If dpaValue IsNot Nothing Then
                        mReportHourlyData.Add(dpaValue.Key, dpaValue)
                    End If
                    If dpaMODC IsNot Nothing Then
                        mReportHourlyData.Add(dpaMODC.Key, dpaMODC)
                    End If
                    If dpaIsFromO2 IsNot Nothing Then
                        mReportHourlyData.Add(dpaIsFromO2.Key, dpaIsFromO2)
                    End If
                End If

                If mStepNumber = KDStep.Step2_MDS Then
                    ' In step 2B Setup loads the formula ID series that step 2A saved, so the key
                    ' check keeps it from being added twice.
                    If dpaFormulaID IsNot Nothing AndAlso Not mReportHourlyData.ContainsKey(dpaFormulaID.Key) Then
                        mReportHourlyData.Add(dpaFormulaID.Key, dpaFormulaID)
                    End If
                    If dpaPMA IsNot Nothing Then
                        ' In step 2A dpaPMA is Nothing here, because an existing PMA fails Setup,
                        ' so only step 2B's new series is ever added.
                        mReportHourlyData.Add(dpaPMA.Key, dpaPMA)
                    Else
                        'nothing to add
                    End If
                End If
            End Sub
        End Class

    End Class
End Namespace
