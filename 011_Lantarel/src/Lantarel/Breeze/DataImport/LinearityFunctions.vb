' Turns linearity injection data into per-level means, error checks against fixed limits, and an
' overall test result. CalculateTestSummarySummary drives the flow: for each level it calls
' CalculateInjectionSummary to average the reference and measured values and find the injection
' time range, then passes both means to the component-type overload of CalculateInjectionErrors.
' The per-level pass flags combine into FAILED, PASSAPS or PASSED, along with the earliest and
' latest injection times across all levels. A separate overload checks the PM system type against
' its own limits. Results come back in read-only classes that only this assembly can construct.
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlQACert

Namespace Lantarel.Breeze.DataImport

Public Module LinearityFunctions

    ''' <summary>
    ''' Holds the output of CalculateInjectionSummary, where each value is null when no injection
    ''' supplied it. The parameterless constructor is private and the other is Friend, so instances
    ''' are built only inside this assembly and never change afterwards.
    ''' </summary>
    Public Class LinearityInjectionSummaryResult
        Private mRefMean As Nullable(Of Decimal) = Nothing
        Private mMeasMean As Nullable(Of Decimal) = Nothing
        Private mMinTime As Nullable(Of Date) = Nothing
        Private mMaxTime As Nullable(Of Date) = Nothing

        Private Sub New()
        End Sub

        Friend Sub New(ByVal ref As Nullable(Of Decimal), ByVal meas As Nullable(Of Decimal), ByVal minT As Nullable(Of Date), ByVal maxT As Nullable(Of Date))
            mRefMean = ref
            mMeasMean = meas
            mMinTime = minT
            mMaxTime = maxT
        End Sub

        Public ReadOnly Property ReferenceMean() As Nullable(Of Decimal)
            Get
                Return mRefMean
            End Get
        End Property

        Public ReadOnly Property MeasuredMean() As Nullable(Of Decimal)
            Get
                Return mMeasMean
            End Get
        End Property

        Public ReadOnly Property MinimumTime() As Nullable(Of Date)
            Get
                Return mMinTime
            End Get
        End Property

        Public ReadOnly Property MaximumTime() As Nullable(Of Date)
            Get
                Return mMaxTime
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Averages the reference and measured values separately, so each mean uses only the injections
    ''' that have that value: measured values 10, 12 and a missing one give 11 from two values. Null
    ''' entries are skipped, and a null list returns all four values as null.
    ''' </summary>
    Public Function CalculateInjectionSummary(ByVal injs As List(Of LinearityInjectionData)) As LinearityInjectionSummaryResult
        Dim refVal As Decimal = 0.0
        Dim refVals As Integer = 0
        Dim measVal As Decimal = 0.0
        Dim measVals As Integer = 0

        ' These are sentinels that any real timestamp replaces, and the checks after the loop turn
        ' an untouched sentinel into null.
        Dim minT As Date = Date.MaxValue
        Dim maxT As Date = Date.MinValue

        Dim refMean, measMean As Nullable(Of Decimal) 'initial null
        refMean = Nothing
        measMean = Nothing
        Dim minTime, maxTime As Nullable(Of DateTime) 'initial null
        minTime = Nothing
        maxTime = Nothing

        If Not (injs Is Nothing) Then

            For Each inj As LinearityInjectionData In injs
                If inj Is Nothing Then
                    Continue For
                End If

                If inj.MeasuredValue_.HasValue Then
                    measVal = measVal + inj.MeasuredValue_.Value
                    measVals = measVals + 1
                End If

                If inj.ReferenceValue_.HasValue Then
                    refVal = refVal + inj.ReferenceValue_.Value
                    refVals = refVals + 1
                End If

                If inj.InjectionDateTime_.HasValue Then
                    If inj.InjectionDateTime_.Value > maxT Then
                        maxT = inj.InjectionDateTime_.Value
                    End If

                    If inj.InjectionDateTime_.Value < minT Then
                        minT = inj.InjectionDateTime_.Value
                    End If
                End If
            Next

            ' A nonzero Integer converts to True here, so a zero count leaves the mean null and no
            ' division by zero occurs.
            If measVals Then
                measMean = measVal / measVals
            End If

            If refVals Then
                refMean = refVal / refVals
            End If

            If (minT <> Date.MaxValue) Then
                minTime = minT
            End If

            If (maxT <> Date.MinValue) Then
                maxTime = maxT
            End If
        End If

        Return New LinearityInjectionSummaryResult(refMean, measMean, minTime, maxTime)
    End Function

    ''' <summary>
    ''' Holds both error figures and their pass flags. PassesLE returns the relative-error check and
    ''' PassesAPS returns the absolute-error check.
    ''' </summary>
    Public Class LinearityInjectionErrorResult
        Private mRelativeError As Nullable(Of Decimal) = Nothing
        Private mAbsoluteError As Nullable(Of Decimal) = Nothing
        Private mPassesRE As Boolean = False
        Private mPassesAE As Boolean = False

        Private Sub New()
        End Sub

        Friend Sub New(ByVal re As Nullable(Of Decimal), ByVal ae As Nullable(Of Decimal), ByVal passre As Boolean, ByVal passae As Boolean)
            mRelativeError = re
            mAbsoluteError = ae
            mPassesRE = passre
            mPassesAE = passae
        End Sub

        ''' <summary>
        ''' Reports the absolute error only when the level passes on absolute error alone. In every
        ''' other case, including both checks failing, it reports the relative error, which may be
        ''' null.
        ''' </summary>
        Public ReadOnly Property ReportedError() As Nullable(Of Decimal)
            Get
                If (mPassesAE) AndAlso (Not mPassesRE) Then
                    Return mAbsoluteError
                Else
                    Return mRelativeError
                End If
            End Get
        End Property

        Public ReadOnly Property RelativeError() As Nullable(Of Decimal)
            Get
                Return mRelativeError
            End Get
        End Property

        Public ReadOnly Property AbsoluteError() As Nullable(Of Decimal)
            Get
                Return mAbsoluteError
            End Get
        End Property

        ''' <summary>
        ''' A level passes if either check passes.
        ''' </summary>
        Public ReadOnly Property Passes() As Boolean
            Get
                Return mPassesRE OrElse mPassesAE
            End Get
        End Property

        Public ReadOnly Property PassesLE() As Boolean
            Get
                Return mPassesRE
            End Get
        End Property

        Public ReadOnly Property PassesAPS() As Boolean
            Get
                Return mPassesAE
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Both means are required: if either is null, both errors are null and both checks fail, so a
    ''' level with no usable values counts as failing in CalculateTestSummarySummary.
    ''' </summary>
    Public Function CalculateInjectionErrors(ByVal comp As ComponentTypeCodeType, ByVal refMean As Nullable(Of Decimal), ByVal measMean As Nullable(Of Decimal)) As LinearityInjectionErrorResult

        Dim re As Nullable(Of Decimal) = Nothing 'relative error
        Dim limre As Nullable(Of Decimal) = Nothing 'relative error limit
        Dim passre As Boolean = False '"passes" relative error

        Dim ae As Nullable(Of Decimal) = Nothing 'absolute error
        Dim limae As Nullable(Of Decimal) = Nothing 'absolute error limit
        Dim passae As Boolean = False '"passes" absolute error

        If Not ((refMean.HasValue) AndAlso (measMean.HasValue)) Then
            Return New LinearityInjectionErrorResult(Nothing, Nothing, False, False)
        End If

        ' Worked example for NOX: a reference of 100 and a measured value of 96 give a difference
        ' of 4, a relative error of 4.0 and, rounded to a whole number, an absolute error of 4.
        ' Both are within 5.
        ae = Math.Abs(refMean.Value - measMean.Value) 'aka difference

        ' With a zero reference mean, re stays null, so only the absolute check can pass.
        If (refMean.Value <> 0) Then
            ' Without a MidpointRounding argument, Math.Round rounds half to even, unlike the
            ' AwayFromZero rounding applied to the absolute error below.
            re = Math.Round((100 * ae.Value) / refMean.Value, 1)
        End If


        ' Component types other than these four leave both limits null, so both checks fail and
        ' the absolute error stays unrounded.
        Select Case comp
            Case ComponentTypeCodeType.NOX, ComponentTypeCodeType.SO2
                '1 precision, 5 limits
                limre = NOXSO2_LinearityError_Limit
                limae = NOXSO2_MeanError_Limit

                ae = Math.Round(ae.Value, 0, MidpointRounding.AwayFromZero)

            ' For O2, a reference of 4.0 and a measured value of 3.6 give a relative error of
            ' 10.0, which fails the limit of 5. The absolute error of 0.4 is within 0.5, so the
            ' level passes on absolute error alone and ReportedError gives 0.4.
            Case ComponentTypeCodeType.O2, ComponentTypeCodeType.CO2
                '0.1 precision, 5, 0.5
                limre = O2CO2_LinearityError_Limit
                limae = O2CO2_MeanError_Limit

                ae = Math.Round(ae.Value, 1, MidpointRounding.AwayFromZero)

        End Select

        ' Limits are compared with <=, so a value exactly at the limit passes. The absolute error
        ' was already rounded before this comparison.
        If limae.HasValue Then
            passae = (ae.Value <= limae.Value)
        End If

        If (limre.HasValue) AndAlso (re.HasValue) Then
            passre = (re.Value <= limre.Value)
        End If

        Return New LinearityInjectionErrorResult(re, ae, passre, passae)
    End Function

    ''' <summary>
    ''' Only the PM system type is evaluated. Any other type, a negative reference mean, or a zero
    ''' reference mean without a nonzero standard gives a null relative error and a failing result.
    ''' The absolute error is not returned and its check is always False, so Passes and
    ''' ReportedError depend only on the relative error.
    ''' </summary>
    Public Function CalculateInjectionErrors(ByVal sys As SystemTypeCodeType, ByVal refMean As Nullable(Of Decimal), ByVal measMean As Nullable(Of Decimal), ByVal standard As Nullable(Of Decimal)) As LinearityInjectionErrorResult

        Dim re As Nullable(Of Decimal) = Nothing 'relative error
        Dim limre As Nullable(Of Decimal) = Nothing 'relative error limit
        Dim passre As Boolean = False '"passes" relative error

        Dim ae As Nullable(Of Decimal) = Nothing 'absolute error

        If Not ((refMean.HasValue) AndAlso (measMean.HasValue)) Then
            Return New LinearityInjectionErrorResult(Nothing, Nothing, False, False)
        End If

        ae = Math.Abs(refMean.Value - measMean.Value) 'aka difference

        Select Case sys
            Case SystemTypeCodeType.PM

                If (refMean.Value > 0) Then
                    limre = PM_AccuracyError_Limit_21A
                    re = (100 * ae.Value) / refMean.Value
                    ' The pass check uses the relative error rounded to a whole number, while the
                    ' returned value is rounded to one decimal. A reference of 50 and a measured
                    ' value of 45.2 give 9.6, which rounds to 10 and passes the limit of 10.
                    passre = (Math.Round(re.Value, 0, MidpointRounding.AwayFromZero) <= limre)
                    re = Math.Round(re.Value, 1, MidpointRounding.AwayFromZero)

                ElseIf (refMean.Value = 0 AndAlso standard.HasValue AndAlso standard.GetValueOrDefault <> 0) Then
                    ' When the reference mean is zero, the difference is taken as a percentage of
                    ' the standard instead: a standard of 20 and a measured value of 1.4 give 7.0,
                    ' within 7.5. In this branch the check uses the one-decimal value.
                    limre = PM_AccuracyError_Limit_21B
                    re = (100 * ae.Value) / standard.GetValueOrDefault
                    passre = (Math.Round(re.Value, 1, MidpointRounding.AwayFromZero) <= limre)
                    re = Math.Round(re.Value, 1, MidpointRounding.AwayFromZero)
                End If

        End Select

        Return New LinearityInjectionErrorResult(re, Nothing, passre, False)
    End Function

    ''' <summary>
    ''' These limits are used by the component-type overload of CalculateInjectionErrors. The
    ''' relative limits apply to the percentage error and the absolute limits to the rounded
    ''' difference of means.
    ''' </summary>
    Public Const NOXSO2_LinearityError_Limit As Decimal = 5.0
    Public Const NOXSO2_MeanError_Limit As Decimal = 5.0

    Public Const O2CO2_LinearityError_Limit As Decimal = 5.0
    Public Const O2CO2_MeanError_Limit As Decimal = 0.5

    ''' <summary>
    ''' These limits are used by the PM overload: 21A when the reference mean is positive, 21B when
    ''' it is zero and a nonzero standard is given.
    ''' </summary>
    Public Const PM_AccuracyError_Limit_21A As Decimal = 10.0
    Public Const PM_AccuracyError_Limit_21B As Decimal = 7.5

    ''' <summary>
    ''' Holds the overall test result and the earliest and latest injection times across all levels.
    ''' A null result passed to the constructor stores the type's default value.
    ''' </summary>
    Public Class LinearityTestSummarySummaryResult
        Private mResult As TestSummaryTestResultCodeType = Nothing
        Private mMinTime As Nullable(Of Date) = Nothing
        Private mMaxTime As Nullable(Of Date) = Nothing

        Private Sub New()
        End Sub

        Friend Sub New(ByVal result As Nullable(Of TestSummaryTestResultCodeType), ByVal minT As Nullable(Of Date), ByVal maxT As Nullable(Of Date))
            If (result.HasValue = False) Then
                mResult = Nothing
            Else
                mResult = result.Value
            End If

            mMinTime = minT
            mMaxTime = maxT
        End Sub

        Public ReadOnly Property Result() As TestSummaryTestResultCodeType
            Get
                Return mResult
            End Get
        End Property

        Public ReadOnly Property MinimumTime() As Nullable(Of Date)
            Get
                Return mMinTime
            End Get
        End Property

        Public ReadOnly Property MaximumTime() As Nullable(Of Date)
            Get
                Return mMaxTime
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Items in lsds that are not LinearitySummaryData are skipped. Each remaining level is
    ''' summarised and checked on its own injections only.
    ''' </summary>
    Public Function CalculateTestSummarySummary(ByVal comp As ComponentTypeCodeType, ByVal lsds As ArrayList) As LinearityTestSummarySummaryResult
        ' latestT starts at Date.MinValue and rises to the latest injection time. earliestT starts at
        ' Date.MaxValue and falls to the earliest. The sentinel checks near the end turn them into min
        ' and max.
        Dim latestT As Date = Date.MinValue
        Dim earliestT As Date = Date.MaxValue

        Dim pass As Boolean = True
        Dim usesAPS As Boolean = False


        ' A null or empty list leaves pass True and usesAPS False, so the result is PASSED with no
        ' times.
        If Not (lsds Is Nothing) Then

            For Each item As Object In lsds

                Dim lsd As LinearitySummaryData = TryCast(item, LinearitySummaryData)
                If lsd Is Nothing Then
                    Continue For
                End If

                Dim si As LinearityInjectionSummaryResult = CalculateInjectionSummary(lsd.LinearityInjectionData)

                If si.MinimumTime.HasValue Then
                    If (si.MinimumTime.Value < earliestT) Then
                        earliestT = si.MinimumTime.Value
                    End If
                End If

                If si.MaximumTime.HasValue Then
                    If (si.MaximumTime.Value > latestT) Then
                        latestT = si.MaximumTime.Value
                    End If
                End If

                Dim r As LinearityInjectionErrorResult = CalculateInjectionErrors(comp, si.ReferenceMean, si.MeasuredMean)
                si = Nothing

                ' One failing level makes the whole test fail, and later levels cannot undo it.
                pass = pass AndAlso r.Passes

                ' This is set when a level passes only on absolute error. That turns an otherwise
                ' passing test into PASSAPS.
                If (Not r.PassesLE()) And (r.PassesAPS()) Then
                    usesAPS = True
                End If

            Next
        End If

        Dim min As Nullable(Of DateTime) = Nothing
        Dim max As Nullable(Of DateTime) = Nothing
        Dim res As TestSummaryTestResultCodeType = Nothing

        ' The times stay null when no level had a timestamped injection.
        If (earliestT <> Date.MaxValue) Then
            min = earliestT
        End If

        If (latestT <> Date.MinValue) Then
            max = latestT
        End If

        ' FAILED takes precedence over PASSAPS, so usesAPS matters only when every level passed.
        If Not pass Then
            res = TestSummaryTestResultCodeType.FAILED
        ElseIf usesAPS Then
            res = TestSummaryTestResultCodeType.PASSAPS
        Else
            res = TestSummaryTestResultCodeType.PASSED
        End If

        Return New LinearityTestSummarySummaryResult(res, min, max)
    End Function

End Module

End Namespace
