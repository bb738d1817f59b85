' Range and null checks for hourly numeric series, each adding to a shared conflict collection
' instead of throwing. CheckValue is the core routine: for each hour with a good monitor code it
' sorts the value into null, zero, below minimum or above maximum. It then picks a severity from
' whether op time shows the system online and whether the range comes from the monitoring plan.
' CheckFFactorValue builds constant min, max and unit series shaped like the fuel-time series and
' hands them to CheckValue. CheckOpTime and CheckBooleanValue are narrower checks for op-time
' fractions and null flags. Every check prefixes its conflict code to the caller's second source
' location.
Option Explicit On
Option Strict On
Option Infer Off

Imports Lantarel.Common
Imports Lantarel.Common.General
Imports Lantarel.Common.General.MCFunctions
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.DataImport
Imports Lantarel.Breeze.ConflictCheck.OneConflict

Friend Class RangeCheck

#Region "Constants for Conflict Messages"

    ''' <summary>
    ''' Message templates filled by String.Format; in every use {0} receives the caller's
    ''' user-friendly item name.
    ''' </summary>
    Const cBoolValueIsNull As String = "{0} is Null, but must be zero or non-zero."
    Const cValueIsNull As String = "{0} is Null."
    Const cInvalidOpTime As String = "{0} must be between 0.00 and 1.00."
    Const cValueIsZero As String = "{0} is zero."
    ''' <summary>
    ''' This template is formatted in two passes: the first pass passes the literal "{0}" back in as
    ''' argument 0 so the placeholder survives, and only the replacement value is inserted into {1}.
    ''' </summary>
    Const cValueIsZeroButWillBeReplacedWithX As String = "{0} is zero. Will report {1} instead."
    Const cValueIsZeroButWillBeReplacedWithMin As String = "{0} is zero. Will report a minimum value instead."
    ''' <summary>
    ''' In the range templates {1} is the hourly value, {2} and {3} the minimum and maximum, and {4}
    ''' the measurement units.
    ''' </summary>
    Const cValueUnderRange As String = "{0} ({1}) is less than the expected range ({2}-{3} {4})."
    Const cValueOverRange As String = "{0} ({1}) is greater than the expected range ({2}-{3} {4})."
    Const cValueUnderRangeMP As String = "{0} ({1}) is less than the expected range ({2}-{3} {4}) defined in the monitoring plan."
    Const cValueOverRangeMP As String = "{0} ({1}) is greater than the expected range ({2}-{3} {4}) defined in the monitoring plan."
    Const cDownWithHighValue As String = "{0} is rather high ({1} {2}) but the monitor code (MC {3:00}) indicates offline."

