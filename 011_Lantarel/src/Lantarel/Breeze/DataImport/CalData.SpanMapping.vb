' Three helpers finish a daily calibration test summary by combining a cal record with monitor
' plan component and span data, writing their results into the shared dailyCalTest object. One
' helper turns the nullable measured and reference values into strings rounded for the component
' type and span units. Another picks SpanScaleCode from the record's analyzer scale and the ranges
' the plan defines. The third reads that SpanScaleCode to choose the low or high span, so the span
' scale step needs to run first for the span choice to match the record. The two Boolean functions
' raise a warning and return False when the daily cal cannot be reported.
Imports Lantarel.Common.General
Imports Lantarel.Common.General.MessageRaising
Imports Lantarel.Common.CedarAxBridge

Namespace Lantarel.Breeze.DataImport
Partial Public Class CalData

#Region "CEDAR - BREEZE calibration component/span mapping"

    ''' <summary>
    ''' Formats the measured and reference values of a daily cal to the precision of the component type and span units.
    ''' </summary>
    Private Shared Sub FinishDailyCalTestSummary_SetPrecisions(ByVal dailyCalTest As Lantarel.Breeze.XmlEmissions.DailyTestSummaryData, ByVal comp As Lantarel.Breeze.XmlMonPlan.ComponentData, ByVal monSpan As Lantarel.Breeze.XmlMonPlan.MonitoringSpanData)
        ' Precision stays Nothing for component types not listed below and for Hg without a span,
        ' and in that case none of the four values is reformatted.
        Dim precision As Nullable(Of Integer) = Nothing

        ' These five gas types always get one decimal place, whatever the span units are.
        If comp.ComponentTypeCode = Lantarel.Breeze.XmlMonPlan.ComponentTypeCodeType.NOx OrElse comp.ComponentTypeCode = Lantarel.Breeze.XmlMonPlan.ComponentTypeCodeType.O2 OrElse comp.ComponentTypeCode = Lantarel.Breeze.XmlMonPlan.ComponentTypeCodeType.SO2 OrElse comp.ComponentTypeCode = Lantarel.Breeze.XmlMonPlan.ComponentTypeCodeType.CO2 OrElse comp.ComponentTypeCode = Lantarel.Breeze.XmlMonPlan.ComponentTypeCodeType.H2O Then
            precision = 1
        ElseIf comp.ComponentTypeCode = Lantarel.Breeze.XmlMonPlan.ComponentTypeCodeType.Hg AndAlso monSpan IsNot Nothing Then
            ' Hg precision depends only on the span units, so monSpan must be present for Hg
            ' values to be formatted.
            Select Case monSpan.SpanUnitsOfMeasureCode
                ' This empty case leaves precision Nothing, so Hg values in these units keep
                ' whatever strings they already had.
                Case Lantarel.Breeze.XmlMonPlan.SpanUnitsOfMeasureCodeType.PPM, Lantarel.Breeze.XmlMonPlan.SpanUnitsOfMeasureCodeType.PCT, Lantarel.Breeze.XmlMonPlan.SpanUnitsOfMeasureCodeType.LBHR, Lantarel.Breeze.XmlMonPlan.SpanUnitsOfMeasureCodeType.LBMMBTU
                Case Lantarel.Breeze.XmlMonPlan.SpanUnitsOfMeasureCodeType.MGSCM
                    precision = 3
                Case Lantarel.Breeze.XmlMonPlan.SpanUnitsOfMeasureCodeType.PPB, Lantarel.Breeze.XmlMonPlan.SpanUnitsOfMeasureCodeType.NGSCM
                    precision = 0
                Case Lantarel.Breeze.XmlMonPlan.SpanUnitsOfMeasureCodeType.GRSCF, Lantarel.Breeze.XmlMonPlan.SpanUnitsOfMeasureCodeType.UGSCM
                    precision = 3
                Case Lantarel.Breeze.XmlMonPlan.SpanUnitsOfMeasureCodeType.ACFH, Lantarel.Breeze.XmlMonPlan.SpanUnitsOfMeasureCodeType.SCFH
                    ' A negative precision is handled by the rounding branch below; -3 rounds to
                    ' the nearest thousand.
                    precision = -3
            End Select
        End If

        ' Each value is written only when its nullable source has a value, so string properties
        ' for missing readings are left untouched.
        If precision.HasValue Then
            If precision.GetValueOrDefault >= 0 Then
                ' For precision 3 this builds "{0:F3}", so 0.01234 is written as "0.012";
                ' precision 0 builds "{0:F0}", which drops all decimals.
                Dim formatString As String = "{0:F" & precision.GetValueOrDefault.ToString & "}"
                If dailyCalTest.DailyCalibrationData_.UpscaleMeasuredValue_.HasValue Then
                    dailyCalTest.DailyCalibrationData_.UpscaleMeasuredValue = String.Format(formatString, dailyCalTest.DailyCalibrationData_.UpscaleMeasuredValue_.GetValueOrDefault)
                End If
                If dailyCalTest.DailyCalibrationData_.UpscaleReferenceValue_.HasValue Then
                    dailyCalTest.DailyCalibrationData_.UpscaleReferenceValue = String.Format(formatString, dailyCalTest.DailyCalibrationData_.UpscaleReferenceValue_.GetValueOrDefault)
                End If
                If dailyCalTest.DailyCalibrationData_.ZeroMeasuredValue_.HasValue Then
                    dailyCalTest.DailyCalibrationData_.ZeroMeasuredValue = String.Format(formatString, dailyCalTest.DailyCalibrationData_.ZeroMeasuredValue_.GetValueOrDefault)
                End If
                If dailyCalTest.DailyCalibrationData_.ZeroReferenceValue_.HasValue Then
                    dailyCalTest.DailyCalibrationData_.ZeroReferenceValue = String.Format(formatString, dailyCalTest.DailyCalibrationData_.ZeroReferenceValue_.GetValueOrDefault)
                End If
            Else
                ' negative precision rounds to tens, hundreds, thousands, ...
                Dim factor As Decimal = CDec(Math.Pow(10, -precision.GetValueOrDefault))
                ' The factor is 10 raised to the negated precision, so -3 gives 1000. A value of
                ' 12345.6 becomes 12.3456, rounds to 12 and is scaled back to 12000. Math.Round
                ' here uses the default to-even midpoint rule, so 12500 becomes 12000 and 13500
                ' becomes 14000. ToString uses the current culture.
                If dailyCalTest.DailyCalibrationData_.UpscaleMeasuredValue_.HasValue Then
                    dailyCalTest.DailyCalibrationData_.UpscaleMeasuredValue = (Math.Round(dailyCalTest.DailyCalibrationData_.UpscaleMeasuredValue_.GetValueOrDefault / factor, 0) * factor).ToString
                End If
                If dailyCalTest.DailyCalibrationData_.UpscaleReferenceValue_.HasValue Then
                    dailyCalTest.DailyCalibrationData_.UpscaleReferenceValue = (Math.Round(dailyCalTest.DailyCalibrationData_.UpscaleReferenceValue_.GetValueOrDefault / factor, 0) * factor).ToString
                End If
                If dailyCalTest.DailyCalibrationData_.ZeroMeasuredValue_.HasValue Then
                    dailyCalTest.DailyCalibrationData_.ZeroMeasuredValue = (Math.Round(dailyCalTest.DailyCalibrationData_.ZeroMeasuredValue_.GetValueOrDefault / factor, 0) * factor).ToString
                End If
                If dailyCalTest.DailyCalibrationData_.ZeroReferenceValue_.HasValue Then
                    dailyCalTest.DailyCalibrationData_.ZeroReferenceValue = (Math.Round(dailyCalTest.DailyCalibrationData_.ZeroReferenceValue_.GetValueOrDefault / factor, 0) * factor).ToString
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Determines if a Breeze daily cal is high scale or low scale.
    ''' </summary>
    Private Shared Function FinishDailyCalTestSummary_DetermineSpanScale(ByVal dailyCalTest As Lantarel.Breeze.XmlEmissions.DailyTestSummaryData, ByVal comp As Lantarel.Breeze.XmlMonPlan.ComponentData, ByVal cedarCalRecord As Lantarel.Common.CedarAxBridge.CalRecord, ByVal isDefaultHighRangeDefined As Boolean, ByVal isHighRangeDefined As Boolean, ByVal isLowRangeDefined As Boolean, ByVal instSpanH As Nullable(Of Decimal), ByVal instSpanL As Nullable(Of Decimal)) As Boolean
        ' Paths below that assign nothing, such as Dual_Range with neither range defined, still
        ' reach the assignment at the end and write this variable's default value.
        Dim spanScale As Lantarel.Breeze.XmlQACert.SpanScaleCodeType

        ' Hg always reports BLANK, without looking at the analyzer scale or the defined ranges.
        If comp.ComponentTypeCode = Lantarel.Breeze.XmlMonPlan.ComponentTypeCodeType.Hg Then
            spanScale = Lantarel.Breeze.XmlQACert.SpanScaleCodeType.BLANK
        Else
            ' Only Dual_Range, High and Low are mapped. Any other scale returns False before
            ' SpanScaleCode is written, so dailyCalTest is left unchanged.
            Select Case cedarCalRecord.AnalyzerScale
                Case CalAnalyzerScale.Dual_Range
                    ' With both ranges defined, HIGH is the default. LOW is chosen only when the
                    ' plan's low instrument span matches the record's span.
                    If isHighRangeDefined = True Then
                        spanScale = Lantarel.Breeze.XmlQACert.SpanScaleCodeType.HIGH

                        If isLowRangeDefined = True Then
                            ' CInt rounds each span to a whole number before comparing, so a plan
                            ' span of 100.4 matches a record span of 100. If either span is
                            ' missing, HIGH is kept.
                            If instSpanL.HasValue AndAlso cedarCalRecord.InstrumentSpan.HasValue AndAlso CInt(instSpanL.Value) = CInt(cedarCalRecord.InstrumentSpan.Value) Then
                                spanScale = Lantarel.Breeze.XmlQACert.SpanScaleCodeType.LOW
                            End If

                            ' This warning is raised whenever both ranges are defined, whichever
                            ' scale was picked; the message names the chosen scale.
                            RaiseMessage(SeverityLevel.Warning, "BDI-0266", String.Format("Analyzer scale '{0}' in cal record is not consistent with monitor plan. Mon plan defines BOTH high and low ranges. Software will report span scale '{1}'.", cedarCalRecord.AnalyzerScale.ToString, FirstEnumName(spanScale)), New String() {"CID=" & comp.CID_, "ComponentType=" & comp.ComponentTypeCode.ToString, "TStamp=" & cedarCalRecord.TStamp.ToString, "CalRecordID=" & CStr(cedarCalRecord.RecordID)})
                        End If

                    ElseIf isLowRangeDefined = True Then
                        ' With only a low range defined, a dual-range record is reported as LOW
                        ' without a warning.
                        spanScale = Lantarel.Breeze.XmlQACert.SpanScaleCodeType.LOW
                    End If

                ' A High record is reported as LOW whenever the plan defines a low range. HIGH is
                ' reported, with a warning, only when the plan has a high range and no low range.
                Case CalAnalyzerScale.High
                    If isLowRangeDefined Then
                        spanScale = Lantarel.Breeze.XmlQACert.SpanScaleCodeType.LOW
                    ElseIf isHighRangeDefined Then
                        spanScale = Lantarel.Breeze.XmlQACert.SpanScaleCodeType.HIGH

                        RaiseMessage(SeverityLevel.Warning, "BDI-0267", String.Format("Analyzer scale '{0}' in cal record is not consistent with monitor plan. Mon plan defines a high range but no low range. Software will report span scale '{1}'.", cedarCalRecord.AnalyzerScale.ToString, FirstEnumName(spanScale)), New String() {"CID=" & comp.CID_, "ComponentType=" & comp.ComponentTypeCode.ToString, "TStamp=" & cedarCalRecord.TStamp.ToString, "CalRecordID=" & CStr(cedarCalRecord.RecordID)})
                    End If

                ' A Low record maps to HIGH if a high range exists. Otherwise, with a default high
                ' range, it is reported as LOW only when the rounded spans match; if they don't,
                ' the function returns False. With only a low range, it is reported as LOW.
                Case CalAnalyzerScale.Low
                    If isHighRangeDefined Then
                        spanScale = Lantarel.Breeze.XmlQACert.SpanScaleCodeType.HIGH
                    ElseIf isDefaultHighRangeDefined Then
                        If instSpanL.HasValue AndAlso cedarCalRecord.InstrumentSpan.HasValue AndAlso CInt(instSpanL.Value) = CInt(cedarCalRecord.InstrumentSpan.Value) Then
                            spanScale = Lantarel.Breeze.XmlQACert.SpanScaleCodeType.LOW

                            RaiseMessage(SeverityLevel.Warning, "BDI-0268", String.Format("Analyzer scale '{0}' in cal record is not consistent with monitor plan. Mon plan defines a default high range and a low range. Software will report span scale '{1}'.", cedarCalRecord.AnalyzerScale.ToString, FirstEnumName(spanScale)), New String() {"CID=" & comp.CID_, "ComponentType=" & comp.ComponentTypeCode.ToString, "CalRecordID=" & CStr(cedarCalRecord.RecordID)})
                        Else
                            RaiseMessage(SeverityLevel.Warning, "BDI-0269", String.Format("Analyzer scale '{0}' in cal record is not consistent with monitor plan. Mon plan defines a default high range and a low range. Software cannot report this daily cal.", cedarCalRecord.AnalyzerScale.ToString), New String() {"CID=" & comp.CID_, "ComponentType=" & comp.ComponentTypeCode.ToString, "TStamp=" & cedarCalRecord.TStamp.ToString, "CalRecordID=" & CStr(cedarCalRecord.RecordID)})
                            ' Returning here leaves SpanScaleCode untouched, and the caller gets
                            ' False for a cal that cannot be reported.
                            Return False
                        End If
                    ElseIf isLowRangeDefined Then
                        spanScale = Lantarel.Breeze.XmlQACert.SpanScaleCodeType.LOW
                    End If

                Case Else
                    RaiseMessage(SeverityLevel.Warning, "BDI-0270", String.Format("Analyzer scale '{0}' in cal record is not recognized. Software cannot report this daily cal.", cedarCalRecord.AnalyzerScale.ToString), New String() {"CID=" & comp.CID_, "ComponentType=" & comp.ComponentTypeCode.ToString, "TStamp=" & cedarCalRecord.TStamp.ToString, "CalRecordID=" & CStr(cedarCalRecord.RecordID)})
                    Return False
            End Select
        End If

        ' This is the only place SpanScaleCode is written, and it is reached only on the
        ' successful paths.
        dailyCalTest.SpanScaleCode = spanScale

        Return True
    End Function

    ''' <summary>
    ''' Computes the zero and upscale calibration errors for the component type, sets the error
    ''' strings, the APS flags and TestResultCode, and returns False when the span is not positive
    ''' or the component type is unsupported.
    ''' </summary>
    Private Shared Function FinishDailyCalTestSummary_Determine_CE_APS_TestResult(ByVal dailyCalTest As Lantarel.Breeze.XmlEmissions.DailyTestSummaryData, ByVal comp As Lantarel.Breeze.XmlMonPlan.ComponentData, ByVal cedarCalRecord As Lantarel.Common.CedarAxBridge.CalRecord, ByVal monSpanH As Lantarel.Breeze.XmlMonPlan.MonitoringSpanData, ByVal monSpanL As Lantarel.Breeze.XmlMonPlan.MonitoringSpanData) As Boolean
        Dim _calSpan As Nullable(Of Decimal)

        Dim bAPS_Upscale As Boolean
        Dim bAPS_Zero As Boolean

        ' LOW uses the low span; HIGH, BLANK and any other value use the high span. Whichever span
        ' object is selected must not be Nothing.
        If dailyCalTest.SpanScaleCode = Lantarel.Breeze.XmlQACert.SpanScaleCodeType.LOW Then
            _calSpan = monSpanL.SpanValue_
        Else
            _calSpan = monSpanH.SpanValue_
        End If
        ' A missing span reads as 0 here, so both a missing and a non-positive span stop the
        ' calculation before any division.
        If _calSpan.GetValueOrDefault <= 0 Then
            RaiseMessage(SeverityLevel.Warning, "BDI-0271", "Instrument span must be greater than zero; could not determine calibration check results. Software cannot report this daily cal.", New String() {"CID=" & comp.CID_, "ComponentType=" & comp.ComponentTypeCode.ToString, "Span=" & FirstEnumName(dailyCalTest.SpanScaleCode), "TStamp=" & cedarCalRecord.TStamp.ToString, "CalRecordID=" & CStr(cedarCalRecord.RecordID)})
            Return False
        End If

        ' These local flags record whether either check passed only through the APS alternative;
        ' they drive the AccuracyAndAPS upgrade at the end.
        bAPS_Zero = False
        bAPS_Upscale = False

        With dailyCalTest.DailyCalibrationData_

            ' The result starts as Pass and drops to Invalid if any value is missing. A Fail set
            ' by a complete pair below can still overwrite Invalid.
            dailyCalTest.TestResultCode = Lantarel.Breeze.XmlEmissions.TestResultCodeType.Pass
            If .UpscaleMeasuredValue_ Is Nothing OrElse .UpscaleReferenceValue_ Is Nothing OrElse .ZeroMeasuredValue_ Is Nothing OrElse .ZeroReferenceValue_ Is Nothing Then
                dailyCalTest.TestResultCode = Lantarel.Breeze.XmlEmissions.TestResultCodeType.Invalid
            End If


            Select Case comp.ComponentTypeCode
                ' CO2 and O2 use the absolute difference in measured units with a limit of 1.0,
                ' with no span division and no APS. A reference of 10.0 and a reading of 11.06
                ' differ by 1.06, which rounds to 1.1 and fails. A difference of 1.04 rounds to
                ' 1.0 and passes, because equality is allowed.
                Case Lantarel.Breeze.XmlMonPlan.ComponentTypeCodeType.CO2, Lantarel.Breeze.XmlMonPlan.ComponentTypeCodeType.O2

                    Dim ceLimit As Decimal = 1

                    ' ZeroMeasuredValue
                    If .ZeroMeasuredValue_ IsNot Nothing AndAlso .ZeroReferenceValue_ IsNot Nothing Then

                        Dim zeroDiff As Decimal = Math.Abs(.ZeroReferenceValue_.GetValueOrDefault - .ZeroMeasuredValue_.GetValueOrDefault)
                        zeroDiff = Math.Round(zeroDiff, 1, MidpointRounding.AwayFromZero)
                        If zeroDiff > ceLimit Then
                            dailyCalTest.TestResultCode = Lantarel.Breeze.XmlEmissions.TestResultCodeType.Fail
                        End If
                        .ZeroCalibrationError = zeroDiff.ToString("0.0")
                        .ZeroAPS_ = False

                    End If


                    ' UpscaleMeasuredValue
                    If .UpscaleMeasuredValue_ IsNot Nothing AndAlso .UpscaleReferenceValue_ IsNot Nothing Then

                        Dim upscaleDiff As Decimal = Math.Abs(.UpscaleReferenceValue_.GetValueOrDefault - .UpscaleMeasuredValue_.GetValueOrDefault)
                        upscaleDiff = Math.Round(upscaleDiff, 1, MidpointRounding.AwayFromZero)
                        If upscaleDiff > ceLimit Then
                            dailyCalTest.TestResultCode = Lantarel.Breeze.XmlEmissions.TestResultCodeType.Fail
                        End If
                        .UpscaleCalibrationError = upscaleDiff.ToString("0.0")
                        .UpscaleAPS_ = False

                    End If

                ' For Hg, the error is a percent of span with a 6.0 limit. When that limit is
                ' exceeded, an absolute difference of up to 0.02 is accepted as APS, but only when
                ' the high span's units are MGSCM. With a span of 0.2 and a difference of 0.015,
                ' the error is 7.5 percent; the difference rounds to 0.02, so the check passes as
                ' APS with error "0.02".
                Case Lantarel.Breeze.XmlMonPlan.ComponentTypeCodeType.Hg

                    Dim ceLimit As Decimal = 6
                    Dim apsLimit As Nullable(Of Decimal) = Nothing
                    If monSpanH.SpanUnitsOfMeasureCode = Lantarel.Breeze.XmlMonPlan.SpanUnitsOfMeasureCodeType.MGSCM Then
                        apsLimit = 0.02D
                    End If

                    ' ZeroMeasuredValue
                    If .ZeroMeasuredValue_ IsNot Nothing AndAlso .ZeroReferenceValue_ IsNot Nothing Then

                        ' do the CE first.
                        Dim zeroDiff As Decimal = Math.Abs(.ZeroReferenceValue_.GetValueOrDefault - .ZeroMeasuredValue_.GetValueOrDefault)
                        ' _calSpan.Value is safe here because the earlier check guarantees a
                        ' positive span.
                        Dim tempCEerror As Decimal = (zeroDiff / _calSpan.Value) * 100
                        tempCEerror = Math.Round(tempCEerror, 1, MidpointRounding.AwayFromZero)
                        ' Percent errors are rounded to one decimal before comparison, so 6.04
                        ' becomes 6.0 and passes.
                        If tempCEerror <= ceLimit Then
                            .ZeroCalibrationError = tempCEerror.ToString("0.0")
                            .ZeroAPS_ = False
                        Else
                            ' On the APS path the reported error switches from a percent to the
                            ' absolute difference at two decimals. When APS is not allowed or also
                            ' exceeded, the percent is reported and the test fails.
                            zeroDiff = Math.Round(zeroDiff, 2, MidpointRounding.AwayFromZero)
                            If apsLimit.HasValue AndAlso zeroDiff <= apsLimit.GetValueOrDefault Then
                                bAPS_Zero = True
                                .ZeroCalibrationError = zeroDiff.ToString("0.00")
                                .ZeroAPS_ = True
                            Else
                                .ZeroCalibrationError = tempCEerror.ToString("0.0")
                                .ZeroAPS_ = False
                                dailyCalTest.TestResultCode = Lantarel.Breeze.XmlEmissions.TestResultCodeType.Fail
                            End If
                        End If

                    End If


                    ' UpscaleMeasuredValue
                    If .UpscaleMeasuredValue_ IsNot Nothing AndAlso .UpscaleReferenceValue_ IsNot Nothing Then

                        ' do the CE first.
                        Dim upscaleDiff As Decimal = Math.Abs(.UpscaleReferenceValue_.GetValueOrDefault - .UpscaleMeasuredValue_.GetValueOrDefault)
                        ' The upscale check mirrors the zero check: it tries the CE percent first
                        ' and falls back to APS.
                        Dim tempCEerror As Decimal = (upscaleDiff / _calSpan.Value) * 100
                        tempCEerror = Math.Round(tempCEerror, 1, MidpointRounding.AwayFromZero)
                        If tempCEerror <= ceLimit Then
                            .UpscaleCalibrationError = tempCEerror.ToString("0.0")
                            .UpscaleAPS_ = False
                        Else
                            upscaleDiff = Math.Round(upscaleDiff, 2, MidpointRounding.AwayFromZero)
                            If apsLimit.HasValue AndAlso upscaleDiff <= apsLimit.GetValueOrDefault Then
                                bAPS_Upscale = True
                                .UpscaleCalibrationError = upscaleDiff.ToString("0.00")
                                .UpscaleAPS_ = True
                            Else
                                .UpscaleCalibrationError = tempCEerror.ToString("0.0")
                                .UpscaleAPS_ = False
                                dailyCalTest.TestResultCode = Lantarel.Breeze.XmlEmissions.TestResultCodeType.Fail
                            End If
                        End If

                    End If

                ' NOx and SO2 allow 5 percent of span, with an APS fallback on the absolute
                ' difference. The APS limit is 5 for spans up to 50, 10 for spans up to 200, and
                ' otherwise 5 percent of span, which equals the CE limit expressed in span units.
                Case Lantarel.Breeze.XmlMonPlan.ComponentTypeCodeType.NOx, Lantarel.Breeze.XmlMonPlan.ComponentTypeCodeType.SO2

                    Dim ceLimit As Decimal = 5
                    Dim apsCeLimit As Decimal

                    ' calculate the APS limit.
                    Select Case _calSpan.Value
                        ' The Case Is tests are checked in order, so a span of 50 gets 5 and a
                        ' span of 150 gets 10.
                        Case Is <= 50
                            apsCeLimit = 5
                        Case Is <= 200
                            apsCeLimit = 10
                        Case Else
                            apsCeLimit = 0.05D * _calSpan.GetValueOrDefault
                    End Select

                    ' ZeroMeasuredValue
                    If .ZeroMeasuredValue_ IsNot Nothing AndAlso .ZeroReferenceValue_ IsNot Nothing Then

                        ' do the CE first.
                        Dim zeroDiff As Decimal = Math.Abs(.ZeroReferenceValue_.GetValueOrDefault - .ZeroMeasuredValue_.GetValueOrDefault)
                        Dim tempCEerror As Decimal = (zeroDiff / _calSpan.Value) * 100
                        tempCEerror = Math.Round(tempCEerror, 1, MidpointRounding.AwayFromZero)
                        If tempCEerror <= ceLimit Then
                            .ZeroCalibrationError = tempCEerror.ToString("0.0")
                            .ZeroAPS_ = False
                        Else
                            ' With a span of 100 and a difference of 7.0, the CE is 7.0 percent
                            ' and fails. The difference of 7.0 is within the APS limit of 10, so
                            ' the error "7.0" is reported as APS. With a difference of 12.0, the
                            ' error "12.0" is reported as a percent and the test fails.
                            zeroDiff = Math.Round(zeroDiff, 1, MidpointRounding.AwayFromZero)
                            If zeroDiff <= apsCeLimit Then
                                .ZeroCalibrationError = zeroDiff.ToString("0.0")
                                .ZeroAPS_ = True
                                bAPS_Zero = True
                            Else
                                .ZeroCalibrationError = tempCEerror.ToString("0.0")
                                .ZeroAPS_ = False
                                dailyCalTest.TestResultCode = Lantarel.Breeze.XmlEmissions.TestResultCodeType.Fail
                            End If
                        End If

                    End If


                    ' UpscaleMeasuredValue
                    If .UpscaleMeasuredValue_ IsNot Nothing AndAlso .UpscaleReferenceValue_ IsNot Nothing Then

                        ' do the CE first.
                        Dim upscaleDiff As Decimal = Math.Abs(.UpscaleReferenceValue_.GetValueOrDefault - .UpscaleMeasuredValue_.GetValueOrDefault)
                        Dim tempCEerror As Decimal = (upscaleDiff / _calSpan.Value) * 100
                        tempCEerror = Math.Round(tempCEerror, 1, MidpointRounding.AwayFromZero)
                        If tempCEerror <= ceLimit Then
                            .UpscaleCalibrationError = tempCEerror.ToString("0.0")
                            .UpscaleAPS_ = False
                        Else
                            ' As on the zero side, the reported value becomes the absolute
                            ' difference at one decimal when APS applies.
                            upscaleDiff = Math.Round(upscaleDiff, 1, MidpointRounding.AwayFromZero)
                            If upscaleDiff <= apsCeLimit Then
                                .UpscaleCalibrationError = upscaleDiff.ToString("0.0")
                                .UpscaleAPS_ = True
                                bAPS_Upscale = True
                            Else
                                .UpscaleCalibrationError = tempCEerror.ToString("0.0")
                                .UpscaleAPS_ = False
                                dailyCalTest.TestResultCode = Lantarel.Breeze.XmlEmissions.TestResultCodeType.Fail
                            End If
                        End If

                    End If

                ' SO3 has no APS. The error is a percent of span kept at two decimals but judged
                ' after rounding to a whole percent against 8. With a span of 100, a difference of
                ' 8.4 gives 8.40, which rounds to 8 and passes; 8.5 rounds to 9 and fails.
                Case Lantarel.Breeze.XmlMonPlan.ComponentTypeCodeType.SO3

                    Dim ceLimit As Decimal = 8

                    ' ZeroMeasuredValue
                    If .ZeroMeasuredValue_ IsNot Nothing AndAlso .ZeroReferenceValue_ IsNot Nothing AndAlso _calSpan.HasValue AndAlso _calSpan.GetValueOrDefault <> 0 Then

                        ' The span test in the condition above means the division cannot be by
                        ' zero.
                        Dim zeroError As Decimal = Math.Abs(.ZeroMeasuredValue_.GetValueOrDefault - .ZeroReferenceValue_.GetValueOrDefault) * 100 / _calSpan.GetValueOrDefault
                        zeroError = Math.Round(zeroError, 2, MidpointRounding.AwayFromZero)
                        .ZeroCalibrationError = zeroError.ToString("0.00")
                        .ZeroAPS_ = False
                        If Math.Round(zeroError, 0, MidpointRounding.AwayFromZero) > ceLimit Then
                            dailyCalTest.TestResultCode = Lantarel.Breeze.XmlEmissions.TestResultCodeType.Fail
                        End If

                    End If


                    ' UpscaleMeasuredValue
                    If .UpscaleMeasuredValue_ IsNot Nothing AndAlso .UpscaleReferenceValue_ IsNot Nothing AndAlso _calSpan.HasValue AndAlso _calSpan.GetValueOrDefault <> 0 Then

                        Dim upscaleError As Decimal = Math.Abs(.UpscaleMeasuredValue_.GetValueOrDefault - .UpscaleReferenceValue_.GetValueOrDefault) * 100 / _calSpan.GetValueOrDefault
                        upscaleError = Math.Round(upscaleError, 2, MidpointRounding.AwayFromZero)
                        .UpscaleCalibrationError = upscaleError.ToString("0.00")
                        .UpscaleAPS_ = False
                        If Math.Round(upscaleError, 0, MidpointRounding.AwayFromZero) > ceLimit Then
                            dailyCalTest.TestResultCode = Lantarel.Breeze.XmlEmissions.TestResultCodeType.Fail
                        End If

                    End If

                ' By the time this is reached, TestResultCode has already been set to Pass or
                ' Invalid, but False tells the caller not to report the cal.
                Case Else
                    RaiseMessage(SeverityLevel.Warning, "BDI-0272", String.Format("Unknown component type '{0}'. Software cannot report this daily cal.", comp.ComponentTypeCode.ToString), New String() {"CID=" & comp.CID_, "TStamp=" & cedarCalRecord.TStamp.ToString, "CalRecordID=" & CStr(cedarCalRecord.RecordID)})
                    Return False
            End Select

            ' The APS upgrade applies only to a Pass, so Invalid and Fail results keep their codes
            ' even if one side used APS.
            If dailyCalTest.TestResultCode = Lantarel.Breeze.XmlEmissions.TestResultCodeType.Pass Then
                If bAPS_Zero = True OrElse bAPS_Upscale = True Then
                    dailyCalTest.TestResultCode = Lantarel.Breeze.XmlEmissions.TestResultCodeType.AccuracyAndAPS
                End If
            End If

            ' NOTE Need to set upper limits of decimal values.
            Dim testDecimal As Decimal
            ' Error strings that parse to a value above 9999.99 are cleared to Nothing. Strings
            ' that were never set fail TryParse and are left as they are.
            If Decimal.TryParse(.UpscaleCalibrationError, testDecimal) Then
                If testDecimal > 9999.99 Then
                    .UpscaleCalibrationError = Nothing
                End If
            End If
            If Decimal.TryParse(.ZeroCalibrationError, testDecimal) Then
                If testDecimal > 9999.99 Then
                    .ZeroCalibrationError = Nothing
                End If
            End If

        End With


        ' True means a result code and any available calibration errors were written, even if that
        ' result is Invalid or Fail.
        Return True
    End Function

#End Region

End Class

End Namespace
