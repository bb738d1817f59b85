' Converts one daily QA calibration record into a daily test summary holding a single calibration
' entry, after matching the record to a monitoring-plan span. PopulateDailyTestSummary selects the
' low or high span that fits the analyzer scale, copies zero and upscale injection data, cylinder
' details and the upscale gas level into a DailyCalibrationData, then calls DetermineResultFlags
' to compute calibration errors, per-level indicators and the overall result code. Problems along
' the way raise messages and clear a success flag rather than stopping, except for missing inputs,
' no usable span or a failed result calculation, which null the summary and return False.
Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.General.GasTypeCodeUtilities
Imports Lantarel.Breeze.XmlEmissions
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlQACert
Imports Lantarel.Common.General

Imports Lantarel.Breeze.General.CylinderIDUtilities
Imports IndicatorType = Lantarel.Breeze.XmlEmissions.IndicatorType

Namespace Lantarel.Breeze.DataImport

Partial Public Class CalData

#Region " Private Methods "
    ''' <summary>
    ''' Fills dts in place from iqa and returns True only when no warning was raised; on a hard
    ''' failure dts is set to Nothing, so callers must check it as well as the return value.
    ''' </summary>
    Private Shared Function PopulateDailyTestSummary(ByRef dts As DailyTestSummaryData, ByVal iqa As IDailyQAData, ByVal spanList As List(Of MonitoringSpanData)) As Boolean
        ' Cleared by every warning below, but the summary is still built unless a later guard
        ' returns early.
        Dim success As Boolean = True

        ' Without both the target summary and the source record nothing can be built, so the
        ' caller receives Nothing rather than a half-filled object.
        If dts Is Nothing OrElse iqa Is Nothing Then
            dts = Nothing
            Return False
        End If

        ' determine the span value for this instrument and component
        Dim span As MonitoringSpanData = Nothing
        ' Spans are split into one low-range candidate and one high-range candidate; the first of
        ' each kind found is kept and later duplicates are only reported.
        Dim spanLow As MonitoringSpanData = Nothing
        Dim spanHigh As MonitoringSpanData = Nothing
        ' A Nothing span list simply leaves both candidates empty, which is reported just below.
        If spanList IsNot Nothing Then
            For Each s As MonitoringSpanData In spanList
                ' Only spans marked as the low concentration scale of a dual range count as low;
                ' everything else is a high-range candidate.
                If s.SpanScaleCode = XmlQACert.SpanScaleCodeType.DualRange_LowConcScale Then
                    If spanLow Is Nothing Then
                        spanLow = s
                    Else
                        MessageRaising.RaiseMessage(SeverityLevel.ExportWarning, "BDI-0466", String.Format("Duplicate low range monitoring spans are defined for CID {0} of component type '{1}'.", iqa.CID, iqa.ComponentType.ToString()))
                        success = False
                    End If
                Else
                    ' Non-low spans that carry a DefaultHighRange_ value are skipped entirely, so
                    ' only spans without it can become the high candidate.
                    If Not s.DefaultHighRange_.HasValue Then
                        If spanHigh Is Nothing Then
                            spanHigh = s
                        Else
                            MessageRaising.RaiseMessage(SeverityLevel.ExportWarning, "BDI-0467", String.Format("Duplicate high range monitoring spans are defined for CID {0} of component type '{1}.", iqa.CID, iqa.ComponentType.ToString()))
                            success = False
                        End If
                    End If
                End If
            Next
        End If
        ' Reported but not fatal here; the analyzer-scale selection below then finds no span and
        ' the method exits at the Nothing check further down.
        If spanLow Is Nothing AndAlso spanHigh Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.ExportWarning, "BDI-0468", String.Format("Unable to determine montoring span data for CID {0} at {1}.", iqa.CID, iqa.RecordTime.ToString()))
            success = False
        End If
        Dim monitoringSpan As MonitoringSpanData = Nothing
        ' Picks the span matching the scale the analyzer reported, falling back to the other range
        ' with a warning when the matching one is absent; if neither exists monitoringSpan stays
        ' Nothing.
        Select Case iqa.AnalyzerScale
            Case IDailyQAData.AnalyzerScaleEnum.NA
                ' With no declared scale, a single defined range is used as is; when both ranges
                ' exist the high range wins and a warning is raised.
                If spanHigh IsNot Nothing AndAlso spanLow Is Nothing Then
                    monitoringSpan = spanHigh
                ElseIf spanLow IsNot Nothing AndAlso spanHigh Is Nothing Then
                    monitoringSpan = spanLow
                ElseIf spanLow IsNot Nothing AndAlso spanHigh IsNot Nothing Then
                    monitoringSpan = spanHigh
                    MessageRaising.RaiseMessage(SeverityLevel.ExportWarning, "BDI-0469", String.Format("Analyzer scale for QA record '{0}' at {1} is inconsistent with the dual ranges defined in the Monitoring Plan.  Software will use the high range for reporting.", iqa.CID, iqa.RecordTime.ToString()))
                    success = False
                End If
            ' HIGH prefers the high span and falls back to the low span, warning about the
            ' mismatch.
            Case IDailyQAData.AnalyzerScaleEnum.HIGH
                If spanHigh IsNot Nothing Then
                    monitoringSpan = spanHigh
                ElseIf spanLow IsNot Nothing Then
                    monitoringSpan = spanLow
                    MessageRaising.RaiseMessage(SeverityLevel.ExportWarning, "BDI-0470", String.Format("Analyzer scale for QA record '{0}' at {1} is inconsistent with the ranges defined in the Monitoring Plan.  Software will use the low range for reporting.", iqa.CID, iqa.RecordTime.ToString()))
                    success = False
                End If
            ' LOW mirrors the HIGH case: the low span first, the high span as fallback with a
            ' warning.
            Case IDailyQAData.AnalyzerScaleEnum.LOW
                If spanLow IsNot Nothing Then
                    monitoringSpan = spanLow
                ElseIf spanHigh IsNot Nothing Then
                    monitoringSpan = spanHigh
                    MessageRaising.RaiseMessage(SeverityLevel.ExportWarning, "BDI-0471", String.Format("Analyzer scale for QA record '{0}' at {1} is inconsistent with ranges defined in the Monitoring Plan.  Software will use the high range for reporting.", iqa.CID, iqa.RecordTime.ToString()))
                    success = False
                End If
        End Select
        If monitoringSpan IsNot Nothing Then
            ' Uses a small tolerance instead of equality so decimal noise does not trigger the
            ' message; e.g. plan span 500 and instrument span 500.00005 differ by 0.00005 and pass
            ' silently, while 499 raises the error. This message does not clear success.
            If Math.Abs(monitoringSpan.SpanValue_.GetValueOrDefault - iqa.InstrumentSpan.GetValueOrDefault) > 0.0001 Then
                MessageRaising.RaiseMessage(SeverityLevel.ExportError, UserDisplayLevel.Always, "BDI-0472", String.Format("Instrument span ({0}) for QA test for CID {1} at {2} does not match the span value ({3}) defined in the Monitoring Plan.", iqa.InstrumentSpan.GetValueOrDefault, iqa.CID, iqa.RecordTime.ToString, monitoringSpan.SpanValue_.GetValueOrDefault))
            End If
        End If
        ' No span means no basis for calibration error percentages, so the summary is discarded.
        If monitoringSpan Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.ExportWarning, "BDI-0473", String.Format("Unable to determine span data for calibration test for CID {0} at {1}.", iqa.CID, iqa.RecordTime.ToString()))
            dts = Nothing
            Return False
        End If

        ' When valFactor has a value, each reading is rounded to the nearest multiple of it; e.g.
        ' 12.34 with factor 0.5 gives 24.68, rounded to 25, times 0.5 is 12.5, formatted "0.0".
        ' Without a value the reading is written with its default string form.
        Dim valFactor As Nullable(Of Decimal) = Nothing
        Dim numDigits As String = "0.0"

        Dim cal As New DailyCalibrationData
        ' The online/offline indicator comes straight from the record and is set before any
        ' injection data is examined.
        If iqa.IsTestOffline Then
            cal.OnLineOffLineIndicator = XmlEmissions.IndicatorType.OffLine
        Else
            cal.OnLineOffLineIndicator = XmlEmissions.IndicatorType.OnLine
        End If

        ' Zero injection fields are filled only when the record has a zero injection; each missing
        ' piece raises its own warning so several gaps can be reported for one record.
        If iqa.HasZeroInjectionRecord Then
            If iqa.Injection_EndTStamp(IDailyQAData.InjectionLevelEnum.Zero).HasValue Then
                cal.ZeroInjectionDateHourMinute_ = iqa.Injection_EndTStamp(IDailyQAData.InjectionLevelEnum.Zero).GetValueOrDefault
            Else
                MessageRaising.RaiseMessage(SeverityLevel.ExportWarning, "BDI-0474", String.Format("Daily Cal for CID {0} at {1} is missing Zero time data.", iqa.CID, iqa.RecordTime.ToString()))
                success = False
            End If

            ' Measured and reference values are stored as strings on the calibration object;
            ' DetermineResultFlags later reads them back through the ZeroMeasuredValue_ and
            ' ZeroReferenceValue_ members.
            If iqa.Injection_MeasuredValue(IDailyQAData.InjectionLevelEnum.Zero).HasValue Then
                Dim val As Decimal = iqa.Injection_MeasuredValue(IDailyQAData.InjectionLevelEnum.Zero).GetValueOrDefault
                If valFactor.HasValue Then
                    cal.ZeroMeasuredValue = (Math.Round((val / valFactor.GetValueOrDefault), 0, MidpointRounding.AwayFromZero) * valFactor.GetValueOrDefault).ToString(numDigits)
                Else
                    cal.ZeroMeasuredValue = val.ToString
                End If
            Else
                MessageRaising.RaiseMessage(SeverityLevel.ExportWarning, "BDI-0475", String.Format("Daily Cal for CID {0} at {1} is missing Zero measured data.", iqa.CID, iqa.RecordTime.ToString()))
                success = False
            End If

            If iqa.Injection_ReferenceValue(IDailyQAData.InjectionLevelEnum.Zero).HasValue Then
                Dim val As Decimal = iqa.Injection_ReferenceValue(IDailyQAData.InjectionLevelEnum.Zero).GetValueOrDefault
                If valFactor.HasValue Then
                    cal.ZeroReferenceValue = (Math.Round((val / valFactor.GetValueOrDefault), 0, MidpointRounding.AwayFromZero) * valFactor.GetValueOrDefault).ToString(numDigits)
                Else
                    cal.ZeroReferenceValue = val.ToString
                End If
            Else
                MessageRaising.RaiseMessage(SeverityLevel.ExportWarning, "BDI-0476", String.Format("Daily Cal for CID {0} at {1} is missing Zero reference data.", iqa.CID, iqa.RecordTime.ToString()))
                success = False
            End If
        End If

        ' The upscale block follows the same pattern as the zero block and also carries the
        ' cylinder data and gas level, which exist only for the upscale injection.
        If iqa.HasUpscaleInjectionRecord Then
            If iqa.Injection_EndTStamp(IDailyQAData.InjectionLevelEnum.Upscale).HasValue Then
                cal.UpscaleInjectionDateHourMinute_ = iqa.Injection_EndTStamp(IDailyQAData.InjectionLevelEnum.Upscale).GetValueOrDefault
            Else
                MessageRaising.RaiseMessage(SeverityLevel.ExportWarning, "BDI-0477", String.Format("Daily Cal for CID {0} at {1} is missing Upscale time data.", iqa.CID, iqa.RecordTime.ToString()))
                success = False
            End If

            If iqa.Injection_MeasuredValue(IDailyQAData.InjectionLevelEnum.Upscale).HasValue Then
                Dim val As Decimal = iqa.Injection_MeasuredValue(IDailyQAData.InjectionLevelEnum.Upscale).GetValueOrDefault
                If valFactor.HasValue Then
                    cal.UpscaleMeasuredValue = (Math.Round((val / valFactor.GetValueOrDefault), 0, MidpointRounding.AwayFromZero) * valFactor.GetValueOrDefault).ToString(numDigits)
                Else
                    cal.UpscaleMeasuredValue = val.ToString
                End If
            Else
                MessageRaising.RaiseMessage(SeverityLevel.ExportWarning, "BDI-0478", String.Format("Daily Cal for CID {0} agt {1} is missing Upscale measured data.", iqa.CID, iqa.RecordTime.ToString()))
                success = False
            End If
            If iqa.Injection_ReferenceValue(IDailyQAData.InjectionLevelEnum.Upscale).HasValue Then
                Dim val As Decimal = iqa.Injection_ReferenceValue(IDailyQAData.InjectionLevelEnum.Upscale).GetValueOrDefault
                If valFactor.HasValue Then
                    cal.UpscaleReferenceValue = (Math.Round((val / valFactor.GetValueOrDefault), 0, MidpointRounding.AwayFromZero) * valFactor.GetValueOrDefault).ToString(numDigits)
                Else
                    cal.UpscaleReferenceValue = val.ToString
                End If
            Else
                MessageRaising.RaiseMessage(SeverityLevel.ExportWarning, "BDI-0479", String.Format("Daily Cal for CID {0} at {1} is missing Upscale reference data.", iqa.CID, iqa.RecordTime.ToString()))
                success = False
            End If

            ' Vendor ID is normalized to trimmed upper case; a null or empty value is passed
            ' through unchanged.
            Dim vendorID As String = iqa.Cylinder_VendorID(IDailyQAData.InjectionLevelEnum.Upscale)
            If Not String.IsNullOrEmpty(vendorID) Then
                vendorID = vendorID.Trim.ToUpper
            End If

            cal.VendorIdentifier = vendorID
            ' The cylinder ID goes through FixCylinderID from CylinderIDUtilities before being
            ' stored.
            cal.CylinderIdentifier = FixCylinderID(iqa.Cylinder_ID(IDailyQAData.InjectionLevelEnum.Upscale))
            cal.ExpirationDate_ = iqa.Cylinder_Expiration(IDailyQAData.InjectionLevelEnum.Upscale)
            Dim gasCode As String = iqa.Cylinder_GasTypeCode(IDailyQAData.InjectionLevelEnum.Upscale)

            ' A legacy gas code is replaced only when it also names a LegacyGasTypeCodesEnum
            ' member; a legacy code that does not parse keeps its original text and goes straight
            ' to normalization.
            If GasTypeCodeUtilities.IsLegacyGasCode(gasCode) Then
                If System.Enum.IsDefined(GetType(LegacyGasTypeCodesEnum), gasCode) Then
                    Dim gc As LegacyGasTypeCodesEnum = CType(System.Enum.Parse(GetType(LegacyGasTypeCodesEnum), gasCode), LegacyGasTypeCodesEnum)
                    gasCode = GasTypeCodeUtilities.ConvertLegacyCode(gc)
                    ' Logged at info level with the record time and CID as extra context, so the
                    ' substitution is traceable without marking the record unsuccessful.
                    MessageRaising.RaiseMessage(SeverityLevel.ExportInfo, "BDI-0504", String.Format("Using gas code '{0}' instead of '{1}'.", gasCode, gc.ToString), "TStamp=" & iqa.RecordTime.ToString, "CID=" & iqa.CID)
                End If
            End If

            ' Normalization runs on every gas code, converted or not, before it is stored.
            gasCode = NormalizeGasTypeCodeList(gasCode)
            cal.UpscaleGasTypeCode = gasCode

            ' Defaults to HIGH; any gas level other than MID takes the HIGH branch below.
            Dim ugl As UpscaleGasCodeType = UpscaleGasCodeType.High
            ' A MID injection is downgraded to HIGH when the reference value reaches 70% of span;
            ' e.g. span 100 and reference 75 gives 75 >= 70, so HIGH is reported with a warning.
            If iqa.Injection_GasLevel(IDailyQAData.InjectionLevelEnum.Upscale) = IDailyQAData.GasLevelEnum.MID Then
                ugl = UpscaleGasCodeType.Mid
                If monitoringSpan IsNot Nothing Then
                    If monitoringSpan.SpanValue_.HasValue Then
                        If cal.UpscaleReferenceValue_.HasValue Then
                            ' verify the mid value is less than 70% of the scale passed by the customer!
                            ' per e-mail dated 10 December 2012, the 200% value is an internal
                            ' value built into the software and is not necessary the only supported scale values.
                            If cal.UpscaleReferenceValue_.GetValueOrDefault >= monitoringSpan.SpanValue_.GetValueOrDefault * 0.7D Then
                                ' The check needs span, reference value and a monitoring span all
                                ' present; if any is missing the MID level stands unchecked.
                                MessageRaising.RaiseMessage(SeverityLevel.ExportWarning, "BDI-0481", String.Format("Upscale reference value ({0}) for cal check at {1} is greater than 70% of instrument span ({2}).  Software will report HIGH instead of MID.", cal.UpscaleReferenceValue_.GetValueOrDefault, iqa.RecordTime.ToString(), monitoringSpan.SpanValue_.GetValueOrDefault))
                                ugl = UpscaleGasCodeType.High
                                success = False
                            End If
                        End If
                    End If
                End If
            Else
                ' The HIGH branch applies the opposite check: a reference below 70% of span is
                ' reported as MID, e.g. span 100 and reference 60 gives 60 < 70.
                If monitoringSpan IsNot Nothing Then
                    If monitoringSpan.SpanValue_.HasValue Then
                        If cal.UpscaleReferenceValue_.HasValue Then
                            ' verify the high value is greater than 70% of the scale!
                            ' per e-mail dated 10 December 2012, the 200% value is an internal
                            ' value built into the software and is not necessary the only supported scale values.
                            If iqa.ComponentType.HasValue Then
                                ' H2O, FLOW and NonStandard components, and records with no
                                ' component type, skip the 70% check and keep HIGH.
                                If iqa.ComponentType.Value <> XmlMonPlan.ComponentTypeCodeType.H2O AndAlso _
                                   iqa.ComponentType.Value <> XmlMonPlan.ComponentTypeCodeType.FLOW AndAlso _
                                   iqa.ComponentType.Value <> XmlMonPlan.ComponentTypeCodeType.NonStandard Then
                                    If cal.UpscaleReferenceValue_.GetValueOrDefault < monitoringSpan.SpanValue_.GetValueOrDefault * 0.7D Then
                                        MessageRaising.RaiseMessage(SeverityLevel.ExportWarning, "BDI-0482", String.Format("Upscale reference value ({0}) for cal check at {1} is less than 70% of instrument span ({2}).  Software will report MID instead of HIGH.", cal.UpscaleReferenceValue_.GetValueOrDefault, iqa.RecordTime.ToString(), monitoringSpan.SpanValue_.GetValueOrDefault))
                                        ugl = UpscaleGasCodeType.Mid
                                        success = False
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            ' Assigned only inside the upscale block, so a record without an upscale injection
            ' leaves the gas level unset.
            cal.UpscaleGasCode = ugl
        End If

        ' The -1 cast is an enum value outside the named indicators, the same value
        ' DetermineResultFlags assigns to a level whose test did not run.
        Dim zeroIndicator As IndicatorType = CType(-1, IndicatorType)
        Dim upscaleIndicator As IndicatorType = CType(-1, IndicatorType)
        Dim zeroError As String = Nothing
        Dim upscaleError As String = Nothing
        Dim result As Nullable(Of TestResultCodeType) = Nothing
        ' The result calculation needs a positive span; if it fails, the whole summary is
        ' discarded even though the calibration object is complete.
        If Not DetermineResultFlags(cal, iqa.ComponentType, monitoringSpan, zeroIndicator, zeroError, upscaleIndicator, upscaleError, result) Then
            dts = Nothing
            Return False
        Else
            ' Indicators and calibration errors are copied onto the calibration object only after
            ' a successful calculation.
            cal.ZeroAPSIndicator = zeroIndicator
            cal.ZeroCalibrationError = zeroError
            cal.UpscaleAPSIndicator = upscaleIndicator
            cal.UpscaleCalibrationError = upscaleError

            ' Header fields come from the QA record; the monitoring system ID is always written as
            ' an empty string and the test type is always the LinearityCheck code.
            dts.USPID = iqa.USPID
            dts.DateHourMinute_ = iqa.SummaryTime
            dts.MonitoringSystemID = ""
            dts.ComponentID = iqa.CID
            dts.TestTypeCode = XmlQACert.TestTypeCodeType.LinearityCheck
            ' A Nothing result is not produced by DetermineResultFlags as shown, which always sets
            ' one of four codes; the fallback still records a failure rather than leaving the code
            ' unset.
            If result.HasValue Then
                dts.TestResultCode = result.GetValueOrDefault
            Else
                ' test for cases when we don't have a pass/fail value.  C'est la vie, punt!
                dts.TestResultCode = TestResultCodeType.FailureOneOrMoreGases
            End If
            ' Keeps the QA record's own time next to the summary time from SummaryTime.
            dts.CedarCalTimestamp_ = iqa.RecordTime

            ' FLOW and H2O always get NA; other components take the scale from which candidate was
            ' chosen.
            If (iqa.ComponentType.GetValueOrDefault = XmlMonPlan.ComponentTypeCodeType.FLOW OrElse _
                iqa.ComponentType.GetValueOrDefault = XmlMonPlan.ComponentTypeCodeType.H2O) Then
                dts.SpanScaleCode = XmlQACert.SpanScaleCodeType.NA
            ElseIf monitoringSpan IsNot Nothing Then
                ' Uses reference comparison to tell which candidate was chosen, so the match
                ' depends on monitoringSpan being the same object as spanHigh or spanLow.
                If monitoringSpan Is spanHigh Then
                    dts.SpanScaleCode = XmlQACert.SpanScaleCodeType.HighConcScale
                ElseIf monitoringSpan Is spanLow Then
                    dts.SpanScaleCode = XmlQACert.SpanScaleCodeType.LowConcScale
                Else
                    dts.SpanScaleCode = XmlQACert.SpanScaleCodeType.NA
                    success = False
                End If
            End If

            ' The summary ends up holding exactly one calibration entry: a missing list is created
            ' and any existing entries are removed before adding this one.
            If dts.DailyCalibrationData Is Nothing Then dts.DailyCalibrationData = New List(Of DailyCalibrationData)
            If dts.DailyCalibrationData.Count > 0 Then dts.DailyCalibrationData.Clear()
            dts.DailyCalibrationData.Add(cal)
            Return success
        End If
    End Function

    ''' <summary>
    ''' Computes calibration error strings, APS indicators and an overall result code from the
    ''' stored zero and upscale values and the span; returns False only when the span is missing or
    ''' not positive, and True otherwise.
    ''' </summary>
    Private Shared Function DetermineResultFlags(ByVal calData As DailyCalibrationData, _
                                                 ByVal compType As Nullable(Of XmlMonPlan.ComponentTypeCodeType), _
                                                 ByVal spanData As XmlMonPlan.MonitoringSpanData, _
                                                 ByRef zeroAPS As IndicatorType, _
                                                 ByRef zeroCE As String, _
                                                 ByRef upscaleAPS As IndicatorType, _
                                                 ByRef upscaleCE As String, _
                                                 ByRef calResult As Nullable(Of TestResultCodeType)) As Boolean
        Dim success As Boolean = True

        ' Guards the divisions by span below; a zero or negative span would otherwise divide by
        ' zero or give meaningless percentages.
        If spanData Is Nothing OrElse spanData.SpanValue_.GetValueOrDefault <= 0 Then
            MessageRaising.RaiseMessage(SeverityLevel.ExportWarning, "BDI-0483", "Instrument span must be greater than zero; could not determine calibration check results.", "Component=" & compType.GetValueOrDefault.ToString)
            Return False
        End If

        ' A level is evaluated only when both its reference and measured values are present; the
        ' flags drive every later decision.
        Dim doZero As Boolean = False
        Dim doUpscale As Boolean = False

        Dim zeroDiff As Decimal = 0D
        Dim upscaleDiff As Decimal = 0D

        Dim zeroCEVal As Decimal = 0.0
        Dim upscaleCEVal As Decimal = 0.0

        ' The calibration error is the absolute difference as a percent of span; e.g. reference
        ' 100, measured 97, span 500 gives 3 * 100 / 500 = 0.6. NonStandard components keep two
        ' decimals, all others one.
        If calData.ZeroReferenceValue_.HasValue AndAlso calData.ZeroMeasuredValue_.HasValue Then
            doZero = True
            ' Per e-mail of 20120407:
            ' Absolute value that separates FAIL from other results is exceeding 5%; should be ">5%" instead of ">=5%".
            zeroDiff = Math.Abs(calData.ZeroReferenceValue_.GetValueOrDefault - calData.ZeroMeasuredValue_.GetValueOrDefault)
            ' now normalize the value.
            If compType.HasValue AndAlso compType.GetValueOrDefault = XmlMonPlan.ComponentTypeCodeType.NonStandard Then
                zeroCEVal = Math.Round(((zeroDiff * 100) / spanData.SpanValue_.GetValueOrDefault), 2, MidpointRounding.AwayFromZero)
            Else
                zeroCEVal = Math.Round(((zeroDiff * 100) / spanData.SpanValue_.GetValueOrDefault), 1, MidpointRounding.AwayFromZero)
            End If
        End If

        ' Same calculation for the upscale level; e.g. reference 250, measured 262, span 500 gives
        ' 12 * 100 / 500 = 2.4.
        If calData.UpscaleReferenceValue_.HasValue AndAlso calData.UpscaleMeasuredValue_.HasValue Then
            doUpscale = True
            ' Per e-mail of 20120407:
            ' Absolute value that separates FAIL from other results is exceeding 5%; should be ">5%" instead of ">=5%".
            upscaleDiff = Math.Abs(calData.UpscaleReferenceValue_.GetValueOrDefault - calData.UpscaleMeasuredValue_.GetValueOrDefault)
            ' normalize the value
            If compType.HasValue AndAlso compType.GetValueOrDefault = XmlMonPlan.ComponentTypeCodeType.NonStandard Then
                upscaleCEVal = Math.Round(((upscaleDiff * 100) / spanData.SpanValue_.GetValueOrDefault), 2, MidpointRounding.AwayFromZero)
            Else
                upscaleCEVal = Math.Round(((upscaleDiff * 100) / spanData.SpanValue_.GetValueOrDefault), 1, MidpointRounding.AwayFromZero)
            End If
        End If

        ' Absolute and relative pass flags start False, so span component types not listed below
        ' end with neither flag set.
        Dim zeroAbsPass As Boolean = False
        Dim zeroRelPass As Boolean = False
        Dim upscaleAbsPass As Boolean = False
        Dim upscaleRelPass As Boolean = False
        Dim smallUnits As Boolean = False

        ' Pass criteria depend on the span's component type, not the record's component type
        ' passed in as compType.
        Select Case spanData.ComponentTypeCode
            ' %O2 (O2), %CO2 (CO2)
            Case SpanComponentTypeCodeType.CO2, _
                 SpanComponentTypeCodeType.O2
                ' For CO2 and O2 the error is the raw difference in the gas's own units, rounded
                ' to one decimal, replacing the percent value; e.g. reference 12.0, measured 11.04
                ' gives 0.96, rounded to 1.0, which passes the 1 limit.
                If doZero Then
                    zeroDiff = Math.Round(zeroDiff, 1, MidpointRounding.AwayFromZero)
                    zeroCEVal = zeroDiff
                End If
                If doUpscale Then
                    upscaleDiff = Math.Round(upscaleDiff, 1, MidpointRounding.AwayFromZero)
                    upscaleCEVal = upscaleDiff
                End If
                zeroAbsPass = doZero AndAlso zeroDiff <= 1
                upscaleAbsPass = doUpscale AndAlso upscaleDiff <= 1

            ' NOx, SO2
            ' Relative: Cell B82: (Cell C82 - Cell D82) * 100 / Cell K79)
            ' Absolute: Cell C82 - Cell D82
            Case SpanComponentTypeCodeType.NOx, _
                 SpanComponentTypeCodeType.SO2
                ' Differences are rounded to one decimal before the span-based limits are
                ' compared.
                If doZero Then
                    zeroDiff = Math.Round(zeroDiff, 1, MidpointRounding.AwayFromZero)
                End If
                If doUpscale Then
                    upscaleDiff = Math.Round(upscaleDiff, 1, MidpointRounding.AwayFromZero)
                End If
                ' per e-mail dated 20130130:
                ' "the result should be change to a Pass for any instrument with a span value of less than or equal to 200 ppm..."
                ' the case statement has a built-in "test" for these values
                zeroAbsPass = doZero AndAlso Not zeroCEVal > 5
                ' For NOx and SO2 the absolute flag comes from the percent error; e.g. span 100,
                ' reference 50, measured 42 gives a difference of 8 and a 8.0 percent error, so
                ' the absolute flag is False.
                upscaleAbsPass = doUpscale AndAlso Not upscaleCEVal > 5
                ' zeroCEVal <=5 would be a Pass, anything > 5 is an FAIL.  Note zeroAbsPass is assigned from CEVal, zeroRelPass from diff.
                ' In other words "instruments with a span value of less than or equal to 200 ppm"
                If spanData.SpanValue_.GetValueOrDefault <= 50 Then
                    ' The relative flag depends on span size: spans up to 50 allow a difference of
                    ' 5, spans up to 200 allow 10, and larger spans never set it; the example
                    ' above with span 100 and difference 8 sets it.
                    zeroRelPass = doZero AndAlso zeroDiff <= 5
                    upscaleRelPass = doUpscale AndAlso upscaleDiff <= 5
                ElseIf spanData.SpanValue_.GetValueOrDefault <= 200 Then
                    zeroRelPass = doZero AndAlso zeroDiff <= 10
                    upscaleRelPass = doUpscale AndAlso upscaleDiff <= 10
                End If

            ' flow (Pass if calibration error is <= 3)
            Case SpanComponentTypeCodeType.FLOW
                ' Flow passes on a percent error of at most 3; no relative flag is set.
                zeroAbsPass = doZero AndAlso zeroCEVal <= 3
                upscaleAbsPass = doUpscale AndAlso upscaleCEVal <= 3

            ' opacity (Pass if rounded calibration error is <= 8)
            Case SpanComponentTypeCodeType.OpacityNoSystems
                ' Opacity rounds the error to a whole number first, so 8.4 becomes 8 and passes
                ' while 8.5 becomes 9 and does not.
                zeroAbsPass = doZero AndAlso Math.Round(zeroCEVal, 0, MidpointRounding.AwayFromZero) <= 8
                upscaleAbsPass = doUpscale AndAlso Math.Round(upscaleCEVal, 0, MidpointRounding.AwayFromZero) <= 8
                zeroRelPass = False
                upscaleRelPass = False

            ' LEL
            Case SpanComponentTypeCodeType.LELNoSystems
                ' LEL passes absolutely at an error of at most 6 percent of span.
                zeroAbsPass = doZero AndAlso zeroCEVal <= 6
                upscaleAbsPass = doUpscale AndAlso upscaleCEVal <= 6
                ' In volume-percent units the raw difference is also rounded to two decimals and
                ' checked against 0.02; e.g. 0.014 rounds to 0.01 and sets the relative flag.
                If spanData.SpanUnitsOfMeasureCode = SpanUnitsOfMeasureCodeType.VOLP Then
                    ' LEL in VOL-% (Pass if percent difference is less than 0.020) (Must report actual CE value)
                    If doZero Then
                        zeroDiff = Math.Round(zeroDiff, 2, MidpointRounding.AwayFromZero)
                    End If
                    If doUpscale Then
                        upscaleDiff = Math.Round(upscaleDiff, 2, MidpointRounding.AwayFromZero)
                    End If
                    zeroRelPass = doZero AndAlso zeroDiff < 0.02
                    upscaleRelPass = doUpscale AndAlso upscaleDiff < 0.02
                    ' Set when either level passed this test, which switches the relative-branch
                    ' output below to two decimals for both levels.
                    smallUnits = zeroRelPass OrElse upscaleRelPass
                End If
        End Select

        ' now assign the values to the calibration object
        If doZero Then
            ' The indicator and error string are chosen in order: absolute flag first, then
            ' relative flag, then the fallback; only the relative branch reports the raw
            ' difference instead of the percent error.
            If zeroAbsPass Then
                zeroAPS = IndicatorType.Pass
                If compType.HasValue AndAlso compType.GetValueOrDefault = XmlMonPlan.ComponentTypeCodeType.NonStandard Then
                    zeroCE = zeroCEVal.ToString("0.00")
                Else
                    zeroCE = zeroCEVal.ToString("0.0")
                End If
            ElseIf zeroRelPass Then
                ' In the relative branch the reported value is the rounded difference, e.g. 8.0
                ' from the NOx example, formatted with two decimals only when smallUnits is set.
                zeroAPS = IndicatorType.Fail
                If smallUnits Then
                    zeroCE = zeroDiff.ToString("0.00")
                Else
                    zeroCE = zeroDiff.ToString("0.0")
                End If
            Else
                zeroAPS = IndicatorType.Pass
                If compType.HasValue AndAlso compType.GetValueOrDefault = XmlMonPlan.ComponentTypeCodeType.NonStandard Then
                    zeroCE = zeroCEVal.ToString("0.00")
                Else
                    zeroCE = zeroCEVal.ToString("0.0")
                End If
            End If
        Else
            ' A level that was not evaluated gets the out-of-range indicator and no error string,
            ' matching the initial values the caller prepared.
            zeroAPS = CType(-1, IndicatorType)
            zeroCE = Nothing
        End If

        ' Mirrors the zero-level logic for the upscale level.
        If doUpscale Then
            If upscaleAbsPass Then
                upscaleAPS = IndicatorType.Pass
                If compType.HasValue AndAlso compType.GetValueOrDefault = XmlMonPlan.ComponentTypeCodeType.NonStandard Then
                    upscaleCE = upscaleCEVal.ToString("0.00")
                Else
                    upscaleCE = upscaleCEVal.ToString("0.0")
                End If
            ElseIf upscaleRelPass Then
                upscaleAPS = IndicatorType.Fail
                If smallUnits Then
                    upscaleCE = upscaleDiff.ToString("0.00")
                Else
                    upscaleCE = upscaleDiff.ToString("0.0")
                End If
            Else
                upscaleAPS = IndicatorType.Pass
                If compType.HasValue AndAlso compType.GetValueOrDefault = XmlMonPlan.ComponentTypeCodeType.NonStandard Then
                    upscaleCE = upscaleCEVal.ToString("0.00")
                Else
                    upscaleCE = upscaleCEVal.ToString("0.0")
                End If
            End If
        Else
            upscaleAPS = CType(-1, IndicatorType)
            upscaleCE = Nothing
        End If

        calResult = Nothing
        ' Both levels must have been evaluated for any pass or failure code; if either is missing
        ' the result is AbortedTestPassing.
        If doZero AndAlso doUpscale Then
            ' Both absolute flags give PassOnInitialTest.
            If zeroAbsPass AndAlso upscaleAbsPass Then
                calResult = XmlEmissions.TestResultCodeType.PassOnInitialTest
            ElseIf zeroRelPass OrElse upscaleRelPass Then
                If zeroAbsPass OrElse zeroRelPass Then
                    If upscaleAbsPass OrElse upscaleRelPass Then
                        calResult = XmlEmissions.TestResultCodeType.Failure20PercentReadingOrGreater
                    Else
                        calResult = XmlEmissions.TestResultCodeType.FailureOneOrMoreGases
                    End If
                Else
                    calResult = XmlEmissions.TestResultCodeType.FailureOneOrMoreGases
                End If
            Else
                ' Neither relative flag and not both absolute flags, for example one level passing
                ' and the other failing outright, gives FailureOneOrMoreGases.
                calResult = XmlEmissions.TestResultCodeType.FailureOneOrMoreGases
            End If
        Else
            calResult = XmlEmissions.TestResultCodeType.AbortedTestPassing
        End If

        ' Nothing after the span guard clears success, so reaching this point always returns True.
        Return success
    End Function
#End Region ' Private Methods

End Class

End Namespace
