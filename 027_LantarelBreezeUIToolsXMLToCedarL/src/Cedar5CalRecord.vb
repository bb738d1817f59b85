' Builds the body of one calibration record as a string of XML elements, one element per line,
' from an ECMPS daily test summary plus per-item calibration settings. GetXValue reads
' EcmpsDailyTestSummary and CalConfigInfo without null checks, so both must be set before it is
' called. UseZeroInjection decides whether the zero or the upscale injection values are reported.
' Injection-specific elements appear only when TestType is "C5CAL". The pass/fail and online
' elements also depend on whether the summary carries calibration data.
Imports Lantarel.Common.CedarAxBridge
Imports Lantarel.Breeze.XmlEmissions

Friend Class Cedar5CalRecord
    Property RecordID As String
    Property SiteID As String
    Property TagID As Integer
    Property SourceTagID As Integer
    Property Parameter As String
    Property SpanScale As String
    Property TestType As String
    Property QAStartDate As DateTime
    Property QAEndDate As DateTime?
    Property Result As String

    Property CalConfigInfo As DataLoader.OneCalItem
    Property EcmpsDailyTestSummary As DailyTestSummaryData
    ''' <summary>
    ''' When True, the record reports the zero injection; otherwise it reports the upscale injection
    ''' and its cylinder details.
    ''' </summary>
    Property UseZeroInjection As Boolean

    ''' <summary>
    ''' Appends elements in a fixed order, and each optional element is guarded by its own
    ''' condition, so a changed condition shifts only that element. No XML escaping is applied to
    ''' the values.
    ''' </summary>
    Function GetXValue() As String
        Dim sb As New Text.StringBuilder()

        Dim IsDailyLevelCal = (TestType = "C5CAL")
        Dim IsInterferenceCheck = (TestType = "C5INTFCHK")

        '    <BasisTStamp>2003/07/15 12:00:00</BasisTStamp>
        sb.AppendLine(String.Format("<BasisTStamp>{0:yyyy/MM/dd HH:mm:00}</BasisTStamp>", EcmpsDailyTestSummary.DateHourMinute_.AddMinutes(CalConfigInfo.C5MinutesToAdd)))
        '    <DASWriteTStamp>2003/07/15 17:50:00</DASWriteTStamp>
        sb.AppendLine(String.Format("<DASWriteTStamp>{0:yyyy/MM/dd HH:mm:ss}</DASWriteTStamp>", System.DateTime.Now))
        '    <Regs>40CFR75</Regs>
        sb.AppendLine(String.Format("<Regs>{0}</Regs>", "40CFR75"))
        '    <InjEndTime>2003/07/15 12:00:00</InjEndTime>
        If IsDailyLevelCal AndAlso EcmpsDailyTestSummary.DailyCalibrationData_ IsNot Nothing Then
            If UseZeroInjection Then
                sb.AppendLine(String.Format("<InjEndTime>{0:yyyy/MM/dd HH:mm:ss}</InjEndTime>", EcmpsDailyTestSummary.DailyCalibrationData_.ZeroInjectionDateHourMinute_))
            Else
                sb.AppendLine(String.Format("<InjEndTime>{0:yyyy/MM/dd HH:mm:ss}</InjEndTime>", EcmpsDailyTestSummary.DailyCalibrationData_.UpscaleInjectionDateHourMinute_))
            End If
        ElseIf IsDailyLevelCal Then
            ' With a C5CAL but no calibration data, only this empty element is written; GasLevel,
            ' RefValue and MeasValue are left out.
            sb.AppendLine(String.Format("<InjEndTime></InjEndTime>"))
        End If
        '    <GasLevel>LOW</GasLevel>
        If IsDailyLevelCal AndAlso EcmpsDailyTestSummary.DailyCalibrationData_ IsNot Nothing Then
            If UseZeroInjection Then
                sb.AppendLine(String.Format("<GasLevel>{0}</GasLevel>", "ZERO"))
            Else
                ' Upscale references at or below 60% of InstSpan count as MID, so with InstSpan
                ' 100 a reference of 60 gives MID and 61 gives HIGH. A missing reference
                ' short-circuits to HIGH.
                If EcmpsDailyTestSummary.DailyCalibrationData_.UpscaleReferenceValue_() IsNot Nothing _
                                   AndAlso EcmpsDailyTestSummary.DailyCalibrationData_.UpscaleReferenceValue_ <= CalConfigInfo.InstSpan * 0.6D Then

                    sb.AppendLine(String.Format("<GasLevel>{0}</GasLevel>", "MID"))
                Else
                    sb.AppendLine(String.Format("<GasLevel>{0}</GasLevel>", "HIGH"))
                End If
            End If
        End If
        '    <RefValue>100.00</RefValue>
        If IsDailyLevelCal AndAlso EcmpsDailyTestSummary.DailyCalibrationData_ IsNot Nothing Then
            If UseZeroInjection Then
                sb.AppendLine(String.Format("<RefValue>{0}</RefValue>", EcmpsDailyTestSummary.DailyCalibrationData_.ZeroReferenceValue_().ToString()))
            Else
                sb.AppendLine(String.Format("<RefValue>{0}</RefValue>", EcmpsDailyTestSummary.DailyCalibrationData_.UpscaleReferenceValue_().ToString()))
            End If
        End If
        '    <MeasValue>100.10</MeasValue>
        If IsDailyLevelCal AndAlso EcmpsDailyTestSummary.DailyCalibrationData_ IsNot Nothing Then
            If UseZeroInjection Then
                sb.AppendLine(String.Format("<MeasValue>{0}</MeasValue>", EcmpsDailyTestSummary.DailyCalibrationData_.ZeroMeasuredValue_().ToString()))
            Else
                sb.AppendLine(String.Format("<MeasValue>{0}</MeasValue>", EcmpsDailyTestSummary.DailyCalibrationData_.UpscaleMeasuredValue_().ToString()))
            End If
        End If
        '    <AllowableDrift>999</AllowableDrift>
        If IsDailyLevelCal Then
            sb.AppendLine(String.Format("<AllowableDrift>{0}</AllowableDrift>", CalConfigInfo.AllowableDrift))
        End If
        '    <InstSpan>100</InstSpan>
        If IsDailyLevelCal Then
            sb.AppendLine(String.Format("<InstSpan>{0}</InstSpan>", CalConfigInfo.InstSpan))
        End If
        '    <FailAbove>0</FailAbove>
        '    <FailBelow>0</FailBelow>
        Dim IsFailure As Boolean = False
        ' Only PASSED and FAILEDOOC count as non-failures. Every other result code, including
        ' unlisted ones, sets IsFailure.
        Select Case EcmpsDailyTestSummary.TestResultCode
            Case TestResultCodeType.PASSED, TestResultCodeType.FAILEDOOC
                IsFailure = False
            Case Else
                IsFailure = True
        End Select
        If EcmpsDailyTestSummary.DailyCalibrationData_ IsNot Nothing Then
            If Not IsFailure Then
                sb.AppendLine(String.Format("<FailAbove>{0}</FailAbove>", "0"))
                sb.AppendLine(String.Format("<FailBelow>{0}</FailBelow>", "0"))
            Else
                ' AndAlso binds tighter than OrElse, so this tests only the injection chosen by
                ' UseZeroInjection. If either nullable value is Nothing, the comparison gives
                ' Nothing, which If treats as False, so the record falls through to fail above.
                If UseZeroInjection AndAlso (EcmpsDailyTestSummary.DailyCalibrationData_.ZeroMeasuredValue_() < EcmpsDailyTestSummary.DailyCalibrationData_.ZeroReferenceValue_()) _
                   OrElse Not UseZeroInjection AndAlso (EcmpsDailyTestSummary.DailyCalibrationData_.UpscaleMeasuredValue_() < EcmpsDailyTestSummary.DailyCalibrationData_.UpscaleReferenceValue_()) Then
                    'Measured value is lower than the reference value so we fail below on this cal
                    sb.AppendLine(String.Format("<FailAbove>{0}</FailAbove>", "0"))
                    sb.AppendLine(String.Format("<FailBelow>{0}</FailBelow>", "1"))
                Else
                    'Fail High
                    'Measured value is higher than the reference value so we fail above on this cal
                    sb.AppendLine(String.Format("<FailAbove>{0}</FailAbove>", "1"))
                    sb.AppendLine(String.Format("<FailBelow>{0}</FailBelow>", "0"))
                End If
            End If
        End If

        ' Unlike FailAbove and FailBelow, FailOOC is written even when there is no calibration
        ' data.
        If IsFailure Then
            sb.AppendLine(String.Format("<FailOOC>{0}</FailOOC>", "1"))
        Else
            sb.AppendLine(String.Format("<FailOOC>{0}</FailOOC>", "0"))
        End If
        '    <Manual>0</Manual>
        sb.AppendLine("<Manual>0</Manual>")

        '    <Online>0</Online>
        Dim onlineString As String = ""
        If EcmpsDailyTestSummary.DailyCalibrationData_ IsNot Nothing Then
            If EcmpsDailyTestSummary.DailyCalibrationData_.IsOnlineCal_ Then
                ' If there is no calibration data, onlineString stays empty and an empty Online
                ' element is written.
                onlineString = "14"
            Else
                onlineString = "29"
            End If
        End If
        sb.AppendLine(String.Format("<Online>{0}</Online>", onlineString))

        '    <CID>1<CID>
        sb.AppendLine(String.Format("<CID>{0}</CID>", EcmpsDailyTestSummary.ComponentID))
        '    <CylinderGasTypeCode>BB</CylinderGasTypeCode>
        '    <CylinderVendorID>MDR</CylinderVendorID>
        '    <CylinderID>US06730</CylinderID>
        '    <CylinderExpDate>2005-03-01</CylinderExpDate>
        '    <FailExpiredCylinder>0</FailExpiredCylinder>
        If IsDailyLevelCal AndAlso Not UseZeroInjection AndAlso EcmpsDailyTestSummary.DailyCalibrationData_ IsNot Nothing Then
            ' Cylinder elements apply only to upscale C5CAL injections, since a zero injection
            ' reports no cylinder.
            sb.AppendLine(String.Format("<CylinderGasTypeCode>{0}</CylinderGasTypeCode>", EcmpsDailyTestSummary.DailyCalibrationData_.InjectionProtocolCode))
            sb.AppendLine(String.Format("<CylinderVendorID>{0}</CylinderVendorID>", EcmpsDailyTestSummary.DailyCalibrationData_.VendorIdentifier))
            sb.AppendLine(String.Format("<CylinderID>{0}</CylinderID>", EcmpsDailyTestSummary.DailyCalibrationData_.CylinderIdentifier))
            If EcmpsDailyTestSummary.DailyCalibrationData_.ExpirationDate_.HasValue Then
                ' ToShortDateString follows the current culture's short date pattern, not a fixed
                ' format.
                sb.AppendLine(String.Format("<CylinderExpDate>{0}</CylinderExpDate>", EcmpsDailyTestSummary.DailyCalibrationData_.ExpirationDate_.GetValueOrDefault.ToShortDateString))
            Else
                sb.AppendLine(String.Format("<CylinderExpDate />"))
            End If

            ' A test counts as failed only when its date is later than the expiration date plus
            ' one day, so the day after expiry still passes at exactly midnight. With no
            ' expiration date, GetValueOrDefault compares against DateTime.MinValue.
            Dim Failed As Boolean = (EcmpsDailyTestSummary.Date > EcmpsDailyTestSummary.DailyCalibrationData_.ExpirationDate_.GetValueOrDefault.AddDays(1))
            ' VB converts True to -1, so -Failed is 1 and Math.Abs keeps it 1. False becomes 0, so
            ' the element holds 0 or 1.
            sb.AppendLine(String.Format("<FailExpiredCylinder>{0}</FailExpiredCylinder>", Math.Abs(-Failed)))
        End If

        sb.AppendLine(String.Format("<WriteTriggeredBy>ImportFromECMPS</WriteTriggeredBy>"))

        ' Each element ends with a line break from AppendLine, and there is no enclosing root
        ' element, so the caller must wrap the result.
        Return sb.ToString
    End Function

End Class