#End Region

    ''' <summary>
    ''' Every member is Shared, and the private constructor keeps the class from being instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Check that op-time DPA doesn't have any null values and that all values are between 0.00 and 1.00.
    ''' </summary>
    Friend Shared Function CheckOpTime(ByVal mp As MonitoringPlan, _
                                       ByVal optimeBreezeRec As DataImport.BreezeHourlyConfigRecord, _
                                       ByVal dpaOpTime As IDPANumeric, _
                                       ByVal conflicts As ConflictCollection, _
                                       ByVal secondSourceCodeLocation As String) _
                                       As Boolean
        Dim success As Boolean = True

        ' One affected item, the op-time record itself, is shared by every conflict raised in the
        ' loop below.
        Dim affectedItemNames() As OneConflictItemName = {New OneConflictItemName(optimeBreezeRec.ItemName, True, False)}

        '--------------------------------------------------------------------------------
        'Check for null or out of range op-time
        '--------------------------------------------------------------------------------
        For iopTime As Integer = 0 To dpaOpTime.Count - 1
            Dim opTime As Common.General.TermiteDecimal = dpaOpTime.GetValue_Decimal(iopTime)
            ' Null counts as invalid alongside values outside 0..1. The bounds are inclusive, so
            ' exactly 0.00 and 1.00 pass while 1.05 is flagged. Each failing hour is reported
            ' separately with its own timestamp; this check never collapses a constant series the
            ' way CheckValue does.
            If opTime.IsNull OrElse opTime.Value < 0D OrElse opTime.Value > 1D Then
                conflicts.Add("BCC-0148, " & secondSourceCodeLocation, _
                              String.Format(cInvalidOpTime, optimeBreezeRec.UserFriendlyItemName), _
                              ConflictSeverity.Serious, _
                              dpaOpTime.TimestampForIndex(iopTime), _
                              affectedItemNames)
            End If
        Next  'iopTime

        Return success
    End Function

    ''' <summary>
    ''' Generic range check. Subroutine checks that all values are within acceptable
    ''' range. If range is defined by monitoring plan, then then out of range values will
    ''' be treated as serious. Otherwise the range is based a "reasonable" maximum value
    ''' based on past values (or by a human if the parameter is new), and the misc. flags
    ''' characterize the reasonable maximum as a certain kind of reference value.
    ''' </summary>
    Friend Shared Sub CheckValue(ByVal hourValueBreezeRec As BreezeHourlyConfigRecord, _
                                 ByVal dpaHourValue As IDPANumeric, _
                                 ByVal dpaOpTime As IDPANumeric, _
                                 ByVal affectedItemNames() As OneConflict.OneConflictItemName, _
                                 ByVal dpaMinExpectedValue As IDPANumeric, _
                                 ByVal dpaMaxExpectedValue As IDPANumeric, _
                                 ByVal dpaMeasUnits As DPA(Of String), _
                                 ByVal conflicts As ConflictCollection, _
                                 ByVal secondSourceCodeLocation As String, _
                                 Optional ByVal isRangeDefinedInMonPlan As Boolean _
                                     = False, _
                                 Optional ByVal zeroValuesWillBeReplacedWithMinValue _
                                     As Boolean = False, _
                                 Optional ByVal isZeroValueWithNonZeroOpTimeASeriousConflict _
                                     As Boolean = False)

        'When the range check refers to monitoring plan, use unique messages
        Dim msgTypeUnderRange As String
        Dim msgTypeOverRange As String
        ' Only the wording depends on this flag here; the severity escalation for plan-defined
        ' ranges is decided separately in each branch below.
        If isRangeDefinedInMonPlan Then
            msgTypeUnderRange = cValueUnderRangeMP
            msgTypeOverRange = cValueOverRangeMP
        Else
            msgTypeUnderRange = cValueUnderRange
            msgTypeOverRange = cValueOverRange
        End If

        Dim iLastIndexToCheck As Integer = dpaHourValue.Count - 1

        'If DPAs are constant, only report for first hour of month.
        If (dpaHourValue.AreAllValuesTheSame() _
                    AndAlso (dpaMinExpectedValue Is Nothing _
                                  OrElse dpaMinExpectedValue.AreAllValuesTheSame()) _
                    AndAlso (dpaMaxExpectedValue Is Nothing _
                                  OrElse dpaMaxExpectedValue.AreAllValuesTheSame()) _
                    AndAlso (dpaMeasUnits Is Nothing _
                                  OrElse dpaMeasUnits.AreAllValuesTheSame())) Then
            ' When the value, min, max and units series are each constant (a missing min, max or
            ' units series counts as constant), one check at index 0 stands for the whole series.
            ' A month of identical bad values then gives a single conflict rather than one per
            ' hour.
            iLastIndexToCheck = 0
        End If

        For iHour As Integer = 0 To iLastIndexToCheck

            Dim hourValue As Common.General.TermiteDecimal = _
                dpaHourValue.GetValue_Decimal(iHour)
            Dim monitorCode As MCEnum = dpaHourValue.GetMC(iHour)

            Dim reportingTime As Date = dpaHourValue.TimestampForIndex(iHour)
            If iLastIndexToCheck = 0 Then
                ' Date.MinValue marks a collapsed, series-wide result instead of a specific hour.
                reportingTime = Date.MinValue
            End If

            ' Stays Null when no min series is given, which disables the under-range branch
            ' through HasValue; the max below works the same way.
            Dim minExpectedValue As Common.General.TermiteDecimal = _
                Common.General.TermiteDecimal.Null
            If Not dpaMinExpectedValue Is Nothing Then
                minExpectedValue = dpaMinExpectedValue.GetValue_Decimal(iHour)
            End If

            Dim maxExpectedValue As Common.General.TermiteDecimal = _
                Common.General.TermiteDecimal.Null
            If Not dpaMaxExpectedValue Is Nothing Then
                maxExpectedValue = dpaMaxExpectedValue.GetValue_Decimal(iHour)
            End If

            ' Stays Nothing without a units series and is then passed to String.Format as a null
            ' argument.
            Dim measUnits As String = Nothing
            If Not dpaMeasUnits Is Nothing Then
                measUnits = dpaMeasUnits.GetValue(iHour)
            End If

            ' Hours whose monitor code IsMonitorCodeGood rejects produce no conflict at all,
            ' whatever their value.
            If MCFunctions.IsMonitorCodeGood(monitorCode) Then

                ' Op time above zero means online, and a Null op time counts as offline
                ' through ValueOrZero. In the collapsed case the single check is treated as
                ' online when any hour has a nonzero op time.
                Dim isSystemOnLine As Boolean = _
                    dpaOpTime.GetValue_Decimal(iHour).ValueOrZero > 0D _
                    OrElse (iLastIndexToCheck = 0 AndAlso Not dpaOpTime.AreAllValuesNullOrZero())
                ' The branches are exclusive and ordered: null, then exactly zero, then under
                ' minimum, then over maximum. A zero is therefore never also reported as under
                ' range, even when the minimum is positive.
                If hourValue.IsNull Then
                    ' A null value is only reported while online; offline nulls are ignored. A
                    ' plan-defined range raises the severity to Serious.
                    If isSystemOnLine Then
                        Dim severity As ConflictSeverity = ConflictSeverity.OnlineWarning
                        'In order to enforce QA test specifications, the XML driver
                        'forces a serious conflict if any of the monitoring plan values
                        'are overriden in a XML file.
                        If isRangeDefinedInMonPlan Then
                            severity = ConflictSeverity.Serious
                        End If
                        conflicts.Add("BCC-0151, " & secondSourceCodeLocation, _
                                      String.Format(cValueIsNull, _
                                                    hourValueBreezeRec.UserFriendlyItemName), _
                                      severity, _
                                      reportingTime, _
                                      affectedItemNames)
                    End If

                ElseIf hourValue.Value = 0 Then
                    ' As with nulls, a zero is only reported while the system is online.
                    If isSystemOnLine Then
                        'Write message for the appropriate reason.
                        Dim message As String = cValueIsZero
                        If zeroValuesWillBeReplacedWithMinValue Then
                            ' A null or zero minimum gives no usable replacement, so the generic
                            ' wording is used. With a minimum of 2.5 the message names 2.5 as the
                            ' reported value, and the item name is filled in later.
                            If minExpectedValue.ValueOrZero = 0 Then
                                message = cValueIsZeroButWillBeReplacedWithMin
                            Else
                                message = String.Format(cValueIsZeroButWillBeReplacedWithX, _
                                                        "{0}", minExpectedValue.Value)
                            End If
                        End If

                        'Conflict is serious if the range was defined as part of
                        'the monitoring plan.
                        Dim severity As ConflictSeverity = ConflictSeverity.OnlineWarning
                        ' Replacement with the minimum keeps a plan-defined range at a warning.
                        ' The zero-with-op-time flag checked next overrides both cases and makes
                        ' the conflict Serious.
                        If isRangeDefinedInMonPlan _
                                AndAlso Not zeroValuesWillBeReplacedWithMinValue Then
                            severity = ConflictSeverity.Serious
                        End If

                        If isZeroValueWithNonZeroOpTimeASeriousConflict Then
                            severity = ConflictSeverity.Serious
                        End If

                        conflicts.Add("BCC-0152, " & secondSourceCodeLocation, _
                                      String.Format(message, _
                                                    hourValueBreezeRec.UserFriendlyItemName), _
                                      severity, _
                                      reportingTime, _
                                      affectedItemNames)
                    End If

                ElseIf (minExpectedValue.HasValue _
                            AndAlso CType(hourValue.Value, _
                                          Common.General.TermiteDecimal) < minExpectedValue) Then
                    ' Unlike null and zero, an under-range value is reported even while offline,
                    ' as an OfflineWarning. It becomes an OnlineWarning when online, and Serious
                    ' only when online and the range is plan-defined.
                    Dim severity As ConflictSeverity = ConflictSeverity.OnlineWarning
                    If Not isSystemOnLine Then
                        severity = ConflictSeverity.OfflineWarning
                    End If
                    If isRangeDefinedInMonPlan AndAlso isSystemOnLine Then
                        severity = ConflictSeverity.Serious
                    End If
                    ' The minimum is known to have a value in this branch, and it is inserted
                    ' together with the raw max.
                    conflicts.Add("BCC-0153, " & secondSourceCodeLocation, _
                              String.Format(msgTypeUnderRange, _
                                            hourValueBreezeRec.UserFriendlyItemName, _
                                            hourValue.Value, minExpectedValue, maxExpectedValue, _
                                            measUnits), _
                              severity, _
                              reportingTime, _
                              affectedItemNames)

                ElseIf (maxExpectedValue.HasValue _
                            AndAlso CType(hourValue.Value, _
                                          Common.General.TermiteDecimal) > maxExpectedValue) Then
                    ' Same severity ladder as the under-range branch: offline warning, online
                    ' warning, or serious when online with a plan-defined range.
                    Dim severity As ConflictSeverity = ConflictSeverity.OnlineWarning
                    If Not isSystemOnLine Then
                        severity = ConflictSeverity.OfflineWarning
                    End If
                    If isRangeDefinedInMonPlan AndAlso isSystemOnLine Then
                        severity = ConflictSeverity.Serious
                    End If
                    ' Here the min may be null, so both bounds go through ValueOrZero. For
                    ' example, with no min, a max of 100 and a value of 120, the message shows the
                    ' range 0-100.
                    conflicts.Add("BCC-0154, " & secondSourceCodeLocation, _
                              String.Format(msgTypeOverRange, _
                                            hourValueBreezeRec.UserFriendlyItemName, _
                                            hourValue.Value, minExpectedValue.ValueOrZero, _
                                            maxExpectedValue.ValueOrZero, measUnits), _
                              severity, _
                              reportingTime, _
                              affectedItemNames)
                End If
            End If
        Next  'iHour
    End Sub

    ''' <summary>
    ''' Check that no values are null for a boolean parameter. (Parameter should be composed of
    ''' 1s or 0s.)
    ''' </summary>
    Friend Shared Function CheckBooleanValue(ByVal hourValueBreezeRec As BreezeHourlyConfigRecord, _
                                             ByVal dpaHourValue As IDPANumeric, _
                                             ByVal dpaOpTime As IDPANumeric, _
                                             ByVal affectedItemNames() _
                                                 As OneConflict.OneConflictItemName, _
                                             ByVal conflicts As ConflictCollection, _
                                             ByVal secondSourceCodeLocation As String) _
                                             As Boolean
        Dim success As Boolean = True

        Dim iLastIndexToCheck As Integer = dpaHourValue.Count - 1
        ' Unlike CheckValue, only the value series decides the collapse. A constant series is
        ' checked once at index 0 and reported with Date.MinValue.
        If dpaHourValue.AreAllValuesTheSame() Then
            iLastIndexToCheck = 0
        End If

        For iHour As Integer = 0 To iLastIndexToCheck
            Dim value As Common.General.TermiteDecimal = _
                dpaHourValue.GetValue_Decimal(iHour)

            Dim reportingTime As Date = dpaHourValue.TimestampForIndex(iHour)
            If iLastIndexToCheck = 0 Then
                reportingTime = Date.MinValue
            End If

            ' As in CheckValue, the collapsed case counts as online when any hour has a nonzero
            ' op time. Only Null is flagged; any non-null value passes, not just 0 or 1.
            Dim isSystemOnLine As Boolean = _
                    dpaOpTime.GetValue_Decimal(iHour).ValueOrZero > 0D _
                    OrElse (iLastIndexToCheck = 0 AndAlso Not dpaOpTime.AreAllValuesNullOrZero())
            ' Only Null is flagged, and only while online; such a conflict is always Serious.
            If value.IsNull Then
                If isSystemOnLine Then
                    conflicts.Add("BCC-0156, " & secondSourceCodeLocation, _
                                  String.Format(cBoolValueIsNull, _
                                                hourValueBreezeRec.UserFriendlyItemName), _
                                  ConflictSeverity.Serious, _
                                  reportingTime, _
                                  affectedItemNames)
                End If
            End If
        Next

        Return success
    End Function

    ''' <summary>
    ''' Check for reasonable F-Factor values.
    ''' </summary>
    Friend Shared Function CheckFFactorValue(ByVal ffactorParam As BreezeHourlyParameterEnum, _
                                             ByVal mp As MonitoringPlan, _
                                             ByVal breezeRecords As BreezeHourlyConfigDictionary, _
                                             ByVal optimeBreezeRec As BreezeHourlyConfigRecord, _
                                             ByVal rawHourlyData As Common.General.DPADictionary, _
                                             ByVal dpaFuelTime As IDPANumeric, _
                                             ByVal conflicts As ConflictCollection, _
                                             ByVal secondSourceCodeLocation As String) _
                                             As Boolean
        Dim success As Boolean = True

        Dim isFlowFfactor As Boolean = _
                    ffactorParam = BreezeHourlyParameterEnum.Unit_FcFactor _
                    OrElse ffactorParam = BreezeHourlyParameterEnum.Gas_FcFactor _
                    OrElse ffactorParam = BreezeHourlyParameterEnum.Oil_FcFactor
        Dim isStdFfactor As Boolean = _
                    ffactorParam = BreezeHourlyParameterEnum.Unit_FdFactor _
                    OrElse ffactorParam = BreezeHourlyParameterEnum.Gas_FdFactor _
                    OrElse ffactorParam = BreezeHourlyParameterEnum.Oil_FdFactor


        '--------------------------------------------------------------------------------
        'Find corresponding record for the dry-basis F-Factor in breeze records
        '--------------------------------------------------------------------------------
        Dim ffactorItemName As String = HourlyParameterFunctions.AssembleItemName(optimeBreezeRec.ORIS, _
                                                         optimeBreezeRec.UnitStackPipeID, _
                                                         ffactorParam, _
                                                         optimeBreezeRec.FuelType)
        ' The F-factor record name is assembled from the op-time record's ORIS, unit/stack/pipe ID
        ' and fuel type together with the requested parameter. When no such record is configured
        ' there is nothing to check, and the function returns True.
        Dim ffactorBreezeRec As BreezeHourlyConfigRecord = breezeRecords.ItemOrNothing(ffactorItemName)
        If ffactorBreezeRec Is Nothing Then
            Return True
        End If

        'If dry-basis F-Factor passes through verbatim, don't check.
        If (ffactorBreezeRec.Parameter = BreezeHourlyParameterEnum.Unit_FcFactor _
                    OrElse ffactorBreezeRec.Parameter = BreezeHourlyParameterEnum.Unit_FdFactor) _
                    AndAlso ffactorBreezeRec.DataSourceType = DataSourceTypeEnum.MiscConstant _
                    AndAlso ffactorBreezeRec.DataSourceConstant = DataSourceConstantEnum.VerbatimPassThruNoDefaultForDryBasisFactors Then
            ' Only the unit-level Fc and Fd parameters can be exempted this way; gas, oil and Fw
            ' records are always checked.
            Return True
        End If

        Dim dpaFactor As IDPANumeric = TryCast(rawHourlyData.ItemOrNothing(ffactorBreezeRec.ItemName), IDPANumeric)
        ' A missing series, or one that isn't an IDPANumeric (TryCast yields Nothing), raises a
        ' warning message rather than a conflict and makes the function return False.
        If dpaFactor Is Nothing Then
            RaiseMessage(SeverityLevel.Warning, _
                         "BCC-0159, " & secondSourceCodeLocation, _
                         String.Format("Can't check '{0}' values " _
                                                    & "because DPA is missing.", _
                                       ffactorBreezeRec.UserFriendlyItemName), _
                         "Key=" & ffactorBreezeRec.ItemName)
            Return False
        End If

        '--------------------------------------------------------------------------------
        'Set minimum and maximum expected F-Factor values.
        '--------------------------------------------------------------------------------

        Dim affectedItemNames() As OneConflict.OneConflictItemName = _
            {New OneConflict.OneConflictItemName(ffactorBreezeRec.ItemName, True, False)}

        ' Both bound series take their begin date, count and interval from the fuel-time series,
        ' so CheckValue reads them at the same hour index as the fuel-time series it receives as
        ' op time.
        Dim minExpectedValue As New DPANumeric(Of Common.General.TermiteDecimal)("[BCC-0160]", _
                                                                                 dpaFuelTime.BeginDate, _
                                                                                 dpaFuelTime.Count, _
                                                                                 dpaFuelTime.Interval, _
                                                                                 Nothing)
        Dim maxExpectedValue As New DPANumeric(Of Common.General.TermiteDecimal)("[BCC-0161]", _
                                                                                 dpaFuelTime.BeginDate, _
                                                                                 dpaFuelTime.Count, _
                                                                                 dpaFuelTime.Interval, _
                                                                                 Nothing)

        ' Each listed parameter fills every hour with its fixed bounds, so the bound series are
        ' constant. CheckValue can then collapse to one check whenever the factor series is
        ' constant too.
        Select Case ffactorParam
            Case BreezeHourlyParameterEnum.Gas_FcFactor
                minExpectedValue.SetAllValues(CType(MinValue_GasFcFactor, Common.General.TermiteDecimal), False)
                maxExpectedValue.SetAllValues(CType(MaxValue_GasFcFactor, Common.General.TermiteDecimal), False)

            Case BreezeHourlyParameterEnum.Gas_FdFactor
                minExpectedValue.SetAllValues(CType(MinValue_GasFdFactor, Common.General.TermiteDecimal), False)
                maxExpectedValue.SetAllValues(CType(MaxValue_GasFdFactor, Common.General.TermiteDecimal), False)

            Case BreezeHourlyParameterEnum.Oil_FcFactor
                minExpectedValue.SetAllValues(CType(MinValue_OilFcFactor, Common.General.TermiteDecimal), False)
                maxExpectedValue.SetAllValues(CType(MaxValue_OilFcFactor, Common.General.TermiteDecimal), False)

            Case BreezeHourlyParameterEnum.Oil_FdFactor
                minExpectedValue.SetAllValues(CType(MinValue_OilFdFactor, Common.General.TermiteDecimal), False)
                maxExpectedValue.SetAllValues(CType(MaxValue_OilFdFactor, Common.General.TermiteDecimal), False)

            Case BreezeHourlyParameterEnum.Unit_FcFactor
                minExpectedValue.SetAllValues(CType(MinValue_UnitFcFactor, Common.General.TermiteDecimal), False)
                maxExpectedValue.SetAllValues(CType(MaxValue_UnitFcFactor, Common.General.TermiteDecimal), False)

            Case BreezeHourlyParameterEnum.Unit_FdFactor
                minExpectedValue.SetAllValues(CType(MinValue_UnitFdFactor, Common.General.TermiteDecimal), False)
                maxExpectedValue.SetAllValues(CType(MaxValue_UnitFdFactor, Common.General.TermiteDecimal), False)

            Case BreezeHourlyParameterEnum.Unit_FwFactor
                minExpectedValue.SetAllValues(CType(MinValue_UnitFwFactor, Common.General.TermiteDecimal), False)
                maxExpectedValue.SetAllValues(CType(MaxValue_UnitFwFactor, Common.General.TermiteDecimal), False)
        End Select

        'Create measurement units
        Dim measUnitsDPA As New DPA(Of String)("[BCC-0162]", _
                                               dpaFuelTime.BeginDate, _
                                               dpaFuelTime.Count, _
                                               dpaFuelTime.Interval, _
                                               Nothing)
        ' Every hour gets the same unit string, so the units series never prevents the collapse.
        ' Fuel time is passed as the op-time series, so an hour counts as online when fuel time is
        ' above zero. The optional flags are left at their defaults, so F-factor conflicts are
        ' only ever warnings, never Serious.
        measUnitsDPA.SetAllValues("dscf/mmbtu", False)

        'Use generic value check against minimum and maximum F-Factor values.
        RangeCheck.CheckValue(ffactorBreezeRec, _
                              dpaFactor, _
                              dpaFuelTime, _
                              affectedItemNames, _
                              minExpectedValue, _
                              maxExpectedValue, _
                              measUnitsDPA, _
                              conflicts, _
                              secondSourceCodeLocation)

        Return success
    End Function
End Class
